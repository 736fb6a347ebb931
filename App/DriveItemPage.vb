''' <summary>
''' The page of one physical drive: its performance, health and temperature indicators (each can
''' show its own tray icon) and a box for each of its logical drives. The indicators' critical
''' values are kept per drive (SaveState).
''' </summary>
Public Class DriveItemPage
    Inherits PanelBase

    Public ReadOnly Drive As DriveSnapshot
    Private ReadOnly performance As New PerformanceIndicator()
    Private ReadOnly health As New HealthPanel()
    Private ReadOnly temperature As New TemperatureBarControl()
    Private ReadOnly logicalDrives As New List(Of DiskDriveControl)

    Public Sub New(ByVal drive As DriveSnapshot)
        Me.Drive = drive
        Caption = drive.GetName()
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.hdd.ico")

        Dim y As Integer = header.Bottom + 8
        For Each indicator As IndicatorControl In New IndicatorControl() {performance, health, temperature}
            indicator.Location = New Point(8, y)
            Controls.Add(indicator)
            y += indicator.Height + 8
        Next
        performance.Initialize(Key("Performance"), Color.GreenYellow)
        health.Initialize(Key("Health"), Color.GreenYellow)
        temperature.Initialize(Key("Temperature"), Color.GreenYellow)
        performance.CriticalValue = AppSettings.GetValue(Key("Performance") & "Critical", AlertSettings.GetThreshold("HddMOnPerfAlert"))
        health.CriticalValue = AppSettings.GetValue(Key("Health") & "Critical", AlertSettings.GetThreshold("HddMOnHealthAlert"))
        temperature.CriticalValue = AppSettings.GetValue(Key("Temperature") & "Critical", AlertSettings.GetThreshold("HddMOnTempAlert"))
        EventBus.Instance().Subscribe(New EventCallback(AddressOf OnSmartUpdated), New EventKind() {EventKind.SmartUpdated})

        ' Below the indicators: Mono's larger font widens both, so they do not fit side by side.
        For Each logicalDrive As HDDObserver.Implementation.CS.DiskDrive In drive.GetDrives()
            Dim box As New DiskDriveControl(logicalDrive)
            box.Location = New Point(8, y)
            Controls.Add(box)
            logicalDrives.Add(box)
            y += box.Height + 8
        Next
        ShowRecord()
    End Sub

    Private Sub ShowRecord()
        performance.Value = CInt(Drive.Performance)
        health.Value = CInt(Drive.Health)
        ' The tray icon shows the temperature in the chosen scale; the bar stays in Celsius.
        temperature.SetTrayValue(CInt(TemperatureConverter.ConvertFromCelsius(CType(AppSettings.GetValue("CurrentTempScale", TemperatureScale.Celsius), TemperatureScale), Drive.Temperature)))
        temperature.Value = Drive.Temperature
        For Each box As DiskDriveControl In logicalDrives
            box.UpdateDisplay()
        Next
    End Sub

    ''' <summary>
    ''' A new reading of this drive (the health check keeps one record a drive and refills it).
    ''' </summary>
    Private Sub OnSmartUpdated(ByVal data As DriveDataSnapshot)
        If data.Value Is Drive AndAlso IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf ShowRecord))
    End Sub

    Private Function Key(ByVal indicator As String) As String
        Return Drive.GetName() & " " & indicator
    End Function

    ''' <summary>
    ''' Whether any of the drive's indicators shows its tray icon.
    ''' </summary>
    Public Function ShowsTrayIcon() As Boolean
        Return performance.TrayIconVisible OrElse health.TrayIconVisible OrElse temperature.TrayIconVisible
    End Function

    Public Sub SaveState()
        AppSettings.SetValue(Key("Performance") & "Critical", performance.CriticalValue.ToString())
        AppSettings.SetValue(Key("Health") & "Critical", health.CriticalValue.ToString())
        AppSettings.SetValue(Key("Temperature") & "Critical", temperature.CriticalValue.ToString())
    End Sub
End Class
