Imports DevExpress.XtraBars

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window built as the Launcher builds it, with two drives. Settings go to Mono's
''' registry in the test run's temporary folder (build.sh).
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own form, which Dispose
    ''' releases.
    ''' </summary>
    Private ReadOnly form As MainForm

    Public Sub New()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
        ' The menu assertions depend on these two names in this order.
        form = New MainForm(New DriveSnapshot() {Snapshot("WDC WD5000AAKS", "WD-1"), Snapshot("ST31000528AS", "ST-2")})
        form.EnsureHandle()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Shared Function Snapshot(ByVal name As String, ByVal serial As String) As DriveSnapshot
        ' The two snapshots differ only in name and serial; both have drive letter C and health
        ' 90.
        Return New DriveSnapshot(name, "500 GB", True, 100, 40, New String() {}, 90, 95, _
                                 New HDDObserver.Implementation.SmartAttribute() {}, New Char() {"C"c}, Date.Now, serial)
    End Function

    Private Function Field(Of T)(ByVal name As String) As T
        Return CType(GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    Private Function Captions(ByVal menu As BarSubItem) As String()
        ' Captions are returned in the menu's link order.
        Return menu.ItemLinks.Select(Function(link) link.Item.Caption).ToArray()
    End Function

    Private Function ShownPage() As PanelBase
        ' The shown page is the first page of the NavigationGroup that is the main panel's first
        ' control; the cast throws if anything else is there.
        Return CType(Field(Of Panel)("mainPanel").Controls(0), NavigationGroup).GetPages()(0)
    End Function

    <Fact>
    Public Sub ListsBothDrivesInTheMenuAndTheTools()
        Dim menu As GroupPage = Field(Of GroupPage)("panelMenu")
        ' The order is General Status, the drives in constructor order, Options, then About.
        Assert.Equal(New String() {"General Status", "WDC WD5000AAKS", "ST31000528AS", "Options", "About"}, _
                     menu.GetGroups().Select(Function(g) g.GetCaption()).ToArray())
        ' The Tools menu repeats the first four entries, then lists the five tool pages.
        Assert.Equal(New String() {"General Status", "WDC WD5000AAKS", "ST31000528AS", "Options", "Disk Cleaner", _
                                   "Disk Defragmenter", "Registry Cleaner", "Registry Defragmenter", "Windows Disk Tools"}, _
                     Captions(Field(Of BarSubItem)("toolsBarSubItem")))
        Assert.Equal(New String() {"About"}, Captions(Field(Of BarSubItem)("helpBarSubItem")))
        ' The first drive is shown at start; a drive is found by its name.
        Assert.Equal("WDC WD5000AAKS", CType(ShownPage(), DriveItemPage).Drive.GetName())
        MainForm.SelectNodeByName("ST31000528AS")
        Assert.Equal("ST31000528AS", CType(ShownPage(), DriveItemPage).Drive.GetName())
    End Sub

    <Theory>
    <InlineData(GetType(GeneralStatusPanel))>
    <InlineData(GetType(OptionsPanel))>
    <InlineData(GetType(AboutPage))>
    <InlineData(GetType(DiskCleanerPage))>
    <InlineData(GetType(DefragPage))>
    <InlineData(GetType(RegistryCleanerPage))>
    <InlineData(GetType(RegistryDefragPage))>
    <InlineData(GetType(ToolItemPage))>
    Public Sub ShowsThePageAskedFor(ByVal pageType As Type)
        ' Asking for any page type must make it the shown page and make the window visible,
        ' although the test never shows it.
        MainForm.NotifyNodesOfType(pageType, True)
        Assert.IsType(pageType, ShownPage())
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub ClosingHidesWhileTheTrayIsNeeded()
        ' The window is shown first, so Close has something to hide; afterwards the form must be
        ' hidden, not disposed, and the program not exiting.
        form.ShowWindow()
        form.Close()
        Assert.False(form.Visible)
        Assert.False(form.IsDisposed)
        Assert.False(AppState.IsExiting())
    End Sub

    <Fact>
    Public Sub LosingTheServiceEndsTheProgramWithItsMessagesSaved()
        ' The messages file is removed first, so the file checked later must have been written
        ' during this test.
        File.Delete(Project.GetMessagesFilePath())
        ' No service answers in the test run's own TMPDIR; the task loop's thread finds it gone.
        ServiceProxy.Connect()
        ' The call runs on a pool thread so the UI thread can keep pumping; its exception is
        ' swallowed.
        Threading.ThreadPool.QueueUserWorkItem(Sub(state)
                                                   Try
                                                       ServiceProxy.Service.GetDriveCount()
                                                   Catch
                                                   End Try
                                               End Sub)
        Try
            ' Disposal of the form is taken as the program ending, with a limit of 10.
            PumpUntil(Function() form.IsDisposed, 10)
            Assert.True(File.Exists(Project.GetMessagesFilePath()))
        Finally
            ' Cleared in Finally, so later tests start with exiting false even when an assertion
            ' here fails.
            AppState.SetExiting(False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects labels depth-first at every level; LinkLabel derives from Label, so links are
    ''' included.
    ''' </summary>
    Private Function Entries(ByVal parent As Control) As List(Of Label)
        Dim found As New List(Of Label)
        For Each child As Control In parent.Controls
            If TypeOf child Is Label Then found.Add(CType(child, Label))
            found.AddRange(Entries(child))
        Next
        Return found
    End Function

    <Fact>
    Public Sub MessagePanelShowsNoticesWithTheirLinksAndKeepsThem()
        Dim panel As MessagePanel = Field(Of MessagePanel)("systemMessagePanel")
        Dim ran As Boolean = False
        NoticeBoard.Add(New ActionNotice("TestAlert", NoticeSeverity.Critical, "Test Alert", "text", "Go there", Sub() ran = True))
        form.ShowWindow()
        Application.DoEvents()
        Dim link As LinkLabel = Entries(panel).OfType(Of LinkLabel)().Single(Function(l) l.Text = "Go there")
        ' OnLinkClicked is protected, so it is invoked by reflection with the first link, running
        ' the notice's action as a click would.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Assert.True(ran)

        ' The file sits in a new uniquely named folder, which is deleted at the end of the test.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "hddo-" & Guid.NewGuid().ToString("N"), "Messages.xml")
        panel.SaveMessages(file)
        ' With the notice removed from the board, the later panel can only show it from the saved
        ' file.
        NoticeBoard.Remove("TestAlert")
        Using later As New MessagePanel()
            later.LoadMessages(file)
            later.WriteMessage()
            Assert.Contains("Test Alert", Entries(later).Select(Function(l) l.Text))
        End Using
        IO.Directory.Delete(IO.Path.GetDirectoryName(file), True)
    End Sub

    <Fact>
    Public Sub ToggleMonitoringPublishesTheNewState()
        Dim published As New List(Of Object)
        ' Only MonitoringToggled events are subscribed to, and each published value is collected
        ' in order.
        EventBus.Instance().Subscribe(Sub(data) published.Add(data.Value), New EventKind() {EventKind.MonitoringToggled})
        ' The second tray item is the toggle; clicking it twice must publish False then True, so
        ' monitoring ends in the state it started in.
        Dim toggle As ToolStripMenuItem = MainForm.BuildTrayMenuItems()(1)
        toggle.PerformClick()
        toggle.PerformClick()
        Assert.Equal(New Object() {False, True}, published.ToArray())
    End Sub
End Class
