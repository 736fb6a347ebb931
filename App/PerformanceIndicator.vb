''' <summary>
''' Indicator variant that loads the performance background image, as its base does.
''' </summary>
Public Class PerformanceIndicator

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function LoadBackgroundImage() As Image
        Return EmbeddedResources.LoadImage("HDDO.performance.png")
    End Function

End Class
