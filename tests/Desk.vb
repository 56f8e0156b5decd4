Imports System.Reflection

' The tests share the working directory, the clipboard and standard output, so they run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A working folder with the database file stand-in, where the program's windows start as a user
''' starts them, with the comm-event stand-in raising DataReceived. It answers the message boxes
''' that open meanwhile and keeps their texts, hands the settings dialog to the test and then
''' closes it, and keeps what the FileMaker stand-in reports.
''' </summary>
Public NotInheritable Class Desk
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly FileMaker As New StringWriter
    Public Answer As DialogResult = DialogResult.OK
    Public OnSettings As Action(Of fm_cti.Form2) = Sub(dialog) Return
    Private ReadOnly answering As New Timer With {.Interval = 100}
    Private ReadOnly standardOutput As TextWriter = Console.Out
    Private adapter As Process

    Shared Sub New()
        ' As under a debugger on Windows, a window touched off its own thread throws.
        Control.CheckForIllegalCrossThreadCalls = True
        CommEvents.CommEvents.Watch()
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FMPRO70Lib.exe"), Path.Combine(Folder, "着信顧客管理.fmp12"))
        Console.SetOut(FileMaker)
        AddHandler answering.Tick, AddressOf AnswerModalWindows
        answering.Start()
    End Sub

    Private Sub AnswerModalWindows(ByVal sender As Object, ByVal e As EventArgs)
        answering.Stop()
        For Each window As Form In Application.OpenForms.Cast(Of Form).ToList()
            If window.GetType().Name = "MessageBoxForm" AndAlso window.DialogResult = DialogResult.None Then
                Messages.Add(window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window))
                window.DialogResult = Answer
            ElseIf TypeOf window Is fm_cti.Form2 AndAlso window.Visible Then
                OnSettings(window)
                window.Close()
            End If
        Next
        answering.Start()
    End Sub

    ''' <summary>Writes the INI with these lines in its fmcti section.</summary>
    Public Sub Settings(ByVal ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(Folder, "FM-CTIv3setting.ini"), {"[fmcti]"}.Concat(lines))
    End Sub

    Public Function SavedSettings() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "FM-CTIv3setting.ini"))
    End Function

    ''' <summary>The log as Shift_JIS lines, or Nothing when there is none.</summary>
    Public Function Log() As String()
        Dim logFile As String = Path.Combine(Folder, "FM-CTIv3log.txt")
        Return If(File.Exists(logFile), File.ReadAllLines(logFile, Text.Encoding.GetEncoding("shift_jis")), Nothing)
    End Function

    ''' <summary>Starts the adapter stand-in: COM9 for the program, adapter for the caller-ID messages.</summary>
    Public Sub StartAdapter()
        adapter = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM9 pty,raw,echo=0,link=adapter") With {
            .UseShellExecute = False, .WorkingDirectory = Folder})
        WaitFor(Function() File.Exists(Path.Combine(Folder, "COM9")) AndAlso File.Exists(Path.Combine(Folder, "adapter")))
    End Sub

    ''' <summary>Starts the main window as the program does.</summary>
    Public Function Start() As fm_cti.Form1
        Dim main As New fm_cti.Form1
        main.Show()
        Return main
    End Function

    ''' <summary>
    ''' Sends a caller-ID message from the adapter, and lets the windows run while it is read, so
    ''' that the next one comes as a read of its own.
    ''' </summary>
    Public Sub Ring(ByVal message As String)
        File.WriteAllText(Path.Combine(Folder, "adapter"), message + vbCrLf)
        WaitFor(Function() False, 1)
    End Sub

    ''' <summary>Lets the windows run until the condition holds, at most the given time.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 5) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Answer = DialogResult.Yes
        For Each main As fm_cti.Form1 In Application.OpenForms.OfType(Of fm_cti.Form1).ToList()
            main.Close()
        Next
        answering.Dispose()
        If adapter IsNot Nothing Then
            adapter.Kill()
            adapter.WaitForExit()
        End If
        Console.SetOut(standardOutput)
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.Delete(Folder, True)
    End Sub
End Class
