''' <summary>
''' A registry finding as a checked entry with its key.
''' </summary>
Public Interface IRegistryFinding
    ReadOnly Property Name() As String
    Property Checked() As Boolean
    Function GetKey() As String
End Interface
