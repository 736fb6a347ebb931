''' <summary>
''' Looks for software keys under HKEY_LOCAL_MACHINE\SOFTWARE and then HKEY_CURRENT_USER\SOFTWARE,
''' and reports a top-level key when every key in its subtree gives a True HasNoValues result.
''' DoWork calls ScanSoftware, which lists the top-level names and skips four of them. For each
''' other name it runs CheckKey on the key and ScanSubKeys over its descendants, both folding
''' results into the shared checkResult flag before LogEvent is decided. ThrowIfStopped is checked
''' at each level, so a stop request raises CancelledException, which every handler rethrows; other
''' errors are logged and the walk moves on. RootKey and BasePath come from the base class and are
''' overwritten for each top-level key.
''' </summary>
Public Class SoftwareRegistryScanner
    Inherits RegistryConfigBase

    ''' <summary>
    ''' Accumulated with And across one top-level subtree. ScanSoftware resets it to True before the
    ''' next top-level key, so results never carry over.
    ''' </summary>
    Private checkResult As Boolean = True

#Region "Programs"
    ''' <summary>
    ''' Handles one key without recursing; errors other than cancellation are logged here so one
    ''' unreadable key does not end the subtree walk.
    ''' </summary>
    Private Sub CheckKey(ByVal hive As Microsoft.Win32.RegistryKey, ByVal keyPath As String)
        Try
            ThrowIfStopped()
            SetStatus("Software: " & keyPath) 'update status
            ' A single False anywhere in the subtree keeps this False until the reset. If
            ' HasNoValues throws, the value is left unchanged.
            checkResult = checkResult And HasNoValues(hive, keyPath)

        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Private Sub ScanSubKeys(ByVal hive As Microsoft.Win32.RegistryKey, ByVal keyPath As String)
        Dim subKey As Microsoft.Win32.RegistryKey
        Dim subKeyName As String
        Dim subKeyNames() As String
        Dim index As Integer

        Try

            ' The children of this exact path are never walked. ScanSoftware still runs CheckKey on
            ' the key itself.
            If keyPath = "SOFTWARE\Wow6432Node" Then
            Else
                subKey = hive.OpenSubKey(keyPath)
                If Not subKey Is Nothing Then
                    ' Names are read and the handle closed before recursing, so no parent handle
                    ' stays open while descendants are visited.
                    subKeyNames = subKey.GetSubKeyNames
                    subKey.Close()
                    For index = 0 To subKeyNames.Length - 1
                        subKeyName = subKeyNames(index)
                        ' A failure on one child is logged here and the loop moves on to its
                        ' siblings.
                        Try
                            ThrowIfStopped()
                            SetStatus("Software: " & keyPath & "\" & subKeyName) 'update status
                            ' Each descendant is checked once here; the top-level key itself is
                            ' checked by the caller, so CheckKey and ScanSubKeys together cover
                            ' the whole subtree.
                            Me.CheckKey(hive, keyPath & "\" & subKeyName)
                            Me.ScanSubKeys(hive, keyPath & "\" & subKeyName)
                        Catch ex As CancelledException
                            Throw
                        Catch ex As Exception
                            ErrorLogger.LogError(ex)
                        End Try
                    Next
                End If
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Protected Overrides Sub DoWork()
        ScanSoftware()
    End Sub

    Public Sub ScanSoftware()
        Dim machineKeyNames() As String
        Dim machineIndex As Integer

        SetStatus("Software: " & "SOFTWARE") 'update status
        ThrowIfStopped()
        Try
            ' Opened read-only, and closed as soon as its subkey names are copied.
            RootKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(("SOFTWARE"))
            If Not RootKey Is Nothing Then
                machineKeyNames = RootKey.GetSubKeyNames
                RootKey.Close()
                For machineIndex = 0 To machineKeyNames.Length - 1
                    BasePath = machineKeyNames(machineIndex)
                    SetStatus("Software: " & "SOFTWARE\" & BasePath) 'update status
                    ThrowIfStopped()
                    ' Lower-casing makes the skip list case-insensitive, so Microsoft and
                    ' MICROSOFT are both left out.
                    Select Case BasePath.ToLower
                        Case "classes"
                        Case "microsoft"
                        Case "policies"
                        Case "windows 3.1 migration status"
                        Case Else
                            Me.CheckKey(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\" & BasePath)
                            Me.ScanSubKeys(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\" & BasePath)
                            ' E.g. SOFTWARE\Foo with one child Bar: True from both keys leaves
                            ' checkResult True and Foo is reported; False from Bar stops the
                            ' report.
                            If checkResult Then
                                LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\" & BasePath, "", "", "Invalid Software")
                            End If
                            checkResult = True
                    End Select
                Next
            End If

        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try

        ' A separate Try so that a logged failure in the machine pass still lets the user pass
        ' run.
        Try
            Dim userKeyNames() As String
            Dim userIndex As Integer

            RootKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(("SOFTWARE"))
            If Not RootKey Is Nothing Then
                userKeyNames = RootKey.GetSubKeyNames
                RootKey.Close()
                For userIndex = 0 To userKeyNames.Length - 1
                    BasePath = userKeyNames(userIndex)
                    SetStatus("Software: " & "SOFTWARE\" & BasePath) 'update status
                    ThrowIfStopped()
                    Select Case BasePath.ToLower
                        Case "classes"
                        Case "microsoft"
                        Case "policies"
                        Case "windows 3.1 migration status"
                        Case Else
                            Me.CheckKey(Microsoft.Win32.Registry.CurrentUser, "SOFTWARE\" & BasePath)
                            Me.ScanSubKeys(Microsoft.Win32.Registry.CurrentUser, "SOFTWARE\" & BasePath)
                            If checkResult Then
                                LogEvent("HKEY_CURRENT_USER", "SOFTWARE\" & BasePath, "", "", "Invalid Software")
                            End If
                            checkResult = True
                    End Select
                Next
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub
#End Region
End Class
