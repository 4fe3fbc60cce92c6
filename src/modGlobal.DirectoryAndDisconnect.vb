' Manages where a device's local data folder lives, writes data files with an optional backup, and
' tears down a device connection. SetupDeviceDirectory builds a site path from the device's
' client, state, site code and serial number. It compares that path with the folder
' ReturnDevicePath reports and may move the existing folder there. It then creates the working
' subfolders, optionally saves device and site data through WriteBufferData, and reloads the sites
' list. Disconnect relies on this order: it saves through SetupDeviceDirectory while the serial
' number is still set, then closes the devices and resets shared state.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.IO.Ports
Imports System.Windows.Forms
Imports System.Text
Imports System.Math
Imports System.Threading.Tasks
Partial Module modGlobal
    ''' <summary>
    ''' Appended to the whole file name, so "X.ext" is backed up as "X.ext.bak" and keeps its own
    ''' extension.
    ''' </summary>
    Public Const EXT_BACKUP As String = ".bak"

    ''' <summary>
    ''' Decides the device's data folder and may move it there. AllowChangeToDefault lets an
    ''' existing folder be moved to the site path. ForceLoadSitesList reloads the sites list even
    ''' when nothing was saved or moved.
    ''' </summary>
    Public Sub SetupDeviceDirectory(Optional SaveDeviceAndSiteData As Boolean = False, Optional CreateBackupFiles As Boolean = False, Optional AllowChangeToDefault As Boolean = False, Optional ForceLoadSitesList As Boolean = False)
        Dim strLocalPath As String = ""
        Dim strUnknownSitePath As String = ""
        Dim strCurPath As String = Config.RootPath
        Dim strDevicePathSN As String
        Dim strClientPath As String, strStatePath As String, strSiteCodePath As String, strUnknownStatePath As String
        Dim blnMovedSiteFolder As Boolean = False
        Dim blnUseRemoteLocationPath As Boolean
        Dim blnUseLocationPath As Boolean = False
        Dim blnUseLocationPathAsDefault As Boolean = False
        Dim strSettingsPath As String = ""
        Dim strDeviceFilename As String = ""
        Dim strComPath As String = ""
        Dim strDeviceDirectory As String
        Dim blnFailedToMovePath As Boolean = False
        Dim blnDeviceIsVDS3000 As Boolean = False
        Dim strErrMsg As String = ""

        Dim siteInfoRef As CVDS3000.VDSSiteInfo = VDSSettings.Device.Site

        'If the incoming serial number is not specified and the gas meter is connected we retrieve the serial number from this meter
        If VDSSettings.Device.SerialNo = "" And Not GasMeter Is Nothing Then
            VDSSettings.Device.SerialNo = GasMeter.SerialNumber 'Path names are case sensitive on some OS's
        End If

        'Device serial number path id
        strDevicePathSN = "SN" & VDSSettings.Device.SerialNo

        blnDeviceIsVDS3000 = InStr(VDSSettings.Device.Title, "VDS3000", CompareMethod.Text) <> 0

        'Folder safe strings
        strClientPath = ReturnFolderSafeString(siteInfoRef.Client, "")
        strStatePath = ReturnFolderSafeString(siteInfoRef.State, ".")
        strSiteCodePath = ReturnFolderSafeString(siteInfoRef.SiteCode, ".")

        'Unknown state
        strUnknownStatePath = "Unknown state"

        ' A full location path needs all three parts. The placeholders below keep the path at four
        ' levels even when parts are missing.
        blnUseLocationPath = (strClientPath <> "" And strStatePath <> "" And strSiteCodePath <> "")
        blnUseLocationPathAsDefault = (strClientPath <> "" Or strStatePath <> "" Or strSiteCodePath <> "")
        If strClientPath = "" Then strClientPath = "Unknown distributor"
        If strStatePath = "" Then strStatePath = strUnknownStatePath
        If strSiteCodePath = "" Then strSiteCodePath = "Unknown site"

        ' Example: client "ClientA", state "QLD", site "S01" and serial 123 give
        ' PathSites\ClientA\QLD\S01\SN123. An empty client gives PathSites\Unknown
        ' distributor\QLD\S01\SN123.
        strSettingsPath = PathSites & "\" & strClientPath & "\" & strStatePath & "\" & strSiteCodePath & "\" & strDevicePathSN
        strUnknownSitePath = PathSites & "\Unknown distributor\" & strUnknownStatePath & "\Unknown site\" & strDevicePathSN

        strComPath = ReturnDevicePath(VDSSettings.Device.SerialNo, False)
        ' With no known device file, the local path falls back to the settings path, so the move
        ' block below is skipped.
        If strComPath.Length > 0 Then strLocalPath = Path.GetDirectoryName(strComPath)
        If strLocalPath.Length = 0 Then strLocalPath = strSettingsPath

        ' A move is considered when the caller allows it, or when the device currently sits under
        ' the all-unknown path.
        blnUseRemoteLocationPath = (AllowChangeToDefault Or strLocalPath = strUnknownSitePath)

        'We check the remote location path
        If blnUseRemoteLocationPath And strLocalPath <> strSettingsPath Then
            ' If the recorded folder no longer exists, Config.RootPath becomes the move source.
            If Not Directory.Exists(strLocalPath) Then strLocalPath = strCurPath

            'The local data should be moved to the remote path as we now know where the device belongs to
            strCurPath = strLocalPath
            strLocalPath = strSettingsPath

            ' The move happens only when the source exists and the destination does not. An
            ' existing destination is used as is, and the source is left in place.
            If Directory.Exists(strCurPath) Then
                If Not Directory.Exists(strLocalPath) Then
                    Try
                        ' Directory.Move needs the destination's parent to exist and the
                        ' destination itself to be absent, so only the parent is created.
                        strDeviceDirectory = Directory.GetParent(strLocalPath).FullName
                        ' Create the apps local application data directory if it doesn't exist
                        CreateFolderIfNotExists(strDeviceDirectory)
                        'The next line should not happen, but due to programming not being perfect at all times 
                        'it has sometimes resulted in an unhandled error under these conditions,
                        If Directory.Exists(strLocalPath) Then Directory.Delete(strLocalPath, True)
                        Directory.Move(strCurPath, strLocalPath)
                        CleanDirPath(strCurPath)
                        blnMovedSiteFolder = True
                    Catch ex As Exception
                        ' Line breaks are trimmed so the message fits the dialog shown further
                        ' down.
                        strErrMsg = ex.Message.Trim(vbCr, vbLf)
                        blnFailedToMovePath = True
                    End Try
                Else
                    strLocalPath = strSettingsPath
                End If
            End If

            strDeviceFilename = strLocalPath & "\" & VDSSettings.Device.SerialNo & EXT_DEVICE
            ' The device file's last write time is set to now, and any failure is ignored.
            If File.Exists(strDeviceFilename) Then
                Try
                    File.SetLastWriteTime(strDeviceFilename, Now)
                Catch ex1 As Exception
                End Try
            End If

        End If

        If Not blnMovedSiteFolder And Not blnFailedToMovePath Then
            ' blnMovedSiteFolder is passed by reference and becomes True if the folder is created,
            ' which later triggers LoadSitesList. On failure the method stops before any path
            ' names are updated.
            If Not CreateFolderIfNotExists(strLocalPath, True, blnMovedSiteFolder) Then Exit Sub
        End If

        If blnFailedToMovePath Then
            AppMsgBox("Failed to move local device data from: " & vbCrLf & vbCrLf _
                       & strCurPath & vbCrLf & vbCrLf & "to:" & vbCrLf & vbCrLf & strLocalPath & vbCrLf & vbCrLf & strErrMsg _
                       & vbCrLf & vbCrLf & "Ensure all files are closed before trying again.", MsgBoxStyle.Exclamation, "")
            ' After a failed move the device keeps using the source folder, so its data stays
            ' reachable.
            strLocalPath = strCurPath
        End If
            UpdatePathNames(strLocalPath, VDSSettings.Device.SerialNo)

            ' Creation failures here only show a message. Creating any of these folders also sets
            ' blnMovedSiteFolder.
            CreateFolderIfNotExists(Config.ProfilePath, False, blnMovedSiteFolder)
            CreateFolderIfNotExists(Config.EventLogPath, False, blnMovedSiteFolder)
            CreateFolderIfNotExists(Config.AlarmStatusesPath, False, blnMovedSiteFolder)

            If SaveDeviceAndSiteData Then
                WriteBufferData(Config.DeviceFile, DeviceDataToStr, CreateBackupFiles)
                WriteBufferData(Config.SiteDataFile, SiteDataToStr, CreateBackupFiles)
            End If

            ' The sites list is reloaded whenever data was written or a folder was moved or
            ' created.
            If SaveDeviceAndSiteData Or blnMovedSiteFolder Or ForceLoadSitesList Then LoadSitesList()

    End Sub

    ''' <summary>
    ''' Returns True if the folder already exists or was created. PathCreated is only ever set to
    ''' True, never reset, so a flag shared across several calls collects any creation. With
    ''' ClearPathOnError, the caller's path variable is emptied on failure.
    ''' </summary>
    Public Function CreateFolderIfNotExists(ByRef Path As String, Optional ClearPathOnError As Boolean = False, Optional ByRef PathCreated As Boolean = False) As Boolean
        CreateFolderIfNotExists = True
        If Not Directory.Exists(Path) Then
            Try
                Directory.CreateDirectory(Path)
                PathCreated = True
            Catch ex As Exception
                AppMsgBox("Error creating the following directory:" & vbCrLf & Path & vbCrLf & ex.Message.Trim(vbCr, vbLf), MsgBoxStyle.Critical, "")
                If ClearPathOnError Then
                    Path = ""
                End If
                CreateFolderIfNotExists = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' With a backup, any older .bak is deleted and the current file is renamed to it. Without one,
    ''' the file is deleted and errors are ignored. The write is still attempted after a failed
    ''' backup, but the result is then False.
    ''' </summary>
    Public Function WriteBufferData(ByRef Path As String, ByVal Buffer As String, Optional BackupExistingFile As Boolean = True) As Boolean
        Dim BackupPath As String = Path & EXT_BACKUP

        WriteBufferData = True
        If BackupExistingFile Then
            If File.Exists(Path) Then
                Try
                    If File.Exists(BackupPath) Then File.Delete(BackupPath)
                    File.Move(Path, BackupPath)
                Catch ex As Exception
                    'Failed to write file...
                    WriteBufferData = False
                End Try
            End If
        Else
            Try
                File.Delete(Path)
            Catch ex As Exception

            End Try
        End If

        Try
            File.WriteAllText(Path, Buffer, AscEncoding)
        Catch ex As Exception
            'Failed to write file 
            WriteBufferData = False
        End Try
    End Function

    Public Sub Disconnect()
        ' The current status is kept so it can be restored after the "Disconnecting..." message.
        Dim StatusMsg As String = gStatusMsg

        ' Set for the whole teardown and cleared only at the very end.
        DisconnectingFromDevice = True
        ProgressScrollOn("")
        If Not VDSDevice Is Nothing Then
            VDSDevice.ClearStatusMessages()
        End If
        DisplayStatus("Disconnecting...")
        frmMain.Enabled = False
        ' Must run before SerialNo is cleared below, because SetupDeviceDirectory builds its paths
        ' from the serial number.
        If boolSaveDeviceSiteData Then
            SetupDeviceDirectory(True, True)
            boolSaveDeviceSiteData = False
        End If

        If GasMeter Is Nothing And CommStreamModemShared IsNot Nothing Then
            CommStreamModemShared.Close()
        End If

        If Not VDSDevice Is Nothing Then
            Try
                ' If Close throws, the error is swallowed and VDSDevice is not set to Nothing.
                ' CommandScheduler3000 is cleared either way.
                VDSDevice.Close()
                VDSDevice = Nothing
            Catch ex As Exception

            End Try

            CommandScheduler3000 = Nothing
        End If

        If Not Inline846 Is Nothing Then
            Try
                Inline846.Close()
                Inline846 = Nothing
            Catch ex As Exception

            End Try
            ' The inline list is cleared whether or not Close succeeded.
            frmMain.lvDeviceInfoInline.Items.Clear()

        End If

        If Not Inline845 Is Nothing Then
            Try
                Inline845.Close()
                Inline845 = Nothing
            Catch ex As Exception

            End Try
            frmMain.lvDeviceInfoInline.Items.Clear()
        End If

        TaskScheduler = Nothing
        ConfigurationInline845.Initialised = False


        VDSSettings.Device.AddressSlave = ""
        VDSSettings.Device.SerialNo = ""

        GasMeter = Nothing
        frmMain.ActiveComStream = Nothing

        DisplayStatus(StatusMsg)
        IsGasMeterEnabled = False
        frmMain.Enabled = True
        frmMain.UpdateConnectButton()

        If CurrentPageID <> "CONNECT" Then frmMain.DisplayPage("CONNECT")

        ' SerialNo is already empty here, so settings are loaded without a device serial number.
        LoadSettings(Config.RootPath, VDSSettings.Device.SerialNo) 'Clear device config file

        ' While a new connection is in progress, the restored status message is left shown instead
        ' of "Disconnected".
        If Not ConnectingToDevice Then
            DisplayStatus("Disconnected")

        End If

        ProgressScrollOff("")

        ConnectedDeviceIdentified = False

        VDSSettings.Device.User.UserType = CVDS3000.VDSUserTypes.UNKNOWN
        Config.ExpectedDeviceType = ""
        Config.ExpectedSerialNo = ""

        LastDeviceTimeSyncMessage = ""

        ' After a cancelled connection, an enabled scheduler is switched off. Its checkbox is
        ' flashed yellow back to the form colour, and operation returns to manual mode.
        If boolConnectionCancelled Then
            If frmMain.chkSchedulerEnabled.Checked Then
                frmMain.chkSchedulerEnabled.Checked = False
                HandleControlColorTransition(frmMain.chkSchedulerEnabled, System.Drawing.Color.Yellow, frmMain.BackColor, 1000, True)
                SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
            End If
        End If

        AutoElevateAttempted = False
        frmMain.HandleConfigControlStates(True)

        'Inline config
        frmMain.gbInlineConfig.Visible = False
        frmMain.tabCalibration.Enabled = False
        frmMain.btnCalStartFull.Text = "Start"

        HandleCalibCancel()
        If LogConsole IsNot Nothing Then LogConsole.DeviceIdentifier = ""

        boolNotifySiteInfoNotExistOnDevice = False
        frmMain.lbNoSiteInfoMessage.Visible = boolNotifySiteInfoNotExistOnDevice
        DebugLogComReadWrite = ""
        boolAbortConnection = False

        frmMain.SetDownloadResultMessage("", 0, "", False)

        DisconnectingFromDevice = False
    End Sub

    ''' <summary>
    ''' Tab index 0 is ZIGBEE, 1 is RS232, 2 is MODEM and 3 is NETWORK. Any other index, such as -1
    ''' when nothing is selected, gives UNKNOWN.
    ''' </summary>
    Public Function ReturnSelectedChannel() As CComStream.Channels
        ReturnSelectedChannel = CComStream.Channels.UNKNOWN
        With frmMain
            Select Case .tbConType.SelectedIndex
                Case 3
                    ReturnSelectedChannel = CComStream.Channels.NETWORK
                Case 0
                    ReturnSelectedChannel = CComStream.Channels.ZIGBEE
                Case 2
                    ReturnSelectedChannel = CComStream.Channels.MODEM
                Case 1
                    ReturnSelectedChannel = CComStream.Channels.RS232
            End Select
        End With
    End Function

End Module
