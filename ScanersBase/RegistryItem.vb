Public Class RegistryItem : Inherits EventArgs : Implements IScanListItem, IRegistryFinding

    Private pName As String
    Public Marked As Boolean
    Private pLocation As String
    Private pProject As String
    Private pType As String
    Private pFolder As String
    Private pPath As String

    ''' <summary>
    ''' Items start checked and with pSupported True.
    ''' </summary>
    Private pChecked As Boolean = True
    Private pSupported As Boolean = True


    ''' <summary>
    ''' Argument order is location, project, path, folder, name, type; nothing is checked.
    ''' </summary>
    Public Sub New(ByVal A_0 As String, ByVal A_1 As String, ByVal A_2 As String, ByVal A_3 As String, ByVal A_4 As String, ByVal A_5 As String)

        pLocation = A_0
        pProject = A_1
        pPath = A_2
        pFolder = A_3
        pName = A_4
        pType = A_5

    End Sub


#Region "Property"

    Public ReadOnly Property Root() As String
        Get
            Return pLocation
        End Get
    End Property

    Public ReadOnly Property Parent() As String
        Get
            Return pProject
        End Get
    End Property

    Public ReadOnly Property Columns() As String
        Get
            Return pPath
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IRegistryFinding.Name
        Get
            Return ""
        End Get
    End Property

    Public Sub Open() Implements IScanListItem.Validate

        KeyValidator.DeleteFinding(pLocation, pProject, pPath, pType)

        ' Each call adds a 50 ms pause, so validating 20 items takes at least one second.
        Threading.Thread.Sleep(50)

    End Sub

    Public Property Menu() As Boolean Implements IScanListItem.IsSelected, IRegistryFinding.Checked
        Get
            Return pChecked
        End Get
        Set(ByVal value As Boolean)
            pChecked = value
        End Set
    End Property

    Public ReadOnly Property IsSelected() As String
        Get
            ' Parts "A", "B", "C", "D" give "A\B\C\D". An empty part leaves a doubled backslash.
            ' This string is the key, the display name and the first tag.
            Return pLocation & "\" & pProject & "\" & pPath & "\" & pFolder
        End Get
    End Property

    Private Function GetKey() As String Implements IRegistryFinding.GetKey
        Return IsSelected
    End Function

    Public ReadOnly Property GetDisplayPath() As String Implements IScanListItem.DisplayName
        Get
            Return IsSelected
        End Get
    End Property

    Public ReadOnly Property Validate() As ContextMenu Implements IScanListItem.Menu
        Get
            ' A new menu is built on every read.
            Dim mi As New MenuItem(Localizator.SG.Get(1143, "Open in Regedit"), AddressOf OpenInRegedit)

            Return New ContextMenu(New MenuItem() {mi})
        End Get
    End Property

    Public Function GetKeyFor(ByVal A_0() As IScanListItem) As String Implements IScanListItem.GetKeyFor

        ' Counts the array passed in: three items give "Delete (3)".
        Return String.Format(Localizator.SG.Get(1106, "Delete") & " ({0})", A_0.Length)

    End Function

    Public Property Visible() As Boolean Implements IScanListItem.IsExpanded
        Get
            Return pSupported
        End Get
        Set(ByVal value As Boolean)
            pSupported = value
        End Set
    End Property

    Public Function GetTags() As String() Implements IScanListItem.GetTags

        ' Tag order is full key, name, root.
        Return New String() {IsSelected, pName, Root}

    End Function

    Public Function DisplayName() As ColumnHeader() Implements IScanListItem.Columns

        Dim ch1 As New ColumnHeader() With {.Text = Localizator.SG.Get(1118, "Name"), .Width = 370}
        Dim ch2 As New ColumnHeader() With {.Text = Localizator.SG.Get(1120, "Type"), .Width = 150, .TextAlign = HorizontalAlignment.Center}
        Dim ch3 As New ColumnHeader() With {.Text = Localizator.SG.Get(1147, "Location"), .Width = 170}

        Return New ColumnHeader() {ch1, ch2, ch3}

    End Function

    Private Sub OpenInRegedit(ByVal A_0 As Object, ByVal A_1 As EventArgs)

        Try

            ' Opens at location\project with the path passed separately; the folder is not used.
            ' Errors are only logged.
            Dim key As String = pLocation & "\" & pProject
            RegeditLauncher.OpenAt(key, pPath)

        Catch ex As Exception
            ErrorLogger.c(ex)
        End Try

    End Sub

#End Region


End Class
