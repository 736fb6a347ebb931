Imports System.Reflection

''' <summary>
''' A drive's page follows the health check's new readings of its record, and the state of its
''' logical drive (this machine's first fixed drive).
''' </summary>
Public Class DriveItemPageTests

    <Fact>
    Public Sub ShowsTheNextReadingOfItsDriveAndItsLogicalDrive()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
        ' Health 90 here is the value the indicator must show before any update arrives.
        Dim record As New DriveSnapshot("WDC WD5000AAKS", "500 GB", True, 100, 40, New String() {}, 90, 95, _
                                        New HDDObserver.Implementation.SmartAttribute() {}, New Char() {}, Date.Now, "WD-1")
        Dim logicalDrive As HDDObserver.Implementation.CS.DiskDrive = DiskDriveRegistry.GetInstance().GetDrives()(0)
        ' Attaching the first fixed drive gives the page exactly one DiskDriveControl, which
        ' Single below requires.
        record.GetDrives().Add(logicalDrive)
        Using page As New DriveItemPage(record)
            page.CreateControl()
            Dim health As IndicatorControl = CType(GetType(DriveItemPage).GetField("health", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page), IndicatorControl)
            Dim fragmentation As Control = page.Controls.OfType(Of DiskDriveControl)().Single().Controls("fragmentationBar")
            Assert.Equal(90, health.Value)

            record.Health = 20
            logicalDrive.IsAnalyzing = True
            logicalDrive.AnalyzingPercent = 5
            ' Publishing SmartUpdated with the changed record, then pumping messages, lets the
            ' page pick up health 20 and the analyzing state.
            EventBus.Instance().Publish(New DriveDataSnapshot(EventKind.SmartUpdated, record))
            Application.DoEvents()
            ' The flag is cleared only after the page has refreshed, so the text checked below is
            ' what the page showed at 5 percent.
            logicalDrive.IsAnalyzing = False
            Assert.Equal(20, health.Value)
            Assert.Equal("Analyzing... 5% done", fragmentation.Text)
        End Using
    End Sub

End Class
