' Stand-in for Windows' comm-event thread, which raises SerialPort.DataReceived when bytes arrive
' on an open port. Mono never raises that event, so this starts the program and raises it from a
' background thread, as the comm-event thread would, whenever the main window's port is open and
' has bytes waiting.

Imports System.IO.Ports
Imports System.Reflection
Imports System.Windows.Forms

Public Module CommEvents

    <STAThread()>
    Sub Main(ByVal args() As String)
        Watch()
        GetType(fm_cti.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    ''' <summary>Starts raising DataReceived for the open forms' ports.</summary>
    Public Sub Watch()
        Dim watcher As New Threading.Thread(AddressOf Poll)
        watcher.IsBackground = True
        watcher.Start()
    End Sub

    Private Sub Poll()
        Dim raise As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance,
            Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim chars As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs),
            BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing)
        Do
            Threading.Thread.Sleep(50)
            Try
                For Each window As Form In Application.OpenForms
                    Dim main As fm_cti.Form1 = TryCast(window, fm_cti.Form1)
                    If main IsNot Nothing AndAlso main.SerialPort1.IsOpen AndAlso main.SerialPort1.BytesToRead > 0 Then
                        raise.Invoke(main.SerialPort1, New Object() {chars})
                    End If
                Next
            Catch ex As Exception
                ' The forms changed or the port closed while they were read: look again.
            End Try
        Loop
    End Sub
End Module
