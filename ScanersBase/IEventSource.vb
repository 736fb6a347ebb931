''' <summary>
''' T is the argument type that ItemReported events carry.
''' </summary>
Public Interface IEventSource(Of T As EventArgs)

    Function GetStatus() As String
    Function IsRunning() As Boolean

    'events
    Event Finished As EventHandler
    Event ItemReported As EventHandler(Of T)
    Event StatusChanged As EventHandler

    'methods
    Sub Start(ByVal async As Boolean)
    Sub RequestStop()

End Interface
