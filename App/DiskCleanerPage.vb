''' <summary>
''' The Disk Cleaner page: Scan runs the temporary-file cleaner (Scaners.Base.TempFileCleaner) on
''' the chosen drive through a FilterPanel, which lists each finding (path, size, description, last
''' access) and keeps it ticked unless the user unticked it before (UnselectedItems). Stop ends the
''' scan; after it the Delete button deletes the ticked findings and clears the list.
''' </summary>
Public Class DiskCleanerPage
    Inherits PanelBase

    Private ReadOnly optionsPanel As Panel
    Private ReadOnly driveBox As ComboBox
    Private ReadOnly scanButton As Button
    Private ReadOnly stopButton As Button
    Private ReadOnly resultList As ListView
    Private ReadOnly statusLabel As Label
    Private deleteButton As Button
    Private filter As FilterPanel(Of ScanResult)
    Private filling As Boolean
    Private scanning As Boolean

    Public Sub New()
        Caption = Localizer.GetString(211, "Disk Cleaner")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.disk_cleaner.ico")

        ' The drive box and Scan are disabled while a scan or a deletion runs (FilterPanel's host).
        optionsPanel = New Panel()
        optionsPanel.SetBounds(0, header.Bottom + 4, 260, 30)
        driveBox = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        driveBox.SetBounds(8, 4, 150, 21)
        For Each drive As HDDObserver.Implementation.CS.DiskDrive In DiskDriveRegistry.GetInstance().GetDrives()
            driveBox.Items.Add(drive.DriveLetter)
        Next
        If driveBox.Items.Count > 0 Then driveBox.SelectedIndex = 0
        scanButton = New Button With {.Text = "Scan"}
        scanButton.SetBounds(166, 2, 80, 25)
        optionsPanel.Controls.AddRange(New Control() {driveBox, scanButton})
        stopButton = New Button With {.Text = "Stop", .Enabled = False}
        stopButton.SetBounds(260, header.Bottom + 6, 80, 25)

        resultList = New ListView With {.View = View.Details, .CheckBoxes = True, .FullRowSelect = True}
        resultList.SetBounds(8, optionsPanel.Bottom + 4, Width - 16, Height - optionsPanel.Bottom - 74)
        resultList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        statusLabel = New Label With {.AutoEllipsis = True}
        statusLabel.SetBounds(8, resultList.Bottom + 6, Width - 16, 20)
        statusLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.AddRange(New Control() {optionsPanel, stopButton, resultList, statusLabel})

        AddHandler scanButton.Click, AddressOf ScanClick
        AddHandler stopButton.Click, AddressOf StopClick
        AddHandler resultList.ItemChecked, AddressOf ItemTicked
    End Sub

    Private Sub ScanClick(ByVal sender As Object, ByVal e As EventArgs)
        If driveBox.SelectedItem Is Nothing Then Return
        ' TempFileCleaner takes the drive without its trailing backslash ("C:\" gives "C:").
        Dim cleaner As New TempFileCleaner(CStr(driveBox.SelectedItem).TrimEnd("\"c))
        ' A FilterPanel handles the Click of its delete button, so every scan gets a new button.
        If deleteButton IsNot Nothing Then
            Controls.Remove(deleteButton)
            Controls.Remove(filter._countLabel)
            deleteButton.Dispose()
        End If
        deleteButton = New Button With {.Text = Localizer.GetString(1106, "Delete"), .Enabled = False}
        deleteButton.SetBounds(Width - 148, Height - 36, 140, 26)
        deleteButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        filter = New FilterPanel(Of ScanResult)(optionsPanel, deleteButton, statusLabel, cleaner, LogPaths.DataFolder)
        filter._countLabel.SetBounds(deleteButton.Left - 56, deleteButton.Top + 3, 48, 20)
        filter._countLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.AddRange(New Control() {deleteButton, filter._countLabel})
        AddHandler filter.ItemChanged, AddressOf ItemChanged
        AddHandler filter.WorkStarted, AddressOf Started
        AddHandler filter.WorkFinished, AddressOf Finished

        resultList.Items.Clear()
        scanning = True
        stopButton.Enabled = True
        filter.StartScan(True)
    End Sub

    Private Sub StopClick(ByVal sender As Object, ByVal e As EventArgs)
        filter.StopScan()
    End Sub

    ''' <summary>
    ''' A scan or a deletion starts: the drive box and Scan stay locked until it has finished.
    ''' </summary>
    Private Sub Started(ByVal sender As Object, ByVal e As EventArgs)
        optionsPanel.Enabled = False
    End Sub

    ''' <summary>
    ''' The end of a scan (also a stopped one) or of a deletion, on the worker's thread.
    ''' </summary>
    Private Sub Finished(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf Finished), sender, e)
            Return
        End If
        If sender IsNot filter Then Return
        ' StopScan unlocks the drive box and Scan again.
        filter.StopScan()
        scanning = False
        stopButton.Enabled = False
        deleteButton.Enabled = resultList.Items.Count > 0
        UpdateDeleteText()
    End Sub

    ''' <summary>
    ''' A finding added to (IsListed) or removed from the FilterPanel, on the UI thread.
    ''' </summary>
    Private Sub ItemChanged(ByVal sender As Object, ByVal item As ScanResult)
        If item.IsListed Then
            If resultList.Columns.Count = 0 Then resultList.Columns.AddRange(item.Columns())
            filling = True
            resultList.Items.Add(New ListViewItem(item.GetTags()) With {.Tag = item, .Checked = item.IsSelected})
            filling = False
        Else
            For Each row As ListViewItem In resultList.Items
                If row.Tag Is item Then
                    row.Remove()
                    Exit For
                End If
            Next
        End If
        ' Findings are deleted once the scan is over.
        If scanning Then deleteButton.Enabled = False
        UpdateDeleteText()
    End Sub

    Private Sub ItemTicked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs)
        If filling Then Return
        Dim item As ScanResult = DirectCast(e.Item.Tag, ScanResult)
        item.IsSelected = e.Item.Checked
        UnselectedItems.GetInstance(LogPaths.DataFolder).SetExcluded(GetType(ScanResult), item.DisplayName, Not item.IsSelected)
        UpdateDeleteText()
    End Sub

    Private Sub UpdateDeleteText()
        Dim ticked As New List(Of IScanListItem)
        For Each row As ListViewItem In resultList.Items
            If row.Checked Then ticked.Add(DirectCast(row.Tag, IScanListItem))
        Next
        If resultList.Items.Count > 0 Then
            deleteButton.Text = DirectCast(resultList.Items(0).Tag, IScanListItem).GetFixText(ticked.ToArray())
        Else
            deleteButton.Text = Localizer.GetString(1106, "Delete")
        End If
    End Sub
End Class
