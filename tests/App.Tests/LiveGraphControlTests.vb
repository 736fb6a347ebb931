''' <summary>
''' The General Status page's activity graph, whose own thread adds a sample on each tick. A graph
''' that has run a while is made by filling its samples (a private list) under the lock its thread
''' takes.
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

    <Fact>
    Public Sub ShrinkingAFullGraphAsItSamplesKeepsItSampling()
        Using graph As New LiveGraphControl()
            Dim list As List(Of Integer) = Samples(graph)
            graph.SetRefreshInterval(LiveGraphControl.RefreshInterval.VeryFast)
            Dim deadline As Date = Date.Now.AddSeconds(2)
            While Date.Now < deadline
                graph.Width = 1000
                SyncLock list
                    list.AddRange(New Integer(499 - list.Count) {})
                End SyncLock
                ' Each narrowing by a sample's width drops the oldest sample.
                While graph.Width > 2
                    graph.Width -= 2
                End While
            End While
            graph.SetSampleValue(50)
            PumpUntil(Function() Newest(list) = 50, 3)
        End Using
    End Sub
End Class
