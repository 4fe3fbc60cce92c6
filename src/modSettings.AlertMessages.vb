' Reads and writes sixteen alert message strings that the device keeps as files, each named by a
' file code, and shows them in text boxes on the main form. LoadConfigMessagesPage runs in two
' modes. With no ContextID it queues batched reads of every message file under the MESSAGES group.
' With a file code as ContextID it takes Response as that file's content, fills the matching box
' and enables its label. SaveConfigMessagesPage writes only the boxes whose text differs from
' their Tag, with file commits suppressed, then commits the held writes in one step.
Imports System.IO

Partial Module modSettings
    ''' <summary>
    ''' Assigned to the scheduler's GroupID just before the message reads are queued, so those reads
    ''' are grouped under this name.
    ''' </summary>
    Public Const CSG_MESSAGES As String = "MESSAGES"


    ''' <summary>
    ''' Device file codes, one for each message. Both methods use the same code to read and to write
    ''' the message, so a code and its text box must stay paired in both places.
    ''' </summary>
    Public Const VDS_FILE_MSG_DIN1 As String = "#184"
    Public Const VDS_FILE_MSG_DIN2 As String = "#185"
    Public Const VDS_FILE_MSG_DIN3 As String = "#186"
    Public Const VDS_FILE_MSG_DIN4 As String = "#187"

    Public Const VDS_FILE_MSG_GTH As String = "#188"
    Public Const VDS_FILE_MSG_GTL As String = "#189"
    Public Const VDS_FILE_MSG_GPH As String = "#190"
    Public Const VDS_FILE_MSG_GPL As String = "#191"
    Public Const VDS_FILE_MSG_CTH As String = "#192"
    Public Const VDS_FILE_MSG_CTL As String = "#193"
    Public Const VDS_FILE_MSG_APH As String = "#194"
    Public Const VDS_FILE_MSG_APL As String = "#195"
    Public Const VDS_FILE_MSG_EXPIRED_BATT As String = "#196"
    Public Const VDS_FILE_MSG_LOW_BATT As String = "#197"
    Public Const VDS_FILE_MSG_LOW_SPACE As String = "#198"
    Public Const VDS_FILE_MSG_POWER_MODE_CHANGED As String = "#205"
    ''' <summary>
    ''' Passed as the last argument to ScheduleDeviceFileReads, together with the list of message
    ''' file codes.
    ''' </summary>
    Public Const VDS_FILE_BATCH_ALERT_MSG As String = "balrt"

    
    ''' <summary>
    ''' An empty ContextID starts the read sequence. Any other ContextID is treated as the result
    ''' for that file code: ReturnCode 1 means Response holds the file's content, and any other
    ''' value is shown as empty text.
    ''' </summary>
    Public Sub LoadConfigMessagesPage(Optional ContextID As String = "", Optional Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim strMSGResponse As String
        Dim tFld As TextBox = Nothing
        Dim tLbl As Label = Nothing

        ' When IsRunningOk fails, nothing is queued and no control is touched.
        If IsRunningOk() = False Then Exit Sub

        If ContextID.Length = 0 Then
            'Ok we can start our sequence of read commands
            'Request current settings from device...
            VDSDevice.CommandScheduler.GroupID = CSG_MESSAGES
            ' The GroupID must be set before this call so the queued reads carry the MESSAGES
            ' group. Every file code handled in the Select below is in this list.
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler,
                                    New String() {VDS_FILE_MSG_DIN1, VDS_FILE_MSG_DIN2, VDS_FILE_MSG_DIN3, VDS_FILE_MSG_DIN4,
                                              VDS_FILE_MSG_GTH, VDS_FILE_MSG_GTL, VDS_FILE_MSG_GPH, VDS_FILE_MSG_GPL,
                                              VDS_FILE_MSG_CTH, VDS_FILE_MSG_CTL, VDS_FILE_MSG_APH, VDS_FILE_MSG_APL, VDS_FILE_MSG_LOW_BATT,
                                              VDS_FILE_MSG_EXPIRED_BATT, VDS_FILE_MSG_LOW_SPACE, VDS_FILE_MSG_POWER_MODE_CHANGED},
                                    "Reading alert messages...", "", VDS_FILE_BATCH_ALERT_MSG)

        Else

            'Check whether we have a low level error or did we get a response?
            If ReturnCode = 1 Then strMSGResponse = Response Else strMSGResponse = ""

            'Someone is telling us to process a response...
            Select Case ContextID
                ' Maps the file code to its text box and label. A code outside this list leaves
                ' both Nothing, so the call changes nothing on screen. For example, ContextID
                ' "#188" selects txtConfMsgGTH and Label157.
                Case VDS_FILE_MSG_DIN1
                    tFld = frmMain.txtConfMsgDIN1
                    tLbl = frmMain.Label153

                Case VDS_FILE_MSG_DIN2
                    tFld = frmMain.txtConfMsgDIN2
                    tLbl = frmMain.Label154

                Case VDS_FILE_MSG_DIN3
                    tFld = frmMain.txtConfMsgDIN3
                    tLbl = frmMain.Label155

                Case VDS_FILE_MSG_DIN4
                    tFld = frmMain.txtConfMsgDIN4
                    tLbl = frmMain.Label156
                Case VDS_FILE_MSG_GTH
                    tFld = frmMain.txtConfMsgGTH
                    tLbl = frmMain.Label157
                Case VDS_FILE_MSG_GTL
                    tFld = frmMain.txtConfMsgGTL
                    tLbl = frmMain.Label158
                Case VDS_FILE_MSG_GPH
                    tFld = frmMain.txtConfMsgGPH
                    tLbl = frmMain.Label159
                Case VDS_FILE_MSG_GPL
                    tFld = frmMain.txtConfMsgGPL
                    tLbl = frmMain.Label160
                Case VDS_FILE_MSG_CTH
                    tFld = frmMain.txtConfMsgCTH
                    tLbl = frmMain.Label161
                Case VDS_FILE_MSG_CTL
                    tFld = frmMain.txtConfMsgCTL
                    tLbl = frmMain.Label162
                Case VDS_FILE_MSG_APH
                    tFld = frmMain.txtConfMsgAPH
                    tLbl = frmMain.Label163
                Case VDS_FILE_MSG_APL
                    tFld = frmMain.txtConfMsgAPL
                    tLbl = frmMain.Label164

                ' The labels are not numbered in case order: low battery pairs with Label166 and
                ' expired battery with Label165.
                Case VDS_FILE_MSG_LOW_BATT
                    tFld = frmMain.txtConfMsgLowBattery
                    tLbl = frmMain.Label166

                Case VDS_FILE_MSG_EXPIRED_BATT
                    tFld = frmMain.txtConfMsgExpiredBattery
                    tLbl = frmMain.Label165

                Case VDS_FILE_MSG_LOW_SPACE
                    tFld = frmMain.txtConfMsgLowSpace
                    tLbl = frmMain.Label167

                ' The power mode message pairs with Label217, not with the next number in the
                ' sequence.
                Case VDS_FILE_MSG_POWER_MODE_CHANGED
                    tFld = frmMain.txtConfMsgPowerMode
                    tLbl = frmMain.Label217
            End Select


            ' A failed read still reaches this point with strMSGResponse set to "". The box is
            ' populated with empty text and does not keep its old value.
            If tFld IsNot Nothing Then
                PopulateTextControl(tFld, strMSGResponse, strMSGResponse, True)
            End If

            If tLbl IsNot Nothing Then
                ' The label is enabled whether or not the read succeeded.
                tLbl.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Save the message strings to the device
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveConfigMessagesPage()

        ' strBoxValue is only used in the comparison with Tag. strValue is the text actually sent,
        ' which may be padded to a space.
        Dim strValue As String
        Dim strBoxValue As String
        Dim intReturnCode As Integer
        ' A Boolean despite its prefix. It records whether at least one write succeeded, which
        ' decides whether the success box is shown.
        Dim strChanged As Boolean = False

        If IsRunningOk() = False Then Exit Sub

        ' From here the writes are held and not committed one by one.
        ' DeviceFileCommitCacheIfRequested commits them together at the end, or on the failure
        ' path.
        VDSDevice.SuppressFileCommit = True

        With frmMain.txtConfMsgDIN1
            ' A Nothing Tag becomes "", so ToString below cannot fail. A box never given a Tag
            ' then counts as changed whenever it holds any text.
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            ' Tag holds the value last saved. For example, Tag "Door open" with Text "Door opened"
            ' is written, while identical text skips the device entirely.
            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                ' An empty box is sent as a single space. Tag is then set to "" and not " ", so a
                ' box that stays empty compares equal on the next save and is not rewritten.
                If strValue = "" Then strValue = " "


                ' Checked again before every write. Leaving here skips both the final commit and
                ' any message box, so writes already held stay uncommitted by this method.
                If IsRunningOk() = False Then Exit Sub

                ' A return code of 1 or more counts as success. Zero or a negative value sends
                ' control to SetFailure.
                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_DIN1, False, 0)

                If intReturnCode >= 1 Then
                    ' Tag moves to the new text only after a successful write, so a box whose
                    ' write failed still shows as changed on the next save.
                    .Tag = .Text
                    strChanged = True
                Else
                    ' The first failed write stops the sequence. The remaining boxes are not
                    ' written in this call.
                    GoTo SetFailure
                End If
            End If

        End With

        ' Same compare, pad, write and update-Tag steps as the first box, applied to the DIN2
        ' message file.
        With frmMain.txtConfMsgDIN2
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_DIN2, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgDIN3
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_DIN3, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgDIN4
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_DIN4, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        ' The compare-and-write blocks follow the declaration order of the file codes, and each
        ' block writes to the code that its box is paired with in LoadConfigMessagesPage.
        With frmMain.txtConfMsgGTH
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_GTH, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With


        With frmMain.txtConfMsgGTL
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_GTL, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        ' A failure in any block, this one included, leaves the Tags of the blocks already written
        ' at their new values. Those boxes are not resent on the next save.
        With frmMain.txtConfMsgGPH
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_GPH, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgGPL
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_GPL, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With


        With frmMain.txtConfMsgCTH
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_CTH, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgCTL
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_CTL, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgAPH
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_APH, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgAPL
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_APL, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        ' Expired battery is written before low battery here, the reverse of the order in the read
        ' list. The two are independent files, so the order has no effect on the result.
        With frmMain.txtConfMsgExpiredBattery
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_EXPIRED_BATT, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgLowBattery
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_LOW_BATT, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        With frmMain.txtConfMsgLowSpace
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_LOW_SPACE, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        ' This is the last message block. After it, no more writes are added to the held set
        ' before the single commit below.
        With frmMain.txtConfMsgPowerMode
            If .Tag Is Nothing Then .Tag = ""

            strBoxValue = .Text

            If strBoxValue <> .Tag.ToString Then

                strValue = .Text
                If strValue = "" Then strValue = " "


                If IsRunningOk() = False Then Exit Sub

                intReturnCode = VDSDevice.DeviceFileWrite(strValue, VDS_FILE_MSG_POWER_MODE_CHANGED, False, 0)

                If intReturnCode >= 1 Then
                    .Tag = .Text
                    strChanged = True
                Else
                    GoTo SetFailure
                End If
            End If

        End With

        'Commit any pending file changes
        If VDSDevice.DeviceFileCommitCacheIfRequested(True) <> 1 Then GoTo SetFailure

        ' Shown only when at least one box was written. If nothing changed, the commit still runs
        ' but the method ends without any message.
        If strChanged = True Then AppMsgBox("Alert messages successfully saved to device", MsgBoxStyle.Information, "")

        ' Keeps the success path from falling through into the failure handler below.
        Exit Sub


' Reached from a failed write or from a failed final commit. In the second case the commit is
' tried once more here, and its result is ignored.
SetFailure:
        ' The same message covers a failed write and a failed commit. The writes held before a
        ' failed write are committed.
        VDSDevice.DeviceFileCommitCacheIfRequested(True)
        ' The failure box is shown even if some messages were written and committed before the
        ' failure, so the device may hold a mix of old and new messages.
        MsgBox("Could not update messages successfully. Please check the connection and try again.", MsgBoxStyle.Critical)

    End Sub


End Module
