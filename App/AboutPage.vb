''' <summary>
''' The About page: the product's name and version.
''' </summary>
Public Class AboutPage
    Inherits PanelBase

    ''' <summary>
    ''' AutoSize lets the label widen to fit the product name and version string.
    ''' </summary>
    Private ReadOnly productLabel As New Label With {.AutoSize = True}

    Public Sub New()
        Caption = Localizer.GetString(209, "About")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.about.ico")
        ' Bold 12-point text in the page's own font family.
        productLabel.Font = New Font(Font.FontFamily, 12, FontStyle.Bold)
        productLabel.Text = String.Format("{0} {1}", Project.ProductName, AppInfo.Version)
        ' The label is placed 16 pixels below the header's bottom edge, whatever height the header
        ' has.
        productLabel.Location = New Point(12, header.Bottom + 16)
        Controls.Add(productLabel)
    End Sub
End Class
