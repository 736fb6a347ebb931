Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' A shortcut (.lnk) file read through the shell's ShellLink object; GetTargetPath() gives its target path.
''' Where COM is absent the constructor throws, and callers catch it.
''' </summary>
Friend Class ShellLink

    Private ReadOnly link As Object

    Public Sub New(ByVal linkFile As String)
        link = Activator.CreateInstance(Type.GetTypeFromCLSID(New Guid("00021401-0000-0000-C000-000000000046"), True))
        CType(link, ComTypes.IPersistFile).Load(linkFile, 0)
    End Sub

    Public Function GetTargetPath() As String
        Dim target As New StringBuilder(260)
        Dim data As New ShellInterop.FileFindData()
        CType(link, ShellInterop.IShellLinkA).GetPath(target, target.Capacity, data, 0)
        Return target.ToString()
    End Function

End Class
