' Builds an options panel that links six checkbox and number pairs and one notice checkbox to
' settings keys, and shows a machine-wide auto-start registry value in checkBox1. The constructor
' reads the current registry state into checkBox1 before hooking its change event. After that,
' each user toggle writes the value back through SetAutoStart. RefreshInfo, called through
' IDriveView, refreshes only the notice checkbox.
Imports Microsoft.Win32
Imports App.Status
Imports DiskReport
Imports k
Imports __n2c624232cdd221771294dfbb

Namespace App.Options
Public Class AlertOptionsPanel
    Implements IDriveView

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
        Dim binding1 As New ThresholdBinding(checkBox5, numericUpDown6, Labels.Threshold1Key(), 0, 100, 30)
        Dim binding2 As New ThresholdBinding(checkBox6, numericUpDown4, Labels.Threshold2Key(), 0, 100, 30)
        Dim binding3 As New ThresholdBinding(checkBox7, numericUpDown3, Labels.Threshold3Key(), 0, 100, 60)
        Dim binding4 As New ThresholdBinding(checkBox4, numericUpDown2, Labels.Threshold4Key(), 0, 100, 5, False)
        Dim binding5 As New ThresholdBinding(checkBox8, numericUpDown1, Labels.Threshold5Key(), 0, 10000, 300)
        Dim binding6 As New ThresholdBinding(checkBox2, numericUpDown5, Labels.Threshold6Key(), 0, 100, 50)
        checkBox3.SetBinding(New NoticeItem(Labels.NoticeKey(), True))

        MyBase.SetIcon(ResourceLoader.GetImage(Labels.IconKey()))
        ' The value is set before the handler is attached so that loading the stored state does
        ' not cause a registry write.
        checkBox1.Checked = IsAutoStartEnabled()
        AddHandler checkBox1.CheckedChanged, AddressOf checkBox1_CheckedChanged
    End Sub
#End Region

#Region "Auto start"

    Private Sub checkBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetAutoStart(checkBox1.Checked)
    End Sub

    Private Function IsAutoStartEnabled() As Boolean
        ' OpenSubKey opens for reading only, so a user without administrator rights reads it too; a
        ' missing key or any failure here reads as disabled instead of raising an error.
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(Labels.AutoStartKeyPath())
                Dim value As Object = key?.GetValue(Labels.AutoStartValueName(), Nothing)
                ' Only the presence of the value counts, so any stored value shows as enabled,
                ' even a different path.
                Return Not value Is Nothing
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Enabling writes the running executable's path and disabling removes the value. CreateSubKey
    ''' opens the key for writing and creates it if it is missing. Any failure, such as lacking
    ''' rights to the machine-wide hive, is shown in an error dialog instead of being thrown.
    ''' </summary>
    Public Shared Sub SetAutoStart(ByVal enabled As Boolean)
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(Labels.AutoStartKeyPath())
                If enabled Then
                    key.SetValue(Labels.AutoStartValueName(), Application.ExecutablePath)
                Else
                    key.DeleteValue(Labels.AutoStartValueName())
                End If
            End Using
        Catch ex As Exception
            Dialogs.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "IDriveView Members"

    Public Sub RefreshInfo() Implements IDriveView.RefreshInfo
        checkBox3.RefreshInfo()
    End Sub

#End Region
End Class

End Namespace
