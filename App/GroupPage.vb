''' <summary>
''' A side panel listing groups as nodes (each with its first page's image and the group's
''' caption). Choosing a node raises NodeSelected; clicking the header collapses or expands it.
''' </summary>
Public Class GroupPage
    Inherits PanelBase

    ''' <summary>
    ''' NodeSelected is raised from two paths: from AfterSelect when the selection changes, and from
    ''' NodeClick when the node that is already selected is clicked again.
    ''' </summary>
    Public Event NodeSelected As EventHandler(Of NodeSelectedArgs)

    Private ReadOnly tree As TreeView
    Private ReadOnly images As ImageList
    ''' <summary>
    ''' Starts as an empty array, so GetGroups and ContainsGroup work before SetGroups is ever
    ''' called.
    ''' </summary>
    Private groups As NavigationGroup() = New NavigationGroup() {}
    Private _collapsed As Boolean

    Public Sub New()
        images = New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
        tree = New TreeView With {.ShowLines = False, .ShowRootLines = False, .ShowPlusMinus = False, _
                                   .FullRowSelect = True, .HideSelection = False, .BorderStyle = BorderStyle.None, _
                                   .ItemHeight = 20, .ImageList = images}
        ' Places the tree just below the header with a 1-pixel margin on the sides and bottom, and
        ' the anchors keep it sized with the panel.
        tree.SetBounds(1, header.Bottom + 1, Width - 2, Height - header.Bottom - 2)
        tree.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(tree)
        AddHandler tree.AfterSelect, AddressOf NodeAfterSelect
        AddHandler tree.NodeMouseClick, AddressOf NodeClick
        AddHandler header.Click, AddressOf HeaderClick
    End Sub

    Public Sub New(ByVal caption As String, ByVal iconName As String, ByVal groups As NavigationGroup())
        Me.New()
        Me.Caption = caption
        Me.CaptionText = caption
        Me.Icon = EmbeddedResources.LoadIcon(iconName)
        SetGroups(groups)
    End Sub

    Public Function GetGroups() As NavigationGroup()
        Return groups
    End Function

    ''' <summary>
    ''' Lists the groups in the given order, replacing the nodes there were.
    ''' </summary>
    Public Sub SetGroups(ByVal groups As NavigationGroup())
        ' Stores the caller's array itself, so GetGroups and ContainsGroup reflect it, while the
        ' nodes are built only here.
        Me.groups = groups
        tree.BeginUpdate()
        tree.Nodes.Clear()
        ' The images are cleared together with the nodes, so image indexes start again at 0 and
        ' refer only to the current nodes.
        images.Images.Clear()
        For Each navGroup As NavigationGroup In groups
            ' Each group needs at least one page, since a group with no pages fails here with an
            ' index error.
            Dim image As Image = navGroup.GetPages()(0).GetImage()
            Dim node As New TreeNode(navGroup.GetCaption()) With {.Tag = navGroup}
            If image IsNot Nothing Then
                images.Images.Add(image)
                ' The new image is always last in the list, so with three groups where the second
                ' has no image, the third node gets index 1.
                node.ImageIndex = images.Images.Count - 1
                node.SelectedImageIndex = node.ImageIndex
            End If
            tree.Nodes.Add(node)
        Next
        tree.EndUpdate()
    End Sub

    Public Function ContainsGroup(ByVal navGroup As NavigationGroup) As Boolean
        ' NavigationGroup does not override Equals here, so this matches the same instance only.
        Return Array.IndexOf(groups, navGroup) >= 0
    End Function

    Public Function GetSelectedGroup() As NavigationGroup
        ' Returns Nothing when no node is selected, for example right after SetGroups has cleared
        ' the nodes.
        If tree.SelectedNode Is Nothing Then Return Nothing
        Return CType(tree.SelectedNode.Tag, NavigationGroup)
    End Function

    Public ReadOnly Property Collapsed() As Boolean
        Get
            Return _collapsed
        End Get
    End Property

    Public Sub Expand()
        SetCollapsed(False)
    End Sub

    Private Sub SetCollapsed(ByVal value As Boolean)
        _collapsed = value
        ' Only the tree is hidden, and the panel's own height shrinks when the parent lays out
        ' again (NavigationGroup gives a collapsed GroupPage only its caption height).
        tree.Visible = Not value
        ' Before the page is added to a parent there is nothing to lay out.
        If Parent IsNot Nothing Then Parent.PerformLayout()
    End Sub

    Private Sub HeaderClick(ByVal sender As Object, ByVal e As EventArgs)
        SetCollapsed(Not _collapsed)
    End Sub

    ''' <summary>
    ''' A click on the node already selected shows its group again.
    ''' </summary>
    Private Sub NodeClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
        ' AfterSelect does not fire for a node that is already selected, so this is the only path
        ' by which a repeated click reaches NodeSelected.
        If e.Node Is tree.SelectedNode Then
            RaiseEvent NodeSelected(Me, New NodeSelectedArgs(CType(e.Node.Tag, NavigationGroup)))
        End If
    End Sub

    Private Sub NodeAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' Guards against a selection event that has no node.
        If e.Node Is Nothing Then Return
        RaiseEvent NodeSelected(Me, New NodeSelectedArgs(CType(e.Node.Tag, NavigationGroup)))
    End Sub
End Class
