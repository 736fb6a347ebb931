''' <summary>
''' Event data that holds the raiser's list itself, not a copy.
''' </summary>
Public Class ItemsEventArgs(Of T)
    Inherits EventArgs

    Public Items As List(Of T)

    Public Sub New(ByVal list As List(Of T))
        Items = list
    End Sub
End Class
