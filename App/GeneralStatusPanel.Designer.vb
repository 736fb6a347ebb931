Imports System.ComponentModel

Partial Public Class GeneralStatusPanel
    Inherits PanelBase

    Private components As IContainer

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.label10 = New Label
        Me.lineControl2 = New LineControl
        Me.lineControl3 = New LineControl
        Me.lineControl1 = New LineControl
        Me.panel1 = New Panel
        Me.panel2 = New Panel
        Me.totalDrives = New DriveStatusRow
        Me.totalSmartDrives = New DriveStatusRow
        Me.maxTemp = New DriveStatusRow
        Me.minHealth = New DriveStatusRow
        Me.minPerf = New DriveStatusRow
        Me.tempWarning = New DriveStatusRow
        Me.healthWarning = New DriveStatusRow
        Me.perfWarning = New DriveStatusRow
        Me.activityLabel = New Label
        Me.activityTracker = New LiveGraphControl
        Me.generalStatusControl = New StatusMeter
        Me.panel1.SuspendLayout()
        MyBase.SuspendLayout()
        Me.header.Location = New Point(0, 0)
        Me.header.Size = New Size(528, 18)
        Me.header.Text = "General Status"
        Me.label10.AutoSize = True
        Me.label10.Font = New Drawing.Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CByte(204))
        Me.label10.Location = New Point(9, 375)
        Me.label10.Name = "label10"
        Me.label10.Size = New Size(131, 13)
        Me.label10.TabIndex = 29
        Me.label10.Text = "Overall system status:"
        Me.lineControl2.BackColor = SystemColors.ControlDark
        Me.lineControl2.Location = New Point(12, 227)
        Me.lineControl2.Name = "lineControl2"
        Me.lineControl2.Size = New Size(500, 1)
        Me.lineControl2.TabIndex = 32
        Me.lineControl3.BackColor = SystemColors.ControlDark
        Me.lineControl3.Location = New Point(12, 292)
        Me.lineControl3.Name = "lineControl3"
        Me.lineControl3.Size = New Size(500, 1)
        Me.lineControl3.TabIndex = 33
        Me.lineControl1.BackColor = SystemColors.ControlDark
        Me.lineControl1.Location = New Point(12, 162)
        Me.lineControl1.Name = "lineControl1"
        Me.lineControl1.Size = New Size(500, 1)
        Me.lineControl1.TabIndex = 31
        Me.panel1.BackColor = Color.White
        Me.panel1.BorderStyle = BorderStyle.FixedSingle
        Me.panel1.Controls.Add(Me.panel2)
        Me.panel1.Location = New Point(-2, 16)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New Size(530, 100)
        Me.panel1.TabIndex = 34
        Me.panel2.BackColor = Color.White
        Me.panel2.BackgroundImageLayout = ImageLayout.Stretch
        Me.panel2.BorderStyle = BorderStyle.FixedSingle
        Me.panel2.Location = New Point(4, 72)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New Size(106, 23)
        Me.panel2.TabIndex = 35
        Me.panel2.Visible = False
        Me.totalDrives.Location = New Point(3, 125)
        Me.totalDrives.Name = "totalDrives"
        Me.totalDrives.SetCaption("Total drives detected")
        Me.totalDrives.Size = New Size(520, 14)
        Me.totalDrives.TabIndex = 37
        Me.totalDrives.SetValueWidth(75)
        Me.totalDrives.SetCaptionWidth(432)
        Me.totalDrives.SetValue("...")
        Me.totalSmartDrives.Location = New Point(3, 142)
        Me.totalSmartDrives.Name = "totalSmartDrives"
        Me.totalSmartDrives.SetCaption("Total SMART capable drives")
        Me.totalSmartDrives.Size = New Size(520, 14)
        Me.totalSmartDrives.TabIndex = 38
        Me.totalSmartDrives.SetValueWidth(75)
        Me.totalSmartDrives.SetCaptionWidth(432)
        Me.totalSmartDrives.SetValue("...")
        Me.maxTemp.Location = New Point(3, 169)
        Me.maxTemp.Name = "maxTemp"
        Me.maxTemp.SetCaption("Maximal Temperature detected")
        Me.maxTemp.Size = New Size(520, 14)
        Me.maxTemp.TabIndex = 39
        Me.maxTemp.SetValueWidth(75)
        Me.maxTemp.SetCaptionWidth(432)
        Me.maxTemp.SetValue("...")
        Me.minHealth.Location = New Point(3, 189)
        Me.minHealth.Name = "minHealth"
        Me.minHealth.SetCaption("Minimal HDD Health detected")
        Me.minHealth.Size = New Size(520, 14)
        Me.minHealth.TabIndex = 40
        Me.minHealth.SetValueWidth(75)
        Me.minHealth.SetCaptionWidth(432)
        Me.minHealth.SetValue("...")
        Me.minPerf.Location = New Point(3, 209)
        Me.minPerf.Name = "minPerf"
        Me.minPerf.SetCaption("Minimal HDD Performance detected")
        Me.minPerf.Size = New Size(520, 14)
        Me.minPerf.TabIndex = 41
        Me.minPerf.SetValueWidth(75)
        Me.minPerf.SetCaptionWidth(432)
        Me.minPerf.SetValue("...")
        Me.tempWarning.Location = New Point(3, 234)
        Me.tempWarning.Name = "tempWarning"
        Me.tempWarning.SetCaption("HDD Temperature warning")
        Me.tempWarning.Size = New Size(520, 14)
        Me.tempWarning.TabIndex = 42
        Me.tempWarning.SetValueWidth(75)
        Me.tempWarning.SetCaptionWidth(432)
        Me.tempWarning.SetValue("...")
        Me.healthWarning.Location = New Point(3, 254)
        Me.healthWarning.Name = "healthWarning"
        Me.healthWarning.SetCaption("HDD Health warning")
        Me.healthWarning.Size = New Size(520, 14)
        Me.healthWarning.TabIndex = 43
        Me.healthWarning.SetValueWidth(75)
        Me.healthWarning.SetCaptionWidth(432)
        Me.healthWarning.SetValue("...")
        Me.perfWarning.Location = New Point(3, 272)
        Me.perfWarning.Name = "perfWarning"
        Me.perfWarning.SetCaption("HDD Performance warning")
        Me.perfWarning.Size = New Size(520, 14)
        Me.perfWarning.TabIndex = 44
        Me.perfWarning.SetValueWidth(75)
        Me.perfWarning.SetCaptionWidth(432)
        Me.perfWarning.SetValue("...")
        Me.activityLabel.Location = New Point(15, 297)
        Me.activityLabel.Name = "activityLabel"
        Me.activityLabel.Size = New Size(106, 13)
        Me.activityLabel.TabIndex = 46
        Me.activityLabel.Text = "Drives activity"
        Me.activityTracker.BackColor = Color.AliceBlue
        Me.activityTracker.SetGridSpacing(6)
        Me.activityTracker.SetGridColor(Color.Silver)
        Me.activityTracker.SetGraphColor(Color.Blue)
        Me.activityTracker.Location = New Point(12, 313)
        Me.activityTracker.SetHighLimit(104)
        Me.activityTracker.SetThreshold(-7)
        Me.activityTracker.Name = "activityTracker"
        Me.activityTracker.SetRefreshInterval(LiveGraphControl.RefreshInterval.Normal)
        Me.activityTracker.Size = New Size(500, 50)
        Me.activityTracker.TabIndex = 45
        Me.activityTracker.SetSampleValue(0)
        Me.generalStatusControl.ColorizeBackground = False
        Me.generalStatusControl.BackgroundImageLayout = ImageLayout.Stretch
        Me.generalStatusControl.ForeColor = Color.Black
        Me.generalStatusControl.Location = New Point(319, 368)
        Me.generalStatusControl.ShowBorder = False
        Me.generalStatusControl.MaxValue = 100
        Me.generalStatusControl.Name = "generalStatusControl"
        Me.generalStatusControl.Size = New Size(193, 22)
        Me.generalStatusControl.TabIndex = 35
        Me.generalStatusControl.TextAlign = ContentAlignment.MiddleCenter
        Me.generalStatusControl.TextSuffix = "%"
        Me.generalStatusControl.Value = 0
        AddHandler Me.generalStatusControl.ValueChanged, AddressOf Me.OnStatusValueChanged
        MyBase.AutoScaleDimensions = New SizeF(6.0F, 13.0F)
        MyBase.Caption = "General Status"
        MyBase.Controls.Add(Me.activityLabel)
        MyBase.Controls.Add(Me.activityTracker)
        MyBase.Controls.Add(Me.perfWarning)
        MyBase.Controls.Add(Me.healthWarning)
        MyBase.Controls.Add(Me.tempWarning)
        MyBase.Controls.Add(Me.minPerf)
        MyBase.Controls.Add(Me.minHealth)
        MyBase.Controls.Add(Me.maxTemp)
        MyBase.Controls.Add(Me.totalSmartDrives)
        MyBase.Controls.Add(Me.lineControl2)
        MyBase.Controls.Add(Me.panel1)
        MyBase.Controls.Add(Me.totalDrives)
        MyBase.Controls.Add(Me.generalStatusControl)
        MyBase.Controls.Add(Me.lineControl3)
        MyBase.Controls.Add(Me.lineControl1)
        MyBase.Controls.Add(Me.label10)
        MyBase.Name = "GeneralStatusPanel"
        MyBase.Size = New Size(526, 397)
        MyBase.Controls.SetChildIndex(Me.label10, 0)
        MyBase.Controls.SetChildIndex(Me.lineControl1, 0)
        MyBase.Controls.SetChildIndex(Me.lineControl3, 0)
        MyBase.Controls.SetChildIndex(Me.generalStatusControl, 0)
        MyBase.Controls.SetChildIndex(Me.totalDrives, 0)
        MyBase.Controls.SetChildIndex(Me.panel1, 0)
        MyBase.Controls.SetChildIndex(Me.lineControl2, 0)
        MyBase.Controls.SetChildIndex(Me.totalSmartDrives, 0)
        MyBase.Controls.SetChildIndex(Me.maxTemp, 0)
        MyBase.Controls.SetChildIndex(Me.minHealth, 0)
        MyBase.Controls.SetChildIndex(Me.minPerf, 0)
        MyBase.Controls.SetChildIndex(Me.tempWarning, 0)
        MyBase.Controls.SetChildIndex(Me.healthWarning, 0)
        MyBase.Controls.SetChildIndex(Me.perfWarning, 0)
        MyBase.Controls.SetChildIndex(Me.activityTracker, 0)
        MyBase.Controls.SetChildIndex(Me.activityLabel, 0)
        MyBase.Controls.SetChildIndex(Me.header, 0)
        Me.panel1.ResumeLayout(False)
        MyBase.ResumeLayout(False)
        MyBase.PerformLayout()
    End Sub

    Private label10 As Label

    Private lineControl1 As LineControl

    Private lineControl2 As LineControl

    Private lineControl3 As LineControl

    Private panel1 As Panel

    Private generalStatusControl As StatusMeter

    Private totalDrives As DriveStatusRow

    Private totalSmartDrives As DriveStatusRow

    Private maxTemp As DriveStatusRow

    Private minHealth As DriveStatusRow

    Private minPerf As DriveStatusRow

    Private tempWarning As DriveStatusRow

    Private healthWarning As DriveStatusRow

    Private perfWarning As DriveStatusRow

    Private activityLabel As Label

    Private activityTracker As LiveGraphControl

    Private panel2 As Panel
End Class
