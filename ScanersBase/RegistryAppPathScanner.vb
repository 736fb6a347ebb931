' Scans the registry for value names and string data that GuidValidator.IsMissingPath flags, and
' for App Paths and Classes\Applications keys judged invalid, reporting each through LogEvent.
' DoWork runs ScanAppPaths first, then walks HKCU\Software and HKLM\SOFTWARE depth first with
' ScanHive, which tests the start key's values and then recurses through ScanSubKeys, skipping
' keys that IsExcludedKey rejects. Under the UserAssist Count key, value names are ROT13-decoded
' and tested instead of value data. The shared RootKey, BasePath and ValueData members are
' reassigned by several methods as scratch state, while recursion keeps its own local key
' variables. Most handlers rethrow CancelledException and log any other exception so the scan
' moves on.
Imports Microsoft.Win32

Public Class RegistryAppPathScanner
    Inherits RegistryConfigBase

    ''' <summary>
    ''' Starts True for each App Paths entry; CheckAppPathEntries ANDs it down, and ScanAppPaths
    ''' reads it once the entry's whole tree is checked, then sets it back to True for the next
    ''' entry.
    ''' </summary>
    Private pathsValid As Boolean = True

    ''' <summary>
    ''' Decodes a UserAssist value name one character at a time: CJK characters are appended
    ''' unchanged and every other character goes through Rot13, so "P:\Jvaqbjf" becomes
    ''' "C:\Windows". On an unexpected error it logs and returns an empty string.
    ''' </summary>
    Private Shared Function DecodeUserAssistName(ByVal text As String) As String
        Try
            Dim result As String = ""

            For Each ch As Char In text
                If IsChineseCharacter(ch) Then
                    result &= ch
                Else
                    result &= Rot13(ch)
                End If
            Next

            Return result
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' True when the character falls in any CJK block tested by IsCjkIdeograph or IsCjkSymbol; a
    ''' logged failure yields False.
    ''' </summary>
    Public Shared Function IsChineseCharacter(ByVal ch As Char) As Boolean
        Try
            If IsCjkIdeograph(ch) OrElse IsCjkSymbol(ch) Then
                Return True
            Else
                Return False
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        Return False
    End Function

    Public Shared Function IsCjkIdeograph(ByVal ch As Char) As Boolean
        ' The anchors make the pattern match exactly one UTF-16 char in CJK Unified Ideographs
        ' (U+4E00–U+9FFF), Extension A (U+3400–U+4DBF) or Enclosed CJK Letters and Months
        ' (U+3200–U+32FF); a single Char cannot hold a supplementary-plane character, so those
        ' never match.
        If System.Text.RegularExpressions.Regex.IsMatch(ch.ToString(), "^[\p{IsCJKUnifiedIdeographs}\p{IsCJKUnifiedIdeographsExtensionA}\p{IsEnclosedCJKLettersandMonths}]$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsCjkSymbol(ByVal ch As Char) As Boolean
        ' Matches one char in the CJK Symbols and Punctuation block, U+3000–U+303F, which includes
        ' the ideographic space U+3000.
        If System.Text.RegularExpressions.Regex.IsMatch(ch.ToString(), "^\p{IsCJKSymbolsandPunctuation}$") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Compares case-insensitively by lowering the path first; callers pass the full path below the
    ''' hive, so "Software\Classes" from HKCU lowers to "software\classes" and is excluded.
    ''' ScanSubKeys neither scans nor recurses into an excluded key, so its whole subtree is
    ''' skipped.
    ''' </summary>
    Private Shared Function IsExcludedKey(ByVal path As String) As Boolean
        path = path.ToLower()
        ' A path containing wow6432 anywhere, at any depth, is excluded regardless of the list
        ' below.
        If path.Contains("wow6432") Then
            Return True
        End If
        ' Only exact matches count: "software\microsoft\speech\voices" is not listed, but the walk
        ' never reaches it because its parent is excluded first.
        Select Case path
            Case "software\microsoft\windows\currentversion\sidebyside", _
            "software\microsoft\internet explorer", _
            "software\microsoft\windows\currentversion\shareddlls", _
            "software\microsoft\windows\currentversion\explorer\foldertypes", _
            "software\microsoft\windows nt\currentversion\drivers32", _
            "software\microsoft\windows search", _
            "software\microsoft\windows\currentversion\winevt\channels", _
            "software\microsoft\multimedia\wmplayer", _
            "software\microsoft\windows\currentversion\telephony\country list", _
            "software\microsoft\windows\currentversion\ext", _
            "software\microsoft\.netframework", _
            "software\microsoft\windows\html help", _
            "software\microsoft\windows nt\currentversion\fonts", _
            "software\microsoft\windows\currentversion\control panel\cursors\schemes", _
            "software\microsoft\windows\currentversion\explorer", _
            "software\microsoft\windows\currentversion\xwizards", _
            "software\microsoft\mmc", _
            "software\clients", _
            "software\microsoft\speech", _
            "software\microsoft\windows\shellnoroam\bags", _
            "software\microsoft\windows\help", _
            "software\microsoft\windows\currentversion\internet settings", _
            "software\microsoft\windows\shellnoroam\bagmru", _
            "software\microsoft\windows nt\currentversion\time zones", _
            "software\microsoft\windows\shellnoroam\duibags", _
            "software\microsoft\fusion", _
            "software\classes", _
            "software\microsoft\ctf", _
            "software\microsoft\assistance", _
            "software\microsoft\windows\currentversion\media center\ime", _
            "software\microsoft\cryptography", _
            "software\microsoft\windows nt\currentversion\schedule", _
            "software\microsoft\windows\currentversion\uninstall", _
            "software\microsoft\windows\currentversion\explorer\fileexts", _
            "software\wow6432node\classes", _
            "software\microsoft\tracing", _
            "software\microsoft\windows\currentversion\explorer\menuorder\start menu2\programs", _
            "software\microsoft\windows\currentversion\installer", _
            "software\microsoft\sideshow", _
            "software\microsoft\mediaplayer", _
            "software\microsoft\windows\currentversion\component based servicing", _
            "software\microsoft\windows\currentversion\internet settings\zones"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Rotates ASCII letters 13 places within their case and leaves every other code unchanged:
    ''' 65–77 gain 13, 78–90 lose 13, and 97–109 and 110–122 do the same, so 'P' (80) becomes 'C'
    ''' (67), and applying it twice restores the input.
    ''' </summary>
    Private Shared Function Rot13(ByVal text As String) As String
        Try
            Dim result As String = ""
            For index As Integer = 0 To text.Length - 1
                Dim ch As Char = Convert.ToChar(text.Substring(index, 1))
                Dim code As Integer = Asc(ch)
                If code >= 65 And code <= 77 Then
                    code = code + 13
                Else
                    If code >= 78 And code <= 90 Then
                        code = code - 13
                    Else
                        If code >= 97 And code <= 109 Then
                            code = code + 13
                        Else
                            If code >= 110 And code <= 122 Then
                                code = code - 13
                            End If
                        End If
                    End If
                End If
                result &= ChrW(code)
            Next
            Return result
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Logs an Invalid AppPath key event when IsEmptyKey reports true for the key; the hive name is
    ''' fixed as HKEY_LOCAL_MACHINE, the only root ScanAppPaths passes.
    ''' </summary>
    Private Sub CheckAppPathKey(ByVal root As RegistryKey, ByVal path As String)
        Try
            If IsEmptyKey(root, path) Then
                Me.LogEvent("HKEY_LOCAL_MACHINE", path, "", "", Localizer.GetString(2226, "Invalid AppPath"), "key")
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Visits every descendant of path depth first, checking each with CheckAppPathKey before
    ''' descending into it; the key at path itself is not checked. Each child has its own handler,
    ''' so a failure in one subtree is logged and its siblings are still visited.
    ''' </summary>
    Private Sub ScanApplicationKeys(ByVal root As RegistryKey, ByVal path As String)
        Try
            If root IsNot Nothing Then
                Dim subKey As RegistryKey = root.OpenSubKey(path, False)
                If subKey IsNot Nothing Then
                    For Each subKeyName As String In subKey.GetSubKeyNames()
                        Try
                            CheckAppPathKey(root, path & "\" & subKeyName)
                            ScanApplicationKeys(root, path & "\" & subKeyName)
                        Catch ex As CancelledException
                            Throw
                        Catch ex As Exception
                            ErrorLogger.LogError(ex)
                        End Try
                    Next
                    subKey.Close()
                End If
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Private Sub CheckAppPathEntries(ByVal root As RegistryKey, ByVal path As String)
        Try
            ' The result accumulates with And, so one False from this key or any descendant
            ' visited by ScanAppPathKeys keeps the flag False until ScanAppPaths resets it.
            Me.pathsValid = Me.pathsValid And HasNoValues(root, path)
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same depth-first walk as ScanApplicationKeys, but each descendant feeds CheckAppPathEntries,
    ''' so pathsValid stays True only if HasNoValues held for every key below the starting one.
    ''' </summary>
    Private Sub ScanAppPathKeys(ByVal root As RegistryKey, ByVal path As String)
        Try
            If root IsNot Nothing Then
                Dim subKey As RegistryKey = root.OpenSubKey(path, False)
                If subKey IsNot Nothing Then
                    For Each subKeyName As String In subKey.GetSubKeyNames()
                        Try
                            CheckAppPathEntries(root, path & "\" & subKeyName)
                            ScanAppPathKeys(root, path & "\" & subKeyName)
                        Catch ex As CancelledException
                            Throw
                        Catch ex As Exception
                            ErrorLogger.LogError(ex)
                        End Try
                    Next
                    subKey.Close()
                End If
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tests every value under one key, logging at most one Invalid Path event per value. The key
    ''' is opened read-only into the shared RootKey, which ReadValueEntries and ScanAppPaths also
    ''' assign.
    ''' </summary>
    Private Sub ScanValues(ByVal root As RegistryKey, ByVal path As String)
        Try
            SetStatus("Path: " & path)
            RootKey = root.OpenSubKey(path, False)
            If RootKey IsNot Nothing Then
                For Each entryName As String In RootKey.GetValueNames()
                    Try
                        ' Only String and ExpandString data is read; GetValue expands environment
                        ' variables in ExpandString data. For other kinds, and on a read error,
                        ' ValueData is empty, so only the value name is tested.
                        If RootKey.GetValueKind(entryName) = RegistryValueKind.String OrElse RootKey.GetValueKind(entryName) = RegistryValueKind.ExpandString Then
                            ValueData = CType(RootKey.GetValue(entryName), String)
                        Else
                            ValueData = ""
                        End If
                    Catch ex As CancelledException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                        ValueData = ""
                    End Try
                    Try
                        ' A flagged name is reported once, with its data attached; only when the
                        ' name passes and the data is non-empty is the data tested. ThrowIfStopped
                        ' follows each report, so a stop request ends the scan right after an
                        ' event.
                        If GuidValidator.IsMissingPath(entryName) Then
                            Me.LogEvent(root.Name, path, entryName, ValueData, Localizer.GetString(2227, "Invalid Path"), "value")
                            ThrowIfStopped()
                        ElseIf ValueData <> "" Then
                            If GuidValidator.IsMissingPath(ValueData) Then
                                Me.LogEvent(root.Name, path, entryName, ValueData, Localizer.GetString(2227, "Invalid Path"), "value")
                                ThrowIfStopped()
                            End If
                        End If
                    Catch ex As CancelledException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                    End Try
                Next
                RootKey.Close()
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first pre-order walk: for each child that IsExcludedKey does not reject, its values
    ''' are checked and then its own children are walked. Iteration uses the local parentKey, so
    ''' ScanValues and ReadValueEntries reassigning RootKey during recursion do not disturb it. The
    ''' key is opened with write access; if that open throws, the error is logged and the subtree is
    ''' not visited.
    ''' </summary>
    Private Sub ScanSubKeys(ByVal root As RegistryKey, ByVal path As String)
        Try
            Dim parentKey As RegistryKey = root.OpenSubKey(path, True)
            If parentKey IsNot Nothing Then
                For Each subKeyName As String In parentKey.GetSubKeyNames()
                    Try
                        ' With an empty path the tested string starts with a backslash, so no list
                        ' entry matches and only the wow6432 check can exclude a top-level key.
                        If Not IsExcludedKey(path & "\" & subKeyName) Then
                            SetStatus("Path: " & path & "\" & subKeyName)
                            ThrowIfStopped()
                            ' An empty path means the children sit directly under the hive, so the
                            ' child name alone is the path, with no leading backslash.
                            If path = "" Then
                                ScanValues(root, subKeyName)
                                ScanSubKeys(root, subKeyName)
                            Else
                                ' Value names under the UserAssist Count key are ROT13-encoded, so
                                ' that key goes to ReadValueEntries, which decodes names instead
                                ' of reading data; its subkeys are still walked below.
                                If (path & "\" & subKeyName).ToLower().EndsWith("userassist\{75048700-ef1f-11d0-9888-006097deacf9}\count") Then
                                    ReadValueEntries(root, path & "\" & subKeyName)
                                Else
                                    ScanValues(root, path & "\" & subKeyName)
                                End If
                                ScanSubKeys(root, path & "\" & subKeyName)
                            End If
                        End If
                    Catch ex As CancelledException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                    End Try
                Next
                parentKey.Close()
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

#Region "Override"

    ''' <summary>
    ''' Runs the App Paths checks first, then the two hive walks; registry lookups ignore case and
    ''' IsExcludedKey lowercases paths, so "Software" and "SOFTWARE" behave alike.
    ''' </summary>
    Protected Overrides Sub DoWork()
        Me.ScanAppPaths()
        ScanHive(Microsoft.Win32.Registry.CurrentUser, "Software")
        ScanHive(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE")
    End Sub
#End Region

#Region "Sub"
    ''' <summary>
    ''' Checks the starting key's own values first, since ScanSubKeys only scans the keys beneath
    ''' it, then walks the subtree.
    ''' </summary>
    Public Sub ScanHive(ByVal root As RegistryKey, ByVal path As String)
        ScanValues(root, path)
        ScanSubKeys(root, path)
    End Sub

    ''' <summary>
    ''' Makes two passes. In the first, an App Paths entry is reported as Invalid AppPath when
    ''' HasNoValues held for the entry key and all its descendants, as gathered in pathsValid. In
    ''' the second, every descendant of each Classes\Applications entry is checked through
    ''' CheckAppPathKey. A non-cancellation error escaping the first pass returns early and skips
    ''' the second.
    ''' </summary>
    Public Sub ScanAppPaths()
        SetStatus("Applicaton Path: SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths")
        ThrowIfStopped()

        Try
            RootKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", True)
            If RootKey IsNot Nothing Then
                Dim appPathNames() As String = RootKey.GetSubKeyNames()
                Dim index As Integer = 0
                While index < appPathNames.Length
                    BasePath = appPathNames(index)
                    SetStatus("Applicaton Path: SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & BasePath)
                    ThrowIfStopped()
                    ' CheckAppPathEntries covers the entry key itself and ScanAppPathKeys its
                    ' descendants; both must finish before pathsValid is read.
                    Me.CheckAppPathEntries(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & BasePath)
                    Me.ScanAppPathKeys(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & BasePath)
                    If Me.pathsValid Then
                        Me.LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & BasePath, "", "", Localizer.GetString(2226, "Invalid AppPath"), "key")
                    End If
                    ' Resetting here limits the And-accumulation to one entry; without it, one
                    ' entry holding values would leave every later entry unreported.
                    Me.pathsValid = True
                    index += 1
                End While
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
            Return
        End Try

        SetStatus("Applicaton Path: SOFTWARE\Classes\Applications")
        ThrowIfStopped()

        Try
            RootKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\Applications", True)
            If RootKey IsNot Nothing Then
                Dim applicationNames() As String = RootKey.GetSubKeyNames()
                Dim index As Integer = 0
                While index < applicationNames.Length
                    BasePath = applicationNames(index)
                    SetStatus("Applicaton Path: SOFTWARE\Classes\Applications\" & BasePath)
                    ThrowIfStopped()
                    Me.ScanApplicationKeys(Registry.LocalMachine, "SOFTWARE\Classes\Applications\" & BasePath)
                    index += 1
                End While
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Reads only value names: each is decoded by DecodeUserAssistName and the decoded text is
    ''' tested with IsMissingPath, then logged with the raw name as the entry and the decoded text
    ''' as its data. BasePath and ValueData are overwritten for every value.
    ''' </summary>
    Public Sub ReadValueEntries(ByVal root As RegistryKey, ByVal path As String)
        Try
            RootKey = root.OpenSubKey(path, True)
            If RootKey IsNot Nothing Then
                Dim valueNames() As String = RootKey.GetValueNames()
                Dim index As Integer = 0
                While index < valueNames.Length
                    BasePath = valueNames(index)
                    SetStatus("Path: " & path & "\" & BasePath)
                    ThrowIfStopped()
                    ' This handler has no CancelledException clause, so an error from
                    ' IsMissingPath or LogEvent is logged and the loop continues; a stop request
                    ' is still raised by ThrowIfStopped at the top of each iteration and rethrown
                    ' by the outer handler.
                    Try
                        ValueData = DecodeUserAssistName(BasePath)
                        If GuidValidator.IsMissingPath(ValueData) Then
                            Me.LogEvent(root.Name, path, BasePath, ValueData, Localizer.GetString(2227, "Invalid Path"), "value")
                        End If
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                    End Try
                    index += 1
                End While
                RootKey.Close()
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub
#End Region

End Class
