''' <summary>
''' Represents one registry finding in a scan list, holding the hive, key path, value name, data,
''' category and kind given at construction and exposing them through the list-item and finding
''' interfaces. The display name, the key string and the first tag all come from FullKey, which
''' joins hive, key path, value name and data with backslashes. Fix passes hive, key path, value
''' name and kind to KeyValidator.DeleteFinding and then pauses briefly. The context menu's single
''' entry opens the key in the registry editor through RegeditLauncher. Selection and listing are
''' plain mutable flags read and written through IsSelected and IsListed.
''' </summary>
Public Class RegistryItem : Inherits EventArgs : Implements IScanListItem, IRegistryFinding

    Private pCategory As String
    Public Marked As Boolean
    Private pHive As String
    Private pKeyPath As String
    Private pKind As String
    Private pData As String
    Private pValueName As String

    ''' <summary>
    ''' Items start checked and with pListed True.
    ''' </summary>
    Private pChecked As Boolean = True
    Private pListed As Boolean = True


    ''' <summary>
    ''' Argument order is hive, key path, value name, data, category, kind; nothing is checked.
    ''' </summary>
    Public Sub New(ByVal hive As String, ByVal keyPath As String, ByVal valueName As String, ByVal data As String, ByVal category As String, ByVal kind As String)

        pHive = hive
        pKeyPath = keyPath
        pValueName = valueName
        pData = data
        pCategory = category
        pKind = kind

    End Sub


#Region "Property"

    Public ReadOnly Property Root() As String
        Get
            Return pHive
        End Get
    End Property

    Public ReadOnly Property KeyPath() As String
        Get
            Return pKeyPath
        End Get
    End Property

    Public ReadOnly Property ValueName() As String
        Get
            Return pValueName
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IRegistryFinding.Name
        Get
            Return ""
        End Get
    End Property

    Public Sub Fix() Implements IScanListItem.Fix

        ' The deletion is identified by hive, key path, value name and kind, so the data and
        ' category do not take part in choosing what is removed.
        KeyValidator.DeleteFinding(pHive, pKeyPath, pValueName, pKind)

        ' Each fix blocks the calling thread for 50 ms, so fixing a batch one item after another
        ' on a single thread takes at least 50 ms per item.
        Threading.Thread.Sleep(50)

    End Sub

    ''' <summary>
    ''' One field backs both the list selection and IRegistryFinding.Checked, so setting either view
    ''' changes the other.
    ''' </summary>
    Public Property IsSelected() As Boolean Implements IScanListItem.IsSelected, IRegistryFinding.Checked
        Get
            Return pChecked
        End Get
        Set(ByVal value As Boolean)
            pChecked = value
        End Set
    End Property

    ''' <summary>
    ''' Example: hive "HKCU", path "Software\X", value "Run" and data "a.exe" give
    ''' "HKCU\Software\X\Run\a.exe"; an empty value name leaves two adjacent backslashes.
    ''' </summary>
    Public ReadOnly Property FullKey() As String
        Get
            Return pHive & "\" & pKeyPath & "\" & pValueName & "\" & pData
        End Get
    End Property

    Private Function GetKey() As String Implements IRegistryFinding.GetKey
        Return FullKey
    End Function

    Public ReadOnly Property DisplayName() As String Implements IScanListItem.DisplayName
        Get
            Return FullKey
        End Get
    End Property

    Public ReadOnly Property Menu() As ContextMenu Implements IScanListItem.Menu
        Get
            ' A new menu item and menu are built on every read of Menu, each wired to
            ' OpenInRegedit for this item.
            Dim mi As New MenuItem(Localizer.GetString(1143, "Open in Regedit"), AddressOf OpenInRegedit)

            Return New ContextMenu(New MenuItem() {mi})
        End Get
    End Property

    Public Function GetFixText(ByVal items() As IScanListItem) As String Implements IScanListItem.GetFixText

        ' The count comes from the array passed in, not from this item; three items give "Delete
        ' (3)" with the fallback text.
        Return String.Format(Localizer.GetString(1106, "Delete") & " ({0})", items.Length)

    End Function

    Public Property IsListed() As Boolean Implements IScanListItem.IsListed
        Get
            Return pListed
        End Get
        Set(ByVal value As Boolean)
            pListed = value
        End Set
    End Property

    Public Function GetTags() As String() Implements IScanListItem.GetTags

        ' Tags are in the order full key, category, hive; the kind is not among them.
        Return New String() {FullKey, pCategory, Root}

    End Function

    Public Function Columns() As ColumnHeader() Implements IScanListItem.Columns

        ' The three column widths are fixed pixel values, and only the type column is centred.
        Dim ch1 As New ColumnHeader() With {.Text = Localizer.GetString(1118, "Name"), .Width = 370}
        Dim ch2 As New ColumnHeader() With {.Text = Localizer.GetString(1120, "Type"), .Width = 150, .TextAlign = HorizontalAlignment.Center}
        Dim ch3 As New ColumnHeader() With {.Text = Localizer.GetString(1147, "Location"), .Width = 170}

        Return New ColumnHeader() {ch1, ch2, ch3}

    End Function

    Private Sub OpenInRegedit(ByVal sender As Object, ByVal e As EventArgs)

        Try

            ' Opens at hive\key path with the value name passed separately; the data is not used.
            ' Errors are only logged.
            Dim key As String = pHive & "\" & pKeyPath
            RegeditLauncher.OpenAt(key, pValueName)

        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try

    End Sub

#End Region


End Class
