' A user control that draws a 0..100 scale with a draggable red critical line and a colored
' triangle marker at the current value, and mirrors that value into its own tray icon. Initialize
' must run first: it creates the tray icon, restores the saved color and binds the tray checkbox,
' and PushValue skips the tray until then. Setting Value or CriticalValue, or dragging the line,
' goes through RefreshDisplay, which repaints and pushes the value so the tray icon blinks while
' the alarm condition holds. Mouse down on the line starts a drag, mouse move tracks it, and mouse
' up ends it and raises Selected.
Imports System.Drawing.Drawing2D

Public Class IndicatorControl

    Public Event Selected As EventHandler
    ''' <summary>
    ''' Both values share the 0..100 scale mapped by ValueToPixel; only the critical value is
    ''' clamped to it.
    ''' </summary>
    Protected _currentValue, _criticalValue As Integer
    Protected _pressed As Boolean
    Private _highLight As Boolean
    Protected _trayIcon As TrayIcon
    Private _displayNameKey As String

    ''' <summary>
    ''' One 18x18 bitmap is shared by every RenderMarker call, so each returned image is redrawn by
    ''' the next call.
    ''' </summary>
    Private ReadOnly markerBitmap As Bitmap

    ''' <summary>
    ''' When true the tray icon blinks while the value is below the critical value, when false while
    ''' it is above; an equal value never blinks.
    ''' </summary>
    Protected _alarmEnabled As Boolean = True

    Public Sub New()
        InitializeComponent()
        BackgroundImage = LoadBackgroundImage()
        DoubleBuffered = True
        ' Dragging repaints on every mouse move, so user painting with double buffering keeps the
        ' scale from flickering.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
        AddHandler Paint, AddressOf PaintIndicator
        AddHandler MouseMove, AddressOf IndicatorControl_MouseMove
        AddHandler MouseDown, AddressOf IndicatorControl_MouseDown
        AddHandler MouseUp, AddressOf IndicatorControl_MouseUp
        AddHandler colorLink.MouseEnter, AddressOf colorLink_MouseEnter
        AddHandler colorLink.MouseLeave, AddressOf colorLink_MouseLeave
        showInTrayBox.FlatStyle = Windows.Forms.FlatStyle.Flat
        markerBitmap = New Bitmap(18, 18)
        ApplyStrings()
    End Sub

    Private Sub ApplyStrings()
        colorLink.Text = Localizer.GetString(606, "Color", New Object() {})
        showInTrayBox.Text = Localizer.GetString(605, "Show in tray", New Object() {})
    End Sub

    ''' <summary>
    ''' The link shows black while hovered and returns to the tray text color on leave.
    ''' </summary>
    Private Sub colorLink_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        colorLink.LinkColor = _trayIcon.GetTextColor()
    End Sub

    Private Sub colorLink_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        colorLink.LinkColor = Color.Black
    End Sub

    ''' <summary>
    ''' Run this before the color link, tray box, HideTrayIcon or TrayIconVisible are used, since they call
    ''' _trayIcon without a check.
    ''' </summary>
    Public Sub Initialize(ByVal name As String, ByVal iconColor As Color)
        _displayNameKey = name
        _trayIcon = New TrayIcon()
        ' Hidden at exit like the program's own tray icon: under Mono the finalizer of a tray icon
        ' still shown never ends, and the process with it.
        AddHandler Application.ApplicationExit, Sub(sender As Object, e As EventArgs) _trayIcon.HideIcon()
        ' Only now is _trayIcon set, so values given before Initialize reach the tray here.
        PushValue()
        Dim colorValue = AppSettings.GetValue(_displayNameKey & "Color", iconColor.ToArgb())
        Dim savedColor = Color.FromArgb(colorValue)
        SetIconColor(savedColor)
        ' The handler is attached before the binding is set, so if the binding changes Checked,
        ' the icon is shown or hidden to match.
        AddHandler showInTrayBox.CheckedChanged, AddressOf showInTrayBox_CheckedChanged

        showInTrayBox.Binding = New SettingBinding(_displayNameKey, False)
    End Sub

    Protected Overridable Sub PaintIndicator(ByVal sender As Object, ByVal e As PaintEventArgs)
        DrawScale(e.Graphics)
        ' The marker color follows how far the value exceeds the critical line, e.g. value 50 with
        ' critical 43 gives excess 7.
        Dim marker As Image = RenderMarker(_currentValue - _criticalValue)
        ' The 18-pixel marker is centered on the value: value 50 maps to pixel 137, so it is drawn
        ' from x = 137 - 9 = 128.
        Dim x As Integer = CInt(Fix(ValueToPixel(_currentValue) - marker.Width / 2.0F))
        e.Graphics.DrawImage(marker, x, 36)
        DrawCriticalLabel(e.Graphics)
    End Sub

    Protected Sub DrawCriticalLabel(ByVal writer As Graphics)
        Using pen As Pen = New Pen(Color.Red), textBrush As Brush = pen.Brush
            ' The label appears in the top-left corner only during a drag.
            If _pressed Then
                writer.DrawString(String.Concat(Localizer.GetString(604, "Critical value", New Object() {}), ": ", _criticalValue), Font, textBrush, 0.0F, 0.0F)
            End If
        End Using
    End Sub

    Protected Sub DrawScale(ByVal writer As Graphics)
        ' The line runs from y down to Height - y; when highlighted it is 3 pixels wide and 2
        ' pixels longer at each end.
        Dim pen As Pen = New Pen(Color.Red, 2), x, y As Integer
        If _highLight Then
            pen.Width = 3
        End If
        x = ValueToPixel(_criticalValue)
        y = 25
        If _highLight Then
            y -= 2
        End If
        writer.DrawLine(pen, x, y, x, Height - y)
        pen.Dispose()
        ' A translucent shadow line is drawn 2 pixels right of and below the red line.
        pen = New Pen(Color.FromArgb(60, 0, 0, 0), 2)
        If _highLight Then
            pen.Width = 3
        End If
        writer.DrawLine(pen, x + 2, y + 2, x + 2, Height - y + 2)
        pen.Dispose()
    End Sub

    ''' <summary>
    ''' An excess at or below zero gives level 0, and a positive excess is capped at 35 and scaled to
    ''' 35..145, e.g. 7 gives 110*7\35+35 = 57.
    ''' </summary>
    Protected Overridable Function RenderMarker(ByVal excess As Integer) As Image
        Dim limit As Integer = 35, level As Integer
        If excess > limit Then
            excess = limit
        End If
        If excess > 0 Then
            level = (145 - limit) * excess \ limit + limit
        Else
            level = 0
        End If
        Dim iconColor As Color = EmbeddedResources.HsvToColor(level, 1, 230)
        Dim transparent As Color = Color.Transparent
        Using gr As Graphics = Graphics.FromImage(markerBitmap)
            gr.Clear(transparent)
            ' The triangle has its base from (0,14) to (14,14) and its apex at (7,0); the fourth
            ' point closes the outline.
            Dim pen As Pen = New Pen(iconColor), points(3) As Point
            points(0) = New Point(0, 14)
            points(1) = New Point(14, 14)
            points(2) = New Point(7, 0)
            points(3) = New Point(0, 14)
            gr.SmoothingMode = SmoothingMode.HighQuality
            Using fill As Brush = pen.Brush
                gr.FillPolygon(fill, points)
            End Using
            gr.DrawPolygon(Pens.Black, points)
            pen.Dispose()
            ' Faint shadow strokes run below the base and along the right side.
            pen = New Pen(Color.FromArgb(40, 0, 0, 0), 3)
            gr.DrawLine(pen, 2, 16, 16, 16)
            pen.Dispose()
            pen = New Pen(Color.FromArgb(40, 0, 0, 0), 2)
            gr.DrawLine(pen, 15, 15, 9, 0)
            pen.Dispose()
        End Using
        ' Transparency is applied after drawing so the cleared background stays see-through over
        ' the scale.
        markerBitmap.MakeTransparent(transparent)
        Return markerBitmap
    End Function

    Protected Overridable Function LoadBackgroundImage() As Image
        Return EmbeddedResources.LoadImage("HDDO.performance.png")
    End Function

#Region "MouseHandlers"
    Private Sub IndicatorControl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim wasPressed As Boolean = _pressed
        _pressed = False
        If wasPressed Then
            ' Selected fires once per drag, after the critical value is final.
            RaiseEvent Selected(Me, EventArgs.Empty)
        End If
        ' The repaint removes the critical value label drawn while pressed.
        Refresh()
    End Sub

    Private Sub IndicatorControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Select Case True
            ' A drag starts only when the press lands on the critical line.
            Case IsOverHandle(e.X, e.Y)
                _pressed = True
        End Select
    End Sub

    Private Sub IndicatorControl_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim wasHighlighted = _highLight
        _highLight = IsOverHandle(e.X, e.Y)

        If _pressed Then
            ' This inverts ValueToPixel and adds 1, e.g. x = 137 gives 115*100\230 = 50, then 51,
            ' then clamps to 0..100.
            _criticalValue = (e.X - 22) * 100 \ 230 + 1
            Select Case True
                Case _criticalValue < 0
                    _criticalValue = 0
                Case _criticalValue > 100
                    _criticalValue = 100
            End Select
            ' Dragging updates the tray blinking live, and the cursor is left unchanged until the
            ' drag ends.
            RefreshDisplay()
            Return
        End If

        If _highLight Then
            Cursor = Cursors.VSplit
        Else
            Cursor = Cursors.Default
        End If

        ' A repaint is requested only when the highlight state flips, which widens or narrows the
        ' line.
        If wasHighlighted <> _highLight Then
            Dim margin = 40
            Invalidate(New Rectangle(e.X - margin, e.Y - margin, e.X + margin, e.Y + margin))
        End If
    End Sub

    Protected Function IsOverHandle(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim pos As Integer = ValueToPixel(_criticalValue)

        ' The handle is the band strictly within 4 pixels of the line horizontally and from y 11
        ' to 59.
        If (x < pos + 5) AndAlso (x > pos - 5) AndAlso (y > 10) AndAlso (y < 60) Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Shared Function ValueToPixel(ByVal level As Integer) As Integer
        ' 0 maps to pixel 22 and 100 to 252, e.g. 43 gives 22 + 98.9, truncated to 120.
        Return CInt(Fix(22.0F + 230 * level / 100.0F))
    End Function
#End Region

    Public Property CriticalValue() As Integer
        Get
            Return _criticalValue
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is > 100
                    value = 100
                Case Is < 0
                    value = 0
            End Select
            ' While the user drags, values set from outside are dropped so they cannot move the
            ' line under the pointer.
            If _pressed Then Return
            _criticalValue = value
            RefreshDisplay()
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _currentValue
        End Get
        Set(ByVal value As Integer)
            _currentValue = value
            RefreshDisplay()
        End Set
    End Property

    Public Sub RefreshDisplay()
        Invalidate()
        PushValue()
    End Sub

    Protected Overridable Sub PushValue()
        If _trayIcon IsNot Nothing Then
            _trayIcon.SetValue(_currentValue)
            UpdateAlarm()
        End If
    End Sub

    Protected Sub UpdateAlarm()
        ' With the alarm enabled, value 30 and critical 40 blink; value 40 and critical 40 do not.
        If (_alarmEnabled AndAlso _currentValue < _criticalValue) OrElse (Not _alarmEnabled AndAlso _currentValue > _criticalValue) Then
            _trayIcon.SetBlinking(True)
        Else
            _trayIcon.SetBlinking(False)
        End If
    End Sub

    Private Sub colorLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Dim dlg As ColorDialog = New ColorDialog
        ' The dialog opens at the current tray color; on OK the color is saved as an ARGB integer
        ' string under the same key Initialize reads.
        dlg.Color = _trayIcon.GetTextColor()
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            AppSettings.SetValue(_displayNameKey & "Color", dlg.Color.ToArgb().ToString())
            SetIconColor(dlg.Color)
        End If
    End Sub

    Private Sub SetIconColor(ByVal c As Color)
        colorLink.LinkColor = c
        _trayIcon.SetTextColor(c)
    End Sub

    Private Sub showInTrayBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim menu As ContextMenuStrip
        If showInTrayBox.Checked Then
            menu = New ContextMenuStrip()
            ' The tray menu starts with a Hide Icon item, which unchecks the box so CheckedChanged
            ' hides the icon, followed by the main form's shared tray items.
            menu.Items.Add(New ToolStripMenuItem(Localizer.GetString(1803, "Hide Icon", New Object() {}), Nothing, AddressOf closeMenuItem_Click))
            menu.Items.AddRange(MainForm.BuildTrayMenuItems())
            _trayIcon.Show(menu)
        Else
            _trayIcon.HideIcon()
        End If
    End Sub

    Public Sub HideTrayIcon()
        _trayIcon.HideIcon()
    End Sub

    Public ReadOnly Property TrayIconVisible() As Boolean
        Get
            Return _trayIcon.IsVisible()
        End Get
    End Property

    Private Sub showInTrayBox_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        colorLink.LinkColor = Color.Black
    End Sub

    Private Sub showInTrayBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' The link color goes back to the tray text color, matching the link's own leave handler.
        colorLink.LinkColor = _trayIcon.GetTextColor()
    End Sub

    Public Sub SetTrayText(ByVal text As String)
        If _trayIcon IsNot Nothing Then
            ' Text of 64 characters or more is replaced by a fixed caption, not cut short; the
            ' call is skipped before Initialize.
            _trayIcon.SetTrayText(If(text.Length < 64, text, "HDD Observer"))
        End If
    End Sub

    Private Sub closeMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        showInTrayBox.Checked = False
    End Sub
End Class
