''' <summary>
''' An on/off setting a check box shows: its key and the value it has until first saved.
''' </summary>
Public Class SettingBinding

    Private ReadOnly key As String
    Private ReadOnly defaultValue As Boolean

    Public Sub New(ByVal key As String, ByVal defaultValue As Boolean)
        Me.key = key
        Me.defaultValue = defaultValue
    End Sub

    Public Function Load() As Boolean
        Return AppSettings.GetValue(key, defaultValue)
    End Function

    Public Sub Save(ByVal value As Boolean)
        AppSettings.SetValue(key, value.ToString())
    End Sub

End Class
