Imports DiskReport

Namespace App.Options
Partial Class AlertOptionsPanel
    Inherits u.BaseForm

    Private _components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _components Is Nothing Then _components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.checkBox5 = New W.ToggleCheckBox
        Me.numericUpDown6 = New System.Windows.Forms.NumericUpDown
        Me.label2 = New System.Windows.Forms.Label
        Me.checkBox6 = New W.ToggleCheckBox
        Me.label6 = New System.Windows.Forms.Label
        Me.numericUpDown4 = New System.Windows.Forms.NumericUpDown
        Me.checkBox7 = New W.ToggleCheckBox
        Me.label9 = New System.Windows.Forms.Label
        Me.numericUpDown3 = New System.Windows.Forms.NumericUpDown
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.label7 = New System.Windows.Forms.Label
        Me.checkBox4 = New W.ToggleCheckBox
        Me.label11 = New System.Windows.Forms.Label
        Me.numericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.label12 = New System.Windows.Forms.Label
        Me.checkBox8 = New W.ToggleCheckBox
        Me.label5 = New System.Windows.Forms.Label
        Me.numericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.label8 = New System.Windows.Forms.Label
        Me.checkBox2 = New W.ToggleCheckBox
        Me.label10 = New System.Windows.Forms.Label
        Me.numericUpDown5 = New System.Windows.Forms.NumericUpDown
        Me.checkBox3 = New W.ToggleCheckBox
        Me.checkBox1 = New W.ToggleCheckBox
        CType(Me.numericUpDown6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDown4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDown3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericUpDown5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'captionLabel
        '
        Me.captionLabel.Location = New System.Drawing.Point(0, 0)
        Me.captionLabel.Size = New System.Drawing.Size(528, 18)
        Me.captionLabel.Text = Labels.Caption()
        '
        'checkBox5
        '
        Me.checkBox5.AutoSize = True
        Me.checkBox5.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox5.SetMarked(False)
        Me.checkBox5.Location = New System.Drawing.Point(31, 83)
        Me.checkBox5.Name = Labels.CheckBox5Name()
        Me.checkBox5.Size = New System.Drawing.Size(151, 18)
        Me.checkBox5.TabIndex = 6
        Me.checkBox5.Text = Labels.CheckBox5Text()
        Me.checkBox5.SetBinding(Nothing)
        Me.checkBox5.UseVisualStyleBackColor = True
        '
        'numericUpDown6
        '
        Me.numericUpDown6.Enabled = False
        Me.numericUpDown6.Location = New System.Drawing.Point(412, 78)
        Me.numericUpDown6.Name = Labels.NumericUpDown6Name()
        Me.numericUpDown6.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown6.TabIndex = 7
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(288, 85)
        Me.label2.Name = Labels.Label2Name()
        Me.label2.Size = New System.Drawing.Size(101, 13)
        Me.label2.TabIndex = 8
        Me.label2.Text = Labels.Label2Text()
        '
        'checkBox6
        '
        Me.checkBox6.AutoSize = True
        Me.checkBox6.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox6.SetMarked(False)
        Me.checkBox6.Location = New System.Drawing.Point(31, 107)
        Me.checkBox6.Name = Labels.CheckBox6Name()
        Me.checkBox6.Size = New System.Drawing.Size(122, 18)
        Me.checkBox6.TabIndex = 9
        Me.checkBox6.Text = Labels.CheckBox6Text()
        Me.checkBox6.SetBinding(Nothing)
        Me.checkBox6.UseVisualStyleBackColor = True
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(288, 109)
        Me.label6.Name = Labels.Label6Name()
        Me.label6.Size = New System.Drawing.Size(72, 13)
        Me.label6.TabIndex = 11
        Me.label6.Text = Labels.Label6Text()
        '
        'numericUpDown4
        '
        Me.numericUpDown4.Enabled = False
        Me.numericUpDown4.Location = New System.Drawing.Point(412, 102)
        Me.numericUpDown4.Name = Labels.NumericUpDown4Name()
        Me.numericUpDown4.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown4.TabIndex = 10
        '
        'checkBox7
        '
        Me.checkBox7.AutoSize = True
        Me.checkBox7.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox7.SetMarked(False)
        Me.checkBox7.Location = New System.Drawing.Point(31, 131)
        Me.checkBox7.Name = Labels.CheckBox7Name()
        Me.checkBox7.Size = New System.Drawing.Size(151, 18)
        Me.checkBox7.TabIndex = 12
        Me.checkBox7.Text = Labels.CheckBox7Text()
        Me.checkBox7.SetBinding(Nothing)
        Me.checkBox7.UseVisualStyleBackColor = True
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Location = New System.Drawing.Point(288, 133)
        Me.label9.Name = Labels.Label9Name()
        Me.label9.Size = New System.Drawing.Size(101, 13)
        Me.label9.TabIndex = 14
        Me.label9.Text = Labels.Label9Text()
        '
        'numericUpDown3
        '
        Me.numericUpDown3.Enabled = False
        Me.numericUpDown3.Location = New System.Drawing.Point(412, 126)
        Me.numericUpDown3.Name = Labels.NumericUpDown3Name()
        Me.numericUpDown3.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown3.TabIndex = 13
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(470, 131)
        Me.label4.Name = Labels.Label4Name()
        Me.label4.Size = New System.Drawing.Size(18, 13)
        Me.label4.TabIndex = 15
        Me.label4.Text = Labels.Label4Text()
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(470, 109)
        Me.label3.Name = Labels.Label3Name()
        Me.label3.Size = New System.Drawing.Size(15, 13)
        Me.label3.TabIndex = 16
        Me.label3.Text = Labels.UnitText()
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(470, 85)
        Me.label1.Name = Labels.Label1Name()
        Me.label1.Size = New System.Drawing.Size(15, 13)
        Me.label1.TabIndex = 17
        Me.label1.Text = Labels.UnitText()
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(470, 155)
        Me.label7.Name = Labels.Label7Name()
        Me.label7.Size = New System.Drawing.Size(15, 13)
        Me.label7.TabIndex = 21
        Me.label7.Text = Labels.UnitText()
        '
        'checkBox4
        '
        Me.checkBox4.AutoSize = True
        Me.checkBox4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox4.SetMarked(False)
        Me.checkBox4.Location = New System.Drawing.Point(31, 155)
        Me.checkBox4.Name = Labels.CheckBox4Name()
        Me.checkBox4.Size = New System.Drawing.Size(146, 18)
        Me.checkBox4.TabIndex = 18
        Me.checkBox4.Text = Labels.CheckBox4Text()
        Me.checkBox4.SetBinding(Nothing)
        Me.checkBox4.UseVisualStyleBackColor = True
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.Location = New System.Drawing.Point(288, 157)
        Me.label11.Name = Labels.Label11Name()
        Me.label11.Size = New System.Drawing.Size(96, 13)
        Me.label11.TabIndex = 20
        Me.label11.Text = Labels.Label11Text()
        '
        'numericUpDown2
        '
        Me.numericUpDown2.Enabled = False
        Me.numericUpDown2.Location = New System.Drawing.Point(412, 150)
        Me.numericUpDown2.Name = Labels.NumericUpDown2Name()
        Me.numericUpDown2.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown2.TabIndex = 19
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Location = New System.Drawing.Point(470, 179)
        Me.label12.Name = Labels.Label12Name()
        Me.label12.Size = New System.Drawing.Size(23, 13)
        Me.label12.TabIndex = 25
        Me.label12.Text = Labels.Label12Text()
        '
        'checkBox8
        '
        Me.checkBox8.AutoSize = True
        Me.checkBox8.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox8.SetMarked(False)
        Me.checkBox8.Location = New System.Drawing.Point(31, 179)
        Me.checkBox8.Name = Labels.CheckBox8Name()
        Me.checkBox8.Size = New System.Drawing.Size(138, 18)
        Me.checkBox8.TabIndex = 22
        Me.checkBox8.Text = Labels.CheckBox8Text()
        Me.checkBox8.SetBinding(Nothing)
        Me.checkBox8.UseVisualStyleBackColor = True
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(288, 181)
        Me.label5.Name = Labels.Label5Name()
        Me.label5.Size = New System.Drawing.Size(88, 13)
        Me.label5.TabIndex = 24
        Me.label5.Text = Labels.Label5Text()
        '
        'numericUpDown1
        '
        Me.numericUpDown1.Enabled = False
        Me.numericUpDown1.Location = New System.Drawing.Point(412, 174)
        Me.numericUpDown1.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numericUpDown1.Name = Labels.NumericUpDown1Name()
        Me.numericUpDown1.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown1.TabIndex = 23
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.Location = New System.Drawing.Point(470, 205)
        Me.label8.Name = Labels.Label8Name()
        Me.label8.Size = New System.Drawing.Size(15, 13)
        Me.label8.TabIndex = 29
        Me.label8.Text = Labels.UnitText()
        '
        'checkBox2
        '
        Me.checkBox2.AutoSize = True
        Me.checkBox2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox2.SetMarked(False)
        Me.checkBox2.Location = New System.Drawing.Point(31, 203)
        Me.checkBox2.Name = Labels.CheckBox2Name()
        Me.checkBox2.Size = New System.Drawing.Size(158, 18)
        Me.checkBox2.TabIndex = 26
        Me.checkBox2.Text = Labels.CheckBox2Text()
        Me.checkBox2.SetBinding(Nothing)
        Me.checkBox2.UseVisualStyleBackColor = True
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Location = New System.Drawing.Point(288, 205)
        Me.label10.Name = Labels.Label10Name()
        Me.label10.Size = New System.Drawing.Size(108, 13)
        Me.label10.TabIndex = 28
        Me.label10.Text = Labels.Label10Text()
        '
        'numericUpDown5
        '
        Me.numericUpDown5.Enabled = False
        Me.numericUpDown5.Location = New System.Drawing.Point(412, 198)
        Me.numericUpDown5.Name = Labels.NumericUpDown5Name()
        Me.numericUpDown5.Size = New System.Drawing.Size(53, 20)
        Me.numericUpDown5.TabIndex = 27
        '
        'checkBox3
        '
        Me.checkBox3.AutoSize = True
        Me.checkBox3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox3.SetMarked(False)
        Me.checkBox3.Location = New System.Drawing.Point(31, 59)
        Me.checkBox3.Name = Labels.CheckBox3Name()
        Me.checkBox3.Size = New System.Drawing.Size(190, 18)
        Me.checkBox3.TabIndex = 30
        Me.checkBox3.Text = Labels.CheckBox3Text()
        Me.checkBox3.SetBinding(Nothing)
        Me.checkBox3.UseVisualStyleBackColor = True
        '
        'checkBox1
        '
        Me.checkBox1.AutoSize = True
        Me.checkBox1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.checkBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBox1.SetMarked(False)
        Me.checkBox1.Location = New System.Drawing.Point(31, 35)
        Me.checkBox1.Name = Labels.CheckBox1Name()
        Me.checkBox1.Size = New System.Drawing.Size(149, 18)
        Me.checkBox1.TabIndex = 31
        Me.checkBox1.Text = Labels.CheckBox1Text()
        Me.checkBox1.SetBinding(Nothing)
        Me.checkBox1.UseVisualStyleBackColor = True
        '
        'AlertOptionsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.SetCaption(Labels.Caption())
        Me.Controls.Add(Me.checkBox1)
        Me.Controls.Add(Me.checkBox3)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.checkBox2)
        Me.Controls.Add(Me.label10)
        Me.Controls.Add(Me.numericUpDown5)
        Me.Controls.Add(Me.label12)
        Me.Controls.Add(Me.checkBox8)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.numericUpDown1)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.checkBox4)
        Me.Controls.Add(Me.label11)
        Me.Controls.Add(Me.numericUpDown2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.checkBox7)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.numericUpDown3)
        Me.Controls.Add(Me.checkBox6)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.numericUpDown4)
        Me.Controls.Add(Me.checkBox5)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.numericUpDown6)
        Me.Name = Labels.PanelName()
        Me.Size = New System.Drawing.Size(526, 395)
        Me.Controls.SetChildIndex(Me.numericUpDown6, 0)
        Me.Controls.SetChildIndex(Me.label2, 0)
        Me.Controls.SetChildIndex(Me.checkBox5, 0)
        Me.Controls.SetChildIndex(Me.numericUpDown4, 0)
        Me.Controls.SetChildIndex(Me.label6, 0)
        Me.Controls.SetChildIndex(Me.checkBox6, 0)
        Me.Controls.SetChildIndex(Me.numericUpDown3, 0)
        Me.Controls.SetChildIndex(Me.label9, 0)
        Me.Controls.SetChildIndex(Me.checkBox7, 0)
        Me.Controls.SetChildIndex(Me.label4, 0)
        Me.Controls.SetChildIndex(Me.label3, 0)
        Me.Controls.SetChildIndex(Me.label1, 0)
        Me.Controls.SetChildIndex(Me.numericUpDown2, 0)
        Me.Controls.SetChildIndex(Me.label11, 0)
        Me.Controls.SetChildIndex(Me.checkBox4, 0)
        Me.Controls.SetChildIndex(Me.label7, 0)
        Me.Controls.SetChildIndex(Me.numericUpDown1, 0)
        Me.Controls.SetChildIndex(Me.label5, 0)
        Me.Controls.SetChildIndex(Me.checkBox8, 0)
        Me.Controls.SetChildIndex(Me.label12, 0)
        Me.Controls.SetChildIndex(Me.numericUpDown5, 0)
        Me.Controls.SetChildIndex(Me.label10, 0)
        Me.Controls.SetChildIndex(Me.checkBox2, 0)
        Me.Controls.SetChildIndex(Me.label8, 0)
        Me.Controls.SetChildIndex(Me.captionLabel, 0)
        Me.Controls.SetChildIndex(Me.checkBox3, 0)
        Me.Controls.SetChildIndex(Me.checkBox1, 0)
        CType(Me.numericUpDown6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDown4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDown3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericUpDown5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents checkBox5 As W.ToggleCheckBox
    Friend WithEvents numericUpDown6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents checkBox6 As W.ToggleCheckBox
    Friend WithEvents label6 As System.Windows.Forms.Label
    Friend WithEvents numericUpDown4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents checkBox7 As W.ToggleCheckBox
    Friend WithEvents label9 As System.Windows.Forms.Label
    Friend WithEvents numericUpDown3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents label7 As System.Windows.Forms.Label
    Friend WithEvents checkBox4 As W.ToggleCheckBox
    Friend WithEvents label11 As System.Windows.Forms.Label
    Friend WithEvents numericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents label12 As System.Windows.Forms.Label
    Friend WithEvents checkBox8 As W.ToggleCheckBox
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents numericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents label8 As System.Windows.Forms.Label
    Friend WithEvents checkBox2 As W.ToggleCheckBox
    Friend WithEvents label10 As System.Windows.Forms.Label
    Friend WithEvents numericUpDown5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents checkBox3 As W.ToggleCheckBox
    Friend WithEvents checkBox1 As W.ToggleCheckBox

End Class
End Namespace
