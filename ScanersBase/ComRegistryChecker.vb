' Walks the CLSID, TypeLib and Interface trees under HKEY_CLASSES_ROOT and reports entries whose
' default value is empty or points to something that cannot be found. DoWork runs ScanComRegistry,
' which visits each top-level subkey of the three trees in that order. The Scan*Key methods then
' recurse through every descendant key and hand each path to the matching Check*Entry method,
' which picks a test by the path's last segment. A braced value is looked up in the registry, a
' path-like value goes to GuidValidator.IsMissingPath, and each finding goes to LogEvent, while
' CancelledException is rethrown and other errors are logged through ErrorLogger.
Imports Microsoft.Win32
Imports System.IO

Public Class ComRegistryChecker
    Inherits RegistryConfigBase

    ''' <summary>
    ''' Reports whether a brace-wrapped ID has a key under CLSID, Interface or TypeLib, tried in
    ''' that order, with the first hit winning. One fixed ID is answered True without any lookup. An
    ''' exception other than CancelledException is logged and found stays False, so a failed lookup
    ''' reads as unregistered and the caller reports the entry.
    ''' </summary>
    Private Shared Function IsRegisteredGuid(ByVal guid As String) As Boolean
        Dim found As Boolean = False
        Try
            If guid = "{A96E3DAD-4BF3-47D5-AA31-33A2B66F9CC0}" Then
                Return True
            End If
            If Registry.ClassesRoot.OpenSubKey("CLSID\" & guid) Is Nothing = False Then
                found = True
            ElseIf Registry.ClassesRoot.OpenSubKey("Interface\" & guid) Is Nothing = False Then
                found = True
            ElseIf Registry.ClassesRoot.OpenSubKey("TypeLib\" & guid) Is Nothing = False Then
                found = True
            Else
                Return False
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        ' Reached with True after a hit, or with False when a lookup threw and the error was
        ' logged.
        Return found
    End Function

    ''' <summary>
    ''' Runs three passes in a fixed order: CLSID, then TypeLib, then Interface. Each pass has its
    ''' own Try, so an error while listing one tree is logged and the next pass still runs. A
    ''' missing tree key, however, hits Return and leaves the whole method, so the passes after it
    ''' do not run.
    ''' </summary>
    Private Sub ScanComRegistry()
        SetStatus("CLSID:ClassesRoot")
        ' Checked before any registry work, so a stop requested before the scan starts ends it at
        ' once.
        ThrowIfStopped()
        Try
            Dim clsidKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID")
            If clsidKey Is Nothing Then
                Return
            End If
            ' The names are read once before the loop. A key that disappears afterwards is handled
            ' by ScanClsidKey finding Nothing and skipping it.
            Dim clsidNames() As String = clsidKey.GetSubKeyNames
            Dim clsidIndex As Integer = 0
            Do While clsidIndex < clsidNames.Length
                ' BasePath holds the top-level name of the entry being scanned. It is overwritten
                ' for each entry and keeps the last name when the loop ends.
                BasePath = clsidNames(clsidIndex)
                SetStatus("CLSID:" & BasePath)
                ThrowIfStopped()
                ' A per-entry Try keeps one bad CLSID from stopping the pass: ordinary exceptions
                ' are logged and the loop moves to the next index, while CancelledException is
                ' rethrown to end the scan.
                Try
                    ' Starts the recursive walk at the class key. CheckClsidEntry is applied to
                    ' the descendants of that key, never to the class key itself.
                    ScanClsidKey(BasePath, "CLSID\" & BasePath)
                    ThrowIfStopped()
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                clsidIndex += 1
            Loop
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        Try
            Dim typeLibKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("TypeLib")
            If typeLibKey Is Nothing Then
                Return
            End If
            Dim typeLibNames() As String = typeLibKey.GetSubKeyNames
            Dim typeLibIndex As Integer = 0
            Do While typeLibIndex < typeLibNames.Length
                BasePath = typeLibNames(typeLibIndex)
                SetStatus("TypeLib:" & BasePath)
                ThrowIfStopped()
                Try
                    ' Unlike the CLSID pass, only the full path is passed, because TypeLib checks
                    ' never need the top-level name.
                    ScanTypeLibKey("TypeLib\" & BasePath)
                    ThrowIfStopped()
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                typeLibIndex += 1
            Loop
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        Try
            Dim interfaceKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("Interface")
            If interfaceKey Is Nothing Then
                Return
            End If
            Dim interfaceNames() As String = interfaceKey.GetSubKeyNames
            Dim interfaceIndex As Integer = 0
            Do While interfaceIndex < interfaceNames.Length
                BasePath = interfaceNames(interfaceIndex)
                SetStatus("Interface:" & BasePath)
                ThrowIfStopped()
                Try
                    ' Same per-entry pattern as the two passes above, ending the method after the
                    ' last interface.
                    ScanInterfaceKey("Interface\" & BasePath)
                    ThrowIfStopped()
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                interfaceIndex += 1
            Loop
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the one test chosen by the final segment of keyPath, compared case-insensitively.
    ''' The suffixes are distinct, so at most one branch matches; a path ending in \InprocServer32
    ''' does not end in \InprocServer. Each branch opens the key read-only, reads the default value
    ''' with "" as the fallback and closes the key before testing. If the key cannot be opened,
    ''' Return leaves the method, and no later branch could have matched anyway.
    ''' </summary>
    Private Sub CheckClsidEntry(ByVal clsid As String, ByVal keyPath As String)
        Dim value As String
        Try
            ' For InprocServer32, IsEmptyKey reports an empty key first, and the default value is
            ' then tested as well. An empty default value alone gets no Null message here, unlike
            ' the other branches.
            If keyPath.ToLower.EndsWith("\inprocserver32") Then
                If IsEmptyKey(Registry.ClassesRoot, keyPath) Then
                    LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", "Null InprocServer32", "key")
                End If
                Try
                    Dim serverKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If serverKey Is Nothing Then
                        Return
                    End If
                    ' A default value that is not set comes back as the "" fallback, so "not set"
                    ' and "set to empty" are treated the same way.
                    value = CStr(serverKey.GetValue("", ""))
                    serverKey.Close()
                    If value <> "" Then
                        ' A braced value is checked as a registered COM ID. Any other value goes
                        ' to GuidValidator.IsMissingPath.
                        If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                            If IsRegisteredGuid(value) = False Then
                                ' This finding names CLSID\<clsid> as the key, not keyPath, so it
                                ' points at the class rather than at its InprocServer32 subkey.
                                LogEvent("HKEY_CLASSES_ROOT", "CLSID\" & clsid, "", value, "Invalid InprocServer32", "key")
                            End If
                        ElseIf GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", "CLSID\" & clsid, "", value, "Invalid InprocServer32", "key")
                        End If
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' A ProgID value passes either as a registered braced ID or as the name of a top-level
            ' key under HKEY_CLASSES_ROOT. For example, "Foo.Bar.1" passes only if HKCR\Foo.Bar.1
            ' opens. An empty value is reported as Null ProgID.
            If keyPath.ToLower.EndsWith("\progid") Then
                Try
                    Dim progIdKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If progIdKey Is Nothing Then
                        Return
                    End If
                    value = CStr(progIdKey.GetValue("", ""))
                    progIdKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                            If IsRegisteredGuid(value) = False Then
                                LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, "Invalid ProgID", "key")
                            End If
                        Else
                            Try
                                ' The value is opened as a path relative to the root of
                                ' HKEY_CLASSES_ROOT, so a ProgID containing backslashes is looked
                                ' up as a nested key.
                                If Registry.ClassesRoot.OpenSubKey(value, False) Is Nothing Then
                                    LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, "Invalid ProgID", "key")
                                End If
                            Catch ex As CancelledException
                                Throw
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", "Null ProgID", "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' Uses the same rules as the ProgID branch, with its own messages.
            If keyPath.ToLower.EndsWith("\versionindependentprogid") Then
                Try
                    Dim progIdKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If progIdKey Is Nothing Then
                        Return
                    End If
                    value = CStr(progIdKey.GetValue("", ""))
                    progIdKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                            If IsRegisteredGuid(value) = False Then
                                LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, "Invalid VersionIndependentProgID", "key")
                            End If
                        Else
                            Try
                                If Registry.ClassesRoot.OpenSubKey(value, False) Is Nothing Then
                                    LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, "Invalid VersionIndependentProgID", "key")
                                End If
                            Catch ex As CancelledException
                                Throw
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", "Null VersionIndependentProgID", "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' Only a braced value that IsRegisteredGuid cannot find is flagged. A non-empty value
            ' without braces passes unchecked.
            If keyPath.ToLower.EndsWith("\typelib") Then
                Try
                    Dim typeLibKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If typeLibKey Is Nothing Then
                        Return
                    End If
                    value = CStr(typeLibKey.GetValue("", ""))
                    typeLibKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") AndAlso IsRegisteredGuid(value) = False Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2219, "Invalid TypeLib"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2209, "Null TypeLib"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' DefaultIcon, LocalServer32 and ToolboxBitmap32 values are never checked as IDs; a
            ' non-empty value goes only to GuidValidator.IsMissingPath.
            If keyPath.ToLower.EndsWith("\defaulticon") Then
                Try
                    Dim iconKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If iconKey Is Nothing Then
                        Return
                    End If
                    value = CStr(iconKey.GetValue("", ""))
                    iconKey.Close()
                    If value <> "" Then
                        If GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2211, "Invalid DefaultIcon"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2210, "Null DefaultIcon"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' Unlike the InprocServer32 branch, an empty default value is reported here, and
            ' findings name keyPath itself.
            If keyPath.ToLower.EndsWith("\localserver32") Then
                Try
                    Dim serverKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If serverKey Is Nothing Then
                        Return
                    End If
                    value = CStr(serverKey.GetValue("", ""))
                    serverKey.Close()
                    If value <> "" Then
                        If GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, "Invalid LocalServer32", "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2212, "Null LocalServer32"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            If keyPath.ToLower.EndsWith("\toolboxbitmap32") Then
                Try
                    Dim bitmapKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If bitmapKey Is Nothing Then
                        Return
                    End If
                    value = CStr(bitmapKey.GetValue("", ""))
                    bitmapKey.Close()
                    If value <> "" Then
                        If GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2214, "Invalid ToolboxBitmap32"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2213, "Null ToolboxBitmap32"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' Uses the same rule as the TypeLib branch: braced values must be registered, and
            ' other non-empty values are accepted.
            If keyPath.ToLower.EndsWith("\drophandler") Then
                Try
                    Dim handlerKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If handlerKey Is Nothing Then
                        Return
                    End If
                    value = CStr(handlerKey.GetValue("", ""))
                    handlerKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") AndAlso IsRegisteredGuid(value) = False Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2216, "Invalid DropHandler"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2215, "Null DropHandler"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            ' Uses the same two tests as InprocServer32 (a braced ID or a path), but reports
            ' against keyPath and also reports an empty value.
            If keyPath.ToLower.EndsWith("\inprocserver") Then
                Try
                    Dim serverKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If serverKey Is Nothing Then
                        Return
                    End If
                    value = CStr(serverKey.GetValue("", ""))
                    serverKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                            If IsRegisteredGuid(value) = False Then
                                LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2218, "Invalid InprocServer"), "key")
                            End If
                        ElseIf GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2218, "Invalid InprocServer"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2217, "Null InprocServer"), "key")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk of every key below keyPath: each child path is checked and then descended
    ''' into before the next sibling. This is why an entry deeper than one level, for example
    ''' CLSID\{X}\Foo\ProgID, is still matched by its suffix. Subkey names are read and the parent
    ''' is closed before recursing, and the recursion ends at keys that have no subkeys.
    ''' </summary>
    Private Sub ScanClsidKey(ByVal clsid As String, ByVal keyPath As String)
        Try
            Dim parentKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If parentKey Is Nothing = False Then
                Dim subKeyNames() As String = subKeyNamesOf(parentKey)
                parentKey.Close()
                Dim index As Integer = 0
                Do While index < subKeyNames.Length
                    Dim subKeyName As String = subKeyNames(index)
                    ' A per-child Try means a failure in one branch of the tree is logged and the
                    ' siblings are still visited.
                    Try
                        CheckClsidEntry(clsid, keyPath & "\" & subKeyName)
                        ScanClsidKey(clsid, keyPath & "\" & subKeyName)
                        ThrowIfStopped()
                    Catch ex As CancelledException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                    End Try
                    index += 1
                Loop
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrapper over GetSubKeyNames. The only caller has already checked that key is not
    ''' Nothing.
    ''' </summary>
    Private Shared Function subKeyNamesOf(ByVal key As RegistryKey) As String()
        Return key.GetSubKeyNames
    End Function

    ''' <summary>
    ''' Interface entries have two tests, chosen by suffix. A braced TypeLib value must exist under
    ''' TypeLib\ specifically, which is narrower than IsRegisteredGuid, since that also accepts a
    ''' CLSID or Interface key. A braced ProxyStubClsid32 value goes through IsRegisteredGuid, and a
    ''' non-braced, non-empty value in either branch is not checked.
    ''' </summary>
    Private Sub CheckInterfaceEntry(ByVal keyPath As String)
        Dim value As String
        Try
            If keyPath.ToLower.EndsWith("\typelib") Then
                Try
                    Dim typeLibKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If typeLibKey Is Nothing Then
                        Return
                    End If
                    value = CStr(typeLibKey.GetValue("", ""))
                    typeLibKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") Then
                            Try
                                If Registry.ClassesRoot.OpenSubKey("TypeLib\" & value, False) Is Nothing Then
                                    LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2219, "Invalid TypeLib"), "key")
                                End If
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2209, "Null TypeLib"), "key")
                    End If
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            If keyPath.ToLower.EndsWith("\proxystubclsid32") Then
                Try
                    Dim proxyKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If proxyKey Is Nothing Then
                        Return
                    End If
                    value = CStr(proxyKey.GetValue("", ""))
                    proxyKey.Close()
                    If value <> "" Then
                        If value.StartsWith("{") AndAlso value.EndsWith("}") AndAlso IsRegisteredGuid(value) = False Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2221, "Invalid ProxyStubClsid32"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2220, "Null ProxyStubClsid32"), "key")
                    End If
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same depth-first walk as ScanClsidKey, applying CheckInterfaceEntry to every descendant
    ''' path. There is no per-child Try, but CheckInterfaceEntry and each recursive call catch their
    ''' own ordinary exceptions, so the loop still reaches later siblings.
    ''' </summary>
    Private Sub ScanInterfaceKey(ByVal keyPath As String)
        Try
            Dim parentKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
            If parentKey Is Nothing = False Then
                Dim subKeyNames() As String = parentKey.GetSubKeyNames
                parentKey.Close()
                Dim index As Integer = 0
                Dim subKeyName As String
                Do While index < subKeyNames.Length
                    subKeyName = subKeyNames(index)
                    CheckInterfaceEntry(keyPath & "\" & subKeyName)
                    ScanInterfaceKey(keyPath & "\" & subKeyName)
                    ' Checked after each child, so a stop request is honoured between subtrees
                    ' even deep in the recursion.
                    ThrowIfStopped()
                    index += 1
                Loop
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' TypeLib entries are checked by suffix: the value of a win32 key or a HELPDIR key is passed
    ''' to GuidValidator.IsMissingPath, and an empty value in either is reported.
    ''' </summary>
    Private Sub CheckTypeLibEntry(ByVal keyPath As String)
        Dim value As String
        Try
            If keyPath.ToLower.EndsWith("\win32") Then
                Try
                    Dim win32Key As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If win32Key Is Nothing Then
                        Return
                    End If
                    value = CStr(win32Key.GetValue("", ""))
                    win32Key.Close()
                    If value <> "" Then
                        ' A value whose last segment is a single character has that segment
                        ' removed before the test. For example, "C:\Lib\types.tlb\2" has the file
                        ' name "2", so "C:\Lib\types.tlb" is tested instead. A real file name of
                        ' one character is stripped the same way.
                        If Path.GetFileName(value).Length = 1 Then
                            value = Path.GetDirectoryName(value)
                        End If
                        If GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2223, "Invalid Win32"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2222, "Null Win32"), "key")
                    End If
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If

            If keyPath.ToLower.EndsWith("\helpdir") Then
                Try
                    Dim helpKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
                    If helpKey Is Nothing Then
                        Return
                    End If
                    value = CStr(helpKey.GetValue("", ""))
                    helpKey.Close()
                    If value <> "" Then
                        If GuidValidator.IsMissingPath(value) Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", value, Localizer.GetString(2225, "Invalid HELPDIR"), "key")
                        End If
                    Else
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2224, "Null HELPDIR"), "key")
                    End If
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same depth-first walk as ScanInterfaceKey, with CheckTypeLibEntry applied to every
    ''' descendant. A nested path such as TypeLib\{X}\1.0\0\win32 is reached by recursion and
    ''' matched by its suffix.
    ''' </summary>
    Private Sub ScanTypeLibKey(ByVal keyPath As String)
        Try
            Dim parentKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath, False)
            If parentKey Is Nothing = False Then
                Dim subKeyNames() As String = parentKey.GetSubKeyNames
                parentKey.Close()
                Dim index As Integer = 0
                Dim subKeyName As String
                Do While index < subKeyNames.Length
                    subKeyName = subKeyNames(index)
                    CheckTypeLibEntry(keyPath & "\" & subKeyName)
                    ScanTypeLibKey(keyPath & "\" & subKeyName)
                    ThrowIfStopped()
                    index += 1
                Loop
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The override that runs the scan. All work, including the CancelledException raised by a stop
    ''' request, passes through ScanComRegistry.
    ''' </summary>
    Protected Overrides Sub DoWork()
        ScanComRegistry()
    End Sub
End Class
