Imports DevExpress.XtraEditors

''' <summary>
''' One alert rule of the Options page: its check box turns the alert on or off, its spin box sets
''' the threshold (kept within min..max); both are kept in AlertSettings under the rule's key, and
''' a change is published as AlertRulesChanged. The defaults stand until the user changes them.
''' </summary>
Public Class AlertMonitorRule

    Private ReadOnly box As AlertCheckBox
    Private ReadOnly upDown As SpinEdit
    Private ReadOnly key As String

    Public Sub New(ByVal box As AlertCheckBox, ByVal upDown As SpinEdit, ByVal key As String, ByVal min As Integer, ByVal max As Integer, ByVal defaultValue As Integer, Optional ByVal enabled As Boolean = True)
        Me.box = box
        Me.upDown = upDown
        Me.key = key
        AlertSettings.SetDefaults(key, defaultValue, enabled)
        upDown.Properties.MinValue = min
        upDown.Properties.MaxValue = max
        box.Checked = AlertSettings.IsEnabled(key)
        upDown.Value = AlertSettings.GetThreshold(key)
        upDown.Enabled = box.Checked
        ' Attached after the stored values are shown, so showing the page writes nothing.
        AddHandler box.CheckedChanged, AddressOf BoxCheckedChanged
        AddHandler upDown.ValueChanged, AddressOf UpDownValueChanged
    End Sub

    Private Sub BoxCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        upDown.Enabled = box.Checked
        AlertSettings.SetEnabled(key, box.Checked)
        EventBus.Instance().Publish(EventKind.AlertRulesChanged)
    End Sub

    Private Sub UpDownValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        AlertSettings.SetThreshold(key, CInt(upDown.Value))
        EventBus.Instance().Publish(EventKind.AlertRulesChanged)
    End Sub

End Class
