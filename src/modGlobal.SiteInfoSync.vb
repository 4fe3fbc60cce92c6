' Moves site, device and configuration details between the main form, the shared Config object,
' text records and the connected meters. SiteDataToStr copies the form fields into
' Config.Device.Site and Config.Device.Meter before anything is sent, so the upload routines call
' it first. The 846 and 845 uploads then push three site fields one by one, while the VDS3000 path
' writes the whole record as a "sitedata" file. The download and sync routines read the same
' fields back and apply them through SetTextValue or SetSiteDataFromString. Device and
' configuration records are written and parsed as matching pairs over the same FN_ field names.
Imports VB = Microsoft.VisualBasic

Partial Module modGlobal

    ''' <summary>
    ''' Pushes site name, street and city to the 846 device and reports the outcome in one message
    ''' box; success is reported when nothing failed, including when no device object exists.
    ''' </summary>
    Public Sub UploadSiteInfo846()
        'Sync info with 846
        Dim intRetries As Integer = 0
        Dim boolError() As Boolean = {False, False, False}
        Dim strFailed() As String = {}
        Dim strSuccessful() As String = {}
        Dim strMsg As String = ""
        ' Called for its side effect: it copies the current form text into Config.Device.Site,
        ' which the sync calls below read; its returned record text is not used here.
        SiteDataToStr()
        If Inline846 IsNot Nothing Then
            Dim strValues() As String
            strValues = Inline846.ReturnDeviceValueTexts({1040, 1041, 1042}, False)
            With Config.Device.Site
                ' Commands 1040, 1041 and 1042 carry site name, street and city;
                ' SyncLocalSiteInfoWithInline846 reads the same three commands back in the same
                ' order.
                Inline846_SyncTextOnDevice(1040, .SiteName, "Site name", strSuccessful, strFailed)
                Inline846_SyncTextOnDevice(1041, .Street, "Street", strSuccessful, strFailed)
                Inline846_SyncTextOnDevice(1042, .City, "City", strSuccessful, strFailed)
            End With
            ' A value already equal on the device goes into neither list, so only real write
            ' failures produce a message.
            If strFailed.Length > 0 Then
                strMsg = "Failed to upload the following values: [" & vbCrLf & Join(strFailed, ",") & "]."
                ' The success list is added only when fewer than all three values failed; with all
                ' three failed the message names just the failures.
                If strFailed.Length < 3 Then
                    strMsg &= vbCrLf & "The following values were synchronised successfully: [" & Join(strSuccessful, ",") & "]." & " Please try again."
                End If
            End If
        End If
        ' Runs after the sync whether or not a device object was present.
        SetupDeviceDirectory(True, True, True)
        If strMsg.Length = 0 Then
            AppMsgBox("Successfully updated site data.", MsgBoxStyle.Information)
        Else
            AppMsgBox(strMsg, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the 846 upload, using string IDs on the 845; its success message reports a
    ''' local save.
    ''' </summary>
    Public Sub UploadSiteInfo845()
        'Sync info with 845
        Dim intRetries As Integer = 0
        Dim boolError() As Boolean = {False, False, False}
        Dim strFailed() As String = {}
        Dim strSuccessful() As String = {}
        Dim strMsg As String = ""
        SiteDataToStr()
        If Inline845 IsNot Nothing Then
            With Config.Device.Site
                ' The local site name is stored in the device's S_METERNUM string, and the user
                ' sees it as "Instrument ID".
                Inline845_SyncTextOnDevice(STRID845.S_METERNUM, .SiteName, "Instrument ID", strSuccessful, strFailed)
                Inline845_SyncTextOnDevice(STRID845.S_ADD1, .Street, "Street", strSuccessful, strFailed)
                Inline845_SyncTextOnDevice(STRID845.S_ADD2, .City, "City", strSuccessful, strFailed)
            End With
            If strFailed.Length > 0 Then
                strMsg = "Failed to upload the following values: [" & vbCrLf & Join(strFailed, ",") & "]."
                ' Unlike the 846 path, matching values count as successes here, so the success
                ' list is appended whenever it has any entry.
                If strSuccessful.Length > 0 Then
                    strMsg &= vbCrLf & "The following values were synchronised successfully: [" & Join(strSuccessful, ",") & "]." & " Please try again."
                End If
            End If
        End If
        SetupDeviceDirectory(True, True, True)
        If strMsg.Length = 0 Then
            AppMsgBox("Saved site data locally.", MsgBoxStyle.Information)
        Else
            AppMsgBox(strMsg, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Reads the current device value and writes only when it differs, so unchanged values cost no
    ''' write and add nothing to either list. The text sent is first filtered with
    ''' KeepValidCharacters against VALID_DEVICE_CHARACTERS; the description is appended to the
    ''' success or failure list by the write result.
    ''' </summary>
    Private Sub Inline846_SyncTextOnDevice(Command As UShort, ByRef Text As String, Description As String, ByRef SuccessfulNames As String(), ByRef FailedNames As String())
        Dim strDevVal As String = Inline846.ReturnDeviceValueText(Command)
        Dim boolCheck As Boolean = (strDevVal = Text)
        If Not boolCheck Then
            boolCheck = Inline846.SetDeviceValue(Command, KeepValidCharacters(Text, VALID_DEVICE_CHARACTERS), "", False)
            If boolCheck Then
                AppendText(SuccessfulNames, Description, True)
            Else
                AppendText(FailedNames, Description, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the device string together with its format, then writes the filtered text back with
    ''' that same format only if the values differ. A failed read counts as a failure with no write
    ''' attempted. An equal value, or a successful write, counts as a success.
    ''' </summary>
    Private Sub Inline845_SyncTextOnDevice(StringID As STRID845, ByRef Text As String, Description As String, ByRef SuccessfulNames As String(), ByRef FailedNames As String())
        Dim strDevVal As String = ""
        Dim strDevForm As String = ""
        Dim boolCheck As Boolean = False
        If Inline845.GetDeviceString(StringID, strDevVal, strDevForm) Then
            boolCheck = (strDevVal = Text)
            If Not boolCheck Then
                boolCheck = Inline845.SetDeviceString(StringID, KeepValidCharacters(Text, VALID_DEVICE_CHARACTERS), strDevForm)
            End If
        End If
        If boolCheck Then
            AppendText(SuccessfulNames, Description, True)
        Else
            AppendText(FailedNames, Description, True)
        End If
    End Sub

    ''' <summary>
    ''' Writes the serialized site record to the VDS3000 as the "sitedata" file, trying at most
    ''' twice. File commits are held back while writing and flushed once at the end. Nothing happens
    ''' unless a device object exists and is connected.
    ''' </summary>
    Public Sub UploadSiteInfoVDS3000()
        'Store site data on VDS
        Dim strDat As String
        Dim strCur As String
        Dim intRetries As Integer
        Dim intAttempt As Integer
        Dim strMsg As String = ""
        Dim intReturn As Integer
        Dim boolError As Boolean
        Dim strLastErr As String = ""
        If VDSDevice Is Nothing Then Exit Sub
        With frmMain
        End With
        intRetries = 0
        ' Captures the form into Config and builds the record text; the same text is used for both
        ' attempts.
        strDat = SiteDataToStr()
        strCur = ""
        With VDSDevice
            If .IsConnected Then
                .SuppressFileCommit = True
                For intAttempt = 1 To 2
                    boolError = False
                    ' On a retry the status line starts with the previous failure text. For
                    ' example, a first return of -3 shows "CRC error - Writing site data (attempt
                    ' 2 of 2)...".
                    DisplayStatus(IIf(intAttempt = 1, "Writing site data...", strMsg & " - Writing site data (attempt " & intAttempt & " of " & 2 & ")..."))

                    intReturn = .DeviceFileWrite(strDat, "sitedata", False, 0)
                    ' A return of 1 means success; the loop ends at once, so boolError stays False
                    ' from the reset at the top of that attempt.
                    If intReturn = 1 Then
                        SetupDeviceDirectory(True, True, True)
                        Exit For
                    End If
                    boolError = True
                    strMsg = ReturnFileReturnCodeMessage(intReturn)
                Next
                ' boolError is True only when the last attempt failed, since a later success exits
                ' before setting it.
                If boolError Then
                    strLastErr = "Could not store Site Info data."
                Else
                    ' Clears the "no site info on device" flag and hides its label on the main
                    ' form to match.
                    boolNotifySiteInfoNotExistOnDevice = False
                    frmMain.lbNoSiteInfoMessage.Visible = boolNotifySiteInfoNotExistOnDevice
                    AppMsgBox("Site data has been stored successfully.", MsgBoxStyle.Information)
                End If
                If VDSDevice IsNot Nothing Then
                    If strLastErr.Length > 0 Then
                        ' After two failed writes the device file is deleted outright, so no
                        ' partial data is left on the device, and the user is told to upload
                        ' again.
                        VDSDevice.DeviceFileDelete("sitedata", True)
                        AppMsgBox(strLastErr & vbCrLf & vbCrLf & "Site info data on device has been cleared. Please upload site info later to restore data on device.", MsgBoxStyle.Critical)
                    End If
                    ' Flushes the cached file operations held since SuppressFileCommit was set, on
                    ' success and failure alike.
                    .DeviceFileCommitCache(True)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Maps a device file return code to short text; any code not listed gives an empty string.
    ''' Select Case takes the first matching case, so the named constants are tested before the
    ''' literal codes.
    ''' </summary>
    Public Function ReturnFileReturnCodeMessage(ReturnCodeFile As Integer) As String
        Dim strReturn As String = ""
        Select Case ReturnCodeFile
            Case RETURN_CODE_FILE_ACCESS_DENIED
                strReturn = "Access denied"
            Case RETURN_CODE_FILE_NOT_FOUND
                strReturn = "Not found"
            Case -3
                strReturn = "CRC error"
            Case -2
                strReturn = "Invalid data"
            Case -1
                strReturn = "Failed"
            Case 1
                strReturn = "Success"
        End Select
        Return strReturn
    End Function

    ''' <summary>
    ''' Removes empty folders under PathSites, starting at the deepest level of the given path and
    ''' working upward. It stops at the first folder that still holds files or subfolders, because
    ''' every parent would then be non-empty too. For example, PathSites\A\B\ splits to
    ''' {"A","B",""}. The empty last part is skipped, then ...\A\B\ and ...\A\ are tried in turn.
    ''' </summary>
    Public Sub CleanDirPath(Path As String)
        ' Removes every occurrence of PathSites followed by a backslash, ignoring case, leaving
        ' the relative folder chain.
        Dim cFol As String = Replace(Path, PathSites & "\", "", , , CompareMethod.Text)
        Dim arr() As String = cFol.Split(New Char() {"\"c})
        Dim intLevel As Integer
        Dim i As Integer
        Dim strFiles() As String
        Dim strDirs() As String
        For intLevel = arr.Length - 1 To 0 Step -1
            ' Empty parts come from leading, trailing or doubled backslashes and have no folder to
            ' try.
            If arr(intLevel).Length > 0 Then
                Path = PathSites & "\"
                For i = 0 To intLevel
                    Path &= arr(i) & "\"
                Next
                If IO.Directory.Exists(Path) Then
                    Try
                        strFiles = IO.Directory.GetFiles(Path, "*")
                        strDirs = IO.Directory.GetDirectories(Path, "*")
                    Catch ex As Exception
                        ' If a folder cannot be listed, the walk stops without deleting anything
                        ' further up.
                        Exit For
                    End Try

                    If strFiles.Length > 0 Or strDirs.Length > 0 Then Exit Sub
                    Try
                        ' Delete failures are ignored, and the loop goes on to the parent folder.
                        IO.Directory.Delete(Path)
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the 846's site name, street and city into Config. Device values are stripped of
    ''' CR/LF, and empty ones never overwrite local data. Returns True when at least one local field
    ''' changed.
    ''' </summary>
    Public Function SyncLocalSiteInfoWithInline846() As Boolean
        Dim strGetVal() As String
        Dim boolCheck As Boolean = False
        If Inline846 IsNot Nothing Then
            strGetVal = Inline846.ReturnDeviceValueTexts({1040, 1041, 1042}, False)
            Dim i As Integer
            For i = 0 To strGetVal.Length - 1
                strGetVal(i) = RemoveCharacters(strGetVal(i), vbCrLf)
            Next
            With Config.Device.Site
                If SetTextValue(.SiteName, strGetVal(0), False) Then boolCheck = True
                If SetTextValue(.Street, strGetVal(1), False) Then boolCheck = True
                If SetTextValue(.City, strGetVal(2), False) Then boolCheck = True
            End With
        End If
        Return boolCheck
    End Function

    ''' <summary>
    ''' Same purpose as the 846 version, reading the three 845 strings. Values are filtered with
    ''' KeepValidCharacters. Index 0 is street, 1 is city and 2 is site name, matching the upload
    ''' mapping. Returns True if any field changed.
    ''' </summary>
    Public Function SyncLocalSiteInfoWithInline845() As Boolean
        Dim strGetVal() As String = {"", "", ""}
        Dim boolCheck = False
        If Inline845 IsNot Nothing Then
            Inline845.GetDeviceString(STRID845.S_ADD1, strGetVal(0), "")
            Inline845.GetDeviceString(STRID845.S_ADD2, strGetVal(1), "")
            Inline845.GetDeviceString(STRID845.S_METERNUM, strGetVal(2), "")
            strGetVal(0) = KeepValidCharacters(strGetVal(0), VALID_DEVICE_CHARACTERS)
            strGetVal(1) = KeepValidCharacters(strGetVal(1), VALID_DEVICE_CHARACTERS)
            strGetVal(2) = KeepValidCharacters(strGetVal(2), VALID_DEVICE_CHARACTERS)
            With Config.Device.Site
                If SetTextValue(.Street, strGetVal(0), False) Then boolCheck = True
                If SetTextValue(.City, strGetVal(1), False) Then boolCheck = True
                If SetTextValue(.SiteName, strGetVal(2), False) Then boolCheck = True
            End With
        End If
        Return boolCheck
    End Function

    ''' <summary>
    ''' Keeps only ASCII letters, digits, underscore and hyphen, dropping every other character; for
    ''' example "Site 1/A" becomes "Site1A". Empty input returns an empty string.
    ''' </summary>
    Public Function ReturnValidatedPathNameText(PathName As String) As String
        Dim i As Integer
        Dim chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789_-"
        Dim strReturn As String = ""
        For i = 0 To PathName.Length - 1
            ' InStr returns a 1-based position, or 0 when the character is absent; any non-zero
            ' value counts as True.
            If InStr(chars, PathName(i)) Then
                strReturn &= PathName(i)
            End If
        Next
        Return strReturn
    End Function

    ''' <summary>
    ''' Assigns only when the new value differs, and returns True only in that case. When
    ''' AllowEmptyString is False, an empty NewValue is ignored and False is returned.
    ''' </summary>
    Public Function SetTextValue(ByRef Variable As String, NewValue As String, Optional ByRef AllowEmptyString As Boolean = True) As Boolean
        If NewValue.Length > 0 Or AllowEmptyString Then
            If Not Variable = NewValue Then
                Variable = NewValue
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Loads site data from the VDS3000 "sitedata" file into Config and the form. It is skipped
    ''' when device-sourced data is already loaded, unless ForceRefresh is set. A missing file still
    ''' marks the data as device-sourced and raises the notify flag. Access denied leaves the flags
    ''' untouched. Other errors retry up to four attempts before warning the user.
    ''' </summary>
    Public Sub DownloadSiteInfoVDS3000(Optional ForceRefresh As Boolean = False)
        If Config.Device.Site.SiteInfoPopulated And Config.Device.Site.SiteInfoIsFromDevice And Not ForceRefresh Then Exit Sub
        If Not IsGasMeterEnabled Then Exit Sub
        'Download site data
        Dim strSiteData As String
        Dim attempts As Integer = 0
        Dim lngReturn As Integer
        Do
            attempts += 1
            strSiteData = ""
            ' Checked on every attempt, so a retry loop ends as soon as IsRunningOk reports False.
            If Not IsRunningOk() Then Exit Sub
            With VDSDevice
                If .IsConnected Then
                    lngReturn = .DeviceFileRead(strSiteData, "sitedata")
                    If lngReturn = 1 Then
                        ' A successful read sets SiteInfoPopulated and SiteInfoIsFromDevice, so
                        ' later calls without ForceRefresh return at once.
                        SetSiteDataFromString(strSiteData, True)
                        Config.Device.Site.SiteInfoIsFromDevice = True
                        boolNotifySiteInfoNotExistOnDevice = False
                        Exit Sub
                    ElseIf lngReturn = RETURN_CODE_FILE_NOT_FOUND Then
                        Config.Device.Site.SiteInfoIsFromDevice = True
                        boolNotifySiteInfoNotExistOnDevice = True
                    ElseIf lngReturn = RETURN_CODE_FILE_ACCESS_DENIED Then
                        Exit Sub
                    Else
                        If attempts >= 4 Then
                            AppMsgBox("Site info data cannot currently be accessed.", MsgBoxStyle.Exclamation)
                            Exit Do
                        End If
                        ' Skips the Exit Do below so another read is attempted; the other
                        ' outcomes, including a disconnected device, reach Exit Do and stop after
                        ' one pass.
                        Continue Do
                    End If
                End If
            End With
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Copies the form's site and meter fields into Config, then serializes them as a CTextRecord.
    ''' The FN_TIME_NOW stamp is taken at call time, so two calls rarely give identical text.
    ''' SetSiteDataFromString reads the same field names back, apart from the time stamp.
    ''' </summary>
    Public Function SiteDataToStr() As String
        Dim rec As New CTextRecord
        ' Always True here, so the meter fields are always included.
        Dim incSensorInfo As Boolean = True
        With Config.Device.Site
            .Client = frmMain.txtSiteClient.Text
            .State = frmMain.txtSiteState.Text
            .SiteCode = frmMain.txtSiteCode.Text
            .SiteName = frmMain.txtSiteName.Text
            .InstallationDate = frmMain.dateSiteInstall.Value
            .Street = frmMain.txtSiteStreet.Text
            .City = frmMain.txtSiteCity.Text
            .Country = frmMain.txtSiteCountry.Text
            .Latitude = frmMain.txtSiteLatitude.Text
            .Longitude = frmMain.txtSiteLongitude.Text
        End With

        With Config.Device.Site
            rec.SetValue(FN_CLIENT, .Client)
            rec.SetValue(FN_STATE, .State)
            rec.SetValue(FN_SITE_CODE, .SiteCode)
            rec.SetValue(FN_SITE_NAME, .SiteName)
            rec.SetValue(FN_DATE_INSTALLATION, CVDS3000.ConvDateTimeToString(.InstallationDate, "-"))
            rec.SetValue(FN_STREET, .Street)
            rec.SetValue(FN_CITY, .City)
            rec.SetValue(FN_COUNTRY, .Country)
            rec.SetValue(FN_GPS_LATITUDE, .Latitude)
            rec.SetValue(FN_GPS_LONGITUDE, .Longitude)
            rec.SetValue(FN_TIME_NOW, CVDS3000.ConvDateTimeToString(Now(), "-"))
        End With

        If incSensorInfo Then
            With Config.Device.Meter
                .MeterNumber = frmMain.txtSiteMeterNumber.Text
                .MeterType = frmMain.txtSiteMeterType.Text
                .IndexType = frmMain.txtSiteIndexType.Text
                .InlineSerial = frmMain.txtSiteInlineSerial.Text
                .PulsesPerRev = frmMain.txtSiteMeterPulses.Text
                .Telemetry = ""
                ' The telemetry combo may have no selection; Telemetry then stays empty rather
                ' than throwing.
                If frmMain.cbSiteTelemetry.SelectedItem IsNot Nothing Then
                    .Telemetry = frmMain.cbSiteTelemetry.SelectedItem.ToString()
                End If
            End With

            With Config.Device.Meter
                rec.SetValue(FN_METER_NUMBER, .MeterNumber)
                rec.SetValue(FN_METER_TYPE, .MeterType)
                rec.SetValue(FN_INDEX_TYPE, .IndexType)
                rec.SetValue(FN_INLINE_SERIAL, .InlineSerial)
                rec.SetValue(FN_PULSES_PER_REV, .PulsesPerRev)
                rec.SetValue(FN_TELEMETRY, .Telemetry)
            End With
        End If
        Return rec.Text
    End Function

    ''' <summary>
    ''' Parses a site record into Config.Device.Site and Config.Device.Meter and refreshes the site
    ''' page. It marks the data as populated and records whether it came from the device.
    ''' DownloadSiteInfoVDS3000 tests those flags to decide whether to read again.
    ''' </summary>
    Public Sub SetSiteDataFromString(ByRef SiteData As String, DataIsFromDevice As Boolean)
        Dim rec As New CTextRecord
        rec.Text = SiteData
        With Config.Device.Site
            .Client = rec.Value(FN_CLIENT)
            .SiteCode = rec.Value(FN_SITE_CODE)
            .SiteName = rec.Value(FN_SITE_NAME)
            .State = rec.Value(FN_STATE)
            .Street = rec.Value(FN_STREET)
            .City = rec.Value(FN_CITY)
            .Country = rec.Value(FN_COUNTRY)
            .InstallationDate = CVDS3000.GetDateFromString(rec.Value(FN_DATE_INSTALLATION), True)
            .Latitude = rec.Value(FN_GPS_LATITUDE)
            .Longitude = rec.Value(FN_GPS_LONGITUDE)
            .SiteInfoPopulated = True
            .SiteInfoIsFromDevice = DataIsFromDevice
        End With

        With Config.Device.Meter
            .MeterNumber = rec.Value(FN_METER_NUMBER)
            .MeterType = rec.Value(FN_METER_TYPE)
            .IndexType = rec.Value(FN_INDEX_TYPE)
            .InlineSerial = rec.Value(FN_INLINE_SERIAL)
            .PulsesPerRev = rec.Value(FN_PULSES_PER_REV)
            .Telemetry = rec.Value(FN_TELEMETRY)
        End With

        PopulateSiteInfoPage(False)
    End Sub

    ''' <summary>
    ''' Looks up the device type's record by numeric ID and returns its CODE or NAME. If no record
    ''' matches, the lookup falls back to DeviceTypeRecords itself as the record read.
    ''' </summary>
    Public Function ReturnDeviceTypeText(DeviceType As modGlobal.EnumGasMeterDeviceTypeConstants, Optional ShortForm As Boolean = True) As String
        Dim rec As CTextRecord = CTextRecord.Find(DeviceTypeRecords, "ID", CInt(DeviceType).ToString(), False, False, CompareMethod.Binary)
        If rec Is Nothing Then rec = DeviceTypeRecords
        Return rec.Value(VB.IIf(ShortForm, "CODE", "NAME"))
    End Function

    ''' <summary>
    ''' Matches the text against CODE, then NAME, both case-insensitively; returns Unknown if
    ''' neither matches or both checks are off.
    ''' </summary>
    Public Function ReturnDeviceTypeFromText(DeviceTypeText As String, Optional CheckShortForm As Boolean = True, Optional CheckLongForm As Boolean = True) As modGlobal.EnumGasMeterDeviceTypeConstants
        Dim typ As modGlobal.EnumGasMeterDeviceTypeConstants = modGlobal.EnumGasMeterDeviceTypeConstants.Unknown
        Dim rec As CTextRecord = Nothing
        If CheckShortForm Then rec = CTextRecord.Find(DeviceTypeRecords, "CODE", DeviceTypeText, False, False, CompareMethod.Text)
        If rec Is Nothing And CheckLongForm Then rec = CTextRecord.Find(DeviceTypeRecords, "NAME", DeviceTypeText, False, False, CompareMethod.Text)
        If rec IsNot Nothing Then typ = CInt(rec.Value("ID"))
        Return typ
    End Function

    ''' <summary>
    ''' Serializes the device identity fields with a current time stamp; SetDeviceDataFromString
    ''' parses the same fields, except the time stamp.
    ''' </summary>
    Public Function DeviceDataToStr() As String
        Dim rec As New CTextRecord
        With Config.Device
            rec.SetValue(FN_DEV_TYPE, modGlobal.ReturnDeviceTypeText(modGlobal.GasMeterDeviceType))
            rec.SetValue(FN_TITLE, .Title)
            rec.SetValue(FN_SERIAL_NUMBER, .SerialNo)
            rec.SetValue(FN_FIRMWARE_VERSION, .FirmwareVersion)
            rec.SetValue(FN_DATE_BATTERY, CVDS3000.ConvDateTimeToString(.BatteryDate, "-"))
            rec.SetValue(FN_DATE_FACTORY, CVDS3000.ConvDateTimeToString(.FactoryDate, "-"))
            rec.SetValue(FN_ADDR_SLAVE, .AddressSlave)
        End With
        rec.SetValue(FN_DATE_NOW, CVDS3000.ConvDateTimeToString(Now(), "-"))
        Return rec.Text
    End Function

    Public Sub SetDeviceDataFromString(ByRef DeviceData As String)
        Dim rec As New CTextRecord
        rec.Text = DeviceData
        With Config.Device
            .Title = rec.Value(FN_TITLE)
            .SerialNo = rec.Value(FN_SERIAL_NUMBER)
            .FirmwareVersion = rec.Value(FN_FIRMWARE_VERSION)
            .BatteryDate = CVDS3000.GetDateFromString(rec.Value(FN_DATE_BATTERY), True)
            .FactoryDate = CVDS3000.GetDateFromString(rec.Value(FN_DATE_FACTORY), True)
            .AddressSlave = rec.Value(FN_ADDR_SLAVE)
        End With
        ' With no live GasMeter, the device type comes from the stored record, passing
        ' STR_DEVICE_TYPE_3000 as the default argument. With a meter present, the meter's own type
        ' wins.
        If GasMeter Is Nothing Then
            Config.ExpectedDeviceType = rec.Value(FN_DEV_TYPE, STR_DEVICE_TYPE_3000)
            GasMeterDeviceType = modGlobal.ReturnDeviceTypeFromText(Config.ExpectedDeviceType)
        Else
            GasMeterDeviceType = GasMeter.DeviceType
        End If
        DisplayDeviceInfoPage()
    End Sub

    ''' <summary>
    ''' Serializes connection and report settings. The password is written only when SavePassword is
    ''' set. Dates use the "dd/MM/yyyy HH:mm" format, and the channel is stored as its integer
    ''' value.
    ''' </summary>
    Public Function ConfigDataToStr() As String
        Dim rec As New CTextRecord
        With Config
            rec.SetValue(FN_COM_PORT_SERIAL, .SerialPortName)
            rec.SetValue(FN_COM_PORT_ZIGBEE, .ZigBeePortName)
            rec.SetValue(FN_COM_PORT_MODEM, .ModemPortName)
            rec.SetValue(FN_MODEM_NUMBER, .ModemDialinNumber)
            rec.SetValue(FN_MODEM_INIT_STRING, .ModemInitString)
            rec.SetValue(FN_COM_CHANNEL, CInt(.SelectedChannel))
            rec.SetValue(FN_PASSWORD, VB.IIf(.SavePassword, .LoginPassword, ""))
            rec.SetValue(FN_DATE_PROFILE, Format(.LastDownloadDateProfile, "dd/MM/yyyy HH:mm"))
            rec.SetValue(FN_DATE_EVENT, Format(.LastDownloadDateEvent, "dd/MM/yyyy HH:mm"))
            rec.SetValue(FN_PATH_TEMPLATE_PROFILE, .PathTemplateReportProfile)
            rec.SetValue(FN_PATH_TEMPLATE_EVENT, .PathTemplateReportEvent)
            rec.SetValue(FN_SPECIAL_CONFIG_STRING, Config.Device.SpecialConfigString)
            rec.SetValue(FN_PROFILE_INTERVAL, Config.Device.ProfileIntervalMinutes.ToString())
            rec.SetValue(FN_NET_HOST, .NetworkHost)
            rec.SetValue(FN_NET_PORT, .NetworkPort)
        End With
        Return rec.Text
    End Function

    ''' <summary>
    ''' Reverse of ConfigDataToStr. SavePassword is rebuilt from whether a password was stored, so
    ''' the flag survives a round trip.
    ''' </summary>
    Public Sub SetConfigDataFromString(ByRef DeviceData As String)
        Dim rec As New CTextRecord
        rec.Text = DeviceData

        With Config
            .SerialPortName = rec.Value(FN_COM_PORT_SERIAL)
            .ZigBeePortName = rec.Value(FN_COM_PORT_ZIGBEE)
            .ModemPortName = rec.Value(FN_COM_PORT_MODEM)
            .ModemDialinNumber = rec.Value(FN_MODEM_NUMBER)
            .ModemInitString = rec.Value(FN_MODEM_INIT_STRING)
            .LoginPassword = rec.Value(FN_PASSWORD)
            .SavePassword = (.LoginPassword.Length > 0)
            .PathTemplateReportProfile = rec.Value(FN_PATH_TEMPLATE_PROFILE)
            .PathTemplateReportEvent = rec.Value(FN_PATH_TEMPLATE_EVENT)
            .NetworkHost = rec.Value(FN_NET_HOST)
            .NetworkPort = rec.Value(FN_NET_PORT)
            ' When the field is absent, a fixed default date formatted as dd/MM/yyyy is passed to
            ' DateParse.
            .LastDownloadDateEvent = DateParse(rec.Value(FN_DATE_EVENT, Format(#1/1/2010#, "dd/MM/yyyy")), Nothing)
            .LastDownloadDateProfile = DateParse(rec.Value(FN_DATE_PROFILE, Format(#1/1/2010#, "dd/MM/yyyy")), Nothing)
            Config.Device.SpecialConfigString = rec.Value(FN_SPECIAL_CONFIG_STRING)
            ' Val reads the leading number and gives 0 for text with no leading digits.
            Config.Device.ProfileIntervalMinutes = Val(rec.Value(FN_PROFILE_INTERVAL, DFV_PROFILE_INTERVAL_DEVICE))
            ' Only the texts "1" to "4" map to a channel; anything else, including an empty field,
            ' gives UNKNOWN.
            Select Case rec.Value(FN_COM_CHANNEL)
                Case "1" : .SelectedChannel = CComStream.Channels.RS232
                Case "2" : .SelectedChannel = CComStream.Channels.ZIGBEE
                Case "3" : .SelectedChannel = CComStream.Channels.MODEM
                Case "4" : .SelectedChannel = CComStream.Channels.NETWORK
                Case Else : .SelectedChannel = CComStream.Channels.UNKNOWN
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Fills the alarms list with one row per VDS alarm in a fixed order. The list and edit group
    ''' are reset before the guard checks, so the page is blank whenever the device is absent,
    ''' disconnected or has no uploaded alarms.
    ''' </summary>
    Public Sub DisplayAlarmsPage()
        Dim strPressureUnit As String = GetDevicePressureUnit()
        frmMain.lvAlarms.Items.Clear()
        frmMain.gbAlarmsEdit.Text = "Edit Alarm: Not Selected"
        frmMain.gbAlarmsEdit.Enabled = False
        If Not IsGasMeterEnabled Then Exit Sub
        If VDSDevice Is Nothing Then Exit Sub
        If Not VDSDevice.IsConnected Then Exit Sub
        If Not VDSDevice.Alarms.IsUploaded Then Exit Sub

        With VDSDevice.Alarms
            AddAlarmDataToList("Gas Pressure High", strPressureUnit, .GasPressureHigh)
            AddAlarmDataToList("Gas Pressure Low", strPressureUnit, .GasPressureLow)
            AddAlarmDataToList("Gas Temperature High", "*C", .GasTempHigh)
            AddAlarmDataToList("Gas Temperature Low", "*C", .GasTempLow)
            AddAlarmDataToList("Aux Gas Pressure High", strPressureUnit, .AuxPressureHigh)
            AddAlarmDataToList("Aux Gas Pressure Low", strPressureUnit, .AuxPressureLow)
            AddAlarmDataToList("Case Temperature High", "*C", .CaseTempHigh)
            AddAlarmDataToList("Case Temperature Low", "*C", .CaseTempLow)
            AddAlarmDataToList("Max Hourly Quantity", "", .MaxHourlyQty)
            AddAlarmDataToList("Max Daily Quantity", "", .MaxDailyQty)
            AddAlarmDataToList("Digital IN 1", "", .DigitalIn1)
            AddAlarmDataToList("Digital IN 2", "", .DigitalIn2)
            AddAlarmDataToList("Digital IN 3", "", .DigitalIn3)
            AddAlarmDataToList("Digital IN 4", "", .DigitalIn4)
            AddAlarmDataToList("Battery Low Warning", "", .BatteryLow)
            AddAlarmDataToList("Battery Exceeded est. Hours", " Hours", .BatteryTimeOver)
            AddAlarmDataToList("Low Storage Space", "%", .LowFreeSpace)
        End With
    End Sub

    Public Sub RefreshAlarmsPage()
    End Sub

    ''' <summary>
    ''' Adds one list row and writes the caption, unit and row index back into the ByRef alarm data,
    ''' so a list selection can be matched to its alarm. A trigger value of "-9999" is shown as
    ''' STR_NA. The array holds five entries; the last is left unset.
    ''' </summary>
    Private Sub AddAlarmDataToList(Caption As String, unit As String, ByRef data As CVDS3000.VDSAlarmData)
        On Error Resume Next
        Dim lvi As ListViewItem
        Dim strItems(4) As String
        strItems(0) = Caption
        If data.TriggerValue = "-9999" Then
            strItems(1) = STR_NA
        Else
            strItems(1) = data.TriggerValue & " " & unit
        End If
        strItems(2) = data.Status
        strItems(3) = GetAlarmConfigString(data.ConfigCode)
        lvi = New ListViewItem(strItems)
        frmMain.lvAlarms.Items.Add(lvi)
        lvi = Nothing
        data.Title = Caption
        data.Unit = unit
        ' Count - 1 right after Add is the index of the row just added.
        data.IndexNo = frmMain.lvAlarms.Items.Count - 1
    End Sub

End Module
