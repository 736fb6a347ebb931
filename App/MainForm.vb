' Hosts the program's main window, which has a fixed size. It shows a menu panel of general,
' per-drive, options and about groups, a tools panel, a File/Tools/Help menu bar and a status bar
' with drive counts and activity. The constructor builds the navigation groups, the dock panels
' and then the node tree. It stores itself in a shared instance so shared methods called from the
' tray, from other threads or from other pages can reach it. It also subscribes to the event bus
' for status refresh, settings changes and exit requests. Closing hides the form to the tray while
' ShouldStayInTray holds; otherwise state is saved once and the application exits.
Imports DevExpress.XtraBars

Public NotInheritable Class MainForm
    Implements IDriveDataListener

    ''' <summary>
    ''' Shared reference to the single form, set in the constructor; every shared method
    ''' dereferences it, so none of them may run before a MainForm has been constructed.
    ''' </summary>
    Private Shared _instance As MainForm
    Private toolsMenuPanel As GroupPage
    Private panelMenu As GroupPage
    Private generalStatusGroup As NavigationGroup
    Private diskCleanerGroup As NavigationGroup
    Private defragGroup As NavigationGroup
    Private registryDefragGroup As NavigationGroup
    Private registryCleanerGroup As NavigationGroup
    Private windowsToolsGroup As NavigationGroup
    Private optionsGroup As NavigationGroup
    Private aboutGroup As NavigationGroup
    ''' <summary>
    ''' Drive snapshots from the constructor; BuildNodeTree makes one drive group per entry, in this
    ''' order.
    ''' </summary>
    Public Drives As DriveSnapshot()
    ''' <summary>
    ''' Holds mainGroups, then one Nothing entry, then toolGroups; BuildToolsMenu treats the Nothing
    ''' as the start of a separated block whose items stay enabled when monitoring is off.
    ''' </summary>
    Private allGroups As List(Of NavigationGroup)
    ''' <summary>
    ''' Set on the first real close, so the save sequence in FormClosing runs once even if closing
    ''' is raised again, for example by Application.Exit.
    ''' </summary>
    Private settingsSaved As Boolean
    Private driveGroups As NavigationGroup()
    Private mainGroups As List(Of NavigationGroup)
    Private toolGroups As List(Of NavigationGroup)
    ''' <summary>
    ''' Menu group that was selected when monitoring was switched off, shown again when it is
    ''' switched back on.
    ''' </summary>
    Private Shared lastGroup As NavigationGroup
    ''' <summary>
    ''' Set by NotifyNodesOfType so that a later BuildNodeTree keeps the requested page instead of
    ''' selecting the default drive.
    ''' </summary>
    Private specificShown As Boolean
    ''' <summary>
    ''' When False, the menu panel is disabled and every Tools menu item before the separator is
    ''' disabled.
    ''' </summary>
    Private Shared monitoringEnabled As Boolean = True

    ''' <summary>
    ''' Raised by ToggleMonitoring with the new monitoring state.
    ''' </summary>
    Public Shared Event StateChanged As EventHandler(Of ToggleEventArgs)

    Public Sub New(ByVal snapshots As DriveSnapshot())
        ' Required for Windows Form Designer support
        InitializeComponent()
        InitializeMainMenu()
        ' Minimum and maximum are pinned to the designer size, so the window cannot be resized.
        Me.MinimumSize = Me.Size
        Me.MaximumSize = Me.Size
        ' Stored before the event subscriptions below, so callbacks and tray actions that go
        ' through shared methods find this form.
        _instance = Me
        Me.Text = Project.ProductName

        Drives = snapshots

        ' Order matters: CreateDockPanels builds the tools panel from the group fields made here,
        ' and BuildNodeTree needs both panels from CreateDockPanels.
        CreateNavigationGroups()
        CreateDockPanels()
        BuildNodeTree()

        panelMenu.BackColor = Project.SecondaryDarkColor
        systemMessagePanel.BackColor = Project.SecondaryDarkColor

        ' Reloads messages that FormClosing saved to the same path.
        systemMessagePanel.LoadMessages(Project.GetMessagesFilePath())
        AddHandler systemMessagePanel.MessageClicked, AddressOf MessagePanelClicked

        Factory.AddMessageDispatcher(systemMessagePanel)

        Me.Icon = EmbeddedResources.LoadIcon("big_icos.main.ico")

        ' Any of the three drive events refreshes the status bar; RefreshFromData returns early
        ' until the window handle exists.
        EventBus.Instance().Subscribe(New EventCallback(AddressOf RefreshFromData), _
                                      New EventKind() {EventKind.DrivesChanged, EventKind.SmartUpdated, EventKind.ActivityUpdated})
        ' A settings change closes the form only if it is hidden and nothing needs the tray.
        EventBus.Instance().Subscribe(New EventCallback(AddressOf ForceClose), _
                                      New EventKind() {EventKind.SettingsChanged})
        ' Exit requests may come from other threads, so ExitApplication is queued on the form's
        ' thread with BeginInvoke; the request is dropped if no handle exists yet.
        EventBus.Instance().Subscribe(New EventCallback(Sub(data) If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf ExitApplication))), _
                                      New EventKind() {EventKind.ExitRequested})

        ' Fills the status bar once the handle exists, because RefreshFromData ignores calls made
        ' before that.
        AddHandler Me.HandleCreated, AddressOf MainFormHandleCreated

        ' This call is required to prevent flicking on show
        Me.DoubleBuffered = True
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' Closes the hidden form when nothing has to stay in the tray
    ''' </summary>
    Private Sub ForceClose(ByVal data As DriveDataSnapshot)
        ' Closing a hidden form goes through FormClosing, which saves state and exits because
        ' ShouldStayInTray was just found False.
        If Not Me.Visible Then
            If Not ShouldStayInTray() Then
                Me.Close()
            End If
        End If
    End Sub

