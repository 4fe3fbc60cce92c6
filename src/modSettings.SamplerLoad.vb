' Reads sampler and pulse output settings from the connected device and shows them on the main
' form. Each loader runs in two passes. Called with no context ID, it tags the device's command
' scheduler with a group ID and queues one read per settings file as a named batch. The scheduler
' then calls the same routine back once per file, passing the file ID as the context ID along with
' the read's text and return code. Each callback converts the text for its file, fills the
' matching text box or combo boxes, and enables the controls that belong to that file.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.IO
Imports System.Security.Cryptography
Imports System.Convert
Imports VB = Microsoft.VisualBasic

Partial Module modSettings


#Region "Register profile tasks"

    ' The group ID for loading/saving sampler options in the command scheduler.
    Public Const CSG_SAMPLER As String = "SAMPLER"

    ' The group ID for loading/saving pulse output options in the command scheduler.
    Public Const CSG_PULSE_OUTPUT As String = "PULSE_OUT"

#End Region


#Region "Constants"

    ' Sampler page
    Public Const VDS_FILE_SAMPLER_GPFF As String = "#011"

    ''' <summary>
    ''' Device file IDs. Each ID is passed to ScheduleDeviceFileReads and comes back as the
    ''' ContextID that selects the matching Case below.
    ''' </summary>
    Public Const VDS_FILE_SAMPLER_GTFF As String = "#012"
    Public Const VDS_FILE_SAMPLER_GAPFF As String = "#013"
    Public Const VDS_FILE_SAMPLER_CTFF As String = "#014"
    Public Const VDS_FILE_SAMPLER_FFC As String = "#015"

    Public Const VDS_FILE_SAMPLER_LF_PCF As String = "#240"

    Public Const VDS_FILE_SAMPLER_VCM As String = "#018"
    Public Const VDS_FILE_SAMPLER_VCD As String = "#019"

    Public Const VDS_FILE_SAMPLER_FPV As String = "#009"

    Public Const VDS_FILE_SAMPLER_SPECIFIC_GRAVITY As String = "#020"
    Public Const VDS_FILE_SAMPLER_CARBON_DIOXIDE As String = "#021"
    Public Const VDS_FILE_SAMPLER_NITROGEN As String = "#022"

    Public Const VDS_FILE_SAMPLER_AGA8_HV As String = "#241"

    Public Const VDS_FILE_SAMPLER_AUX_OUTPUT_PW As String = "#073"

    Public Const VDS_FILE_SAMPLER_LOAD_CORR_GAS_DIVISOR As String = "#040"
    Public Const VDS_FILE_SAMPLER_LOAD_UNCORR_GAS_DIVISOR As String = "#041"

    Public Const VDS_FILE_SAMPLER_DEBOUNCEMILLIS As String = "#246"
    Public Const VDS_FILE_SAMPLER_DUALREED As String = "#247"

    ' Transducer
    Public Const VDS_FILE_TRANSDUCER_BASE_PRESSURE As String = "#023"
    Public Const VDS_FILE_TRANSDUCER_BASE_TEMPERATURE As String = "#024"
    Public Const VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE As String = "#016"
    Public Const VDS_FILE_TRANSDUCER_STATIC_OFFSET As String = "#017"

    ' File batch IDs for loading batches of device settings.
    Public Const VDS_FILE_BATCH_SAMPLER As String = "bsmplr"

    ''' <summary>
    ''' Batch IDs are handed to ScheduleDeviceFileReads with each group of reads, one for the
    ''' sampler page and one for the pulse output page.
    ''' </summary>
    Public Const VDS_FILE_BATCH_PULSE_OUTPUT As String = "bpout"

#End Region


#Region "Global variables"


#End Region


