Imports System.IO

Namespace Global.TCINIAccess

    Public Class TCINIAccess
        Public Property INIPath As String = ""

        ''' <summary>
        ''' Reads Key in Section of the INI file at Path, as GetPrivateProfileString does: section
        ''' and key ignore case, and DefaultValue comes back when the file, section or key is missing.
        ''' </summary>
        Public Function ReadINI(ByVal Path As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
            Dim lines As String()
            Try
                lines = File.ReadAllLines(Path)
            Catch ex As IOException
                ' A missing file or folder.
                Return DefaultValue
            End Try
            Dim inSection As Boolean = False
            For Each rawLine As String In lines
                Dim line As String = rawLine.Trim
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim, Section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                    Dim name As String = line.Substring(0, line.IndexOf("=")).Trim
                    If String.Equals(name, Key, StringComparison.OrdinalIgnoreCase) Then
                        Return line.Substring(line.IndexOf("=") + 1).Trim
                    End If
                End If
            Next
            Return DefaultValue
        End Function
    End Class

End Namespace
