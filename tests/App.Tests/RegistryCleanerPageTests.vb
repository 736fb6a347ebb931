Imports Microsoft.Win32

''' <summary>
''' The Registry Cleaner page shown in the main window, on broken entries written into Mono's
''' registry in the test run's temporary folder (build.sh).
''' </summary>
Public Class RegistryCleanerPageTests
    Implements IDisposable

    ''' <summary>
    ''' Ends in a backslash so entry names can be appended directly.
    ''' </summary>
    Private Const AppPaths As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\"
    Private ReadOnly form As MainForm
    Private ReadOnly page As RegistryCleanerPage
    ''' <summary>
    ''' Each hive and key path made by Put, deleted again in Dispose.
    ''' </summary>
    Private ReadOnly created As New List(Of Tuple(Of RegistryKey, String))

    ''' <summary>
    ''' Builds a MainForm with no drives and forces its handle. It then takes the cleaner page from
    ''' the private mainPanel: its first control is a NavigationGroup, whose first page is cast to
    ''' RegistryCleanerPage.
    ''' </summary>
    Public Sub New()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
        form = New MainForm(New DriveSnapshot() {})
        form.EnsureHandle()
        MainForm.NotifyNodesOfType(GetType(RegistryCleanerPage), True)
        Dim mainPanel As Panel = CType(GetType(MainForm).GetField("mainPanel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Panel)
        page = CType(CType(mainPanel.Controls(0), NavigationGroup).GetPages()(0), RegistryCleanerPage)
    End Sub

    ''' <summary>
    ''' False lets a key that Fix already removed pass without error.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each k In created
            k.Item1.DeleteSubKeyTree(k.Item2, False)
        Next
        form.Dispose()
    End Sub

    ''' <summary>
    ''' A given value becomes the key's default (unnamed) value. The key is recorded for cleanup
    ''' even if the test removes it.
    ''' </summary>
    Private Sub Put(ByVal hive As RegistryKey, ByVal keyPath As String, Optional ByVal value As String = Nothing)
        Dim key As RegistryKey = hive.CreateSubKey(keyPath)
        If value IsNot Nothing Then key.SetValue("", value)
        key.Close()
        created.Add(Tuple.Create(hive, keyPath))
    End Sub

    Private Function Field(Of T)(ByVal name As String) As T
        Return CType(GetType(RegistryCleanerPage).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page), T)
    End Function

    ''' <summary>Clicks the button, then lets the window work until the condition holds.</summary>
    Private Sub Click(ByVal button As String, ByVal done As Func(Of Boolean))
        ' The button's work may finish later, so PumpUntil processes window messages for up to 60
        ' seconds until done holds, then asserts it.
        Field(Of Button)(button).PerformClick()
        PumpUntil(done, 60)
    End Sub

    Private Sub Scan()
        ' A scan counts as finished once Scan is enabled again and Stop is disabled.
        Click("scanButton", Function() Field(Of Button)("scanButton").Enabled AndAlso Not Field(Of Button)("stopButton").Enabled)
    End Sub

    Private Sub Fix()
        ' Fix counts as finished once the result list is empty. The second test shows this
        ' includes unticked rows.
        Click("fixButton", Function() Field(Of ListView)("resultList").Items.Count = 0)
    End Sub

    Private Function Row(ByVal keyPath As String) As ListViewItem
        ' Backslashes on both sides make the path match only whole segments of a row's text.
        ' Single throws if no row or more than one row matches.
        Return Field(Of ListView)("resultList").Items.Cast(Of ListViewItem)().Single(Function(r) r.Text.Contains("\" & keyPath & "\"))
    End Function

    <Fact>
    Public Sub ScanListsABrokenFileTypeAndAppPathAndFixRemovesThem()
        ' The extension's default value names a class that is never created, and the App Path
        ' entry has no value.
        Put(Registry.ClassesRoot, ".hddoreg", "hddoreg.missing")
        Put(Registry.LocalMachine, AppPaths & "hddoreg.exe")
        Scan()
        Assert.True(Row(".hddoreg").Checked)
        Assert.True(Row(AppPaths & "hddoreg.exe").Checked)
        Fix()
        Assert.Null(Registry.ClassesRoot.OpenSubKey(".hddoreg"))
        Assert.Null(Registry.LocalMachine.OpenSubKey(AppPaths & "hddoreg.exe"))
    End Sub

    <Fact>
    Public Sub AnUntickedFindingStaysAndIsUntickedInTheNextScan()
        Put(Registry.LocalMachine, AppPaths & "hddokeep.exe")
        Put(Registry.LocalMachine, AppPaths & "hddogone.exe")
        Scan()
        Row(AppPaths & "hddokeep.exe").Checked = False
        Fix()
        Assert.NotNull(Registry.LocalMachine.OpenSubKey(AppPaths & "hddokeep.exe"))
        Assert.Null(Registry.LocalMachine.OpenSubKey(AppPaths & "hddogone.exe"))
        ' The kept entry is found again, but its unticked state is remembered.
        Scan()
        Assert.False(Row(AppPaths & "hddokeep.exe").Checked)
    End Sub

End Class
