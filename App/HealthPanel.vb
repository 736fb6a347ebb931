''' <summary>
''' Supplies the health background image and turns on double buffering to reduce redraw flicker.
''' </summary>
Public Class HealthPanel

    Public Sub New()
        Me.InitializeComponent()
        Me.DoubleBuffered = True
    End Sub

    Protected Overrides Function LoadBackgroundImage() As Image
        Return EmbeddedResources.LoadImage("HDDO.health.png")
    End Function
End Class
