' Displays a storage summary on a form and keeps it current. The constructor stores the summary,
' subscribes to drive-refresh and language-change notifications, and fills the display once
' through RefreshInfo. RefreshInfo copies the summary's minimum figures into meters and text
' fields. It rebuilds the partition panels only when the summary's partition entries have changed,
' then recomputes used size and a health score, which is also sent to the history log. The
' drive-refresh handler repeats only the partition and health steps, so it depends on parts_
' having been built by an earlier RefreshInfo. Clicking the site link, after confirmation, writes
' a text report of the displayed values to a file, opens it, and starts a formatted support
' address.
Imports App.Options
Imports App.Status

Namespace DiskReport
''' <summary>
''' The user control to manage and display information about the hard disk.
''' </summary>
Public Partial Class DriveInfoForm
    Inherits u.BaseForm
    Implements __n2c624232cdd221771294dfbb.IDriveView
#Region "Fields"
    ''' <summary>
    ''' Summary shown by this form; set once in the constructor and read again on every refresh.
    ''' </summary>
    Private disk_ As AppState.StorageSummary
    ''' <summary>
    ''' Partition panels, one per entry of disk_.Partitions in the same order; Nothing until the
    ''' first RefreshInfo.
    ''' </summary>
    Private parts_ As List(Of Partition)
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates the hard disk used control by the controlled disk.
    ''' </summary>
    ''' <param name="DiskInfo">The disk all information and controls used to refresh display.</param>
    Public Sub New(ByVal DiskInfo As AppState.StorageSummary)
        InitializeComponent()
        lkSiteLink.LinkColor = AppSettings.SiteLinkColor
        Me.disk_ = DiskInfo
        Me.Caption = DiskInfo.Name
        ' Registered before the first RefreshInfo; the handler iterates parts_, which RefreshInfo
        ' fills on the next line.
        AppState.DriveEntry.Register(New EventHandler(AddressOf ObserverOnRefreshed))
        RefreshInfo()
        'Se registra para recibir evento de cambio
        Formatter.Register(New EventHandler(AddressOf Instance_LanguageChanged))
        Me.Title = ResourceLoader.GetString(Labels.SystemOverview)
    End Sub

    ''' <summary>
    ''' Any language change repaints the whole display, so meter thresholds read from Formatter are
    ''' applied again.
    ''' </summary>
    Private Sub Instance_LanguageChanged(ByVal sender As Object, ByVal e As EventArgs)
        RefreshInfo()
    End Sub


#End Region

