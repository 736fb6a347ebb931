''' <summary>
''' The Disk Cleaner page.
''' </summary>
Public Class DiskCleanerPage
    Inherits PanelBase

    Public Sub New()
        Caption = Localizer.a(211, "Disk Cleaner")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.disk_cleaner.ico")
    End Sub
End Class
