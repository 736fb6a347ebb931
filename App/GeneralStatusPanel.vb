''' <summary>
''' Displays a summary of the detected drives: drive counts, extreme temperature, health and
''' performance, alert thresholds, an overall status value with a text band, and a live activity
''' sample. The constructor loads images and localized captions, then wires three inputs:
''' MeasurementTracker activity changes, event-bus notifications and the HandleCreated event. Both
''' HandleCreated and RefreshFromData end in UpdateDriveInfo, which rereads every figure from
''' MeasurementTracker, AppSettings and AlertSettings. RefreshFromData marshals that call onto the
''' control's thread. UpdateStatusText turns the status value into a label when OnStatusValueChanged
''' runs.
''' </summary>
Public Class GeneralStatusPanel
    Implements IDriveDataListener

    Public Sub New()
        Me.InitializeComponent()
        Me.panel1.BackgroundImageLayout = ImageLayout.None
        Me.panel1.BackgroundImage = EmbeddedResources.LoadImage("HDDO.general.png")
        MyBase.Icon = EmbeddedResources.LoadIcon("big_icos.general.ico")
        Me.HasBorder = False
        AddHandler MeasurementTracker.ActivityChanged, AddressOf Me.OnActivityChanged
        ' RefreshFromData runs for smart data updates, drive list changes, temperature scale
        ' changes and alert rule changes, so all of them refresh the same fields.
        EventBus.Instance().Subscribe(New EventCallback(AddressOf Me.RefreshFromData), New EventKind() {EventKind.SmartUpdated, EventKind.DrivesChanged, EventKind.TempScaleChanged, EventKind.AlertRulesChanged})
        ' RefreshFromData does nothing until a handle exists, so this handler performs the first
        ' fill.
        AddHandler MyBase.HandleCreated, New EventHandler(AddressOf Me.GeneralStatusPanel_HandleCreated)
        Me.ApplyLocalization()
    End Sub

    Private Sub ApplyLocalization()
        ' New Object(-1) {} is an empty format-argument array; the second argument is the English
        ' text passed with each string id.
        Me.header.Text = Localizer.GetString(207, "General Status", New Object(-1) {})
        Me.label10.Text = String.Format("{0}:", Localizer.GetString(413, "Overall system status", New Object(-1) {}))
        Me.totalDrives.SetCaption(Localizer.GetString(401, "Total drives detected", New Object(-1) {}))
        Me.totalSmartDrives.SetCaption(Localizer.GetString(405, "Total SMART capable drives", New Object(-1) {}))
        Me.maxTemp.SetCaption(Localizer.GetString(406, "Maximal Temperature detected", New Object(-1) {}))
        Me.minHealth.SetCaption(Localizer.GetString(407, "Minimal HDD Health detected", New Object(-1) {}))
        Me.minPerf.SetCaption(Localizer.GetString(408, "Minimal HDD Performance detected", New Object(-1) {}))
        Me.tempWarning.SetCaption(Localizer.GetString(409, "HDD Temperature warning", New Object(-1) {}))
        Me.healthWarning.SetCaption(Localizer.GetString(410, "HDD Health warning", New Object(-1) {}))
        Me.perfWarning.SetCaption(Localizer.GetString(411, "HDD Performance warning", New Object(-1) {}))
        Me.activityLabel.Text = Localizer.GetString(412, "Drives activity", New Object(-1) {})
        MyBase.Caption = Localizer.GetString(207, "General Status", New Object(-1) {})
    End Sub

    Private Sub GeneralStatusPanel_HandleCreated(sender As Object, e As EventArgs)
        Me.UpdateDriveInfo()
    End Sub

    Private Sub OnActivityChanged(sender As Object, e As EventArgs)
        ' A negative activity hides the tracker and its label and skips sampling.
        If MeasurementTracker.Activity < 0F Then
            Me.activityTracker.Visible = False
            Me.activityLabel.Visible = False
            Return
        End If
        ' Fix truncates toward zero before the Integer conversion, so an activity of 37.9 is
        ' sampled as 37.
        Me.activityTracker.SetSampleValue(CInt(Fix(MeasurementTracker.Activity)))
    End Sub

    Private Sub OnStatusValueChanged(sender As Object, e As EventArgs)
        Me.UpdateStatusText()
    End Sub

    Private Sub UpdateStatusText()
        ' The checks run in ascending order, so the first match wins: below 20 is Critical, 20–29
        ' Bad, 30–49 Moderate, 50–79 Good, and 80 or more Excellent. For example, 45 fails the
        ' tests for 20 and 30, passes the test for 50 and reads Moderate.
        If Me.generalStatusControl.Value < 20 Then
            Me.generalStatusControl.Text = Localizer.GetString(505, "Critical", New Object(-1) {})
            Return
        End If
        If Me.generalStatusControl.Value < 30 Then
            Me.generalStatusControl.Text = Localizer.GetString(504, "Bad", New Object(-1) {})
            Return
        End If
        If Me.generalStatusControl.Value < 50 Then
            Me.generalStatusControl.Text = Localizer.GetString(503, "Moderate", New Object(-1) {})
            Return
        End If
        If Me.generalStatusControl.Value < 80 Then
            Me.generalStatusControl.Text = Localizer.GetString(502, "Good", New Object(-1) {})
            Return
        End If
        Me.generalStatusControl.Text = Localizer.GetString(501, "Excellent", New Object(-1) {})
    End Sub

    Public Sub UpdateDriveInfo()
        ' A count of 1 shows "1 drive", a count of 3 shows "3 drives", and 0 or less shows "no
        ' drives". The SMART count below follows the same rule.
        If MeasurementTracker.DriveCount > 0 Then
            If MeasurementTracker.DriveCount > 1 Then
                Me.totalDrives.SetValue(String.Format("{0} {1}", MeasurementTracker.DriveCount, Localizer.GetString(403, "drives", New Object(-1) {})))
            Else
                Me.totalDrives.SetValue(String.Format("{0} {1}", MeasurementTracker.DriveCount, Localizer.GetString(402, "drive", New Object(-1) {})))
            End If
        Else
            Me.totalDrives.SetValue(Localizer.GetString(404, "no drives", New Object(-1) {}))
        End If
        If MeasurementTracker.SmartDriveCount > 0 Then
            If MeasurementTracker.SmartDriveCount > 1 Then
                Me.totalSmartDrives.SetValue(String.Format("{0} {1}", MeasurementTracker.SmartDriveCount, Localizer.GetString(403, "drives", New Object(-1) {})))
            Else
                Me.totalSmartDrives.SetValue(String.Format("{0} {1}", MeasurementTracker.SmartDriveCount, Localizer.GetString(402, "drive", New Object(-1) {})))
            End If
        Else
            Me.totalSmartDrives.SetValue(Localizer.GetString(404, "no drives", New Object(-1) {}))
        End If
        ' Without a SMART drive, the extremes show "..." and the status is forced to 100, which
        ' the status bands label Excellent.
        If MeasurementTracker.SmartDriveCount > 0 Then
            ' The scale setting defaults to Celsius, and MaxTemperature is passed through
            ' ConvertFromCelsius for display in that scale.
            Dim scale As TemperatureScale = CType(AppSettings.GetValue("CurrentTempScale", TemperatureScale.Celsius), TemperatureScale)
            Me.maxTemp.SetValue(TemperatureConverter.ConvertFromCelsius(scale, MeasurementTracker.MaxTemperature) & " " & TemperatureConverter.GetUnitSymbol(scale))
            Me.minPerf.SetValue(MeasurementTracker.MinPerformance & " %")
            Me.minHealth.SetValue(MeasurementTracker.MinHealth & " %")
            Me.generalStatusControl.Value = MeasurementTracker.ComputeAverageHealth()
        Else
            Me.maxTemp.SetValue("...")
            Me.minPerf.SetValue("...")
            Me.minHealth.SetValue("...")
            Me.generalStatusControl.Value = 100
        End If
        ' The threshold rows are filled whatever the drive count. The temperature limit goes
        ' through the same Celsius conversion, so it matches the scale of the maximum shown above.
        Dim alertScale As TemperatureScale = CType(AppSettings.GetValue("CurrentTempScale", TemperatureScale.Celsius), TemperatureScale)
        Dim tempLimit As String = TemperatureConverter.ConvertFromCelsius(alertScale, AlertSettings.GetThreshold("HddMOnTempAlert")) & " " & TemperatureConverter.GetUnitSymbol(alertScale)
        Me.tempWarning.SetValue("> " & tempLimit)
        Me.healthWarning.SetValue("< " & AlertSettings.GetThreshold("HddMOnHealthAlert") & " %")
        Me.perfWarning.SetValue("< " & AlertSettings.GetThreshold("HddMOnPerfAlert") & " %")
    End Sub

    ''' <summary>
    ''' The snapshot argument is unused, and every value is reread from MeasurementTracker.
    ''' </summary>
    Public Sub RefreshFromData(snapshot As DriveDataSnapshot) Implements IDriveDataListener.RefreshFromData
        ' Invoke needs a window handle, so early notifications are dropped and the HandleCreated
        ' fill covers them.
        If Not MyBase.IsHandleCreated Then
            Return
        End If
        ' Invoke is synchronous, so the notifying thread waits until UpdateDriveInfo has finished
        ' on the control's thread.
        MyBase.Invoke(New MethodInvoker(AddressOf Me.UpdateDriveInfo))
    End Sub
End Class
