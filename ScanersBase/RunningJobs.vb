''' <summary>
''' The jobs running now: ThreadedJob registers itself when it starts (Add) and unregisters when it
''' ends (Remove).
''' </summary>
Friend NotInheritable Class RunningJobs

    Private Shared ReadOnly jobs As New List(Of IRunningJob)

    Public Shared Sub Add(ByVal job As IRunningJob)
        SyncLock jobs
            jobs.Add(job)
        End SyncLock
    End Sub

    Public Shared Sub Remove(ByVal job As IRunningJob)
        SyncLock jobs
            jobs.Remove(job)
        End SyncLock
    End Sub

End Class
