' Helpers for Windows Forms control state, array growth, list and check box text, the
' automatic-operation mode, device file lookup under PathSites, list view highlighting and
' fixed-culture date parsing. SaveControlStates and RestoreControlStates form a pair:
' SetControlsEnabledState takes a snapshot before changing Enabled, and the array it returns can
' be passed to RestoreControlStates to undo the change. ReturnDeviceConnectionTextRecord depends
' on ReturnDevicePath, which caches its last lookup in a static array across calls and may ask the
' user to pick between equally recent device files. SetModeAutomaticOperation and ReturnIsIdle
' both read the module's ModeAutomaticOperation, GasMeter and ConnectingToDevice state.
Imports System.Threading
Imports System.IO
Imports System.Globalization

Partial Module modGlobal

    ''' <summary>
    ''' Culture used by DateParse, so date text is always read day-before-month, whatever the
    ''' machine's regional settings are.
    ''' </summary>
    Public Const CULTURE_NAME_EN_AU = "en-AU"

    ' instance of IGasMeter : can only be one at a time

    Public Function SaveControlStates(Controls() As Control, Optional SubContainers As Boolean = True) As ControlState()
        ' Result array, grown by one slot per recognised control; it starts empty, so Nothing or
        ' empty input returns an empty array, not Nothing.
        Dim CnStates() As ControlState = {}
        Dim CnState As ControlState
        ' Holds the child snapshots of a GroupBox until they are appended after the GroupBox's own
        ' entry, then it is reset for the next control.
        Dim CnStatesContainers() As ControlState = {}

        If Not Controls Is Nothing Then
            If Controls.Length > 0 Then
                For Each Control In Controls
                    CnState = New ControlState

                    CnState.Control = Control
                    CnState.Enabled = Control.Enabled
                    ' The switch is on the runtime type name, so a subclass of a listed control
                    ' (for example a class derived from TextBox) lands in Case Else and is not
                    ' recorded.
                    Select Case TypeName(Control)
                        Case "Label"
                            CnState.Text = Control.Text

                        Case "TextBox"
                            CnState.Text = Control.Text

                        Case "ComboBox"
                            ' ComboBox and ListView store only whether they were empty, not their
                            ' items, so a restore can clear them again but cannot bring back
                            ' removed items.
                            CnState.IsCleared = CType(Control, ComboBox).Items.Count = 0

                        Case "CheckBox"
                            CnState.Checked = CType(Control, CheckBox).Checked

                        Case "ListView"
                            CnState.IsCleared = CType(Control, ListView).Items.Count = 0

                        Case "ProgressBar"
                            CnState.ValueInt = CType(Control, ProgressBar).Value

                        Case "NumericUpDown"
                            CnState.ValueDec = CType(Control, NumericUpDown).Value

                        Case "GroupBox"
                            ' Recursion into the GroupBox's children, so the flat result lists the
                            ' GroupBox first and then every recorded control inside it, at any
                            ' depth of nested GroupBoxes.
                            CnStatesContainers = modGlobal.SaveControlStates(CnState.Control.Controls)

                        Case "Button"
                            CnState.Text = Control.Text

                        Case Else

                            ' Clearing the loop variable is what flags an unrecognised type, so
                            ' the check below leaves it out of the result.
                            Control = Nothing
                    End Select

                    If Not Control Is Nothing Then
                        ' ReDim Preserve with the old Length as the new upper bound grows the
                        ' array by exactly one element.
                        ReDim Preserve CnStates(CnStates.Length)
                        CnStates(CnStates.Length - 1) = CnState
                    End If

                    If CnStatesContainers.Length > 0 Then
                        CnStates = modGlobal.AppendArray(CnStates, CnStatesContainers)
                        CnStatesContainers = {}
                    End If

                Next
            End If
        End If

        Return CnStates

    End Function

    Public Sub RestoreControlStates(ControlStates() As ControlState)

        ' Nothing is accepted and does nothing; every entry's Control must be set, as
        ' SaveControlStates does.
        If Not ControlStates Is Nothing Then

            For Each CnSt As ControlState In ControlStates
                ' Enabled is restored for every entry, including Button and GroupBox entries,
                ' which have no case below; a saved Button Text is therefore not written back.
                CnSt.Control.Enabled = CnSt.Enabled

                Select Case TypeName(CnSt.Control)
                    Case "Label"
                        CnSt.Control.Text = CnSt.Text

                    Case "TextBox"
                        CnSt.Control.Text = CnSt.Text

                    Case "ComboBox"
                        ' Only the empty state is replayed: a control that was empty at save time
                        ' is cleared, and one that had items is left as it is now.
                        If CnSt.IsCleared Then CType(CnSt.Control, ComboBox).Items.Clear()

                    Case "CheckBox"
                        CType(CnSt.Control, CheckBox).Checked = CnSt.Checked

                    Case "ListView"
                        If CnSt.IsCleared Then CType(CnSt.Control, ListView).Items.Clear()

                    Case "ProgressBar"
                        ' ProgressBar.Value outside Minimum..Maximum throws, so a range changed
                        ' since the snapshot can make this line fail.
                        CType(CnSt.Control, ProgressBar).Value = CnSt.ValueInt

                    Case "NumericUpDown"
                        CType(CnSt.Control, NumericUpDown).Value = CnSt.ValueDec

                    Case Else
                        ' do nothing unknown control type!
                End Select
            Next

        End If
    End Sub

    Public Function AppendArray(ByRef Array1() As Integer, ByRef Array2() As Integer) As Integer()
        ' Result starts as the same array object as Array1; Array.Resize then allocates a new
        ' array, so Array1 is untouched when something is appended, and when Array2 is empty the
        ' caller gets Array1 itself back.
        Dim Result() As Integer = Array1

        If Array2.Length > 0 Then
            ' Example: lengths 3 and 2 give a 5-element result, with Array2 copied into indexes 3
            ' and 4. A Nothing Array2 throws on its Length before this point.
            Array.Resize(Result, Array1.Length + Array2.Length)
            Array.Copy(Array2, 0, Result, Array1.Length, Array2.Length)
        End If

        Return Result

    End Function

    Public Function AppendArray(ByRef Array1() As modGlobal.ControlState, ByRef Array2() As modGlobal.ControlState) As modGlobal.ControlState()
        ' Same logic as the Integer overload; SaveControlStates uses it to append GroupBox
        ' children after their container.
        Dim Result() As modGlobal.ControlState = Array1

        If Array2.Length > 0 Then
            Array.Resize(Result, Array1.Length + Array2.Length)
            Array.Copy(Array2, 0, Result, Array1.Length, Array2.Length)
        End If

        Return Result

    End Function

    Public Function AppendArray(ByRef Array1() As String, ByRef Array2() As String) As String()
        Dim Result() As String = Array1

        If Array2.Length > 0 Then
            Array.Resize(Result, Array1.Length + Array2.Length)
            Array.Copy(Array2, 0, Result, Array1.Length, Array2.Length)
        End If

        Return Result

    End Function

    Public Function AppendArray(ByRef Array1() As Byte, ByRef Array2() As Byte) As Byte()
        Dim Result() As Byte = Array1

        If Array2.Length > 0 Then
            Array.Resize(Result, Array1.Length + Array2.Length)
            Array.Copy(Array2, 0, Result, Array1.Length, Array2.Length)
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Unlike the other overloads, Array2 is ByVal; the result is built the same way.
    ''' </summary>
    Public Function AppendArrayObj(ByRef Array1() As Object, ByVal Array2() As Object) As Object()
        Dim Result() As Object = Array1

        If Array2.Length > 0 Then
            Array.Resize(Result, Array1.Length + Array2.Length)
            Array.Copy(Array2, 0, Result, Array1.Length, Array2.Length)
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Appends Text in place through ByRef and returns the new length. With AllowDuplicates False
    ''' and Text already present, the array is unchanged and its current length is returned.
    ''' </summary>
    Public Function AppendText(ByRef StringArray() As String, ByRef Text As String, Optional AllowDuplicates As Boolean = True) As Integer
        Dim Append As Boolean = True

        If Not AllowDuplicates Then
            ' Array.IndexOf uses String equality, so the duplicate check is exact and
            ' case-sensitive.
            If Array.IndexOf(StringArray, Text) > -1 Then Append = False
        End If

        If Append Then
            ReDim Preserve StringArray(StringArray.Length)
            StringArray(StringArray.Length - 1) = Text
        End If

        Return StringArray.Length

    End Function

    ''' <summary>
    ''' AppendDate, AppendInt, AppendDouble, AppendObject and AppendElement all grow the caller's
    ''' array by one in place and return the new length; the array must not be Nothing, because its
    ''' Length is read first.
    ''' </summary>
    Public Function AppendDate(ByRef DateArray() As Date, ByRef NewDate As Date) As Integer
        ReDim Preserve DateArray(DateArray.Length)
        DateArray(DateArray.Length - 1) = NewDate

        Return DateArray.Length

    End Function

    Public Function AppendInt(ByRef IntArray() As Integer, ByRef Value As Integer) As Integer
        ReDim Preserve IntArray(IntArray.Length)
        IntArray(IntArray.Length - 1) = Value

        Return IntArray.Length

    End Function

    Public Function AppendDouble(ByRef DoubleArray() As Double, ByRef value As Double) As Integer
        ReDim Preserve DoubleArray(DoubleArray.Length)
        DoubleArray(DoubleArray.Length - 1) = value

        Return DoubleArray.Length

    End Function

    Public Function AppendObject(ByRef SomeArray() As Object, ByRef Element As Object) As Integer

        ReDim Preserve SomeArray(SomeArray.Length)
        SomeArray(SomeArray.Length - 1) = Element

        Return SomeArray.Length

    End Function

    ''' <summary>
    ''' Generic form of the single-element appenders, usable for any element type.
    ''' </summary>
    Public Function AppendElement(Of ElementType)(ByRef SomeArray() As ElementType, ByRef Element As ElementType) As Integer

        ReDim Preserve SomeArray(SomeArray.Length)
        SomeArray(SomeArray.Length - 1) = Element

        Return SomeArray.Length

    End Function

    ''' <summary>
    ''' Grows the caller's array in place by Elements.Length and copies Elements after the old last
    ''' item. Example: 3 items plus 2 gives upper bound 3+2-1 = 4, with Elements at indexes 3 and 4.
    ''' An empty Elements leaves the array as it is.
    ''' </summary>
    Public Function AppendElements(Of ElementType)(ByRef SomeArray() As ElementType, ByRef Elements() As ElementType) As Integer
        Dim start As Integer = SomeArray.Length

        If Elements.Length > 0 Then
            ReDim Preserve SomeArray(SomeArray.Length + Elements.Length - 1)
            Array.Copy(Elements, 0, SomeArray, start, Elements.Length)
        End If

        Return SomeArray.Length

    End Function

    ''' <summary>
    ''' Gives the index at which Element belongs in an array already sorted by Comparer; the result
    ''' is meant to be passed to InsertElement to keep the order.
    ''' </summary>
    Public Function ReturnSortIndex(Of T)(ByRef SomeArray() As T, ByVal Element As T, Comparer As IComparer(Of T)) As Integer
        Dim index As Integer = Array.BinarySearch(SomeArray, Element, Comparer)

        ' Array.BinarySearch returns the bitwise complement of the insertion point when no match
        ' is found, and Xor -1 flips it back. Example: {10,20,30}, search 25 returns -3, and -3
        ' Xor -1 = 2, the slot before 30. On a match, the found index is returned as is.
        If index < 0 Then index = index Xor -1

        Return index

    End Function

    ''' <summary>
    ''' Inserts in place by shifting later items one slot to the right. An Index past the end is
    ''' clamped to the end, so the element is appended.
    ''' </summary>
    Public Sub InsertElement(Of T)(ByRef SomeArray() As T, ByVal Element As T, Index As Integer)
        Dim first As Integer
        Dim last As Integer

        If Index >= 0 Then
            If Index > SomeArray.Length Then Index = SomeArray.Length
            ReDim Preserve SomeArray(SomeArray.Length)
            ' Example: {a,b,c}, Index 1: after growing to 4 slots, the loop copies slot 2 to 3 and
            ' slot 1 to 2, and ends with first = 1, so x goes there, giving {a,x,b,c}. When Index
            ' equals the old length, the loop body never runs and first keeps its start value, the
            ' new last slot.
            For first = SomeArray.Length - 1 To Index + 1 Step -1
                last = first - 1
                SomeArray(first) = SomeArray(last)
            Next

            SomeArray(first) = Element
        Else
            ' A negative index only shows a message box; the array is not changed.
            MsgBox("Negative indexes (" & CType(Index, String) & ") not yet handled!!!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End If

    End Sub

    ''' <summary>
    ''' Returns a new array without the zero-length entries and keeps the order of the rest.
    ''' Whitespace-only entries are kept, and a Nothing entry would throw on its Length.
    ''' </summary>
    Public Function DeleteBlankArrayEntries(TextArray() As String) As String()
        Dim arr() As String = {}

        For i As Integer = 0 To TextArray.Length - 1
            If TextArray(i).Length > 0 Then
                ReDim Preserve arr(arr.Length)
                arr(arr.Length - 1) = TextArray(i)
            End If
        Next
        Return arr

    End Function

    ''' <summary>
    ''' Builds read commands in two groups: each row of FileRanges is an inclusive (first, last)
    ''' pair of file numbers, followed by one command per entry of FileNames.
    ''' </summary>
    Public Function ReturnCommandsFileRead(Optional FileRanges(,) As Integer = Nothing, Optional FileNames() As String = Nothing, Optional CommandPrefix As String = "ft") As String()
        Dim c As String
        Dim strCmd() As String = {}
        Dim i As Integer

        If Not FileRanges Is Nothing Then
            ' UBound on a 2-D array gives the upper bound of its first dimension, which is the
            ' number of rows minus 1.
            For i = 0 To UBound(FileRanges)
                For fn = FileRanges(i, 0) To FileRanges(i, 1)
                    ' Numbers are zero-padded to three digits after "#". Example: prefix "ft" and
                    ' row (3,5) give "ft#003", "ft#004" and "ft#005"; a row whose first is greater
                    ' than its last adds nothing.
                    c = CommandPrefix & "#" & Format(fn, "000")
                    AppendText(strCmd, c)
                Next
            Next
        End If

        If Not FileNames Is Nothing Then
            For fn = 0 To FileNames.Length - 1
                ' Named files get the prefix with no "#" and no padding.
                c = CommandPrefix & FileNames(fn)
                AppendText(strCmd, c)
            Next
        End If

        Return strCmd

    End Function

    ''' <summary>
    ''' The snapshot is taken before Enabled is changed, so the returned states hold the original
    ''' values. Only the listed controls are switched, although the snapshot also covers the
    ''' children of any GroupBox.
    ''' </summary>
    Public Function SetControlsEnabledState(ByVal Controls() As Control, EnabledState As Boolean) As ControlState()
        Dim RecordCtrl As Control
        Dim CtrlCols As Control.ControlCollection = Nothing
        Dim CtrlStates() As ControlState = {}

        If Controls.Length > 0 Then
            CtrlStates = modGlobal.SaveControlStates(Controls)

            For Each RecordCtrl In Controls
                RecordCtrl.Enabled = EnabledState
            Next
        End If

        Return CtrlStates

    End Function

    Public Sub SetControlsReadOnlyState(ByVal Controls() As Control, ReadOnlyState As Boolean)
        Dim RecordCtrl As Control

        For Each RecordCtrl In Controls
            ' Only TextBox controls have ReadOnly set here; other control types in the array are
            ' skipped.
            If TypeOf RecordCtrl Is TextBox Then CType(RecordCtrl, TextBox).ReadOnly = ReadOnlyState
        Next
    End Sub

    Public Sub RegisterControl(ByRef Controls As Control(), Control As Control)
        ' Adds Control to the caller's array only if it is not already there, so registering the
        ' same control twice keeps a single entry.
        If Array.IndexOf(Controls, Control) = -1 Then
            ReDim Preserve Controls(Controls.Length)
            Controls(Controls.Length - 1) = Control
        End If
    End Sub

    Public Sub UpdateScheduleDevicesLinkedList()
        Dim ExtDevFiles() As String
        Dim pathFile As String
        Dim stFile As String
        ' The named group "sn" captures an optional VC or DL prefix plus digits that sit right
        ' before the device extension at the end of the file name.
        Dim rx As New Text.RegularExpressions.Regex("(?<sn>(VC|DL)?\d+)" & EXT_DEVICE & "$")
        Dim rm As Text.RegularExpressions.Match
        Dim SerialNumber As String
        Dim trDevice As CTextRecord

        ' Searches every folder below PathSites for files ending in the device extension.
        ExtDevFiles = Directory.GetFiles(PathSites, "*" & EXT_DEVICE, SearchOption.AllDirectories)

        For Each pathFile In ExtDevFiles
            stFile = Path.GetFileName(pathFile)
            rm = rx.Match(stFile)
            If rm.Success Then
                SerialNumber = rm.Groups("sn").Value

                ' load text record
                trDevice = CTextRecord.Find(trScheduleDevices, FN_SERIAL_NUMBER, SerialNumber, False, True, CompareMethod.Binary)
            End If
        Next

    End Sub

    Public Function ReturnText_CheckBox(CheckBox As CheckBox, Optional TextChecked As String = "", Optional TextUnchecked As String = "", Optional TextIndeterminate As String = "") As String
        ' Starting from TextIndeterminate means a Nothing CheckBox, or the Indeterminate state,
        ' returns that text.
        Dim Text As String = TextIndeterminate

        If Not CheckBox Is Nothing Then
            Select Case CheckBox.CheckState
                Case CheckState.Checked
                    Text = TextChecked

                Case CheckState.Unchecked
                    Text = TextUnchecked

                Case CheckState.Indeterminate
                    ' keep TextIndeterminate

                Case Else
                    ' do nothing!?

            End Select
        End If

        Return Text

    End Function

    Public Function ReturnText_CheckedListBoxCheckedItems(CheckedListBox As CheckedListBox, Optional Delimiter As String = ",", Optional MaxItemTextLength As Integer = 0, Optional ItemsMapText As String = "") As String
        Dim arrItemsText() As String = {}
        Dim arrItemsMapText() As String
        Dim i As Integer
        Dim strItemText As String
        Dim JoinMap As Boolean = False

        ' Split on an empty string still returns one element, which is why the map is only used
        ' when ItemsMapText is not empty and its part count equals the item count.
        arrItemsMapText = Split(ItemsMapText, Delimiter)

        If ItemsMapText.Length > 0 Then
            If arrItemsMapText.Length = CheckedListBox.Items.Count Then
                JoinMap = True
            Else
                ' On a count mismatch the user is warned, and JoinMap stays False, so the items'
                ' own display text is used instead.
                MsgBox("Number of mapped items [" & ItemsMapText & "] must equal number of items in checked list box (" & CType(CheckedListBox.Items.Count, String) & ")", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If
        End If

        ' Example: items A, B and C with map "x,y,z" and only B and C checked gives "y,z"; with
        ' MaxItemTextLength 1 and no map, the checked items give "B,C" truncated to one character
        ' each.
        For i = 0 To CheckedListBox.Items.Count - 1
            If CheckedListBox.GetItemChecked(i) Then
                If JoinMap Then
                    strItemText = arrItemsMapText(i)
                Else
                    strItemText = CheckedListBox.GetItemText(CheckedListBox.Items(i))
                End If
                If MaxItemTextLength > 0 Then strItemText = Left(strItemText, MaxItemTextLength)
                modGlobal.AppendText(arrItemsText, strItemText)
            End If
        Next

        Return Join(arrItemsText, Delimiter)

    End Function

    Public Sub SetModeAutomaticOperation(Mode As EnumAutoOperationModeConstants)
        Dim Active As Boolean = False
        Dim col As Color = Color.LemonChiffon
        Dim Idle As Boolean

        ' Runs only when the mode actually changes, so repeated calls with the current mode leave
        ' the thread and the UI alone.
        If ModeAutomaticOperation <> Mode Then
            ModeAutomaticOperation = Mode
            Active = ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual

            ' Read after the new mode is stored, so entering any non-Manual mode always gives Idle
            ' False and disables the two management buttons below.
            Idle = ReturnIsIdle()

            If Active Then
                If thWatchdogInactivity Is Nothing Then
                    ' The condition is always True, so the inactivity watchdog starts for every
                    ' non-Manual mode, AutoCommandLine included, and only if one is not already
                    ' running.
                    If True Or Mode <> EnumAutoOperationModeConstants.AutoCommandLine Then
                        Try
                            thWatchdogInactivity = CreateThread(New ThreadStart(AddressOf WatchDogInactivity))
                            thWatchdogInactivity.Start()
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Else
                If Not thWatchdogInactivity Is Nothing Then
                    ' Leaving automatic operation aborts the watchdog and clears the reference, so
                    ' the next switch to an automatic mode creates a new one.
                    thWatchdogInactivity.Abort()
                    thWatchdogInactivity = Nothing
                End If
            End If

            frmMain.lbAutomaticOperations1.Visible = Active
            frmMain.lbAutomaticOperations2.Visible = Active

            If Not Active Then col = Color.Yellow

            ' Both labels fade from yellow to light yellow when entering automatic mode, or stay
            ' yellow when leaving it, using the same 4000 argument.
            modGlobal.HandleControlColorTransition(frmMain.lbAutomaticOperations1, Color.Yellow, col, 4000, True)
            modGlobal.HandleControlColorTransition(frmMain.lbAutomaticOperations2, Color.Yellow, col, 4000, True)

            ' The site tree accepts input only in Manual mode.
            SetTreeSitesEnabledState(ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual)

            frmMain.btnManageDevices.Enabled = Idle
            frmMain.btnManageScheduler.Enabled = Idle

            ' enable/disable multi-select for scheduled tasks
            frmMain.lvScheduledTasks.MultiSelect = Not Active

        End If

    End Sub

    Public Function ReturnIsIdle() As Boolean

        ' Idle means Manual mode, no GasMeter instance and no connection in progress; And
        ' evaluates all three conditions.
        Return modGlobal.ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual And GasMeter Is Nothing And Not ConnectingToDevice

    End Function

    ''' <summary>
    ''' returns Nothing if the device file is not found or cannot be loaded
    ''' </summary>
    Public Function ReturnDeviceConnectionTextRecord(ByVal SerialNumber As String, Optional DownloadProfile As Boolean = True, Optional DownloadEventLog As Boolean = True, Optional DefaultPassword As String = "") As CTextRecord
        Dim trDev As CTextRecord = Nothing
        Dim trCfg As CTextRecord = Nothing
        Dim trSource As CTextRecord = Nothing
        ' An empty path, when no device file is found or the user cancels the choice, makes the
        ' function return Nothing.
        Dim pathDev As String = ReturnDevicePath(SerialNumber)
        Dim pathCfgGm As String = ""

        ' generic date to be used
        Dim DateDefault As String = "01/01/2010 0:00"

        ' dynamic arrays {downloadFlag, field name of date, field name of count}
        Dim EDdl() As Boolean = {DownloadProfile, DownloadEventLog}
        Dim EDdf() As String = {FN_DATE_PROFILE, FN_DATE_EVENT}
        Dim EDif() As String = {FN_DAYS_PROFILE, FN_DAYS_EVENT}

        ' integer flag produced by EDdl()
        Dim i As Integer = 0

        If pathDev.Length > 0 Then
            Dim idx As Integer

            ' get path of config file for configuration, cell number etc.
            pathCfgGm = System.IO.Path.GetDirectoryName(pathDev) & "\config.dat"

            ' load gas meter device config file
            trDev = CTextRecord.LoadFile(pathDev, True, True, False, 0, "")

            ' load config file for the scheduled devices i.e. config.dat per (site) folder
            trCfg = CTextRecord.LoadFile(pathCfgGm, True, True, True, 0, "")

            ' Only a successfully loaded device file leads to a record; without it trSource stays
            ' Nothing.
            If Not trDev Is Nothing Then
                ' step 2 : dynamically create text record for scheduled task
                trSource = New CTextRecord
                trSource.SetValues({{FN_SERIAL_NUMBER, SerialNumber}})
                ' Modem, password and network fields come from the site config.dat, while the
                ' slave address comes from the device file.
                trSource.CopyValues(trCfg, {FN_MODEM_NUMBER, FN_MODEM_INIT_STRING, FN_PASSWORD, FN_NET_HOST, FN_NET_PORT})
                trSource.CopyValues(trDev, {FN_ADDR_SLAVE})
                ' DefaultPassword fills the password only when both a default is given and the
                ' password copied from the config is empty.
                If DefaultPassword.Length > 0 Then If trSource.Value(FN_PASSWORD, "").Length = 0 Then trSource.SetValue(FN_PASSWORD, DefaultPassword, "")

                ' Each download flag is written into its matching days field as "-1" when
                ' requested and "0" otherwise. Example: DownloadProfile True and DownloadEventLog
                ' False set FN_DAYS_PROFILE to "-1" and FN_DAYS_EVENT to "0".
                For idx = 0 To UBound(EDdl)
                    If EDdl(idx) Then
                        i = -1
                    Else
                        i = 0
                    End If
                    trSource.SetValue(EDif(idx), i.ToString(), "")
                Next
            End If
        End If

        Return trSource
    End Function

    ''' <summary>returns the path of the device file for a serial number</summary>
    ''' <param name="SerialNumber">serial number of the device</param>
    ''' <param name="SuppressExtension">determines if device ".dev" extension path is returned</param>
    ''' <returns>full path to site folder for serial number</returns>
    ''' <remarks>the function remembers the path for serial number and the last time the folder (device) was accessed</remarks>
    Public Function ReturnDevicePath(SerialNumber As String, Optional SuppressExtension As Boolean = False) As String
        ' Static one-entry cache that keeps the last serial number and its resolved path across
        ' calls.
        Static SerialNumberPath() As String = {"", ""} ' should correspond to indexes below
        Const IDX_SERIAL_NUMBER As Integer = 0
        Const IDX_PATH As Integer = 1

        Dim DevicePath As String = ""
        Dim FileNameExt As String
        Dim PathDevFiles() As String
        Dim c As Integer
        Dim TimeStamp As DateTime
        Dim TimeStampPrev As DateTime
        Dim iPrevLast As Integer
        Dim IDxsRepeated() As Integer = {}
        Dim selPath() As String = {}

        If SerialNumberPath(IDX_SERIAL_NUMBER) = SerialNumber Then
            ' A cached path is reused only while its file still exists; otherwise the folders are
            ' searched again.
            If File.Exists(SerialNumberPath(IDX_PATH)) Then
                DevicePath = SerialNumberPath(IDX_PATH)
            End If
        End If

        If DevicePath.Length = 0 Then
            FileNameExt = SerialNumber & EXT_DEVICE

            PathDevFiles = Directory.GetFiles(PathSites, FileNameExt, SearchOption.AllDirectories)

            If PathDevFiles.Length > 0 Then
                ' order by time stamp and if more than one found determine most recently modified file or series of files
                ' if a series of most recently modified files exists ask the user to pick one
                For c = 0 To PathDevFiles.Length - 1
                    TimeStamp = File.GetLastWriteTime(PathDevFiles(c))
                    ' Tracks the most recent write time, restarting the candidate list whenever a
                    ' newer file appears and adding files with an equal time. Example: times t1,
                    ' t3, t3, t2 leave candidates {1, 2}, and a prompt follows.
                    If c = 0 OrElse TimeStamp > TimeStampPrev Then
                        ReDim IDxsRepeated(0)
                        IDxsRepeated(0) = c
                        TimeStampPrev = TimeStamp
                        iPrevLast = c
                    ElseIf c > 0 AndAlso TimeStamp = TimeStampPrev Then
                        AppendInt(IDxsRepeated, c)
                    End If
                Next

                ' With two or more equally recent files, the user picks one from a "|"-separated
                ' list of paths relative to PathSites; the path is taken by the index read back
                ' from c, and only when GetInputList returns True.
                If IDxsRepeated.Length > 1 Then
                    For c = 0 To IDxsRepeated.Length - 1
                        AppendText(selPath, ReturnPathRelative(PathSites, PathDevFiles(IDxsRepeated(c))))
                    Next

                    If frmGetInput.GetInputList(Join(selPath, "|"), DevicePath, "", "Multiple folders found for device with serial number: " & SerialNumber & vbNewLine & "Select relevant folder:", "Device path", c) Then
                        DevicePath = PathDevFiles(IDxsRepeated(c))
                    End If
                Else
                    DevicePath = PathDevFiles(iPrevLast)
                End If

                ' The cache is refreshed after every search that finds files, and it stores the
                ' path with the extension.
                SerialNumberPath = {SerialNumber, DevicePath}
            End If
        End If

        ' Stripping the extension happens after caching, so the cache always keeps the full file
        ' path; an empty path stays empty.
        If SuppressExtension And DevicePath.Length > EXT_DEVICE.Length Then DevicePath = Left(DevicePath, DevicePath.Length - EXT_DEVICE.Length)

        Return DevicePath

    End Function

    ''' <summary>
    ''' sets selected item backcolor to a specific color - only if the selected items have changed (also returns currently selected item)
    ''' </summary>
    ''' <param name="ListView">list view control</param>
    ''' <param name="PrevSelectedListViewItem">previously selected list view item</param>
    ''' <param name="BackColorSelected">back color for the newly selected item</param>
    Public Sub SetSelectedListViewItemBackColor(ListView As ListView, ByRef PrevSelectedListViewItem As ListViewItem, BackColorSelected As Color)
        Dim NewSelectedItem As ListViewItem = Nothing

        ' check if item has not changed already
        If Not ListView Is Nothing Then
            ' Only the first selected item is tracked, so with multi-select only one item is
            ' highlighted.
            If ListView.SelectedItems.Count > 0 Then NewSelectedItem = ListView.SelectedItems(0)

            ' Compares by reference, so nothing is repainted while the same item stays selected;
            ' the ByRef argument then holds the new item for the next call.
            If Not NewSelectedItem Is PrevSelectedListViewItem Then
                ' update backcolor of item
                ' remove back color from previously selected item (if any)
                If Not PrevSelectedListViewItem Is Nothing Then PrevSelectedListViewItem.BackColor = ListView.BackColor

                ' set new backcolor to newly selected item
                If Not NewSelectedItem Is Nothing Then NewSelectedItem.BackColor = BackColorSelected

                ' Invalidate followed by Update forces an immediate repaint instead of waiting for
                ' the next paint message.
                ListView.Invalidate()
                ListView.Update()

                PrevSelectedListViewItem = NewSelectedItem
            End If
        End If

    End Sub

    Public Sub SetListViewSelectedItemsBackcolor(ListView As ListView, Color As Color, Optional UpdateNonSelectedItems As Boolean = False)
        Dim liv As ListViewItem

        If UpdateNonSelectedItems Then
            For Each liv In ListView.Items
                If liv.Selected Then
                    liv.BackColor = Color
                Else
                    ' Non-selected items are reset only when they differ, which avoids redundant
                    ' BackColor assignments.
                    If liv.BackColor <> ListView.BackColor Then liv.BackColor = ListView.BackColor
                End If
            Next
        Else
            For Each liv In ListView.SelectedItems
                liv.BackColor = Color
            Next
        End If

    End Sub

    Public Function ReturnListViewItemFromTextRecord(ListView As ListView, TextRecord As CTextRecord) As ListViewItem
        Dim liv As ListViewItem

        For Each liv In ListView.Items
            ' Matches by reference on the item Tag and returns the first match; a Tag that holds
            ' another type makes CType throw InvalidCastException.
            If CType(liv.Tag, CTextRecord) Is TextRecord Then Return liv
        Next

        Return Nothing

    End Function

    Public Sub PopulateListViewFromTextRecords(ListView As ListView, FirstTextRecord As CTextRecord, SubAppendListViewItem As SubAppendListViewItem)
        Dim task As CTextRecord = FirstTextRecord

        ' The list is cleared first, so the view mirrors only the chain that starts at
        ' FirstTextRecord.
        ListView.Items.Clear()

        ' Walks the records through NextRecord until it reaches Nothing, and the delegate adds one
        ' item per record in chain order.
        While Not task Is Nothing
            SubAppendListViewItem(ListView, task)
            task = task.NextRecord
        End While
    End Sub

    Public Sub UnselectAllListViewItems(ListView As ListView)
        Dim liv As ListViewItem

        If Not ListView Is Nothing Then
            For Each liv In ListView.SelectedItems
                liv.Selected = False
            Next
        End If
    End Sub

    ' OK Always return a valid date!!!
    Public Function DateParse(ByVal DateTimeText As String, Optional DefaultDate As Date = Nothing) As Date
        ' An omitted DefaultDate is the DateTime default value, so empty or unparseable text gives
        ' that value and never an exception.
        Dim dateret As Date = IIf(DefaultDate = Nothing, CType(Nothing, DateTime), DefaultDate)

        If DateTimeText <> "" Then
            Try
                ' Parsing always uses en-AU, so numeric dates are read day before month whatever
                ' the current culture; any parse exception leaves the default in place.
                dateret = DateTime.Parse(DateTimeText, CultureInfo.GetCultureInfo(CULTURE_NAME_EN_AU))
            Catch ex As Exception
                ' silently return DefaultDate
            End Try
        End If

        Return dateret

    End Function

End Module
