''' <summary>
''' The Help page of the About group: what the program does and where each job is found.
''' </summary>
Public Class HelpPage
    Inherits PanelBase

    Private ReadOnly helpText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, _
                                                    .BorderStyle = BorderStyle.None}

    Public Sub New()
        ' Removes the mnemonic ampersand from the localized menu text, so "&Help" becomes "Help".
        Caption = Localizer.GetString(104, "&Help").Replace("&", "")
        CaptionText = Caption
        Icon = EmbeddedResources.LoadIcon("big_icos.help.ico")
        ' Takes the panel's back color, so the read-only box reads as the page's own text.
        helpText.BackColor = BackColor
        ' Keeps a 12-pixel margin on every side below the header, and the anchors keep that margin
        ' as the page resizes.
        helpText.SetBounds(12, header.Bottom + 12, Width - 24, Height - header.Bottom - 24)
        helpText.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' The lines are joined with Environment.NewLine so the multiline box breaks them, and each
        ' empty string becomes a blank line between paragraphs.
        helpText.Text = String.Join(Environment.NewLine, New String() { _
            Project.ProductName & " watches your hard drives from the tray: their S.M.A.R.T. health, temperature, performance and activity.", _
            "", _
            "General Status shows every drive at a glance; each drive has its own page below it in the menu.", _
            "Options: start on logon, activity in the tray, how often the drives are checked, the alerts and their limits, the temperature scale.", _
            "Tools: Disk Cleaner, Disk Defragmenter, Registry Cleaner, Registry Defragmenter and the Windows Disk Tools (double-click one to run it).", _
            "Language (menu): the language of the program's texts; it applies after a restart.", _
            "", _
            "Closing the window keeps the program in the tray; the tray icon's menu shows or hides the window, turns monitoring off and on, and exits.", _
            "The Home Page link in the status bar opens " & Project.HomePageUrl})
        Controls.Add(helpText)
    End Sub
End Class
