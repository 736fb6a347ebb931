Public Class TemperatureBarControl

    Public Sub New()
        Me.InitializeComponent()
        Me._alarmEnabled = False
        ' Loaded once here and reused on every paint.
        Me._barImage = EmbeddedResources.LoadImage("HDDO.tempbar.png")
    End Sub

    Protected Overrides Sub PaintIndicator(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim y As Integer = CInt(IndicatorControl.ValueToPixel(Me._currentValue))
        ' The bar starts at x 22 and ends at the pixel for the current value. A value at pixel 122
        ' gives a bar 100 px wide.
        e.Graphics.DrawImage(Me._barImage, 22, 31, y - 22, 7)
        Me.DrawScale(e.Graphics)
        Me.DrawCriticalMarker(e.Graphics)
    End Sub

    Protected Sub DrawCriticalMarker(ByVal g As Graphics)
        Using p As New Pen(Color.Red), b As Brush = p.Brush
            If Me._pressed Then
                ' The scale setting is read on each paint, default 1, so a changed scale shows on the
                ' next repaint.
                Dim u As TemperatureScale = CType(AppSettings.GetValue("CurrentTempScale", 1), TemperatureScale)
                Dim s As String = TemperatureConverter.ConvertFromCelsius(u, CDbl(Me._criticalValue)) & " " & TemperatureConverter.GetUnitSymbol(u)
                g.DrawString(Localizer.GetString(604, "Critical value", New Object() {}) & ": " & s, Me.Font, b, 0.0!, 0.0!)
            End If
        End Using
    End Sub

    Protected Overrides Function LoadBackgroundImage() As Image
        Return EmbeddedResources.LoadImage("HDDO.temperature.png")
    End Function

    Public Shadows Sub ValueToPixel(ByVal value As Integer)
        Me._pendingValue = value
        Me.PushValue()
    End Sub

    Protected Overrides Sub PushValue()
        ' Without a controller the value is only stored.
        If Not Me._controller Is Nothing Then
            Me._controller.SetPercent(Me._pendingValue)
            Me.UpdateAlarm()
        End If
    End Sub

    Private _barImage As System.Drawing.Image
    Private _pendingValue As Integer
End Class
