''' <summary>
''' The Disk Cleaner page on this machine's first drive, whose temporary folder (TEMP) is a
''' temporary folder of the test.
''' </summary>
Public Class DiskCleanerPageTests
    Implements IDisposable

    ''' <summary>
    ''' A new folder for each test instance, named hddo- plus a GUID without dashes, so tests never
    ''' share files.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "hddo-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly host As New Form()
    Private ReadOnly page As DiskCleanerPage

    Public Sub New()
        Directory.CreateDirectory(temp)
        ' TEMP is redirected before the page is built, so its scan looks at this test's folder.
        Environment.SetEnvironmentVariable("TEMP", temp)
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
        page = New DiskCleanerPage()
        host.Controls.Add(page)
        host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Dispose()
        ' The recursive delete also removes whatever files the test left behind.
        Directory.Delete(temp, True)
    End Sub

    Private Function Field(Of T)(ByVal name As String) As T
        ' Reads a private instance field of the page by name; the CType throws if the field has
        ' another type.
        Return CType(GetType(DiskCleanerPage).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page), T)
    End Function

    Private Function NewFile(ByVal name As String, ByVal age As Integer) As String
        Dim file As String = Path.Combine(temp, name)
        System.IO.File.WriteAllText(file, "x")
        ' The file is dated age days back; for example, age 30 gives a file last written 30 days
        ' ago.
        System.IO.File.SetLastWriteTime(file, Date.Now.AddDays(-age))
        Return file
    End Function

    ''' <summary>Clicks the button and lets the UI run until the page's job has finished.</summary>
    Private Sub RunToEnd(ByVal button As Button)
        button.PerformClick()
        ' Both must hold: the page's scanning flag is false, and its options panel is enabled
        ' again.
        PumpUntil(Function() Not Field(Of Boolean)("scanning") AndAlso Field(Of Panel)("optionsPanel").Enabled, 30)
    End Sub

    Private Function Rows() As ListViewItem()
        ' Only rows under the test folder count, so findings elsewhere on the drive are ignored.
        Return Field(Of ListView)("resultList").Items.Cast(Of ListViewItem)() _
            .Where(Function(row) row.Text.StartsWith(temp)).ToArray()
    End Function

    <Fact>
    Public Sub ListsOldTempFilesAndDeletesOnlyTheTickedOnes()
        Dim ticked As String = NewFile("old.tmp", 30)
        Dim unticked As String = NewFile("kept.tmp", 30)
        Dim fresh As String = NewFile("fresh.tmp", 0)

        RunToEnd(Field(Of Button)("scanButton"))
        ' Only the two 30-day-old files are listed, not fresh.tmp; the names are sorted so that
        ' row order doesn't matter.
        Assert.Equal(New String() {"kept.tmp", "old.tmp"}, Rows().Select(Function(row) Path.GetFileName(row.Text)).OrderBy(Function(n) n).ToArray())
        ' Unticking kept.tmp means the delete must leave it on disk.
        Rows().Single(Function(row) row.Text = unticked).Checked = False

        Dim delete As Button = Field(Of Button)("deleteButton")
        Assert.True(delete.Enabled)
        RunToEnd(delete)
        Assert.False(File.Exists(ticked))
        Assert.True(File.Exists(unticked))
        Assert.True(File.Exists(fresh))
        ' No rows remain under the test folder after the delete, even though kept.tmp still
        ' exists.
        Assert.Empty(Rows())
        ' The unticked finding stays unticked in the next scan.
        RunToEnd(Field(Of Button)("scanButton"))
        Assert.False(Rows().Single().Checked)
    End Sub
End Class
