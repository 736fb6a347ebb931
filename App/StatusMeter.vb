''' <summary>
''' A bar filled in proportion to Value out of MaxValue, its text (Value and TextSuffix unless the
''' caller sets another) centred on it. ColorizeBackground colours the bar from red (0) to green
''' (MaxValue); ShowBorder draws a frame. Setting Value raises ValueChanged.
''' </summary>
Public Class StatusMeter
    Inherits Label

    Public Event ValueChanged As EventHandler

    Private _value As Integer
    Private _maxValue As Integer = 100
    Private _colorize As Boolean = True
    Private _showBorder As Boolean = True
    ''' <summary>
    ''' Added after the number when Value is set; changing TextSuffix alone leaves Text as it is.
    ''' </summary>
    Public TextSuffix As String = ""

    Public Sub New()
        ' UserPaint, together with these styles, leaves all drawing to OnPaint, so the Label's own
        ' text drawing does not run.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)
            _value = value
            ' Trim removes the trailing space when TextSuffix is empty: 42 gives "42", or "42 %"
            ' with "%". Text that a caller set is overwritten on the next Value change.
            Text = String.Format("{0} {1}", value, TextSuffix).Trim()
            Invalidate()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return _maxValue
        End Get
        Set(ByVal value As Integer)
            _maxValue = value
            Invalidate()
        End Set
    End Property

    Public Property ColorizeBackground() As Boolean
        Get
            Return _colorize
        End Get
        Set(ByVal value As Boolean)
            _colorize = value
            Invalidate()
        End Set
    End Property

    Public Property ShowBorder() As Boolean
        Get
            Return _showBorder
        End Get
        Set(ByVal value As Boolean)
            _showBorder = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.Clear(BackColor)
        ' share is Value/MaxValue clamped to 0..1, and a MaxValue of zero or less gives 0 instead
        ' of dividing. For example, 30 of 120 gives 0.25.
        Dim share As Double = If(_maxValue <= 0, 0, Math.Max(0, Math.Min(1, _value / _maxValue)))
        ' The hue runs from 0 (red) when empty to 120 (green) when full; a share of 0.25 gives hue
        ' 30.
        Dim fill As Color = If(_colorize, EmbeddedResources.HsvToColor(120 * share, 1, 230), Color.LightSteelBlue)
        Using brush As New SolidBrush(fill)
            ' The bar width is the control width times share, converted with CInt: 0.25 of 201 px
            ' gives 50 px.
            e.Graphics.FillRectangle(brush, 0, 0, CInt(Width * share), Height)
        End Using
        TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, _
                              TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        If _showBorder Then
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End If
    End Sub
End Class
