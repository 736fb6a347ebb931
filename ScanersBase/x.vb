''' <summary>
''' A job that ft keeps in its list of running jobs while it works.
''' </summary>
Public Interface x
End Interface
