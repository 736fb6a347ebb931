Imports System.Reflection

''' <summary>
''' A drive's page follows the health check's new readings of its record.
''' </summary>
Public Class DriveItemPageTests

    <Fact>
    Public Sub ShowsTheNextReadingOfItsDrive()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
        Dim record As New DriveSnapshot("WDC WD5000AAKS", "500 GB", True, 100, 40, New String() {}, 90, 95, _
                                        New HDDObserver.Implementation.SmartAttribute() {}, New Char() {}, Date.Now, "WD-1")
        Using page As New DriveItemPage(record)
            page.CreateControl()
            Dim health As IndicatorControl = CType(GetType(DriveItemPage).GetField("health", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page), IndicatorControl)
            Assert.Equal(90, health.Value)

            record.g = 20
            EventBus.Instance().Publish(New DriveDataSnapshot(EventKind.SmartUpdated, record))
            Application.DoEvents()
            Assert.Equal(20, health.Value)
        End Using
    End Sub

End Class
