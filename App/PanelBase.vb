Imports System.Drawing.Drawing2D

''' <summary>
''' A panel of the main window: a page shown in the main area or a side panel (menu, messages).
''' The header across its top shows CaptionText; Caption names it in menus and tabs, Icon gives
''' its image.
''' </summary>
Public Class PanelBase
    Inherits UserControl

    ''' <summary>
    ''' Created in the constructor; derived pages place their controls below header.Bottom, and the
    ''' Caption properties read and write its members directly.
    ''' </summary>
    Protected header As CaptionLabel
    ''' <summary>
    ''' Kept apart from the header text, so the name in menus and tabs can differ from CaptionText;
    ''' the pages shown set both to the same string.
    ''' </summary>
    Private _caption As String = ""
    Private _icon As Icon
    Private _hasBorder As Boolean = True

    Public Sub New()
        header = New CaptionLabel()
        header.Location = New Point(0, 0)
        ' Width is still the UserControl's starting width here, because Size is set only below.
        ' The Right anchor then stretches the header when Size changes, so it stays full width.
        header.Size = New Size(Width, 18)
        header.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(header)
        Size = New Size(526, 397)
        DoubleBuffered = True
    End Sub

    Public Property Caption() As String
        Get
            Return _caption
        End Get
        Set(ByVal value As String)
            _caption = value
        End Set
    End Property

    Public Property CaptionText() As String
        Get
            Return header.Text
        End Get
        Set(ByVal value As String)
            header.Text = value
        End Set
    End Property

    Public Property CaptionHeight() As Integer
        Get
            Return header.Height
        End Get
        Set(ByVal value As Integer)
            header.Height = value
        End Set
    End Property

    Public Property CaptionBackColorTop() As Color
        Get
            Return header.TopColor
        End Get
        Set(ByVal value As Color)
            header.TopColor = value
        End Set
    End Property

    Public Property CaptionBackColorBottom() As Color
        Get
            Return header.BottomColor
        End Get
        Set(ByVal value As Color)
            header.BottomColor = value
        End Set
    End Property

    Public Property CaptionTextColor() As Color
        Get
            Return header.ForeColor
        End Get
        Set(ByVal value As Color)
            header.ForeColor = value
        End Set
    End Property

    Public Property Icon() As Icon
        Get
            Return _icon
        End Get
        Set(ByVal value As Icon)
            _icon = value
        End Set
    End Property

    Public Property HasBorder() As Boolean
        Get
            Return _hasBorder
        End Get
        Set(ByVal value As Boolean)
            _hasBorder = value
            ' Repainting at once lets OnPaint add or drop the border line.
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The icon as a 16x16 image for menus and node lists; Nothing without an icon.
    ''' </summary>
    Public Function GetImage() As Image
        If _icon Is Nothing Then Return Nothing
        ' The icon's bitmap is scaled into a new 16x16 Bitmap, so each call returns a fresh image
        ' for the caller.
        Return New Bitmap(_icon.ToBitmap(), 16, 16)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base paint runs first, so the one-pixel ControlDark border is drawn on top along the
        ' client edge.
        MyBase.OnPaint(e)
        If _hasBorder Then
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End If
    End Sub

    ''' <summary>
    ''' The header: its text on a gradient from TopColor to BottomColor.
    ''' </summary>
    Public Class CaptionLabel
        Inherits Label

        Public TopColor As Color = Color.LightSteelBlue
        ''' <summary>
        ''' These are plain fields: setting them, directly or through CaptionBackColorTop or
        ''' CaptionBackColorBottom, does not repaint the header until something else invalidates it.
        ''' </summary>
        Public BottomColor As Color = Color.FromArgb(100, 111, 131)

        Public Sub New()
            ' Uses the bold form of the inherited font.
            Font = New Font(Font, FontStyle.Bold)
            ForeColor = Color.White
            TextAlign = ContentAlignment.MiddleLeft
        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' LinearGradientBrush throws on an empty rectangle, so a header with zero size paints
            ' no background at all.
            If Width <= 0 OrElse Height <= 0 Then Return
            Using brush As New LinearGradientBrush(ClientRectangle, TopColor, BottomColor, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(brush, ClientRectangle)
            End Using
        End Sub
    End Class
End Class
