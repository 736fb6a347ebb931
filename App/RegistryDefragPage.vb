''' <summary>
''' The Registry Defragmenter page.
''' </summary>
Public Class RegistryDefragPage
    Inherits PanelBase

    ''' <summary>
    ''' Sets only the caption and the icon; this page adds no controls.
    ''' </summary>
    Public Sub New()
        Caption = Localizer.GetString(214, "Registry Defragmenter")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.registry_defrag.ico")
    End Sub
End Class
