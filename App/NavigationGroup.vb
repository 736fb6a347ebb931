''' <summary>
''' A group of the main window. Made with pages, it is what the main area shows for one menu node:
''' a single page fills it, several pages get a tab each. In the designer (panelContainer) it
''' stacks side panels (AddPanels) from the top, a collapsed group page taking only its header.
''' </summary>
Public Class NavigationGroup
    Inherits Panel

    Private ReadOnly caption As String
    Private ReadOnly pages As PanelBase()
    Private ReadOnly stacked As New List(Of PanelBase)

    Public CanContentBeMoved As Boolean
    Public ButtonsSpacing As Integer
    Public CaptionButtonsVisible As Boolean

    Public Sub New()
        pages = New PanelBase() {}
    End Sub

    Public Sub New(ByVal pages As PanelBase())
        Me.New(Nothing, pages)
    End Sub

    Public Sub New(ByVal caption As String, ByVal pages As PanelBase())
        Me.caption = caption
        Me.pages = pages
        If pages.Length = 1 Then
            pages(0).Dock = DockStyle.Fill
            Controls.Add(pages(0))
        Else
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            For Each page As PanelBase In pages
                Dim tab As New TabPage(page.Caption)
                page.Dock = DockStyle.Fill
                tab.Controls.Add(page)
                tabs.TabPages.Add(tab)
            Next
            Controls.Add(tabs)
        End If
    End Sub

    ''' <summary>
    ''' The caption given, else the first page's.
    ''' </summary>
    Public Function GetCaption() As String
        If caption IsNot Nothing Then Return caption
        Return pages(0).Caption
    End Function

    Public Function GetPages() As PanelBase()
        Return pages
    End Function

    Public Sub AddPanels(ByVal panels As PanelBase())
        For Each panel As PanelBase In panels
            stacked.Add(panel)
            Controls.Add(panel)
        Next
        PerformLayout()
    End Sub

    ''' <summary>
    ''' Stacked panels: collapsed group pages keep their header height, the others share the rest.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        If stacked.Count = 0 Then Return
        Dim fixedHeight As Integer = 0
        Dim open As Integer = 0
        For Each panel As PanelBase In stacked
            Dim group As GroupPage = TryCast(panel, GroupPage)
            If group IsNot Nothing AndAlso group.Collapsed Then
                fixedHeight += group.CaptionHeight
            Else
                open += 1
            End If
        Next
        Dim share As Integer = If(open = 0, 0, (ClientSize.Height - fixedHeight) \ open)
        Dim y As Integer = 0
        For Each panel As PanelBase In stacked
            Dim group As GroupPage = TryCast(panel, GroupPage)
            Dim height As Integer = If(group IsNot Nothing AndAlso group.Collapsed, group.CaptionHeight, share)
            panel.SetBounds(0, y, ClientSize.Width, height)
            y += height
        Next
    End Sub
End Class
