Partial Class PerformanceIndicator
    Inherits IndicatorControl

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        SuspendLayout()
        AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Name = "PerfControl"
        ResumeLayout(False)

    End Sub
End Class
