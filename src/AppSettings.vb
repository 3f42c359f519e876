''' <summary>
''' The program's settings, kept across runs as "key=value" lines. SharedFile is one file for
''' all users of the machine, under the common application data folder.
''' </summary>
Public Class AppSettings
    Public Enum Config
        SharedFile
    End Enum

    Private ReadOnly path As String

    Public Sub New(ByVal store As Config)
        path = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SerialController", "settings.txt")
    End Sub

    ''' <summary>The saved value, or Nothing for a key never saved.</summary>
    Public Function GetSetting(ByVal key As String) As String
        If IO.File.Exists(path) Then
            For Each line As String In IO.File.ReadAllLines(path)
                If line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1)
            Next
        End If
        Return Nothing
    End Function

    Public Sub SaveSetting(ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        If IO.File.Exists(path) Then lines.AddRange(IO.File.ReadAllLines(path))
        lines.RemoveAll(Function(line) line.StartsWith(key & "="))
        lines.Add(key & "=" & value)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        IO.File.WriteAllLines(path, lines)
    End Sub
End Class