#Region "IDriveView implementation"

    ''' <summary>
    ''' Refreshes the overview values.
    ''' </summary>
    Public Sub RefreshInfo() Implements __n2c624232cdd221771294dfbb.IDriveView.RefreshInfo
        Me.lbDisplayName.Text = Me.disk_.Name

        'Realiza el refresco de los objetos internos
        If Formatter.Contains(Labels.HitsKey) Then
            Me.meterHits.Threshold = Formatter.GetValue(Labels.HitsKey)
        End If
        If Formatter.Contains(Labels.TransfersKey) Then
            Me.meterTrans.Threshold = Formatter.GetValue(Labels.TransfersKey)
        End If
        If Formatter.Contains(Labels.TimeKey) Then
            Me.meterTime.Threshold = Formatter.GetValue(Labels.TimeKey)
        End If

        ' If the minimum is fractional, CInt rounds to the nearest integer with ties to even, so
        ' 12.5 becomes 12 and 13.5 becomes 14.
        Me.meterHits.Value = CInt(Me.disk_.HitsMin)
        Me.meterTrans.Value = CInt(Me.disk_.TransfersMin)
        Me.meterTime.Value = CInt(Me.disk_.TimeMin)

        Me.txtNextRevision.Value = Me.disk_.NextRevision
        Me.txtHitsMin.Value = String.Concat(CInt(Me.disk_.HitsMin), " Mb")
        Me.txtTransMin.Value = String.Concat(CInt(Me.disk_.TransfersMin), " Mb")
        Me.txtTimeMin.Value = String.Concat(Me.disk_.TimeMin, "%")
        ' Integer division drops the remainder, so a SizeMin of 2047 shows as 1 Gb.
        Me.txtSizeMin.Value = String.Concat(Me.disk_.SizeMin \ 1024, " Gb")
        Me.txtLastAlert.Value = Me.disk_.LastAlert.ToLongTimeString
        'Refresca las particiones
        Dim needRecreatePartitions As Boolean = False
        Dim index As Integer = 0
        ' Panels are rebuilt when none exist, when the count differs, or when any position holds a
        ' different entry object (reference comparison); otherwise the existing panels are kept
        ' and only refreshed.
        If parts_ Is Nothing OrElse parts_.Count <> Me.disk_.Partitions.Count Then
            needRecreatePartitions = True
        Else
            For Each part As Partition In parts_
                If part.Entry IsNot Me.disk_.Partitions.Item(index) Then
                    needRecreatePartitions = True
                    Exit For
                End If
                index += 1
            Next
        End If

        If needRecreatePartitions Then
            parts_ = New List(Of Partition)
            For Each p As AppState.DriveEntry In Me.disk_.Partitions
                parts_.Add(New Partition(p))
            Next
            ' With no partitions the list stays empty and AddPanels is not called.
            If parts_.Count > 0 Then
                Me.flyPartitions.AddPanels(parts_.ToArray)
            End If
        End If

        ' Runs whether or not the panels were rebuilt, so new panels get their first fill here.
        For Each p As Partition In parts_
            p.RefreshInfo()
        Next

        Me.UpdateUsedSize()
        Me.UpdateHealth()
    End Sub

    ''' <summary>
    ''' Sums TotalSize minus FreeSpace for each drive letter in Drives, then converts bytes to Mb by
    ''' two integer divisions: 5,368,709,120 used bytes gives 5120 Mb.
    ''' </summary>
    Private Sub UpdateUsedSize()
        Dim usedBytes As Long = 0
        For Each c As Char In Me.disk_.Drives
            Dim drive = AppState.DriveEntry.GetDrive(c)
            usedBytes += drive.TotalSize - drive.FreeSpace
        Next
        Me.txtUsedSize.Value = String.Concat(usedBytes \ 1024 \ 1024, " Mb")
    End Sub

    Private Sub UpdateHealth()
        Dim partialScores As Integer()
        ' ReDim with an upper bound of 2 gives three slots.
        ReDim partialScores(2)

        partialScores(0) = (Me.meterHits.Value)
        partialScores(1) = (Me.meterTrans.Value)
        ' Time counts against health at a third of its value: a time of 45 gives 100 - 15 = 85,
        ' and because the division truncates, 44 gives 100 - 14 = 86.
        partialScores(2) = 100 - (Me.meterTime.Value \ 3)

        ' Health is the worst of the three scores: hits 70, transfers 90 and a time score of 85
        ' give 70.
        Dim healthScore As Integer = MinimumOf(partialScores)
        Me.meterHealth.Value = healthScore

        ' Every health recomputation, from either refresh path, is reported to the history log
        ' under the disk name.
        AppState.HistoryLog.HealthChanged(Me.disk_.Name, healthScore)
    End Sub

    ''' <summary>
    ''' Refreshes partitions and health but not the meter values, so health is recomputed from the
    ''' values set by the last RefreshInfo.
    ''' </summary>
    Private Sub ObserverOnRefreshed(ByVal sender As Object, ByVal e As EventArgs)

        For Each p As Partition In parts_
            p.RefreshInfo()
        Next
        UpdateHealth()
    End Sub

    Private Sub AlertLevelChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Bands are checked from the lowest up, so each value takes the first bound it falls
        ' under: 25 gives HighAlert, and 80 gives NoneAlert.
        If (Me.meterHealth.Value < 20) Then
            Me.meterHealth.Text = Labels.CriticalAlert
        ElseIf (Me.meterHealth.Value < 30) Then
            Me.meterHealth.Text = Labels.HighAlert
        ElseIf (Me.meterHealth.Value < 50) Then
            Me.meterHealth.Text = Labels.GeneralAlert
        ElseIf (Me.meterHealth.Value < 80) Then
            Me.meterHealth.Text = Labels.LightAlert
        Else
            Me.meterHealth.Text = Labels.NoneAlert
        End If


        Dim advice As String
        ' Below 30 (the critical and high bands) one advice template is used, otherwise the other;
        ' both insert the band text just set.
        If Me.meterHealth.Value < 30 Then
            advice = String.Format(Labels.SituationForDisk, Me.meterHealth.Text)
        Else
            advice = String.Format(Labels.SituationForDisk2, Me.meterHealth.Text)
        End If
        Me.txtAdviceLabel.Text = advice
    End Sub

    Private Function MinimumOf(ByVal ParamArray values As Integer()) As Integer
        ' Requires at least one value, since values(0) on an empty array throws.
        Dim result As Integer = values(0)
        For i As Integer = 1 To values.Length - 1
            If values(i) < result Then
                result = values(i)
            End If
        Next
        Return result
    End Function

#End Region

#Region "User interface events"

    Private Sub lkSiteLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If Dialogs.Confirm(String.Format(Labels.VisitSite, AppSettings.SiteAddress, AppSettings.Version)) = DialogResult.Yes Then
            Try
                Dim format = Labels.WriteHelpAboutDisks

                ' The report template receives the disk name, the values as currently displayed,
                ' and vbCrLf as its tenth argument.
                Dim report = String.Format(format, disk_.Name, _
                                            Me.txtHitsMin.Value, _
                                            Me.txtTransMin.Value, _
                                            Me.txtTimeMin.Value, _
                                            Me.meterHealth.Text, _
                                            Me.txtNextRevision.Value, _
                                            Me.txtSizeMin.Value, _
                                            Me.txtLastAlert.Value, _
                                            Me.txtUsedSize.Value, _
                                            vbCrLf)

                'añade el resultado de cada prueba
                For Each helpItem As String In Me.disk_.Descriptions
                    report = String.Concat(report, helpItem, vbCrLf)
                Next

                'Ahora añadimos información de rendimiento
                report += vbCrLf & "Información de rendimiento" & vbCrLf & "Hits      | Transfers      | Time      | Size" & vbCrLf
                For Each record As HDDLib.HealthRecord In disk_.PerformanceValues
                    ' Records with a Nothing or blank name are left out of the table.
                    If (record.Name Is Nothing = False) AndAlso record.Name.Trim.Length > 0 Then
                        report = String.Concat(report, _
                                                String.Format("Driver[{0}] - {1} -| {2} | {3}  | {4}  | {5}", record.Name, _
                                                              record.Recorded, _
                                                              record.Hits, _
                                                              record.Transfers, _
                                                              record.Time, _
                                                              record.Size))
                    End If
                Next
                Dim fileName As String

                fileName = String.Concat(AppSettings.HelpFilesRoot, Labels.TempFileName)

                ' False overwrites any earlier report at the same path, and Using closes the file
                ' before it is opened below.
                Using writer As System.IO.StreamWriter = New System.IO.StreamWriter(fileName, False)
                    writer.Write(report)
                End Using

                ' Process.Start on a file path opens it with the program the shell associates with
                ' it.
                System.Diagnostics.Process.Start(fileName)

                Dim url As String = Labels.MailingSupportDoc


                System.Diagnostics.Process.Start(String.Format(url, _
                                                               AppSettings.ProductName, _
                                                               Labels.Language, _
                                                               AppSettings.DisplayPosition, _
                                                               AppSettings.Delegation, _
                                                               Labels.UserEmail, _
                                                               AppSettings.UserName, _
                                                               Environment.OSVersion, _
                                                               Labels.ProductVersion))
            Catch ex As Exception
                ' Any failure while building, writing or opening is shown in an error dialog
                ' instead of propagating out of the click handler.
                Dialogs.ShowError(ex)
            End Try
        End If
    End Sub


#End Region

End Class

End Namespace
