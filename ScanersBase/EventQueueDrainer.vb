''' <summary>
''' Runs on its own thread rather than the thread pool, working through a snapshot of the shared
''' item list. Each selected item is fixed, and every item, selected or not, is removed from the
''' list and reported. A stop check follows each item, so cancellation propagates while other
''' failures are only logged.
''' </summary>
Friend Class EventQueueDrainer(Of TItem As {EventArgs, IScanListItem})
  Inherits ThreadedJob(Of TItem)

  Private _queue As List(Of TItem)

  Public Sub New(queue As List(Of TItem))
    _queue = queue
    Me.UseThreadPool = False
  End Sub

#Region "Methods"

  Protected Overrides Sub DoWork()
    Me.DrainQueue()
  End Sub

  Private Sub DrainQueue()
    Dim item As TItem = Nothing

    Try
      ' Copying to an array lets the loop remove entries from _queue without breaking enumeration.
      ' An empty list yields a zero-length array, so nothing runs.
      Dim items As TItem() = New TItem(_queue.Count - 1) {}
      _queue.CopyTo(items)

      For Each item In items
        If (item.IsSelected = True) Then
          Try
            item.Fix()
          Catch ex As CancelledException
            Throw
          Catch ex As Exception
            ErrorLogger.LogError(ex)
          End Try
        End If

        _queue.Remove(item)
        Me.Report(item)
        Me.ThrowIfStopped()
      Next

    Catch ex As CancelledException
      Throw
    Catch ex As Exception
      ErrorLogger.LogError(ex)
    End Try
  End Sub

#End Region

End Class
