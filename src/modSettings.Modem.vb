' Defines the device file identifiers for the VDS3000 modem, e-mail and SMS settings, and moves
' those settings between the device and the modem page of frmMain. LoadConfigModemPage runs in two
' modes: with no ContextID it queues reads of all fourteen modem files as one batch, and with a
' ContextID it applies that one file's response to its controls, clamping numbers to their ranges
' and enabling the controls. SaveConfigModemPage treats each control's Tag as the last value known
' to be on the device. It writes only the fields that differ from it and updates the Tag after
' each successful write, holding file commits until the end. A changed dial-in setting also
' triggers a modem reset or application reload once the commit succeeds.
Imports System.Collections.Generic
Imports System.IO

Partial Module modSettings

#Region "Constants"

    '
    'File numbers used in the VDS3000 for connection configuration data
    '
    Public Const VDS_FILE_EMAIL_SENDER As String = "#181"
    ''' <summary>
    ''' These strings are the file argument to DeviceFileWrite and ScheduleDeviceFileReads, and they
    ''' are matched as the ContextID in LoadConfigModemPage. Each value must stay unique, or the
    ''' Select Case there would send both files to the first matching branch.
    ''' </summary>
    Public Const VDS_FILE_SMPT_SERVER As String = "#182"
    Public Const VDS_FILE_RECIPIENTS_LIST_EMAIL As String = "#199"
    Public Const VDS_FILE_RECIPIENTS_LIST_SMS As String = "#200"
    Public Const VDS_FILE_SMPT_SERVER_USERNAME As String = "#220"
    Public Const VDS_FILE_SMPT_SERVER_USER_PASSWORD As String = "#221"
    ''' <summary>
    ''' Both load and save clamp this count to 0–500, so a stored 750 is shown as 500 and a typed -2
    ''' is written as 0.
    ''' </summary>
    Public Const VDS_FILE_MODEM_ALERT_MAX_RETRY_COUNT As String = "#183"        'most likely in (retries, not including first attempt)
    Public Const VDS_FILE_MODEM_EMAIL_PROFILE_RECIPIENT As String = "#201"
    ''' <summary>
    ''' Both load and save clamp this value to 5–600 seconds, so an unreadable or missing value ends
    ''' up as 5, not 0.
    ''' </summary>
    Public Const VDS_FILE_MODEM_SESSION_INACTIVITY_TIMEOUT As String = "#202"
    ''' <summary>
    ''' These three files share one packed wake-schedule format. The page shows each one as a number
    ''' plus a units combo, and PackWakeScheduleTime rebuilds the stored value on save.
    ''' </summary>
    Public Const VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_EXT As String = "#203"
    Public Const VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT As String = "#222"
    Public Const VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT_LOW As String = "#223"

    Public Const VDS_FILE_MOBILE_APN As String = "#204"
    ''' <summary>
    ''' The value is kept as the text "0" or "1". The checkbox Tag holds that same text, so save can
    ''' compare it directly.
    ''' </summary>
    Public Const VDS_FILE_DIAL_IN_ENABLED As String = "#207"

    '#181 array (email sender) - [string] valid email address, no spaces
    '#182 array (SMTP Server) - [string] network address
    '#183 array (modem alert max retry count) - [int32] default=0, 0-500 times
    '#199 array (recipients list (e-mail)) - [string] maximum 1024 chars
    '#200 array (recipients list (SMS)) - [string] maximum 127 chars
    '#201 array (modem email profile recipient)
    '#202 array (modem inactivity timeout) - [int32] default = 60 seconds, min 5, max 600 secs
    '#203 array (modem call retry delay) - [int32] wake schedule time
    '#204 array (mobile APN)
    '#207 array (mobile dialin enabled) 0=false, 1=true
    '#220 array (smtp server user name)
    '#221 array (smtp server user password)

#End Region

#Region "Configuration Data Handling"

    '************************
    'Modem Configuration
    '************************

    Public Const VDS_FILE_BATCH_MODEM As String = "bmdm"

    ''' <summary>
    ''' With an empty ContextID the reads of every modem file are queued. Otherwise Response is the
    ''' content of the file named by ContextID, and ReturnCode tells whether that read succeeded.
    ''' Controls stay disabled until their own file has been applied, so a page that is only partly
    ''' loaded shows only the fields that arrived.
    ''' </summary>
    Public Sub LoadConfigModemPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", _
                                  Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)


        Dim sData As String
        Dim lData As Integer
        Dim cTextBox As TextBox = Nothing
        ' Starts empty, so a ContextID that matches no Case enables nothing, and the dial-in case
        ' enables its checkbox directly.
        Dim cControlsToEnable() As Control = {}
        Dim cControl As Control
        ' Receives the units index that GetWakeScheduleTime unpacks. It is used as the combo's
        ' SelectedIndex, so it must be a valid index for those combos.
        Dim lUnitsData As Integer = 0

        Dim lblLabel As Label = Nothing
        Dim udData As NumericUpDown = Nothing
        Dim cbData As ComboBox = Nothing

        'load modem setup info (abort if channel being changed or devicecollection not initialised)
        If VDSDevice Is Nothing Or Not IsRunningOk() Then Exit Sub

        ' The empty ContextID is the "start loading" request. The branch below handles a single
        ' file's result.
        If ContextID.Length = 0 Then
            'read first modem settings
            VDSDevice.CommandScheduler.GroupID = CSG_MODEM
            ' All fourteen files go into one batch named VDS_FILE_BATCH_MODEM under the CSG_MODEM
            ' group, with a status message shown while reading. Adding a new modem file needs both
            ' an entry here and a Case below.
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, New String() {VDS_FILE_RECIPIENTS_LIST_SMS, _
                                                                    VDS_FILE_RECIPIENTS_LIST_EMAIL, _
                                                                    VDS_FILE_MODEM_ALERT_MAX_RETRY_COUNT, _
                                                                    VDS_FILE_MODEM_EMAIL_PROFILE_RECIPIENT, _
                                                                    VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_EXT, _
                                                                    VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT, _
                                                                    VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT_LOW, _
                                                                    VDS_FILE_EMAIL_SENDER, _
                                                                    VDS_FILE_MOBILE_APN, _
                                                                    VDS_FILE_SMPT_SERVER, _
                                                                    VDS_FILE_SMPT_SERVER_USERNAME, _
                                                                    VDS_FILE_SMPT_SERVER_USER_PASSWORD, _
                                                                    VDS_FILE_MODEM_SESSION_INACTIVITY_TIMEOUT, _
                                                                    VDS_FILE_DIAL_IN_ENABLED _
                                                                   }, _
                             "Reading modem settings...", "", VDS_FILE_BATCH_MODEM)
        Else
            ' A failed read is treated as empty text rather than skipped. Numeric fields then fall
            ' back to the low end of their range: retries 0, timeout 5, dial-in off.
            If ReturnCode = RETURN_CODE_FILE_SUCCESS Then
                sData = Response
            Else
                sData = ""
            End If
            ' Val reads only the leading number, so "60s" gives 60 and "" gives 0. CInt then
            ' rounds any fraction, so "12.6" becomes 13.
            lData = CInt(Val(sData))

            'populate control
            Select Case ContextID
                Case VDS_FILE_EMAIL_SENDER
                    cTextBox = frmMain.txtConfModEmailSender
                    cControlsToEnable = New Control() {frmMain.Label143}
                Case VDS_FILE_SMPT_SERVER
                    cTextBox = frmMain.txtConfModSMTP
                    cControlsToEnable = New Control() {frmMain.Label144}
                Case VDS_FILE_SMPT_SERVER_USERNAME
                    cTextBox = frmMain.txtConfModSMTPUser
                    cControlsToEnable = New Control() {frmMain.Label94}
                Case VDS_FILE_SMPT_SERVER_USER_PASSWORD
                    cTextBox = frmMain.txtConfModSMTPPass
                    cControlsToEnable = New Control() {frmMain.Label103}
                Case VDS_FILE_MODEM_ALERT_MAX_RETRY_COUNT
                    ' The clamped number replaces the raw text, so a device value of 900 appears
                    ' as "500".
                    sData = ReturnBoundedValue(lData, 0, 500).ToString
                    cTextBox = frmMain.txtConfModRetries
                    cControlsToEnable = New Control() {frmMain.Label145}
                Case VDS_FILE_RECIPIENTS_LIST_EMAIL
                    sData = sData.Replace(vbCrLf, vbCrLf)
                    cTextBox = frmMain.txtConfModEmailListAlarms
                    cControlsToEnable = New Control() {frmMain.Label152, frmMain.lbTestResultEmail}
                    ' The shared test button is enabled by whichever of the two recipient lists
                    ' arrives second. The first one finds the other list's text box still
                    ' disabled.
                    If frmMain.txtConfModSMSList.Enabled Then frmMain.btnModemTestEmailSMS.Enabled = True
                Case VDS_FILE_RECIPIENTS_LIST_SMS
                    sData = sData.Replace(vbCrLf, vbCrLf)
                    cTextBox = frmMain.txtConfModSMSList
                    cControlsToEnable = New Control() {frmMain.Label150, frmMain.lbTestResultSMS}
                    If frmMain.txtConfModEmailListAlarms.Enabled Then frmMain.btnModemTestEmailSMS.Enabled = True
                Case VDS_FILE_MODEM_EMAIL_PROFILE_RECIPIENT
                    cTextBox = frmMain.txtConfModEmailProfileRecipient
                    cControlsToEnable = New Control() {frmMain.Label146}
                Case VDS_FILE_MODEM_SESSION_INACTIVITY_TIMEOUT
                    ' A device value of 2 or a failed read (0) is shown as "5", and 1200 as "600".
                    sData = ReturnBoundedValue(lData, 5, 600).ToString
                    cTextBox = frmMain.txtConfModInactivityTimeout
                    cControlsToEnable = New Control() {frmMain.Label147, frmMain.Label147}
                Case VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_EXT, VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT, VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT_LOW
                    ' The raw value is bounded to 0–255 before unpacking. lData is passed as both
                    ' the packed input and the numeric output, and the units go to lUnitsData.
                    lData = ReturnBoundedValue(lData, 0, 255)
                    GetWakeScheduleTime(lData, lData, lUnitsData)
                    Select Case ContextID
                        Case VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_EXT
                            lblLabel = frmMain.lbEmailRetryDelayPwrExt
                            udData = frmMain.nudEmailRetryDelayPwrExt
                            cbData = frmMain.cbUnitsEmailRetryDelayPwrExt
                        Case VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT
                            lblLabel = frmMain.lbEmailRetryDelayPwrBatt
                            udData = frmMain.nudEmailRetryDelayPwrBatt
                            cbData = frmMain.cbUnitsEmailRetryDelayPwrBatt
                        Case VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT_LOW
                            lblLabel = frmMain.lbEmailRetryDelayPwrBattLow
                            udData = frmMain.nudEmailRetryDelayPwrBattLow
                            cbData = frmMain.cbUnitsEmailRetryDelayPwrBattLow
                    End Select
                    If udData IsNot Nothing Then
                        ' The Tags record the loaded number and units index. The retry-delay loop
                        ' in SaveConfigModemPage compares against them, so a row is rewritten only
                        ' after the user changes either part.
                        udData.Value = lData
                        udData.Tag = lData
                        cbData.SelectedIndex = lUnitsData
                        cbData.Tag = lUnitsData
                        cControlsToEnable = New Control() {lblLabel, udData, cbData, frmMain.Label173}
                    End If
                Case VDS_FILE_MOBILE_APN
                    cTextBox = frmMain.txtConfModAPN
                    cControlsToEnable = New Control() {frmMain.Label148}
                Case VDS_FILE_DIAL_IN_ENABLED
                    sData = ReturnBoundedValue(lData, 0, 1).ToString
                    ' Anything other than 1 after clamping, including a failed read, leaves the
                    ' box unchecked. The Tag keeps the "0" or "1" text for save.
                    frmMain.chkConfModDialin.Checked = (sData = "1")
                    frmMain.chkConfModDialin.Enabled = True
                    frmMain.chkConfModDialin.Tag = sData
            End Select

            ' The loaded text is passed twice to PopulateTextControl. Save writes a text field
            ' only when Text differs from Tag, so whatever Tag is left holding decides what counts
            ' as unchanged.
            If cTextBox IsNot Nothing Then PopulateTextControl(cTextBox, sData, sData, True)

            'enable controls that were disabled
            For Each cControl In cControlsToEnable
                cControl.Enabled = True
            Next
        End If

    End Sub

    ''' <summary>
    ''' Walks every modem control in a fixed order and writes each changed field to its device file.
    ''' The first failed write jumps to CommitCal_Error, and no later field is tried. Tags are
    ''' updated only after a successful write, so a field that failed still counts as changed on the
    ''' next save.
    ''' </summary>
    Public Sub SaveConfigModemPage()

        Dim sData As String
        Dim lRetVal As Integer
        Dim cTextBox As TextBox
        Dim lIndex As Integer
        Dim bReload As Boolean = False          'if modem reload required
        Dim bDataSaved As Boolean = False       'enable tarting of confirm message
        Dim fWakeSched As Integer

        If Not IsRunningOk() Then Exit Sub

        ' The writes below are held until DeviceFileCommitCacheIfRequested runs at the end, so the
        ' whole page is committed together.
        VDSDevice.SuppressFileCommit = True             'suppress file commits until they are all done to speed tranfer process

        'modem email sender
        cTextBox = frmMain.txtConfModEmailSender
        ' A Tag of Nothing becomes "" so ToString works. A never-loaded box is then written only
        ' if its text is not empty.
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_EMAIL_SENDER, False, 0)
            ' A return value below 1 counts as failure.
            If lRetVal < 1 Then GoTo CommitCal_Error
            ' The Tag is updated only after a good write. If the write fails, the next save sees
            ' the same difference and tries again.
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem smtp server
        cTextBox = frmMain.txtConfModSMTP
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_SMPT_SERVER, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem smtp user name
        cTextBox = frmMain.txtConfModSMTPUser
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_SMPT_SERVER_USERNAME, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem smtp user password
        cTextBox = frmMain.txtConfModSMTPPass
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_SMPT_SERVER_USER_PASSWORD, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem alert retries
        cTextBox = frmMain.txtConfModRetries
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text
            Try
                ' CInt throws on text such as "abc", which falls back to 0. Text such as "7.5" is
                ' rounded to 8.
                lIndex = CInt(sData)
            Catch ex As Exception
                lIndex = 0
            End Try
            If lIndex < 0 Then lIndex = 0
            If lIndex > 500 Then lIndex = 500
            sData = lIndex.ToString
            ' The clamped value is put back into the box, so Text and the new Tag agree. Typing
            ' 999 leaves "500" shown and stored.
            cTextBox.Text = sData

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_MODEM_ALERT_MAX_RETRY_COUNT, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem alert email recipients list
        cTextBox = frmMain.txtConfModEmailListAlarms
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text
            sData = sData.Replace(vbCrLf, vbCr)             'convert all line feeds to carriage return - the VDS requires a CR for line endings in email list

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_RECIPIENTS_LIST_EMAIL, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            ' The Tag stores the display text with CRLF, not the CR-only text sent to the device.
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem alert SMS recipients list
        cTextBox = frmMain.txtConfModSMSList
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text
            sData = sData.Replace(vbCrLf, vbCr)             'convert all line feeds to carriage return - the VDS requires a CR for line endings in email list

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_RECIPIENTS_LIST_SMS, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem e-mail profile recipients
        cTextBox = frmMain.txtConfModEmailProfileRecipient
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_MODEM_EMAIL_PROFILE_RECIPIENT, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem inactivity timeout (stored in seconds)
        cTextBox = frmMain.txtConfModInactivityTimeout
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text
            Try
                ' Text that does not parse gives 0, which the lower bound then raises to 5
                ' seconds.
                lIndex = CInt(sData)
            Catch ex As Exception
                lIndex = 0
            End Try
            If lIndex < 5 Then lIndex = 5
            If lIndex > 600 Then lIndex = 600
            sData = lIndex.ToString
            cTextBox.Text = sData

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_MODEM_SESSION_INACTIVITY_TIMEOUT, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'modem call / email re-try retry delays (wake schedule time)
        Dim cbUnits() As ComboBox = {frmMain.cbUnitsEmailRetryDelayPwrExt, frmMain.cbUnitsEmailRetryDelayPwrBatt, frmMain.cbUnitsEmailRetryDelayPwrBattLow}
        ' The three arrays are parallel: index 0 is external power, 1 battery, 2 low battery.
        ' Their order must match across cbUnits, udData and sFiles.
        Dim udData() As NumericUpDown = {frmMain.nudEmailRetryDelayPwrExt, frmMain.nudEmailRetryDelayPwrBatt, frmMain.nudEmailRetryDelayPwrBattLow}
        Dim sFiles() As String = {VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_EXT, VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT, VDS_FILE_MODEM_CALL_RETRY_DELAY_PWR_BATT_LOW}
        Dim sFile As String
        Dim cbUnit As ComboBox
        Dim udValue As NumericUpDown

        For lIndex = 0 To cbUnits.Length - 1
            cbUnit = cbUnits(lIndex)
            udValue = udData(lIndex)
            sFile = sFiles(lIndex)
            ' A default of -1 makes a row that was never loaded count as changed and get written,
            ' unless its value and selection are both also -1.
            If udValue.Tag Is Nothing Then udValue.Tag = -1
            If cbUnit.Tag Is Nothing Then cbUnit.Tag = -1

            ' A change to either the number or the units index rewrites the whole packed value.
            If CInt(udValue.Value) <> CInt(udValue.Tag) _
            Or cbUnit.SelectedIndex <> CInt(cbUnit.Tag) Then
                'pack data
                With udValue
                    ' The reverse of the GetWakeScheduleTime call in LoadConfigModemPage. It
                    ' combines the number and units index into the single integer stored in the
                    ' file.
                    fWakeSched = PackWakeScheduleTime(CInt(.Value), cbUnit.SelectedIndex)
                    sData = fWakeSched.ToString

                    If Not IsRunningOk() Then Exit Sub
                    lRetVal = VDSDevice.DeviceFileWrite(sData, sFile, False, 0)
                    If lRetVal < 1 Then GoTo CommitCal_Error
                    ' Both Tags are refreshed together, so the next save compares against the pair
                    ' just written.
                    .Tag = .Value
                    cbUnit.Tag = cbUnit.SelectedIndex
                    bDataSaved = True
                End With
            End If
        Next

        'mobile APN
        cTextBox = frmMain.txtConfModAPN
        If cTextBox.Tag Is Nothing Then cTextBox.Tag = ""
        If cTextBox.Text <> cTextBox.Tag.ToString Then
            sData = cTextBox.Text

            If Not IsRunningOk() Then Exit Sub
            lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_MOBILE_APN, False, 0)
            If lRetVal < 1 Then GoTo CommitCal_Error
            cTextBox.Tag = cTextBox.Text
            bDataSaved = True
        End If
        cTextBox = Nothing

        'mobile dialin enabled
        Dim cCheck As CheckBox = frmMain.chkConfModDialin
        Dim vConfirm As MsgBoxResult = MsgBoxResult.Ok

        If cCheck.Tag Is Nothing Then cCheck.Tag = ""
        If cCheck.Checked Then
            sData = "1"
        Else
            sData = "0"
            ' Confirmation is asked only when unticking dial-in while connected through the modem
            ' itself. Unticking it over any other channel is written without a prompt.
            If VDSDevice.ActiveChannel = CComStream.Channels.MODEM Then vConfirm = AppMsgBox("Disabling modem dial-in will prevent future connections to this device via modem!", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, "Modem")
        End If
        ' Cancel skips only the dial-in write. The other fields already written in this call are
        ' still committed below.
        If vConfirm = MsgBoxResult.Ok Then
            If sData <> cCheck.Tag.ToString Then
                If Not IsRunningOk() Then Exit Sub
                lRetVal = VDSDevice.DeviceFileWrite(sData, VDS_FILE_DIAL_IN_ENABLED, False, 0)
                If lRetVal < 1 Then GoTo CommitCal_Error
                cCheck.Tag = sData
                bDataSaved = True
                ' Only a change to dial-in sets bReload. Changing other modem fields commits them
                ' without resetting or reloading the modem.
                bReload = True
            End If
        End If
        cCheck = Nothing

        'commit data
        If VDSDevice.DeviceFileCommitCacheIfRequested(True) = RETURN_CODE_FILE_SUCCESS Then
            'request modem reset
            If bReload And IsRunningOk() Then
                ' Over the modem link the reset is requested for disconnect instead of happening
                ' now. Over any other channel the modem application is reloaded at once.
                If VDSDevice.ActiveChannel = CComStream.Channels.MODEM Then
                    VDSDevice.RequestModemResetOnDisconnect()
                Else
                    DisplayStatus("Reloading modem system...")
                    VDSDevice.ReloadApplication(CVDS3000.VDSApplications.MODEM, False)
                End If
            End If
            ' The success message appears only if at least one field was written. Saving an
            ' unchanged page is silent even though the commit still runs.
            If bDataSaved Then AppMsgBox("Modem data successfully saved to device", MsgBoxStyle.Information, "")
        Else
            GoTo CommitCal_Error
        End If

        ' Keeps the success path from falling through into the error handler below.
        Exit Sub


        'handle error in committing data
CommitCal_Error:
        ' Reached after a failed write or a failed commit. Every field after the failing one was
        ' left unwritten, and the writes held before a failed write are committed.
        VDSDevice.DeviceFileCommitCacheIfRequested(True)
        MsgBox("Failed to update modem configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)
        Exit Sub

    End Sub

#End Region

End Module
