''' <summary>
''' A page listing tools with their icons. The selected tool's description shows below the list;
''' a double click or Enter runs it.
''' </summary>
Public Class ToolItemPage
    Inherits PanelBase

    Private ReadOnly toolList As ListView
    Private ReadOnly descriptionLabel As Label

    Public Sub New(ByVal caption As String, ByVal icon As Icon, ByVal items As ListViewItem())
        Me.Caption = caption
        Me.CaptionText = caption
        Me.Icon = icon
        ' All items share one image list. Icons are added in list order, so each item's ImageIndex
        ' is the image count minus one at the moment its icon was added.
        Dim images As New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
        toolList = New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False, _
                                      .HeaderStyle = ColumnHeaderStyle.None, .MultiSelect = False, .SmallImageList = images}
        ' A single column with no header; in Details view the items need at least one column to
        ' show.
        toolList.Columns.Add("", 480)
        For Each item As ListViewItem In items
            ' Each Tag must hold an ITool, as ToolProvider sets it. An item whose tool has no icon
            ' gets no image.
            Dim toolIcon As Icon = DirectCast(item.Tag, ITool).GetIcon()
            If toolIcon IsNot Nothing Then
                images.Images.Add(toolIcon)
                item.ImageIndex = images.Images.Count - 1
            End If
            toolList.Items.Add(item)
        Next
        ' Bounds come from PanelBase's default size, and the anchors then make the list follow the
        ' panel's size.
        toolList.SetBounds(8, header.Bottom + 8, Width - 16, Height - header.Bottom - 80)
        toolList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        descriptionLabel = New Label()
        descriptionLabel.SetBounds(8, toolList.Bottom + 8, Width - 16, 56)
        descriptionLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(toolList)
        Controls.Add(descriptionLabel)
        AddHandler toolList.SelectedIndexChanged, AddressOf ToolSelected
        AddHandler toolList.ItemActivate, AddressOf ToolActivated
    End Sub

    Private Sub ToolSelected(ByVal sender As Object, ByVal e As EventArgs)
        If toolList.SelectedItems.Count = 0 Then Return
        ' The Tag is cast to NamedItem here and to ITool in the constructor, so each tool object
        ' must be both.
        descriptionLabel.Text = DirectCast(toolList.SelectedItems(0).Tag, NamedItem).Describe()
    End Sub

    Private Sub ToolActivated(ByVal sender As Object, ByVal e As EventArgs)
        If toolList.SelectedItems.Count = 0 Then Return
        ' ItemActivate fires on a double click or Enter. MultiSelect is off, so the first selected
        ' item is the only one.
        DirectCast(toolList.SelectedItems(0).Tag, NamedItem).Run()
    End Sub
End Class
