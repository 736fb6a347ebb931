''' <summary>
''' Builds a catalog of Windows system utilities and launches them on request. GetSystemTools asks
''' CreateTool for one entry per candidate file under the system directory. CreateTool yields
''' Nothing when that file is absent, and RemoveMissingAndSort then drops those gaps and orders the
''' rest by title. Each instance holds a name, description, path, arguments and shell flag that are
''' fixed in the constructor, plus an icon that CreateTool attaches afterwards. Title, Describe and
''' Run forward to GetName, GetDescription and RunTool.
''' </summary>
Friend Class SystemTool
  Inherits NamedItem
  Implements ITool

  Public Sub New(ByVal name As String, ByVal description As String, ByVal path As String, ByVal arguments As String, ByVal runInShell As Boolean)
    Me.name = name
    Me.description = description
    Me.path = path
    Me.arguments = arguments
    Me.runInShell = runInShell
  End Sub

  Public Function GetName() As String
    Return Me.name
  End Function

  Public Sub RunTool()
    Try
      If Not Me.runInShell Then
        Process.Start(Me.path, Me.arguments)
        Return
      End If
      Process.Start("cmd.exe", Me.arguments)
    Catch exception As Exception
      ErrorLogger.LogError(exception)
    End Try
  End Sub

  Public Function GetDescription() As String
    Return Me.description
  End Function

  Public Function GetIcon() As Icon
    Return Me.toolIcon
  End Function

  Private Function ITool_GetIcon() As Icon Implements ITool.GetIcon
    Return Me.GetIcon()
  End Function

  Public Overrides Function Title() As String
    Return Me.GetName()
  End Function

  Public Overrides Function Describe() As String
    Return Me.GetDescription()
  End Function

  Public Overrides Sub Run()
    Me.RunTool()
  End Sub

  Public Shared Function GetSystemTools() As ITool()
    Dim systemDirectory As String = Environment.SystemDirectory
    Dim toolList As List(Of ITool)
    Dim tools(19) As ITool
    tools(0) = CreateTool(systemDirectory & "\dfrgui.exe", Localizer.GetString(1601, "Disk Defragmenter"), "", Localizer.GetString(1602, "Defragments your disks so that your computer runs faster and more efficiently."), False)
    tools(1) = CreateTool(systemDirectory & "\diskmgmt.msc", Localizer.GetString(1603, "Disk Management"), "", Localizer.GetString(1604, "Disk Management is a system utility for managing hard disks and the volumes or" & ControlChars.CrLf & "partitions that they contain."), False)
    tools(2) = CreateTool(systemDirectory & "\cleanmgr.exe", Localizer.GetString(1605, "Disk Cleanup"), "", Localizer.GetString(1606, "Enables you to clear your disk of unnecessary files."), False)
    tools(3) = CreateTool(systemDirectory & "\chkdsk.exe", Localizer.GetString(1607, "Disk Check"), "/k chkdsk.exe", "", True)
    tools(4) = CreateTool(systemDirectory & "\diskpart.exe", Localizer.GetString(1608, "Disk Partition Utility"), "/k diskpart.exe", "", True)
    tools(5) = CreateTool(systemDirectory & "\migwiz\migwiz.exe", Localizer.GetString(1609, "Windows Easy Transfer"), "", Localizer.GetString(1610, "Migrates files and settings from one computer to another."), False)
    tools(6) = CreateTool(systemDirectory & "\sfc.exe", Localizer.GetString(1611, "Windows File Protection"), "/k sfc.exe/scannow", "", True)
    tools(7) = CreateTool(systemDirectory & "\sigverif.exe", Localizer.GetString(1612, "File Signature Verification"), "", Localizer.GetString(1613, "Using File Signature Verification, you can identify unsigned files on" & ControlChars.CrLf & "your computer and view the information about them."), False)
    tools(8) = CreateTool(systemDirectory & "\convert.exe", Localizer.GetString(1614, "FAT To NTFS Converter"), "/k convert.exe/?", Localizer.GetString(1615, "Converts your FAT partitions into NTFS preserving all folders and files"), True)
    tools(9) = CreateTool(systemDirectory & "\Icacls.exe", "Icacls", "/k Icacls.exe", "", True)
    tools(10) = CreateTool(systemDirectory & "\fc.exe", Localizer.GetString(1633, "File Compare"), "/k fc.exe/?", "", True)
    tools(11) = CreateTool(systemDirectory & "\makecab.exe", Localizer.GetString(1617, "Make Cab File"), "/k makecab.exe", "", True)
    tools(12) = CreateTool(systemDirectory & "\cmd.exe", Localizer.GetString(1618, "Command Prompt"), "", "", True)
    tools(13) = CreateTool(systemDirectory & "\iexpress.exe", Localizer.GetString(1619, "Create self-extracting package"), "", Localizer.GetString(1620, "Helps you create a self-extracting/self-installing package."), False)
    tools(14) = CreateTool(systemDirectory & "\sdclt.exe", Localizer.GetString(1621, "Backup Status and Configuration"), "", Localizer.GetString(1622, "Configures backup and shows the status of the last backup."), False)
    tools(15) = CreateTool(systemDirectory & "\rekeywiz.exe", Localizer.GetString(1623, "Encrypting File System"), "", Localizer.GetString(1624, "Encrypting File System (EFS) is a feature of Windows that allows you to store" & ControlChars.CrLf & "folders and files on your hard disk in an encrypted format."), False)
    tools(16) = CreateTool(systemDirectory & "\mrt.exe", Localizer.GetString(1625, "Malicious Software Removal Tool"), "", Localizer.GetString(1626, "This tool scans for and automatically removes prevalent malicious software."), False)
    tools(17) = CreateTool(systemDirectory & "\rstrui.exe", Localizer.GetString(1627, "System Restore"), "", Localizer.GetString(1628, "Restore system to a chosen restore point."), False)
    tools(18) = CreateTool(systemDirectory & "\shrpubw.exe", Localizer.GetString(1629, "Create Shared Folder"), "", Localizer.GetString(1630, "Helps you share a computer folder so that it can be accessed" & ControlChars.CrLf & "by people on other computers in your network."), False)
    tools(19) = CreateTool(systemDirectory & "\fsmgmt.msc", Localizer.GetString(1631, "Shared Folders"), "", Localizer.GetString(1632, "Displays shared folders, current sessions, and open files."), False)
    toolList = New List(Of ITool)(tools)
    RemoveMissingAndSort(toolList)
    Return toolList.ToArray()
  End Function

  Private Shared Function CreateTool(ByVal path As String, ByVal name As String, ByVal arguments As String, ByVal description As String, ByVal runInShell As Boolean) As ITool
    If System.IO.File.Exists(path) Then
      Dim tool As SystemTool = New SystemTool(name, description, path, arguments, runInShell)
      tool.toolIcon = ShellIcons.GetShellIcon(path, ShellIcons.IconSize.Small, Nothing)
      Return tool
    End If
    Return Nothing
  End Function

  Private Shared Sub RemoveMissingAndSort(ByVal tools As List(Of ITool))
    Dim index As Integer = 0
    While index < tools.Count
      If tools(index) Is Nothing Then
        tools.RemoveAt(index)
      Else
        index += 1
      End If
    End While
    tools.Sort(New ToolNameComparer())
  End Sub


  Private ReadOnly name As String
  Private ReadOnly description As String
  Private ReadOnly path As String
  Private ReadOnly arguments As String
  Private ReadOnly runInShell As Boolean
  Private toolIcon As Icon


End Class
