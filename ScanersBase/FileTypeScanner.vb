' Walks HKEY_CLASSES_ROOT and the current user's Explorer FileExts key, and logs file-type,
' extension and verb entries that are empty or that point at keys or CLSIDs that do not exist.
' ScanFileTypes handles the top-level HKCR keys. It sends extension keys with an empty default
' through CheckFileTypeValues and CheckFileTypeSubKeys, sends other keys through CheckFileTypeKey
' and ScanFileTypeKeys, and then checks the FileExts subtrees with ScanFileExtKeys;
' ScanFileExtensions then checks each FileExts entry's OpenWithList and OpenWithProgids. The
' recursive walkers report back only through the flags extensionHasValue, fileTypeHasValue and
' fileExtsValid, so each caller sets its flag just before a walk and reads it just after.
' BasePath, RootKey and ValueData are inherited and are overwritten as the scan moves;
' CancelledException is rethrown, while other exceptions are logged and the scan goes on to the
' next key.
Imports Microsoft.Win32

Public Class FileTypeScanner
    Inherits RegistryConfigBase

    ''' <summary>
    ''' extensionHasValue turns True when any string value under an extension key is non-empty, and
    ''' fileTypeHasValue does the same for a file-type key tree. fileExtsValid stays True only while
    ''' HasNoValues returns True for each FileExts subkey visited, and the walk stops once it turns
    ''' False.
    ''' </summary>
    Private extensionHasValue, fileTypeHasValue, fileExtsValid As Boolean

    ''' <summary>
    ''' Reports whether HKCR\CLSID\&lt;clsid&gt; can be opened, using the argument as given with its
    ''' braces. Any failure other than cancellation is logged and counted as missing, so a CLSID
    ''' that cannot be read is reported like one that does not exist.
    ''' </summary>
    Private Shared Function ClsidExists(ByVal clsid As String) As Boolean
        Try
            If (Registry.ClassesRoot.OpenSubKey("CLSID\" & clsid) Is Nothing) Then Return False
            Return True
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads every value of one key below an extension and sets extensionHasValue when any string
    ''' value is non-empty; non-empty data that GuidValidator.IsMissingPath flags is logged as an
    ''' invalid file type. A key that cannot be opened is skipped silently, and the inherited
    ''' RootKey is replaced by this key.
    ''' </summary>
    Private Sub CheckFileTypeValues(ByVal keyPath As String)
        SetStatus("File Type: " & keyPath)
        ThrowIfStopped()
        Try
            RootKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If RootKey Is Nothing Then Exit Sub
            Dim valueNames As String() = RootKey.GetValueNames
            For i As Integer = 0 To valueNames.Length - 1
                Dim name As String = valueNames(i)
                ' Reset for every value so that the previous value's data is not tested again when
                ' this one is not a string or fails to read.
                ValueData = ""
                Try
                    ' Only REG_SZ values are read. For values of other kinds ValueData stays
                    ' empty.
                    If RootKey.GetValueKind(name) = RegistryValueKind.String Then
                        ValueData = RootKey.GetValue(name, "")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                ' Empty strings neither count toward extensionHasValue nor get checked.
                If ValueData <> "" Then
                    extensionHasValue = True
                    If GuidValidator.IsMissingPath(ValueData) Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, name, ValueData, Localizer.GetString(2229, "Invalid File Type"))
                    End If
                End If
            Next
            RootKey.Close()
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk under an extension key: each subkey's values are checked before its own
    ''' subkeys are walked, and a key that cannot be opened ends that branch quietly.
    ''' </summary>
    Private Sub CheckFileTypeSubKeys(ByVal keyPath As String)
        Try
            Dim key As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If key Is Nothing Then Exit Sub
            Dim subKeyNames As String() = key.GetSubKeyNames
            ' The handle is closed before recursing, so it is not held open while the subtree
            ' below is walked.
            key.Close()
            For i As Integer = 0 To subKeyNames.Length - 1
                Dim subKeyName As String = subKeyNames(i)
                CheckFileTypeValues(keyPath & "\" & subKeyName)
                CheckFileTypeSubKeys(keyPath & "\" & subKeyName)
                ' Checked after each whole subtree, so a stop request is also noticed between
                ' branches and not only inside CheckFileTypeValues.
                ThrowIfStopped()
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the HasNoValues result for one FileExts descendant; once a descendant has values,
    ''' fileExtsValid goes False and the walk in ScanFileExtKeys ends.
    ''' </summary>
    Private Sub CheckFileExtEntries(ByVal keyPath As String)
        fileExtsValid = HasNoValues(Registry.CurrentUser, keyPath)
    End Sub

    ''' <summary>
    ''' Walks one extension's FileExts subtree only while fileExtsValid is True. Once it is False,
    ''' the loop exits at its next subkey, in this call and in every call up the recursion. For
    ''' example, with subkeys A and B where A has values, A sets the flag False and B is never
    ''' visited.
    ''' </summary>
    Private Sub ScanFileExtKeys(ByVal keyPath As String)
        Try
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyPath)
            If key Is Nothing Then Exit Sub
            Dim subKeyNames As String() = key.GetSubKeyNames
            key.Close()
            For i As Integer = 0 To subKeyNames.Length - 1
                Dim subKeyName As String = subKeyNames(i)
                If fileExtsValid = True Then
                    CheckFileExtEntries(keyPath & "\" & subKeyName)
                    ScanFileExtKeys(keyPath & "\" & subKeyName)
                    ThrowIfStopped()
                Else
                    Exit Sub
                End If
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one HKCR path inside a file type. It reads the default value once and judges it by
    ''' the path's last segment, then scans the key's values as CheckFileTypeValues does, but sets
    ''' fileTypeHasValue and logs "Invalid FileType". At most one suffix test can match, because
    ''' each needs a distinct whole final segment.
    ''' </summary>
    Private Sub CheckFileTypeKey(ByVal keyPath As String)
        SetStatus("File Type: " & keyPath)
        ThrowIfStopped()
        Try
            Dim defaultValue As String = ""
            Try
                Dim key As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath)
                If key IsNot Nothing Then
                    defaultValue = key.GetValue("", "")
                    key.Close()
                End If
            Catch ex As Exception
                ' If the key cannot be opened or read, defaultValue stays "", so the suffix checks
                ' below treat the key as having no default value.
                ErrorLogger.LogError(ex)
            End Try
            Try
                ' Lowercased so that, for example, "txtfile\DefaultIcon" matches; the leading
                ' backslash means only a whole final segment counts.
                If keyPath.ToLower.EndsWith("\defaulticon") Then
                    If defaultValue = "" Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2210, "Null DefaultIcon"))
                    End If
                End If
                If keyPath.ToLower.EndsWith("\command") Then
                    If defaultValue = "" Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2230, "Null Command"))
                    End If
                End If
                ' Only a default in braces is looked up under CLSID; a non-empty default without
                ' braces is accepted as it is.
                If keyPath.ToLower.EndsWith("\clsid") Then
                    If defaultValue = "" Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2231, "Null FileType CLSID"))
                    ElseIf defaultValue.StartsWith("{") AndAlso defaultValue.EndsWith("}") Then
                        If ClsidExists(defaultValue) = False Then
                            LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2232, "Null CLSID"))
                        End If
                    End If
                End If
                If keyPath.ToLower.EndsWith("\curver") Then
                    If defaultValue = "" Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2233, "Null CurVer"))
                    ElseIf Registry.ClassesRoot.OpenSubKey(defaultValue) Is Nothing Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", defaultValue, Localizer.GetString(2234, "Invalid CurVer"))
                    End If
                End If
                If keyPath.ToLower.EndsWith("\shellnew") Then
                    If IsEmptyKey(Registry.ClassesRoot, keyPath) = True Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2235, "Null ShellNew"))
                    End If
                End If
                If keyPath.ToLower.EndsWith("\open") Then
                    If IsEmptyKey(Registry.ClassesRoot, keyPath) = True Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2236, "Null Open"))
                    End If
                End If
                If keyPath.ToLower.EndsWith("\print") Then
                    If IsEmptyKey(Registry.ClassesRoot, keyPath) = True Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2237, "Null Print"))
                    End If
                End If
                ' Tested on its own because a path ending in "\printto" does not end in "\print",
                ' so the earlier test never catches it.
                If keyPath.ToLower.EndsWith("\printto") Then
                    If IsEmptyKey(Registry.ClassesRoot, keyPath) = True Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, "", "", Localizer.GetString(2238, "Null PrintTo"))
                    End If
                End If
                ' Handler subkeys named like a braced CLSID are checked directly against
                ' HKCR\CLSID. Other handler subkeys must have a default value, and that value is
                ' checked against CLSID only when it is in braces.
                If keyPath.ToLower.EndsWith("\contextmenuhandlers") Then
                    Dim handlersKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath)
                    If handlersKey IsNot Nothing Then
                        Dim handlerNames As String() = handlersKey.GetSubKeyNames
                        handlersKey.Close()
                        For i As Integer = 0 To handlerNames.Length - 1
                            Dim handlerName As String = handlerNames(i)
                            If handlerName.StartsWith("{") AndAlso handlerName.EndsWith("}") Then
                                If Registry.ClassesRoot.OpenSubKey("CLSID\" & handlerName) Is Nothing Then
                                    LogEvent("HKEY_CLASSES_ROOT", keyPath & "\" & handlerName, "", "", "Null ContextMenuHandlers")
                                End If
                            Else
                                Dim handlerKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath & "\" & handlerName)
                                If handlerKey IsNot Nothing Then
                                    defaultValue = handlerKey.GetValue("", "")
                                    handlerKey.Close()
                                    If defaultValue = "" Then
                                        LogEvent("HKEY_CLASSES_ROOT", keyPath & "\" & handlerName, "", "", "Null ContextMenuHandlers")
                                    ElseIf defaultValue.StartsWith("{") AndAlso defaultValue.EndsWith("}") Then
                                        If Registry.ClassesRoot.OpenSubKey("CLSID\" & defaultValue) Is Nothing Then
                                            LogEvent("HKEY_CLASSES_ROOT", keyPath & "\" & handlerName, "", defaultValue, "Invalid ContextMenuHandlers")
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As CancelledException
                Throw
            Catch ex As Exception
                ErrorLogger.LogError(ex)
            End Try
            ' This value pass runs even when a suffix check above raised an error, because that
            ' block logs its errors in its own Try.
            RootKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If RootKey Is Nothing Then Exit Sub
            Dim valueNames As String() = RootKey.GetValueNames
            For i As Integer = 0 To valueNames.Length - 1
                Dim name As String = valueNames(i)
                ValueData = ""
                Try
                    If RootKey.GetValueKind(name) = RegistryValueKind.String Then
                        ValueData = RootKey.GetValue(name, "")
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                ' Any non-empty string value anywhere in the file type's tree marks the type as
                ' having a value, which keeps ScanFileTypes from logging "Null File Type".
                If ValueData <> "" Then
                    fileTypeHasValue = True
                    If GuidValidator.IsMissingPath(ValueData) Then
                        LogEvent("HKEY_CLASSES_ROOT", keyPath, name, ValueData, Localizer.GetString(2239, "Invalid FileType"))
                    End If
                End If
            Next
            RootKey.Close()
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pre-order walk: each subkey is checked by CheckFileTypeKey before its children are walked.
    ''' The handle is closed before recursing, as in CheckFileTypeSubKeys.
    ''' </summary>
    Private Sub ScanFileTypeKeys(ByVal keyPath As String)
        Try
            Dim key As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If key Is Nothing Then Exit Sub
            Dim subKeyNames As String() = key.GetSubKeyNames
            key.Close()
            For i As Integer = 0 To subKeyNames.Length - 1
                Dim subKeyName As String = subKeyNames(i)
                CheckFileTypeKey(keyPath & "\" & subKeyName)
                ScanFileTypeKeys(keyPath & "\" & subKeyName)
                ThrowIfStopped()
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ScanFileTypes runs first, then ScanFileExtensions. Both share BasePath and RootKey, so they must not run
    ''' concurrently on one instance.
    ''' </summary>
    Protected Overrides Sub DoWork()
        ScanFileTypes()
        ScanFileExtensions()
    End Sub

    ''' <summary>
    ''' The first phase covers every top-level HKCR key and the second covers the per-user FileExts
    ''' entries. Each key has its own Try, so a failure on one key is logged without stopping the
    ''' rest.
    ''' </summary>
    Public Sub ScanFileTypes()
        SetStatus("File Type: ClassesRoot")
        ThrowIfStopped()
        Try
            Dim keyNames As String() = Registry.ClassesRoot.GetSubKeyNames
            For i As Integer = 0 To keyNames.Length - 1
                BasePath = keyNames(i)
                Try
                    ' Names are compared in lowercase. The empty branches skip these top-level
                    ' keys entirely, and every other name is checked.
                    Dim lowerName As String = BasePath.ToLower
                    If lowerName = "clsid" Then
                    ElseIf lowerName = "interface" Then
                    ElseIf lowerName = "typelib" Then
                    ElseIf lowerName = "local settings" Then
                    ElseIf lowerName = "wow6432node" Then
                    ElseIf lowerName = "record" Then
                    ElseIf lowerName = "*" Then
                    ElseIf lowerName = "licenses" Then
                    Else
                        SetStatus("File Type: ClassesRoot\" & BasePath)
                        ThrowIfStopped()
                        ' IsEmptyKey is tested first; a key it reports is logged as "Null
                        ' FileType" and not examined further.
                        If IsEmptyKey(Registry.ClassesRoot, BasePath) = True Then
                            LogEvent("HKEY_CLASSES_ROOT", BasePath, "", "", "Null FileType")
                        ElseIf BasePath.StartsWith(".") Then
                            RootKey = Registry.ClassesRoot.OpenSubKey(BasePath)
                            If RootKey IsNot Nothing Then
                                If RootKey.GetValue("", "") <> "" Then
                                    If Registry.ClassesRoot.OpenSubKey(CStr(RootKey.GetValue("", ""))) Is Nothing Then
                                        LogEvent("HKEY_CLASSES_ROOT", BasePath, "", CStr(RootKey.GetValue("", "")), "Invalid File Extension")
                                    End If
                                Else
                                    ' Cleared before the walk. CheckFileTypeValues and
                                    ' CheckFileTypeSubKeys only ever set it to True, so it ends
                                    ' True if any string value in the tree is non-empty.
                                    extensionHasValue = False
                                    CheckFileTypeValues(BasePath)
                                    CheckFileTypeSubKeys(BasePath)
                                    If extensionHasValue = False Then
                                        LogEvent("HKEY_CLASSES_ROOT", BasePath, "", "", Localizer.GetString(2240, "Null File Extension"))
                                    End If
                                End If
                            End If
                        Else
                            ' Same pattern for a file type: the key itself is checked by
                            ' CheckFileTypeKey, then every descendant through ScanFileTypeKeys.
                            fileTypeHasValue = False
                            CheckFileTypeKey(BasePath)
                            ScanFileTypeKeys(BasePath)
                            If fileTypeHasValue = False Then
                                LogEvent("HKEY_CLASSES_ROOT", BasePath, "", "", Localizer.GetString(2241, "Null File Type"))
                            End If
                        End If
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        ' Second phase: a FileExts entry counts as invalid when it and every descendant have no
        ' values.
        SetStatus("File Type: HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")
        ThrowIfStopped()
        Try
            Dim fileExtsKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")
            ' If this user has no FileExts key, the method returns here normally, so DoWork still
            ' goes on to ScanFileExtensions.
            If fileExtsKey Is Nothing Then Exit Sub
            Dim extNames As String() = fileExtsKey.GetSubKeyNames
            For i As Integer = 0 To extNames.Length - 1
                BasePath = extNames(i)
                Try
                    SetStatus("File Type: HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath)
                    ThrowIfStopped()
                    ' When IsEmptyKey reports the extension key, it is logged directly and its
                    ' subkeys are not walked.
                    If IsEmptyKey(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath) = True Then
                        LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath, "", "", "Invalid FileExt")
                    ElseIf HasNoValues(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath) = True Then
                        ' Starts True so ScanFileExtKeys can turn it False at the first descendant
                        ' with values. If it is still True afterwards, every visited descendant
                        ' had no values, and the entry is logged.
                        fileExtsValid = True
                        ScanFileExtKeys("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath)
                        If fileExtsValid = True Then
                            LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath, "", "", "Invalid FileExt")
                        End If
                        ' Left True after each entry, which is the same state the flag needs
                        ' before the next entry's walk.
                        fileExtsValid = True
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each FileExts extension, checks the application names in OpenWithList and the ProgIDs in
    ''' OpenWithProgids against HKCR. It logs the extension itself when neither list was found with
    ''' values.
    ''' </summary>
    Public Sub ScanFileExtensions()
        SetStatus("File Extension: Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")
        ThrowIfStopped()
        Try
            RootKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")
            If RootKey Is Nothing Then Exit Sub
            Dim extNames As String() = RootKey.GetSubKeyNames
            For i As Integer = 0 To extNames.Length - 1
                ' These flags are reset per extension. They become True only when the matching
                ' subkey exists and HasNoValues returns False for it.
                Dim hasOpenWithList As Boolean = False
                Dim hasOpenWithProgids As Boolean = False
                BasePath = extNames(i)
                SetStatus("File Extension: Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath)
                ThrowIfStopped()
                Try
                    ' In OpenWithList, every value except one named MRUList (compared in
                    ' lowercase) must name an existing HKCR\Applications subkey; for example,
                    ' "a"="editor.exe" needs HKCR\Applications\editor.exe.
                    Dim listKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithList")
                    If listKey IsNot Nothing Then
                        If HasNoValues(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithList") = False Then
                            hasOpenWithList = True
                            Dim entryNames As String() = listKey.GetValueNames
                            For index As Integer = 0 To entryNames.Length - 1
                                Dim entryName As String = entryNames(index)
                                Try
                                    If entryName.ToLower <> "mrulist" Then
                                        Dim appName As String = listKey.GetValue(entryName, "")
                                        ' An empty entry is logged without data, and a missing
                                        ' application is logged with its name.
                                        If appName = "" Then
                                            LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithList", entryName, "", "Invalid File Extension")
                                        ElseIf Registry.ClassesRoot.OpenSubKey("Applications\" & appName) Is Nothing Then
                                            LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithList", entryName, appName, "Invalid File Extension")
                                        End If
                                    End If
                                Catch ex As CancelledException
                                    Throw
                                Catch ex As Exception
                                    ErrorLogger.LogError(ex)
                                End Try
                            Next
                        End If
                        listKey.Close()
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                Try
                    ' In OpenWithProgids the value names, not their data, are the ProgIDs, so each
                    ' name must open as a top-level HKCR key.
                    Dim progidsKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithProgids")
                    If progidsKey IsNot Nothing Then
                        If HasNoValues(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithProgids") = False Then
                            hasOpenWithProgids = True
                            Dim progIds As String() = progidsKey.GetValueNames
                            For index As Integer = 0 To progIds.Length - 1
                                Dim progId As String = progIds(index)
                                Try
                                    If Registry.ClassesRoot.OpenSubKey(progId) Is Nothing Then
                                        LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath & "\OpenWithProgids", progId, "", "Invalid File Extension")
                                    End If
                                Catch ex As CancelledException
                                    Throw
                                Catch ex As Exception
                                    ErrorLogger.LogError(ex)
                                End Try
                            Next
                        End If
                        progidsKey.Close()
                    End If
                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)
                End Try
                ' A flag is also still False when an error was raised before it was set, so such
                ' an extension is logged here as well.
                If hasOpenWithList = False AndAlso hasOpenWithProgids = False Then
                    LogEvent("HKEY_CURRENT_USER", "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & BasePath, "", "", "Invalid File Extension")
                End If
            Next
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

End Class
