Imports DiskReport
Imports App.Options
Imports c
Imports u

Namespace App.Status
    Partial Public Class StatusPanel
        Inherits BaseForm

        Private components As System.ComponentModel.IContainer
        Private lblDriveErrorCount As System.Windows.Forms.Label
        Private panel2 As __n7902699be42c8a8e46fbbb45.SeparatorLine
        Private panel3 As __n7902699be42c8a8e46fbbb45.SeparatorLine
        Private panel6 As __n7902699be42c8a8e46fbbb45.SeparatorLine
        Private pnlDriveCondition As System.Windows.Forms.Panel
        Private lblInitErrorsCnt As ValueRow
        Private lblExecutedErrrorsCount As ValueRow
        Private lblReallocatedInfo As ValueRow
        Private lblOfflineUncorrectableInfo As ValueRow
        Private lblCurrentPendingSectInfo As ValueRow
        Private lblDiskReadingRate As ValueRow
        Private lblDiskWritingRate As ValueRow
        Private lblWrittenInTotal As ValueRow
        Private lblS_M_A_R_T_Attributes As System.Windows.Forms.Label
        Private pbDriveCondition As LevelBar
        Private activityGraph As Gauge

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.lblDriveErrorCount = New System.Windows.Forms.Label()
            Me.panel2 = New __n7902699be42c8a8e46fbbb45.SeparatorLine()
            Me.panel3 = New __n7902699be42c8a8e46fbbb45.SeparatorLine()
            Me.panel6 = New __n7902699be42c8a8e46fbbb45.SeparatorLine()
            Me.pnlDriveCondition = New System.Windows.Forms.Panel()
            Me.lblInitErrorsCnt = New ValueRow()
            Me.lblExecutedErrrorsCount = New ValueRow()
            Me.lblReallocatedInfo = New ValueRow()
            Me.lblOfflineUncorrectableInfo = New ValueRow()
            Me.lblCurrentPendingSectInfo = New ValueRow()
            Me.lblDiskReadingRate = New ValueRow()
            Me.lblDiskWritingRate = New ValueRow()
            Me.lblWrittenInTotal = New ValueRow()
            Me.lblS_M_A_R_T_Attributes = New System.Windows.Forms.Label()
            Me.pbDriveCondition = New LevelBar()
            Me.activityGraph = New Gauge()
            Me.SuspendLayout()
            '
            'xGh
            '
            Me.xGh.Location = New System.Drawing.Point(0, 0)
            Me.xGh.Size = New System.Drawing.Size(528, 18)
            Me.xGh.Text = Labels.Θ()
            '
            'lblDriveErrorCount
            '
            Me.lblDriveErrorCount.AutoSize = True
            Me.lblDriveErrorCount.Font = New System.Drawing.Font(Labels.z(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblDriveErrorCount.Location = New System.Drawing.Point(9, 375)
            Me.lblDriveErrorCount.Name = Labels.В()
            Me.lblDriveErrorCount.Size = New System.Drawing.Size(128, 13)
            Me.lblDriveErrorCount.TabIndex = 29
            Me.lblDriveErrorCount.Text = Labels.і()
            '
            'panel2
            '
            Me.panel2.BackColor = System.Drawing.SystemColors.ControlDark
            Me.panel2.Location = New System.Drawing.Point(12, 227)
            Me.panel2.Name = Labels.ї()
            Me.panel2.Size = New System.Drawing.Size(500, 1)
            Me.panel2.TabIndex = 32
            '
            'panel3
            '
            Me.panel3.BackColor = System.Drawing.SystemColors.ControlDark
            Me.panel3.Location = New System.Drawing.Point(12, 292)
            Me.panel3.Name = Labels.ј()
            Me.panel3.Size = New System.Drawing.Size(500, 1)
            Me.panel3.TabIndex = 33
            '
            'panel6
            '
            Me.panel6.BackColor = System.Drawing.SystemColors.ControlDark
            Me.panel6.Location = New System.Drawing.Point(12, 162)
            Me.panel6.Name = Labels.љ()
            Me.panel6.Size = New System.Drawing.Size(500, 1)
            Me.panel6.TabIndex = 31
            '
            'pnlDriveCondition
            '
            Me.pnlDriveCondition.BackColor = System.Drawing.Color.White
            Me.pnlDriveCondition.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlDriveCondition.Location = New System.Drawing.Point(-2, 16)
            Me.pnlDriveCondition.Name = Labels.њ()
            Me.pnlDriveCondition.Size = New System.Drawing.Size(530, 100)
            Me.pnlDriveCondition.TabIndex = 34
            '
            'lblInitErrorsCnt
            '
            Me.lblInitErrorsCnt.Location = New System.Drawing.Point(3, 125)
            Me.lblInitErrorsCnt.Name = Labels.ћ()
            Me.lblInitErrorsCnt.Yk(200)
            Me.lblInitErrorsCnt.YW(Labels.ќ())
            Me.lblInitErrorsCnt.Size = New System.Drawing.Size(520, 14)
            Me.lblInitErrorsCnt.TabIndex = 37
            Me.lblInitErrorsCnt.Yb(Labels.е())
            '
            'lblExecutedErrrorsCount
            '
            Me.lblExecutedErrrorsCount.Location = New System.Drawing.Point(3, 142)
            Me.lblExecutedErrrorsCount.Name = Labels.ў()
            Me.lblExecutedErrrorsCount.Yk(200)
            Me.lblExecutedErrrorsCount.YW(Labels.џ())
            Me.lblExecutedErrrorsCount.Size = New System.Drawing.Size(520, 14)
            Me.lblExecutedErrrorsCount.TabIndex = 38
            Me.lblExecutedErrrorsCount.Yb(Labels.е())
            '
            'lblReallocatedInfo
            '
            Me.lblReallocatedInfo.Location = New System.Drawing.Point(3, 169)
            Me.lblReallocatedInfo.Name = Labels.Ґ()
            Me.lblReallocatedInfo.Yk(200)
            Me.lblReallocatedInfo.YW(Labels.ґ())
            Me.lblReallocatedInfo.Size = New System.Drawing.Size(520, 14)
            Me.lblReallocatedInfo.TabIndex = 39
            Me.lblReallocatedInfo.Yb(Labels.е())
            '
            'lblOfflineUncorrectableInfo
            '
            Me.lblOfflineUncorrectableInfo.Location = New System.Drawing.Point(3, 189)
            Me.lblOfflineUncorrectableInfo.Name = Labels.Ғ()
            Me.lblOfflineUncorrectableInfo.Yk(200)
            Me.lblOfflineUncorrectableInfo.YW(Labels.ғ())
            Me.lblOfflineUncorrectableInfo.Size = New System.Drawing.Size(520, 14)
            Me.lblOfflineUncorrectableInfo.TabIndex = 40
            Me.lblOfflineUncorrectableInfo.Yb(Labels.е())
            '
            'lblCurrentPendingSectInfo
            '
            Me.lblCurrentPendingSectInfo.Location = New System.Drawing.Point(3, 209)
            Me.lblCurrentPendingSectInfo.Name = Labels.Җ()
            Me.lblCurrentPendingSectInfo.Yk(200)
            Me.lblCurrentPendingSectInfo.YW(Labels.җ())
            Me.lblCurrentPendingSectInfo.Size = New System.Drawing.Size(520, 14)
            Me.lblCurrentPendingSectInfo.TabIndex = 41
            Me.lblCurrentPendingSectInfo.Yb(Labels.е())
            '
            'lblDiskReadingRate
            '
            Me.lblDiskReadingRate.Location = New System.Drawing.Point(3, 234)
            Me.lblDiskReadingRate.Name = Labels.Қ()
            Me.lblDiskReadingRate.Yk(200)
            Me.lblDiskReadingRate.YW(Labels.қ())
            Me.lblDiskReadingRate.Size = New System.Drawing.Size(520, 14)
            Me.lblDiskReadingRate.TabIndex = 42
            Me.lblDiskReadingRate.Yb(Labels.е())
            '
            'lblDiskWritingRate
            '
            Me.lblDiskWritingRate.Location = New System.Drawing.Point(3, 254)
            Me.lblDiskWritingRate.Name = Labels.Ҝ()
            Me.lblDiskWritingRate.Yk(200)
            Me.lblDiskWritingRate.YW(Labels.ҝ())
            Me.lblDiskWritingRate.Size = New System.Drawing.Size(520, 14)
            Me.lblDiskWritingRate.TabIndex = 43
            Me.lblDiskWritingRate.Yb(Labels.е())
            '
            'lblWrittenInTotal
            '
            Me.lblWrittenInTotal.Location = New System.Drawing.Point(3, 272)
            Me.lblWrittenInTotal.Name = Labels.Ң()
            Me.lblWrittenInTotal.Yk(200)
            Me.lblWrittenInTotal.YW(Labels.ң())
            Me.lblWrittenInTotal.Size = New System.Drawing.Size(520, 14)
            Me.lblWrittenInTotal.TabIndex = 44
            Me.lblWrittenInTotal.Yb(Labels.е())
            '
            'lblS_M_A_R_T_Attributes
            '
            Me.lblS_M_A_R_T_Attributes.Location = New System.Drawing.Point(15, 297)
            Me.lblS_M_A_R_T_Attributes.Name = Labels.Η()
            Me.lblS_M_A_R_T_Attributes.Size = New System.Drawing.Size(106, 13)
            Me.lblS_M_A_R_T_Attributes.TabIndex = 46
            Me.lblS_M_A_R_T_Attributes.Text = Labels.Ү()
            '
            'pbDriveCondition
            '
            Me.pbDriveCondition.vM(False)
            Me.pbDriveCondition.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.pbDriveCondition.ForeColor = System.Drawing.Color.Black
            Me.pbDriveCondition.Location = New System.Drawing.Point(319, 374)
            Me.pbDriveCondition.vc(False)
            Me.pbDriveCondition.vY(100)
            Me.pbDriveCondition.Name = Labels.ү()
            Me.pbDriveCondition.Size = New System.Drawing.Size(193, 14)
            Me.pbDriveCondition.TabIndex = 35
            Me.pbDriveCondition.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.pbDriveCondition.vJ(Labels.Ѕ())
            Me.pbDriveCondition.Wp(0)
            Me.pbDriveCondition.vO(New System.EventHandler(AddressOf Me.pbDriveCondition_ValueChanged))
            '
            'activityGraph
            '
            Me.activityGraph.BackColor = System.Drawing.SystemColors.WindowText
            Me.activityGraph.NW(6)
            Me.activityGraph.Location = New System.Drawing.Point(12, 313)
            Me.activityGraph.NU(104)
            Me.activityGraph.NV(-7)
            Me.activityGraph.Name = Labels.Ұ()
            Me.activityGraph.NN(Gauge.wb8.kbd)
            Me.activityGraph.Size = New System.Drawing.Size(500, 50)
            Me.activityGraph.TabIndex = 45
            Me.activityGraph.Wp(100)
            '
            'StatusPanel
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            MyBase.i(Labels.Θ())
            Me.Controls.Add(Me.lblS_M_A_R_T_Attributes)
            Me.Controls.Add(Me.activityGraph)
            Me.Controls.Add(Me.lblWrittenInTotal)
            Me.Controls.Add(Me.lblDiskWritingRate)
            Me.Controls.Add(Me.lblDiskReadingRate)
            Me.Controls.Add(Me.lblCurrentPendingSectInfo)
            Me.Controls.Add(Me.lblOfflineUncorrectableInfo)
            Me.Controls.Add(Me.lblReallocatedInfo)
            Me.Controls.Add(Me.lblExecutedErrrorsCount)
            Me.Controls.Add(Me.panel2)
            Me.Controls.Add(Me.lblInitErrorsCnt)
            Me.Controls.Add(Me.pnlDriveCondition)
            Me.Controls.Add(Me.pbDriveCondition)
            Me.Controls.Add(Me.panel3)
            Me.Controls.Add(Me.panel6)
            Me.Controls.Add(Me.lblDriveErrorCount)
            Me.Name = Labels.ұ()
            Me.Size = New System.Drawing.Size(526, 397)
            Me.Controls.SetChildIndex(Me.lblDriveErrorCount, 0)
            Me.Controls.SetChildIndex(Me.panel6, 0)
            Me.Controls.SetChildIndex(Me.panel3, 0)
            Me.Controls.SetChildIndex(Me.pbDriveCondition, 0)
            Me.Controls.SetChildIndex(Me.pnlDriveCondition, 0)
            Me.Controls.SetChildIndex(Me.lblInitErrorsCnt, 0)
            Me.Controls.SetChildIndex(Me.panel2, 0)
            Me.Controls.SetChildIndex(Me.lblExecutedErrrorsCount, 0)
            Me.Controls.SetChildIndex(Me.lblReallocatedInfo, 0)
            Me.Controls.SetChildIndex(Me.lblOfflineUncorrectableInfo, 0)
            Me.Controls.SetChildIndex(Me.lblCurrentPendingSectInfo, 0)
            Me.Controls.SetChildIndex(Me.lblDiskReadingRate, 0)
            Me.Controls.SetChildIndex(Me.lblDiskWritingRate, 0)
            Me.Controls.SetChildIndex(Me.lblWrittenInTotal, 0)
            Me.Controls.SetChildIndex(Me.activityGraph, 0)
            Me.Controls.SetChildIndex(Me.lblS_M_A_R_T_Attributes, 0)
            Me.Controls.SetChildIndex(Me.xGh, 0)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
