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
        Dim p As String = Environment.ExpandEnvironmentVariables(text).Trim()
        If p.StartsWith("""") Then
            Dim closing As Integer = p.IndexOf(""""c, 1)
            p = If(closing > 0, p.Substring(1, closing - 1), p.Substring(1))
        End If
        p = Regex.Replace(p, ",\s*-?\d+$", "")
        If Not (Regex.IsMatch(p, "^[A-Za-z]:\\") OrElse (Path.DirectorySeparatorChar = "/"c AndAlso p.StartsWith("/"))) Then Return False
        If p.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then Return False
        If File.Exists(p) OrElse Directory.Exists(p) Then Return False
        ' An unquoted path may be followed by arguments: it exists when a part before a space does.
        Dim space As Integer = p.IndexOf(" "c)
        While space > 0
            Dim head As String = p.Substring(0, space)
            If File.Exists(head) OrElse Directory.Exists(head) Then Return False
            space = p.IndexOf(" "c, space + 1)
        End While
        Return True
    End Function

End Class
