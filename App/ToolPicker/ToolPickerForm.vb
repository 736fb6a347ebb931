Imports __n6b86b273ff34fce19d6b804e
Imports __n19581e27de7ced00ff1ce50b
Imports DevExpress.XtraEditors

Namespace ToolPicker
    Partial Public Class ToolPickerForm
        Inherits FormBase

        ''' <summary>
        ''' Runs only on explicit disposal to release the designer components; MyBase.Dispose is
        ''' called in every case so the form's own resources are freed too.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.toolList = New System.Windows.Forms.ListView()
            Me.toolsLabel = New System.Windows.Forms.Label()
            Me.descriptionLabel = New System.Windows.Forms.Label()
            Me.descriptionMemo = New DevExpress.XtraEditors.MemoEdit()
            Me.closeButton = New DevExpress.XtraEditors.SimpleButton()
            CType(Me.descriptionMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'toolList
            '
            Me.toolList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.toolList.FullRowSelect = True
            Me.toolList.GridLines = True
            Me.toolList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
            Me.toolList.HideSelection = False
            Me.toolList.Location = New System.Drawing.Point(2, 28)
            Me.toolList.Name = Resources.ь()
            Me.toolList.Size = New System.Drawing.Size(562, 297)
            Me.toolList.TabIndex = 0
            Me.toolList.UseCompatibleStateImageBehavior = False
            Me.toolList.View = System.Windows.Forms.View.Details
            AddHandler Me.toolList.SelectedIndexChanged, New System.EventHandler(AddressOf Me.ToolList_SelectedIndexChanged)
            '
            'toolsLabel
            '
            Me.toolsLabel.AutoSize = True
            Me.toolsLabel.Location = New System.Drawing.Point(12, 9)
            Me.toolsLabel.Name = Resources.af()
            Me.toolsLabel.Size = New System.Drawing.Size(55, 13)
            Me.toolsLabel.TabIndex = 3
            Me.toolsLabel.Text = Resources.э()
            '
            'descriptionLabel
            '
            Me.descriptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.descriptionLabel.AutoSize = True
            Me.descriptionLabel.Location = New System.Drawing.Point(12, 338)
            Me.descriptionLabel.Name = Resources.ah()
            Me.descriptionLabel.Size = New System.Drawing.Size(60, 13)
            Me.descriptionLabel.TabIndex = 4
            Me.descriptionLabel.Text = Resources.ю()
            '
            'descriptionMemo
            '
            Me.descriptionMemo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.descriptionMemo.Location = New System.Drawing.Point(2, 354)
            Me.descriptionMemo.Name = Resources.я()
            Me.descriptionMemo.Properties.ReadOnly = True
            Me.descriptionMemo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
            Me.descriptionMemo.Size = New System.Drawing.Size(562, 93)
            Me.descriptionMemo.TabIndex = 5
            '
            'closeButton
            '
            Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.closeButton.Location = New System.Drawing.Point(467, 461)
            Me.closeButton.Name = Resources.cv()
            Me.closeButton.Size = New System.Drawing.Size(93, 23)
            Me.closeButton.TabIndex = 6
            Me.closeButton.Text = Resources.cw()
            AddHandler Me.closeButton.Click, New System.EventHandler(AddressOf Me.CloseButton_Click)
            '
            'ToolPickerForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.CancelButton = Me.closeButton
            Me.ClientSize = New System.Drawing.Size(567, 492)
            Me.Controls.Add(Me.closeButton)
            Me.Controls.Add(Me.descriptionMemo)
            Me.Controls.Add(Me.descriptionLabel)
            Me.Controls.Add(Me.toolsLabel)
            Me.Controls.Add(Me.toolList)
            Me.MinimizeBox = False
            Me.Name = Resources.ё()
            Me.ShowInTaskbar = False
            Me.Text = Resources.ђ()
            CType(Me.descriptionMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        ''' <summary>
        ''' InitializeComponent must come first so the controls exist before the listing source is
        ''' stored and wr runs.
        ''' </summary>
        Public Sub New(ByVal observer As ListingSource)
            InitializeComponent()
            listingSource = observer
            wr()
        End Sub

        Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

        Private Sub ToolList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Only the first selected item is shown, and its Tag must be a String. An empty
            ' selection leaves the previous text in place.
            If toolList.SelectedItems.Count > 0 Then descriptionMemo.Text = DirectCast(toolList.SelectedItems(0).Tag, String)
        End Sub

        ''' <summary>
        ''' Returns the name at the position of the first matching id, or Nothing if no id matches.
        ''' </summary>
        Private Shared Function GetCodeName(ByVal code As Integer) As String
            ' index counts positions in codeIds so a match can read the name at the same position;
            ' code 191 sits at position 15, so the result is codeNames(15), which throws if
            ' codeNames has fewer than 16 lines.
            Dim index As Integer = 0
            For Each id As Integer In codeIds
                If id = code Then Return codeNames(index)
                index += 1
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Split on line feeds only. The lines must line up with codeIds by position.
        ''' </summary>
        Private Shared codeNames() As String = Resources.ч().Split(New Char() {ControlChars.Lf})
        ''' <summary>
        ''' Holds 47 ids with 190 twice; GetCodeName stops at the first match, so code 190 always
        ''' maps to codeNames(13).
        ''' </summary>
        Private Shared codeIds() As Integer = New Integer() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 190, 190, 191, 192, 193, 194, 195, 196, 197, 198, 199, 200, 201, 202, 203, 204, 205, 206, 207, 208, 209, 220, 221, 222, 223, 224, 225, 226, 227, 228, 230, 231, 240, 250}

    End Class
End Namespace
