' A modal dialog that runs SMS, email and sync ("RTS") tests through VDSDevice and shows each
' outcome on its own labels and on two labels the caller passes in. GetTestResults fills the
' fields, resets state and blocks in ShowDialog. Each test button calls PerformTestEmailSMS, which
' sends a device command, parses the reply with re_response and records pass or fail in
' TestResultSuccessful (slot 0 SMS, 1 email, 2 sync). After every test, AutoCloseIfAppropriate
' closes the dialog only when the auto-close box is ticked and all three slots are True.
' boolTestPerformed is set by each test and returned by GetTestResults once the dialog closes.
Imports System.Text.RegularExpressions

Public Class frmTestEmailSMS
    Dim strTestResultSMS As String = ""
    Dim strTestResultEmail As String = ""
    ''' <summary>
    ''' Declared with upper bound 2, so it has three elements, indices 0 to 2, which are the slots
    ''' intTestID selects.
    ''' </summary>
    Dim TestResultSuccessful(2) As Boolean

    Dim lbShortTestResultEmail As System.Windows.Forms.Label
    Dim lbShortTestResultSMS As System.Windows.Forms.Label
    Dim colorTestResultSMS As System.Drawing.Color
    Dim colorTestResultEmail As System.Drawing.Color
    Dim boolTestPerformed As Boolean = False

    ''' <summary>
    ''' Unanchored and case-sensitive, so the reply may carry other text around it: "success! sent"
    ''' gives result "success" and message "sent", while "failed!" alone gives an empty message.
    ''' </summary>
    Private Const PATTERN_RESPONSE As String = "(?<result>success|failed)!(\s+(?<message>.+))?"
    Private re_response As New Regex(PATTERN_RESPONSE)

    ' Presents the dialog box and performs the tests
    ' - AutoCloseOnSuccessfulTests: if True, automatically closes this dialog after succesfully performing given tests
    ' Returns True if and only if this dialog performed any tests
    Public Function GetTestResults(ByRef DefaultMobileNumber As String, ByRef DefaultEmail As String, ByRef LabelTestResultSMS As Label, ByRef LabelTestResultEmail As Label, Optional ByRef AutoCloseOnSuccessfulTests As Boolean = False) As Boolean
        txtMobileNumber.Text = DefaultMobileNumber
        txtMobileNumber.SelectAll()
        txtEmailAddress.Text = DefaultEmail
        txtEmailAddress.SelectAll()
        lbTestResultEmail.Text = "Not tested"
        lbTestResultEmail.ForeColor = Color.Black
        lbTestResultSMS.Text = "Not tested"
        lbTestResultSMS.ForeColor = Color.Black
        lbTestResultSync.Text = "Not tested"
        lbTestResultSync.ForeColor = Color.Black
        lbShortTestResultSMS = LabelTestResultSMS
        lbShortTestResultEmail = LabelTestResultEmail
        boolTestPerformed = False
        ' ReDim without Preserve sets all three slots back to False, so passes from an earlier
        ' showing of the dialog don't count toward auto-close.
        ReDim TestResultSuccessful(2)
        ' Setting Checked can raise CheckedChanged, which saves the setting and checks auto-close;
        ' it won't close here because every slot was just cleared.
        chkAutoClose.Checked = AutoCloseOnSuccessfulTests
        ShowDialog()
        GetTestResults = boolTestPerformed
    End Function
    Private Sub btnTestAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnTestAll.Click
        ' Clearing the slots first means a Test All run can only auto-close if SMS, email and sync
        ' all pass in this run; they run in that order.
        ReDim TestResultSuccessful(2)
        btnTestSMS.PerformClick()
        btnTestEmail.PerformClick()
        btnTestSync.PerformClick()
    End Sub

    Private Sub btnTestSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnTestSMS.Click
        Dim boolEnabledTestEmail As Boolean
        Dim ControlGroup() As Control
        ' The email button's state is captured before the group is disabled, and all four buttons
        ' are restored to that state afterward.
        boolEnabledTestEmail = btnTestEmail.Enabled
        ' We disable other window controls during test to avoid confusion
        ControlGroup = New Control() {btnTestEmail, btnTestSMS, btnTestSync, btnTestAll}
        ' An empty number shows a warning and moves focus without running the test, leaving
        ' TestResultSuccessful unchanged.
        If txtMobileNumber.Text.Length > 0 Then
            SetControlsEnabledState(ControlGroup, False)
            PerformTestEmailSMS("SMS", txtMobileNumber.Text, lbTestResultSMS, lbShortTestResultSMS)
            SetControlsEnabledState(ControlGroup, boolEnabledTestEmail)
            AutoCloseIfAppropriate()
        Else
            AppMsgBox("Please specify a valid mobile number", MsgBoxStyle.Exclamation, "")
            txtMobileNumber.Focus()
        End If
    End Sub

    Private Sub btnTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnTestEmail.Click
        Dim boolEnabledTestEmail As Boolean
        Dim ControlGroup() As Control
        boolEnabledTestEmail = btnTestEmail.Enabled
        ' We disable other window controls during test to avoid confusion
        ControlGroup = New Control() {btnTestEmail, btnTestSMS, btnTestSync, btnTestAll}
        If txtEmailAddress.Text.Length > 0 Then
            SetControlsEnabledState(ControlGroup, False)
            PerformTestEmailSMS("EMAIL", txtEmailAddress.Text, lbTestResultEmail, lbShortTestResultEmail)
            SetControlsEnabledState(ControlGroup, boolEnabledTestEmail)
            AutoCloseIfAppropriate()
        Else
            AppMsgBox("Please specify a valid email address", MsgBoxStyle.Exclamation, "")
            txtEmailAddress.Focus()
        End If
    End Sub

    Private Sub chkAutoClose_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles chkAutoClose.CheckedChanged
        ' Stored as "1" or "0" under AUTOCLOSE. Ticking the box closes the dialog at once if all
        ' three tests have already passed.
        SettingsTestsTextRecord.SetValue("AUTOCLOSE", IIf(chkAutoClose.Checked, "1", "0"), "")
        AutoCloseIfAppropriate()
    End Sub

    ''' <summary>
    ''' Maps TestCode to a device command and a result slot (SMS to "mm"/0, EMAIL to "me"/1, RTS to
    ''' "mh"/2), runs the test and returns True only when the device replied "success!".
    ''' </summary>
    Private Function PerformTestEmailSMS(ByVal TestCode As String, ByVal TestParameter As String, ByRef MessageLabel As Label, ByRef ShortMessageLabel As Label) As Boolean
        Dim strResponse As String = ""
        Dim boolModemOn As Boolean = False
        Dim mMatch As Match
        Dim boolSuccess As Boolean = False
        Dim strTestResult As String = "Not tested."
        Dim c As Color = Color.Black
        Dim strDeviceCommand As String = ""
        Dim strShortTestResult As String = ""
        Dim strSettingRecordKey As String = ""
        Dim colorOk As Color = Color.Green
        Dim colorError As Color = Color.Red
        Dim colorInProgress As Color = Color.Blue
        Dim intTestID As Integer = -1

        If TestCode = "SMS" Then
            strDeviceCommand = "mm"
            intTestID = 0
        ElseIf TestCode = "RTS" Then
            strDeviceCommand = "mh"
            intTestID = 2
        ElseIf TestCode = "EMAIL" Then
            strDeviceCommand = "me"
            intTestID = 1
        Else
            ' An unknown code leaves strDeviceCommand empty, so the check below skips the whole
            ' test and intTestID's -1 is never used as an index.
            MsgBox("Unhandled test code [" & TestCode & "]", MsgBoxStyle.Critical)
        End If

        If strDeviceCommand.Length > 0 And TestParameter.Length > 0 Then
            ' Cleared before the attempt so that any failure, disconnect or unmatched reply leaves
            ' the slot False.
            TestResultSuccessful(intTestID) = False

            ' If this check fails, the labels still get the defaults set above: "Not tested." in
            ' black with an empty short result.
            If (IsRunningOk()) Then


                MessageLabel.Text = "Testing " & TestCode & ". Please wait..."
                MessageLabel.ForeColor = colorInProgress
                ' The modem state is read before sending. If the read fails, the test is aborted
                ' and the result text is replaced.
                If VDSDevice.GetModemOnState(boolModemOn, "", False, 3) Then
                    If (IsRunningOk()) Then


                        strResponse = VDSDevice.SendCommand(strDeviceCommand & TestParameter, False, False, True, False, True, False, Chr(13), "", 0.0F, False)

                        ' Have we got a response that matches the pattern?
                        mMatch = re_response.Match(strResponse)
                        If mMatch.Success Then
                            ' The regex only allows "success" or "failed", so anything other than
                            ' "success" counts as a failure.
                            boolSuccess = (mMatch.Groups("result").Value = "success")
                            strTestResult = mMatch.Groups("message").Value
                        Else
                            strTestResult = "Unable to test " & TestCode & ". Device did not respond."
                            AppMsgBox(strTestResult, MsgBoxStyle.Critical, "")
                        End If
                        ' On success the device's message is replaced with a fixed text. On
                        ' failure it is prefixed instead: "failed! no signal" becomes "Failed: no
                        ' signal".
                        If boolSuccess Then
                            TestResultSuccessful(intTestID) = True
                            strTestResult = "Successfully sent " & TestCode & "."
                            strShortTestResult = "Successfully sent."
                            c = colorOk
                        Else
                            strTestResult = "Failed: " & strTestResult
                            strShortTestResult = "Test failed."
                            c = colorError
                        End If

                        ' After a failure, the device and modem are checked again. If the modem
                        ' now reports off, the short text is appended, giving for example "Failed:
                        ' no signal Test failed.".
                        If Not boolSuccess Then
                            If (IsRunningOk()) Then
                                If VDSDevice.GetModemOnState(boolModemOn, "", False, 3) Then
                                    If Not boolModemOn Then
                                        If boolSuccess Then
                                            strTestResult = "Sent " & TestCode & ". " & strShortTestResult
                                        Else
                                            strTestResult = strTestResult & " " & strShortTestResult
                                        End If
                                    End If
                                Else
                                    strTestResult = strTestResult & " Could not get modem power status."
                                End If
                            Else
                                strTestResult = strTestResult & " Device disconnected."
                            End If
                        End If
                        ' The tested value is saved under a key such as "TSTSMS" whether or not
                        ' the test passed, but only when a command was actually sent.
                        strSettingRecordKey = "TST" & TestCode
                        SettingsTestsTextRecord.SetValue(strSettingRecordKey, TestParameter, "")
                    Else
                        ' Appended to the default text, giving "Not tested. Device disconnected".
                        strTestResult = strTestResult & " Device disconnected"
                    End If
                Else
                    strTestResult = " Could not get modem status."
                    AppMsgBox(strTestResult & " Test aborted.", MsgBoxStyle.Critical, "")
                End If
            End If
            MessageLabel.Text = strTestResult
            MessageLabel.ForeColor = c
            ' The short label is optional: callers may pass Nothing, and then only the dialog's
            ' own label is updated.
            If Not ShortMessageLabel Is Nothing Then
                ShortMessageLabel.Text = strShortTestResult
                ShortMessageLabel.ForeColor = c
                ShortMessageLabel.Visible = True
            End If
        End If
        ' Set even when the test was skipped, so GetTestResults reports True once any test handler
        ' has reached this function.
        boolTestPerformed = True
        PerformTestEmailSMS = boolSuccess
    End Function

    Private Sub AutoCloseIfAppropriate()
        Dim intI As Integer
        Dim boolDoExit As Boolean = True

        If chkAutoClose.Checked Then
            ' Walks all three slots and stops at the first False.
            For intI = 0 To TestResultSuccessful.Length - 1
                If TestResultSuccessful(intI) = False Then
                    boolDoExit = False ' we only exit if ALL tests have been run successfully
                    Exit For
                End If
            Next
            If boolDoExit Then
                ' Closing a dialog shown with ShowDialog returns control to GetTestResults.
                Me.Close()
            End If
        End If
    End Sub


    Private Sub btnTestSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnTestSync.Click
        Dim boolEnabledTestEmail As Boolean
        Dim ControlGroup() As Control

        boolEnabledTestEmail = btnTestSync.Enabled
        ' We disable other window controls during test to avoid confusion
        ControlGroup = New Control() {btnTestEmail, btnTestSMS, btnTestSync, btnTestAll}
        SetControlsEnabledState(ControlGroup, False)
        ' The sync test sends the email address and reports to the email short label. With no
        ' empty check here, an empty address makes PerformTestEmailSMS skip the test while still
        ' marking one as performed.
        PerformTestEmailSMS("RTS", txtEmailAddress.Text, lbTestResultSync, lbShortTestResultEmail)
        SetControlsEnabledState(ControlGroup, boolEnabledTestEmail)
        AutoCloseIfAppropriate()
    End Sub
End Class
