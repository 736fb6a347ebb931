Imports Microsoft.Win32
Imports System.IO


Public Class TempFileCleaner : Inherits ThreadedJob(Of ScanResult)
    ''' <summary>
    ''' Set once in the constructor from IsThumbsDbAllowed, which returns True, so IsFileAllowed
    ''' lets every thumbs.db through without the attribute checks.
    ''' </summary>
    Private allowThumbsDb As Boolean
    ''' <summary>
    ''' Holds path, size, description and last access time of the latest item AddResult reported,
    ''' overwritten on each report.
    ''' </summary>
    Private resultFields() As String
    ''' <summary>
    ''' Set to True in AddResult just before a report and back to False when AddResult ends, so it
    ''' is True only while a report is being built.
    ''' </summary>
    Public HasResult As Boolean
    Private isInitialized As Boolean
    Private rootPath As String
    ''' <summary>
    ''' Counts items handed to Report; it goes up only after a report succeeds.
    ''' </summary>
    Private resultCount As Int32
    ''' <summary>
    ''' Holds the ShellLink of the latest .lnk file IsBrokenLink examined, replaced on each call.
    ''' </summary>
    Private MyLinkFile As ShellLink
    ''' <summary>
    ''' VB Like patterns that MatchesTempPattern tests against folder names; a match means
    ''' ScanSubfolders reports the folder as invalid.
    ''' </summary>
    Private tempFolderPatterns As ArrayList


    Sub New(ByVal rootFolder As String)
        ' A trailing backslash is added, so "C:" becomes "C:\". Only the first character, the
        ' drive letter, is compared elsewhere to limit scans to this drive.
        rootPath = rootFolder & "\"

        resultFields = New String(3) {}

        tempFolderPatterns = New ArrayList
        isInitialized = True
        ' "~*" matches any name starting with a tilde, and "FOUND.00?" matches FOUND.000 through
        ' FOUND.009 but not FOUND.010.
        tempFolderPatterns.Add("~*")
        tempFolderPatterns.Add("FOUND.00?")

        allowThumbsDb = IsThumbsDbAllowed()
    End Sub

    ''' <summary>
    ''' System locations are gated by OptionChecker keys. The full tree walk runs only when
    ''' ScanQuick is off, and CleanAll then checks the ScanSettings flags.
    ''' </summary>
    Protected Overrides Sub DoWork()
        If (OptionChecker.IsOptionOn("ScanForTempFiles")) Then
            ScanSystemLocations()
        End If
        If Not ScanSettings.Options.ScanQuick Then
            CleanAll(rootPath)
        End If
    End Sub

    ''' <summary>
    ''' Each enabled option turns into one or more ScanFolder calls with a description. ScanFolder
    ''' drops any path not on the root drive, so locations on other drives are left out silently.
    ''' </summary>
    Private Sub ScanSystemLocations()
        Dim SystemTemp, LocalTemp As String

        If OptionChecker.IsOptionOn("WbemLogs") Then
            Dim WbemLogs As String = System.Environment.GetEnvironmentVariable("SystemRoot") + "\system32\wbem\logs"
            ScanFolder(WbemLogs, "Wbem Log")
        End If
        If (OptionChecker.IsOptionOn("TempInternetFiles")) Then
            ' Registry.GetValue returns the " " default when the value is missing. ScanFolder then
            ' sees a space as the first character, which never equals the drive letter, so nothing
            ' is scanned. A missing key gives Nothing, and indexing it throws inside ScanFolder's
            ' Try, where the error is logged.
            Dim TempInternetFiles As String = DirectCast(Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache", " "), String)
            ScanFolder(TempInternetFiles, "User Temp")

            Dim InternetExplorerCache As String = DirectCast(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\Cache\Paths", "Directory", " "), String)
            ScanFolder(InternetExplorerCache, Localizer.GetString(1115, "Internet Explorer", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("WindowsTemp")) Then
            SystemTemp = System.Environment.GetEnvironmentVariable("SystemRoot") & "\temp"
            ScanFolder(SystemTemp, Localizer.GetString(2194, "System Temp", New Object() {}))
            ' This branch runs when the system temp folder is on another drive than the root. For
            ' example, SystemRoot "C:\Windows" with root "D:\" scans D:\windows\temp,
            ' D:\winnt\temp and D:\win32\temp, and ScanFolder skips those that do not exist.
            If SystemTemp(0) <> rootPath(0) Then
                With Me
                    .ScanFolder(rootPath(0) & ":\windows\temp", Localizer.GetString(2194, "System Temp", New Object() {}))
                    .ScanFolder(rootPath(0) & ":\winnt\temp", Localizer.GetString(2194, "System Temp", New Object() {}))
                    .ScanFolder(rootPath(0) & ":\win32\temp", Localizer.GetString(2194, "System Temp", New Object() {}))
                End With
            End If
        End If
        If (OptionChecker.IsOptionOn("RootTemp")) Then
            Dim RootTemp As String = rootPath(0) & ":\temp"
            ScanFolder(RootTemp, Localizer.GetString(2195, "Root Temp", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("LocalTemp")) Then
            ' "LocalTemp" gates both the TEMP variable here and Local AppData\Temp below. If TEMP
            ' is unset, ScanFolder gets Nothing and logs the index error.
            Dim UserTemp As String = System.Environment.GetEnvironmentVariable("TEMP")
            ScanFolder(UserTemp, Localizer.GetString(2196, "Temp", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("InternetCookies")) Then
            Dim CookieFiles As String = DirectCast(Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cookies", " "), String)
            ScanFolder(CookieFiles, Localizer.GetString(2197, "Cookie", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("RecentFiles")) Then
            Dim RecentFiles As String = DirectCast(Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Recent", " "), String)
            ScanFolder(RecentFiles, Localizer.GetString(2198, "Recent", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("LocalTemp")) Then
            LocalTemp = DirectCast(Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Local AppData", " "), String)
            ' The " " default has length 1, so "\Temp" is not appended and ScanFolder rejects the
            ' single-space path.
            If LocalTemp.Length > 1 Then
                LocalTemp &= "\Temp"
            End If
            ScanFolder(LocalTemp, Localizer.GetString(2199, "Local Temp", New Object() {}))
        End If
        If (OptionChecker.IsOptionOn("DumpFiles")) Then
            ScanDumpFiles()
        End If

    End Sub

    ''' <summary>
    ''' Reports the full memory dump and the files directly inside Minidump, and only when the root
    ''' drive is the system drive. A CancelledException is rethrown so a stop request ends the job,
    ''' while any other error is logged and ends this step only.
    ''' </summary>
    Private Sub ScanDumpFiles()
        Try
            ' Compares drive letters only, for example 'C' from "C:\" and 'C' from "C:\Windows".
            If (rootPath(0) = System.Environment.GetEnvironmentVariable("SystemRoot")(0)) Then
                Dim MemoryDumpFile As String = System.Environment.GetEnvironmentVariable("SystemRoot") + "\MEMORY.DMP"
                Dim memoryDump As New FileInfo(MemoryDumpFile)
                If memoryDump.Exists Then
                    AddResult(True, MemoryDumpFile, memoryDump.Length.ToString, Localizer.GetString(2200, "Memory Dump", New Object() {}))
                End If

                Dim MinidumpDirectory As String = System.Environment.GetEnvironmentVariable("SystemRoot") + "\Minidump"
                Dim minidumpFolder As New DirectoryInfo(MinidumpDirectory)
                If (minidumpFolder.Exists) Then
                    With minidumpFolder
                        Dim dumpFiles As System.IO.FileInfo()
                        dumpFiles = .GetFiles()
                        Dim dumpFile As System.IO.FileInfo
                        ' Only the top level of Minidump is listed, with no recursion. AddResult
                        ' still drops any dump written less than seven days ago.
                        For i As Int32 = 0 To dumpFiles.Length - 1
                            dumpFile = dumpFiles(i)
                            SetStatus(dumpFile.FullName)
                            ThrowIfStopped()
                            AddResult(True, dumpFile.FullName, dumpFile.Length.ToString, Localizer.GetString(2201, "Memory Mini Dump", New Object() {}))
                        Next

                    End With

                End If
            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Reports each file directly in folderPath as a file and each direct subfolder as one
    ''' directory item with its recursive size, without listing the subfolder's contents. Each item
    ''' has its own Try, so one unreadable entry is logged and the rest are still reported.
    ''' </summary>
    Private Sub ScanFolder(ByVal folderPath As String, ByVal description As String)
        Try
            ' Folders on other drives, and blank or space-only registry values, fail this
            ' first-character test and are skipped.
            If (folderPath(0) = rootPath(0)) Then
                Dim folder As New DirectoryInfo(folderPath)
                If folder.Exists Then
                    Dim files As System.IO.FileInfo()

                    With folder
                        files = .GetFiles()
                        Dim fileItem As System.IO.FileInfo
                        For n As Int32 = 0 To files.Length - 1
                            fileItem = files(n)
                            Try
                                SetStatus(fileItem.FullName)
                                ThrowIfStopped()

                                AddResult(True, fileItem.FullName, fileItem.Length.ToString, description & Localizer.GetString(2202, " File", New Object() {}))

                            Catch ex As CancelledException
                                Throw
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try

                        Next
                        Dim subfolders As System.IO.DirectoryInfo()

                        subfolders = .GetDirectories()
                        Dim subfolder As System.IO.DirectoryInfo
                        For n As Int32 = 0 To subfolders.Length - 1
                            subfolder = subfolders(n)
                            Try
                                ' GetDirectorySize has no error handling, so an access error
                                ' anywhere below this subfolder lands in this Catch. Only this one
                                ' subfolder is then left out.
                                AddResult(False, subfolder.FullName, GetDirectorySize(subfolder).ToString, description & Localizer.GetString(2203, " Directory", New Object() {}))
                            Catch ex As CancelledException
                                Throw
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try
                        Next

                    End With
                End If

            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try


    End Sub
    ''' <summary>
    ''' Sums file lengths recursively, for example a 100-byte file plus a subfolder holding a
    ''' 50-byte file gives 150. An empty tree gives 0. Any exception from GetFiles or GetDirectories
    ''' goes up to the caller.
    ''' </summary>
    Public Shared Function GetDirectorySize(ByVal DirInfo As DirectoryInfo) As Int64
        GetDirectorySize = 0
        Dim files As System.IO.FileInfo()
        files = DirInfo.GetFiles()
        Dim fileItem As System.IO.FileInfo
        For n As Int32 = 0 To files.Length - 1
            fileItem = files(n)
            GetDirectorySize += fileItem.Length()
        Next
        Dim subfolders As System.IO.DirectoryInfo()
        subfolders = DirInfo.GetDirectories()
        Dim subfolder As System.IO.DirectoryInfo
        For n As Int32 = 0 To subfolders.Length - 1
            subfolder = subfolders(n)
            GetDirectorySize += GetDirectorySize(subfolder)
        Next

    End Function


    ''' <summary>
    ''' Drops items last written under seven days ago, then builds a ScanResult and hands it to the
    ''' base class through Report. Size must parse as Int64: if Convert.ToInt64 throws, the error is
    ''' logged and nothing is reported.
    ''' </summary>
    Private Sub AddResult(ByVal IsFile As Boolean, ByVal ItemPath As String, ByVal Size As String, ByVal Description As String)
        Try
            If IsFile = True Then
                Dim FileInfo As New System.IO.FileInfo(ItemPath)
                Dim written As Date = FileInfo.LastWriteTime
                ' Items written less than seven days ago are dropped. A file written 3 days ago
                ' gives written+7 four days in the future, so it is skipped. A file written exactly 7
                ' days ago is kept.
                If written.AddDays(7) <= Date.Now Then
                Else
                    Return
                End If
            Else
                ' Directories use the same seven-day rule as files, but based on the directory's
                ' own LastWriteTime.
                Dim DirInfo As New System.IO.DirectoryInfo(ItemPath)
                Dim written As Date = DirInfo.LastWriteTime
                If written.AddDays(7) <= Date.Now Then
                Else
                    Return
                End If

            End If

            HasResult = True

            resultFields(0) = ItemPath
            resultFields(1) = Size
            resultFields(2) = Description
            ' GetLastAccessTime is called here and again for the ScanResult, so the two values
            ' come from separate calls.
            resultFields(3) = FileSystemHelper.GetLastAccessTime(ItemPath)

            ' Size goes in twice, as the text given and as a number. For example "1024" gives
            ' 1024, and the localized "0" from the empty-folder and zero-byte paths has to parse
            ' too.
            Dim result As New ScanResult(IsFile, ItemPath, Size, System.Convert.ToInt64(Size), Description, FileSystemHelper.GetLastAccessTime(ItemPath))

            MyBase.Report(result)
            resultCount += 1
            ' After each reported item a stop request can end the scan. The CancelledException is
            ' rethrown below so the callers' loops also stop.
            ThrowIfStopped()
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        ' Also reached after a logged exception. The early age returns skip it, but HasResult is
        ' still False at that point.
        HasResult = False
    End Sub


    ''' <summary>
    ''' Decides whether ScanFiles may test a file at all. Name rules come first, then the
    ''' SkipSystemFiles and SkipReadOnlyFiles settings.
    ''' </summary>
    Private Function IsFileAllowed(ByVal filePath As String) As Boolean
        IsFileAllowed = False
        Dim IsSystem As Boolean
        Dim IsReadOnly As Boolean
        Try
            Dim FileName As String = System.IO.Path.GetFileName(filePath).ToLower()
            ' With allowThumbsDb set, thumbs.db returns True before the attribute checks. If it
            ' were False, the name would fall through to the usual checks.
            If (FileName = "thumbs.db") Then
                If allowThumbsDb Then
                    Return True
                End If
            End If
            ' These two names are rejected whatever the settings, since this runs before the
            ' attribute checks.
            If (FileName = "data.bak") Then
                Return False
            ElseIf (FileName = "wpa.bak") Then
                Return False
            End If

            IsSystem = FileSystemHelper.IsSystemFile(filePath)
            IsReadOnly = FileSystemHelper.IsReadOnlyFile(filePath)
            ' The four branches cover every combination of SkipSystemFiles and SkipReadOnlyFiles, so one of them always returns.
            ' If an attribute lookup throws, the result is False.
            If ScanSettings.Options.SkipSystemFiles And Not ScanSettings.Options.SkipReadOnlyFiles Then
                If Not IsSystem Then
                    IsFileAllowed = True
                End If
                Return IsFileAllowed
            ElseIf Not ScanSettings.Options.SkipSystemFiles And ScanSettings.Options.SkipReadOnlyFiles Then
                If Not IsReadOnly Then
                    IsFileAllowed = True
                End If
                Return IsFileAllowed
            ElseIf ScanSettings.Options.SkipSystemFiles And ScanSettings.Options.SkipReadOnlyFiles Then
                If Not IsSystem And Not IsReadOnly Then
                    IsFileAllowed = True
                End If
                Return IsFileAllowed
            ElseIf Not ScanSettings.Options.SkipSystemFiles And Not ScanSettings.Options.SkipReadOnlyFiles Then
                Return True
            End If
            IsFileAllowed = False

        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when no skip rule, hidden flag or path fragment matches. An exception
    ''' leaves the result False, so the folder is not treated as safe for the empty-folder check.
    ''' </summary>
    Private Function IsSafeFolder(ByVal folderPath As String) As Boolean
        IsSafeFolder = False
        Try
            If FileSystemHelper.ShouldSkipFolder(folderPath) Then
                Exit Function
            ElseIf FileSystemHelper.IsHiddenFolder(folderPath) Then
                Exit Function
            ElseIf InStr(folderPath.ToLower, "documents and settings") <> 0 Then
                Exit Function
            ElseIf InStr(folderPath.ToLower, "windows") <> 0 Then
                Exit Function
            ElseIf InStr(folderPath.ToLower, "common files") <> 0 Then
                Exit Function
            ElseIf InStr(folderPath.ToLower, "microsoft office") <> 0 Then
                Exit Function
            End If
            IsSafeFolder = True
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Function
    Private Function IsThumbsDbAllowed() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Reports a .lnk as broken only when its target exists neither at the stored path nor at the
    ''' same path on the link's own drive. Any error while reading the link, such as an empty target
    ''' name, is logged and gives False.
    ''' </summary>
    Private Function IsBrokenLink(ByVal filePath As String) As Boolean
        IsBrokenLink = False
        Try
            ' The extension is lowercased, so "A.LNK" is tested as well.
            If (System.IO.Path.GetExtension(filePath).ToLower = ".lnk") Then
                With Me
                    .MyLinkFile = New ShellLink(filePath)
                    ' Links whose target file name starts with "_" are never reported.
                    If System.IO.Path.GetFileNameWithoutExtension(.MyLinkFile.GetTargetPath())(0) <> "_" Then
                        If System.IO.File.Exists(.MyLinkFile.GetTargetPath()) Then
                            Return False
                        End If
                        ' Swaps the target's drive letter for the link's. For example, link
                        ' "D:\x.lnk" aimed at "C:\app\a.exe" is also checked as "D:\app\a.exe".
                        If System.IO.File.Exists(filePath(0) & .MyLinkFile.GetTargetPath().Remove(0, 1)) Then
                            Return False
                        End If
                        IsBrokenLink = True
                    End If
                End With

            End If
        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns True for the first user pattern the file name matches. Both sides are lowercased, so
    ''' "*.tmp" matches "A.TMP".
    ''' </summary>
    Private Function MatchesCustomPattern(ByVal filePath As String) As Boolean
        MatchesCustomPattern = False

        If ScanSettings.Options.TempFilePatterns Is Nothing OrElse ScanSettings.Options.TempFilePatterns.Count = 0 Then
            Return False
        End If
        Try
            For Each pattern As String In ScanSettings.Options.TempFilePatterns
                Try
                    ' VB Like treats "*" as any run of characters, "?" as one character, "#" as
                    ' one digit and "[...]" as a set. A malformed pattern throws, and the error is
                    ' logged before the next pattern is tried.
                    If System.IO.Path.GetFileName(filePath).ToLower Like pattern.ToLower Then
                        Return True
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
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any user exclusion that occurs in the lowercased path returns True at once. Otherwise the
    ''' result depends on the temp-folder test, which runs only when ScanForTempFiles is set.
    ''' </summary>
    Private Function IsExcludedFolder(ByVal folderPath As String) As Boolean
        IsExcludedFolder = False
        Try
            ' This is a plain substring test, so an exclusion of "backup" also excludes
            ' "C:\Backups\Old". If ExcludedDirectories is Nothing, For Each throws, the error is
            ' logged and the temp test still runs.
            For Each excluded As String In ScanSettings.Options.ExcludedDirectories
                Try
                    If (InStr(folderPath.ToLower, excluded.ToLower) > 0) Then
                        Return True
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
        If ScanSettings.Options.ScanForTempFiles Then
            Try
                ' The user temp folder and the folders below it, and folders whose path contains
                ' the Windows temp folder, are excluded.
                If InStr((folderPath & System.IO.Path.DirectorySeparatorChar).ToLower, System.IO.Path.GetTempPath.ToLower) > 0 OrElse InStr(folderPath.ToLower, (System.IO.Directory.GetParent(System.Environment.SystemDirectory).ToString & "\temp").ToLower) > 0 Then
                    IsExcludedFolder = True
                Else
                    Return IsExcludedFolder
                End If
            Catch ex As CancelledException
                Throw
            Catch ex As Exception
                ErrorLogger.LogError(ex)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Compares only the last path segment with tempFolderPatterns. For example, "C:\FOUND.003"
    ''' gives "found.003", which matches "found.00?".
    ''' </summary>
    Private Function MatchesTempPattern(ByVal folderPath As String) As Boolean
        MatchesTempPattern = False
        Try
            For Each pattern As String In tempFolderPatterns
                Try
                    If System.IO.Path.GetFileName(folderPath).ToLower Like pattern.ToLower Then
                        Return True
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
    End Function


    ''' <summary>
    ''' Applies the per-file checks to every file directly in folderPath, without recursing. Each
    ''' file has its own Try, so a failing file is logged and the loop goes on.
    ''' </summary>
    Private Sub ScanFiles(ByVal folderPath As String)
        Dim filePath As String
        Try
            Dim FilesArray As String() = System.IO.Directory.GetFiles(folderPath, "*.*")
            For n As Int32 = 0 To FilesArray.Length - 1
                filePath = FilesArray(n)
                Try
                    SetStatus(filePath)
                    ThrowIfStopped()
                    ' Files IsFileAllowed rejects skip all three checks, including a
                    ' custom-pattern match.
                    If (IsFileAllowed(filePath)) Then
                        ' These checks are exclusive and run in order. A custom-pattern match
                        ' wins, and when ScanInvalidShortcuts is set the zero-byte check never runs.
                        If (MatchesCustomPattern(filePath)) Then
                            ' TrimStart strips the dot from the extension, so "a.tmp" gives "TMP
                            ' File", and a file with no extension gives " File".
                            AddResult(True, filePath, FileSystemHelper.GetFileSize(filePath), System.IO.Path.GetExtension(filePath).ToUpper.TrimStart("."c) & Localizer.GetString(2202, " File", New Object() {}))
                        ElseIf (ScanSettings.Options.ScanInvalidShortcuts) Then
                            If (IsBrokenLink(filePath)) Then
                                AddResult(True, filePath, FileSystemHelper.GetFileSize(filePath), "Invalid Link")
                            End If
                        ElseIf (ScanSettings.Options.ScanZeroByteFiles) Then
                            ' The size string must convert with CDbl. Files whose path contains
                            ' "sendto" anywhere, in any case, are not reported even when empty.
                            If CDbl(FileSystemHelper.GetFileSize(filePath)) = 0 Then
                                If InStr(filePath.ToLower, "sendto") = 0 Then
                                    AddResult(True, filePath, Localizer.GetString(2204, "0", New Object() {}), Localizer.GetString(2206, "0 Byte file", New Object() {}))
                                End If
                            End If
                        End If

                        ThrowIfStopped()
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
    ''' The root's own files are scanned first. The root folder itself is never tested against the
    ''' skip, exclusion or empty rules that ScanSubfolders applies to its children.
    ''' </summary>
    Private Sub ScanFolderTree(ByVal folderPath As String)
        With Me
            ScanFiles(folderPath)
            .ScanSubfolders(folderPath)
        End With
    End Sub
    ''' <summary>
    ''' Walks subfolders depth-first. Skipped and excluded folders are not entered. A folder
    ''' reported as invalid or empty is also not entered, even when AddResult drops it for age.
    ''' </summary>
    Private Sub ScanSubfolders(ByVal folderPath As String)
        Dim subfolder As String
        Try
            Dim DirArray As String() = System.IO.Directory.GetDirectories(folderPath)
            For n As Int32 = 0 To DirArray.Length - 1
                subfolder = DirArray(n)
                Try
                    ' Order matters: skip and exclusion rules come before any report, so an
                    ' excluded folder matching "~*" is not reported as invalid.
                    If FileSystemHelper.ShouldSkipFolder(subfolder) Then
                        GoTo NextFolder
                    End If
                    If IsExcludedFolder(subfolder) Then
                        GoTo NextFolder
                    End If
                    Try
                        If ScanSettings.Options.ScanInvalidFolders Then
                            If MatchesTempPattern(subfolder) Then
                                AddResult(False, subfolder, FileSystemHelper.GetFolderSize(subfolder), "Invalid folder")
                                GoTo NextFolder
                            End If
                        End If
                    Catch ex As CancelledException
                        Throw
                    Catch ex As Exception
                        ErrorLogger.LogError(ex)
                    End Try
                    If ScanSettings.Options.ScanEmptyFolders Then
                        If IsSafeFolder(subfolder) Then
                            Try
                                ' GetFileSystemEntries counts both files and subfolders, so a
                                ' folder that holds only an empty subfolder is not empty here.
                                If System.IO.Directory.GetFileSystemEntries(subfolder).Length = 0 Then
                                    AddResult(False, subfolder, Localizer.GetString(2204, "0", New Object() {}), Localizer.GetString(2207, "Empty folder", New Object() {}))
                                    GoTo NextFolder
                                End If
                            Catch ex As CancelledException
                                Throw
                            Catch ex As Exception
                                ErrorLogger.LogError(ex)
                            End Try
                        End If
                    End If

                    ' Recursion happens only after the invalid and empty checks found nothing to
                    ' report, so a reported folder's contents are never walked.
                    ThrowIfStopped()
                    ScanFiles(subfolder)
                    Me.ScanSubfolders(subfolder)

                Catch ex As CancelledException
                    Throw
                Catch ex As Exception
                    ErrorLogger.LogError(ex)

                End Try
' Every path, whether a GoTo or the normal end of the Try, lands here, so a stop request is
' honored after each subfolder.
NextFolder:
                ThrowIfStopped()

            Next

        Catch ex As CancelledException
            Throw
        Catch ex As Exception
            ErrorLogger.LogError(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Public, so it can be called directly, but DoWork only calls it when ScanQuick is off,
    ''' passing rootPath with its trailing backslash, for example "C:\".
    ''' </summary>
    Public Sub CleanAll(ByVal rootFolder As String)
        ' When TempFilePatterns is empty, a tree walk needs ScanInvalidShortcuts, ScanEmptyFolders,
        ' ScanInvalidFolders or ScanZeroByteFiles to be set, and ScanInvalidStartMenu,
        ' ScanInvalidProgramFiles or ScanForTempFiles alone do not start one. When TempFilePatterns
        ' is Nothing, any of these seven starts the walk.
        If (ScanSettings.Options.TempFilePatterns IsNot Nothing AndAlso ScanSettings.Options.TempFilePatterns.Count <> 0) OrElse ScanSettings.Options.ScanInvalidStartMenu OrElse ScanSettings.Options.ScanInvalidShortcuts OrElse ScanSettings.Options.ScanEmptyFolders OrElse ScanSettings.Options.ScanInvalidProgramFiles OrElse ScanSettings.Options.ScanForTempFiles OrElse ScanSettings.Options.ScanInvalidFolders OrElse ScanSettings.Options.ScanZeroByteFiles Then
            If ScanSettings.Options.TempFilePatterns Is Nothing OrElse ScanSettings.Options.TempFilePatterns.Count > 0 OrElse ScanSettings.Options.ScanInvalidShortcuts OrElse ScanSettings.Options.ScanEmptyFolders OrElse ScanSettings.Options.ScanInvalidFolders OrElse ScanSettings.Options.ScanZeroByteFiles Then
                ScanFolderTree(rootFolder)
            End If
        End If

    End Sub

End Class
