<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job through the real classes. The registry keys live in Mono's registry under the test
''' run's temporary folders (build.sh), files in a temporary folder of each test.
''' </summary>
Public Class ScanersBaseTests
    Implements IDisposable

    ''' <summary>
    ''' A unique folder for each test instance. The "N" format gives the GUID as 32 hex digits
    ''' without hyphens.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "hddo-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly created As New List(Of RegistryKey())
    ''' <summary>
    ''' A path the tests never create.
    ''' </summary>
    Private Const Missing As String = "C:\hddo-missing\app.exe"

    Public Sub New()
        Directory.CreateDirectory(temp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each k In created
            ' Turns the key's full name into a path relative to its hive. For example,
            ' "HKEY_LOCAL_MACHINE\SOFTWARE\HDDOFix" minus "HKEY_LOCAL_MACHINE" and the backslash
            ' gives "SOFTWARE\HDDOFix". False tolerates keys that a Fix already deleted.
            k(0).DeleteSubKeyTree(k(1).Name.Substring(k(0).Name.Length + 1), False)
        Next
        Directory.Delete(temp, True)
    End Sub

    ''' <summary>Creates a key (and a value in it when a name is given).</summary>
    Private Function Put(ByVal hive As RegistryKey, ByVal keyPath As String, Optional ByVal name As String = Nothing, Optional ByVal value As String = Nothing) As RegistryKey
        ' The key is returned still open so callers can add more values to it.
        Dim key As RegistryKey = hive.CreateSubKey(keyPath)
        If name IsNot Nothing Then key.SetValue(name, value)
        created.Add(New RegistryKey() {hive, key})
        Return key
    End Function

    Private Function NewFile(ByVal name As String, ByVal age As Integer) As String
        Dim file As String = Path.Combine(temp, name)
        System.IO.File.WriteAllText(file, "x")
        ' Backdates the file by age days, so 30 and 0 put files on either side of the cleaner's
        ' age limit.
        System.IO.File.SetLastWriteTime(file, Date.Now.AddDays(-age))
        Return file
    End Function

    ''' <summary>
    ''' The list is read as soon as Start returns, so these tests rely on Start(False) reporting
    ''' every item before it returns.
    ''' </summary>
    Private Shared Function Scan(Of T As EventArgs)(ByVal job As IEventSource(Of T)) As List(Of T)
        Dim found As New List(Of T)
        AddHandler job.ItemReported, Sub(sender, e) found.Add(e)
        job.Start(False)
        Return found
    End Function

    Private Shared Function Keys(ByVal items As List(Of RegistryItem)) As String()
        ' Lowercased "path|name". The default value gives nothing after the bar, as in
        ' ".hddobad|".
        Return items.Select(Function(i) (i.KeyPath & "|" & i.ValueName).ToLower()).ToArray()
    End Function

    <Fact>
    Public Sub FileTypeScannerReportsAnExtensionOfAMissingType()
        ' .hddobad names a class that is never created, while .hddogood names hddogoodfile, which
        ' is created below.
        Put(Registry.ClassesRoot, ".hddobad", "", "hddobad.missing")
        Put(Registry.ClassesRoot, ".hddogood", "", "hddogoodfile")
        Put(Registry.ClassesRoot, "hddogoodfile", "", "Good file")
        Dim found = Keys(Scan(New FileTypeScanner()))
        Assert.Contains(".hddobad|", found)
        Assert.DoesNotContain(found, Function(k) k.Contains("hddogood"))
    End Sub

    <Theory>
    <InlineData(".hddostale")>
    <InlineData("hddostale")>
    Public Sub FileTypeScannerReportsNoNumberValueWithTheDataOfTheValueBefore(ByVal root As String)
        ' Runs for an extension key and for a plain class key. The string value naming a missing
        ' file is reported, but the numeric Count below it is not.
        Put(Registry.ClassesRoot, root, "Path", Missing)
        Put(Registry.ClassesRoot, root & "\Sub").SetValue("Count", 1)
        Dim found = Keys(Scan(New FileTypeScanner()))
        Assert.Contains(root & "|path", found)
        Assert.DoesNotContain(root & "\sub|count", found)
    End Sub

    <Fact>
    Public Sub FileTypeScannerReportsAnExplorerExtensionWithNothingBelowIt()
        Const exts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\"
        Put(Registry.CurrentUser, exts & ".hddoopen")
        Put(Registry.CurrentUser, exts & ".hddoopen\OpenWithList")
        ' Element 1 of the tags holds the reason text that is checked.
        Dim found = Scan(New FileTypeScanner()).Select(Function(i) i.KeyPath & "|" & i.GetTags()(1)).ToList()
        Assert.Contains(exts & ".hddoopen|Invalid FileExt", found)
    End Sub

    <Fact>
    Public Sub AppPathScannerReportsAnEmptyAppPathAndAValueNamingAMissingFile()
        Put(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\hddo.exe")
        ' Bad names a missing file, while Good names a file that exists.
        Put(Registry.LocalMachine, "SOFTWARE\HDDOApp", "Bad", Missing)
        Put(Registry.LocalMachine, "SOFTWARE\HDDOApp", "Good", NewFile("app.exe", 0))
        Dim found = Keys(Scan(New RegistryAppPathScanner()))
        Assert.Contains("software\microsoft\windows\currentversion\app paths\hddo.exe|", found)
        Assert.Contains("software\hddoapp|bad", found)
        Assert.DoesNotContain("software\hddoapp|good", found)
    End Sub

    <Fact>
    Public Sub SoftwareScannerReportsAnEmptyProgramKey()
        ' HDDOEmpty holds only an empty subkey, while HDDOFull has a value below it.
        Put(Registry.LocalMachine, "SOFTWARE\HDDOEmpty\Sub")
        Put(Registry.LocalMachine, "SOFTWARE\HDDOFull\Sub", "Version", "1")
        Dim found = Keys(Scan(New SoftwareRegistryScanner()))
        Assert.Contains("software\hddoempty|", found)
        Assert.DoesNotContain("software\hddofull|", found)
    End Sub

    <Fact>
    Public Sub HelpReaderReportsAHelpFileThatIsNotInItsFolder()
        NewFile("good.hlp", 0)
        ' The value name is the help file and the data is its folder. good.hlp really exists in
        ' temp.
        Put(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows\Help", "bad.hlp", "C:\hddo-missing")
        Put(Registry.LocalMachine, "SOFTWARE\Microsoft\Windows\Help", "good.hlp", temp)
        Dim found = Keys(Scan(New HelpRegistryReader()))
        Assert.Contains("software\microsoft\windows\help|bad.hlp", found)
        Assert.DoesNotContain("software\microsoft\windows\help|good.hlp", found)
    End Sub

    <Fact>
    Public Sub ComCheckerReportsAnInprocServerThatIsMissing()
        ' One class points at a missing DLL and the other at a real file. The finding is keyed at
        ' the CLSID level.
        Const bad As String = "{0D0D0D0D-0000-0000-0000-00000000BAD0}"
        Const good As String = "{0D0D0D0D-0000-0000-0000-000000009000}"
        Put(Registry.ClassesRoot, "CLSID\" & bad & "\InprocServer32", "", "C:\hddo-missing\x.dll")
        Put(Registry.ClassesRoot, "CLSID\" & good & "\InprocServer32", "", NewFile("x.dll", 0))
        Dim found = Keys(Scan(New ComRegistryChecker()))
        Assert.Contains(("CLSID\" & bad & "|").ToLower(), found)
        Assert.DoesNotContain(found, Function(k) k.Contains(good.ToLower()))
    End Sub

    <Fact>
    Public Sub TempFileCleanerReportsAnOldTempFileAndNotAFreshOne()
        ' TEMP is set for the whole process. The assembly attribute turns off parallel tests, so
        ' no other test sees this mid-run.
        Environment.SetEnvironmentVariable("TEMP", temp)
        Dim old As String = NewFile("old.tmp", 30)
        NewFile("fresh.tmp", 0)
        ' Backslashes become slashes so Path.GetFileName works where the separator is "/".
        Dim found = Scan(New TempFileCleaner(temp)).Select(Function(r) Path.GetFileName(r.Path.Replace("\", "/"))).ToList()
        Assert.Contains("old.tmp", found)
        Assert.DoesNotContain("fresh.tmp", found)
    End Sub

    <Fact>
    Public Sub TempFileCleanerScansTheRecentFolderInAnotherLanguage()
        Put(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Recent", temp)
        NewFile("old.tmp", 30)
        ' Changes a shared localized text, and the Finally block removes it so later tests get the
        ' usual text.
        Localizer.Texts(2198) = "Récent"
        Try
            Assert.Contains("Récent File", Scan(New TempFileCleaner(temp)).Select(Function(r) r.Description))
        Finally
            Localizer.Texts.Remove(2198)
        End Try
    End Sub

    <Theory>
    <InlineData("Bad", "value", True)>
    <InlineData("", "key", False)>
    Public Sub FixingARegistryItemRemovesItsValueOrItsKey(ByVal name As String, ByVal kind As String, ByVal keyStays As Boolean)
        ' The key holds Bad and Other. Fixing the value "Bad" leaves Other, while an empty name of
        ' kind "key" deletes the whole key.
        Put(Registry.LocalMachine, "SOFTWARE\HDDOFix", "Bad", Missing).SetValue("Other", "1")
        CType(New RegistryItem("HKEY_LOCAL_MACHINE", "SOFTWARE\HDDOFix", name, Missing, "Invalid Path", kind), IScanListItem).Fix()
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\HDDOFix")
        Assert.Equal(keyStays, key IsNot Nothing)
        If keyStays Then Assert.Equal(New String() {"Other"}, key.GetValueNames())
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub FixingAScanResultDeletesItsFileOrFolder(ByVal isFile As Boolean)
        Dim target As String = Path.Combine(temp, "found")
        If isFile Then
            System.IO.File.WriteAllText(target, "x")
        Else
            Directory.CreateDirectory(Path.Combine(target, "sub"))
        End If
        ' The first argument chooses between a file and a folder. The folder has a subfolder, so
        ' its deletion must remove that too.
        CType(New ScanResult(isFile, target, "1", 1, "Temp File", ""), IScanListItem).Fix()
        Assert.False(System.IO.File.Exists(target) OrElse Directory.Exists(target))
    End Sub

    <Fact>
    Public Sub UnselectedItemsRoundTripThroughItsFile()
        ' Clears the private shared instance so that GetInstance builds a new one. The second
        ' clear below forces a reload from excls.exc.
        Dim field = GetType(UnselectedItems).GetField("instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        field.SetValue(Nothing, Nothing)
        UnselectedItems.GetInstance(temp).SetExcluded(GetType(ScanResult), "C:\a.tmp", True)
        UnselectedItems.SaveInstance()
        field.SetValue(Nothing, Nothing)
        Dim loaded = UnselectedItems.GetInstance(temp)
        Assert.True(System.IO.File.Exists(Path.Combine(temp, "excls.exc")))
        Assert.True(loaded.IsExcluded(GetType(ScanResult), "C:\a.tmp"))
        ' Exclusions depend on the item type as well as the path.
        Assert.False(loaded.IsExcluded(GetType(RegistryItem), "C:\a.tmp"))
    End Sub

    <Fact>
    Public Sub FilterPanelListsFindingsAndFixesTheSelectedOnes()
        Dim old1 As String = NewFile("one.tmp", 30)
        Dim old2 As String = NewFile("two.tmp", 30)
        Environment.SetEnvironmentVariable("TEMP", temp)
        Dim panel As New FilterPanel(Of ScanResult)(New Panel(), New ListView(), New Label(), New TempFileCleaner(temp), temp)
        Dim listed As New List(Of ScanResult)
        AddHandler panel.ItemChanged, Sub(s, item) If item.IsListed Then listed.Add(item)
        panel.StartScan(False)
        ' At least the two files made here are listed.
        Assert.True(panel.GetItemCount() >= 2)
        For Each item In listed
            ' Selects one.tmp and deselects every other listed item.
            item.IsSelected = Path.GetFileName(item.Path.Replace("\", "/")) = "one.tmp"
        Next
        Dim done As New Threading.ManualResetEvent(False)
        AddHandler panel.WorkFinished, Sub(s, e) done.Set()
        ' Fixing finishes on another thread, so the test waits up to 10 seconds for WorkFinished.
        panel.FixSelected()
        Assert.True(done.WaitOne(10000))
        ' The list ends up empty, yet only one.tmp is deleted, because two.tmp was deselected.
        Assert.Equal(0, panel.GetItemCount())
        Assert.False(System.IO.File.Exists(old1))
        Assert.True(System.IO.File.Exists(old2))
    End Sub

    ''' <summary>A job whose work fails.</summary>
    Private Class FailingJob
        Inherits ThreadedJob(Of EventArgs)

        Protected Overrides Sub DoWork()
            Throw New IOException("The drive is gone")
        End Sub
    End Class

    <Fact>
    Public Sub AJobThatFailsOnItsOwnThreadEndsAndTheProgramGoesOn()
        Dim job As New FailingJob()
        Dim worker As Threading.Thread = Nothing
        Dim ended As New Threading.ManualResetEvent(False)
        ' Records the thread the Finished handler runs on.
        job.AddFinished(Sub(s, e)
                           worker = Threading.Thread.CurrentThread
                           ended.Set()
                       End Sub)
        ' Start(True) runs the work on its own thread. Despite the exception, Finished must still
        ' be raised there, the thread must end and the job must stop running.
        job.Start(True)
        Assert.True(ended.WaitOne(10000))
        Assert.True(worker.Join(10000))
        Assert.False(job.IsRunning)
    End Sub

End Class
