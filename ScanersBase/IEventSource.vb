''' <summary>
''' T is the argument type that onProgress events carry.
''' </summary>
Public Interface IEventSource(Of T As EventArgs)

    Function Title() As String
    Function IsEnabled() As Boolean

    'events
    Event Changed As EventHandler
    Event onProgress As EventHandler(Of T)
    Event Started As EventHandler

    'methods
    Sub AddChanged(ByVal value As Boolean)
    Sub Refresh()

End Interface
