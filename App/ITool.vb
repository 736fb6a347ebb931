''' <summary>
''' A tool of the Windows Disk Tools page; GetIcon gives its icon. Tools are NamedItems, which give name,
''' description and the run.
''' </summary>
Public Interface ITool
    Function GetIcon() As Icon
End Interface
