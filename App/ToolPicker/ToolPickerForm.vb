Imports __n6b86b273ff34fce19d6b804e
Imports __n19581e27de7ced00ff1ce50b
Imports DevExpress.XtraEditors

Namespace ToolPicker
    Partial Public Class ToolPickerForm
        Inherits FormBase

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not Nms Is Nothing Then
                Nms.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.Nmz = New System.Windows.Forms.ListView()
            Me.NmW = New System.Windows.Forms.Label()
            Me.NmN = New System.Windows.Forms.Label()
            Me.Nmf = New DevExpress.XtraEditors.MemoEdit()
            Me.NmG = New DevExpress.XtraEditors.SimpleButton()
            CType(Me.Nmf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'Nmz
            '
            Me.Nmz.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Nmz.FullRowSelect = True
            Me.Nmz.GridLines = True
            Me.Nmz.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
            Me.Nmz.HideSelection = False
            Me.Nmz.Location = New System.Drawing.Point(2, 28)
            Me.Nmz.Name = Resources.ь()
            Me.Nmz.Size = New System.Drawing.Size(562, 297)
            Me.Nmz.TabIndex = 0
            Me.Nmz.UseCompatibleStateImageBehavior = False
            Me.Nmz.View = System.Windows.Forms.View.Details
            AddHandler Me.Nmz.SelectedIndexChanged, New System.EventHandler(AddressOf Me.ToolList_SelectedIndexChanged)
            '
            'NmW
            '
            Me.NmW.AutoSize = True
            Me.NmW.Location = New System.Drawing.Point(12, 9)
            Me.NmW.Name = Resources.af()
            Me.NmW.Size = New System.Drawing.Size(55, 13)
            Me.NmW.TabIndex = 3
            Me.NmW.Text = Resources.э()
            '
            'NmN
            '
            Me.NmN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.NmN.AutoSize = True
            Me.NmN.Location = New System.Drawing.Point(12, 338)
            Me.NmN.Name = Resources.ah()
            Me.NmN.Size = New System.Drawing.Size(60, 13)
            Me.NmN.TabIndex = 4
            Me.NmN.Text = Resources.ю()
            '
            'Nmf
            '
            Me.Nmf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Nmf.Location = New System.Drawing.Point(2, 354)
            Me.Nmf.Name = Resources.я()
            Me.Nmf.Properties.ReadOnly = True
            Me.Nmf.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
            Me.Nmf.Size = New System.Drawing.Size(562, 93)
            Me.Nmf.TabIndex = 5
            '
            'NmG
            '
            Me.NmG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.NmG.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.NmG.Location = New System.Drawing.Point(467, 461)
            Me.NmG.Name = Resources.cv()
            Me.NmG.Size = New System.Drawing.Size(93, 23)
            Me.NmG.TabIndex = 6
            Me.NmG.Text = Resources.cw()
            AddHandler Me.NmG.Click, New System.EventHandler(AddressOf Me.CloseButton_Click)
            '
            'ToolPickerForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.CancelButton = Me.NmG
            Me.ClientSize = New System.Drawing.Size(567, 492)
            Me.Controls.Add(Me.NmG)
            Me.Controls.Add(Me.Nmf)
            Me.Controls.Add(Me.NmN)
            Me.Controls.Add(Me.NmW)
            Me.Controls.Add(Me.Nmz)
            Me.MinimizeBox = False
            Me.Name = Resources.ё()
            Me.ShowInTaskbar = False
            Me.Text = Resources.ђ()
            CType(Me.Nmf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Public Sub New(ByVal observer As ListingSource)
            InitializeComponent()
            Nmu = observer
            wr()
        End Sub

        Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

        Private Sub ToolList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Only the first selected item is shown, and its Tag must be a String. An empty
            ' selection leaves the previous text in place.
            If Nmz.SelectedItems.Count > 0 Then Nmf.Text = DirectCast(Nmz.SelectedItems(0).Tag, String)
        End Sub

        ''' <summary>
        ''' Returns the name at the position of the first matching id, or Nothing if no id matches.
        ''' </summary>
        Private Shared Function wb(ByVal code As Integer) As String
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
        Private Shared codeIds() As Integer = New Integer() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 190, 190, 191, 192, 193, 194, 195, 196, 197, 198, 199, 200, 201, 202, 203, 204, 205, 206, 207, 208, 209, 220, 221, 222, 223, 224, 225, 226, 227, 228, 230, 231, 240, 250}

    End Class
End Namespace
