''' <summary>
''' A page that MainForm.NotifyNodesOfType can hand arguments to (such as "defrag" or "analyze").
''' </summary>
Public Interface IRefreshable
    Sub RefreshContent(ByVal force As Boolean, ByVal args As String())
End Interface
