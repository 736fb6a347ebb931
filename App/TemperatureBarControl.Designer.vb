Partial Class TemperatureBarControl
    Inherits IndicatorControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not Me.components Is Nothing) Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Name = "TempControl"
        Me.ResumeLayout(False)
    End Sub
End Class
