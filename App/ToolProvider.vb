''' <summary>
''' Makes the list entries of a tools page: one a tool, its name as text and the tool as tag.
''' </summary>
Public Module ToolProvider

    Public Function CreateTools(ByVal tools As ITool()) As ListViewItem()
        Dim items As New List(Of ListViewItem)
        For Each tool As ITool In tools
            Dim item As New ListViewItem(DirectCast(tool, NamedItem).Title())
            item.Tag = tool
            items.Add(item)
        Next
        Return items.ToArray()
    End Function

End Module
