''' <summary>
''' Draws a small tray icon that shows an integer on a background image, inside a frame in the text
''' colour, with a red cross while monitoring is off. Show creates the NotifyIcon, and redraws take
''' effect only after that: UpdateIcon does nothing while no icon exists. SetValue, SetTextColor,
''' SetTrayText and the MonitoringToggled subscription all redraw through UpdateIcon. UpdateIcon
''' locks on the instance because SetBlinking can start a pool thread that also redraws, every 500
''' ms. Left clicks toggle the main window, and mouse moves are passed on through MouseMove.
''' </summary>
Public Class TrayIcon

    Implements IDisposable

    Private shownValue As Integer

    Private trayNotifyIcon As System.Windows.Forms.NotifyIcon

    Private blinking As Boolean

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="DestroyIcon", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean
    End Function

    Private monitoringEnabled As Boolean = True

    Private textColor As Color = System.Drawing.Color.GreenYellow

    Private iconBackgroundColor As Color = Color.Empty

    Private valueVisible As Boolean = True

    Private iconBackground As Image

    Public Event MouseMove As MouseEventHandler

    Public Sub New()
        ' The subscription is made for every instance, because the image constructor chains to
        ' this one.
        EventBus.Instance.Subscribe(New EventCallback(AddressOf OnMonitoringToggled), New EventKind() {EventKind.MonitoringToggled})
    End Sub

    ''' <summary>
    ''' An icon drawn on the given image instead of the tray background.
    ''' </summary>
    Public Sub New(ByVal background As Image)
        Me.New()
        Me.iconBackground = background
    End Sub

    Public Sub Show(ByVal menu As ContextMenuStrip)
        SyncLock Me
            Dim newIcon As New NotifyIcon
            newIcon.Visible = True
            newIcon.ContextMenuStrip = menu
            Me.trayNotifyIcon = newIcon
            AddHandler trayNotifyIcon.MouseClick, AddressOf TrayIconMouseClick
            ' Mouse moves are passed on with the NotifyIcon as the sender.
            AddHandler trayNotifyIcon.MouseMove, Sub(sender, e) RaiseEvent MouseMove(sender, e)
            UpdateIcon()
        End SyncLock
    End Sub

    Private Shared Sub TrayIconMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MainForm.ToggleVisibility()
        End If
    End Sub

    Private Sub UpdateIcon()
        SyncLock Me

            If Not trayNotifyIcon Is Nothing Then

                Dim handle As IntPtr
                Dim generatedIcon As Icon

                ' The background is copied into a new Bitmap, so drawing never changes
                ' iconBackground or the loaded resource.
                Using background As New Bitmap(If(Me.iconBackground, EmbeddedResources.LoadImage("tray_background.png")))

                    Using graph As Drawing.Graphics = Drawing.Graphics.FromImage(background), textPen As New Pen(textColor), textBrush As Brush = textPen.Brush, _
                          crossPen As New Pen(System.Drawing.Color.Red, 2), font8 As New Drawing.Font(Drawing.FontFamily.GenericMonospace, 8), font6 As New Drawing.Font(Drawing.FontFamily.GenericMonospace, 6)

                        If valueVisible Then

                            ' The value is placed by its digit count. From -9 to 9 it is drawn at
                            ' x=2 in 8pt, from 10 to 99 at x=-1 in 8pt, and anything else at x=-1
                            ' in 6pt, 3 px lower. For example, 42 takes the middle branch.
                            If shownValue > -10 And shownValue < 10 Then


                                graph.DrawString(shownValue.ToString, font8, textBrush, 2, 0)

                            ElseIf shownValue > -10 And shownValue < 100 Then

                                graph.DrawString(shownValue.ToString, font8, textBrush, -1, 0)

                            Else
                                graph.DrawString(shownValue.ToString, font6, textBrush, -1, 3)
                            End If

                        End If

                        graph.DrawRectangle(textPen, 0, 0, 15, 15)

                        If Not monitoringEnabled Then
                            graph.DrawLine(crossPen, 2, 2, 13, 13)
                            graph.DrawLine(crossPen, 2, 13, 13, 2)
                        End If

                        ' GetHicon creates a native icon that the managed Icon does not own. It is
                        ' cloned for the NotifyIcon, and then both the temporary Icon and the
                        ' handle are released on every redraw.
                        handle = background.GetHicon()
                        generatedIcon = Drawing.Icon.FromHandle(handle)

                        Try

                            ' The previous tray icon is disposed before the new clone replaces it.
                            If (Not trayNotifyIcon.Icon Is Nothing) Then
                                trayNotifyIcon.Icon.Dispose()
                            End If

                            trayNotifyIcon.Icon = CType(generatedIcon.Clone(), Icon)
                        Finally
                            If (generatedIcon Is Nothing) = False Then
                                generatedIcon.Dispose()
                            End If
                        End Try

                        DestroyIcon(handle)

                    End Using

                End Using

            End If

        End SyncLock

    End Sub

    Public Sub HideIcon()
        SyncLock Me
            If Not Me.trayNotifyIcon Is Nothing Then
                Me.trayNotifyIcon.Visible = False
                Me.trayNotifyIcon.Dispose()
                Me.trayNotifyIcon = Nothing
            End If
        End SyncLock
    End Sub

    Public Sub SetBlinking(ByVal value As Boolean)
        ' A blink thread is queued only when blinking changes from false to true, so repeated
        ' calls with True do not start a second loop.
        Dim wasBlinking As Boolean = Me.blinking
        Me.blinking = value
        If Not wasBlinking Then
            If Me.blinking Then
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf BlinkValue)
            End If
        End If
        ' Turning blinking off shows the value at once; the blink thread sees the flag after its
        ' current 500 ms sleep and exits.
        If Not Me.blinking Then
            Me.valueVisible = True
            Me.UpdateIcon()
        End If
    End Sub

    Public Function IsVisible() As Boolean
        Return Not Me.trayNotifyIcon Is Nothing
    End Function


    ''' <summary>
    ''' Each pass flips visibility and redraws. The Finally block makes the value visible again when
    ''' the loop ends or throws.
    ''' </summary>
    Private Sub BlinkValue(ByVal arg As Object)
        Try
            While True
                If Me.blinking Then
                    Me.valueVisible = Not Me.valueVisible
                    Me.UpdateIcon()
                    System.Threading.Thread.Sleep(500)
                Else
                    Exit While
                End If
            End While
        Finally
            Me.valueVisible = True
        End Try
    End Sub

    Public Sub SetValue(ByVal value As Integer)
        Me.shownValue = value

        Me.UpdateIcon()
    End Sub

    Public Sub SetTrayText(ByVal value As String)
        ' The text is dropped while no icon exists.
        If Not Me.trayNotifyIcon Is Nothing Then
            Me.trayNotifyIcon.Text = value
            Me.UpdateIcon()
        End If
    End Sub


    Public Function GetTextColor() As Color
        Return Me.textColor
    End Function

    Public Sub SetTextColor(ByVal value As Color)
        Me.textColor = value
        Me.UpdateIcon()
    End Sub


    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Unlike HideIcon, Dispose keeps the trayNotifyIcon reference, so IsVisible still returns
        ' True afterwards.
        If Not Me.trayNotifyIcon Is Nothing Then
            trayNotifyIcon.Visible = False
            trayNotifyIcon.Dispose()
        End If
    End Sub

    Public Sub OnMonitoringToggled(ByVal data As DriveDataSnapshot)
        ' The value arrives as an object and is converted with CBool; any other event kind is
        ' ignored.
        If data.Kind = EventKind.MonitoringToggled Then
            Me.monitoringEnabled = CBool(data.Value)
            Me.UpdateIcon()
        End If
    End Sub

End Class
