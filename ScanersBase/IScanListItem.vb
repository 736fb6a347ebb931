''' <summary>
''' Contract for a row in the results list: selection, listing, fix, menu and columns.
''' </summary>
Public Interface IScanListItem
    Property IsSelected() As Boolean
    ReadOnly Property DisplayName() As String
    ReadOnly Property Menu() As ContextMenu
    Function GetFixText(ByVal items As IScanListItem()) As String
    Property IsListed() As Boolean

    Sub Fix()
    Function GetTags() As String()
    Function Columns() As ColumnHeader()
End Interface
