''' <summary>
''' Exception that carries a cancelled flag, read with GetCancelled and written with SetCancelled;
''' the flag starts False.
''' </summary>
Public Class CancelledException
    Inherits Exception

    Private _cancelled As Boolean

    Public Function GetCancelled() As Boolean
        Return _cancelled
    End Function

    Public Sub SetCancelled(ByVal value As Boolean)
        _cancelled = value
    End Sub

    Public Sub New()
    End Sub
End Class
