''' <summary>
''' The License page of the About group: the trial and registration state (AppInfo) and, until the
''' program is registered, the Register button. The registration dialog lives with the program's
''' start (Launcher), which App cannot reach: the button raises RegisterClicked, which the Launcher
''' handles by showing that dialog. The page follows AppInfo's state changes.
''' </summary>
Public Class LicensePage
    Inherits PanelBase

    Public Shared Event RegisterClicked As EventHandler

    Private ReadOnly stateLabel As New Label()
    Private ReadOnly registerButton As New Button()

    Public Sub New()
        Caption = "License"
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.license.ico")
        stateLabel.SetBounds(12, header.Bottom + 16, Width - 24, 40)
        stateLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        registerButton.Text = Localizer.GetString(1727, "Register", New Object() {})
        registerButton.SetBounds(12, stateLabel.Bottom + 8, 90, 24)
        AddHandler registerButton.Click, AddressOf registerButton_Click
        Controls.Add(stateLabel)
        Controls.Add(registerButton)
        ShowState()
        AppInfo.b(AddressOf AppInfo_StateChanged)
    End Sub

    Private Sub ShowState()
        If AppInfo.f() Then
            stateLabel.Text = "Registered"
        ElseIf AppInfo.e() Then
            stateLabel.Text = "Your trial time has elapsed."
        Else
            stateLabel.Text = String.Format(Localizer.GetString(1726, "You have {0} days until your trial expires. Please, register.", New Object() {}), AppInfo.d())
        End If
        registerButton.Visible = Not AppInfo.f()
    End Sub

    Private Sub AppInfo_StateChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The state can change on a task's thread.
        If IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf ShowState))
        Else
            ShowState()
        End If
    End Sub

    Private Sub registerButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent RegisterClicked(Me, EventArgs.Empty)
    End Sub
End Class
