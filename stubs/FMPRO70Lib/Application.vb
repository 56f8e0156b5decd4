' Stand-in for FileMaker Pro, the host program that the caller numbers are handed to, and for its
' COM type library FMPRO70Lib. It holds only what Form1.fmcallscript calls. Nothing of the
' database is kept: each open and each script run is reported on standard output.
' Run as a program, it stands in for the database file 着信顧客管理.fmp12: copied there and made
' executable, it reports that the file was opened.

Module Database
    Sub Main(ByVal args() As String)
        Console.WriteLine("FileMaker stand-in: opened " + IO.Path.GetFileName(Environment.GetCommandLineArgs()(0)))
    End Sub
End Module

<System.Runtime.InteropServices.ProgId("FMPRO.Application")>
Public Class Application
    Public ReadOnly Property Documents As New Documents
    Public Property Visible As Boolean
End Class

Public Class Documents
    Private last As Document

    ''' <summary>Opens the file as FileMaker would: a file that isn't there is an error.</summary>
    Public Function Open(ByVal path As String, ByVal account As String, ByVal password As String) As Document
        If Not IO.File.Exists(path) Then
            Throw New System.Runtime.InteropServices.COMException(path + " が見つかりません。")
        End If
        Console.WriteLine("FileMaker stand-in: opened " + path + " as " + account)
        last = New Document(path)
        Return last
    End Function

    ''' <summary>The document opened last, or Nothing before any.</summary>
    Public ReadOnly Property Active As Document
        Get
            Return last
        End Get
    End Property
End Class

Public Class Document
    Private ReadOnly path As String

    Friend Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>Runs the named script. The paste script pastes the clipboard text.</summary>
    Public Sub DoFMScript(ByVal name As String)
        Console.WriteLine("FileMaker stand-in: ran script " + name + " in " + path + " with " + System.Windows.Forms.Clipboard.GetText())
    End Sub
End Class
