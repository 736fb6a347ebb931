Partial Class LiveGraphControl
    Inherits Control

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Me._running = False
        Me._sampleThread.Abort()
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BackColor = SystemColors.WindowText
    End Sub
End Class
