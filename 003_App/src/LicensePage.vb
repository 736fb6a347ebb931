''' <summary>
''' The License page of the About group.
''' </summary>
Public Class LicensePage
    Inherits PanelBase

    Public Sub New()
        Caption = "License"
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.license.ico")
    End Sub
End Class
