Imports Microsoft.Win32

''' <summary>
''' IsReportable tells whether a registry finding may be reported; DeleteFinding fixes one by deleting it.
''' </summary>
Friend NotInheritable Class KeyValidator

    ''' <summary>
    ''' The program's own settings key and the keys below it are never reported.
    ''' </summary>
    Public Shared Function IsReportable(ByVal hive As String, ByVal keyPath As String) As Boolean
        Dim own As String = AppSettings.KeyPath.ToLower()
        keyPath = keyPath.ToLower()
        Return Not (hive = "HKEY_CURRENT_USER" AndAlso (keyPath = own OrElse keyPath.StartsWith(own & "\")))
    End Function

    ''' <summary>
    ''' A finding that names a value, or is of the "value" kind, loses that value; any other loses
    ''' its whole key.
    ''' </summary>
    Public Shared Sub DeleteFinding(ByVal hive As String, ByVal keyPath As String, ByVal valueName As String, ByVal kind As String)
        Dim root As RegistryKey = OpenHive(hive)
        If valueName <> "" OrElse kind = "value" Then
            Using key As RegistryKey = root.OpenSubKey(keyPath, True)
                If key IsNot Nothing Then key.DeleteValue(valueName, False)
            End Using
        Else
            root.DeleteSubKeyTree(keyPath, False)
        End If
    End Sub

    Private Shared Function OpenHive(ByVal hive As String) As RegistryKey
        Select Case hive
            Case "HKEY_CLASSES_ROOT"
                Return Registry.ClassesRoot
            Case "HKEY_CURRENT_USER"
                Return Registry.CurrentUser
            Case "HKEY_LOCAL_MACHINE"
                Return Registry.LocalMachine
            Case "HKEY_USERS"
                Return Registry.Users
            Case Else
                Throw New ArgumentException(hive)
        End Select
    End Function

End Class
