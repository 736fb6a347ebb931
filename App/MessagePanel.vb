Imports System.Xml.Linq

''' <summary>
''' The main window's "System Messages": the notice board's notices, newest last, each a line
''' with its title (the text, when not expanded, in its tooltip) and, for a notice with an action,
''' a link that runs it. Notices arrive on any thread; they are written into the panel while the
''' window shows (WriteMessage) and cleared from it when it hides. Clicking a message raises
''' MessageClicked. The messages are kept between runs in a file (SaveMessages, LoadMessages).
''' </summary>
Public Class MessagePanel
    Inherits PanelBase
    Implements INoticeDispatcher

    ''' <summary>
    ''' Carries no information about which message was clicked, and is raised for clicks on any
    ''' title label or on the list's empty area.
    ''' </summary>
    Public Event MessageClicked As EventHandler

    ''' <summary>
    ''' These public fields are read only while entries are built, so a change shows at the next
    ''' WriteMessage.
    ''' </summary>
    Public ContentBackgroundColor As Color
    Public HasShadow As Boolean
    Public ShadeDepth As Double
    Public ShowTime As Boolean
    Public ShowDate As Boolean
    Public IsExpanded As Boolean
    Public ScrollToNewest As Boolean
    ''' <summary>
    ''' Sets the height of a title label when not expanded, and of every action link line.
    ''' </summary>
    Public TagHeightWhenUnexpanded As Integer = 15

    ''' <summary>
    ''' Show and Remove can run on any thread, so every access to this list is done under SyncLock
    ''' on it.
    ''' </summary>
    Private ReadOnly messages As New List(Of ActionNotice)
    Private ReadOnly list As FlowLayoutPanel
    Private ReadOnly tips As New ToolTip()
    ''' <summary>
    ''' Set by WriteMessage and cleared by ClearAllMessages, it decides whether an arriving notice
    ''' redraws the panel or is only stored.
    ''' </summary>
    Private written As Boolean

    Public Sub New()
        list = New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        list.SetBounds(1, header.Bottom + 1, Width - 2, Height - header.Bottom - 2)
        list.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(list)
        AddHandler list.Click, AddressOf MessageClick
    End Sub

    Public Overloads Sub Show(ByVal notice As ActionNotice) Implements INoticeDispatcher.Show
        SyncLock messages
            ' Keeps one message per key, so a repeated key replaces the old entry and moves it to
            ' the end; showing keys A, B and then A again leaves B, A.
            messages.RemoveAll(Function(m) m.Key = notice.Key)
            messages.Add(notice)
        End SyncLock
        RewriteIfShown()
    End Sub

    Public Sub Remove(ByVal key As String) Implements INoticeDispatcher.Remove
        SyncLock messages
            ' When nothing was removed, the method returns without a redraw, and leaving the
            ' SyncLock block releases the lock.
            If messages.RemoveAll(Function(m) m.Key = key) = 0 Then Return
        End SyncLock
        RewriteIfShown()
    End Sub

    Private Sub RewriteIfShown()
        ' BeginInvoke moves the redraw to the UI thread and needs a handle (see CreateHandles), so
        ' a notice arriving while the panel is hidden appears at the next WriteMessage.
        If written AndAlso IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf WriteMessage))
        End If
    End Sub

    ''' <summary>
    ''' Writes every message into the panel.
    ''' </summary>
    Public Sub WriteMessage()
        Dim current As ActionNotice()
        SyncLock messages
            ' Takes a copy so the lock is not held while controls are built.
            current = messages.ToArray()
        End SyncLock
        written = True
        list.SuspendLayout()
        ' Every entry is rebuilt on each write, not only the one that changed.
        ClearEntries()
        Dim last As Control = Nothing
        For Each notice As ActionNotice In current
            last = AddEntry(notice)
        Next
        list.ResumeLayout()
        If ScrollToNewest AndAlso last IsNot Nothing Then list.ScrollControlIntoView(last)
    End Sub

    Public Sub ClearAllMessages()
        written = False
        ClearEntries()
    End Sub

    Private Sub ClearEntries()
        ' Iterates over a copy because disposing a control removes it from Controls, which would
        ' change the collection during the loop.
        For Each entry As Control In list.Controls.Cast(Of Control)().ToArray()
            entry.Dispose()
        Next
        list.Controls.Clear()
    End Sub

    Private Function AddEntry(ByVal notice As ActionNotice) As Control
        ' Leaves room for the vertical scrollbar, so entries fit without horizontal scrolling.
        Dim width As Integer = list.ClientSize.Width - SystemInformation.VerticalScrollBarWidth
        Dim title As String = notice.Title
        If ShowDate Then title = notice.Time.ToShortDateString() & " " & title
        ' The date is prepended first and the time after it, so with both set the title reads
        ' time, date, title.
        If ShowTime Then title = notice.Time.ToShortTimeString() & " " & title
        Dim label As New Label With {.Text = title, .Width = width, .ForeColor = ForeColor, .Margin = New Padding(2, 1, 0, 0)}
        If notice.Severity = NoticeSeverity.Critical Then label.ForeColor = Color.DarkRed
        If IsExpanded Then
            label.Text = title & ": " & notice.Text
            ' Three times the preferred single-line height gives the title and text room to wrap.
            label.Height = label.PreferredHeight * 3
        Else
            label.Height = TagHeightWhenUnexpanded
            tips.SetToolTip(label, notice.Text)
        End If
        AddHandler label.Click, AddressOf MessageClick
        list.Controls.Add(label)
        ' Returns the last control added, which WriteMessage scrolls into view.
        If Not notice.HasAction Then Return label
        Dim link As New LinkLabel With {.Text = notice.LinkText, .Width = width, .Height = TagHeightWhenUnexpanded, .Margin = New Padding(10, 0, 0, 2)}
        ' The lambda captures this call's notice, so each link runs its own action.
        AddHandler link.LinkClicked, Sub(sender As Object, e As LinkLabelLinkClickedEventArgs) RunAction(notice)
        list.Controls.Add(link)
        Return link
    End Function

    Private Shared Sub RunAction(ByVal notice As ActionNotice)
        ' An exception thrown by the action is logged, so a failing action does not escape the
        ' click handler.
        Try
            notice.Invoke()
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    Private Sub MessageClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent MessageClicked(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Creates the window handles so notices can be posted before the window first shows.
    ''' </summary>
    Public Sub CreateHandles()
        ' Reading Handle forces the handle to be created, and the value itself is discarded.
        Dim created As IntPtr = Handle
        created = list.Handle
    End Sub

    ''' <summary>
    ''' Messages read back have no action; a live notice of the same key replaces its copy.
    ''' </summary>
    Public Sub LoadMessages(ByVal path As String)
        ' A missing file loads nothing, and the messages already held are kept.
        If Not File.Exists(path) Then Return
        Try
            For Each item As XElement In XDocument.Load(path).Root.Elements("Message")
                ' Goes through Show, so entries with the same key in the file collapse to the last
                ' one.
                Show(New ActionNotice(item.Attribute("Key").Value, _
                                      CType([Enum].Parse(GetType(NoticeSeverity), item.Attribute("Severity").Value), NoticeSeverity), _
                                      item.Attribute("Title").Value, item.Value, Nothing, _
                                      DateTime.Parse(item.Attribute("Time").Value, Globalization.CultureInfo.InvariantCulture)))
            Next
        Catch ex As Exception
            ' Any failure, such as malformed XML, a missing attribute or an unknown severity,
            ' stops the loading, while the messages read before it stay.
            ErrorLogger.LogError("Cannot read messages " & path & ". ", ex)
        End Try
    End Sub

    Public Sub SaveMessages(ByVal path As String)
        Dim root As New XElement("Messages")
        ' The XML is built under the lock and written to disk outside it.
        SyncLock messages
            For Each notice As ActionNotice In messages
                root.Add(New XElement("Message", _
                                      New XAttribute("Key", notice.Key), _
                                      New XAttribute("Severity", notice.Severity.ToString()), _
                                      New XAttribute("Title", notice.Title), _
                                      New XAttribute("Time", notice.Time.ToString("o", Globalization.CultureInfo.InvariantCulture)), _
                                      notice.Text))
            Next
        End SyncLock
        Try
            ' Creates the folder if needed, and any I/O failure is logged instead of thrown.
            Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            Dim document As New XDocument(root)
            document.Save(path)
        Catch ex As Exception
            ErrorLogger.LogError("Cannot write messages " & path & ". ", ex)
        End Try
    End Sub
End Class
