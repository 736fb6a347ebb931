''' <summary>
''' A tool of the Windows Disk Tools page; d is its icon. Tools are NamedItems, which give name,
''' description and the run.
''' </summary>
Public Interface ITool
    Function d() As Icon
End Interface
