' Connects the application to a gas meter over the channel chosen on the main form, and keeps the
' status bar, progress indicator and focus in step with that work. ConnectToDevice copies the
' form's connection fields into Config and may open one shared modem or network stream. It then
' tries the Inline845, Inline846 and VDS3000 device types in that order, and each later type is
' tried only while GasMeter is still Nothing; ZigBee goes straight to the VDS3000 step.
' DisplayStatus builds the status text from the caller's message, the shared stream's modem status
' and GasMeter's own status. ProgressScrollOnOff shows or hides the marquee bar, tracking
' overlapping callers so one caller cannot hide the bar while another still needs it.
Option Explicit On

Imports System.Threading

Partial Module modGlobal

  ''' <summary>
  ''' Keys read from the device's special configuration string to set Inline845 send timing; a
  ''' missing key yields "0".
  ''' </summary>
  Public Const FN_INTERVAL_BURST As String = "INTBRST"
  Public Const FN_INTERVAL_SEND_BYTE As String = "INTBYTE"
  Public Const FN_MAX_COUNT_BURST As String = "CNTBRST"

  ''' <summary>
  ''' Device-type codes matched against the CODE column of DeviceTypeRecords and compared with
  ''' Config.ExpectedDeviceType; ConnectToDevice tries them in the order 845, 846, 3000, not in
  ''' declaration order.
  ''' </summary>
  Public Const STR_DEVICE_TYPE_3000 As String = "3000"
  Public Const STR_DEVICE_TYPE_846 As String = "846"
  Public Const STR_DEVICE_TYPE_845 As String = "845"

  ''' <summary>
  ''' Device-type table keyed by CODE: a type is only attempted when its record exists, and its
  ''' DETECTONCONNECT column (default "1") decides whether it is probed when no specific type is
  ''' expected.
  ''' </summary>
  Public DeviceTypeRecords As CTextRecord

  ' Used to display mini-status counter-part text overwrite on left side of
  ' status bar while the something like "Reading Data" flashes on the right

  ' Forces to user to setup the basics (connection wise) first.

  ' Auto-Exec mode. Under this mode, the application runs in a simple
  ' mode - executing across all the "enabled" sites and performing the
  ' defined operation(s) when one or more devices at this site match the
  ' call back time.
  Public SettingsSchedulerTextRecord As CTextRecord

  ' Our gasmeter...

  ' Navigation map used to drive the navigation buttons.
  Public NavMapCtrls As ClassNavMapPageData

  ' A handle that can be used to quickly determine whether or not the meter is enabled
  ' without checking GasMeter for null each time.

  ' Default break char

  ' Determines whether or not the auto-exec engine is running or not.



  Public Sub ConnectToDevice()
    ' Runs one connection attempt end to end. It leaves either GasMeter set and the UI marked
    ' connected, or everything torn down with the error reported. errorMessage845 is the shared
    ' error buffer for all device types: once it holds text, later device types are skipped, and a
    ' leading vbCr marks a message that is already fully composed. The GoTo Disconnect exits
    ' happen before ConnectingToDevice is set, so they need no cleanup beyond refocusing the
    ' connect button.
    Dim Text As String
    Dim ErrorMessageETI As String
    Dim PortName As String
    Dim boolZigbeeDetectOnConnect846 As Boolean
    Dim boolZigbeeDetectOnConnect845 As Boolean
    Dim boolZigbeeDetectOnConnect3000 As Boolean
    Dim strCommStartCaption As String
    Dim intCount As Integer
    Dim SpecialConfigString As CTextRecord
    Dim intConnectAttempts As Integer
    Dim TimeoutConnectivity As Single
    Dim boolCommFailed As Boolean

    Dim errorMessage845 As String

    Dim DeviceDetectString As String

    Dim ErrorMessageModem As String
    Dim NetworkHost As String
    Dim NetworkPort As String
    Dim CurrentStatusText As String

    ' Start with a blank error buffer 
    errorMessage845 = ""
    ErrorMessageETI = ""
    PortName = ""
    ErrorMessageModem = ""
    DeviceDetectString = ""
    NetworkHost = ""
    NetworkPort = ""

    ' Detect the device on connect? 
    boolZigbeeDetectOnConnect3000 = (CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_3000, False, False, CompareMethod.Binary) IsNot Nothing) AndAlso (CTextRecord.LookUpValue(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_3000, "DETECTONCONNECT", "1", CompareMethod.Binary) = "1")
    boolZigbeeDetectOnConnect845 = (CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_845, False, False, CompareMethod.Binary) IsNot Nothing) AndAlso (CTextRecord.LookUpValue(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_845, "DETECTONCONNECT", "1", CompareMethod.Binary) = "1")
    boolZigbeeDetectOnConnect846 = (CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_846, False, False, CompareMethod.Binary) IsNot Nothing) AndAlso (CTextRecord.LookUpValue(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_846, "DETECTONCONNECT", "1", CompareMethod.Binary) = "1")

    ' Defaults are one attempt and no detect timeout; the modem channel raises attempts to 3, and
    ' automatic mode overrides both further down.
    intConnectAttempts = 1
    TimeoutConnectivity = 0.0#

    ' Status text saved so it can be restored if the connection fails.
    CurrentStatusText = gStatusMsg
    SuppressNotRespondingDialog = False

    strCommStartCaption = ""

    ' Update the screen 
    frmMain.Refresh()

    ' This is used when initially connecting to a device but then upgrading its firmware
    ' so that we only download the profile data.
    DidMoreThanJustDownloadProfileData = False

    Config.SelectedChannel = ReturnSelectedChannel()

    With frmMain
      ' For ZigBee the dongle list is re-checked before use. A placeholder entry triggers a fresh
      ' scan. A dongle that no longer answers on its listed port aborts the attempt, after a
      ' rescan so the list matches what is plugged in.
      If Config.SelectedChannel = CComStream.Channels.ZIGBEE Then
        If .cbConZigbee.SelectedItem.ToString = STR_ZIGBEE_DONGLES_NOT_DETECTED Then
          ZigbeePortDetector.Refresh(True, 1)
          UpdateZigbeeControls()
        Else
          ' Check to see if device is still on the same COM port... 
          If Not ZigbeePortDetector.DetectOnPort(.cbConZigbee.SelectedItem.ToString) Then
            PortName = .cbConZigbee.SelectedItem.ToString
            ZigbeePortDetector.Refresh(True, 1)
            UpdateZigbeeControls()
            AppMsgBox("ZigBee dongle not responding on port " & PortName, MsgBoxStyle.Critical, "")
            GoTo Disconnect
          End If
        End If
        ' Waits for the scan started by Refresh to finish so the combo box is rebuilt before its
        ' selection is read again; this blocks the UI thread in 10 ms steps.
        While ZigbeePortDetector.IsDetecting
          Thread.Sleep(10)
        End While
        ' Update the control once more 
        UpdateZigbeeControls()

        If (.cbConZigbee.SelectedItem.ToString = STR_ZIGBEE_DONGLES_NOT_DETECTED) Then
          AppMsgBox("You must insert a ZigBee dongle to connect to a VDS3000", MsgBoxStyle.Exclamation, "")
          GoTo Disconnect
        End If
      End If

      ' Setup the connection paramters 
      Select Case Config.SelectedChannel
        ' Copies form fields into Config, which SaveConfigData persists below, and into the locals
        ' passed to the device constructors; locals for channels that are not selected stay empty.
        Case CComStream.Channels.NETWORK
          Config.NetworkHost = .txtConNetworkHost.Text
          Config.NetworkPort = .txtConNetworkPort.Text
          NetworkHost = Config.NetworkHost
          NetworkPort = Config.NetworkPort

        Case CComStream.Channels.RS232
          Config.SerialPortName = .cbConSerial.SelectedItem.ToString
          PortName = Config.SerialPortName

        Case CComStream.Channels.ZIGBEE
          Config.ZigBeePortName = .cbConZigbee.SelectedItem.ToString

        Case CComStream.Channels.MODEM
          Config.ModemPortName = .cbConModem.SelectedItem.ToString
          Config.ModemInitString = .txtConModemInitString.Text
          Config.ModemDialinNumber = .txtConModemPhone.Text
          PortName = Config.ModemPortName
          ' For the modem channel the dial-in number and init string travel in ErrorMessageModem
          ' and DeviceDetectString, which are passed by position to CComStream, CInline845 and
          ' CInline846.
          ErrorMessageModem = Config.ModemDialinNumber
          DeviceDetectString = Config.ModemInitString
          intConnectAttempts = 3

      End Select
    End With

    ' Detect if the device is connected
    If Config.SelectedChannel = CComStream.Channels.ZIGBEE Then
      ' Second dongle check, after the port name is committed; on success VDS3000 detection is
      ' forced on, because ZigBee jumps straight to the VDS3000 section at SkipCommStuff.
      If Not ZigbeePortDetector.DetectOnPort(Config.ZigBeePortName) Then
        ' Refresh the ZigBee port list...
        ZigbeePortDetector.Refresh(True, 1)
        UpdateZigbeeControls()

        ' Abort the connection attempt... 
        AppMsgBox("ZigBee dongle not responding on port " & Config.ZigBeePortName, MsgBoxStyle.Critical, "")
        GoTo Disconnect
      End If

      boolZigbeeDetectOnConnect3000 = True
    End If

    ' Gives the log a provisional identity before the device is known, preferring the expected
    ' serial, then "T:" plus the phone number, then "N:" plus the host; on success it is replaced
    ' with the device's serial number.
    If LogConsole IsNot Nothing Then
      If Config.ExpectedSerialNo <> "" Then
        LogConsole.DeviceIdentifier = Config.ExpectedSerialNo
      ElseIf Config.ModemDialinNumber <> "" Then
        LogConsole.DeviceIdentifier = "T:" & Config.ModemDialinNumber
      ElseIf Config.NetworkHost <> "" Then
        LogConsole.DeviceIdentifier = "N:" & Config.NetworkHost
      End If
    End If

    ' Take care of the timeout and retries...
    If ModeAutomaticOperation Then
      ' In automatic mode the scheduler's CNTRETRY value sets the attempt count, e.g. "abc" gives
      ' Val 0 and is raised to 1. The 5 second timeout turns on the VDS3000 Detect step.
      intConnectAttempts = CInt(Val(SettingsSchedulerTextRecord.Value("CNTRETRY", "3")))
      If intConnectAttempts < 1 Then intConnectAttempts = 1
      TimeoutConnectivity = 5.0#
    End If

    ' Save the current configuration settings at this point...
    SaveConfigData()

    ' Tell the user we're opening the communications port
    DisplayStatus("Opening communications....")

    ' Disable the buttons for the time being.
    ConnectingToDevice = True

    ' Set device to nothing
    GasMeter = Nothing

    ' Update the connect button
    frmMain.UpdateConnectButton()

    ' ZigBee opens no shared stream and skips Inline845/846 detection entirely.
    If Config.SelectedChannel = CComStream.Channels.ZIGBEE Then
      GoTo SkipCommStuff
    End If
    ' Modem and network links are opened once here so every device type probes over the same link.
    ' On failure the message is recorded, the stream dropped and boolCommFailed set, so no device
    ' detection runs.
    If CommStreamModemShared Is Nothing Then
      If Config.SelectedChannel = CComStream.Channels.MODEM Or Config.SelectedChannel = CComStream.Channels.NETWORK Then  ' We need to establish the modem connection here and let the device use it
        CommStreamModemShared = New CComStream("", "", "", PortName, ErrorMessageModem, DeviceDetectString, 0, NetworkHost, NetworkPort)
        CommStreamModemShared.BaudRateRS232 = 9600
        If CommStreamModemShared.Open(Config.SelectedChannel, 3) <> 1 Then
          If Not boolConnectionCancelled Then
            ' The lead-in is blank outside Manual mode, so only the stream's own error text is
            ' carried into the buffer.
            Text = vbCr & CStr(IIf(ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual, "Failed to connect via " & CStr(IIf(Config.SelectedChannel = CComStream.Channels.MODEM, "modem", "network")), ""))
            errorMessage845 = JoinText(Text, CommStreamModemShared.ErrorMessage, ":" & vbCrLf)
          End If
          CommStreamModemShared = Nothing
          boolCommFailed = True
        End If
      ElseIf 0 And APP_MODE = APPMODES.INTERNAL And Config.SelectedChannel = CComStream.Channels.RS232 Then   ' strictly for experimentation
        CommStreamModemShared = New CComStream(PortName, "", "", "", "", "", 0, "", "")
        CommStreamModemShared.BaudRateRS232 = 2400
        Dim x As Integer = CommStreamModemShared.Open(Config.SelectedChannel, 1)
        If x <> 1 Then
          If Not boolConnectionCancelled Then
            Text = vbCr & CStr(IIf(ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual, "Failed to connect via RS232", ""))
            errorMessage845 = JoinText(Text, CommStreamModemShared.ErrorMessage, ":" & vbCrLf)
          End If
          CommStreamModemShared = Nothing
          boolCommFailed = True
        End If
        MsgBox("Result from opening RS232 port is: " & x)
      End If
    End If

    ' Device probing runs only if the user has not cancelled and the shared link, where one was
    ' needed, opened.
    If Not boolConnectionCancelled And Not boolCommFailed Then
      If CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_845, False, False, CompareMethod.Binary) IsNot Nothing Then
        ' Inline845 is tried when it is the expected type, or when no type is expected and its
        ' detect-on-connect flag is set; the inner test rules out a different expected type
        ' combined with the flag.
        If GasMeter Is Nothing And Not boolConnectionCancelled And (Config.ExpectedDeviceType = STR_DEVICE_TYPE_845 OrElse boolZigbeeDetectOnConnect845) Then
          ErrorMessageETI = ""

          ' If we're detecing all we want to make sure we don't try to detect on 845
          ' if there was an error on connecting originally.
          If errorMessage845.Length = 0 And (Config.ExpectedDeviceType.Length = 0 Or Config.ExpectedDeviceType = STR_DEVICE_TYPE_845) Then
            Try
              Inline845 = New CInline845(PortName,
                                         ErrorMessageModem,
                                         DeviceDetectString,
                                         CommStreamModemShared,
                                         NetworkHost,
                                         NetworkPort)
              ' Special-config keys override send timing, and LockIntervals is set only when such
              ' a string exists.
              If VDSSettings.Device.SpecialConfigString.Length > 0 Then
                SpecialConfigString = New CTextRecord(VDSSettings.Device.SpecialConfigString, True, True, True)
                Inline845.IntervalSendByte = CInt(Val(SpecialConfigString.Value(FN_INTERVAL_SEND_BYTE, "0")))
                Inline845.IntervalBurst = CInt(Val(SpecialConfigString.Value(FN_INTERVAL_BURST, "0")))
                Inline845.MaxCountBurstPacket = CInt(Val(SpecialConfigString.Value(FN_MAX_COUNT_BURST, "0")))
                Inline845.LockIntervals = True
              End If
              ' For strings, <> Nothing is also false for an empty string. A value over 255 makes
              ' CByte throw, and the empty Catch leaves the device's default slave address;
              ' non-numeric text gives Val 0.
              If VDSSettings.Device.AddressSlave <> Nothing Then
                If VDSSettings.Device.AddressSlave.Length > 0 Then
                  Try
                    Inline845.AddressSlave = CByte(Val(VDSSettings.Device.AddressSlave))
                  Catch ex As Exception
                  End Try
                End If
              End If

              intCount = 0
              ' The loop ends when Inline845 connects (Exit Do) or is set to Nothing. A failed
              ' Connect is retried only while 845 was explicitly expected, nothing was cancelled
              ' and attempts remain. With 3 attempts, the third failure stores the error, closes
              ' the object and clears it. When another type or no type is expected, one failure
              ' ends the loop.
              Do Until Inline845 Is Nothing
                intCount = intCount + 1
                frmMain.HandleDetectDialogList(modGlobal.STR_DEVICE_TYPE_845, Config.ExpectedDeviceType)
                strCommStartCaption = "Detecting Inline845"
                ' Attempt 1 shows "Detecting Inline845..."; attempt 2 of 3 shows "Detecting
                ' Inline845 (attempt 2 of 3)...".
                If intCount = 1 Then
                  strCommStartCaption &= "..."
                Else
                  strCommStartCaption = strCommStartCaption & " (attempt " & intCount & " of " & intConnectAttempts & ")..."
                End If
                DisplayStatus(strCommStartCaption)

                ' A return of 1 without IsConnected ends the loop with no error message recorded.
                If Inline845.Connect(Config.ExpectedSerialNo, BareBonesConnection) = 1 Then
                  If Inline845.IsConnected Then
                    ErrorMessageETI = ""
                    UpdateDeviceInfo()
                    Exit Do
                  Else
                    Inline845 = Nothing
                  End If
                ElseIf Inline845 IsNot Nothing Then
                  If Config.ExpectedDeviceType <> STR_DEVICE_TYPE_845 Or boolConnectionCancelled Or intCount = intConnectAttempts Then
                    ErrorMessageETI = Inline845.ErrorMessage
                    Inline845.Close()
                    Inline845 = Nothing
                  End If
                End If
              Loop

              ' GasMeter stays Nothing when the loop ended by clearing Inline845.
              GasMeter = Inline845
            Catch ex As Exception
              ' Exceptions land in the shared buffer, which also stops the later device types from
              ' being tried.
              errorMessage845 = ex.Message
            End Try

            ' Only when a specific type was expected are the buffer and the device error combined
            ' here; otherwise the device error alone stays in ErrorMessageETI for the final
            ' message.
            If GasMeter Is Nothing And Config.ExpectedDeviceType.Length > 0 Then
              ErrorMessageETI = vbCr & JoinTextArray(New String() {errorMessage845, ErrorMessageETI}, " ", True, True)
            End If
          End If
        End If
      End If

      If CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_846, False, False, CompareMethod.Binary) IsNot Nothing Then
        If GasMeter Is Nothing And Not boolConnectionCancelled And (Config.ExpectedDeviceType = STR_DEVICE_TYPE_846 OrElse boolZigbeeDetectOnConnect846) Then
          ' Same gating and retry rules as the Inline845 block; an earlier error, including one
          ' from 845, suppresses this attempt.
          ErrorMessageETI = ""

          If errorMessage845.Length = 0 And (Config.ExpectedDeviceType.Length = 0 Or Config.ExpectedDeviceType = STR_DEVICE_TYPE_846) Then
            Try
              Inline846 = New CInline846(PortName,
                                         ErrorMessageModem,
                                         DeviceDetectString,
                                         CommStreamModemShared,
                                         NetworkHost,
                                         NetworkPort)
              If VDSSettings.Device.AddressSlave <> Nothing Then
                If VDSSettings.Device.AddressSlave.Length > 0 Then
                  Try
                    Inline846.AddressSlave = CByte(Val(VDSSettings.Device.AddressSlave))
                  Catch ex As Exception
                  End Try
                End If
              End If

              intCount = 0
              Do Until Inline846 Is Nothing
                intCount = intCount + 1
                frmMain.HandleDetectDialogList(modGlobal.STR_DEVICE_TYPE_846, Config.ExpectedDeviceType)
                strCommStartCaption = "Detecting Inline846"
                If intCount = 1 Then
                  strCommStartCaption &= "..."
                Else
                  strCommStartCaption = strCommStartCaption & " (attempt " & intCount & " of " & intConnectAttempts & ")..."
                End If
                DisplayStatus(strCommStartCaption)

                ' Unlike Inline845, Connect takes no expected serial number or bare-bones flag.
                If Inline846.Connect() = 1 Then
                  If Inline846.IsConnected Then
                    ErrorMessageETI = ""
                    UpdateDeviceInfo()
                    Exit Do
                  Else
                    Inline846 = Nothing
                  End If
                ElseIf Inline846 IsNot Nothing Then
                  If Config.ExpectedDeviceType <> STR_DEVICE_TYPE_846 Or boolConnectionCancelled Or intCount = intConnectAttempts Then
                    ErrorMessageETI = Inline846.ErrorMessage
                    Inline846.Close()
                    Inline846 = Nothing
                  End If
                End If
              Loop

              GasMeter = Inline846
            Catch ex As Exception
              ' Errors from this block also go into errorMessage845, the shared buffer.
              errorMessage845 = ex.Message
            End Try

            If GasMeter Is Nothing And Config.ExpectedDeviceType.Length > 0 Then
              ErrorMessageETI = vbCr & JoinTextArray(New String() {errorMessage845, ErrorMessageETI}, " ", True, True)
            End If
          End If
        End If
      End If
    End If

