Imports DevExpress.XtraEditors
Imports Microsoft.Win32

''' <summary>
''' The Options page and the Windows Disk Tools page. Settings go to Mono's registry in the test
''' run's temporary folder (build.sh).
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so the embedded resources of the
    ''' MainForm assembly are set up again before every test creates its panels.
    ''' </summary>
    Public Sub New()
        EmbeddedResources.Initialize(GetType(MainForm).Assembly, "HDDObserver", "HDDObserver")
    End Sub

    ''' <summary>
    ''' Reads a private instance field by reflection and casts it to T. GetField only finds fields
    ''' declared on the owner's runtime type, not private fields of its base classes. A misspelt
    ''' name makes GetField return Nothing, so GetValue then throws.
    ''' </summary>
    Private Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Records the kind of each event published for the given kinds into a list that keeps growing.
    ''' Subscribe only after the setup you don't want counted. The tests read the list right after a
    ''' change, so they expect each event to be added before the setter returns.
    ''' </summary>
    Private Shared Function Published(ByVal ParamArray kinds As EventKind()) As List(Of EventKind)
        Dim found As New List(Of EventKind)
        EventBus.Instance().Subscribe(Sub(data) found.Add(data.Kind), kinds)
        Return found
    End Function

    <Fact>
    Public Sub AnAlertRuleSavedOnThePageIsReadBackByAlertSettings()
        Using panel As New OptionsPanel()
            Dim box As AlertCheckBox = Field(Of AlertCheckBox)(panel, "perfBox")
            Dim upDown As SpinEdit = Field(Of SpinEdit)(panel, "perfUpDown")
            ' Until the user changes it, the rule has the page's defaults.
            Assert.True(AlertSettings.IsEnabled("HddMOnPerfAlert"))
            Assert.Equal(30, AlertSettings.GetThreshold("HddMOnPerfAlert"))
            ' The recorder is attached after the panel is built, so loading the defaults adds
            ' nothing to the count.
            Dim events As List(Of EventKind) = Published(EventKind.AlertRulesChanged)
            upDown.Value = 42
            box.Checked = False
            Assert.False(AlertSettings.IsEnabled("HddMOnPerfAlert"))
            Assert.Equal(42, AlertSettings.GetThreshold("HddMOnPerfAlert"))
            ' One event for the threshold change to 42 and one for unticking the box.
            Assert.Equal(2, events.Count)
            ' Unticking the rule disables its spin box. Setting Value from code below still takes
            ' effect.
            Assert.False(upDown.Enabled)
            ' The spin box keeps the threshold within the rule's limits.
            upDown.Value = 500
            ' 500 is outside the spin box's range, so it becomes 100, and that clamped value is
            ' what gets saved.
            Assert.Equal(100, AlertSettings.GetThreshold("HddMOnPerfAlert"))
        End Using
        ' A second panel starts from the stored settings only, so seeing unticked and 100 here
        ' proves the first panel saved them.
        Using panel As New OptionsPanel()
            Assert.False(Field(Of AlertCheckBox)(panel, "perfBox").Checked)
            ' SpinEdit.Value is a Decimal, so the expected value is a Decimal literal for
            ' Assert.Equal to compare like with like.
            Assert.Equal(100D, Field(Of SpinEdit)(panel, "perfUpDown").Value)
        End Using
    End Sub

    <Fact>
    Public Sub ActivityScaleAndIntervalAreSavedAndTold()
        ' Activity starts hidden, so ticking the box is a real change. The Finally block puts back
        ' the stored values, because they stay in the registry for later tests.
        AppSettings.SetValue("ShowHddsActivity", False.ToString())
        Try
            Using panel As New OptionsPanel()
                Dim events As List(Of EventKind) = Published(EventKind.HddActivityVisibilityChanged, EventKind.SettingsChanged, EventKind.TempScaleChanged)
                Dim activity As AlertCheckBox = Field(Of AlertCheckBox)(panel, "hddActivity")
                Assert.False(activity.Checked)
                activity.Checked = True
                Assert.True(AppSettings.GetValue("ShowHddsActivity", False))

                ' The scale combo box belongs to a nested TemperatureOptionsPanel, so the field is
                ' read in two steps.
                Dim scaleBox As ComboBox = Field(Of ComboBox)(Field(Of TemperatureOptionsPanel)(panel, "tempOptionsPanel1"), "scaleBox")
                Assert.Equal(TemperatureScale.Celsius, scaleBox.SelectedItem)
                scaleBox.SelectedItem = TemperatureScale.Fahrenheit
                ' The scale is stored as its integer value. The 1 passed here is only the fallback
                ' used when nothing is stored.
                Assert.Equal(CInt(TemperatureScale.Fahrenheit), AppSettings.GetValue("CurrentTempScale", 1))
                ' Exactly these three events, once each and in this order.
                Assert.Equal(New EventKind() {EventKind.HddActivityVisibilityChanged, EventKind.SettingsChanged, EventKind.TempScaleChanged}, events.ToArray())

                ' A change told by another (the tray's Hide Icon) is shown, not told again.
                events.Clear()
                ' Writes the setting directly and publishes SettingsChanged, as another part of
                ' the program would. The panel must untick without publishing a visibility event
                ' of its own.
                AppSettings.SetValue("ShowHddsActivity", False.ToString())
                EventBus.Instance().Publish(EventKind.SettingsChanged)
                Assert.False(activity.Checked)
                Assert.Equal(New EventKind() {EventKind.SettingsChanged}, events.ToArray())

                Dim automatic As AlertCheckBox = Field(Of AlertCheckBox)(panel, "checkFrequencyBox")
                Dim interval As SpinEdit = Field(Of SpinEdit)(panel, "smartCheckEdit")
                ' Automatic checking is on at the start, so the interval box is disabled until it
                ' is unticked.
                Assert.False(interval.Enabled)
                automatic.Checked = False
                Assert.True(interval.Enabled)
                interval.Value = 120
                Assert.False(AppSettings.GetValue("SMARTCheckAutomatic", True))
                Assert.Equal(120, AppSettings.GetValue("SMARTCheckInterval", 60))
            End Using
        Finally
            AppSettings.SetValue("ShowHddsActivity", True.ToString())
            AppSettings.SetValue("CurrentTempScale", "1")
            AppSettings.SetValue("SMARTCheckAutomatic", True.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Opens the current user's Run key read-only and returns this program's entry, or Nothing when
    ''' the value is absent.
    ''' </summary>
    Private Shared Function RunValue() As Object
        Using run As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            Return run.GetValue("HDD Observer")
        End Using
    End Function

    <Fact>
    Public Sub StartOnLogonWritesAndRemovesTheRunValue()
        ' Removes the whole Run key so the page starts with the box unticked. False means no error
        ' if the key is already gone.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
        Using panel As New OptionsPanel()
            Dim autorun As AlertCheckBox = Field(Of AlertCheckBox)(panel, "autorunBox")
            Assert.False(autorun.Checked)
            ' The page only reads the Run key, which needs no write access and makes no key.
            Assert.Null(Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run"))
            autorun.Checked = True
            ' Ticking the box creates the key and writes the executable's path under the name "HDD
            ' Observer".
            Assert.Equal(Application.ExecutablePath, RunValue())
        End Using
        ' A fresh panel reads the value back as ticked. Unticking removes only the value and
        ' leaves the key, which is why RunValue can still open it.
        Using panel As New OptionsPanel()
            Dim autorun As AlertCheckBox = Field(Of AlertCheckBox)(panel, "autorunBox")
            Assert.True(autorun.Checked)
            autorun.Checked = False
            Assert.Null(RunValue())
        End Using
    End Sub

    ''' <summary>
    ''' A tool with a fixed title and icon that counts its runs, so the test can see which tool a
    ''' list row started.
    ''' </summary>
    Private Class TestTool
        Inherits NamedItem
        Implements ITool

        Private ReadOnly name As String
        Private ReadOnly icon As Icon
        Public Runs As Integer

        Public Sub New(ByVal name As String, ByVal icon As Icon)
            Me.name = name
            Me.icon = icon
        End Sub

        Public Function GetIcon() As Icon Implements ITool.GetIcon
            Return icon
        End Function

        Public Overrides Function Title() As String
            Return name
        End Function

        Public Overrides Function Describe() As String
            Return "About " & name
        End Function

        Public Overrides Sub Run()
            Runs += 1
        End Sub
    End Class

    <Fact>
    Public Sub ToolsPageListsItsToolsAndRunsTheOneClicked()
        ' Only the second tool has an icon, which is why the expected image indices below are -1
        ' and 0.
        Dim tools As TestTool() = {New TestTool("Disk Check", Nothing), New TestTool("System Restore", SystemIcons.Application)}
        Using host As New Form()
            ' The page is hosted on a shown form so that handles exist and ListView selection
            ' messages are delivered.
            Dim page As New ToolItemPage("Windows Disk Tools", SystemIcons.Application, ToolProvider.CreateTools(tools))
            host.Controls.Add(page)
            host.Show()
            Dim list As ListView = Field(Of ListView)(page, "toolList")
            Assert.Equal(New String() {"Disk Check", "System Restore"}, list.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text).ToArray())
            Assert.Equal(New Integer() {-1, 0}, list.Items.Cast(Of ListViewItem)().Select(Function(item) item.ImageIndex).ToArray())

            list.Items(1).Selected = True
            ' Processes the pending selection message before the description label is read.
            Application.DoEvents()
            Assert.Equal("About System Restore", Field(Of Label)(page, "descriptionLabel").Text)
            ' OnItemActivate is protected, so it is invoked by reflection to activate the selected
            ' row as Enter or a double-click would. Only the second tool's count becomes 1.
            GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, New Object() {EventArgs.Empty})
            Assert.Equal(New Integer() {0, 1}, tools.Select(Function(tool) tool.Runs).ToArray())
        End Using
    End Sub
End Class
