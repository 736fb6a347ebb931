' Builds an options panel that ties alert rules, a tray-activity toggle, a Windows-logon autorun
' switch and a check-interval editor to stored settings. The constructor builds the rules, binds
' the boxes, reads the Run registry entry and subscribes to the event bus. When SettingsChanged
' arrives, ApplySettings reloads the activity box with applyingSettings raised, so its change
' handler publishes nothing during the reload. A user click on that box publishes a visibility
' event and then SettingsChanged, which this panel also receives as a reload.
Imports Microsoft.Win32

Public Class OptionsPanel
    Inherits PanelBase

    Private alertRules() As AlertMonitorRule
    ''' <summary>
    ''' True only while ApplySettings reloads the activity box; the change handler uses it to tell a
    ''' reload from a user click.
    ''' </summary>
    Private applyingSettings As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Each rule pairs an enable box with its up-down and a settings key, followed by three
        ' numbers; only the free-space and sound-timeout rules pass the trailing False.
        alertRules = New AlertMonitorRule() { _
         New AlertMonitorRule(perfBox, perfUpDown, "HddMOnPerfAlert", 0, 100, 30), _
         New AlertMonitorRule(healthBox, healthUpDown, "HddMOnHealthAlert", 0, 100, 30), _
         New AlertMonitorRule(freeSpaceBox, freeSpaceUpDown, "HddMOnFreeSpaceAlert", 0, 100, 5, False), _
         New AlertMonitorRule(junkFilesBox, junkFilesUpDown, "HddMOnJunkFilesAlert", 0, 10000, 300), _
         New AlertMonitorRule(fragmentationBox, fragmentationUpDown, "HddMOnFragmentationAlert", 0, 100, 50), _
         New AlertMonitorRule(alertTimeoutBox, alertTimeoutUpDown, "AlertSoundTimeout", 1, 10000, 60, False), _
         New AlertMonitorRule(newsCheckBox, newsCheckUpDown, "NewsAndNewVersionCheck", 1, 10000, 3)}

        hddActivity.Binding = New SettingBinding("ShowHddsActivity", True)
        AddHandler hddActivity.CheckedChanged, AddressOf hddActivity_CheckedChanged

        Icon = EmbeddedResources.LoadIcon("big_icos.options.ico")

        ' The Run entry is read before the handler is attached, so setting Checked here does not
        ' call SetAutorunEnabled and write or delete the registry value.
        autorunBox.Checked = IsRunOnWindowsStartup()
        AddHandler autorunBox.CheckedChanged, AddressOf autorunBox_CheckedChanged

        checkFrequencyBox.Binding = New SettingBinding("SMARTCheckAutomatic", True)

        ' Falls back to 60 when no interval is stored; smartCheckEdit_ValueChanged writes the
        ' value back as text.
        smartCheckEdit.Value = AppSettings.GetValue("SMARTCheckInterval", 60)

        ' Both event kinds are subscribed, but OnSettingsChanged acts only on SettingsChanged.
        EventBus.Instance().Subscribe(New EventCallback(AddressOf OnSettingsChanged), New EventKind() {EventKind.SettingsChanged, EventKind.SettingsLoaded})

        InitLocalization()

    End Sub

    Private Sub InitLocalization()

        header.Text = Localizer.GetString(208, "Options")
        perfBox.Properties.Caption = Localizer.GetString(911, "Show Performance Alerts")
        label1.Text = Localizer.GetString(918, "Critical Performance")

        healthBox.Properties.Caption = Localizer.GetString(912, "Show Health Alerts")
        label2.Text = Localizer.GetString(919, "Critical Health")

        freeSpaceBox.Properties.Caption = Localizer.GetString(913, "Show Free Space Alerts")
        label8.Text = Localizer.GetString(920, "Critical Free Space")

        junkFilesBox.Properties.Caption = Localizer.GetString(914, "Show Junk Files Alerts")
        label10.Text = Localizer.GetString(921, "Critical Junk Files")

        fragmentationBox.Properties.Caption = Localizer.GetString(915, "Show Fragmentation Alerts")
        label12.Text = Localizer.GetString(922, "Critical Fragmentation")

        hddActivity.Properties.Caption = Localizer.GetString(902, "Show Hard Drives Activity in Tray")

        autorunBox.Properties.Caption = Localizer.GetString(901, "Start on Windows Logon")

        alertTimeoutBox.Properties.Caption = Localizer.GetString(916, "Play Sound on Alert")

        label13.Text = Localizer.GetString(906, "seconds")
        label14.Text = Localizer.GetString(923, "Timeout")

        checkFrequencyBox.Properties.Caption = Localizer.GetString(904, "Automatic (dynamic)")

        freqCheckGroupBox.Text = Localizer.GetString(903, "Performance, Health and Temperature check frequency")

        label17.Text = Localizer.GetString(905, "Fixed frequency")
        smartCheckLabel.Text = Localizer.GetString(906, "seconds")

        label15.Text = Localizer.GetString(925, "hours")
        label16.Text = Localizer.GetString(924, "Check interval")

        newsCheckBox.Properties.Caption = Localizer.GetString(917, "Check for news and new versions in internet")

    End Sub

    Private Sub autorunBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetAutorunEnabled(autorunBox.Checked)
    End Sub

    Private Shared Function IsRunOnWindowsStartup() As Boolean
        Try

            ' OpenSubKey opens the Run key for reading only, so the lookup needs no write access and
            ' makes no key; a missing key gives Nothing and reads as not started.
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")

                ' Only whether the named value exists matters, not the path it holds, so an entry
                ' pointing at another executable still reads as enabled.
                Dim result = regKey?.GetValue("HDD Observer", Nothing)

                Return result IsNot Nothing
            End Using

        Catch
            ' Any failure, such as denied access, reads as not enabled, so the constructor gets an
            ' unchecked box instead of an exception.
            Return False
        End Try
    End Function

    Public Shared Sub SetAutorunEnabled(ByVal runOnWindowsStartup As Boolean)
        Try
            ' CreateSubKey opens the key for writing and creates it if absent.
            Using regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")

                If runOnWindowsStartup Then
                    ' Stores the path of the running executable; if the program moves, the old
                    ' path stays until the box is toggled again.
                    regKey.SetValue("HDD Observer", Application.ExecutablePath)
                Else
                    ' DeleteValue throws when the value is missing, for example when turning off
                    ' an entry that was never set; the Catch below logs it.
                    regKey.DeleteValue("HDD Observer")
                End If
            End Using
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Public Sub ApplySettings()
        applyingSettings = True
        hddActivity.Reload()
        applyingSettings = False
    End Sub

    ''' <summary>
    ''' The box has saved ShowHddsActivity; the tray is told as its own Hide Icon item tells it.
    ''' A reload from the settings tells nothing, as whoever changed them has told it already.
    ''' </summary>
    Private Sub hddActivity_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If applyingSettings Then Return
        EventBus.Instance().Publish(New DriveDataSnapshot(EventKind.HddActivityVisibilityChanged, hddActivity.Checked))
        ' This SettingsChanged also reaches this panel's OnSettingsChanged, where the guarded
        ' reload runs without publishing again.
        EventBus.Instance().Publish(EventKind.SettingsChanged)
    End Sub

    Private Sub checkFrequencyBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Automatic checking disables the fixed interval; checking the box turns off both the
        ' label and the editor.
        smartCheckLabel.Enabled = Not checkFrequencyBox.Checked
        smartCheckEdit.Enabled = smartCheckLabel.Enabled
    End Sub

    Private Sub smartCheckEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        AppSettings.SetValue("SMARTCheckInterval", smartCheckEdit.Value.ToString())
    End Sub

    Public Sub OnSettingsChanged(ByVal snapshot As DriveDataSnapshot)
        ' SettingsLoaded events also arrive here and fall through without a reload.
        Select Case snapshot.Kind
            Case EventKind.SettingsChanged
                ApplySettings()
        End Select
    End Sub

End Class