' Reached directly for ZigBee; for other channels it follows the serial, modem or network probes.
SkipCommStuff:
    ' Connect to VDS3000? 
    If CTextRecord.Find(DeviceTypeRecords, "CODE", modGlobal.STR_DEVICE_TYPE_3000, False, False, CompareMethod.Binary) IsNot Nothing Then
      If GasMeter Is Nothing And Not boolConnectionCancelled And (Config.ExpectedDeviceType = STR_DEVICE_TYPE_3000 OrElse boolZigbeeDetectOnConnect3000) Then
        ' Skipped if any earlier step recorded an error or a different type is expected.
        If errorMessage845.Length = 0 And (Config.ExpectedDeviceType.Length = 0 Or Config.ExpectedDeviceType = STR_DEVICE_TYPE_3000) Then
          ErrorMessageETI = ""

          Try
            frmMain.HandleDetectDialogList(modGlobal.STR_DEVICE_TYPE_3000, Config.ExpectedDeviceType)
            DisplayStatus("Attempting to detect VDS3000...")

            ' Unlike the inline devices, the VDS3000 takes its settings straight from Config, plus
            ' the shared stream and the ZigBee channel typed on the form (non-numeric text gives
            ' 0).
            VDSDevice = New CVDS3000(Config.SerialPortName,
                                     Config.ZigBeePortName,
                                     VDSSettings.Device.SerialNo,
                                     Config.ModemPortName,
                                     Config.ModemDialinNumber,
                                     Config.ModemInitString,
                                     Config.SelectedChannel,
                                     Config.LoginPassword,
                                     CInt(Val(frmMain.txtZigbeeChannel.Text)),
                                     CommStreamModemShared,
                                     Config.NetworkHost,
                                     Config.NetworkPort)

            ' Detect the VDS3000
            If TimeoutConnectivity > 0 And CommStreamModemShared IsNot Nothing Then
              If Not VDSDevice.Detect(TimeoutConnectivity) Then
                errorMessage845 = "Device (VDS3000) not detected (within " & TimeoutConnectivity & " seconds)"
                VDSDevice = Nothing
              Else
                Beep()
              End If
            End If
            ' Do not do anything if we don't find a VDS3000

            If VDSDevice IsNot Nothing Then
              ' The timeout, 0 in manual mode, is passed on before activation.
              VDSDevice.TimeoutConnectivity = TimeoutConnectivity
              VDSDevice.ActivateConnection()
              ' Set the device
              GasMeter = VDSDevice
              ErrorMessageETI = ""
              ' Here is the command scheduler
              CommandScheduler3000 = VDSDevice.CommandScheduler
            End If
          Catch ex As Exception
            ' Notify of an unknown error
            ErrorMessageETI = ex.Message
          End Try

          If GasMeter Is Nothing And Config.ExpectedDeviceType.Length > 0 Then
            ' Builds an "Expected VDS3000: ..." message that joins the buffer and the exception
            ' text with ". ".
            ErrorMessageETI = vbCr & "Expected VDS3000: " & JoinTextArray(New String() {errorMessage845, ErrorMessageETI}, ". ", True, True)
          End If
        End If
      End If
    End If

    ' Success path; the detect dialog list is cleared here only for inline devices.
    If GasMeter IsNot Nothing Then
      If VDSDevice Is Nothing Then
        ' Turn off the detect dialog list 
        frmMain.HandleDetectDialogList("", "")
      End If

      ' Used by the command scheduler
      TaskScheduler = GasMeter.TaskScheduler

      If boolSaveDeviceSiteData Then
        ' Save the device data
        SetupDeviceDirectory(True, True, False, False)
        ' Reset the flag
        boolSaveDeviceSiteData = False
      End If

      ' MaintainOpenConnection is turned off and the module's shared-stream reference is cleared,
      ' so the next ConnectToDevice creates a new stream.
      GasMeter.MaintainOpenConnection = False

      ' If we're here, we have supposedly connected to the device
      CommStreamModemShared = Nothing

      ' The form is pointed at the device's own stream, and the enabled flag and device type are
      ' cached so other code need not test GasMeter.
      frmMain.ActiveComStream = GasMeter.CommStream

      IsGasMeterEnabled = GasMeter.IsEnabled
      GasMeterDeviceType = GasMeter.DeviceType

      If IsGasMeterEnabled Then
        ' This enables the connect button, which we should.
        frmMain.UpdateConnectButton()
      End If

      If LogConsole IsNot Nothing Then
        If GasMeter IsNot Nothing Then
          LogConsole.DeviceIdentifier = GasMeter.SerialNumber
        End If
      End If
    Else
      ' Failure path: a cancelled attempt adds no text. Otherwise, unless the buffer already
      ' starts with vbCr, the final message is composed from a lead-in, ErrorMessageETI and the
      ' buffer, joined with ". ".
      If boolConnectionCancelled Then

      ElseIf Not errorMessage845.StartsWith(vbCr) Then
        ' Notify the user that we can not connect to the device...
        If ErrorMessageETI = "" And errorMessage845 = "" And Config.SelectedChannel = CComStream.Channels.ZIGBEE And Not boolZigbeeDetectOnConnect3000 Then
          errorMessage845 = vbCr & JoinTextArray(New String() {"Cannot connect to VDS3000 because 'auto-detect' is disabled", ErrorMessageETI, errorMessage845}, ". ", True, True)
        Else
          ' Outside Manual mode the lead-in is blank.
          errorMessage845 = vbCr & JoinTextArray(New String() {CStr(IIf(ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual, "Could not connect to device", "")), ErrorMessageETI, errorMessage845}, ". ", True, True)
        End If
      End If

      ' A stream that was opened but never handed to a device is closed here, and the status text
      ' saved at the start is restored before Disconnect.
      If CommStreamModemShared IsNot Nothing Then
        CommStreamModemShared.Close()
        CommStreamModemShared = Nothing
      End If

      DisplayStatus(CurrentStatusText)
      Disconnect()

      IsGasMeterEnabled = False

      ' In automatic mode the outcome goes to AutoExecuteOperation as one line: vbCr is removed
      ' and vbLf becomes a space, so vbCr & "A:" & vbCrLf & "B" becomes "A: B". In manual mode a
      ' message box is shown, with detect-list calls before and after it.
      If errorMessage845.Length > 0 Then
        If ModeAutomaticOperation Then
          If boolConnectionCancelled Then
            AutoExecuteOperation(AutoOperationConstants.CONNECTION_CANCELLED, "", "")
          Else
            AutoExecuteOperation(AutoOperationConstants.CONNECTION_FAILED, errorMessage845.Replace(vbCr, "").Replace(vbLf, " "), "")
          End If
        Else
          ' The generic lead-in is added only to text that does not already start with the vbCr
          ' marker.
          If Not errorMessage845.StartsWith(vbCr) Then
            errorMessage845 = "An unknown error has occurred while establishing connection to the device:" + vbCrLf + errorMessage845
          End If
          frmMain.HandleDetectDialogList("-", "")
          AppMsgBox(errorMessage845, MsgBoxStyle.Critical, "")
          frmMain.HandleDetectDialogList("", "")
        End If
      End If
    End If

    ' Both the success and failure paths reach this cleanup; the GoTo Disconnect exits do not.
    ConnectingToDevice = False

    ManageDownloadContextPreference(-1)

    ' Let the user reconnect once again
    frmMain.UpdateConnectButton()
    Exit Sub

