''' <summary>
''' The jobs running now: ThreadedJob registers itself when it starts (b) and unregisters when it
''' ends (a).
''' </summary>
Friend NotInheritable Class ft

    Private Shared ReadOnly jobs As New List(Of x)

    Public Shared Sub b(ByVal job As x)
        SyncLock jobs
            jobs.Add(job)
        End SyncLock
    End Sub

    Public Shared Sub a(ByVal job As x)
        SyncLock jobs
            jobs.Remove(job)
        End SyncLock
    End Sub

End Class
