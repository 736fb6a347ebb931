''' <summary>
''' A job that RunningJobs keeps in its list of running jobs while it works.
''' </summary>
Public Interface IRunningJob
End Interface
