Imports HDDObserver.Implementation.CS
Imports HDDObserver.Implementation.DF

''' <summary>
''' The Disk Defragmenter page on this machine's first fixed drive (DiskDriveRegistry), whose
''' analysis by the stand-in engine walks the whole drive.
''' </summary>
Public Class DefragPageTests
    ''' <summary>
    ''' The main assembly's embedded resources are registered before any page is built.
    ''' </summary>
    Public Sub New()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
    End Sub

    ''' <summary>
    ''' Only direct children are searched, and First throws if none has the text prefix, which fails
    ''' the test.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal text As String) As T
        Return parent.Controls.OfType(Of T)().First(Function(c) c.Text.StartsWith(text))
    End Function

    ''' <summary>
    ''' Recurses through the whole control tree: the DefragPages among direct children, then the
    ''' same search in every child.
    ''' </summary>
    Private Shared Function Pages(ByVal parent As Control) As IEnumerable(Of DefragPage)
        Return parent.Controls.OfType(Of DefragPage)().Concat(parent.Controls.Cast(Of Control)().SelectMany(AddressOf Pages))
    End Function

    <Fact>
    Public Sub AnalyzeShowsTheDrivesFragmentation()
        Dim drive As DiskDrive = DiskDriveRegistry.GetInstance().GetDrives()(0)
        Using form As New Form(), page As New DefragPage()
            form.Controls.Add(page)
            form.Show()
            Find(Of Button)(page, "Analyze").PerformClick()
            ' Two waits, each with a limit of 120: the manager must be idle, and the page must
            ' show a "Fragmentation: " label before the drive is checked.
            PumpUntil(Function() Not DefragManager.Instance().IsBusy(), 120)
            PumpUntil(Function() page.Controls.OfType(Of Label)().Any(Function(l) l.Text.Contains("Fragmentation: ")), 120)
            Assert.True(drive.IsAnalyzed)
            Dim bar As Control = page.Controls.Find("fragmentationBar", True)(0)
            ' The bar text is the percentage followed by " %"; for example, 12 gives "12 %".
            Assert.Equal(drive.FragmentationPercent & " %", bar.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnalyzeSwitchStartsOnTheFirstDriveAndStopEndsIt()
        Dim started As New Concurrent.ConcurrentQueue(Of String)
        ' ConcurrentQueue lets the handler enqueue from whatever thread raises the event.
        Dim handler As New EventHandler(Of DiskEventArgs)(Sub(s, e) started.Enqueue(e.Job.Drive))
        DefragManager.Instance().AddAnalysisStarted(handler)
        Using form As New MainForm(New DriveSnapshot() {})
            form.EnsureHandle()
            ' The "analyze" argument makes the page start an analysis, which the wait on started
            ' confirms.
            MainForm.NotifyNodesOfType(GetType(DefragPage), True, "analyze")
            Dim page As Control = Pages(form).Single()
            PumpUntil(Function() started.Count > 0, 120)
            Find(Of Button)(page, "Stop").PerformClick()
            PumpUntil(Function() page.Controls.OfType(Of Label)().Any(Function(l) l.Text.StartsWith("Stopped: ")), 120)
            ' Exactly one analysis may have started, and it must be for the first drive's letter.
            Assert.Equal(New String() {DiskDriveRegistry.GetInstance().GetDrives()(0).DriveLetter}, started.ToArray())
        End Using
        DefragManager.Instance().RemoveAnalysisStarted(handler)
    End Sub
End Class
