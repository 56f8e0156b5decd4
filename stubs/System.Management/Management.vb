' Stand-in for WMI (System.Management), whose queries throw NotImplementedException under Mono. It
' holds only what Form2 calls, and answers Win32_PNPEntity with the serial ports that the program
' can open by a COM name here: under Mono a port name is a path, so these are the COMn entries of
' the working directory that are character devices. The query's Name like '…' condition applies.

Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementObjectSearcher
        Inherits ComponentModel.Component
        Private ReadOnly query As String

        Public Sub New(ByVal queryString As String)
            query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New ManagementObjectCollection
            If Not Regex.IsMatch(query, "\bfrom\s+Win32_PNPEntity\b", RegexOptions.IgnoreCase) Then
                Return found
            End If

            ' WQL LIKE: % is any run of characters, _ is one character, case ignored.
            Dim nameLike As Regex = Nothing
            Dim condition As Match = Regex.Match(query, "\bName\s+like\s+'([^']*)'", RegexOptions.IgnoreCase)
            If condition.Success Then
                Dim pattern As String = Regex.Escape(condition.Groups(1).Value).Replace("%", ".*").Replace("_", ".")
                nameLike = New Regex("^" + pattern + "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            End If

            Dim paths() As String = IO.Directory.GetFileSystemEntries(IO.Directory.GetCurrentDirectory(), "COM*")
            Array.Sort(paths, StringComparer.Ordinal)
            For Each path As String In paths
                Dim port As String = IO.Path.GetFileName(path)
                If Not Regex.IsMatch(port, "^COM[0-9]+$") Then
                    Continue For
                End If
                Try
                    If New Mono.Unix.UnixFileInfo(path).FileType <> Mono.Unix.FileTypes.CharacterDevice Then
                        Continue For
                    End If
                Catch ex As Exception
                    ' A link whose device is gone.
                    Continue For
                End Try
                Dim name As String = "通信ポート (" + port + ")"
                If nameLike Is Nothing OrElse nameLike.IsMatch(name) Then
                    found.Add(New ManagementObject(name))
                End If
            Next
            Return found
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ComponentModel.Component
        Private ReadOnly properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal name As String)
            properties("Name") = name
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return properties(propertyName)
            End Get
        End Property
    End Class
End Namespace
