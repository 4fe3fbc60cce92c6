''' <summary>
''' Wait dialog that polls on a timer and closes itself once the device connects, the gas meter is
''' disabled or a failure message appears. Its cancel button disconnects and then closes it.
''' </summary>
Public Class frmCancel

    ''' <summary>
    ''' The user cannot close the form until CloseDialogue sets this.
    ''' </summary>
    Private EnableExit As Boolean = False

    Public Sub CloseDialogue()
        tmrRefresh.Enabled = False
        EnableExit = True
        Me.Close()
        MyBase.Dispose()
    End Sub
    Public Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        btnCancel.Enabled = False
        Disconnect()
        btnCancel.Enabled = True
        CloseDialogue()
    End Sub

    Private Sub frmCancel_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If EnableExit = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub tmrRefresh_Tick(sender As System.Object, e As System.EventArgs) Handles tmrRefresh.Tick
        ' The timer is stopped during each check and restarted only while still waiting.
        tmrRefresh.Enabled = False
        If IsRunningOk() Then
            If VDSDevice.IsConnected Then
                CloseDialogue()
                Exit Sub
            End If
        End If
        If (Not IsGasMeterEnabled) Or ConnectionFailMessage.Length > 0 Then
            CloseDialogue()
        Else

            tmrRefresh.Enabled = True
        End If
    End Sub

    Private Sub frmCancel_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        EnableExit = False
        tmrRefresh.Enabled = True
    End Sub

End Class
