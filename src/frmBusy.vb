''' <summary>
''' Shows GasMeter's status while it is busy and holds the action queue paused. Load sets
''' timeoutRunActionQueue to Date.MaxValue, each tmrStatus tick refreshes the label or closes the
''' form once GasMeter is Nothing or idle, and closing sets the timeout back to now.
''' </summary>
Public Class frmBusy
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tmrStatus_Tick(sender As Object, e As EventArgs) Handles tmrStatus.Tick
        If GasMeter IsNot Nothing AndAlso GasMeter.IsBusy Then
            ' Pipes in the shared message become line breaks, so "A|B" shows on two lines.
            Me.lbStatusMessage.Text = gStatusMsgDisplayed.Replace("|", vbNewLine)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Checking Count first keeps Dequeue from throwing on an empty queue.
        If frmMain.QueueActionEvents.Count > 0 Then frmMain.QueueActionEvents.Dequeue()
        Me.Close()
    End Sub

    Private Sub frmBusy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modGlobal.timeoutRunActionQueue = Date.MaxValue
        ' One immediate tick fills the label, or closes the form, before the first timer interval.
        tmrStatus_Tick(sender, e)
    End Sub

    Private Sub frmBusy_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
    End Sub

    Private Sub frmBusy_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        modGlobal.timeoutRunActionQueue = Now.AddSeconds(0)
    End Sub
End Class
