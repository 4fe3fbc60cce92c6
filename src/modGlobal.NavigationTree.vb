' Shared state and helpers for the main window: global flags, settings, connection objects and the
' navigation tree that lists device files under the sites folder. LoadSitesList builds the "sites"
' branch through DeviceFileNodeManager, and SelectDeviceNode, ReturnSiteNodeByPath and
' ReturnTreeNodeByPath then find and expand device nodes by their path relative to PathSites.
' InitFormControls reloads settings and resets the connection and configuration controls, so it
' runs at startup (VDSInit) and whenever DisplayEquipment picks a device with a different serial
' number. CheckAbortConnectionRequested is meant to be polled during long operations and latches
' an abort once one is seen.
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Threading
Imports System.Data.Common
Imports System.Text
Imports System.IO.Ports

Partial Module modGlobal

    ''' <summary>
    ''' CHR_1 is the separator LoadSitesList uses when joining serial numbers into
    ''' SerialNumbersInSitesList.
    ''' </summary>
    Public BreakFlags As String = "", CHR_1 As String = ChrW(1)
    Public APP_MODE As APPMODES = APPMODES.RELEASED
    Public SUPPRESS_FIRMWARE_UPDATES As Boolean = False
    Public NewFirmwareData As Byte()
    Public NewFirmware_Version As Double, CurrentFirmware_Version As Double

    Public Const EXT_DEVICE As String = ".dev"
    Public CurrBaudRate As Integer = 38400
    Public MinimumTimeout As Single = 5
    Public Const KEY_NAV_SITES As String = "sites" 'key of the sites treeview node

    Public Const STR_DETECTING_ZIGBEE_DONGLES As String = "Detecting..."
    Public Const STR_ZIGBEE_DONGLES_NOT_DETECTED As String = "ZigBee not detected"
    Public Const STR_DETECT_ZIGBEE_DONGLES As String = "- detect -" 'This item in the combobox activates detection (when clicked upon)
    Public Const DATE_BEFORE_TIME As Date = #1/1/2010#

    Public Const ENCODING_CODE_PAGE As Integer = 1252
    Public FlagConfigPageInitialised As String = ""

    Public boolCommandLineArgumentsProvided As Boolean = False
    Public boolAttachToConsole As Boolean = False
    Public IsAttachedToConsole As Boolean = False

    Public colorBackgroundSelectedItem As Color = SystemColors.Highlight
    Public colorDeviceFound As Color = Color.Yellow

    Public SerialNumbersInSitesList As String
    ''' <summary>
    ''' Code page 1252 (ENCODING_CODE_PAGE) maps each byte to one character, so byte data
    ''' round-trips through strings one-to-one.
    ''' </summary>
    Public AscEncoding As Encoding = Encoding.GetEncoding(ENCODING_CODE_PAGE)
    Public LogConsole As CLogger = Nothing
    Public thWatchdogInactivity As Thread = Nothing
    Public GlobalStatusText As String = "Ready"
    Public GlobalActivityOccurred As Boolean = False
    Public StrIfCondition As Boolean = False
    Public BareBonesConnection As Boolean = False
    Public FilenameTemplateOverride As String = ""
    Public NavTreePropertyManager As CNavigationTree = Nothing
    Public ControlToSelect As Control = Nothing

    Public IS_DEV_MODE As Boolean = False
    ''' <summary>
    ''' Upper bound of the COMn names InitFormControls adds to the serial and modem lists, giving
    ''' COM1 to COM99.
    ''' </summary>
    Public MAX_COM_PORTS As Integer = 99

    Public pathLastDownloadData As String = ""
    Public PathSites As String
    ''' <summary>
    ''' A file at this path is treated as an external abort request by
    ''' CheckAbortConnectionRequested, which deletes it once seen.
    ''' </summary>
    Public PathAbortRequest As String
    Public TreeSitesEnabledState As Boolean = True 'Used to record whether the treeview is enabled before the start of a read/write operation
    Public GasMeterDeviceType As EnumGasMeterDeviceTypeConstants = EnumGasMeterDeviceTypeConstants.Unknown
    Public GasMeter As IGasMeter
    Public gComStream As CComStream
    Public VDSDevice As CVDS3000 = Nothing

    Public CurrentPageID As String
    Public SuppressNavNodeSyncToPage As Boolean = False
    Public IsRunningOkPrev As Boolean = False
    Public IsGasMeterEnabled As Boolean = False

    Public ConnectionFailMessage As String = ""
    Public WithEvents DialogOpenFile As New OpenFileDialog
    Public WithEvents DialogSaveFile As New SaveFileDialog
    Public boolDialogOKPressed As Boolean = False

    Public gStatusMsg As String = ""
    Public gStatusMsgDisplayed As String = ""
    Public BreakCandidateChar As String = "|"

    Public export_config_blacklist() As String = {"#001", "#005", "#072", "#133"}

    Public ModeAutomaticOperation As EnumAutoOperationModeConstants = EnumAutoOperationModeConstants.Manual
    ''' <summary>
    ''' Declared with upper bound -1, so the schedule starts as an empty array.
    ''' </summary>
    Public AutomaticOperationsSchedule(-1) As StructAutoOperationData
    Public AutomaticOperationRunning As Boolean = False
    Public RequestAutoElevate As Boolean = False
    Public AutoElevateAttempted As Boolean = False 'Only once per run of the program
    Public DebugLogComWrite As String = ""
    Public DebugLogComRead As String = ""
    Public DebugLogComReadWrite As String = ""
    Public SuppressTimeouts As Boolean = False
    Public ZigBee_PrevConnectedRegisteredClient As String = ""
    Public ConnectedDeviceIdentified As Boolean = False
    Public boolLoadingConnectionData As Boolean = False
    Public boolConnectionCancelled As Boolean = False
    Public boolSaveSettings As Boolean = False
    Public boolSaveDeviceTypes As Boolean = False
    Public boolSaveDeviceSiteData As Boolean = False
    Public boolCancelRequested As Boolean = False
    Public boolRequestRefreshScheduler As Boolean = False
    Public boolRequestRefreshAccessState As Boolean = False
    Public boolNotifySiteInfoNotExistOnDevice As Boolean = False

    Public StackDebug As New Stack(Of Object)
    Public TextDebug As String = ""
    Public ProposedDeviceTimeOffset As Long = 0
    Public AutoOperationControlVariables As StructAutoOperationControlVariables
    Public CommStreamModemShared As CComStream = Nothing 'Is initialized upon a download; modem is released when a download does not occur, e.g. change of settings

    Public ConnectingToDevice As Boolean = False
    Public DisconnectingFromDevice As Boolean = False
    Public TicksWatchDogLastActivity As Long = 0
    Public SuppressNotRespondingDialog As Boolean = False
    Public thNotRespondingDialog As Thread = Nothing
    Public boolRequestShowNotRespondingDialog As Boolean = False
    Public boolAbortConnection As Boolean = False
    Public timeoutRunActionQueue As DateTime = Nothing
    Public globalTimeoutUnresponsive As New CTimeoutUnresponsive
    Public timeoutAbortConnection As Single = 0 'seconds
    Public timeoutNotResponding As Single = 0 'seconds
    Public ticksDeviceResponse As Long = 0

    Public STR_SUPPRESS_FIRMWARE_UPDATES() As String = {""}

    Public LastDeviceTimeSyncMessage As String = ""
    Public AuthenticatedFeatures As New StructAuthenticatedFeatures(0)
    Public DidMoreThanJustDownloadProfileData As Boolean = False
    Public ZigbeePortDetector As New ClassZigbeePortDetector
    ''' <summary>
    ''' Created by LoadSitesList; ReturnSiteNodeByPath calls into it, so it must run first.
    ''' </summary>
    Public DeviceFileNodeManager As clsDeviceFilesNodeManager


    ''' <summary>
    ''' Returns True once an abort is latched; nothing here sets boolAbortConnection back to False,
    ''' so the caller must clear it before the next connection.
    ''' </summary>
    Public Function CheckAbortConnectionRequested(Optional ByVal CommStream As CComStream = Nothing) As Boolean
        ' Static values survive between calls; lastCheck starts at DateTime.MinValue, so the first
        ' call always checks for the abort file.
        Static lastCheck As DateTime = Nothing, prevAbortRequested As Boolean = False
        Dim timeNow As DateTime
        Const timeoutCheckRequest As Double = 3

        If boolAbortConnection = False Then
            timeNow = Now()
            ' Throttles the disk check to once every 3 seconds however often this is polled, e.g.
            ' calls at 0s, 1s and 3.2s touch the file system only at 0s and 3.2s.
            If (timeNow.Subtract(lastCheck).TotalSeconds >= timeoutCheckRequest) Then
                If IO.File.Exists(PathAbortRequest) Then
                    boolAbortConnection = True
                    ' Deleting the request file keeps the same request from aborting the next
                    ' connection; a failed delete is ignored because the abort is already latched.
                    Try : IO.File.Delete(PathAbortRequest) : Catch ex As Exception : End Try
                    ' In automatic operation modes the abort is also passed on as a disconnect
                    ' operation.
                    If (Not ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual) Then
                        AutoExecuteOperation(AutoOperationConstants.CONNECTION_DISCONNECT, "???", "")
                    End If
                End If
                lastCheck = timeNow
            End If
            ' Also aborts when IsRunningOk changes from True (as recorded in IsRunningOkPrev) to
            ' False.
            If (IsRunningOkPrev = True) And (IsRunningOk() = False) Then
                boolAbortConnection = True
            End If
        Else
        End If

        prevAbortRequested = boolAbortConnection
        Return boolAbortConnection

    End Function

    Public Sub ResetAutoOperationControlVariables()
        With AutoOperationControlVariables
            .ScheduleDownloads = EnumAutoOperationControlStates.NotReady
        End With
    End Sub

    ''' <summary>
    ''' The sites tree is loaded before the controls, and the connection page is made current.
    ''' </summary>
    Public Sub VDSInit()
        LoadSitesList() 'Enumerate the 'Sites' folder
        InitFormControls("", "", True)
    End Sub

    ''' <summary>
    ''' Disconnect runs first, before the streams it may use are closed; each object is then set to
    ''' Nothing so a second call skips it.
    ''' </summary>
    Public Sub CloseAllResources()
        Disconnect()
        If (VDSDevice IsNot Nothing) Then
            VDSDevice.Close()
            VDSDevice = Nothing
        End If
        If Not (Inline846 Is Nothing) Then
            Inline846.Close()
            Inline846 = Nothing
        End If

        If Not (CommStreamModemShared Is Nothing) Then
            CommStreamModemShared.Close()
            CommStreamModemShared = Nothing
        End If

        If Not (gComStream Is Nothing) Then
            gComStream.Close()
            gComStream = Nothing
        End If

        ' Each form call is wrapped on its own so a failure closing or disposing one form does not
        ' stop the rest of the cleanup.
        Try : frmUploaderFirmware.Close() : Catch ex As Exception : End Try
        Try : frmUploaderFirmware.Dispose() : Catch ex As Exception : End Try
        Try : frmAdvanced.Close() : Catch ex As Exception : End Try
        Try : frmAdvanced.Dispose() : Catch ex As Exception : End Try

        DialogSaveFile = Nothing
        DialogOpenFile = Nothing
        thNotRespondingDialog = Nothing

    End Sub

    ''' <summary>
    ''' Settings are reloaded for RootPath and SerialNumber before any control is filled, because
    ''' the controls read Config.
    ''' </summary>
    Public Sub InitFormControls(Optional ByVal RootPath As String = "", Optional ByVal SerialNumber As String = "", Optional ByVal TurnToConnectionPage As Boolean = False)
        Dim i As Integer, j As Integer, portnames() As String, UsedPort As Integer, PortItem As String, sel_port_idx As Integer, sel_port_idx_m As Integer

        ' An open meter connection is closed first so it does not stay tied to the previous
        ' device's settings.
        If Not (GasMeter Is Nothing) Then Disconnect()
        LoadSettings(RootPath, SerialNumber)

        If TurnToConnectionPage Then CurrentPageID = "CONNECT"
        ' The serial-change button is shown only in internal mode or when the authenticated
        ' features allow serial number changes.
        If APP_MODE = APPMODES.INTERNAL Or AuthenticatedFeatures.AllowSerialNumberChange Then
            frmMain.btnEnableSerialChange.Visible = True
        Else
            frmMain.btnEnableSerialChange.Visible = False
        End If

        'Connection page init
        frmMain.cbConSerial.Items.Clear()
        frmMain.cbConZigbee.Items.Clear()
        frmMain.cbConModem.Items.Clear()

        portnames = SerialPort.GetPortNames
        Array.Sort(portnames)

        sel_port_idx = 0 : sel_port_idx_m = 0
        j = 0
        ' Every name COM1..COM99 is added to both lists, so j equals i - 1; e.g.
        ' Config.SerialPortName "COM3" selects index 2, and a name that matches none leaves index
        ' 0 (COM1).
        For i = 1 To MAX_COM_PORTS	  ' check open comports
            PortItem = "COM" & i.ToString
            UsedPort = -1
            If (UsedPort = -1) Then
                With frmMain
                    .cbConSerial.Items.Add(PortItem)
                    .cbConModem.Items.Add(PortItem)

                    If PortItem = Config.SerialPortName Then sel_port_idx = j
                    If PortItem = Config.ModemPortName Then sel_port_idx_m = j
                    j += 1
                End With
            End If
        Next

        With frmMain
            ' If the index cannot be applied, the first entry is selected instead.
            Try
                .cbConSerial.SelectedIndex = sel_port_idx
            Catch ex As Exception
                .cbConSerial.SelectedIndex = 0
            End Try
            Try : .cbConModem.SelectedIndex = sel_port_idx_m
            Catch ex As Exception : .cbConModem.SelectedIndex = 0 : End Try
        End With
        ' The flag is True only while the text boxes are filled from Config, so code that reads it
        ' can tell these assignments apart from user edits.
        boolLoadingConnectionData = True
        With frmMain
            .txtConModemPhone.Text = Config.ModemDialinNumber
            .txtConModemInitString.Text = Config.ModemInitString
            .txtConNetworkHost.Text = Config.NetworkHost
            .txtConNetworkPort.Text = Config.NetworkPort
        End With
        boolLoadingConnectionData = False

        'Set the communication channel options

        If Config.SelectedChannel = CComStream.Channels.ZIGBEE Then
            frmMain.tbConType.SelectedIndex = 0
        ElseIf Config.SelectedChannel = CComStream.Channels.MODEM Then
            frmMain.tbConType.SelectedIndex = 2
        ElseIf Config.SelectedChannel = CComStream.Channels.RS232 Then
            frmMain.tbConType.SelectedIndex = 1
        ElseIf Config.SelectedChannel = CComStream.Channels.NETWORK Then
            frmMain.tbConType.SelectedIndex = 3
        End If

        'Generic pages init
        With frmMain
            'Configuration page init
            .cbConfAccUsers.SelectedIndex = 0

            'All pages tag is used to keep track of what devices were initialised between operations and skip initialisation if there have been no changes lists
            .pageAlarms.Tag = ""
            .pageCalibration.Tag = ""
            .pageConfiguration.Tag = ""
            .pageConnection.Tag = ""
            .pageDeviceInfo.Tag = ""
            .pageDownload.Tag = ""
            .pageDeviceInfo.Tag = ""

            .cbConfSampGasPress.SelectedIndex = 0
            .cbConfSampGasTemp.SelectedIndex = 0
            .cbConfSampAuxPress.SelectedIndex = 0
            .cbConfSampCaseTemp.SelectedIndex = 0
            .cbConfSampFixedPCF.SelectedIndex = 1

            .cbConfTransPressType.SelectedIndex = 0
            .cbConfTransType.SelectedIndex = 0
            .cbConfSampCorrRelay.SelectedIndex = 0
            .cbConfSampUCorrRelay.SelectedIndex = 0

            With frmMain
                .cbEmailMonthlyDate1.SelectedIndex = 0
                .cbEmailMonthlyDate2.SelectedIndex = 0
                .numConfMSchHr.Value = 0
                .numConfMSchMin.Value = 0

                ' Clears all seven checkbox items (0 to 6).
                For i = 0 To 6
                    .cblConfMSchW1.SetItemChecked(i, False)
                Next i
            End With

            'Reset transducer config screen to default value
            .txtConfTransSerial.Text = ""
            .txtConfTransZ1.Text = ""
            .txtConfTransZ2.Text = ""
            .txtConfTransZ3.Text = ""
            .txtConfTransZ4.Text = ""
            .txtConfTransZ5.Text = ""
            .txtConfTransG1.Text = ""
            .txtConfTransG2.Text = ""
            .txtConfTransG3.Text = ""
            .txtConfTransG4.Text = ""
            .txtConfTransG5.Text = ""
            .txtConfTransAtmPressOffset.Text = ""
            .txtConfTransBasePress.Text = ""
            .txtConfTransBasetemp.Text = ""
        End With

        'Calibration Init
        InitCalibrationForm()
    End Sub

    ''' <summary>
    ''' Call this repeatedly; it changes the ZigBee list only while detection runs or after the
    ''' detector reports new results, and otherwise leaves the controls as they are.
    ''' </summary>
    Public Sub UpdateZigbeeControls()
        Dim i As Integer
        Dim indexToSelect As Integer = 0
        Dim fieldToSelect As String = Config.ZigBeePortName
        Static previouslyDetecting As Boolean = False

        With frmMain.cbConZigbee
            If ZigbeePortDetector.IsDetecting Then
                'ZigbeePortDetector has started detection; inform user
                frmMain.btnConnect.Enabled = Not frmMain.tbConType.SelectedIndex = 0
                ' The list is rebuilt only if it is not already showing the detecting message, so
                ' repeated calls do not clear and refill it each time.
                If .Items.Count = 0 Or (.Items.Count > 0 AndAlso Not .Items(0).ToString = STR_DETECTING_ZIGBEE_DONGLES) Then
                    'Required information not being displayed yet
                    .Items.Clear()
                    .Items.Add(STR_DETECTING_ZIGBEE_DONGLES)
                    .SelectedIndex = 0
                    .Enabled = False
                End If
            ElseIf ZigbeePortDetector.RecentlyUpdated Then
                Dim portnames() As String = ZigbeePortDetector.PortNames
                .Items.Clear()
                For i = 0 To portnames.Length - 1
                    .Items.Add(portnames(i))
                    ' Preselects the port saved in Config; if it is not among the detected ports,
                    ' the first port is selected.
                    If portnames(i) = fieldToSelect Then
                        indexToSelect = i
                    End If
                Next
                ' With no dongle found the list holds the not-detected message plus the detect
                ' item, and indexToSelect is still 0, so the message is selected.
                If .Items.Count = 0 Then .Items.Add(STR_ZIGBEE_DONGLES_NOT_DETECTED) : .Items.Add(STR_DETECT_ZIGBEE_DONGLES)
                .SelectedIndex = indexToSelect
                .Enabled = True
                frmMain.btnConnect.Enabled = True
                'other action taken on completion of port detection, e.g. auto-connect
                HandleSelectControl(frmMain.btnConnect)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the device-file nodes under the "sites" node and then restores the node that was
    ''' selected before, so a reload does not change the user's selection.
    ''' </summary>
    Public Sub LoadSitesList()
        With frmMain.tvNavigate

            Dim NodeSites As TreeNode = ReturnTreeNodeByKey(.Nodes, KEY_NAV_SITES)
            Dim NodeCurrentSelected As TreeNode = .SelectedNode

            If Not (NodeSites Is Nothing) Then
                DeviceFileNodeManager = New clsDeviceFilesNodeManager(PathSites, NodeSites, EXT_DEVICE)
                ' Serial numbers are joined with ChrW(1), a character that does not appear in
                ' them, so the result can be split again or searched for a serial number.
                SerialNumbersInSitesList = Join(DeviceFileNodeManager.SerialNumbers, CHR_1)
                DeviceFileNodeManager.LoadChildNodes(NodeSites, 1, 0)
                If Not (Config.RootPath = "") Then
                    ' Passes False, so the device node's branch is expanded but not selected;
                    ' selection is restored below anyway.
                    SelectDeviceNode(Config.RootPath & "\" & VDSSettings.Device.SerialNo, False)
                End If
            Else
                MsgBox("Could not locate 'Sites' node in navigation tree", MsgBoxStyle.Critical)

            End If

            .SelectedNode = NodeCurrentSelected
        End With
    End Sub


    ''' <summary>
    ''' Returns True only when PathDevice lies under PathSites and its node is found; a Nothing path
    ''' or a path outside the sites folder returns False.
    ''' </summary>
    Public Function SelectDeviceNode(ByVal PathDevice As String, Optional SelectNode As Boolean = False) As Boolean
        'Detect whether Path contains nodes below 'Sites' in the tree in order to monitor the tree state
        Dim sitePath As String, result As Boolean = False, NodeSites As TreeNode = Nothing

        If PathDevice Is Nothing Then

        Else

            If PathDevice.StartsWith(PathSites & "\") Then
                ' Strips the sites folder and its backslash, e.g. PathSites "C:\Data\Sites" and
                ' PathDevice "C:\Data\Sites\North\12345" give "North\12345".
                sitePath = PathDevice.Substring(PathSites.Length + 1)
                Dim siteNode As TreeNode = ReturnSiteNodeByPath(sitePath)

                If Not (siteNode Is Nothing) Then

                    Dim siteRoot As TreeNode = ReturnSiteNode()

                    With siteNode.TreeView
                        Dim nodePrevSelected As TreeNode = siteNode, nodeNextSelected As TreeNode = .SelectedNode
                        ' The whole sites branch is collapsed first so only the branch leading to
                        ' this device stays open.
                        siteRoot.Collapse(False)
                        nodePrevSelected = siteNode.Parent
                        ' Walks up from the node's parent, expanding each ancestor until the sites
                        ' root; this relies on the node lying below siteRoot, which
                        ' ReturnSiteNodeByPath ensures by searching only under it.
                        Do Until nodePrevSelected Is siteRoot
                            nodePrevSelected.Expand()
                            nodePrevSelected = nodePrevSelected.Parent
                        Loop

                        PopulateDeviceNodeControls()

                        If SelectNode Then
                            .SelectedNode = siteNode
                            siteNode.EnsureVisible()
                        End If

                    End With

                    result = True

                End If

            End If

            Return result

        End If

    End Function

    Public Sub PopulateDeviceNodeControls()
        If Config.DeviceFile IsNot Nothing Then
            Dim relPath As String = IO.Path.GetDirectoryName(ReturnPathRelative(PathSites, Config.DeviceFile))
            frmMain.txtPathDeviceNode.Text = "Site files\" & relPath
        End If
    End Sub

    ''' <summary>
    ''' Looks up the "sites" node by key anywhere in the navigation tree; returns Nothing if it is
    ''' missing.
    ''' </summary>
    Public Function ReturnSiteNode() As TreeNode
        Return ReturnTreeNodeByKey(frmMain.tvNavigate.Nodes, KEY_NAV_SITES)
    End Function

    Public Function ReturnSiteNodeByPath(ByVal Path As String) As TreeNode
        ' Asks DeviceFileNodeManager to load the nodes for this path before the search, so the
        ' tree walk below can reach them.
        DeviceFileNodeManager.LoadNode(Path, 1)
        Return ReturnTreeNodeByPath(ReturnSiteNode.Nodes, Path)
    End Function

    ''' <summary>
    ''' Walks Path one level at a time, matching node text without regard to case among siblings;
    ''' returns Nothing as soon as a level has no match.
    ''' </summary>
    Public Function ReturnTreeNodeByPath(ByVal Nodes As TreeNodeCollection, ByVal Path As String) As TreeNode
        'Efficient enough? Path is retrieved from a treenode which can be found by key lookup. Sites however will allow recursive search from branch to branch which is slower.
        Dim ptr As TreeNode = Nothing
        If Not (Nodes Is Nothing OrElse Nodes.Count = 0) Then
            Dim branch As TreeNode
            Dim pathLevels() As String = Split(Path, "\"), level_name As String

            If pathLevels.Length > 0 Then
                Dim i As Integer
                For i = 0 To pathLevels.Length - 1

                    level_name = pathLevels(i)
                    If i = 0 Then
                        ' The first level is matched among Nodes(0) and its siblings; each later
                        ' level is matched among the children of the node found one level up.
                        branch = Nodes(0)
                    Else
                        ' ptr cannot be Nothing here, because the loop exits as soon as a level
                        ' has no match.
                        branch = ptr.FirstNode
                        ptr = Nothing
                    End If

                    Do Until branch Is Nothing

                        If StrComp(branch.Text, level_name, CompareMethod.Text) = 0 Then

                            ptr = branch
                            Exit Do
                        End If
                        branch = branch.NextNode

                    Loop
                    If (ptr Is Nothing) Then
                        Exit For
                    End If
                Next i

            End If

        End If

        Return ptr
    End Function

    Public Function ReturnTreeNodeByKey(ByVal Nodes As TreeNodeCollection, ByVal Key As String) As TreeNode
        Dim Ptr As TreeNode = Nothing

        If Not (Nodes Is Nothing) Then

            ' Searches all descendants, not only direct children, and returns the first node whose
            ' key matches the lowercased Key.
            Dim MatchingNodes() As TreeNode = Nodes.Find(Key.ToLower, True)
            If MatchingNodes.Length > 0 Then Ptr = MatchingNodes(0)

        End If

        Return Ptr
    End Function

    ''' <summary>
    ''' Adds any missing nodes for a path below the sites folder, keyed by their cumulative relative
    ''' path; nodes that already exist are reused, so repeated calls add no duplicates.
    ''' </summary>
    Public Sub InsertPathIntoTree(ByVal path As String, ByVal IconIndex As Integer, Optional SelectNode As Boolean = False)
        Dim ptr As TreeNode, NodeBranch As TreeNode, ptrPath As String
        Dim subPaths() As String, i As Integer


        With frmMain.tvNavigate
            ' Any error jumps to the label at the end, so the tree is always enabled again even
            ' when the insert fails.
            On Error GoTo ERR_HANDLER_1
            .Enabled = False
            path = Replace(path, PathSites & "\", "")
            If path.Length = 0 Then GoTo ERR_HANDLER_1
            subPaths = Split(path, "\")

            If subPaths.Length = 0 Then GoTo ERR_HANDLER_1

            ptr = ReturnTreeNodeByKey(.Nodes, KEY_NAV_SITES)
            ptrPath = ""

            For i = 0 To subPaths.Length - 1

                ' Keys grow one level at a time, e.g. "North\12345" gives keys "North" and then
                ' "North\12345".
                ptrPath &= CStr(IIf(i = 0, "", "\")) & subPaths(i)   'Should match key of parent node to prevent duplicates
                NodeBranch = ptr.Nodes.Item(ptrPath)
                If NodeBranch Is Nothing Then
                    ' Only the last level gets the caller's icon; intermediate folder nodes use
                    ' image index 10.
                    If i = subPaths.Length - 1 Then
                        ' Selection is set to the parent before the new leaf is added, and only
                        ' when the leaf did not already exist.
                        If SelectNode Then .SelectedNode = ptr
                        NodeBranch = ptr.Nodes.Add(ptrPath, subPaths(i), IconIndex, IconIndex)
                    Else
                        NodeBranch = ptr.Nodes.Add(ptrPath, subPaths(i), 10, 10)
                    End If
                End If
                ptr = NodeBranch
            Next

ERR_HANDLER_1:
            .Enabled = True
        End With


    End Sub

    ''' <summary>
    ''' Collapses the whole tree and then expands each node along the path, using the same
    ''' cumulative keys as InsertPathIntoTree; it stops at the first key it cannot find.
    ''' </summary>
    Public Sub ExpandTreePath(ByRef tree As TreeView, ByVal path As String)
        Dim ptr As TreeNode, NodeBranch As TreeNode, ptrPath As String
        Dim subPaths() As String, i As Integer


        With tree
            On Error GoTo ERR_HANDLER_1
            .Enabled = False
            .CollapseAll()
            path = Replace(path, PathSites & "\", "")
            If path.Length = 0 Then GoTo ERR_HANDLER_1
            subPaths = Split(path, "\")

            If subPaths.Length = 0 Then GoTo ERR_HANDLER_1

            ' The first level is looked up by key among the tree's top-level nodes, not below the
            ' sites node.
            ptr = .Nodes(subPaths(0))
            ptrPath = (subPaths(0))
            If ptr Is Nothing Then GoTo ERR_HANDLER_1
            ptr.Expand()

            For i = 1 To subPaths.Length - 1

                ptrPath &= "\" & subPaths(i)   'Should match key of parent node to prevent duplicates
                NodeBranch = ptr.Nodes(ptrPath)
                If NodeBranch Is Nothing Then
                    Exit For
                Else
                    ptr = NodeBranch
                    ptr.Expand()
                End If

            Next

' Reached on success, on error and on an empty path, so the tree is always enabled again.
ERR_HANDLER_1:
            .Enabled = True
        End With

    End Sub

    ''' <summary>
    ''' RootPath is relative to PathSites with the serial number as its last part, e.g.
    ''' "North\Site1\12345" gives SiteDir "North\Site1" and SerialNumber "12345".
    ''' </summary>
    Public Sub DisplayEquipment(ByVal RootPath As String)
        Dim SerialNumber As String = ""
        Dim VDSFolder As String
        Dim SiteDir As String = ""
        Dim tmp As Integer

        tmp = InStrRev(RootPath, "\")
        If (tmp > 0) Then
            SiteDir = RootPath.Substring(0, tmp - 1)
            SerialNumber = RootPath.Substring(tmp)
        End If
        VDSFolder = PathSites & "\" & SiteDir

        ' A path with no backslash leaves SerialNumber empty, and nothing is done.
        If SerialNumber = "" Then Exit Sub
        If Not (IO.Directory.Exists(VDSFolder)) Then
            AppMsgBox("The files for the selected device cannot be found!", MsgBoxStyle.Critical, "")
            Exit Sub
        Else
            ' Controls are reinitialised only when a different device is chosen; choosing the
            ' device already loaded keeps its current state.
            If Not (VDSSettings.Device.SerialNo = SerialNumber) Then
                InitFormControls(VDSFolder, SerialNumber)
            End If
        End If
    End Sub

End Module
