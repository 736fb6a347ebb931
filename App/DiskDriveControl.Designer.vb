Partial Class DiskDriveControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    Private Sub InitializeComponent()
        Me.letterLabel = New System.Windows.Forms.Label
        Me.infoLabel = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.fragmentationBar = New StatusMeter
        Me.freeSpaceBar = New StatusMeter
        Me.SuspendLayout()
        '
        'letterLabel
        '
        Me.letterLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.letterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.letterLabel.ForeColor = System.Drawing.Color.Blue
        Me.letterLabel.Location = New System.Drawing.Point(0, 0)
        Me.letterLabel.Name = "letterLabel"
        Me.letterLabel.Size = New System.Drawing.Size(112, 16)
        Me.letterLabel.TabIndex = 0
        Me.letterLabel.Text = "C:"
        '
        'infoLabel
        '
        Me.infoLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.infoLabel.Location = New System.Drawing.Point(113, 2)
        Me.infoLabel.Name = "infoLabel"
        Me.infoLabel.Size = New System.Drawing.Size(109, 13)
        Me.infoLabel.TabIndex = 1
        Me.infoLabel.Text = "NTFS  111.2 GB"
        Me.infoLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(1, 16)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(62, 13)
        Me.label1.TabIndex = 4
        Me.label1.Text = "Free Space"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(1, 35)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(74, 13)
        Me.label2.TabIndex = 5
        Me.label2.Text = "Fragmentation"
        '
        'fragmentationBar
        '
        Me.fragmentationBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fragmentationBar.AutoEllipsis = True
        Me.fragmentationBar.ColorizeBackground = False
        Me.fragmentationBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fragmentationBar.ForeColor = System.Drawing.Color.Black
        Me.fragmentationBar.Location = New System.Drawing.Point(74, 35)
        Me.fragmentationBar.ShowBorder = True
        Me.fragmentationBar.MaxValue = 100
        Me.fragmentationBar.Name = "fragmentationBar"
        Me.fragmentationBar.Size = New System.Drawing.Size(146, 13)
        Me.fragmentationBar.TabIndex = 7
        Me.fragmentationBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.fragmentationBar.TextSuffix = "%"
        Me.fragmentationBar.Value = 0
        '
        'freeSpaceBar
        '
        Me.freeSpaceBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.freeSpaceBar.AutoEllipsis = True
        Me.freeSpaceBar.ColorizeBackground = False
        Me.freeSpaceBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.freeSpaceBar.ForeColor = System.Drawing.Color.Black
        Me.freeSpaceBar.Location = New System.Drawing.Point(74, 16)
        Me.freeSpaceBar.ShowBorder = True
        Me.freeSpaceBar.MaxValue = 100
        Me.freeSpaceBar.Name = "freeSpaceBar"
        Me.freeSpaceBar.Size = New System.Drawing.Size(146, 13)
        Me.freeSpaceBar.TabIndex = 6
        Me.freeSpaceBar.Text = "0 %"
        Me.freeSpaceBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.freeSpaceBar.TextSuffix = "%"
        Me.freeSpaceBar.Value = 0
        '
        'HddDriveControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fragmentationBar)
        Me.Controls.Add(Me.freeSpaceBar)
        Me.Controls.Add(Me.letterLabel)
        Me.Controls.Add(Me.infoLabel)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Name = "HddDriveControl"
        Me.Size = New System.Drawing.Size(223, 58)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents letterLabel As System.Windows.Forms.Label
    Private WithEvents infoLabel As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents freeSpaceBar As StatusMeter
    Private WithEvents fragmentationBar As StatusMeter
End Class