#Region "Main menu"

    Private Sub InitializeMainMenu()
        manuBarSubItem.Caption = Localizer.GetString(101, "&File")
        toolsBarSubItem.Caption = Localizer.GetString(103, "&Tools")
        helpBarSubItem.Caption = Localizer.GetString(104, "&Help")
        closeBarButtonItem.Caption = Localizer.GetString(102, "&Close to tray")
        barManagerHomePageBarButtonItem.Caption = Localizer.GetString(304, "Home Page")
    End Sub

    Private Sub MainFormHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
        RefreshFromData(Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the language submenu from scratch each time, checking the item whose caption equals
    ''' the current language.
    ''' </summary>
    Private Sub BuildLanguageMenu()
        languageMenu.ClearLinks()
        Dim languages As String() = LanguageService.GetLanguages()
        For Each language As String In languages
            AddLanguageItem(language)
        Next
    End Sub

    Private Sub AddLanguageItem(ByVal language As String)
        Dim item As New BarButtonItem(mainBarManager, language)
        AddHandler item.ItemClick, AddressOf LanguageItemClick
        item.ButtonStyle = BarButtonStyle.Check
        item.Down = (language = LanguageService.GetCurrentLanguage())
        languageMenu.AddItem(item)
    End Sub

    ''' <summary>
    ''' Saves the chosen language, then offers a restart; the new process is started after
    ''' ExitApplication has closed the form, and it receives the "nocheck nohide" arguments.
    ''' </summary>
    Private Shared Sub LanguageItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        LanguageService.SetLanguage(e.Item.Caption)
        If ErrorLogger.AskQuestion(Localizer.GetString(1907, "Do you want to restart {0} now?", "HDD Observer")) = DialogResult.Yes Then
            ExitApplication()
            ' Type.GetType returns Nothing outside Mono, and the executable is then started
            ' directly.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                ' Under Mono the program is an assembly the runtime starts.
                Process.Start("mono", String.Format("""{0}"" nocheck nohide", Application.ExecutablePath))
            Else
                Process.Start(Application.ExecutablePath, "nocheck nohide")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example with allGroups = [General, drive C, drive D, Options, About, Nothing, Disk Cleaner,
    ''' ...]: About is skipped, because it goes to Help. The Nothing sets beginGroup and
    ''' alwaysEnabled, so Disk Cleaner starts a separated group. With monitoring off, General, C, D
    ''' and Options are disabled while every tool item stays enabled.
    ''' </summary>
    Private Sub BuildToolsMenu(ByVal groups As IEnumerable(Of NavigationGroup))
        Dim item As BarButtonItem = Nothing
        Dim alwaysEnabled As Boolean = False
        Dim beginGroup As Boolean = False
        toolsBarSubItem.ClearLinks()
        toolsBarSubItem.LinksPersistInfo.Clear()

        For Each navGroup As NavigationGroup In groups
            If navGroup Is aboutGroup Then Continue For
            If navGroup IsNot Nothing Then
                item = New BarButtonItem(mainBarManager, navGroup.GetCaption())
                AddHandler item.ItemClick, AddressOf MenuItemClick
                ' The Tag holds the group's first page; MenuItemClick finds the group by it, and
                ' ShowGroup sets the check marks by it.
                item.Tag = navGroup.GetPages()(0)
                item.Glyph = navGroup.GetPages()(0).GetImage()
                item.Enabled = monitoringEnabled OrElse alwaysEnabled
                item.ButtonStyle = BarButtonStyle.Check
                toolsBarSubItem.AddItem(item)
                If beginGroup Then
                    toolsBarSubItem.ItemLinks(toolsBarSubItem.ItemLinks.Count - 1).BeginGroup = True
                    beginGroup = False
                End If
            Else
                beginGroup = True
                alwaysEnabled = True
            End If
        Next

        ' The Help menu is rebuilt on every call and holds just the About item, tagged with the
        ' About group's first page.
        helpBarSubItem.ClearLinks()
        Dim aboutItem As New BarButtonItem(mainBarManager, aboutGroup.GetCaption())
        AddHandler aboutItem.ItemClick, AddressOf MenuItemClick
        aboutItem.Tag = aboutGroup.GetPages()(0)
        aboutItem.Glyph = aboutGroup.GetPages()(0).GetImage()
        helpBarSubItem.AddItem(aboutItem)
    End Sub

    Private Shared Sub MenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The page comes from the Tag of the pressed link's item, which BuildToolsMenu set to a
        ' group's first page.
        ShowPage(CType(CType(sender, BarManager).PressedLink.Item.Tag, PanelBase))
    End Sub

#End Region

#Region "Panels"

    ''' <summary>
    ''' Every group wraps pages; About holds three pages and the others one. Menu building and page
    ''' lookups only ever use page index 0.
    ''' </summary>
    Private Sub CreateNavigationGroups()
        generalStatusGroup = New NavigationGroup(Localizer.GetString(207, "General Status"), _
                                                 New PanelBase() {New GeneralStatusPanel()})
        diskCleanerGroup = New NavigationGroup(Localizer.GetString(211, "Disk Cleaner"), _
                                               New PanelBase() {New DiskCleanerPage()})
        defragGroup = New NavigationGroup(Localizer.GetString(212, "Disk Defragmenter"), _
                                          New PanelBase() {New DefragPage()})
        registryDefragGroup = New NavigationGroup(Localizer.GetString(214, "Registry Defragmenter"), _
                                                  New PanelBase() {New RegistryDefragPage()})
        registryCleanerGroup = New NavigationGroup(Localizer.GetString(213, "Registry Cleaner"), _
                                                   New PanelBase() {New RegistryCleanerPage()})
        windowsToolsGroup = New NavigationGroup(Localizer.GetString(215, "Windows Disk Tools"), _
                                                New PanelBase() {New ToolItemPage(Localizer.GetString(215, "Windows Disk Tools"), _
                                                                                  EmbeddedResources.LoadIcon("big_icos.windows_tools.ico"), _
                                                                                  ToolProvider.CreateTools(SystemTool.GetSystemTools()))})
        optionsGroup = New NavigationGroup(Localizer.GetString(208, "Options"), _
                                           New PanelBase() {New OptionsPanel()})
        aboutGroup = New NavigationGroup(Localizer.GetString(209, "About"), _
                                         New PanelBase() {New AboutPage(), New HelpPage(), New LicensePage()})
    End Sub

    Private Sub CreateDockPanels()
        ' The menu panel gets its groups later in BuildNodeTree, while the tools panel receives
        ' its groups at construction.
        panelMenu = New GroupPage With {.HasBorder = False, .CaptionText = Localizer.GetString(206, "Menu")}
        AddHandler panelMenu.NodeSelected, AddressOf GroupNodeSelected

        toolsMenuPanel = New GroupPage(Localizer.GetString(210, "Tools"), "big_icos.tools.ico", _
                                       New NavigationGroup() {diskCleanerGroup, defragGroup, registryCleanerGroup, _
                                                              registryDefragGroup, windowsToolsGroup}) _
                         With {.HasBorder = False, .CaptionText = Localizer.GetString(210, "Tools")}
        AddHandler toolsMenuPanel.NodeSelected, AddressOf GroupNodeSelected

        panelContainer.AddPanels(New PanelBase() {panelMenu, toolsMenuPanel})
    End Sub

    Private Sub MessagePanelClicked(ByVal sender As Object, ByVal e As EventArgs)
        ShowWindow()
        systemMessagePanel.WriteMessage()
    End Sub

    Private Sub GroupNodeSelected(ByVal sender As Object, ByVal e As NodeSelectedArgs)
        ShowGroup(e.Group)
    End Sub

    Public Sub BuildNodeTree()
        ' With zero drives the upper bound is -1, which gives an empty array and no drive groups.
        driveGroups = New NavigationGroup(Drives.Length - 1) {}
        For i As Integer = 0 To Drives.Length - 1
            driveGroups(i) = New NavigationGroup(New PanelBase() {New DriveItemPage(Drives(i))})
        Next

        ' This order (General, drives, Options, About) is the order of both the menu panel and the
        ' Tools menu.
        mainGroups = New List(Of NavigationGroup) From {generalStatusGroup}
        mainGroups.AddRange(driveGroups)
        mainGroups.AddRange(New NavigationGroup() {optionsGroup, aboutGroup})

        toolGroups = New List(Of NavigationGroup)
        toolGroups.AddRange(toolsMenuPanel.GetGroups())

        allGroups = New List(Of NavigationGroup)
        allGroups.AddRange(mainGroups)
        ' Separator marker read by BuildToolsMenu; it never reaches a panel.
        allGroups.Add(Nothing)
        allGroups.AddRange(toolGroups)

        BuildToolsMenu(allGroups.ToArray())
        panelMenu.SetGroups(mainGroups.ToArray())

        ' The default selection is the first drive, or the first menu group (General) when there
        ' are no drives.
        If Not specificShown Then
            If driveGroups.Length > 0 Then
                ShowGroup(driveGroups(0))
            Else
                ShowGroup(panelMenu.GetGroups()(0))
            End If
        End If

        BuildLanguageMenu()
    End Sub

    ''' <summary>
    ''' Creates the window handle without showing the form, so Invoke, BeginInvoke and the
    ''' HandleCreated refresh work while the form is hidden.
    ''' </summary>
    Public Sub EnsureHandle()
        MyBase.CreateHandle()
        systemMessagePanel.CreateHandles()
    End Sub

    ''' <summary>
    ''' Restores the window, then matches the page by identity against the first page of the main
    ''' groups and then of the tool groups; if nothing matches, the window is only restored.
    ''' </summary>
    Private Shared Sub ShowPage(ByVal page As PanelBase)
        RestoreWindow()
        For Each navGroup As NavigationGroup In _instance.mainGroups
            If navGroup.GetPages()(0) Is page Then
                _instance.ShowGroup(navGroup)
                Return
            End If
        Next
        For Each navGroup As NavigationGroup In _instance.toolGroups
            If navGroup.GetPages()(0) Is page Then
                _instance.ShowGroup(navGroup)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The loop does not stop at a match, so each drive group whose name equals the given name is
    ''' shown in turn.
    ''' </summary>
    Public Shared Sub SelectNodeByName(ByVal name As String)
        RestoreWindow()
        For Each navGroup As NavigationGroup In _instance.driveGroups
            If CType(navGroup.GetPages()(0), DriveItemPage).Drive.GetName() = name Then
                _instance.ShowGroup(navGroup)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches the exact runtime type of each first page, searching main groups before tool groups.
    ''' When notify is set and the page is IRefreshable, it is refreshed with args after being
    ''' shown.
    ''' </summary>
    Public Shared Sub NotifyNodesOfType(ByVal pageType As Type, ByVal notify As Boolean, ByVal ParamArray args As String())
        _instance.specificShown = True
        RestoreWindow()
        For Each navGroup As NavigationGroup In _instance.mainGroups
            If navGroup.GetPages()(0).GetType() Is pageType Then
                _instance.ShowGroup(navGroup)
                If notify AndAlso TypeOf navGroup.GetPages()(0) Is IRefreshable Then
                    CType(navGroup.GetPages()(0), IRefreshable).RefreshContent(False, args)
                End If
                Return
            End If
        Next
        For Each navGroup As NavigationGroup In _instance.toolGroups
            If navGroup.GetPages()(0).GetType() Is pageType Then
                _instance.ShowGroup(navGroup)
                If notify AndAlso TypeOf navGroup.GetPages()(0) Is IRefreshable Then
                    CType(navGroup.GetPages()(0), IRefreshable).RefreshContent(False, args)
                End If
                Return
            End If
        Next
    End Sub

    Private Sub ShowGroup(ByVal navGroup As NavigationGroup)
        ' Returns early when the group is already displayed, so no re-layout happens.
        If mainPanel.Controls.Count > 0 Then
            If mainPanel.Controls(0) Is navGroup Then Return
        End If
        ' Expands whichever side panel owns the group if that panel is collapsed.
        If panelMenu.ContainsGroup(navGroup) AndAlso panelMenu.Collapsed Then
            panelMenu.Expand()
        End If
        If toolsMenuPanel.ContainsGroup(navGroup) AndAlso toolsMenuPanel.Collapsed Then
            toolsMenuPanel.Expand()
        End If

        ' The group control is sized to the panel's current size, and layout is suspended while
        ' the old control is swapped out.
        mainPanel.SuspendLayout()
        mainPanel.Controls.Clear()
        navGroup.Location = New Point(0, 0)
        navGroup.Size = mainPanel.Size
        mainPanel.Controls.Add(navGroup)
        mainPanel.ResumeLayout()
        mainPanel.PerformLayout()

        ' Checks the Tools menu item whose Tag is this group's first page and unchecks the rest;
        ' the Help About item is not in this list.
        For Each link As BarItemLink In toolsBarSubItem.ItemLinks
            CType(link.Item, BarButtonItem).Down = link.Item.Tag Is navGroup.GetPages()(0)
        Next
    End Sub

    ''' <summary>
    ''' Activates the form and starts the alert sound monitor when the form loads.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        Activate()
        AlertSoundMonitor.Start()
    End Sub

    Public Shared Sub RestoreWindow()
        ' A second copy's call arrives on a remoting thread, and tasks call from theirs.
        If _instance.InvokeRequired Then
            ' Invoke blocks the caller until the form's thread has run RestoreWindow again, where
            ' InvokeRequired is False.
            _instance.Invoke(New MethodInvoker(AddressOf RestoreWindow))
            Return
        End If
        _instance.ShowWindow()
        _instance.Activate()
    End Sub

    ''' <summary>
    ''' Every step goes through Invoke, so tray callbacks from any thread act on the form's thread.
    ''' </summary>
    Public Shared Sub ToggleVisibility()
        If _instance.Visible Then
            _instance.Invoke(New MethodInvoker(AddressOf _instance.HideWindow))
            Return
        End If
        _instance.Invoke(New MethodInvoker(AddressOf _instance.ShowWindow))
        _instance.Invoke(New MethodInvoker(AddressOf _instance.Activate))
    End Sub

    ''' <summary>
    ''' Expands form and brings it to focus
    ''' </summary>
    Public Sub ShowWindow()
        If Not Me.Visible Then
            Me.Show()
        Else
            Me.Activate()
        End If

        ' Pending messages are written each time the form is shown; HideWindow clears them.
        systemMessagePanel.WriteMessage()
    End Sub

    ''' <summary>
    ''' Collapses form
    ''' </summary>
    Public Sub HideWindow()
        MyBase.Hide()
        ' Clears messages so they are written again on the next ShowWindow.
        systemMessagePanel.ClearAllMessages()
    End Sub

#End Region

#Region "Handling closing form"

    ''' <summary>
    ''' Example: with ShowHddsActivity on, clicking Close cancels the close and hides the form.
    ''' ExitApplication sets the exiting flag, and a Windows shutdown skips the tray check, so both
    ''' continue to the save.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If Not AppState.IsExiting() AndAlso _
           e.CloseReason <> CloseReason.WindowsShutDown AndAlso _
           ShouldStayInTray() Then
            e.Cancel = True
            HideWindow()
            Return
        End If

        ' Any later closing, including one raised by Application.Exit below, returns here without
        ' saving again.
        If settingsSaved Then Return

        ' Records the tray state under "HaveIcons", then publishes ApplicationClosing before
        ' saving settings, messages and each drive page's state.
        AppSettings.SetValue("HaveIcons", _instance.ShouldStayInTray().ToString())
        settingsSaved = True
        EventBus.Instance().Publish(EventKind.ApplicationClosing)
        AppSettings2.Instance().Save()
        systemMessagePanel.SaveMessages(Project.GetMessagesFilePath())
        For Each navGroup As NavigationGroup In driveGroups
            CType(navGroup.GetPages()(0), DriveItemPage).SaveState()
        Next
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Returns True if the "ShowHddsActivity" setting (default True) is on or any drive page shows
    ''' a tray icon; with the setting off and no drives it returns False.
    ''' </summary>
    Public Function ShouldStayInTray() As Boolean
        If AppSettings.GetValue("ShowHddsActivity", True) Then Return True
        For Each navGroup As NavigationGroup In driveGroups
            If CType(navGroup.GetPages()(0), DriveItemPage).ShowsTrayIcon() Then Return True
        Next
        Return False
    End Function

    Public Shared ReadOnly Property Instance() As MainForm
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' The exiting flag makes FormClosing skip the hide-to-tray branch.
    ''' </summary>
    Public Shared Sub ExitApplication()
        AppState.SetExiting(True)
        _instance.Close()
    End Sub

#End Region

#Region "System tray menu"

    ''' <summary>
    ''' Builds three tray items: Show/Hide in bold, monitoring toggle, and Exit. If the bold font
    ''' cannot be created, the error is logged and the item keeps its normal font.
    ''' </summary>
    Public Shared Function BuildTrayMenuItems() As ToolStripMenuItem()
        Dim items As New List(Of ToolStripMenuItem)

        Dim item As New ToolStripMenuItem _
        (Localizer.GetString(1804, "Show/Hide"), Nothing, Sub(sender As Object, e As EventArgs) ToggleVisibility())
        Try
            item.Font = _
                New System.Drawing.Font( _
                    item.Font, System.Drawing.FontStyle.Bold _
                )
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
        items.Add(item)

        item = New ToolStripMenuItem _
        (Localizer.GetString(1805, "Disable/Enable Monitoring"), Nothing, _
         Sub(sender As Object, e As EventArgs) _instance.Invoke(New MethodInvoker(AddressOf ToggleMonitoring)))
        items.Add(item)

        item = New ToolStripMenuItem _
        (Localizer.GetString(1806, "Exit"), Nothing, Sub(sender As Object, e As EventArgs) ExitApplication())
        items.Add(item)

        Return items.ToArray()
    End Function

    ''' <summary>
    ''' Toggles drive monitoring
    ''' </summary>
    Private Shared Sub ToggleMonitoring()
        ' The selection is remembered only when monitoring is being switched off.
        If monitoringEnabled Then
            lastGroup = _instance.panelMenu.GetSelectedGroup()
        End If

        monitoringEnabled = Not monitoringEnabled
        _instance.panelMenu.Enabled = monitoringEnabled

        If Not monitoringEnabled Then
            ' With the menu panel disabled, the first tools group is shown instead.
            _instance.ShowGroup(_instance.toolsMenuPanel.GetGroups()(0))
        End If

        ' Rebuilding applies the new flag to each item's Enabled state.
        _instance.BuildToolsMenu(_instance.allGroups.ToArray())
        RaiseEvent StateChanged(_instance, New ToggleEventArgs(monitoringEnabled))

        ' lastGroup is not cleared after use, so it keeps the last remembered group.
        If monitoringEnabled AndAlso lastGroup IsNot Nothing Then
            _instance.ShowGroup(lastGroup)
        End If

        ' Tells event bus subscribers the new monitoring state.
        EventBus.Instance().Publish(New DriveDataSnapshot(EventKind.MonitoringToggled, monitoringEnabled))
    End Sub

    Private Sub closeBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Close()
    End Sub

    Private Sub homePageBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Try
            ' Opens the home page through the shell; any failure shows a warning with the address.
            System.Diagnostics.Process.Start(Project.HomePageUrl)
        Catch
            ErrorLogger.ShowWarning(String.Format("{0} {1}", Localizer.GetString(1901, "Cannot open webpage"), Project.HomePageUrl))
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The data argument is ignored; the values are read from MeasurementTracker. Activity has one
    ''' decimal and a leading zero, so 0.54 shows as "Drives activity: 0.5%".
    ''' </summary>
    Private Sub RefreshFromData(ByVal data As DriveDataSnapshot) Implements IDriveDataListener.RefreshFromData
        If Not Me.IsHandleCreated Then Return
        totalDrivesStaticItem.Caption = String.Format("{0}: {1}", Localizer.GetString(301, "Total drives"), MeasurementTracker.DriveCount)
        smartDrivesStaticItem.Caption = String.Format("{0}: {1}", Localizer.GetString(302, "S.M.A.R.T. capable drives"), MeasurementTracker.SmartDriveCount)
        hddActivityStaticItem.Caption = String.Format("{0}: {1}%", Localizer.GetString(303, "Drives activity"), _
                                                      FormatNumber(MeasurementTracker.Activity, 1, TriState.True))
    End Sub

    Private Sub closeButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Close()
    End Sub

End Class
