''' <summary>
''' Waits for the device to answer again. Load records modGlobal.ticksDeviceResponse and starts
''' tmrMain, whose tick closes the form once the dialog is suppressed, that counter has advanced, or
''' IsRunningOk() returns false. The abort button sets boolAbortConnection before closing, but only
''' after a Yes answer.
''' </summary>
Public Class frmNotResponding
    Private ticksDeviceLastResponse As Long = 0
    Private boolRequestShow As Boolean = False

    Private Sub frmNotResponding_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.tmrMain.Enabled = False
    End Sub

    Private Sub frmNotResponding_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ticksDeviceLastResponse = modGlobal.ticksDeviceResponse
        ' Clears the shared show request, since the dialog is now open.
        boolRequestShowNotRespondingDialog = False
        Me.tmrMain.Enabled = True
    End Sub

    Private Sub btnAbortConnection_Click(sender As Object, e As EventArgs) Handles btnAbortConnection.Click
        Dim iAnswer As Integer = MsgBox("Are you sure you want to disconnect?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2)
        If iAnswer = MsgBoxResult.Yes Then
            boolAbortConnection = True
            Me.Close()
        End If
    End Sub

    Private Sub tmrMain_Tick(sender As Object, e As EventArgs) Handles tmrMain.Tick
        'Check if the request has been complete
        'if yes, close the form
        If SuppressNotRespondingDialog Or ticksDeviceResponse > ticksDeviceLastResponse Or Not IsRunningOk() Then
            ' Any one condition is enough; for example, a count of 100 recorded on load and 105
            ' now means the device has answered since then.
            Me.Close()
        End If
    End Sub
End Class
