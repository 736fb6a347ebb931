''' <summary>
''' Base for jobs that do their work in DoWork and report items of type T0 and status text through
''' events. Start sets the run flag and calls RunWorker inline, on a new background thread, or on
''' the thread pool, as async and UseThreadPool choose. RunWorker adds the job to RunningJobs, runs
''' DoWork and sets a final status. Whatever the outcome, it then removes the job, clears the flag
''' and raises Finished. Stopping is cooperative: RequestStop clears the flag, and DoWork code that
''' calls ThrowIfStopped then gets a CancelledException, which RunWorker turns into a status.
''' </summary>
Public MustInherit Class ThreadedJob(Of T0 As EventArgs)
    Implements IEventSource(Of T0), IRunningJob

    ''' <summary>
    ''' Read only by Start and only for asynchronous runs, so it has to be set before Start is
    ''' called.
    ''' </summary>
    Protected UseThreadPool As Boolean
    Private pKeepWorking As Boolean
    ''' <summary>
    ''' Thread, которым управляет Worker
    ''' </summary>
    Private WorkThread As Threading.Thread
    Protected pStatus As String


#Region "Events"

    ''' <summary>
    ''' The events are private, so outside code attaches handlers through the Add and Remove methods
    ''' or through the interface.
    ''' </summary>
    Private Event Finished As EventHandler Implements IEventSource(Of T0).Finished
    Private Event Received As EventHandler(Of T0) Implements IEventSource(Of T0).ItemReported
    Private Event StatusChanged As EventHandler Implements IEventSource(Of T0).StatusChanged

    Public Sub AddFinished(ByVal handler As EventHandler)
        AddHandler Finished, handler
    End Sub

    Public Sub RemoveFinished(ByVal handler As EventHandler)
        RemoveHandler Finished, handler
    End Sub

    Public Sub AddReceived(ByVal handler As EventHandler(Of T0))
        AddHandler Received, handler
    End Sub

    Public Sub RemoveReceived(ByVal handler As EventHandler(Of T0))
        RemoveHandler Received, handler
    End Sub

    Public Sub AddStatusChanged(ByVal handler As EventHandler)
        AddHandler StatusChanged, handler
    End Sub

    Public Sub RemoveStatusChanged(ByVal handler As EventHandler)
        RemoveHandler StatusChanged, handler
    End Sub

#End Region


#Region "Variables"

    Public ReadOnly Property Status() As String
        Get
            Return pStatus
        End Get
    End Property

    Private Function GetStatus() As String Implements IEventSource(Of T0).GetStatus
        Return Status
    End Function

    Protected Sub SetStatus(ByVal status As String)
        Try
            SyncLock Me
                pStatus = status
            End SyncLock
            RaiseEvent StatusChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            ' A handler that throws is logged here instead of escaping into DoWork.
            ErrorLogger.LogError(ex)
        End Try
    End Sub

#End Region


#Region "Property"

    Public Sub Start(ByVal async As Boolean) Implements IEventSource(Of T0).Start
        ' The flag is set before the work is queued, so IsRunning is already true while a
        ' thread-pool item waits to start.
        pKeepWorking = True
        If Not async Then
            ' A synchronous run executes on the caller's thread and returns only after Finished
            ' has been raised.
            RunWorker(Nothing)
        Else
            If Not UseThreadPool Then
                Dim workerThread As New Threading.Thread(AddressOf RunWorker)
                ' A background thread does not keep the process alive when the application exits.
                workerThread.IsBackground = True
                workerThread.Priority = Threading.ThreadPriority.Normal
                workerThread.Start()
            Else
                Threading.ThreadPool.QueueUserWorkItem(AddressOf RunWorker)
            End If
        End If
    End Sub

    Public Sub RequestStop() Implements IEventSource(Of T0).RequestStop
        ' This only clears the flag. The work stops at its next ThrowIfStopped call, and Finished
        ' comes later from RunWorker.
        pKeepWorking = False
    End Sub

    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return pKeepWorking
        End Get
    End Property

    Private Function GetIsRunning() As Boolean Implements IEventSource(Of T0).IsRunning
        Return IsRunning
    End Function

#End Region


#Region "База"

    Protected Sub RunWorker(ByVal state As Object)

        Try

            ' A CancelledException gives "Done" when GetCancelled is true, else "Interrupted";
            ' other exceptions are logged and leave the status unchanged.
            WorkThread = System.Threading.Thread.CurrentThread

            RunningJobs.Add(Me)

            DoWork()

            SetStatus(Localizer.GetString(2181, "Done"))

        Catch ex As CancelledException
            If ex.GetCancelled() Then
                SetStatus(Localizer.GetString(2181, "Done"))
                ' Returning from the Catch block still runs the Finally block.
                Return
            Else
                SetStatus(Localizer.GetString(2182, "Interrupted"))
                Return
            End If
        Catch ex As Exception
            ' Other failures are logged, the status keeps whatever DoWork last set, and Finished
            ' is still raised.
            ErrorLogger.LogError(ex)

        Finally

            RunningJobs.Remove(Me)

            WorkThread = Nothing
            ' The flag is cleared before Finished is raised, so handlers see IsRunning as False
            ' after completion, cancellation or failure alike.
            pKeepWorking = False

            RaiseEvent Finished(Me, EventArgs.Empty)

        End Try

    End Sub

    Protected MustOverride Sub DoWork()

    Protected Sub ThrowIfStopped()
        If Not pKeepWorking Then Throw New CancelledException

        ' Sleep(0) gives up the rest of the time slice to other ready threads at each check.
        Threading.Thread.Sleep(0)
    End Sub

#End Region


#Region "Receive"

    Public Sub Report(ByVal item As T0)
        ' The event is raised on the calling thread, which is the worker thread in async runs, so
        ' handlers that touch UI controls need to marshal to the UI thread.
        RaiseEvent Received(Me, item)
    End Sub

#End Region


End Class
