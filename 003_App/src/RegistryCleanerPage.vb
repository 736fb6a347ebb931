''' <summary>
''' The Registry Cleaner page.
''' </summary>
Public Class RegistryCleanerPage
    Inherits PanelBase

    Public Sub New()
        Caption = Localizer.a(213, "Registry Cleaner")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.registry_cleaner.ico")
    End Sub
End Class
