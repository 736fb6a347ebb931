''' <summary>
''' The Disk Defragmenter page.
''' </summary>
Public Class DefragPage
    Inherits PanelBase

    Public Sub New()
        Caption = Localizer.a(212, "Disk Defragmenter")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.defrag.ico")
    End Sub
End Class
