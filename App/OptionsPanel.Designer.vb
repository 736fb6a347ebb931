Partial Class OptionsPanel
    Inherits PanelBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.perfBox = New AlertCheckBox
        Me.label1 = New System.Windows.Forms.Label
        Me.healthBox = New AlertCheckBox
        Me.label2 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.label7 = New System.Windows.Forms.Label
        Me.freeSpaceBox = New AlertCheckBox
        Me.label8 = New System.Windows.Forms.Label
        Me.label9 = New System.Windows.Forms.Label
        Me.junkFilesBox = New AlertCheckBox
        Me.label10 = New System.Windows.Forms.Label
        Me.label11 = New System.Windows.Forms.Label
        Me.fragmentationBox = New AlertCheckBox
        Me.label12 = New System.Windows.Forms.Label
        Me.hddActivity = New AlertCheckBox
        Me.autorunBox = New AlertCheckBox
        Me.alertTimeoutBox = New AlertCheckBox
        Me.label13 = New System.Windows.Forms.Label
        Me.label14 = New System.Windows.Forms.Label
        Me.checkFrequencyBox = New AlertCheckBox
        Me.freqCheckGroupBox = New System.Windows.Forms.GroupBox
        Me.smartCheckEdit = New DevExpress.XtraEditors.SpinEdit
        Me.label17 = New System.Windows.Forms.Label
        Me.smartCheckLabel = New System.Windows.Forms.Label
        Me.label15 = New System.Windows.Forms.Label
        Me.label16 = New System.Windows.Forms.Label
        Me.newsCheckBox = New AlertCheckBox
        Me.perfUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.healthUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.freeSpaceUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.junkFilesUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.fragmentationUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.alertTimeoutUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.newsCheckUpDown = New DevExpress.XtraEditors.SpinEdit
        Me.tempOptionsPanel1 = New TemperatureOptionsPanel
        CType(Me.perfBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.healthBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.freeSpaceBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.junkFilesBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fragmentationBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.hddActivity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.autorunBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertTimeoutBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkFrequencyBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.freqCheckGroupBox.SuspendLayout()
        CType(Me.smartCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.newsCheckBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.perfUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.healthUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.freeSpaceUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.junkFilesUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fragmentationUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertTimeoutUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.newsCheckUpDown.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'header
        '
        Me.header.Location = New System.Drawing.Point(0, 0)
        Me.header.Size = New System.Drawing.Size(528, 18)
        Me.header.Text = "Options"
        '
        'perfBox
        '
        Me.perfBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.perfBox.Highlighted = False
        Me.perfBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.perfBox.Properties.Appearance.Options.UseBackColor = True
        Me.perfBox.Properties.Caption = "Show Performance Alerts"
        Me.perfBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.perfBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.perfBox.Location = New System.Drawing.Point(23, 231)
        Me.perfBox.Name = "perfBox"
        Me.perfBox.Size = New System.Drawing.Size(260, 18)
        Me.perfBox.TabIndex = 6
        Me.perfBox.Binding = Nothing
        Me.perfBox.AutoSave = True
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(286, 233)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(101, 13)
        Me.label1.TabIndex = 8
        Me.label1.Text = "Critical Performance"
        '
        'healthBox
        '
        Me.healthBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.healthBox.Highlighted = False
        Me.healthBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.healthBox.Properties.Appearance.Options.UseBackColor = True
        Me.healthBox.Properties.Caption = "Show Health Alerts"
        Me.healthBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.healthBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.healthBox.Location = New System.Drawing.Point(23, 255)
        Me.healthBox.Name = "healthBox"
        Me.healthBox.Size = New System.Drawing.Size(260, 18)
        Me.healthBox.TabIndex = 9
        Me.healthBox.Binding = Nothing
        Me.healthBox.AutoSave = True
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(286, 257)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(72, 13)
        Me.label2.TabIndex = 11
        Me.label2.Text = "Critical Health"
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(462, 257)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(15, 13)
        Me.label5.TabIndex = 16
        Me.label5.Text = "%"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(462, 233)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(15, 13)
        Me.label6.TabIndex = 17
        Me.label6.Text = "%"
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(462, 279)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(15, 13)
        Me.label7.TabIndex = 21
        Me.label7.Text = "%"
        '
        'freeSpaceBox
        '
        Me.freeSpaceBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.freeSpaceBox.Highlighted = False
        Me.freeSpaceBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.freeSpaceBox.Properties.Appearance.Options.UseBackColor = True
        Me.freeSpaceBox.Properties.Caption = "Show Free Space Alerts"
        Me.freeSpaceBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.freeSpaceBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.freeSpaceBox.Location = New System.Drawing.Point(23, 279)
        Me.freeSpaceBox.Name = "freeSpaceBox"
        Me.freeSpaceBox.Size = New System.Drawing.Size(260, 18)
        Me.freeSpaceBox.TabIndex = 18
        Me.freeSpaceBox.Binding = Nothing
        Me.freeSpaceBox.AutoSave = True
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.Location = New System.Drawing.Point(286, 281)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(96, 13)
        Me.label8.TabIndex = 20
        Me.label8.Text = "Critical Free Space"
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Location = New System.Drawing.Point(462, 303)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(23, 13)
        Me.label9.TabIndex = 25
        Me.label9.Text = "MB"
        '
        'junkFilesBox
        '
        Me.junkFilesBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.junkFilesBox.Highlighted = False
        Me.junkFilesBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.junkFilesBox.Properties.Appearance.Options.UseBackColor = True
        Me.junkFilesBox.Properties.Caption = "Show Junk Files Alerts"
        Me.junkFilesBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.junkFilesBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.junkFilesBox.Location = New System.Drawing.Point(23, 303)
        Me.junkFilesBox.Name = "junkFilesBox"
        Me.junkFilesBox.Size = New System.Drawing.Size(260, 18)
        Me.junkFilesBox.TabIndex = 22
        Me.junkFilesBox.Binding = Nothing
        Me.junkFilesBox.AutoSave = True
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Location = New System.Drawing.Point(286, 305)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(88, 13)
        Me.label10.TabIndex = 24
        Me.label10.Text = "Critical Junk Files"
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.Location = New System.Drawing.Point(462, 329)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(15, 13)
        Me.label11.TabIndex = 29
        Me.label11.Text = "%"
        '
        'fragmentationBox
        '
        Me.fragmentationBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fragmentationBox.Highlighted = False
        Me.fragmentationBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.fragmentationBox.Properties.Appearance.Options.UseBackColor = True
        Me.fragmentationBox.Properties.Caption = "Show Fragmentation Alerts"
        Me.fragmentationBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.fragmentationBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.fragmentationBox.Location = New System.Drawing.Point(23, 327)
        Me.fragmentationBox.Name = "fragmentationBox"
        Me.fragmentationBox.Size = New System.Drawing.Size(260, 18)
        Me.fragmentationBox.TabIndex = 26
        Me.fragmentationBox.Binding = Nothing
        Me.fragmentationBox.AutoSave = True
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Location = New System.Drawing.Point(286, 329)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(108, 13)
        Me.label12.TabIndex = 28
        Me.label12.Text = "Critical Fragmentation"
        '
        'hddActivity
        '
        Me.hddActivity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.hddActivity.Highlighted = False
        Me.hddActivity.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.hddActivity.Properties.Appearance.Options.UseBackColor = True
        Me.hddActivity.Properties.Caption = "Show Hard Drives Activity in Tray"
        Me.hddActivity.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.hddActivity.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.hddActivity.Location = New System.Drawing.Point(23, 51)
        Me.hddActivity.Name = "hddActivity"
        Me.hddActivity.Size = New System.Drawing.Size(302, 18)
        Me.hddActivity.TabIndex = 30
        Me.hddActivity.Binding = Nothing
        Me.hddActivity.AutoSave = True
        '
        'autorunBox
        '
        Me.autorunBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.autorunBox.Highlighted = False
        Me.autorunBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.autorunBox.Properties.Appearance.Options.UseBackColor = True
        Me.autorunBox.Properties.Caption = "Start on Windows Logon"
        Me.autorunBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.autorunBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.autorunBox.Location = New System.Drawing.Point(23, 27)
        Me.autorunBox.Name = "autorunBox"
        Me.autorunBox.Size = New System.Drawing.Size(345, 18)
        Me.autorunBox.TabIndex = 31
        Me.autorunBox.Binding = Nothing
        Me.autorunBox.AutoSave = True
        '
        'alertTimeoutBox
        '
        Me.alertTimeoutBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.alertTimeoutBox.Highlighted = False
        Me.alertTimeoutBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.alertTimeoutBox.Properties.Appearance.Options.UseBackColor = True
        Me.alertTimeoutBox.Properties.Caption = "Play Sound on Alert"
        Me.alertTimeoutBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.alertTimeoutBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.alertTimeoutBox.Location = New System.Drawing.Point(23, 351)
        Me.alertTimeoutBox.Name = "alertTimeoutBox"
        Me.alertTimeoutBox.Size = New System.Drawing.Size(260, 18)
        Me.alertTimeoutBox.TabIndex = 32
        Me.alertTimeoutBox.Binding = Nothing
        Me.alertTimeoutBox.AutoSave = True
        '
        'label13
        '
        Me.label13.AutoSize = True
        Me.label13.Location = New System.Drawing.Point(462, 353)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(47, 13)
        Me.label13.TabIndex = 35
        Me.label13.Text = "seconds"
        '
        'label14
        '
        Me.label14.AutoSize = True
        Me.label14.Location = New System.Drawing.Point(286, 353)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(45, 13)
        Me.label14.TabIndex = 34
        Me.label14.Text = "Timeout"
        '
        'checkFrequencyBox
        '
        Me.checkFrequencyBox.EditValue = True
        Me.checkFrequencyBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkFrequencyBox.Highlighted = False
        Me.checkFrequencyBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.checkFrequencyBox.Properties.Appearance.Options.UseBackColor = True
        Me.checkFrequencyBox.Properties.Caption = "Automatic (dynamic)"
        Me.checkFrequencyBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.checkFrequencyBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.checkFrequencyBox.Location = New System.Drawing.Point(12, 19)
        Me.checkFrequencyBox.Name = "checkFrequencyBox"
        Me.checkFrequencyBox.Size = New System.Drawing.Size(242, 18)
        Me.checkFrequencyBox.TabIndex = 0
        Me.checkFrequencyBox.Binding = Nothing
        Me.checkFrequencyBox.AutoSave = True
        AddHandler Me.checkFrequencyBox.CheckedChanged, AddressOf Me.checkFrequencyBox_CheckedChanged
        '
        'freqCheckGroupBox
        '
        Me.freqCheckGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.freqCheckGroupBox.Controls.Add(Me.smartCheckEdit)
        Me.freqCheckGroupBox.Controls.Add(Me.label17)
        Me.freqCheckGroupBox.Controls.Add(Me.smartCheckLabel)
        Me.freqCheckGroupBox.Controls.Add(Me.checkFrequencyBox)
        Me.freqCheckGroupBox.Location = New System.Drawing.Point(10, 75)
        Me.freqCheckGroupBox.Name = "freqCheckGroupBox"
        Me.freqCheckGroupBox.Size = New System.Drawing.Size(505, 47)
        Me.freqCheckGroupBox.TabIndex = 36
        Me.freqCheckGroupBox.TabStop = False
        Me.freqCheckGroupBox.Text = "Perf,Health && Temp check frequency"
        '
        'smartCheckEdit
        '
        Me.smartCheckEdit.EditValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.smartCheckEdit.Enabled = False
        Me.smartCheckEdit.Location = New System.Drawing.Point(394, 19)
        Me.smartCheckEdit.Name = "smartCheckEdit"
        Me.smartCheckEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.smartCheckEdit.Properties.IsFloatValue = False
        Me.smartCheckEdit.Properties.Mask.EditMask = "N00"
        Me.smartCheckEdit.Properties.MaxValue = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.smartCheckEdit.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.smartCheckEdit.Size = New System.Drawing.Size(53, 20)
        Me.smartCheckEdit.TabIndex = 49
        AddHandler Me.smartCheckEdit.ValueChanged, AddressOf Me.smartCheckEdit_ValueChanged
        '
        'label17
        '
        Me.label17.Location = New System.Drawing.Point(270, 24)
        Me.label17.Name = "label17"
        Me.label17.Size = New System.Drawing.Size(118, 13)
        Me.label17.TabIndex = 41
        Me.label17.Text = "Fixed frequency"
        '
        'smartCheckLabel
        '
        Me.smartCheckLabel.AutoSize = True
        Me.smartCheckLabel.Enabled = False
        Me.smartCheckLabel.Location = New System.Drawing.Point(453, 24)
        Me.smartCheckLabel.Name = "smartCheckLabel"
        Me.smartCheckLabel.Size = New System.Drawing.Size(47, 13)
        Me.smartCheckLabel.TabIndex = 37
        Me.smartCheckLabel.Text = "seconds"
        '
        'label15
        '
        Me.label15.AutoSize = True
        Me.label15.Location = New System.Drawing.Point(462, 377)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(33, 13)
        Me.label15.TabIndex = 40
        Me.label15.Text = "hours"
        '
        'label16
        '
        Me.label16.AutoSize = True
        Me.label16.Location = New System.Drawing.Point(286, 377)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(75, 13)
        Me.label16.TabIndex = 39
        Me.label16.Text = "Check interval"
        '
        'newsCheckBox
        '
        Me.newsCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.newsCheckBox.Highlighted = False
        Me.newsCheckBox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.newsCheckBox.Properties.Appearance.Options.UseBackColor = True
        Me.newsCheckBox.Properties.Caption = "Check for news and new versions in internet"
        Me.newsCheckBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.newsCheckBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.newsCheckBox.Location = New System.Drawing.Point(23, 375)
        Me.newsCheckBox.Name = "newsCheckBox"
        Me.newsCheckBox.Size = New System.Drawing.Size(260, 18)
        Me.newsCheckBox.TabIndex = 37
        Me.newsCheckBox.Binding = Nothing
        Me.newsCheckBox.AutoSave = True
        '
        'perfUpDown
        '
        Me.perfUpDown.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.perfUpDown.Enabled = False
        Me.perfUpDown.Location = New System.Drawing.Point(404, 226)
        Me.perfUpDown.Name = "perfUpDown"
        Me.perfUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.perfUpDown.Properties.IsFloatValue = False
        Me.perfUpDown.Properties.Mask.EditMask = "N00"
        Me.perfUpDown.Size = New System.Drawing.Size(53, 20)
        Me.perfUpDown.TabIndex = 42
        '
        'healthUpDown
        '
        Me.healthUpDown.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.healthUpDown.Enabled = False
        Me.healthUpDown.Location = New System.Drawing.Point(404, 250)
        Me.healthUpDown.Name = "healthUpDown"
        Me.healthUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.healthUpDown.Properties.IsFloatValue = False
        Me.healthUpDown.Properties.Mask.EditMask = "N00"
        Me.healthUpDown.Size = New System.Drawing.Size(53, 20)
        Me.healthUpDown.TabIndex = 43
        '
        'freeSpaceUpDown
        '
        Me.freeSpaceUpDown.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.freeSpaceUpDown.Enabled = False
        Me.freeSpaceUpDown.Location = New System.Drawing.Point(404, 274)
        Me.freeSpaceUpDown.Name = "freeSpaceUpDown"
        Me.freeSpaceUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.freeSpaceUpDown.Properties.IsFloatValue = False
        Me.freeSpaceUpDown.Properties.Mask.EditMask = "N00"
        Me.freeSpaceUpDown.Size = New System.Drawing.Size(53, 20)
        Me.freeSpaceUpDown.TabIndex = 44
        '
        'junkFilesUpDown
        '
        Me.junkFilesUpDown.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.junkFilesUpDown.Enabled = False
        Me.junkFilesUpDown.Location = New System.Drawing.Point(404, 298)
        Me.junkFilesUpDown.Name = "junkFilesUpDown"
        Me.junkFilesUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.junkFilesUpDown.Properties.IsFloatValue = False
        Me.junkFilesUpDown.Properties.Mask.EditMask = "N00"
        Me.junkFilesUpDown.Size = New System.Drawing.Size(53, 20)
        Me.junkFilesUpDown.TabIndex = 45
        '
        'fragmentationUpDown
        '
        Me.fragmentationUpDown.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.fragmentationUpDown.Enabled = False
        Me.fragmentationUpDown.Location = New System.Drawing.Point(404, 322)
        Me.fragmentationUpDown.Name = "fragmentationUpDown"
        Me.fragmentationUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.fragmentationUpDown.Properties.IsFloatValue = False
        Me.fragmentationUpDown.Properties.Mask.EditMask = "N00"
        Me.fragmentationUpDown.Size = New System.Drawing.Size(53, 20)
        Me.fragmentationUpDown.TabIndex = 46
        '
        'alertTimeoutUpDown
        '
        Me.alertTimeoutUpDown.EditValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.alertTimeoutUpDown.Enabled = False
        Me.alertTimeoutUpDown.Location = New System.Drawing.Point(404, 346)
        Me.alertTimeoutUpDown.Name = "alertTimeoutUpDown"
        Me.alertTimeoutUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.alertTimeoutUpDown.Properties.IsFloatValue = False
        Me.alertTimeoutUpDown.Properties.Mask.EditMask = "N00"
        Me.alertTimeoutUpDown.Size = New System.Drawing.Size(53, 20)
        Me.alertTimeoutUpDown.TabIndex = 47
        '
        'newsCheckUpDown
        '
        Me.newsCheckUpDown.EditValue = New Decimal(New Integer() {3, 0, 0, 0})
        Me.newsCheckUpDown.Enabled = False
        Me.newsCheckUpDown.Location = New System.Drawing.Point(404, 370)
        Me.newsCheckUpDown.Name = "newsCheckUpDown"
        Me.newsCheckUpDown.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.newsCheckUpDown.Properties.IsFloatValue = False
        Me.newsCheckUpDown.Properties.Mask.EditMask = "N00"
        Me.newsCheckUpDown.Size = New System.Drawing.Size(53, 20)
        Me.newsCheckUpDown.TabIndex = 48
        '
        'tempOptionsPanel1
        '
        Me.tempOptionsPanel1.Location = New System.Drawing.Point(10, 123)
        Me.tempOptionsPanel1.Name = "tempOptionsPanel1"
        Me.tempOptionsPanel1.Size = New System.Drawing.Size(505, 99)
        Me.tempOptionsPanel1.TabIndex = 41
        '
        'OptionsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Caption = "Options"
        Me.Controls.Add(Me.newsCheckUpDown)
        Me.Controls.Add(Me.alertTimeoutUpDown)
        Me.Controls.Add(Me.fragmentationUpDown)
        Me.Controls.Add(Me.junkFilesUpDown)
        Me.Controls.Add(Me.freeSpaceUpDown)
        Me.Controls.Add(Me.healthUpDown)
        Me.Controls.Add(Me.perfUpDown)
        Me.Controls.Add(Me.tempOptionsPanel1)
        Me.Controls.Add(Me.label15)
        Me.Controls.Add(Me.label16)
        Me.Controls.Add(Me.newsCheckBox)
        Me.Controls.Add(Me.autorunBox)
        Me.Controls.Add(Me.hddActivity)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.perfBox)
        Me.Controls.Add(Me.label13)
        Me.Controls.Add(Me.healthBox)
        Me.Controls.Add(Me.label14)
        Me.Controls.Add(Me.alertTimeoutBox)
        Me.Controls.Add(Me.freqCheckGroupBox)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label11)
        Me.Controls.Add(Me.fragmentationBox)
        Me.Controls.Add(Me.label12)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.junkFilesBox)
        Me.Controls.Add(Me.label10)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.freeSpaceBox)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label5)
        Me.Name = "OptionsPanel"
        Me.Size = New System.Drawing.Size(526, 395)
        Me.Controls.SetChildIndex(Me.label5, 0)
        Me.Controls.SetChildIndex(Me.label6, 0)
        Me.Controls.SetChildIndex(Me.label8, 0)
        Me.Controls.SetChildIndex(Me.freeSpaceBox, 0)
        Me.Controls.SetChildIndex(Me.label7, 0)
        Me.Controls.SetChildIndex(Me.label10, 0)
        Me.Controls.SetChildIndex(Me.junkFilesBox, 0)
        Me.Controls.SetChildIndex(Me.label9, 0)
        Me.Controls.SetChildIndex(Me.label12, 0)
        Me.Controls.SetChildIndex(Me.fragmentationBox, 0)
        Me.Controls.SetChildIndex(Me.label11, 0)
        Me.Controls.SetChildIndex(Me.label1, 0)
        Me.Controls.SetChildIndex(Me.freqCheckGroupBox, 0)
        Me.Controls.SetChildIndex(Me.alertTimeoutBox, 0)
        Me.Controls.SetChildIndex(Me.label14, 0)
        Me.Controls.SetChildIndex(Me.healthBox, 0)
        Me.Controls.SetChildIndex(Me.label13, 0)
        Me.Controls.SetChildIndex(Me.perfBox, 0)
        Me.Controls.SetChildIndex(Me.label2, 0)
        Me.Controls.SetChildIndex(Me.hddActivity, 0)
        Me.Controls.SetChildIndex(Me.autorunBox, 0)
        Me.Controls.SetChildIndex(Me.header, 0)
        Me.Controls.SetChildIndex(Me.newsCheckBox, 0)
        Me.Controls.SetChildIndex(Me.label16, 0)
        Me.Controls.SetChildIndex(Me.label15, 0)
        Me.Controls.SetChildIndex(Me.tempOptionsPanel1, 0)
        Me.Controls.SetChildIndex(Me.perfUpDown, 0)
        Me.Controls.SetChildIndex(Me.healthUpDown, 0)
        Me.Controls.SetChildIndex(Me.freeSpaceUpDown, 0)
        Me.Controls.SetChildIndex(Me.junkFilesUpDown, 0)
        Me.Controls.SetChildIndex(Me.fragmentationUpDown, 0)
        Me.Controls.SetChildIndex(Me.alertTimeoutUpDown, 0)
        Me.Controls.SetChildIndex(Me.newsCheckUpDown, 0)
        CType(Me.perfBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.healthBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.freeSpaceBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.junkFilesBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fragmentationBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.hddActivity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.autorunBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertTimeoutBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkFrequencyBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.freqCheckGroupBox.ResumeLayout(False)
        Me.freqCheckGroupBox.PerformLayout()
        CType(Me.smartCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.newsCheckBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.perfUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.healthUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.freeSpaceUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.junkFilesUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fragmentationUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertTimeoutUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.newsCheckUpDown.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
    Private perfBox As AlertCheckBox
    Private label1 As System.Windows.Forms.Label
    Private healthBox As AlertCheckBox
    Private label2 As System.Windows.Forms.Label
    Private label5 As System.Windows.Forms.Label
    Private label6 As System.Windows.Forms.Label
    Private label7 As System.Windows.Forms.Label
    Private freeSpaceBox As AlertCheckBox
    Private label8 As System.Windows.Forms.Label
    Private label9 As System.Windows.Forms.Label
    Private junkFilesBox As AlertCheckBox
    Private label10 As System.Windows.Forms.Label
    Private label11 As System.Windows.Forms.Label
    Private fragmentationBox As AlertCheckBox
    Private label12 As System.Windows.Forms.Label
    Private hddActivity As AlertCheckBox
    Private autorunBox As AlertCheckBox
    Private alertTimeoutBox As AlertCheckBox
    Private label13 As System.Windows.Forms.Label
    Private label14 As System.Windows.Forms.Label
    Private checkFrequencyBox As AlertCheckBox
    Private freqCheckGroupBox As System.Windows.Forms.GroupBox
    Private smartCheckLabel As System.Windows.Forms.Label
    Private label15 As System.Windows.Forms.Label
    Private smartCheckEdit As DevExpress.XtraEditors.SpinEdit
    Private label16 As System.Windows.Forms.Label
    Private label17 As System.Windows.Forms.Label
    Private tempOptionsPanel1 As TemperatureOptionsPanel
    Private newsCheckBox As AlertCheckBox
    Private perfUpDown As DevExpress.XtraEditors.SpinEdit
    Private healthUpDown As DevExpress.XtraEditors.SpinEdit
    Private freeSpaceUpDown As DevExpress.XtraEditors.SpinEdit
    Private junkFilesUpDown As DevExpress.XtraEditors.SpinEdit
    Private fragmentationUpDown As DevExpress.XtraEditors.SpinEdit
    Private alertTimeoutUpDown As DevExpress.XtraEditors.SpinEdit
    Private newsCheckUpDown As DevExpress.XtraEditors.SpinEdit
End Class
