''' <summary>
''' A file or folder that the disk cleaner found: a row of its results list. Fixing it deletes the
''' file, or the folder with all it holds.
''' </summary>
Public Class ScanResult : Inherits EventArgs : Implements IScanListItem

    ''' <summary>
    ''' Each new finding starts ticked, so Fix applies to it unless IsSelected is set False first.
    ''' </summary>
    Private pSelected As Boolean = True
    ''' <summary>
    ''' Starts False; only the IsListed setter changes it, and nothing in this class reads it.
    ''' </summary>
    Private pListed As Boolean

    Public ReadOnly IsFile As Boolean
    Public ReadOnly Path As String
    ''' <summary>
    ''' Size is kept exactly as passed, while GetTags builds its size column from SizeBytes, so the
    ''' two can differ if a caller passes mismatched values.
    ''' </summary>
    Public ReadOnly Size As String
    Public ReadOnly SizeBytes As Long
    Public ReadOnly Description As String
    Public ReadOnly LastAccess As String

    Public Sub New(ByVal isFile As Boolean, ByVal path As String, ByVal size As String, ByVal sizeBytes As Long, ByVal description As String, ByVal lastAccess As String)
        Me.IsFile = isFile
        Me.Path = path
        Me.Size = size
        Me.SizeBytes = sizeBytes
        Me.Description = description
        Me.LastAccess = lastAccess
    End Sub

    Public Property IsSelected() As Boolean Implements IScanListItem.IsSelected
        Get
            Return pSelected
        End Get
        Set(ByVal value As Boolean)
            pSelected = value
        End Set
    End Property

    Public Property IsListed() As Boolean Implements IScanListItem.IsListed
        Get
            Return pListed
        End Get
        Set(ByVal value As Boolean)
            pListed = value
        End Set
    End Property

    Public ReadOnly Property DisplayName() As String Implements IScanListItem.DisplayName
        Get
            Return Path
        End Get
    End Property

    Public ReadOnly Property Menu() As ContextMenu Implements IScanListItem.Menu
        Get
            ' Each read builds a new menu whose single item calls this result's OpenFolder.
            Return New ContextMenu(New MenuItem() {New MenuItem("Open Folder", AddressOf OpenFolder)})
        End Get
    End Property

    Public Function GetFixText(ByVal items() As IScanListItem) As String Implements IScanListItem.GetFixText
        ' The localized word (id 1106) is followed by the count of items passed in; for example,
        ' if the word is "Delete", three items give "Delete (3)".
        Return String.Format(Localizer.GetString(1106, "Delete") & " ({0})", items.Length)
    End Function

    Public Sub Fix() Implements IScanListItem.Fix
        ' IsFile picks the call, and True deletes the folder with its contents; errors from either
        ' call, such as a locked file, reach the caller of Fix.
        If IsFile Then
            File.Delete(Path)
        Else
            Directory.Delete(Path, True)
        End If
    End Sub

    ''' <summary>
    ''' Tag order is path, size in megabytes, description, last access.
    ''' </summary>
    Public Function GetTags() As String() Implements IScanListItem.GetTags
        Return New String() {Path, ScanSettings.FormatMegabytes(SizeBytes) & " MB", Description, LastAccess}
    End Function

    ''' <summary>
    ''' The four headers match GetTags' four values in order, so a change to one needs the same
    ''' change to the other.
    ''' </summary>
    Public Function Columns() As ColumnHeader() Implements IScanListItem.Columns
        Dim ch1 As New ColumnHeader() With {.Text = Localizer.GetString(1118, "Name"), .Width = 370}
        Dim ch2 As New ColumnHeader() With {.Text = "Size", .Width = 80, .TextAlign = HorizontalAlignment.Right}
        Dim ch3 As New ColumnHeader() With {.Text = Localizer.GetString(1120, "Type"), .Width = 150}
        Dim ch4 As New ColumnHeader() With {.Text = "Last Access", .Width = 130}
        Return New ColumnHeader() {ch1, ch2, ch3, ch4}
    End Function

    Private Sub OpenFolder(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The quotes keep a path with spaces as one argument to /select; failures are logged
            ' rather than thrown, since this runs from a menu click.
            Process.Start("explorer.exe", "/select,""" & Path & """")
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

End Class
