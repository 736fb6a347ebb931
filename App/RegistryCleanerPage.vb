''' <summary>
''' The Registry Cleaner page. Scan runs the registry scanners one after another, each through its
''' FilterPanel, which lists the findings here ticked unless the user unticked them before
''' (UnselectedItems); Fix has each FilterPanel fix its ticked findings, and the list empties.
''' A finding's menu opens it in Regedit.
''' </summary>
Public Class RegistryCleanerPage
    Inherits PanelBase

    Private ReadOnly resultList As ListView
    Private ReadOnly statusLabel As Label
    Private ReadOnly scanButton As Button
    Private ReadOnly stopButton As Button
    Private ReadOnly fixButton As Button
    Private ReadOnly panels As New List(Of FilterPanel(Of RegistryItem))
    ' The panel whose scanner runs now; -1 when no scan runs.
    Private scanIndex As Integer = -1
    Private stopping As Boolean

    Public Sub New()
        Caption = Localizer.GetString(213, "Registry Cleaner")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.registry_cleaner.ico")

        resultList = New ListView With {.View = View.Details, .CheckBoxes = True, .FullRowSelect = True, .HideSelection = False}
        resultList.SetBounds(8, header.Bottom + 8, Width - 16, Height - header.Bottom - 76)
        resultList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        statusLabel = New Label With {.AutoEllipsis = True}
        statusLabel.SetBounds(8, resultList.Bottom + 6, Width - 16, 20)
        statusLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        scanButton = New Button With {.Text = "Scan"}
        stopButton = New Button With {.Text = "Stop", .Enabled = False}
        fixButton = New Button With {.Text = "Fix", .Enabled = False}
        Dim x As Integer = 8
        For Each button As Button In New Button() {scanButton, stopButton, fixButton}
            button.SetBounds(x, Height - 34, 80, 26)
            button.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            x += 88
        Next
        Controls.AddRange(New Control() {resultList, statusLabel, scanButton, stopButton, fixButton})

        ' Each FilterPanel disables Scan while its scanner starts and enables it on Stop, enables
        ' Fix while it lists findings, fixes them when Fix is clicked and shows its scanner's status.
        For Each scanner As IEventSource(Of RegistryItem) In New IEventSource(Of RegistryItem)() { _
                New FileTypeScanner(), New RegistryAppPathScanner(), New SoftwareRegistryScanner(), _
                New HelpRegistryReader(), New ComRegistryChecker()}
            Dim panel As New FilterPanel(Of RegistryItem)(scanButton, fixButton, statusLabel, scanner, LogPaths.DataFolder)
            AddHandler panel.ItemChanged, AddressOf PanelItemChanged
            AddHandler panel.WorkFinished, AddressOf PanelRefreshFinished
            panels.Add(panel)
        Next

        AddHandler scanButton.Click, AddressOf ScanClick
        AddHandler stopButton.Click, AddressOf StopClick
        AddHandler resultList.ItemChecked, AddressOf ResultItemChecked
        AddHandler resultList.MouseUp, AddressOf ResultMouseUp
    End Sub

    Private Sub ScanClick(ByVal sender As Object, ByVal e As EventArgs)
        resultList.Items.Clear()
        stopping = False
        stopButton.Enabled = True
        StartScanner(0)
    End Sub

    Private Sub StopClick(ByVal sender As Object, ByVal e As EventArgs)
        stopping = True
        stopButton.Enabled = False
        If scanIndex >= 0 Then panels(scanIndex).StopScan()
    End Sub

    ''' <summary>
    ''' Starts the scanner of the given panel; after the last one, or on Stop, the scan ends.
    ''' </summary>
    Private Sub StartScanner(ByVal index As Integer)
        If index < panels.Count AndAlso Not stopping Then
            scanIndex = index
            panels(index).StartScan(True)
        Else
            scanIndex = -1
            stopButton.Enabled = False
            scanButton.Enabled = True
            ' Each scanner's start disabled Fix, and only that scanner's findings enabled it again.
            fixButton.Enabled = resultList.Items.Count > 0
        End If
    End Sub

    ''' <summary>
    ''' Raised on the worker thread when a scanner or a fix ends; the next scanner starts once the
    ''' current one no longer runs.
    ''' </summary>
    Private Sub PanelRefreshFinished(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf PanelRefreshFinished), sender, e)
            Return
        End If
        If scanIndex >= 0 AndAlso sender Is panels(scanIndex) AndAlso Not panels(scanIndex).IsRunning() Then
            StartScanner(scanIndex + 1)
        End If
    End Sub

    ''' <summary>
    ''' A finding listed (IsListed) or, once fixed or passed over by Fix, taken off the list.
    ''' </summary>
    Private Sub PanelItemChanged(ByVal sender As Object, ByVal item As RegistryItem)
        Dim entry As IScanListItem = item
        If entry.IsListed Then
            If resultList.Columns.Count = 0 Then resultList.Columns.AddRange(entry.Columns())
            resultList.Items.Add(New ListViewItem(entry.GetTags()) With {.Tag = item, .Checked = entry.IsSelected})
            ' Findings are fixed once the scan is over, as on the Disk Cleaner page.
            If scanIndex >= 0 Then fixButton.Enabled = False
            Return
        End If
        For Each row As ListViewItem In resultList.Items
            If row.Tag Is item Then
                row.Remove()
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unticking a finding leaves it unfixed and unticked in later scans; ticking it again undoes that.
    ''' </summary>
    Private Sub ResultItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs)
        Dim entry As IScanListItem = TryCast(e.Item.Tag, IScanListItem)
        If entry Is Nothing OrElse entry.IsSelected = e.Item.Checked Then Return
        entry.IsSelected = e.Item.Checked
        UnselectedItems.GetInstance(LogPaths.DataFolder).SetExcluded(GetType(RegistryItem), entry.DisplayName, Not e.Item.Checked)
    End Sub

    Private Sub ResultMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Right Then Return
        Dim row As ListViewItem = resultList.GetItemAt(e.X, e.Y)
        If row IsNot Nothing Then CType(row.Tag, IScanListItem).Menu.Show(resultList, e.Location)
    End Sub
End Class
