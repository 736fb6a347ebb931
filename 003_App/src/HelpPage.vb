''' <summary>
''' The Help page of the About group.
''' </summary>
Public Class HelpPage
    Inherits PanelBase

    Public Sub New()
        Caption = Localizer.a(104, "&Help").Replace("&", "")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.help.ico")
    End Sub
End Class
