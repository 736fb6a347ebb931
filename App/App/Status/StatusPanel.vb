' Drive status panel that mirrors counters held in AppState.HistoryLog. The constructor sets the
' condition panel's background and hands OnActivityChanged to HistoryLog.qX, and that handler
' passes HistoryLog.qz into activityGraph. RefreshInfo, the IDriveView entry point, copies error
' and sector counts into labels and passes a value to pbDriveCondition.Wp.
' pbDriveCondition_ValueChanged then turns that control's W7 value into one of five texts.
Imports DiskReport
Imports App.Options
Imports c

Namespace App.Status
    Partial Public Class StatusPanel
        Implements __n2c624232cdd221771294dfbb.IDriveView

        Public Sub New()
            InitializeComponent()
            ' ImageLayout.None draws the image at its own size from the top-left corner, with no
            ' stretching or tiling.
            pnlDriveCondition.BackgroundImageLayout = ImageLayout.None
            pnlDriveCondition.BackgroundImage = ResourceLoader.aN(Labels.һ())
            MyBase.Q(ResourceLoader.ab(Labels.Ә()))
            xG3 = False


            AppState.HistoryLog.qX(New EventHandler(AddressOf OnActivityChanged))

        End Sub

        Private Sub OnActivityChanged(ByVal sender As Object, ByVal e As EventArgs)
            activityGraph.Wp(CInt(AppState.HistoryLog.qz()))
        End Sub


        Private Sub pbDriveCondition_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Bands run from the lowest upward, so the first match wins: for example, a W7 value
            ' of 45 fails the 20 and 30 tests and selects Labels.Ϊ(), while 80 or more falls
            ' through to Labels.ά().
            If (pbDriveCondition.W7() < 20) Then
                pbDriveCondition.Text = Labels.Ψ()
            ElseIf (pbDriveCondition.W7() < 30) Then
                pbDriveCondition.Text = Labels.Ω()
            ElseIf (pbDriveCondition.W7() < 50) Then
                pbDriveCondition.Text = Labels.Ϊ()
            ElseIf (pbDriveCondition.W7() < 80) Then
                pbDriveCondition.Text = Labels.Ϋ()
            Else
                pbDriveCondition.Text = Labels.ά()
            End If
        End Sub
        Public Sub RefreshInfo() Implements __n2c624232cdd221771294dfbb.IDriveView.RefreshInfo
            If (AppState.HistoryLog.kb8 > 0) Then
                ' The suffix picks its word by count: kb8 = 1 gives Labels.Ζ(), and 2 or more
                ' gives Labels.ҳ().
                lblInitErrorsCnt.Yb(AppState.HistoryLog.kb8 & Labels.Ҳ() & (If(AppState.HistoryLog.kb8 > 1, Labels.ҳ(), Labels.Ζ())))
            Else
                lblInitErrorsCnt.Yb(Labels.Ҹ())
            End If

            If (AppState.HistoryLog.kbd > 0) Then
                lblExecutedErrrorsCount.Yb(AppState.HistoryLog.kbd & Labels.Ҳ() & (If(AppState.HistoryLog.kbd > 1, Labels.ҳ(), Labels.Ζ())))
            Else
                lblExecutedErrrorsCount.Yb(Labels.Ҹ())
            End If

            ' The sector labels and Wp get HistoryLog data only when kbd is positive; otherwise
            ' each label shows Labels.е() and Wp receives 100.
            If (AppState.HistoryLog.kbd > 0) Then
                lblReallocatedInfo.Yb(AppState.HistoryLog.kbs & Labels.δ())
                lblCurrentPendingSectInfo.Yb(AppState.HistoryLog.kbQ & Labels.γ())
                lblOfflineUncorrectableInfo.Yb(AppState.HistoryLog.kbk & Labels.γ())

                pbDriveCondition.Wp(AppState.HistoryLog.qH())
            Else
                lblReallocatedInfo.Yb(Labels.е())
                lblCurrentPendingSectInfo.Yb(Labels.е())
                lblOfflineUncorrectableInfo.Yb(Labels.е())

                pbDriveCondition.Wp(100)
            End If

            ' Each rate line is a prefix, Formatter.N5 output and a suffix joined together; none
            ' of these three lines reads HistoryLog.
            lblDiskReadingRate.Yb(Labels.ҹ() & Formatter.N5(Labels.β()) & Labels.δ())
            lblDiskWritingRate.Yb(Labels.Һ() & Formatter.N5(Labels.α()) & Labels.γ())

            lblWrittenInTotal.Yb(Labels.Һ() & Formatter.N5(Labels.ΰ()) & Labels.γ())

        End Sub
    End Class
End Namespace
