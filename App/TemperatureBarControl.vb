''' <summary>
''' Shows a temperature as an image bar over a background picture, with a scale and, while the
''' control is pressed, a red caption giving the critical temperature in the chosen unit. Values
''' passed to SetTrayValue go to the tray icon, when one is set, and then refresh the alarm.
''' </summary>
Public Class TemperatureBarControl

    Public Sub New()
        Me.InitializeComponent()
        Me._alarmEnabled = False
        Me._barImage = EmbeddedResources.LoadImage("HDDO.tempbar.png")
    End Sub

    Protected Overrides Sub PaintIndicator(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' The bar starts at x 22, so its width is the value's pixel position minus 22; it is drawn
        ' 7 pixels high at y 31.
        Dim barEnd As Integer = IndicatorControl.ValueToPixel(Me._currentValue)
        e.Graphics.DrawImage(Me._barImage, 22, 31, barEnd - 22, 7)
        Me.DrawScale(e.Graphics)
        Me.DrawCriticalMarker(e.Graphics)
    End Sub

    Protected Sub DrawCriticalMarker(ByVal g As Graphics)
        Using pen As New Pen(Color.Red), textBrush As Brush = pen.Brush
            If Me._pressed Then
                ' The unit comes from the settings, with Celsius when none is stored, and the
                ' critical value is converted from Celsius before it is shown.
                Dim scale As TemperatureScale = CType(AppSettings.GetValue("CurrentTempScale", TemperatureScale.Celsius), TemperatureScale)
                Dim criticalText As String = TemperatureConverter.ConvertFromCelsius(scale, Me._criticalValue) & " " & TemperatureConverter.GetUnitSymbol(scale)
                g.DrawString(Localizer.GetString(604, "Critical value", New Object() {}) & ": " & criticalText, Me.Font, textBrush, 0.0!, 0.0!)
            End If
        End Using
    End Sub

    Protected Overrides Function LoadBackgroundImage() As Image
        Return EmbeddedResources.LoadImage("HDDO.temperature.png")
    End Function

    ''' <summary>
    ''' Keeps the value even without a tray icon, so it is available on a later push.
    ''' </summary>
    Public Sub SetTrayValue(ByVal value As Integer)
        Me._trayValue = value
        Me.PushValue()
    End Sub

    Protected Overrides Sub PushValue()
        ' Without a tray icon the value is only stored.
        If Not Me._trayIcon Is Nothing Then
            Me._trayIcon.SetValue(Me._trayValue)
            Me.UpdateAlarm()
        End If
    End Sub

    Private _barImage As System.Drawing.Image
    Private _trayValue As Integer
End Class
