Imports System.Text.RegularExpressions

''' <summary>
''' Tells registry data that names a missing file or folder. The text may hold environment
''' variables, a quoted path with arguments after it, an unquoted path with arguments, or an icon
''' index (",0"). Text that is no rooted path (a drive letter, or off Windows a leading /) is never
''' reported: a ProgID, a GUID, a number, a bare file name.
''' </summary>
Friend NotInheritable Class GuidValidator

    Public Shared Function IsMissingPath(ByVal text As String) As Boolean
        If text Is Nothing Then Return False
        Dim candidate As String = Environment.ExpandEnvironmentVariables(text).Trim()
        If candidate.StartsWith("""") Then
            Dim closing As Integer = candidate.IndexOf(""""c, 1)
            candidate = If(closing > 0, candidate.Substring(1, closing - 1), candidate.Substring(1))
        End If
        candidate = Regex.Replace(candidate, ",\s*-?\d+$", "")
        If Not (Regex.IsMatch(candidate, "^[A-Za-z]:\\") OrElse (Path.DirectorySeparatorChar = "/"c AndAlso candidate.StartsWith("/"))) Then Return False
        If candidate.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then Return False
        If File.Exists(candidate) OrElse Directory.Exists(candidate) Then Return False
        ' An unquoted path may be followed by arguments: it exists when a part before a space does.
        Dim space As Integer = candidate.IndexOf(" "c)
        While space > 0
            Dim head As String = candidate.Substring(0, space)
            If File.Exists(head) OrElse Directory.Exists(head) Then Return False
            space = candidate.IndexOf(" "c, space + 1)
        End While
        Return True
    End Function

End Class
