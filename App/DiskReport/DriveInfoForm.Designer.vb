Imports App.Options

Namespace DiskReport
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DriveInfoForm
    Inherits u.BaseForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

#Region "Inicialización de componentes"
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DriveInfoForm))
        Me.lbDisplayName = New System.Windows.Forms.Label
        Me.lbUsedSize = New System.Windows.Forms.Label
        Me.lbLastAlert = New System.Windows.Forms.Label
        Me.lbNextRevision = New System.Windows.Forms.Label
        Me.gpMinValues = New System.Windows.Forms.GroupBox
        Me.txtUsedSize = New ValueRow
        Me.txtNextRevision = New ValueRow
        Me.txtLastAlert = New ValueRow
        Me.txtSizeMin = New ValueRow
        Me.txtTimeMin = New ValueRow
        Me.txtTransMin = New ValueRow
        Me.txtHitsMin = New ValueRow
        Me.lbLastAlertLabel = New System.Windows.Forms.Label
        Me.txtAdviceLabel = New System.Windows.Forms.Label
        Me.flyPartitions = New W.HistoryChart
        Me.meterTime = New c.PercentBar
        Me.meterTrans = New c.PercentMeter
        Me.meterHits = New c.PercentGauge
        Me.meterHealth = New c.LevelBar
        Me.txtAlertLabel = New System.Windows.Forms.Label
        Me.lkSiteLink = New System.Windows.Forms.LinkLabel
        Me.gpMinValues.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardHeader1
        '
        Me.WizardHeader1.Location = New System.Drawing.Point(0, 0)
        Me.WizardHeader1.Size = New System.Drawing.Size(528, 18)
        Me.WizardHeader1.Text = "<WizardHeader1>"
        '
        'lbDisplayName
        '
        Me.lbDisplayName.AutoSize = True
        Me.lbDisplayName.BackColor = System.Drawing.Color.Transparent
        Me.lbDisplayName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lbDisplayName.Location = New System.Drawing.Point(3, 27)
        Me.lbDisplayName.Name = "lbDisplayName"
        Me.lbDisplayName.Size = New System.Drawing.Size(123, 13)
        Me.lbDisplayName.TabIndex = 6
        Me.lbDisplayName.Text = "Name disk (?)"
        '
        'lbUsedSize
        '
        Me.lbUsedSize.Location = New System.Drawing.Point(3, 50)
        Me.lbUsedSize.Name = "lbUsedSize"
        Me.lbUsedSize.Size = New System.Drawing.Size(170, 11)
        Me.lbUsedSize.TabIndex = 8
        Me.lbUsedSize.Text = "lbStatus"
        '
        'lbLastAlert
        '
        Me.lbLastAlert.Location = New System.Drawing.Point(3, 139)
        Me.lbLastAlert.Name = "lbLastAlert"
        Me.lbLastAlert.Size = New System.Drawing.Size(170, 11)
        Me.lbLastAlert.TabIndex = 14
        Me.lbLastAlert.Text = "lbStatus"
        '
        'lbNextRevision
        '
        Me.lbNextRevision.Location = New System.Drawing.Point(3, 228)
        Me.lbNextRevision.Name = "lbNextRevision"
        Me.lbNextRevision.Size = New System.Drawing.Size(170, 13)
        Me.lbNextRevision.TabIndex = 17
        Me.lbNextRevision.Text = "lbNextRevision"
        '
        'gpMinValues
        '
        Me.gpMinValues.Controls.Add(Me.txtUsedSize)
        Me.gpMinValues.Controls.Add(Me.txtNextRevision)
        Me.gpMinValues.Controls.Add(Me.txtLastAlert)
        Me.gpMinValues.Controls.Add(Me.txtSizeMin)
        Me.gpMinValues.Controls.Add(Me.txtTimeMin)
        Me.gpMinValues.Controls.Add(Me.txtTransMin)
        Me.gpMinValues.Controls.Add(Me.txtHitsMin)
        Me.gpMinValues.Location = New System.Drawing.Point(284, 59)
        Me.gpMinValues.Name = "gpMinValues"
        Me.gpMinValues.Size = New System.Drawing.Size(239, 163)
        Me.gpMinValues.TabIndex = 18
        Me.gpMinValues.TabStop = False
        '
        'txtUsedSize
        '
        Me.txtUsedSize.Location = New System.Drawing.Point(2, 136)
        Me.txtUsedSize.Name = "txtUsedSize"
        Me.txtUsedSize.RightMargin = 91
        Me.txtUsedSize.Caption = "Number"
        Me.txtUsedSize.Size = New System.Drawing.Size(231, 14)
        Me.txtUsedSize.TabIndex = 11
        Me.txtUsedSize.Value = "10 Gb"
        '
        'txtNextRevision
        '
        Me.txtNextRevision.Location = New System.Drawing.Point(2, 17)
        Me.txtNextRevision.Name = "txtNextRevision"
        Me.txtNextRevision.RightMargin = 91
        Me.txtNextRevision.Caption = "Number"
        Me.txtNextRevision.Size = New System.Drawing.Size(231, 14)
        Me.txtNextRevision.TabIndex = 10
        Me.txtNextRevision.Value = "150000"
        '
        'txtLastAlert
        '
        Me.txtLastAlert.Location = New System.Drawing.Point(2, 116)
        Me.txtLastAlert.Name = "txtLastAlert"
        Me.txtLastAlert.RightMargin = 91
        Me.txtLastAlert.Caption = "Number"
        Me.txtLastAlert.Size = New System.Drawing.Size(231, 14)
        Me.txtLastAlert.TabIndex = 9
        Me.txtLastAlert.Value = "1000"
        '
        'txtSizeMin
        '
        Me.txtSizeMin.Location = New System.Drawing.Point(2, 97)
        Me.txtSizeMin.Name = "txtSizeMin"
        Me.txtSizeMin.RightMargin = 91
        Me.txtSizeMin.Caption = "Number"
        Me.txtSizeMin.Size = New System.Drawing.Size(231, 14)
        Me.txtSizeMin.TabIndex = 8
        Me.txtSizeMin.Value = "200"
        '
        'txtTimeMin
        '
        Me.txtTimeMin.Location = New System.Drawing.Point(2, 77)
        Me.txtTimeMin.Name = "txtTimeMin"
        Me.txtTimeMin.RightMargin = 91
        Me.txtTimeMin.Caption = "lbNextRevision"
        Me.txtTimeMin.Size = New System.Drawing.Size(231, 14)
        Me.txtTimeMin.TabIndex = 2
        Me.txtTimeMin.Value = "03:02 HS"
        '
        'txtTransMin
        '
        Me.txtTransMin.Location = New System.Drawing.Point(2, 57)
        Me.txtTransMin.Name = "txtTransMin"
        Me.txtTransMin.RightMargin = 91
        Me.txtTransMin.Caption = "lbStatus"
        Me.txtTransMin.Size = New System.Drawing.Size(231, 14)
        Me.txtTransMin.TabIndex = 1
        Me.txtTransMin.Value = "lbStatus"
        '
        'txtHitsMin
        '
        Me.txtHitsMin.Location = New System.Drawing.Point(2, 37)
        Me.txtHitsMin.Name = "txtHitsMin"
        Me.txtHitsMin.RightMargin = 91
        Me.txtHitsMin.Caption = "lbStatus"
        Me.txtHitsMin.Size = New System.Drawing.Size(231, 14)
        Me.txtHitsMin.TabIndex = 0
        Me.txtHitsMin.Value = "lbNextRevision"
        '
        'lbLastAlertLabel
        '
        Me.lbLastAlertLabel.AutoSize = True
        Me.lbLastAlertLabel.Location = New System.Drawing.Point(283, 228)
        Me.lbLastAlertLabel.Name = "lbLastAlertLabel"
        Me.lbLastAlertLabel.Size = New System.Drawing.Size(37, 13)
        Me.lbLastAlertLabel.TabIndex = 4
        Me.lbLastAlertLabel.Text = "Visita nuestro si"
        '
        'txtAdviceLabel
        '
        Me.txtAdviceLabel.Location = New System.Drawing.Point(3, 348)
        Me.txtAdviceLabel.Name = "txtAdviceLabel"
        Me.txtAdviceLabel.Size = New System.Drawing.Size(275, 44)
        Me.txtAdviceLabel.TabIndex = 20
        Me.txtAdviceLabel.Text = "txtAdvice"
        '
        'flyPartitions
        '
        Me.flyPartitions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.flyPartitions.HorizontalPadding = 0
        Me.flyPartitions.HorizontalSpacing = 0
        Me.flyPartitions.PanelMargin = 0
        Me.flyPartitions.PanelHeight = 5
        Me.flyPartitions.Location = New System.Drawing.Point(284, 242)
        Me.flyPartitions.Name = "flyPartitions"
        Me.flyPartitions.Size = New System.Drawing.Size(239, 150)
        Me.flyPartitions.TabIndex = 21
        Me.flyPartitions.VerticalSpacing = 5
        '
        'meterTime
        '
        Me.meterTime.BackgroundImage = CType(resources.GetObject("meterTime.BackgroundImage"), System.Drawing.Image)
        Me.meterTime.Threshold = 0
        Me.meterTime.Location = New System.Drawing.Point(4, 242)
        Me.meterTime.Name = "meterTime"
        Me.meterTime.Size = New System.Drawing.Size(275, 69)
        Me.meterTime.TabIndex = 16
        Me.meterTime.Value = 60
        '
        'meterTrans
        '
        Me.meterTrans.BackgroundImage = CType(resources.GetObject("meterTrans.BackgroundImage"), System.Drawing.Image)
        Me.meterTrans.Threshold = 0
        Me.meterTrans.Location = New System.Drawing.Point(3, 153)
        Me.meterTrans.Name = "meterTrans"
        Me.meterTrans.Size = New System.Drawing.Size(275, 69)
        Me.meterTrans.TabIndex = 15
        Me.meterTrans.Value = 95
        '
        'meterHits
        '
        Me.meterHits.BackgroundImage = CType(resources.GetObject("meterHits.BackgroundImage"), System.Drawing.Image)
        Me.meterHits.Threshold = 0
        Me.meterHits.Location = New System.Drawing.Point(3, 64)
        Me.meterHits.Name = "meterHits"
        Me.meterHits.Size = New System.Drawing.Size(275, 69)
        Me.meterHits.TabIndex = 13
        Me.meterHits.Value = 45
        '
        'meterHealth
        '
        Me.meterHealth.Animated = False
        Me.meterHealth.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.meterHealth.ForeColor = System.Drawing.Color.Black
        Me.meterHealth.Location = New System.Drawing.Point(86, 324)
        Me.meterHealth.Marquee = False
        Me.meterHealth.Maximum = 100
        Me.meterHealth.Name = "meterHealth"
        Me.meterHealth.Size = New System.Drawing.Size(193, 14)
        Me.meterHealth.TabIndex = 22
        Me.meterHealth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.meterHealth.TextFormat = Labels.HealthFormat
        Me.meterHealth.Value = 0
        AddHandler Me.meterHealth.ValueChanged, AddressOf Me.AlertLevelChanged
        '
        'txtAlertLabel
        '
        Me.txtAlertLabel.AutoSize = True
        Me.txtAlertLabel.Location = New System.Drawing.Point(3, 325)
        Me.txtAlertLabel.Name = "txtAlertLabel"
        Me.txtAlertLabel.Size = New System.Drawing.Size(77, 13)
        Me.txtAlertLabel.TabIndex = 23
        Me.txtAlertLabel.Text = "text"
        '
        'lkSiteLink
        '
        Me.lkSiteLink.AutoSize = True
        Me.lkSiteLink.Location = New System.Drawing.Point(283, 27)
        Me.lkSiteLink.Name = "lkSiteLink"
        Me.lkSiteLink.Size = New System.Drawing.Size(79, 13)
        Me.lkSiteLink.TabIndex = 24
        Me.lkSiteLink.TabStop = True
        Me.lkSiteLink.Text = "Visita nuestro si"
        AddHandler Me.lkSiteLink.LinkClicked, AddressOf Me.lkSiteLink_LinkClicked
        '
        'DriveInfoForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Caption = "<WizardHeader1>"
        Me.Controls.Add(Me.lkSiteLink)
        Me.Controls.Add(Me.meterTime)
        Me.Controls.Add(Me.txtAlertLabel)
        Me.Controls.Add(Me.meterHealth)
        Me.Controls.Add(Me.flyPartitions)
        Me.Controls.Add(Me.txtAdviceLabel)
        Me.Controls.Add(Me.lbLastAlertLabel)
        Me.Controls.Add(Me.gpMinValues)
        Me.Controls.Add(Me.meterTrans)
        Me.Controls.Add(Me.lbLastAlert)
        Me.Controls.Add(Me.meterHits)
        Me.Controls.Add(Me.lbDisplayName)
        Me.Controls.Add(Me.lbUsedSize)
        Me.Controls.Add(Me.lbNextRevision)
        Me.Name = "Disk"
        Me.Size = New System.Drawing.Size(526, 395)
        Me.Controls.SetChildIndex(Me.lbNextRevision, 0)
        Me.Controls.SetChildIndex(Me.lbUsedSize, 0)
        Me.Controls.SetChildIndex(Me.lbDisplayName, 0)
        Me.Controls.SetChildIndex(Me.WizardHeader1, 0)
        Me.Controls.SetChildIndex(Me.meterHits, 0)
        Me.Controls.SetChildIndex(Me.lbLastAlert, 0)
        Me.Controls.SetChildIndex(Me.meterTrans, 0)
        Me.Controls.SetChildIndex(Me.gpMinValues, 0)
        Me.Controls.SetChildIndex(Me.lbLastAlertLabel, 0)
        Me.Controls.SetChildIndex(Me.txtAdviceLabel, 0)
        Me.Controls.SetChildIndex(Me.flyPartitions, 0)
        Me.Controls.SetChildIndex(Me.meterHealth, 0)
        Me.Controls.SetChildIndex(Me.txtAlertLabel, 0)
        Me.Controls.SetChildIndex(Me.meterTime, 0)
        Me.Controls.SetChildIndex(Me.lkSiteLink, 0)
        Me.gpMinValues.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    Private lbDisplayName As Label
    Private lbUsedSize As Label
    Private lbNextRevision As Label
    Private lbLastAlert As Label
    Private gpMinValues As GroupBox
    Private meterHits As c.PercentGauge
    Private meterTrans As c.PercentMeter
    Private meterTime As c.PercentBar
    Private meterHealth As c.LevelBar
    Private txtUsedSize As ValueRow
    Private txtNextRevision As ValueRow
    Private txtLastAlert As ValueRow
    Private txtSizeMin As ValueRow
    Private txtTimeMin As ValueRow
    Private txtTransMin As ValueRow
    Private txtHitsMin As ValueRow
    Private txtAdviceLabel As Label
    Private flyPartitions As W.HistoryChart
    Private txtAlertLabel As Label
    Private lbLastAlertLabel As System.Windows.Forms.Label
    Private lkSiteLink As System.Windows.Forms.LinkLabel
End Class
End Namespace