Disconnect:
    ' Queues focus on the connect button; if the button cannot take focus yet, later calls to
    ' HandleSelectControl retry it.
    HandleSelectControl(frmMain.btnConnect)
  End Sub

  ' Remembers a control to select and selects it as soon as it can take the focus.
  Public Sub HandleSelectControl(Optional ByVal Control As System.Windows.Forms.Control = Nothing)
    ' The pending control persists across calls, and calling with no argument retries the stored
    ' one. It is cleared only once it actually has focus, so the method can be called repeatedly
    ' until selection succeeds.
    Static ctlPending As System.Windows.Forms.Control = Nothing

    If Control IsNot Nothing Then ctlPending = Control

    If ctlPending IsNot Nothing Then
      If ctlPending.Focused Then
        ctlPending = Nothing
      ElseIf ctlPending.CanSelect And ctlPending.CanFocus Then
        ctlPending.Select()
        ctlPending.Focus()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the status text from one of three states. With no device and no shared stream, a blank
  ''' message becomes "Disconnected." unless a connection is in progress. With a shared stream but
  ''' no device, it shows the modem status; with a device, it shows "Connected" text. The device's
  ''' StatusMessage is then appended as BreakCandidateChar &amp; "(" &amp; message &amp; ")" so
  ''' ReturnMultilineText can break it. A StatusMessage starting with vbCr suppresses the default
  ''' connected text and has that vbCr stripped.
  ''' </summary>
  Public Sub DisplayStatus(Optional ByVal Msg As String = "")
    Dim boolValue As Boolean

    Dim strGasMeterMessage As String

    strGasMeterMessage = ""
    ' Null becomes empty, and gStatusMsg keeps the caller's raw message before any defaults are
    ' filled in; ConnectToDevice saves and restores this value.
    If Msg Is Nothing Then Msg = ""

    ' Save flaggable global
    gStatusMsg = Msg

    If GasMeter Is Nothing And CommStreamModemShared Is Nothing Then
      ' Disconnected (or not connected)
      If Msg = "" And Not ConnectingToDevice Then Msg = "Disconnected."

    ElseIf GasMeter Is Nothing And CommStreamModemShared IsNot Nothing Then
      ' created, connected and disconnected from modem
      If Msg = "" Then Msg = CommStreamModemShared.GetModemStatusText()
    Else
      strGasMeterMessage = GasMeter.StatusMessage
      If Msg.Length = 0 And Not strGasMeterMessage.StartsWith(vbCr) Then

        ' Only attempt to get status after instantiation
        ' (can occur when instantiating the gasmeter)
        If VDSDevice IsNot Nothing Then
          With VDSDevice.Device
            ' Example: Title "T", firmware "F", serial "S" and user "U" give "Connected: T; F; S;
            ' U".
            Msg = "Connected: " & JoinTextArray(New String() {.Title, .FirmwareVersion, .SerialNo, .User.Username}, "; ", True, True)
          End With
        Else
          Msg = "Connected to: " & GasMeter.ID
        End If
      End If
      If strGasMeterMessage.StartsWith(vbCr) Then strGasMeterMessage = strGasMeterMessage.Remove(0, 1)
    End If

    ' Jam the messages together...
    If Msg.Length = 0 Then
      Msg = strGasMeterMessage
    Else
      If strGasMeterMessage.Length > 0 Then
        Msg = Msg & BreakCandidateChar & "(" & strGasMeterMessage & ")"
      End If
    End If

    ' GlobalStatusText keeps the last non-empty text, while gStatusMsgDisplayed always records
    ' what was composed, even when it is empty.
    If Msg.Length > 0 Then GlobalStatusText = Msg
    gStatusMsgDisplayed = Msg
  End Sub

  ' Breaks text at the candidate char closest to the middle into the specified
  ' number of lines, if that number of lines is handled.
  Public Function ReturnMultilineText(TextToBreak As String,
                                      TargetNumberOfLines As Integer,
                                      Optional BreakCandidateChar As String = "|",
                                      Optional BreakChar As String = vbCrLf,
                                      Optional NoBreakChar As String = " ") As String
    ' Checks every candidate and keeps the one nearest the midpoint (Length \ 2); on a tie the
    ' earlier one wins because the comparison is strict. Example: "abc|de|fghij" has length 12 and
    ' midpoint 6, with candidates at 3 and 6. It breaks at 6 and returns "abc de" & vbCrLf &
    ' "fghij", replacing the remaining candidates with NoBreakChar. With no candidate present, or
    ' an empty candidate string, the text comes back unchanged.
    Dim i As Integer
    Dim SearchValue As Integer
    Dim SearchFound As Integer

    ' This is the value we want to break at
    Dim BreakPosition As Integer = TextToBreak.Length \ 2

    ReturnMultilineText = TextToBreak

    Dim Start As Integer = 0
    Dim IndexToBreakAt As Integer = -1
    Dim DiffBreakCalc As Integer = -1

    If BreakCandidateChar.Length = 0 Then Exit Function
    ' One line just replaces every candidate with NoBreakChar; any target other than 1 or 2 shows
    ' an error box and returns the text unchanged.
    If TargetNumberOfLines = 1 Then
      ' Remove the text; that's all the function was designed to do
      Return TextToBreak.Replace(BreakCandidateChar, NoBreakChar)
    ElseIf TargetNumberOfLines = 2 Then
      ' SearchFound starts at 0, so the loop runs at least once; Start moves past each hit, so
      ' overlapping multi-character matches are not found again.
      Do While SearchFound > -1
        SearchFound = TextToBreak.IndexOf(BreakCandidateChar, Start)
        If SearchFound > -1 Then
          SearchValue = Math.Abs(BreakPosition - SearchFound)
          If DiffBreakCalc = -1 Or SearchValue < DiffBreakCalc Then
            IndexToBreakAt = SearchFound
            DiffBreakCalc = SearchValue
          End If
          Start = SearchFound + BreakCandidateChar.Length
        End If
      Loop
      If (IndexToBreakAt > -1) Then
        Return (
            Left(ReturnMultilineText, IndexToBreakAt) & BreakChar &
            ReturnMultilineText.Substring(IndexToBreakAt + BreakCandidateChar.Length)).Replace(BreakCandidateChar, NoBreakChar)
      End If
    Else
      MsgBox("Breaking text into " & TargetNumberOfLines & " is unhandled", MsgBoxStyle.Critical)
      Exit Function
    End If
  End Function

  ''' <summary>
  ''' An empty context selects counter mode, so nested calls balance: On twice then Off once leaves
  ''' the bar visible, and a second Off hides it.
  ''' </summary>
  Public Sub ProgressScrollOn(Optional ByVal ContextFlag As String = "")
    ProgressScrollOnOff(True, ContextFlag, ContextFlag.Length = 0)
  End Sub

  Public Sub ProgressScrollOff(Optional ByVal ContextFlag As String = "")
    ProgressScrollOnOff(False, ContextFlag, ContextFlag.Length = 0)
  End Sub

  ''' <summary>
  ''' Two tracking schemes share one bar: named contexts kept in strActive through SetFlagState, and
  ''' an anonymous counter that never drops below zero. The bar hides only when the current call's
  ''' own scheme shows nothing active, so the counter reaching zero hides it even if contexts
  ''' remain, and the reverse. A direct call with State False, no context and UseCounter False
  ''' clears both and hides the bar.
  ''' </summary>
  Public Sub ProgressScrollOnOff(ByVal State As Boolean, Optional ByVal ContextFlag As String = "", Optional UseCounter As Boolean = False)
    ' Static locals keep their values between calls.
    Static strActive As String = ""
    Static intCounter As Integer = 0

    ' Don't let the overall state (of all labels) be stomped on beneith.
    ' Track it.
    Dim trNode As TreeNode

    If ContextFlag.Length > 0 Then
      SetFlagState(strActive, ContextFlag, State, False)
    ElseIf Not State And Not UseCounter Then
      strActive = ""
      intCounter = 0
    End If

    ' Setup the counter for context aware progress scroll.
    If UseCounter Then
      If State Then
        intCounter += 1
      ElseIf intCounter > 0 Then
        intCounter -= 1
      End If
    ElseIf ContextFlag = "" Then
      strActive = ""
    End If

    trNode = ReturnSiteNode()

    ' Showing disables the site tree and switches to Marquee only when the bar is not already
    ' visible; hiding restores Blocks style and re-enables the tree.
    If State Then
      If Not frmMain.StatusProgress.Visible Then
        SetTreeSitesEnabledState(False)
        frmMain.StatusProgress.Style = ProgressBarStyle.Marquee
        frmMain.StatusProgress.Visible = True

      End If
    ElseIf (strActive.Length = 0 And Not UseCounter) Or (intCounter = 0 And UseCounter) Then
      ' Hide the progress bar if visible...
      If frmMain.StatusProgress.Visible Then
        SetTreeSitesEnabledState(True)
        frmMain.StatusProgress.Style = ProgressBarStyle.Blocks
        frmMain.StatusProgress.Visible = False
      End If
    End If

  End Sub

  ''' <summary>
  ''' Only stores the flag in TreeSitesEnabledState; this method does not touch any control itself.
  ''' </summary>
  Public Sub SetTreeSitesEnabledState(ByVal NewState As Boolean)
    TreeSitesEnabledState = NewState
  End Sub

  ''' <summary>
  ''' The selected tab index is used directly as an index into NavMapCtrls.Pages, so the page map
  ''' must list its pages in tab order.
  ''' </summary>
  Public Function ActivePageKey() As String
    Dim intPage As Integer

    intPage = frmMain.tabDevice.SelectedIndex
    Return NavMapCtrls.Pages(intPage).Key
  End Function

  ''' <summary>
  ''' The page key comparison is exact and case-sensitive.
  ''' </summary>
  Public Function IsPageActive(ByVal PageID As String) As Boolean
    Return ActivePageKey() = PageID
  End Function

End Module
