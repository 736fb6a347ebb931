''' <summary>
''' Contract for a row in the results list: selection, expansion, menu and columns.
''' </summary>
Public Interface IScanListItem
    Property IsSelected() As Boolean
    ReadOnly Property DisplayName() As String
    ReadOnly Property Menu() As ContextMenu
    Function GetKeyFor(ByVal items As IScanListItem()) As String
    Property IsExpanded() As Boolean

    Sub Validate()
    Function GetTags() As String()
    Function Columns() As ColumnHeader()
End Interface
