''' <summary>
''' T must be both EventArgs and IScanListItem. Items arrive from the source, and exclusions are
''' looked up per filter key.
''' </summary>
Public Class FilterPanel(Of T As {EventArgs, IScanListItem})

    Private ReadOnly _hostControl As Control
    Public _listControl As Control
    Public _countLabel As Label
    Public _filterButton As Control
    Public _items As List(Of T)

    Private _isRefreshing As Boolean
    Private _source As IEventSource(Of T)
    Private _filterActive As Boolean

    Public _statusLabel As Label
    Private _statusText As String
    Private _filterKey As String

    Public Event RefreshStarted As EventHandler
    Public Event RefreshFinished As EventHandler
    Public Event ItemChanged As EventHandler(Of T)
    Public Event FilterRequested As EventHandler(Of ItemsEventArgs(Of T))

    Public Sub New(ByVal hostControl As Control, ByVal listControl As Control, ByVal statusLabel As Label, ByVal source As IEventSource(Of T), ByVal filterButton As Control, ByVal filterKey As String)
        ' The chained constructor wires the source and list handlers first. This overload adds the
        ' button, whose enabled state then follows the list.
        Me.New(hostControl, listControl, statusLabel, source, filterKey)
        _filterButton = filterButton
        _filterKey = filterKey
        AddHandler _filterButton.Click, AddressOf OnFilterClick
        AddHandler _listControl.EnabledChanged, AddressOf OnListEnabledChanged
        filterButton.Text = Localizator.SG.Get(1308, "Filter")
    End Sub

    Public Sub New(ByVal hostControl As Control, ByVal listControl As Control, ByVal statusLabel As Label, ByVal source As IEventSource(Of T), ByVal filterKey As String)
        _hostControl = hostControl
        _filterKey = filterKey
        _listControl = listControl
        _statusLabel = statusLabel
        _source = source
        _items = New List(Of T)()
        AddHandler source.ItemReported, AddressOf OnItemAdded
        AddHandler source.Finished, AddressOf OnSourceChanged
        AddHandler source.StatusChanged, AddressOf OnSourceStarted
        _countLabel = New Label() With {.TextAlign = ContentAlignment.MiddleCenter}
        AddHandler listControl.Click, AddressOf OnListClick
    End Sub

    Public Function GetHostControl() As Control
        Return _hostControl
    End Function

    Public Function CanLoad() As Boolean
        Return _source.IsRunning()
    End Function

    Public Function GetItemCount() As Integer
        SyncLock _items
            Return _items.Count
        End SyncLock
    End Function

    Private Sub OnListEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        _filterButton.Enabled = _listControl.Enabled
    End Sub

    Private Sub OnSourceStarted(ByVal sender As Object, ByVal e As EventArgs)
        _statusText = _source.GetStatus()
        Try
            UpdateStatus()
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Private Sub UpdateStatus()
        If _statusLabel.InvokeRequired Then
            _statusLabel.Invoke(New MethodInvoker(AddressOf UpdateStatus))
        ElseIf Not _statusLabel.IsDisposed Then
            _statusLabel.Text = _statusText
        End If
    End Sub

    Public Sub Refresh()
        ' Does nothing when there are no items or a drain is already running. Only OnDrainFinished
        ' clears the flag.
        If _items.Count = 0 OrElse _isRefreshing Then Return

        _isRefreshing = True
        OnRefreshStarted()
        ' The drainer walks its own copy, so OnItemRemoved can shrink _items during the drain.
        Dim snapshot As New List(Of T)(_items.ToArray())
        Dim drainer As IEventSource(Of T) = New EventQueueDrainer(Of T)(snapshot)
        AddHandler drainer.ItemReported, AddressOf OnItemRemoved
        ' The drainer's StatusChanged event marks completion and ends the refresh.
        AddHandler drainer.StatusChanged, AddressOf OnDrainFinished
        drainer.Start(True)
    End Sub

    Private Sub OnRefreshStarted()
        RaiseEvent RefreshStarted(Me, EventArgs.Empty)
    End Sub

    Private Sub OnDrainFinished(ByVal sender As Object, ByVal e As EventArgs)
        _isRefreshing = False
        RaiseEvent RefreshFinished(Me, Nothing)
    End Sub

    Private Sub OnItemRemoved(ByVal sender As Object, ByVal item As T)
        If _listControl.InvokeRequired Then
            ' Runs on the UI thread, and the calling thread waits until it finishes.
            _listControl.Invoke(New MethodInvoker(Sub() OnItemRemoved(sender, item)))
            Return
        End If

        _items.Remove(item)
        ' Removing the last item disables the list, and through OnListEnabledChanged also the
        ' filter button.
        _listControl.Enabled = _items.Count > 0
        OnItemChanged(item, False)
    End Sub

    Private Sub OnListClick(ByVal sender As Object, ByVal e As EventArgs)
        Refresh()
    End Sub

    Private Sub OnItemChanged(ByVal item As T, ByVal added As Boolean)
        If _countLabel.InvokeRequired Then
            _countLabel.Invoke(New MethodInvoker(Sub() OnItemChanged(item, added)))
            Return
        End If

        Dim count As Integer = _items.Count
        ' A zero count shows a blank label instead of "0".
        _countLabel.Text = If(count = 0, String.Empty, count.ToString())
        ' IsListed is set only when ItemChanged has a listener: True on add, False on remove.
        If ItemChangedEvent IsNot Nothing Then
            item.IsListed = added
            RaiseEvent ItemChanged(Me, item)
        End If
    End Sub

    Private Sub OnSourceChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent RefreshFinished(Me, e)
    End Sub

    Private Sub OnItemAdded(ByVal sender As Object, ByVal item As T)
        If _listControl.InvokeRequired Then
            _listControl.Invoke(New MethodInvoker(Sub() OnItemAdded(sender, item)))
            Return
        End If

        SyncLock _items
            _items.Add(item)
        End SyncLock
        ' An item stays selected unless its name was excluded for this filter key and item type.
        item.IsSelected = Not Scaners.Base.UnselectedItems.GetInstance(_filterKey).IsExcluded(GetType(T), item.DisplayName)
        _listControl.Enabled = True
        OnItemChanged(item, True)
    End Sub

    Public Sub SetFilterActive(ByVal active As Boolean)
        ' No matching RefreshFinished is raised here. It comes later from the source's Finished
        ' event.
        OnRefreshStarted()
        _filterActive = active
        If active Then
            ' The host is disabled only on activation, and ResumeFiltering re-enables it. If
            ' _source.RequestStop throws there, the host stays disabled.
            GetHostControl().Enabled = False
        End If
        ' The list is cleared before the source restarts, so items reported afterwards start from
        ' empty.
        _items.Clear()
        _listControl.Enabled = False
        _source.Start(active)
        _countLabel.Text = String.Empty
    End Sub

    Public Sub ResumeFiltering()
        Try
            _source.RequestStop()
            If _filterActive Then
                GetHostControl().Enabled = True
            End If
        Catch ex As Exception
            ErrorLogger.LogWarning(ex)
        End Try
    End Sub

    Private Sub OnFilterClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Hands out the live _items list, not a copy.
        RaiseEvent FilterRequested(Me, New ItemsEventArgs(Of T)(_items))
    End Sub

End Class
