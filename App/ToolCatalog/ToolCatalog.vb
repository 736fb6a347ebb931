' Builds a sorted list of tools from files in the system directory, keeping only those whose file
' exists. LoadEntries calls CreateEntry once for each of twenty fixed catalog slots. Each existing
' file becomes a ToolEntry with an icon, and each missing one becomes Nothing.
' RemoveMissingAndSort then drops the Nothing slots and orders the rest with ToolNameComparer.
' Launch starts either the tool's own path or the program named by Resources.jt, passing the
' stored arguments.
Imports System.Globalization
Imports System.IO
Imports __n6b86b273ff34fce19d6b804e
Imports __n7902699be42c8a8e46fbbb45
Imports Resources = ToolPicker.ToolPickerForm.Resources

Namespace ToolCatalog
    Partial Friend Class ToolEntry
        Inherits EntryBase
        Implements IToolEntry

        ''' <summary>
        ''' Stores the values as given. The icon is not set here and stays Nothing unless
        ''' CreateEntry assigns it.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal description As String, ByVal path As String, ByVal arguments As String, ByVal useLauncher As Boolean)
            Me.toolName = name
            Me.toolDescription = description
            Me.toolPath = path
            Me.toolArguments = arguments
            Me.useLauncher = useLauncher
        End Sub

        Public Shadows ReadOnly Property Name() As String Implements IToolEntry.Name
            Get
                Return toolName
            End Get
        End Property

        Public Sub Launch() Implements IToolEntry.Launch
            Try
                ' useLauncher chooses between running the tool file itself and running the program
                ' from Resources.jt with the same arguments. In the second case toolPath is not
                ' used.
                If Not useLauncher Then
                    System.Diagnostics.Process.Start(toolPath, toolArguments)
                Else
                    System.Diagnostics.Process.Start(Resources.jt(), toolArguments)
                End If
            Catch ex As Exception
                ' Any failure to start, such as Process.Start throwing on a missing file, goes to
                ' ErrorLogger.WH and is not rethrown, so callers of Launch see no exception.
                ErrorLogger.WH(ex)
            End Try
        End Sub

        Public Shadows ReadOnly Property Description() As String Implements IToolEntry.Description
            Get
                Return toolDescription
            End Get
        End Property

        Public Shadows ReadOnly Property Icon() As System.Drawing.Icon Implements IToolEntry.Icon
            Get
                Return toolIcon
            End Get
        End Property

        Public Shared Function LoadEntries() As IToolEntry()
            Dim systemDirectory As String = Environment.SystemDirectory
            ' The list starts with 20 Nothing slots so that indexed assignment works. A List
            ' indexer cannot add items, so an empty list would throw on entries(0).
            Dim entries As New List(Of IToolEntry)(New IToolEntry(19) {})
            ' Arguments go in the order path, name, arguments, description, launcher flag.
            ' Resources.aq fills several argument and description slots that take no specific
            ' value.
            entries(0) = CreateEntry(systemDirectory + Resources.hj(), Resources.bl(), Resources.aq(), Resources.hk(), False)
            entries(1) = CreateEntry(systemDirectory + Resources.hl(), Resources.hm(), Resources.aq(), Resources.hn(), False)
            entries(2) = CreateEntry(systemDirectory + Resources.ho(), Resources.hp(), Resources.aq(), Resources.hq(), False)
            entries(3) = CreateEntry(systemDirectory + Resources.hr(), Resources.hs(), Resources.ht(), Resources.aq(), True)
            entries(4) = CreateEntry(systemDirectory + Resources.hu(), Resources.hv(), Resources.hw(), Resources.aq(), True)
            entries(5) = CreateEntry(systemDirectory + Resources.hx(), Resources.hy(), Resources.aq(), Resources.hz(), False)
            entries(6) = CreateEntry(systemDirectory + Resources.ia(), Resources.ib(), Resources.ic(), Resources.aq(), True)
            entries(7) = CreateEntry(systemDirectory + Resources.id(), Resources.ie(), Resources.aq(), Resources.ig(), False)
            entries(8) = CreateEntry(systemDirectory + Resources.ih(), Resources.ii(), Resources.ij(), Resources.ik(), True)
            entries(9) = CreateEntry(systemDirectory + Resources.il(), Resources.im(), Resources.io(), Resources.aq(), True)
            entries(10) = CreateEntry(systemDirectory + Resources.ip(), Resources.iq(), Resources.ir(), Resources.aq(), True)
            entries(11) = CreateEntry(systemDirectory + Resources.it(), Resources.iu(), Resources.iv(), Resources.aq(), True)
            entries(12) = CreateEntry(systemDirectory + Resources.iw(), Resources.ix(), Resources.aq(), Resources.aq(), True)
            entries(13) = CreateEntry(systemDirectory + Resources.iy(), Resources.iz(), Resources.aq(), Resources.ja(), False)
            entries(14) = CreateEntry(systemDirectory + Resources.jb(), Resources.jc(), Resources.aq(), Resources.jd(), False)
            entries(15) = CreateEntry(systemDirectory + Resources.je(), Resources.jf(), Resources.aq(), Resources.jg(), False)
            entries(16) = CreateEntry(systemDirectory + Resources.jh(), Resources.ji(), Resources.aq(), Resources.jj(), False)
            entries(17) = CreateEntry(systemDirectory + Resources.jk(), Resources.jl(), Resources.aq(), Resources.jm(), False)
            entries(18) = CreateEntry(systemDirectory + Resources.jn(), Resources.jo(), Resources.aq(), Resources.jp(), False)
            entries(19) = CreateEntry(systemDirectory + Resources.jq(), Resources.jr(), Resources.aq(), Resources.js(), False)
            Dim result As New List(Of IToolEntry)(entries)
            ' Slots whose file was missing are still Nothing at this point and are removed here.
            RemoveMissingAndSort(result)
            Return result.ToArray()
        End Function

        ''' <summary>
        ''' Returns Nothing when no file exists at path, which LoadEntries uses to mark a slot for
        ''' removal. Otherwise it builds the entry and attaches the icon from s.zs6.
        ''' </summary>
        Private Shared Function CreateEntry(ByVal path As String, ByVal name As String, ByVal arguments As String, ByVal description As String, ByVal useLauncher As Boolean) As IToolEntry
            If File.Exists(path) Then
                Dim entry As New ToolEntry(name, description, path, arguments, useLauncher)
                entry.toolIcon = s.zs6(path, s.Gms.Nmz, Nothing)
                Return entry
            End If
            Return Nothing
        End Function

        Private Shared Sub RemoveMissingAndSort(ByVal entries As List(Of IToolEntry))
            Dim index As Integer = 0
            ' index only advances when nothing is removed, so runs of Nothing are all caught. For
            ' example, [A, Nothing, Nothing, B] loses the item at index 1 twice, leaving [A, B].
            While index < entries.Count
                If entries(index) Is Nothing Then
                    entries.RemoveAt(index)
                Else
                    index += 1
                End If
            End While
            ' Sorting after removal keeps Nothing away from the comparer, whose .Name access would
            ' otherwise throw.
            entries.Sort(New ToolNameComparer)
        End Sub
    End Class

    Friend Class ToolNameComparer
        Implements System.Collections.Generic.IComparer(Of IToolEntry)
        Public Function Compare( _
            ByVal x As IToolEntry, _
            ByVal y As IToolEntry) As Integer Implements System.Collections.Generic.IComparer(Of IToolEntry).Compare
            ' A culture-aware, case-insensitive comparer is created on each call, so the order
            ' follows CurrentCulture at sort time. Every entry must derive from EntryBase, or the
            ' cast throws InvalidCastException.
            Return StringComparer.Create(CultureInfo.CurrentCulture, True).Compare(CType(x, EntryBase).Name, CType(y, EntryBase).Name)
        End Function
    End Class
End Namespace
