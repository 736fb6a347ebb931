''' <summary>
''' T must be both EventArgs and IScanListItem. Items arrive from the source, and exclusions are
''' looked up in the exclusions file of the given folder.
''' </summary>
Public Class FilterPanel(Of T As {EventArgs, IScanListItem})

    ''' <summary>
    ''' Disabled by StartScan for an asynchronous scan and re-enabled by StopScan.
    ''' </summary>
    Private ReadOnly _hostControl As Control
    ''' <summary>
    ''' Clicking it runs FixSelected; its Enabled state tracks whether any items are listed and is
    ''' copied to the filter button.
    ''' </summary>
    Public _fixControl As Control
    Public _countLabel As Label
    Public _filterButton As Control
    ''' <summary>
    ''' Filled from source callbacks and emptied by fixing; GetItemCount and OnItemAdded lock on
    ''' this list.
    ''' </summary>
    Public _items As List(Of T)

    ''' <summary>
    ''' Set while a drain runs so a second FixSelected call returns early; cleared in
    ''' OnDrainFinished.
    ''' </summary>
    Private _isFixing As Boolean
    Private _source As IEventSource(Of T)
    ''' <summary>
    ''' Remembers the last StartScan mode so StopScan re-enables the host only when StartScan
    ''' disabled it.
    ''' </summary>
    Private _startedAsync As Boolean

    Public _statusLabel As Label
    Private _statusText As String
    Private _exclusionsFolder As String

    Public Event WorkStarted As EventHandler
    Public Event WorkFinished As EventHandler
    Public Event ItemChanged As EventHandler(Of T)
    Public Event FilterRequested As EventHandler(Of ItemsEventArgs(Of T))

    ''' <summary>
    ''' Runs the other constructor first, which wires the source and fix control, then adds the
    ''' filter button.
    ''' </summary>
    Public Sub New(ByVal hostControl As Control, ByVal fixControl As Control, ByVal statusLabel As Label, ByVal source As IEventSource(Of T), ByVal filterButton As Control, ByVal exclusionsFolder As String)
        Me.New(hostControl, fixControl, statusLabel, source, exclusionsFolder)
        _filterButton = filterButton
        _exclusionsFolder = exclusionsFolder
        AddHandler _filterButton.Click, AddressOf OnFilterClick
        ' Wired only in this overload, since only here is _filterButton set, and
        ' OnFixControlEnabledChanged writes to it.
        AddHandler _fixControl.EnabledChanged, AddressOf OnFixControlEnabledChanged
        filterButton.Text = Localizer.GetString(1308, "Filter")
    End Sub

    Public Sub New(ByVal hostControl As Control, ByVal fixControl As Control, ByVal statusLabel As Label, ByVal source As IEventSource(Of T), ByVal exclusionsFolder As String)
        _hostControl = hostControl
        _exclusionsFolder = exclusionsFolder
        _fixControl = fixControl
        _statusLabel = statusLabel
        _source = source
        _items = New List(Of T)()
        AddHandler source.ItemReported, AddressOf OnItemAdded
        AddHandler source.Finished, AddressOf OnSourceFinished
        AddHandler source.StatusChanged, AddressOf OnSourceStatusChanged
        _countLabel = New Label() With {.TextAlign = ContentAlignment.MiddleCenter}
        AddHandler fixControl.Click, AddressOf OnFixClick
    End Sub

    Public Function GetHostControl() As Control
        Return _hostControl
    End Function

    Public Function IsRunning() As Boolean
        Return _source.IsRunning()
    End Function

    Public Function GetItemCount() As Integer
        SyncLock _items
            Return _items.Count
        End SyncLock
    End Function

    Private Sub OnFixControlEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        _filterButton.Enabled = _fixControl.Enabled
    End Sub

    Private Sub OnSourceStatusChanged(ByVal sender As Object, ByVal e As EventArgs)
        _statusText = _source.GetStatus()
        Try
            UpdateStatus()
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Private Sub UpdateStatus()
        ' Invoke reruns this method on the label's thread, where InvokeRequired is False; a
        ' disposed label is left untouched.
        If _statusLabel.InvokeRequired Then
            _statusLabel.Invoke(New MethodInvoker(AddressOf UpdateStatus))
        ElseIf Not _statusLabel.IsDisposed Then
            _statusLabel.Text = _statusText
        End If
    End Sub

    ''' <summary>
    ''' Each item the drainer reports is removed by OnItemRemoved; for example with 3 items all
    ''' reported, the count drops to 2, 1, then 0, and at 0 the fix control is disabled.
    ''' </summary>
    Public Sub FixSelected()
        If _items.Count = 0 OrElse _isFixing Then Return

        _isFixing = True
        OnWorkStarted()
        ' The drainer gets a copy, so OnItemRemoved can remove from _items while the drainer works
        ' through the snapshot.
        Dim snapshot As New List(Of T)(_items.ToArray())
        Dim drainer As IEventSource(Of T) = New EventQueueDrainer(Of T)(snapshot)
        AddHandler drainer.ItemReported, AddressOf OnItemRemoved
        ' The drainer's StatusChanged event marks completion and ends the refresh.
        AddHandler drainer.StatusChanged, AddressOf OnDrainFinished
        ' Passes True, the same flag StartScan hands its source as async.
        drainer.Start(True)
    End Sub

    Private Sub OnWorkStarted()
        RaiseEvent WorkStarted(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Unlike OnSourceFinished, this raises WorkFinished with Nothing as its event args, so
    ''' listeners must not rely on them.
    ''' </summary>
    Private Sub OnDrainFinished(ByVal sender As Object, ByVal e As EventArgs)
        _isFixing = False
        RaiseEvent WorkFinished(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Marshals to the fix control's thread first; Invoke waits until the removal has run there.
    ''' </summary>
    Private Sub OnItemRemoved(ByVal sender As Object, ByVal item As T)
        If _fixControl.InvokeRequired Then
            _fixControl.Invoke(New MethodInvoker(Sub() OnItemRemoved(sender, item)))
            Return
        End If

        _items.Remove(item)
        ' Removing the last item disables the list, and through OnFixControlEnabledChanged also the
        ' filter button.
        _fixControl.Enabled = _items.Count > 0
        OnItemChanged(item, False)
    End Sub

    Private Sub OnFixClick(ByVal sender As Object, ByVal e As EventArgs)
        FixSelected()
    End Sub

    Private Sub OnItemChanged(ByVal item As T, ByVal added As Boolean)
        If _countLabel.InvokeRequired Then
            _countLabel.Invoke(New MethodInvoker(Sub() OnItemChanged(item, added)))
            Return
        End If

        ' The count label shows the number, or stays blank at zero: 2 items gives "2", 0 gives an
        ' empty label.
        Dim count As Integer = _items.Count
        _countLabel.Text = If(count = 0, String.Empty, count.ToString())
        ' IsListed is set only when ItemChanged has a listener: True on add, False on remove.
        If ItemChangedEvent IsNot Nothing Then
            item.IsListed = added
            RaiseEvent ItemChanged(Me, item)
        End If
    End Sub

    Private Sub OnSourceFinished(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent WorkFinished(Me, e)
    End Sub

    ''' <summary>
    ''' Runs on the fix control's thread, adds the item under the list lock, then sets its selection
    ''' and enables fixing.
    ''' </summary>
    Private Sub OnItemAdded(ByVal sender As Object, ByVal item As T)
        If _fixControl.InvokeRequired Then
            _fixControl.Invoke(New MethodInvoker(Sub() OnItemAdded(sender, item)))
            Return
        End If

        SyncLock _items
            _items.Add(item)
        End SyncLock
        ' An item is selected unless the exclusions for this folder list its type T and display
        ' name.
        item.IsSelected = Not Scaners.Base.UnselectedItems.GetInstance(_exclusionsFolder).IsExcluded(GetType(T), item.DisplayName)
        _fixControl.Enabled = True
        OnItemChanged(item, True)
    End Sub

    Public Sub StartScan(ByVal async As Boolean)
        ' No matching WorkFinished is raised here. It comes later from the source's Finished
        ' event.
        OnWorkStarted()
        _startedAsync = async
        If async Then
            ' The host is disabled only on an asynchronous start, and StopScan re-enables it. If
            ' _source.RequestStop throws there, the host stays disabled.
            GetHostControl().Enabled = False
        End If
        ' Old results are cleared and fixing disabled before the source starts, so the new run
        ' begins from an empty list.
        _items.Clear()
        _fixControl.Enabled = False
        _source.Start(async)
        _countLabel.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Asks the source to stop; any exception is logged as a warning rather than thrown to the
    ''' caller.
    ''' </summary>
    Public Sub StopScan()
        Try
            _source.RequestStop()
            If _startedAsync Then
                GetHostControl().Enabled = True
            End If
        Catch ex As Exception
            ErrorLogger.LogWarning(ex)
        End Try
    End Sub

    Private Sub OnFilterClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Handlers receive the live _items list, so changes they make affect the panel's list.
        RaiseEvent FilterRequested(Me, New ItemsEventArgs(Of T)(_items))
    End Sub

End Class