#Region "Sampler"

    ''' <summary>
    ''' Handles both passes for the sampler page: it queues the reads when ContextID is empty and
    ''' decodes one file's response per callback otherwise. ReturnCode is only read here, never
    ''' assigned.
    ''' </summary>
    Sub LoadConfigSamplerPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim sResponse As String
        Dim lVal As Integer
        Dim dblVal As Double

        Dim txtControl As TextBox = Nothing
        Dim ctlEntities() As Control = {}
        Dim ctl As Control
        Dim bLoadFromFile As Boolean = False

        ' Set by the mux and fixed PCF files so that UpdateSamplerPageEnabledStates runs after
        ' their controls have been enabled.
        Dim Refresh_GPCF As Boolean = False
        Dim calcType As Integer = 0

        ' Stays True for every file except FPV, where it starts False and becomes True only for a
        ' positive fixed value. It is passed to PopulateTextControl as the last argument.
        Dim bFPVDropdownEnabled As Boolean = True
        ' AndAlso makes a missing device yield False instead of failing before the check just
        ' below.
        Dim bAGA8Supported As Boolean = (VDSDevice IsNot Nothing) AndAlso VDSDevice.SupportAGA8_GROSS

        ' Or evaluates IsRunningOk even when there is no device; either condition stops the load
        ' with nothing scheduled or shown.
        If VDSDevice Is Nothing Or IsRunningOk() = False Then
            Exit Sub
        End If

        ' An empty ContextID marks the first pass that queues the reads; the scheduler's callbacks
        ' arrive with a file ID here.
        If ContextID.Length = 0 Then
            ' Give the scheduler a group ID for what we are about to do, so it can clear out
            ' older (now redundant) messages we no longer need when we generate new ones.
            VDSDevice.CommandScheduler.GroupID = CSG_SAMPLER
            ' Hardware revision 4 and later also read the debounce and dual reed files. Older
            ' hardware gets the same list without those two.
            If VDSDevice.Device.HardwareRevision >= 4 Then
                ScheduleDeviceFileReads(VDSDevice.CommandScheduler, _
                    New String() {
                        VDS_FILE_SAMPLER_LF_PCF,
                        VDS_FILE_SAMPLER_SPECIFIC_GRAVITY,
                        VDS_FILE_SAMPLER_CARBON_DIOXIDE,
                        VDS_FILE_SAMPLER_NITROGEN,
                        VDS_FILE_SAMPLER_AGA8_HV,
                        VDS_FILE_SAMPLER_FPV,
                        VDS_FILE_TRANSDUCER_BASE_PRESSURE,
                        VDS_FILE_TRANSDUCER_BASE_TEMPERATURE,
                        VDS_FILE_SAMPLER_GPFF,
                        VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE,
                        VDS_FILE_TRANSDUCER_STATIC_OFFSET,
                        VDS_FILE_SAMPLER_GTFF,
                        VDS_FILE_SAMPLER_GAPFF,
                        VDS_FILE_SAMPLER_CTFF,
                        VDS_FILE_SAMPLER_FFC,
                        VDS_FILE_SAMPLER_VCM,
                        VDS_FILE_SAMPLER_VCD,
                        VDS_FILE_SAMPLER_DEBOUNCEMILLIS,
                        VDS_FILE_SAMPLER_DUALREED},
                     "Reading profiler settings...", "", VDS_FILE_BATCH_SAMPLER)
            Else
                ScheduleDeviceFileReads(VDSDevice.CommandScheduler, _
                    New String() {
                        VDS_FILE_SAMPLER_LF_PCF,
                        VDS_FILE_SAMPLER_SPECIFIC_GRAVITY,
                        VDS_FILE_SAMPLER_CARBON_DIOXIDE,
                        VDS_FILE_SAMPLER_NITROGEN,
                        VDS_FILE_SAMPLER_AGA8_HV,
                        VDS_FILE_SAMPLER_FPV,
                        VDS_FILE_TRANSDUCER_BASE_PRESSURE,
                        VDS_FILE_TRANSDUCER_BASE_TEMPERATURE,
                        VDS_FILE_SAMPLER_GPFF,
                        VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE,
                        VDS_FILE_TRANSDUCER_STATIC_OFFSET,
                        VDS_FILE_SAMPLER_GTFF,
                        VDS_FILE_SAMPLER_GAPFF,
                        VDS_FILE_SAMPLER_CTFF,
                        VDS_FILE_SAMPLER_FFC,
                        VDS_FILE_SAMPLER_VCM,
                        VDS_FILE_SAMPLER_VCD},
                     "Reading profiler settings...", "", VDS_FILE_BATCH_SAMPLER)
            End If
        Else
            ' Only return code 1 uses the device's text. Any other code leaves an empty string,
            ' which Val reads as 0, so a failed read still fills and enables its controls with
            ' that value.
            If ReturnCode = 1 Then
                sResponse = Response
            Else
                sResponse = ""
            End If

            ' Each Case picks the text box and the labels or combos for one file. A file ID not
            ' listed leaves both empty, so nothing on the form changes.
            Select Case ContextID
                Case VDS_FILE_SAMPLER_GPFF
                    ' Gas specific flow factor
                    dblVal = Val(sResponse)
                    sResponse = ReturnBoundedValue(dblVal, -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampGasPress
                    ctlEntities = New Control() {frmMain.Label125}

                Case VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE
                    ' 0 = absolute
                    ' 1 = gauge

                    ' Save the current type into a tag field so that we know when it changes.
                    sResponse = sResponse.ToLower

                    ' The unit labels follow the lowercased letter, for example "a" gives kPaA.
                    UpdateFixedPressureUnitControls(sResponse)
                    With frmMain.cbConfTransPressType
                        .Enabled = True
                        ' Any response other than "a", including an empty one from a failed read,
                        ' selects index 1.
                        .SelectedIndex = IIf(sResponse = "a", 0, 1)
                        .Tag = sResponse
                    End With
                    With frmMain.cbConfTransType
                        .Enabled = True
                        ' Passing through -1 before 0 makes the selection actually change even
                        ' when index 0 was already selected, so the combo's change handling runs
                        ' again.
                        .SelectedIndex = -1
                        .SelectedIndex = 0
                    End With

                    ctlEntities = New Control() {frmMain.Label180, frmMain.Label196, frmMain.Label228}

                Case VDS_FILE_TRANSDUCER_STATIC_OFFSET
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfTransAtmPressOffset
                    ctlEntities = New Control() {frmMain.Label181, frmMain.Label18}

                Case VDS_FILE_SAMPLER_GTFF
                    ' Gas temperature factor
                    sResponse = ReturnBoundedValue(Val(sResponse), -700, 700).ToString

                    txtControl = frmMain.txtConfSampGasTemp
                    ctlEntities = New Control() {frmMain.Label126}

                Case VDS_FILE_SAMPLER_GAPFF
                    dblVal = Val(sResponse)
                    sResponse = ReturnBoundedValue(dblVal, -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampAuxPress
                    ctlEntities = New Control() {frmMain.Label127}

                Case VDS_FILE_SAMPLER_CTFF
                    ' Temperature fields (gas, case and base temperature) use limits -700 and 700;
                    ' the other bounded numeric fields use -7000 and 7000.
                    sResponse = ReturnBoundedValue(Val(sResponse), -700, 700).ToString

                    txtControl = frmMain.txtConfSampCaseTemp
                    ctlEntities = New Control() {frmMain.Label128}

                Case VDS_FILE_SAMPLER_FFC
                    ' This field contains four sets of two bit configuration
                    ' fields that take the form 0 = No sampling
                    '                            1 = Sample on avg
                    '                            2 = Sample on Rise
                    '
                    ' The order of the fields is 2 bits for gas press.
                    '                            2 bits for for gas temp.
                    '                            2 bits for aux press.
                    '                            2 bits for case temp.
                    lVal = Val(sResponse)

                    Dim selItem As Integer

                    ' Sampling mux
                    selItem = (lVal And 3)
                    ' Each field is two bits, and the value 3 has no combo entry, so it falls back
                    ' to 0. For example, 9 (binary 1001) gives 1 for gas pressure, 2 for gas
                    ' temperature, and 0 for the aux and case fields.
                    If selItem > 2 Then selItem = 0
                    frmMain.cbConfSampGasPress.SelectedIndex = selItem

                    ' Flow Mux
                    selItem = (lVal >> 2) And 3
                    If selItem > 2 Then selItem = 0
                    frmMain.cbConfSampGasTemp.SelectedIndex = selItem

                    ' Aux Mux
                    selItem = (lVal >> 4) And 3
                    If selItem > 2 Then selItem = 0
                    frmMain.cbConfSampAuxPress.SelectedIndex = selItem

                    ' Ext Mux
                    selItem = (lVal >> 6) And 3
                    If selItem > 2 Then selItem = 0
                    frmMain.cbConfSampCaseTemp.SelectedIndex = selItem

                    ctlEntities = New Control() { _
                        frmMain.cbConfSampGasPress, _
                        frmMain.cbConfSampGasTemp, _
                        frmMain.cbConfSampAuxPress, _
                        frmMain.cbConfSampCaseTemp _
                        }

                    ' The four combos enabled here are followed by a call to
                    ' UpdateSamplerPageEnabledStates after the enable loop.
                    Refresh_GPCF = True

                Case VDS_FILE_SAMPLER_LF_PCF
                    dblVal = Val(sResponse)
                    ' Zero selects index 0 and any non-zero value selects index 1. The text box
                    ' gets the parsed number without bounding, so unreadable text shows 0.
                    frmMain.cbConfSampFixedPCF.SelectedIndex = IIf(dblVal = 0, 0, 1)
                    sResponse = dblVal.ToString

                    txtControl = frmMain.txtConfSampFixedPCF
                    ctlEntities = New Control() {frmMain.Label171, frmMain.cbConfSampFixedPCF}

                    Refresh_GPCF = True

                Case VDS_FILE_SAMPLER_VCM
                    ' Volume convertion multipler for wet gas.
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampVolMult
                    ctlEntities = New Control() {frmMain.Label129}

                Case VDS_FILE_SAMPLER_DEBOUNCEMILLIS
                    ' The device text is shown as received, with no parsing or bounding.
                    txtControl = frmMain.txtConfSampDebounce
                    ctlEntities = New Control() {frmMain.Label276}

                Case VDS_FILE_SAMPLER_DUALREED
                    ' Only a trimmed "1" checks the box; anything else, including a failed read,
                    ' clears it. No text box is filled for this file.
                    frmMain.cbDualReed.Checked = (Trim(sResponse) = "1")
                    ctlEntities = New Control() {frmMain.cbDualReed}

                Case VDS_FILE_SAMPLER_VCD
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampVolDiv
                    ctlEntities = New Control() {frmMain.Label130}

                Case VDS_FILE_SAMPLER_SPECIFIC_GRAVITY
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampSpecG
                    ctlEntities = New Control() {frmMain.Label131}

                Case VDS_FILE_SAMPLER_CARBON_DIOXIDE
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampCO2
                    ctlEntities = New Control() {frmMain.Label132, frmMain.Label178}

                Case VDS_FILE_SAMPLER_NITROGEN
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfSampNitrogen
                    ctlEntities = New Control() {frmMain.Label133, frmMain.Label179}

                Case VDS_FILE_SAMPLER_AGA8_HV
                    ' The long string of Heating Values.
                    If sResponse <> "" Then
                        ' Negative values are shown as positive, for example -1050 shows as 1050.
                        sResponse = System.Math.Abs(Val(sResponse)).ToString
                        txtControl = frmMain.txtConfSampGrossHeatingValue
                        ctlEntities = New Control() {frmMain.Label115, frmMain.Label111}
                        bLoadFromFile = True
                    End If

                Case VDS_FILE_TRANSDUCER_BASE_PRESSURE
                    sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString

                    txtControl = frmMain.txtConfTransBasePress
                    ctlEntities = New Control() {frmMain.Label134, frmMain.Label121}

                Case VDS_FILE_TRANSDUCER_BASE_TEMPERATURE
                    sResponse = ReturnBoundedValue(Val(sResponse), -700, 700).ToString

                    txtControl = frmMain.txtConfTransBasetemp
                    ctlEntities = New Control() {frmMain.Label135, frmMain.Label122}

                Case VDS_FILE_SAMPLER_FPV
                    ' FPV calculation type.
                    calcType = 1
                    ' The defaults give calcType 1 with the text showing N/A. On firmware that
                    ' supports fixed FPV, a positive value gives calcType 0 and stays visible.
                    ' With AGA8 support, -1 gives 2 and -2 gives 3. Zero and other negatives keep
                    ' 1. Only calcType 0 shows the number, so -2 with AGA8 selects index 3 and
                    ' displays N/A.
                    bFPVDropdownEnabled = False
                    If FirmwareSupportsFixedFPV(VDSSettings.Device.FirmwareVersion) Then
                        sResponse = ReturnBoundedValue(Val(sResponse), -7000, 7000).ToString
                        If Val(sResponse) > 0 Then
                            calcType = 0
                            bFPVDropdownEnabled = True
                        ElseIf Val(sResponse) < 0 Then
                            If bAGA8Supported Then
                                If Val(sResponse) = -1 Then
                                    calcType = 2
                                ElseIf Val(sResponse) = -2 Then
                                    calcType = 3
                                End If
                            Else
                                ' Without AGA8 support, a negative value only raises this warning
                                ' and calcType stays 1.
                                AppMsgBox("This device was configured to use AGA8 but cannot support it due to missing configuration files.  To regenerate these files, reboot the device, disconnect Gas Explorer, then reconnect.", MsgBoxStyle.Exclamation, "")
                            End If
                        End If
                        ' The label and combo are enabled only on firmware that supports fixed
                        ' FPV. Otherwise nothing is enabled and the text box shows N/A.
                        ctlEntities = New Control() {frmMain.Label105, frmMain.cbConfSampFPV}
                    End If

                    If bFPVDropdownEnabled = False Then
                        sResponse = "N/A"
                    End If

                    With frmMain.cbConfSampFPV
                        .SelectedIndex = calcType
                        ' Tag holds the same index that was just selected.
                        .Tag = calcType
                    End With

                    txtControl = frmMain.txtConfSampFPV

            End Select

            ' Counts each AGA8 heating value file that arrived with a non-empty response.
            If bLoadFromFile And VDSDevice IsNot Nothing Then
                VDSDevice.Increment_AGA8_FileCount()
            End If

            ' Update the text field, if present.
            If txtControl IsNot Nothing Then
                PopulateTextControl(txtControl, sResponse, sResponse, bFPVDropdownEnabled)
            End If

            ' Controls are enabled one file at a time as each callback arrives, so a file whose
            ' callback never comes leaves its controls untouched here.
            For Each ctl In ctlEntities
                ctl.Enabled = True
            Next

            ' Runs only after the mux or fixed PCF files, once their controls are enabled.
            If Refresh_GPCF Then
                frmMain.UpdateSamplerPageEnabledStates()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets both fixed pressure unit labels from the transducer letter. An unexpected letter is
    ''' shown between question marks, so "x" gives kPa?x? and an empty response gives kPa??.
    ''' </summary>
    Public Sub UpdateFixedPressureUnitControls(ByVal transducerType As String)
        Dim units As String

        Select Case transducerType
            Case "a"
                units = "kPaA"

            Case "g"
                units = "kPaG"

            Case Else
                units = "kPa?" & transducerType & "?"

        End Select

        frmMain.lbUnitsPressureFixed.Text = units
        frmMain.lbUnitsPressureFixedAux.Text = units
    End Sub

#End Region


#Region "Pulse Output"

    ''' <summary>
    ''' Follows the same two-pass pattern as the sampler loader for the three pulse output files,
    ''' under its own scheduler group and batch ID. ReturnCode is only read.
    ''' </summary>
    Sub LoadConfigPulseOutputPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim sResponse As String
        Dim lVal As Integer
        Dim lMode As Integer

        Dim txtControl As TextBox = Nothing
        Dim ctlEntities() As Control = {}
        Dim ctl As Control
        Dim bLoadFromFile As Boolean = False

        If VDSDevice Is Nothing Or IsRunningOk() = False Then
            Exit Sub
        End If

        If ContextID.Length = 0 Then
            ' Give the scheduler a group ID for what we are about to do, so it can clear out
            ' older (now redundant) messages we no longer need when we generate new ones.
            VDSDevice.CommandScheduler.GroupID = CSG_PULSE_OUTPUT
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, _
                New String() {
                    VDS_FILE_SAMPLER_LOAD_CORR_GAS_DIVISOR,
                    VDS_FILE_SAMPLER_LOAD_UNCORR_GAS_DIVISOR,
                    VDS_FILE_SAMPLER_AUX_OUTPUT_PW},
                 "Reading pulse output settings...", "", VDS_FILE_BATCH_PULSE_OUTPUT)
        Else
            ' As on the sampler page, any return code other than 1 is treated as an empty
            ' response, which Val parses as 0.
            If ReturnCode = 1 Then
                sResponse = Response
            Else
                sResponse = ""
            End If

            Select Case ContextID
                Case VDS_FILE_SAMPLER_AUX_OUTPUT_PW
                    ' The pulse width is passed to ReturnBoundedValue with limits 1 and 10000, so
                    ' a failed read hands it 0.
                    sResponse = ReturnBoundedValue(Val(sResponse), 1, 10000).ToString

                    txtControl = frmMain.txtConfSampAuxOutPulse
                    ctlEntities = New Control() { _
                        frmMain.Label176, _
                        frmMain.Label177 _
                        }

                Case VDS_FILE_SAMPLER_LOAD_CORR_GAS_DIVISOR
                    lVal = Val(sResponse)

                    ' Bits 14 and up hold the relay mode, and the low 14 bits (masked by 16383)
                    ' hold the divisor. For example, 16484 gives mode 1 and divisor 100.
                    lMode = lVal >> 14

                    lVal = lVal And 16383
                    sResponse = lVal.ToString

                    With frmMain.cbConfSampCorrRelay
                        ' The mode goes straight to SelectedIndex with no range check, and Tag
                        ' keeps the same value.
                        .SelectedIndex = lMode
                        .Tag = lMode
                    End With

                    txtControl = frmMain.txtConfSampCorrDiv
                    ctlEntities = New Control() { _
                        frmMain.Label211, _
                        frmMain.Label213, _
                        frmMain.Label137, _
                        frmMain.cbConfSampCorrRelay _
                        }

                Case VDS_FILE_SAMPLER_LOAD_UNCORR_GAS_DIVISOR
                    lVal = Val(sResponse)

                    ' Uses the same packing as the corrected divisor: the mode comes from bit 14
                    ' up and the divisor from the low 14 bits.
                    lMode = lVal >> 14

                    lVal = lVal And 16383
                    sResponse = lVal.ToString

                    With frmMain.cbConfSampUCorrRelay
                        .SelectedIndex = lMode
                        .Tag = lMode
                    End With

                    txtControl = frmMain.txtConfSampUCorrDiv
                    ctlEntities = New Control() { _
                        frmMain.Label212, _
                        frmMain.Label214, _
                        frmMain.Label138, _
                        frmMain.cbConfSampUCorrRelay _
                        }

            End Select

            ' Update the text field, if present.
            If txtControl IsNot Nothing Then
                PopulateTextControl(txtControl, sResponse, sResponse, True)
            End If

            ' Each pulse output file enables its own labels and relay combo as its callback
            ' arrives, including after a failed read.
            For Each ctl In ctlEntities
                ctl.Enabled = True
            Next

            If bLoadFromFile Then
                frmMain.UpdateSamplerPageEnabledStates()
            End If

        End If

    End Sub

#End Region


End Module
