''' <summary>
''' A divider: a thin control filled with its BackColor.
''' </summary>
Public Class LineControl
    Inherits Control

    Public Sub New()
        SetStyle(ControlStyles.Selectable, False)
        TabStop = False
    End Sub
End Class
