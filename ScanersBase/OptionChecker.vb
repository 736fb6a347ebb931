''' <summary>
''' The scan options, read from the program's settings (AppSettings). Every option is on until
''' the user turns it off, except ScanQuick, which would skip the walk of the drive.
''' </summary>
Public NotInheritable Class OptionChecker

    Public Shared Function IsOptionOn(ByVal key As String) As Boolean
        Return AppSettings.GetValue(key, key <> "ScanQuick")
    End Function

End Class
