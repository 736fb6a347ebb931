Imports DevExpress.XtraEditors

''' <summary>
''' The temperature part of the Options page: the temperature alert rule (HddMOnTempAlert, a
''' threshold in °C) and the scale temperatures are shown in (CurrentTempScale, published as
''' TempScaleChanged).
''' </summary>
Public Class TemperatureOptionsPanel
    Inherits UserControl

    Private ReadOnly group As New GroupBox With {.Text = "Temperature", .Dock = DockStyle.Fill}
    Private ReadOnly tempBox As New AlertCheckBox With {.Text = "Show Temperature Alerts"}
    Private ReadOnly tempLabel As New Label With {.Text = "Critical Temperature", .AutoSize = True}
    Private ReadOnly tempUpDown As New SpinEdit()
    ''' <summary>
    ''' Set once to the Celsius symbol; it does not change when scaleBox changes.
    ''' </summary>
    Private ReadOnly unitLabel As New Label With {.Text = TemperatureConverter.GetUnitSymbol(TemperatureScale.Celsius), .AutoSize = True}
    Private ReadOnly scaleLabel As New Label With {.Text = "Temperature scale", .AutoSize = True}
    Private ReadOnly scaleBox As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly tempRule As AlertMonitorRule

    Public Sub New()
        Size = New Size(505, 99)
        tempBox.SetBounds(13, 20, 260, 18)
        tempLabel.Location = New Point(286, 22)
        ' The threshold is entered in whole degrees only.
        tempUpDown.Properties.IsFloatValue = False
        tempUpDown.SetBounds(404, 18, 53, 20)
        unitLabel.Location = New Point(462, 22)
        scaleLabel.Location = New Point(13, 60)
        scaleBox.SetBounds(286, 56, 171, 21)
        group.Controls.AddRange(New Control() {tempBox, tempLabel, tempUpDown, unitLabel, scaleLabel, scaleBox})
        Controls.Add(group)
        ' The rule receives the check box and the spin editor under the HddMOnTempAlert key; the
        ' field keeps the rule referenced for as long as the panel lives.
        tempRule = New AlertMonitorRule(tempBox, tempUpDown, "HddMOnTempAlert", 0, 100, 60)
        ' Every TemperatureScale value is added in enum order, and the combo box shows each one by
        ' its enum name.
        For Each scale As TemperatureScale In [Enum].GetValues(GetType(TemperatureScale))
            scaleBox.Items.Add(scale)
        Next
        ' The saved scale is selected before the handler is attached, so loading neither writes
        ' the setting back nor publishes TempScaleChanged.
        scaleBox.SelectedItem = CType(AppSettings.GetValue("CurrentTempScale", TemperatureScale.Celsius), TemperatureScale)
        AddHandler scaleBox.SelectedIndexChanged, AddressOf ScaleChanged
    End Sub

    Private Sub ScaleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The scale is stored as the enum's integer text, which the GetValue call in the
        ' constructor reads back.
        AppSettings.SetValue("CurrentTempScale", CInt(scaleBox.SelectedItem).ToString())
        EventBus.Instance().Publish(EventKind.TempScaleChanged)
    End Sub
End Class
