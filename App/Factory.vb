''' <summary>
''' Hooks the window's parts to the program's services.
''' </summary>
Public Module Factory

    ''' <summary>
    ''' The dispatcher is shown every notice on the board now and from now on.
    ''' </summary>
    Public Sub AddMessageDispatcher(ByVal dispatcher As INoticeDispatcher)
        NoticeBoard.AddDispatcher(dispatcher)
    End Sub

End Module
