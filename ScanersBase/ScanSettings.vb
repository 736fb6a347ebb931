' Holds the process-wide scan configuration in one shared ScanOptions value, plus file and folder
' helpers used during scans. The value is filled from OptionChecker flags on first use of the
' class, and again on each Initialize call. Initialize builds a fresh structure, so fields it does
' not set fall back to False or Nothing, and the temp-pattern and excluded-directory lists exist
' only after it runs. FileSystemHelper wraps each path in a DirectoryInfo or FileInfo and tests
' attributes by searching the enum's text for a flag name.
Imports System.IO

Partial Public NotInheritable Class ScanSettings

    Partial Structure ScanOptions
        Dim ScanRegistryEntries As Boolean
        Dim ScanStartupEntries As Boolean
        Dim ScanUnusedFiles As Boolean
        Dim ScanFolderFilter As String
        Dim TempFilePatterns As ArrayList
        Dim ScanFileFilter As String
        Dim ScanInvalidShortcuts As Boolean
        Dim ScanInvalidStartMenu As Boolean
        Dim ScanEmptyFolders As Boolean
        Dim ScanInvalidProgramFiles As Boolean
        Dim ScanQuick As Boolean
        Dim ScanForTempFiles As Boolean
        Dim ScanInvalidFolders As Boolean
        Dim ScanZeroByteFiles As Boolean
        Dim IgnoredDirectories As ArrayList 'location to ignore
        Dim ExcludedDirectories As ArrayList
        Dim SkipReadOnlyFiles As Boolean
        Dim SkipSystemFiles As Boolean
    End Structure

    ''' <summary>
    ''' A structure held in a shared field: writing ScanSettings.Options.X changes the shared value
    ''' directly, but copying Options into a local variable gives an independent copy whose edits
    ''' are not seen here.
    ''' </summary>
    Public Shared Options As ScanOptions

    Shared Sub New()
        Initialize()
    End Sub

    Public Shared Sub Initialize()
        ' Replacing the whole structure resets every field, including lists built by an earlier
        ' call, before the flags are read again.
        Options = New ScanOptions()
        Options.ScanInvalidShortcuts = OptionChecker.IsOptionOn("ScanForInvalidShortcuts")
        Options.ScanForTempFiles = OptionChecker.IsOptionOn("ScanForTempFiles")
        Options.ScanInvalidProgramFiles = OptionChecker.IsOptionOn("ScanForInvalidProgramFiles")
        Options.ScanInvalidStartMenu = OptionChecker.IsOptionOn("ScanForInvalidStartMenu")
        Options.ScanZeroByteFiles = OptionChecker.IsOptionOn("ScanForInvalidShortcuts")
        Options.ScanQuick = OptionChecker.IsOptionOn("ScanQuick")
        Options.TempFilePatterns = New ArrayList
        ' Patterns are loaded only when the option is on; otherwise TempFilePatterns stays an
        ' empty list rather than Nothing.
        If OptionChecker.IsOptionOn("ScanForTempFiles") Then
            initTempFiles() 'initialize ths invalid hidden file like thumbs.db, *.tmp, etc
        End If

        Options.ExcludedDirectories = New ArrayList

        initDirectoriesToIgnore()

        Options.SkipSystemFiles = True
    End Sub

    ''' <summary>
    ''' GetEnvironmentVariable returns Nothing when windir is unset, and that Nothing is then added
    ''' as a list entry.
    ''' </summary>
    Private Shared Sub initDirectoriesToIgnore()
        Options.ExcludedDirectories.Add(System.Environment.SystemDirectory)
        Options.ExcludedDirectories.Add(System.Environment.GetEnvironmentVariable("windir"))
    End Sub

    Private Shared Sub initTempFiles()
        'set the invalid hidden file"
        Dim patterns As String = vbCrLf & "*.tmp" & vbCrLf & "*.temp" & vbCrLf & "*.??$" & vbCrLf & "*.??~" & vbCrLf & "*.?~?" & vbCrLf & "*.___" & vbCrLf & "*.---" & vbCrLf & "*.$$$" & vbCrLf & "*.@@@" & vbCrLf & "*.^*" & vbCrLf & "*._dd" & vbCrLf & "*.~??" & vbCrLf & "*.~???" & vbCrLf & "~*.*" & vbCrLf & "*._mp" & vbCrLf & "*.~mp" & vbCrLf & "*.syd" & vbCrLf & "*.$db" & vbCrLf & "*.db$" & vbCrLf & "file????._dd" & vbCrLf & "*.ftg" & vbCrLf & "*.fts" & vbCrLf & "*.gid" & vbCrLf & "mscreate.dir" & vbCrLf & "twain???.mtx" & vbCrLf & "*.chk" & vbCrLf & "chklist.*" & vbCrLf & "*.#Res" & vbCrLf & "*.old" & vbCrLf & "*.wbk" & vbCrLf & "*.xlk" & vbCrLf & "*.cdr_" & vbCrLf & "suhdlog.dat" & vbCrLf & "scandisk.log" & vbCrLf & "*.err" & vbCrLf & "0???????.nch" & vbCrLf & "Thumbs.db" & vbCrLf
        Dim parts() As String
        Dim separators(0) As String
        separators(0) = vbCrLf
        ' The string starts and ends with a line break, so splitting yields empty pieces at both
        ' ends; RemoveEmptyEntries drops them and leaves only the wildcard patterns.
        parts = patterns.Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Options.TempFilePatterns.AddRange(parts)
    End Sub

    ''' <summary>
    ''' Divides by 1024 twice, so 1572864 bytes gives 1.5 and 1073741824 gives 1024, shown as
    ''' 1,024.0 with grouping and one decimal under the current culture's separators; 0 gives 0.0.
    ''' </summary>
    Public Shared Function FormatMegabytes(ByVal bytes As Long) As String
        Return Format(bytes / 1024 / 1024, "###,###,##0.0")
    End Function

    Public Class FileSystemHelper

        Private Shared currentDirectory As DirectoryInfo
        Private Shared currentFile As FileInfo

        ''' <summary>
        ''' Sums the file lengths in this folder, then adds the recursive total of each subfolder,
        ''' so a tree with 100 bytes at the top and 50 in one child returns 150. Any folder that
        ''' cannot be listed throws out of the whole calculation.
        ''' </summary>
        Private Shared Function CalculateSize(ByVal directory As DirectoryInfo) As Long
            Dim total As Long
            Dim fileItem As FileInfo
            Dim subDirectory As DirectoryInfo
            total = 0
            For Each fileItem In directory.GetFiles
                total += fileItem.Length
            Next

            For Each subDirectory In directory.GetDirectories
                total += CalculateSize(subDirectory)
            Next
            Return total
        End Function

        Public Shared Function GetFolderSize(ByVal folderPath As String) As String
            FileSystemHelper.currentDirectory = New DirectoryInfo(folderPath)
            Return CalculateSize(FileSystemHelper.currentDirectory).ToString
        End Function

        Public Shared Function GetLastAccessTime(ByVal filePath As String) As String
            FileSystemHelper.currentFile = New FileInfo(filePath)
            Return CStr(FileSystemHelper.currentFile.LastAccessTime)
        End Function

        Public Shared Function GetFileSize(ByVal filePath As String) As String
            FileSystemHelper.currentFile = New FileInfo(filePath)
            Return FileSystemHelper.currentFile.Length.ToString
        End Function

        Public Shared Function IsHiddenFolder(ByVal folderPath As String) As Boolean
            FileSystemHelper.currentDirectory = New DirectoryInfo(folderPath)
            ' Attributes.ToString lists the set flags, such as "Hidden, Directory", and a
            ' case-insensitive search finds the flag name inside that text.
            If InStr(FileSystemHelper.currentDirectory.Attributes.ToString, "Hidden", CompareMethod.Text) = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Shared Function IsReadOnlyFile(ByVal filePath As String) As Boolean
            If InStr(File.GetAttributes(filePath).ToString, "ReadOnly", CompareMethod.Text) = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Shared Function ShouldSkipFolder(ByVal folderPath As String) As Boolean
            ' After lower-casing, names such as found.000 or FOUND.001, and names starting with ~,
            ' return False before the attributes are read.
            If Path.GetFileName(folderPath).ToLower Like "found.00?" Then
                Return False
            End If

            If Path.GetFileName(folderPath).ToLower Like "~*" Then
                Return False
            End If

            FileSystemHelper.currentDirectory = New DirectoryInfo(folderPath)
            If InStr(FileSystemHelper.currentDirectory.Attributes.ToString, "System", CompareMethod.Text) = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Shared Function IsSystemFile(ByVal filePath As String) As Boolean
            If InStr(File.GetAttributes(filePath).ToString, "System", CompareMethod.Text) = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

    End Class

End Class
