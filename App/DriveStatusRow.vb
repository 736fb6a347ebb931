''' <summary>
''' A row of the General Status page: a caption (SetCaption) in a column of width SetCaptionWidth,
''' its value (SetValue) in a bold column of width SetValueWidth after it.
''' </summary>
Public Class DriveStatusRow
    Inherits UserControl

    Private ReadOnly captionLabel As New Label With {.AutoEllipsis = True}
    Private ReadOnly valueLabel As New Label With {.AutoEllipsis = True}

    Public Sub New()
        valueLabel.Font = New Font(Font, FontStyle.Bold)
        captionLabel.SetBounds(0, 0, 432, 14)
        valueLabel.SetBounds(432, 0, 75, 14)
        Controls.Add(captionLabel)
        Controls.Add(valueLabel)
    End Sub

    Public Sub SetCaption(ByVal caption As String)
        captionLabel.Text = caption
    End Sub

    Public Sub SetCaptionWidth(ByVal width As Integer)
        captionLabel.Width = width
        valueLabel.Left = width
    End Sub

    Public Sub SetValue(ByVal value As String)
        valueLabel.Text = value
    End Sub

    Public Sub SetValueWidth(ByVal width As Integer)
        valueLabel.Width = width
    End Sub
End Class
