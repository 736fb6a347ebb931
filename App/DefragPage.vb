Imports HDDObserver.Implementation.CS
Imports HDDObserver.Implementation.DF

''' <summary>
''' The Disk Defragmenter page: the fixed drives with their free space and fragmentation, one of
''' them chosen, Analyze, Defragment and Stop. The jobs run through DefragManager; its events come
''' on its worker thread and are shown on the page's thread. RefreshContent with "analyze" or
''' "defrag" (the program's start switches) starts that on the first drive.
''' </summary>
Public Class DefragPage
    Inherits PanelBase
    Implements IRefreshable

    Private ReadOnly drives As DiskDrive() = DiskDriveRegistry.GetInstance().GetDrives()
    Private ReadOnly boxes As New List(Of DiskDriveControl)
    Private ReadOnly choices As New List(Of RadioButton)
    Private ReadOnly analyzeButton As New Button()
    Private ReadOnly defragButton As New Button()
    Private ReadOnly stopButton As New Button()
    Private ReadOnly progress As New ProgressBar()
    Private ReadOnly statusLabel As New Label()
    ' Whether Stop was pressed, and whether the running job's engine has reported.
    Private stopAsked As Boolean
    Private reported As Boolean

    Public Sub New()
        Caption = Localizer.GetString(212, "Disk Defragmenter")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.defrag.ico")

        Dim y As Integer = header.Bottom + 8
        For Each drive As DiskDrive In drives
            Dim choice As New RadioButton() With {.Location = New Point(8, y + 1), .Size = New Size(16, 16)}
            Dim box As New DiskDriveControl(drive) With {.Location = New Point(28, y)}
            choice.Checked = choices.Count = 0
            box.UpdateDisplay()
            Controls.Add(choice)
            Controls.Add(box)
            choices.Add(choice)
            boxes.Add(box)
            y += box.Height + 8
        Next

        Dim buttonY As Integer = header.Bottom + 8
        For Each button As Button In New Button() {analyzeButton, defragButton, stopButton}
            button.Location = New Point(Width - 108, buttonY)
            button.Size = New Size(100, 23)
            button.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Controls.Add(button)
            buttonY += button.Height + 6
        Next
        analyzeButton.Text = "Analyze"
        defragButton.Text = "Defragment"
        stopButton.Text = "Stop"
        AddHandler analyzeButton.Click, Sub() Start(DefragWrapper.AnalyzeMode)
        AddHandler defragButton.Click, Sub() Start(DefragWrapper.DefragmentMode)
        AddHandler stopButton.Click, AddressOf StopClick

        y = Math.Max(y, buttonY) + 8
        progress.Location = New Point(8, y)
        progress.Size = New Size(Width - 16, 16)
        progress.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        statusLabel.Location = New Point(8, progress.Bottom + 6)
        statusLabel.Size = New Size(Width - 16, 16)
        statusLabel.Anchor = progress.Anchor
        Controls.Add(progress)
        Controls.Add(statusLabel)

        Dim manager As DefragManager = DefragManager.Instance()
        manager.AddAnalysisStarted(New EventHandler(Of DiskEventArgs)(AddressOf AnalysisStarted))
        manager.AddFragmentationChanged(New EventHandler(Of FragmentationEventArgs)(AddressOf FragmentationChanged))
        manager.AddAnalysisFinished(New EventHandler(Of DiskEventArgs)(AddressOf AnalysisFinished))
        manager.AddFinished(New EventHandler(AddressOf JobsFinished))
        UpdateButtons()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Dim manager As DefragManager = DefragManager.Instance()
            manager.RemoveAnalysisStarted(New EventHandler(Of DiskEventArgs)(AddressOf AnalysisStarted))
            manager.RemoveFragmentationChanged(New EventHandler(Of FragmentationEventArgs)(AddressOf FragmentationChanged))
            manager.RemoveAnalysisFinished(New EventHandler(Of DiskEventArgs)(AddressOf AnalysisFinished))
            manager.RemoveFinished(New EventHandler(AddressOf JobsFinished))
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' "analyze" or "defrag" chooses the first drive and starts that on it; otherwise the drives are shown afresh.
    ''' </summary>
    Public Sub RefreshContent(ByVal force As Boolean, ByVal args As String()) Implements IRefreshable.RefreshContent
        If args IsNot Nothing AndAlso choices.Count > 0 Then
            If args.Contains("analyze") Then
                choices(0).Checked = True
                Start(DefragWrapper.AnalyzeMode)
                Return
            End If
            If args.Contains("defrag") Then
                choices(0).Checked = True
                Start(DefragWrapper.DefragmentMode)
                Return
            End If
        End If
        UpdateDrives()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible Then UpdateDrives()
    End Sub

    ' The page gets its handle when first shown (its group is added to the window, which leaves
    ' its Visible as it was): it shows then what the drives hold, and from then on their changes.
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        UpdateDrives()
    End Sub

    ''' <summary>
    ''' Queues the chosen drive in the mode given; the manager runs it after any job already queued.
    ''' </summary>
    Private Sub Start(ByVal mode As Integer)
        Dim index As Integer = choices.FindIndex(Function(c) c.Checked)
        If index < 0 Then Return
        ' The events are shown through the page's handle, which must exist before the job starts.
        If Not IsHandleCreated Then CreateHandle()
        stopAsked = False
        DefragManager.Instance().AddJobs(New DefragJob() {New DefragJob(drives(index).DriveLetter, JobPriority.Normal, 0.1, 100, mode)})
        UpdateButtons()
    End Sub

    Private Sub StopClick(ByVal sender As Object, ByVal e As EventArgs)
        stopAsked = True
        DefragManager.Instance().Stop(False)
        statusLabel.Text = "Stopped"
    End Sub

    Private Function Find(ByVal mountPoint As String) As DiskDrive
        Return drives.FirstOrDefault(Function(d) d.DriveLetter = mountPoint)
    End Function

    Private Sub UpdateDrives()
        For Each box As DiskDriveControl In boxes
            box.UpdateDisplay()
        Next
    End Sub

    Private Sub UpdateButtons()
        Dim busy As Boolean = DefragManager.Instance().IsBusy()
        analyzeButton.Enabled = Not busy AndAlso choices.Count > 0
        defragButton.Enabled = analyzeButton.Enabled
        stopButton.Enabled = busy
    End Sub

    ''' <summary>
    ''' Runs the action on the page's thread; without a handle the page is not shown and the drives
    ''' keep what the others set.
    ''' </summary>
    Private Sub OnPageThread(ByVal action As MethodInvoker)
        If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(action)
    End Sub

    Private Sub AnalysisStarted(ByVal sender As Object, ByVal e As DiskEventArgs)
        Dim job As DefragJob = e.Job
        OnPageThread(Sub()
                         Dim drive As DiskDrive = Find(job.Drive)
                         reported = False
                         If drive IsNot Nothing Then
                             drive.IsAnalyzing = True
                             drive.AnalyzingPercent = 0
                         End If
                         progress.Value = 0
                         If job.Mode = DefragWrapper.DefragmentMode Then
                             statusLabel.Text = "Defragmenting" & " " & job.Drive & "..."
                         Else
                             statusLabel.Text = Localizer.GetString(620, "Analyzing") & " " & job.Drive & "..."
                         End If
                         UpdateDrives()
                         UpdateButtons()
                     End Sub)
    End Sub

    Private Sub FragmentationChanged(ByVal sender As Object, ByVal e As FragmentationEventArgs)
        ' The figures are read here: the engine's block changes once this thread goes on.
        Dim data As DefragData = e.Data
        Dim mountPoint As String = data.MountPoint
        ' StepTodo + 1 keeps the division off zero; 100 % shows only when the job has ended.
        Dim percentDone As Integer = CInt(Math.Min(99UL, data.StepDone * 100UL / (data.StepTodo + 1UL)))
        Dim fragmentation As Integer = 0
        If data.CountAllClusters > 0UL Then
            fragmentation = CInt(Fix(data.CountFragmentedClusters / data.CountAllClusters * 100))
        End If
        OnPageThread(Sub()
                         Dim drive As DiskDrive = Find(mountPoint)
                         If drive Is Nothing Then Return
                         reported = True
                         drive.FragmentationPercent = fragmentation
                         drive.AnalyzingPercent = percentDone
                         progress.Value = percentDone
                         UpdateDrives()
                     End Sub)
    End Sub

    Private Sub AnalysisFinished(ByVal sender As Object, ByVal e As DiskEventArgs)
        Dim job As DefragJob = e.Job
        OnPageThread(Sub()
                         Dim drive As DiskDrive = Find(job.Drive)
                         If drive Is Nothing Then Return
                         drive.IsAnalyzing = False
                         If stopAsked Then
                             statusLabel.Text = "Stopped" & ": " & job.Drive
                         ElseIf reported Then
                             drive.IsAnalyzed = True
                             progress.Value = 100
                             statusLabel.Text = job.Drive & "  " & Localizer.GetString(618, "Fragmentation") & ": " & drive.FragmentationPercent & " %"
                         Else
                             statusLabel.Text = String.Format("Drive {0} could not be read", job.Drive)
                         End If
                         UpdateDrives()
                     End Sub)
    End Sub

    Private Sub JobsFinished(ByVal sender As Object, ByVal e As EventArgs)
        OnPageThread(AddressOf UpdateButtons)
    End Sub
End Class
