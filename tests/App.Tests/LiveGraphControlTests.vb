''' <summary>
''' The General Status page's activity graph, whose own thread adds a sample on each tick. A graph
''' that has run a while is made by filling its samples (a private list) as its thread sleeps out
''' the first, slow tick.
''' </summary>
Public Class LiveGraphControlTests

    Private Shared Function Samples(ByVal graph As LiveGraphControl) As List(Of Integer)
        Return CType(GetType(LiveGraphControl).GetField("_samples", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(graph), List(Of Integer))
    End Function

    Private Shared Function Newest(ByVal list As List(Of Integer)) As Integer
        SyncLock list
            Return list(list.Count - 1)
        End SyncLock
    End Function

    <Fact>
    Public Sub AFullGraphWiderThanItsSamplesShowsEachNewSample()
        Using graph As New LiveGraphControl()
            graph.Width = 1200
            Dim list As List(Of Integer) = Samples(graph)
            SyncLock list
                list.AddRange(New Integer(499 - list.Count) {})
            End SyncLock
            graph.SetSampleValue(50)
            graph.SetRefreshInterval(LiveGraphControl.RefreshInterval.VeryFast)
            PumpUntil(Function() Newest(list) = 50, 3)
        End Using
    End Sub
End Class
