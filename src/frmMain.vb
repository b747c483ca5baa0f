Option Compare Text
Public Class frmMain
    Private WithEvents mClient As New CClientHandle

    Private Sub mClient_Notify(ByVal psMessage As String) Handles mClient.Notify
        lstMsg.Items.Add(Format(Now, "HH:mm:ss") & " " & psMessage)
        ' Setting TopIndex to the last item keeps the newest message in view.
        lstMsg.TopIndex = lstMsg.Items.Count - 1
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        mClient.StopJob = Not mClient.StopJob
        ' The caption names what the next click does: 開始 while StopJob is set, 停止 while it is
        ' clear.
        cmdStop.Text = If(mClient.StopJob, "開始", "停止")
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' RunHandle keeps the window alive with DoEvents and never returns.
        mClient.RunHandle()
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub
End Class
