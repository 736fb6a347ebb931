Partial Class IndicatorControl
    Inherits UserControl

    Private components As System.ComponentModel.IContainer
    Private showInTrayBox As AlertCheckBox
    Private colorLink As LinkLabel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private Sub InitializeComponent()
        Me.colorLink = New System.Windows.Forms.LinkLabel()
        Me.showInTrayBox = New AlertCheckBox()
        DirectCast(Me.showInTrayBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'colorLink
        '
        Me.colorLink.AutoSize = True
        Me.colorLink.BackColor = System.Drawing.Color.Transparent
        Me.colorLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colorLink.Location = New System.Drawing.Point(123, 52)
        Me.colorLink.Name = "colorLink"
        Me.colorLink.Size = New System.Drawing.Size(31, 13)
        Me.colorLink.TabIndex = 1
        Me.colorLink.TabStop = True
        Me.colorLink.Text = "Color"
        AddHandler Me.colorLink.LinkClicked, AddressOf Me.colorLink_LinkClicked
        '
        'showInTrayBox
        '
        Me.showInTrayBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.showInTrayBox.IsAlert = False
        Me.showInTrayBox.Location = New System.Drawing.Point(14, 50)
        Me.showInTrayBox.Name = "showInTrayBox"
        Me.showInTrayBox.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.showInTrayBox.Properties.Appearance.Options.UseBackColor = True
        Me.showInTrayBox.Properties.Caption = "Show in tray"
        Me.showInTrayBox.Properties.LookAndFeel.SkinName = "iMaginary"
        Me.showInTrayBox.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.showInTrayBox.Size = New System.Drawing.Size(117, 18)
        Me.showInTrayBox.TabIndex = 0
        Me.showInTrayBox.Binding = Nothing
        Me.showInTrayBox.UseVisualStyleBackColor = False
        AddHandler Me.showInTrayBox.MouseEnter, AddressOf Me.showInTrayBox_MouseEnter
        AddHandler Me.showInTrayBox.MouseLeave, AddressOf Me.showInTrayBox_MouseLeave
        '
        'IndicatorBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.colorLink)
        Me.Controls.Add(Me.showInTrayBox)
        Me.Name = "IndicatorBase"
        Me.Size = New System.Drawing.Size(275, 69)
        DirectCast(Me.showInTrayBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
