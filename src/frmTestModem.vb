''' <summary>
''' Runs a two-ended modem test in which one side dials out and the other side listens. Each side's
''' combo box serves both as a log of received data and as a text entry line. The Dial and Listen
''' buttons open a CModem for the chosen device and set IsSrcOn or IsDestOn, which the refresh timer
''' reads to check the connection and pull incoming text. The buttons and form shutdown both close
''' through closeSrcModem and closeDestModem, so the modem reference and its flag are reset
''' together.
''' </summary>
Public Class frmTestModem

    Private SrcModem As CModem
    Private DestModem As CModem
    Private IsSrcOn, IsDestOn As Boolean

    ''' <summary>
    ''' Can be called when no modem is open: it only closes an existing instance, but it always
    ''' clears the on flag.
    ''' </summary>
    Public Sub closeSrcModem()
        If SrcModem IsNot Nothing Then
            SrcModem.Close()
            SrcModem = Nothing
        End If
        IsSrcOn = False
    End Sub

    Public Sub closeDestModem()
        If DestModem IsNot Nothing Then
            DestModem.Close()
            DestModem = Nothing
        End If
        IsDestOn = False
    End Sub


    '
    '   EVENT HANDLING
    '

    Private Sub frmTestModem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        IsSrcOn = False
        IsDestOn = False

        ' Slot 0 is the "[None]" placeholder, and the SelectedIndexChanged handlers treat index 0
        ' as no device.
        cbSrcModems.Items.Insert(0, "[None]")

        cbDestModems.Items.Insert(0, "[None]")

        ' Destination defaults to the first real device (index 1) and source to the second (index
        ' 2), so two listed devices give the two ends different modems. With only one device
        ' listed, source falls back to "[None]".
        If cbDestModems.Items.Count > 1 Then cbDestModems.SelectedIndex = 1 Else cbDestModems.SelectedIndex = 0
        If cbSrcModems.Items.Count > 2 Then cbSrcModems.SelectedIndex = 2 Else cbSrcModems.SelectedIndex = 0

        cbSrc.Enabled = False
        cbDest.Enabled = False

    End Sub

    Private Sub frmTestModem_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        closeSrcModem()
        closeDestModem()

    End Sub

    Private Sub cbSrcModems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSrcModems.SelectedIndexChanged

        ' SelectedIndex is -1 with no selection and 0 for "[None]", so both cases disable dialing.
        If cbSrcModems.SelectedIndex < 1 Then btnSrcDial.Enabled = False Else btnSrcDial.Enabled = True

    End Sub

    Private Sub cbDestModems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDestModems.SelectedIndexChanged

        If cbDestModems.SelectedIndex < 1 Then btnDestConnect.Enabled = False Else btnDestConnect.Enabled = True

    End Sub

    Private Sub btnSrcDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcDial.Click

        If IsSrcOn = False Then

            SrcModem = New CModem(cbSrcModems.SelectedItem.ToString(), "")

            ' A result below 1 from Open or Dial counts as failure: the handler returns, the flag
            ' stays False and the button keeps its "Dial" text.
            If SrcModem.Open(1) < 1 Then Exit Sub
            If SrcModem.Dial(txtSrcDialoutNo.Text) < 1 Then Exit Sub

            IsSrcOn = True
            btnSrcDial.Text = "Close"
            cbSrcModems.Enabled = False

            ' The log is enabled before any client is seen, so a tick that finds no connection yet
            ' logs "Disconnected!" and disables it; "Connected!" appears once the link comes up.
            cbSrc.Enabled = True
            cbSrc.Items.Clear()

        Else

            Call closeSrcModem()
            btnSrcDial.Text = "Dial"
            cbSrcModems.Enabled = True

            cbSrc.Enabled = False

        End If

    End Sub

    Private Sub btnDestConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDestConnect.Click

        If IsDestOn = False Then

            DestModem = New CModem(cbDestModems.SelectedItem.ToString(), "")

            ' The listening side only opens the modem; the timer later reports when a caller
            ' connects.
            If DestModem.Open(1) < 1 Then Exit Sub

            IsDestOn = True
            btnDestConnect.Text = "Close"
            cbDestModems.Enabled = False

            cbDest.Items.Clear()

        Else

            Call closeDestModem()
            btnDestConnect.Text = "Listen"
            cbDestModems.Enabled = True

            cbDest.Enabled = False
            cbDest.Items.Clear()

        End If

    End Sub

    Private Sub tmrRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRefresh.Tick

        Dim S As String

        ' The timer is stopped while both modems are polled and restarted at the end of the tick.
        tmrRefresh.Enabled = False

        If IsDestOn Then
            If DestModem.IsClientConnected Then
                ' The combo's Enabled state records whether the connection was already reported,
                ' so "Connected!" and "Disconnected!" are logged once per change rather than on
                ' every tick. Inserting at index 0 keeps the newest entry at the top.
                If Not cbDest.Enabled Then cbDest.Enabled = True : cbDest.Items.Insert(0, "Connected!")
                S = DestModem.ReadExisting()
                If S.Length > 0 Then cbDest.Items.Insert(0, S)
            Else
                If cbDest.Enabled Then cbDest.Enabled = False : cbDest.Items.Insert(0, "Disconnected!")
            End If
        End If

        If IsSrcOn Then
            If SrcModem.IsClientConnected Then
                If Not cbSrc.Enabled Then cbSrc.Enabled = True : cbSrc.Items.Insert(0, "Connected!")
                S = SrcModem.ReadExisting()
                If S.Length > 0 Then cbSrc.Items.Insert(0, S)
            Else
                If cbSrc.Enabled Then cbSrc.Enabled = False : cbSrc.Items.Insert(0, "Disconnected!")
            End If
        End If

        tmrRefresh.Enabled = True

    End Sub

    Private Sub cbDest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cbDest.KeyPress

    End Sub

    Private Sub cbDest_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbDest.KeyUp
        ' Enter sends the text typed into the combo's edit area and then clears it; empty text
        ' sends nothing.
        If e.KeyCode = Keys.Enter Then
            Dim SendString As String = cbDest.Text
            If SendString.Length > 0 Then
                DestModem.Write(SendString, False)
                cbDest.Text = ""
            End If
        End If
    End Sub

    Private Sub cbSrc_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbSrc.KeyUp
        If e.KeyCode = Keys.Enter Then
            Dim SendString As String = cbSrc.Text
            If SendString.Length > 0 Then
                SrcModem.Write(SendString, False)
                cbSrc.Text = ""
            End If
        End If
    End Sub

    Private Sub cbDest_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDest.SelectedIndexChanged

    End Sub
End Class
