Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mainPanel = New System.Windows.Forms.Panel
        Me.panelContainer = New NavigationGroup
        Me.systemMessagePanel = New MessagePanel
        Me.mainBarManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.mainMenuBar = New DevExpress.XtraBars.Bar
        Me.manuBarSubItem = New DevExpress.XtraBars.BarSubItem
        Me.closeBarButtonItem = New DevExpress.XtraBars.BarButtonItem
        Me.toolsBarSubItem = New DevExpress.XtraBars.BarSubItem
        Me.helpBarSubItem = New DevExpress.XtraBars.BarSubItem
        Me.languageMenu = New DevExpress.XtraBars.BarSubItem
        Me.statusBar = New DevExpress.XtraBars.Bar
        Me.totalDrivesStaticItem = New DevExpress.XtraBars.BarStaticItem
        Me.smartDrivesStaticItem = New DevExpress.XtraBars.BarStaticItem
        Me.hddActivityStaticItem = New DevExpress.XtraBars.BarStaticItem
        Me.barManagerHomePageBarButtonItem = New DevExpress.XtraBars.BarButtonItem
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl
        Me.repositoryItemHyperLinkEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
        Me.skinLookAndFeel = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.closeButton = New System.Windows.Forms.Button
        CType(Me.mainBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mainPanel
        '
        Me.mainPanel.Location = New System.Drawing.Point(187, 25)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Size = New System.Drawing.Size(526, 398)
        Me.mainPanel.TabIndex = 10
        '
        'panelContainer
        '
        Me.panelContainer.CanContentBeMoved = False
        Me.panelContainer.BackColor = System.Drawing.Color.Transparent
        Me.panelContainer.ButtonsSpacing = Nothing
        Me.panelContainer.CaptionButtonsVisible = False
        Me.panelContainer.Location = New System.Drawing.Point(1, 25)
        Me.panelContainer.Name = "dPanelContainer"
        Me.panelContainer.Size = New System.Drawing.Size(184, 286)
        Me.panelContainer.TabIndex = 12
        '
        'systemMessagePanel
        '
        Me.systemMessagePanel.HasBorder = True
        Me.systemMessagePanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.systemMessagePanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.systemMessagePanel.CaptionBackColorBottom = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.systemMessagePanel.CaptionHeight = 18
        Me.systemMessagePanel.CaptionBackColorTop = System.Drawing.Color.LightSteelBlue
        Me.systemMessagePanel.CaptionText = "System Messages"
        Me.systemMessagePanel.CaptionTextColor = System.Drawing.Color.Black
        Me.systemMessagePanel.ContentBackgroundColor = System.Drawing.Color.Black
        Me.systemMessagePanel.ForeColor = System.Drawing.Color.Black
        Me.systemMessagePanel.HasShadow = False
        Me.systemMessagePanel.ShowTime = False
        Me.systemMessagePanel.ShowDate = False
        Me.systemMessagePanel.IsExpanded = False
        Me.systemMessagePanel.ScrollToNewest = False
        Me.systemMessagePanel.Location = New System.Drawing.Point(1, 315)
        Me.systemMessagePanel.Name = "messagePanel"
        Me.systemMessagePanel.ShadeDepth = 0.3
        Me.systemMessagePanel.Size = New System.Drawing.Size(184, 108)
        Me.systemMessagePanel.TagHeightWhenUnexpanded = 15
        Me.systemMessagePanel.TabIndex = 2
        '
        'mainBarManager
        '
        Me.mainBarManager.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.mainMenuBar, Me.statusBar})
        Me.mainBarManager.DockControls.Add(Me.barDockControlTop)
        Me.mainBarManager.DockControls.Add(Me.barDockControlBottom)
        Me.mainBarManager.DockControls.Add(Me.barDockControlLeft)
        Me.mainBarManager.DockControls.Add(Me.barDockControlRight)
        Me.mainBarManager.Form = Me
        Me.mainBarManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.manuBarSubItem, Me.toolsBarSubItem, Me.helpBarSubItem, Me.closeBarButtonItem, Me.totalDrivesStaticItem, Me.smartDrivesStaticItem, Me.barManagerHomePageBarButtonItem, Me.hddActivityStaticItem, Me.languageMenu})
        Me.mainBarManager.MainMenu = Me.mainMenuBar
        Me.mainBarManager.MaxItemId = 14
        Me.mainBarManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repositoryItemHyperLinkEdit1})
        Me.mainBarManager.StatusBar = Me.statusBar
        '
        'mainMenuBar
        '
        Me.mainMenuBar.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.mainMenuBar.Appearance.ForeColor = System.Drawing.Color.White
        Me.mainMenuBar.Appearance.Options.UseBackColor = True
        Me.mainMenuBar.Appearance.Options.UseForeColor = True
        Me.mainMenuBar.BarName = "Main menu"
        Me.mainMenuBar.DockCol = 0
        Me.mainMenuBar.DockRow = 0
        Me.mainMenuBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.mainMenuBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.manuBarSubItem), New DevExpress.XtraBars.LinkPersistInfo(Me.toolsBarSubItem), New DevExpress.XtraBars.LinkPersistInfo(Me.helpBarSubItem), New DevExpress.XtraBars.LinkPersistInfo(Me.languageMenu)})
        Me.mainMenuBar.OptionsBar.AllowQuickCustomization = False
        Me.mainMenuBar.OptionsBar.DrawDragBorder = False
        Me.mainMenuBar.OptionsBar.MultiLine = True
        Me.mainMenuBar.OptionsBar.UseWholeRow = True
        Me.mainMenuBar.Text = "Main menu"
        '
        'manuBarSubItem
        '
        Me.manuBarSubItem.Caption = "&File"
        Me.manuBarSubItem.Id = 0
        Me.manuBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.closeBarButtonItem)})
        Me.manuBarSubItem.Name = "manuBarSubItem"
        '
        'closeBarButtonItem
        '
        Me.closeBarButtonItem.Caption = "&Close to tray"
        Me.closeBarButtonItem.Id = 4
        Me.closeBarButtonItem.Name = "closeBarButtonItem"
        AddHandler Me.closeBarButtonItem.ItemClick, AddressOf Me.closeBarButtonItem_ItemClick
        '
        'toolsBarSubItem
        '
        Me.toolsBarSubItem.Caption = "&Tools"
        Me.toolsBarSubItem.Id = 1
        Me.toolsBarSubItem.Name = "toolsBarSubItem"
        '
        'helpBarSubItem
        '
        Me.helpBarSubItem.Caption = "&Help"
        Me.helpBarSubItem.Id = 2
        Me.helpBarSubItem.Name = "helpBarSubItem"
        '
        'languageMenu
        '
        Me.languageMenu.Caption = "Language"
        Me.languageMenu.Id = 12
        Me.languageMenu.Name = "languageMenu"
        '
        'statusBar
        '
        Me.statusBar.BarName = "Status bar"
        Me.statusBar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.statusBar.DockCol = 0
        Me.statusBar.DockRow = 0
        Me.statusBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.statusBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.totalDrivesStaticItem), New DevExpress.XtraBars.LinkPersistInfo(Me.smartDrivesStaticItem), New DevExpress.XtraBars.LinkPersistInfo(Me.hddActivityStaticItem), New DevExpress.XtraBars.LinkPersistInfo(Me.barManagerHomePageBarButtonItem)})
        Me.statusBar.OptionsBar.AllowQuickCustomization = False
        Me.statusBar.OptionsBar.DrawDragBorder = False
        Me.statusBar.OptionsBar.UseWholeRow = True
        Me.statusBar.Text = "Status bar"
        '
        'totalDrivesStaticItem
        '
        Me.totalDrivesStaticItem.Caption = "Total drives: 0"
        Me.totalDrivesStaticItem.Id = 8
        Me.totalDrivesStaticItem.Name = "totalDrivesStaticItem"
        Me.totalDrivesStaticItem.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'smartDrivesStaticItem
        '
        Me.smartDrivesStaticItem.Caption = "S.M.A.R.T. capable drives: 0"
        Me.smartDrivesStaticItem.Id = 9
        Me.smartDrivesStaticItem.Name = "smartDrivesStaticItem"
        Me.smartDrivesStaticItem.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'hddActivityStaticItem
        '
        Me.hddActivityStaticItem.Caption = "Drives activity: 10%"
        Me.hddActivityStaticItem.Id = 11
        Me.hddActivityStaticItem.Name = "hddActivityStaticItem"
        Me.hddActivityStaticItem.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'barManagerHomePageBarButtonItem
        '
        Me.barManagerHomePageBarButtonItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.barManagerHomePageBarButtonItem.Caption = "Home Page"
        Me.barManagerHomePageBarButtonItem.Id = 10
        Me.barManagerHomePageBarButtonItem.Name = "barButtonItem1"
        AddHandler Me.barManagerHomePageBarButtonItem.ItemClick, AddressOf Me.homePageBarButtonItem_ItemClick
        '
        'repositoryItemHyperLinkEdit1
        '
        Me.repositoryItemHyperLinkEdit1.AutoHeight = False
        Me.repositoryItemHyperLinkEdit1.Name = "repositoryItemHyperLinkEdit1"
        '
        'skinLookAndFeel
        '
        Me.skinLookAndFeel.LookAndFeel.SkinName = "Blue"
        '
        'closeButton
        '
        Me.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.closeButton.Location = New System.Drawing.Point(620, 400)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(75, 23)
        Me.closeButton.TabIndex = 13
        Me.closeButton.Text = "Close"
        Me.closeButton.UseVisualStyleBackColor = True
        AddHandler Me.closeButton.Click, AddressOf Me.closeButton_Click
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.closeButton
        Me.ClientSize = New System.Drawing.Size(714, 449)
        Me.Controls.Add(Me.panelContainer)
        Me.Controls.Add(Me.systemMessagePanel)
        Me.Controls.Add(Me.mainPanel)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(10000, 10000)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MainForm"
        AddHandler Me.Load, AddressOf Me.MainForm_Load
        AddHandler Me.FormClosing, AddressOf Me.MainForm_FormClosing
        CType(Me.mainBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private components As System.ComponentModel.IContainer
    Private systemMessagePanel As MessagePanel
    Private mainPanel As System.Windows.Forms.Panel
    Private panelContainer As NavigationGroup
    Private mainBarManager As DevExpress.XtraBars.BarManager
    Private mainMenuBar As DevExpress.XtraBars.Bar
    Private manuBarSubItem As DevExpress.XtraBars.BarSubItem
    Private toolsBarSubItem As DevExpress.XtraBars.BarSubItem
    Private helpBarSubItem As DevExpress.XtraBars.BarSubItem
    Private statusBar As DevExpress.XtraBars.Bar
    Private barDockControlTop As DevExpress.XtraBars.BarDockControl
    Private barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Private barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Private barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private closeBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Private totalDrivesStaticItem As DevExpress.XtraBars.BarStaticItem
    Private smartDrivesStaticItem As DevExpress.XtraBars.BarStaticItem
    Private repositoryItemHyperLinkEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Private barManagerHomePageBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Private hddActivityStaticItem As DevExpress.XtraBars.BarStaticItem
    Private skinLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
    Private closeButton As System.Windows.Forms.Button
    Private languageMenu As DevExpress.XtraBars.BarSubItem
End Class
