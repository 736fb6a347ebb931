Imports Microsoft.Win32

''' <summary>
''' Opens the registry editor at a key. Regedit starts at the key it showed last, so that key is
''' written to its LastKey first; it selects keys only, so the value name is not used.
''' </summary>
Friend NotInheritable Class RegeditLauncher

    Public Shared Sub OpenAt(ByVal key As String, ByVal valueName As String)
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Applets\Regedit", "LastKey", key)
        Process.Start("regedit.exe")
    End Sub

End Class
