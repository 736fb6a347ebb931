Partial Public Class DiskDriveControl
    Inherits UserControl
    Public Drive As HDDObserver.Implementation.CS.DiskDrive
    Private toolTip1 As ToolTip
    Public Sub New(ByVal diskDrive As HDDObserver.Implementation.CS.DiskDrive)
        InitializeComponent()
        Me.Drive = diskDrive


        ' This is the same text that UpdateDisplay's Case Else shows, and it stays until the first
        ' update.
        fragmentationBar.Text = "..."

        toolTip1 = New ToolTip()
        toolTip1.SetToolTip(fragmentationBar, Localizer.GetString(619, "Fragmentation analyzis is done only when the computer is idle", New Object() {}))
        label1.Text = Localizer.GetString(617, "Free Space", New Object() {})
        label2.Text = Localizer.GetString(618, "Fragmentation", New Object() {})

    End Sub

    ''' <summary>
    ''' UpdateDisplay reads Drive's fields every time it runs, so a caller changes those fields and
    ''' then calls it to show them.
    ''' </summary>
    Public Sub UpdateDisplay()
        Dim nameSuffix As String = ""

        ' A name that is Nothing or only spaces leaves the suffix empty, so letter C:\ with name
        ' System shows C:\[System].
        Select Case True
            Case Drive.Name IsNot Nothing AndAlso Drive.Name.Trim().Length > 0
                nameSuffix = "[" & Drive.Name & "]"
        End Select

        letterLabel.Text = Drive.DriveLetter & nameSuffix
        Me.infoLabel.Text = Drive.FileSystem & "  " & Drive.TotalGB & " GB"

        ' The bar shows free space, so 70 percent used gives 30.
        Me.freeSpaceBar.Value = 100 - Drive.UsedSpacePercent
        Me.freeSpaceBar.Text = Drive.FreeSpaceGB & " GB"

        Me.fragmentationBar.Value = Drive.FragmentationPercent

        ' Analyzing takes precedence over analyzed. With AnalyzingPercent at 40 the text reads
        ' "Analyzing... 40% done", and with neither flag set the text is the ellipsis.
        Select Case True
            Case Drive.IsAnalyzing
                Me.fragmentationBar.Text = Localizer.GetString(620, "Analyzing", New Object() {}) & "... " & Drive.AnalyzingPercent & Localizer.GetString(621, "% done", New Object() {})
            Case Drive.IsAnalyzed
                Me.fragmentationBar.Text = Drive.FragmentationPercent & " %"
            Case Else
                Me.fragmentationBar.Text = "..."

        End Select


    End Sub

    Private Sub letterLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles letterLabel.Click
        Try
            ' Starting the drive's path opens it in the shell, and any failure is logged rather
            ' than raised.
            Process.Start(Drive.DriveLetter)
        Catch ex As Exception

            ErrorLogger.LogError("Error on opening drive " & Drive.DriveLetter & ". ", ex)
        End Try

    End Sub

End Class
