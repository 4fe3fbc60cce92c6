Option Strict On
Option Explicit On

Imports System.IO
Imports System.Deployment.Application
Partial Module modGlobal

    ''' <summary>
    ''' This extension ends in ".csv", so profile files are sent to Excel by OpenCSV.
    ''' </summary>
    Public Const EXT_PROFILE As String = ".prf.csv"
    Public Const EXT_EVENTLOG As String = ".log.csv"
    Public Const EXT_ALARMS As String = ".alm"
    Public Const FN_PATH_TEMPLATE_PROFILE As String = "PATHTMPLTPROFILE"

    Public Const STR_DEVICE_NAME_846 As String = "IN-LINE 846"
    Public Const STR_DEVICE_NAME_845 As String = "IN-LINE 845"

    Public PathBatchFiles As String
    Public PathSettings As String
    Public PathScheduleGroups As String
    Public PathScheduleDevices As String
    Public PathSchedulerFailedTasks As String
    Public PathDeviceTypes As String
    Public PathTemplates As String
    Public PathLogs As String
    Public PathDebug As String
    Public PathTemp As String
    Public PathSafeSave As String
    Public PathRecentDownloads As String
    Public PathAutoTime As String
    Public PathAutoConfig As String
    Public PathSecurity1 As String
    Public PathSecurity2 As String
    Public PathCalRefInstruments As String
    Public PathTestCRC As String
    Public PathFolderEXE As String
    Public PathTemplatesSource As String

    Public AppFileInfo As System.IO.FileInfo


    ''' <summary>
    ''' Returns a hex string representing the bytes of data.  The string will be of the format [PREFIX][HEX VALUE][DELIMITER] per byte of data.
    ''' For example, Data=0x0D,0xEF, Prefix="0x", Delimiter=":" will return "0x0D:0xEF"
    ''' </summary>
    ''' <param name="Data">ByVal Array of Bytes: The byte values to be returned as hex.</param>
    ''' <param name="Prefix">ByVal String (optional):  String value to be inserted before each hex byte value.</param>
    ''' <param name="Delimiter">ByVal String (optional): String value used to delimit each hex byte value.</param>
    ''' <param name="ReverseBytes">optional:  set to true to return the hex string with the bytes reversed</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function ReturnHexText(ByVal Data() As Byte, Optional ByVal Prefix As String = "", Optional ByVal Delimiter As String = ",", Optional ReverseBytes As Boolean = False) As String
        Dim i As Integer
        Dim s As String = ""

        If ReverseBytes Then
            For i = Data.Length - 1 To 0 Step -1
                ' Hex gives uppercase digits with no leading zero, so each byte is padded to two
                ' characters, e.g. 5 becomes "05".
                s &= Prefix & Hex(Data(i)).PadLeft(2, Chr(Asc("0"))) & Delimiter
            Next
        Else
            For i = 0 To Data.Length - 1
                s &= Prefix & Hex(Data(i)).PadLeft(2, Chr(Asc("0"))) & Delimiter
            Next
        End If

        ' This strips the trailing delimiter. Any non-empty Data gives a string longer than the
        ' delimiter, so an empty array returns "".
        If s.Length > Delimiter.Length Then
            Return s.Substring(0, s.Length - Delimiter.Length)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Overloads the default ReturnHexText method to allow single value input.  Prefix is always an empty string, default delimiter returned is 
    ''' an empty string (single value, so no need to delimit) and default ReverseBytes output returns false.
    ''' </summary>
    ''' <param name="Value">Value to be converted to a byte and then converted to a hex string without any padding on either end</param>
    ''' <returns>String: Hex value</returns>
    ''' <remarks></remarks>
    Public Function ReturnHexText(ByVal Value As Byte) As String
        Return ReturnHexText(New Byte() {Value}, "", "", False)
    End Function

    Public Function ReturnHexText(ByVal Value As UInt32) As String
        ' GetBytes returns bytes in machine order, and reversing them on little-endian gives the
        ' most significant byte first. For example, &H12345678UI gives "12345678".
        Return ReturnHexText(BitConverter.GetBytes(Value), "", "", BitConverter.IsLittleEndian)
    End Function

    Public Function ReturnHexText(ByVal Value As UInt16) As String
        ' For example, &HABUS gives "00AB", because every byte is padded to two digits.
        Return ReturnHexText(BitConverter.GetBytes(Value), "", "", BitConverter.IsLittleEndian)
    End Function

    Public Function GetDeviceTime(ByRef DeviceTime As Date) As Boolean
        Dim success As Boolean = False

        If GasMeter IsNot Nothing Then
            ' DeviceTime is left unchanged when there is no gas meter.
            DeviceTime = GasMeter.DeviceTime
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Returns the given DateTime value as a String in standard format dd/MM/yyyy HH:mm
    ''' </summary>
    ''' <param name="DateTime"></param>
    ''' <param name="FormatString"></param>
    ''' <param name="InvalidDateText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReturnDateTimeText(ByVal DateTime As Date, Optional ByVal FormatString As String = "dd/MM/yyyy HH:mm", Optional ByVal InvalidDateText As String = STR_DEVICE_NAME_UNKNOWN) As String
        Dim s As String
        s = InvalidDateText
        ' #12:00:00 AM# is the default Date value (01/01/0001 00:00), so an unset date returns
        ' InvalidDateText. By default that text is "<unknown>".
        If DateTime <> #12:00:00 AM# Then
            ' In a custom format, "/" is replaced by the current culture's date separator, so the
            ' output separator can differ from "/".
            s = Format(DateTime, FormatString)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Creates an explorer path from the given TreeNode.  It will return an empty String if the given TreeNode is any other type than that
    ''' representing a file that can be explored within Explorer.  It will also return a boolean to indicate if the returned path is a file (to enable
    ''' explorer to select that file).
    ''' </summary>
    ''' <param name="TreeNode">ByVal TreeNode to be examined to see if can return an Explorer compatible path</param>
    ''' <param name="ReturnedIsFile">Optional ByRef Boolean indicating if the returned path is a file (that explorer can select).  [Default set to false.]</param>
    ''' <returns>String:  The explorer path (if one can be extracted from the given TreeNode); otherwise empty String.</returns>
    ''' <remarks></remarks>
    Public Function ReturnExplorerPathFromTreeNode(ByVal TreeNode As TreeNode, Optional ByRef ReturnedIsFile As Boolean = False) As String
        Dim s As String = ""
        Dim t As String
        ' A node that is not a site node returns "".
        If IsSiteNode(TreeNode) Then
            t = ReturnSitePath(TreeNode, True)
            ReturnedIsFile = False 'assume directory

            ' The image index decides which file the node stands for. Any other index falls back
            ' to the sites folder, and ReturnedIsFile stays False.
            Select Case TreeNode.ImageIndex
                Case 9, 10
                    'we have a valid site node
                    s = t

                Case 6
                    'we have the path of a describing file for a device
                    s = t & EXT_DEVICE
                    ReturnedIsFile = True

                Case 8
                    'we have a describing path of a folder containing the device profile file(s)
                    s = t & EXT_PROFILE
                    ReturnedIsFile = True

                Case 7
                    'we have the path of an event log file
                    s = t & EXT_EVENTLOG
                    ReturnedIsFile = True

                Case 11
                    'we have the path of an alarms file
                    s = t & EXT_ALARMS
                    ReturnedIsFile = True

            End Select

            ' ReturnSitePath's result is joined under PathSites here.
            If s.Length > 0 Then
                s = PathSites & "\" & s
            Else
                s = PathSites
            End If

        End If

        Return s
    End Function

    ''' <summary>
    ''' Opens the given path in explorer.  If the given path is a file, explorer will open, selecting that file in the 
    ''' file list view
    ''' </summary>
    ''' <param name="Path">ByVal String: path to be opened/selected</param>
    ''' <remarks></remarks>
    Public Sub OpenFileExplorer(ByVal Path As String, Optional ByVal SelectPath As Boolean = False)
        Dim s As String
        s = "explorer.exe "
        ' An empty path opens nothing.
        If Path.Length > 0 Then
            If SelectPath Then
                ' "/select," makes Explorer open the parent folder with this item highlighted. The
                ' quotes keep paths with spaces intact.
                s &= "/select,""" & Path & """"
            Else
                s &= """" & Path & """"
            End If
            Shell(s, AppWinStyle.NormalFocus, False)
        End If
    End Sub

    ''' <summary>
    ''' Opens a text editor (notepad) to edit the given file.  It is assumed that the given path is to a file, unless overridden by CreateFileIfNotExists.
    ''' </summary>
    ''' <param name="Path">ByVal String: path to be opened/selected (assumed to be a file path, or a folder path with CreateFileIfNotExists set to true)</param>
    ''' <param name="CreateFileIfNotExists">Optional ByVal Boolean: set to true (default false) to create a file of the given PathSource, if one doesn't already exist</param>
    ''' <returns>True if opens either existing or new file, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function OpenTextEditor(ByVal Path As String, Optional ByVal CreateFileIfNotExists As Boolean = False) As Boolean
        ' The file is not created here. True only means notepad was started.
        If File.Exists(Path) Or CreateFileIfNotExists Then
            Shell("notepad.exe """ & Path & """", AppWinStyle.NormalFocus, False)
            OpenTextEditor = True
        Else
            OpenTextEditor = False
        End If
    End Function

    ''' <summary>
    ''' Opens the given file in Excel if it is a CSV file; otherwise (or if Excel fails to open) in the text editor
    ''' </summary>
    ''' <param name="Path">ByVal String: path to be opened/selected (assumed to be a file path)</param>
    ''' <returns>True iff opened file successfully</returns>
    ''' <remarks></remarks>
    Public Function OpenCSV(ByVal Path As String) As Boolean
        ' Only paths ending in ".csv" are tried in Excel. Other paths, or a failed Excel start,
        ' fall back to the text editor, which returns False for a missing file.
        If LCase(Trim(Path)).EndsWith(".csv") AndAlso RunApplication("excel.exe", Path, True) Then
            Return True
        End If
        Return OpenTextEditor(Path)
    End Function

    ''' <summary>
    ''' Starts the given application through the shell with the given arguments, which are put in
    ''' quotes when QuoteArguments is set (for a path holding spaces).
    ''' </summary>
    ''' <returns>True iff the application was started</returns>
    Public Function RunApplication(ByVal ApplicationName As String, ByVal Arguments As String, Optional ByVal QuoteArguments As Boolean = False) As Boolean
        Dim ShellProcess As Process = Nothing
        If QuoteArguments Then Arguments = """" & Arguments & """"
        Return StartShellProcess(ApplicationName, Arguments, ShellProcess)
    End Function

    ''' <summary>
    ''' Starts the given file or program through the shell. The started process is returned in
    ''' ShellProcess and raises Exited when it ends.
    ''' </summary>
    ''' <returns>True iff a process was started; False on any error</returns>
    Public Function StartShellProcess(ByVal FileName As String, ByVal Arguments As String, ByRef ShellProcess As Process) As Boolean
        Try
            ShellProcess = New Process()
            ShellProcess.StartInfo = New ProcessStartInfo(FileName, Arguments)
            ShellProcess.StartInfo.UseShellExecute = True
            ShellProcess.EnableRaisingEvents = True
            Return ShellProcess.Start()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets all internal application paths.  This would be invoked when a change to the resulting paths has occurred (as the result of a MyAppData change).
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetApplicationPaths(Optional ByRef ReturnedPathTemplateToAssign As String = "")
        Dim s As String
        Dim sp(5) As String
        Dim i As Integer

        ' frmMain.PathAppData and AppFileInfo must be set before this runs.
        s = frmMain.PathAppData

        PathSites = s & "\Sites"
        PathSettings = s & "\Settings.dat"
        PathBatchFiles = s & "\BatchFiles.dat"
        PathScheduleDevices = s & "\ScheduleDevices.dat"
        PathScheduleGroups = s & "\ScheduleGroups.dat"
        PathSchedulerFailedTasks = s & "\ScheduleFailedTasks.dat"
        PathDeviceTypes = s & "\DeviceTypes.dat"
        PathTemplates = s & "\Templates"
        PathLogs = s & "\Logs"
        PathTemp = s & "\Temp"
        PathTestCRC = AppFileInfo.DirectoryName & "\TestCRCEvent.txt"
        PathDebug = s & "\Debug"
        PathRecentDownloads = s & "\Recent downloads"
        PathSafeSave = s & "\Saved"
        PathFolderEXE = Path.GetDirectoryName(Application.ExecutablePath)
        PathTemplatesSource = PathFolderEXE & "\Templates"
        PathSecurity1 = s & "\Security.dat"
        PathSecurity2 = PathFolderEXE & "\Security.dat"
        PathCalRefInstruments = s & "\CalRefInstruments.txt"
        PathAutoConfig = PathFolderEXE & "\AUTOTELE.CFG"
        PathAutoTime = PathFolderEXE & "\AUTOTIME.LOG"
        PathAbortRequest = PathFolderEXE & "\AbortConn.flg"

        Dim PathTemplate As String
        PathTemplate = PathTemplates & "\GasExplorer format.txt"
        ReturnedPathTemplateToAssign = PathTemplate

        sp(0) = PathSites
        sp(1) = PathTemplates
        sp(2) = PathLogs
        sp(3) = PathRecentDownloads
        sp(4) = PathSafeSave
        sp(5) = PathTemp

        ' This loop reuses s, so after it s no longer holds the application data folder. Only
        ' these folders are created, not the file paths set above.
        For Each s In sp
            If Not Directory.Exists(s) Then
                Try
                    Directory.CreateDirectory(s)
                Catch ex As Exception
                    ' A folder that cannot be created is reported, and the remaining folders are
                    ' still attempted.
                    MsgBox("Failed to create path: " & s & vbCrLf & ex.Message.Trim(New Char() {ControlChars.Cr, ControlChars.Lf}), MsgBoxStyle.Exclamation)
                End Try
            End If
        Next

        ' The profile report templates: a newer copy beside the program replaces the one in
        ' PathTemplates, and a missing one is written from the resources
        Dim TemplateResources() As String = {"ProfTemp_GasExplorer", "ProfTemp_GMTalkDOS", "ProfTemp_GMTalkWin_from_909CH2", "ProfTemp_GMTalkWin", "ProfTemp_PRO_from_909CH2", "ProfTemp_PRO"}
        For i = 0 To TemplateResources.Length - 1
            s = PathTemplates & "\" & ReturnTemplatePaths()(i) & EXT_TEMPLATE
            If Not CopyFileIfNewer(PathTemplatesSource & "\" & ReturnTemplatePaths()(i) & EXT_TEMPLATE, s) AndAlso Not File.Exists(s) Then File.WriteAllText(s, My.Resources.ResourceManager.GetString(TemplateResources(i)))
        Next

        ' The debug folder is created only in internal mode.
        If APP_MODE = APPMODES.INTERNAL Then
            If Not Directory.Exists(PathDebug) Then
                Try
                    Directory.CreateDirectory(PathDebug)
                Catch ex As Exception
                    MsgBox("Failed to create path: " & PathDebug & vbCrLf & ex.Message.Trim(New Char() {ControlChars.Cr, ControlChars.Lf}), MsgBoxStyle.Exclamation)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the given source file to the destination path if the source file is newer.  [Based on timestamp rather than any version number.]
    ''' </summary>
    ''' <param name="PathSource"></param>
    ''' <param name="PathDestination"></param>
    ''' <param name="ErrorMessage">Optional (default empty string) ErrorMessage - returns any error message produced.  Returns true iff this string is empty</param>
    ''' <returns>Boolean:  True iff source file copied to destination path successfully</returns>
    ''' <remarks></remarks>
    Public Function CopyFileIfNewer(ByVal PathSource As String, ByVal PathDestination As String, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim s As String

        Dim DateSource As DateTime
        Dim DateDestination As DateTime

        Dim ok As Boolean
        Dim copy As Boolean

        ok = False
        copy = True
        s = ""
        ErrorMessage = ""

        If File.Exists(PathSource) Then
            ' A missing destination is always copied to.
            If File.Exists(PathDestination) Then
                DateSource = File.GetLastWriteTime(PathSource)
                DateDestination = File.GetLastWriteTime(PathDestination)
                ' The copy runs only when the source is strictly newer. Equal timestamps skip the
                ' copy and still count as success.
                copy = DateSource > DateDestination
            End If

            If copy Then
                Try
                    File.Copy(PathSource, PathDestination, True)
                Catch ex As Exception
                    ErrorMessage = "Failed to copy file: """ & PathSource & """ to """ & PathDestination & """: " & ex.Message.Trim(New Char() {ControlChars.Cr, ControlChars.Lf})
                End Try
            End If

        Else
            'source file not found
            ErrorMessage = "Source file not found: """ & PathSource & """"
        End If

        ' Success is read from ErrorMessage, which is cleared at the start, so text left from an
        ' earlier call does not affect the result.
        Return ErrorMessage = ""

    End Function

    Public Function GetFileForLoading(ByRef ReturnedPath As String, Optional ByVal DefaultPath As String = "", Optional ByVal Message As String = "") As Boolean
        Dim s As String = ""
        Dim FileName As String = ""
        Dim PathChosen As Boolean = False

        ' DialogOpenFile must already hold a dialog instance, because nothing in this module
        ' creates one.
        With DialogOpenFile
            .Multiselect = False
            ' The open dialog will not accept a file that does not exist.
            .CheckFileExists = True
            ' looks like this next line is the only way to get a custom dialog message into the open dialog
            ' (only MessageBox keeps the system title)
            If Message.Length > 0 Then
                ' The dialogs are shared, so when Message is empty the title left by an earlier
                ' call stays in place.
                .Title = Message
            End If
            If DefaultPath.Length > 0 Then
                Call GetDefaultPathAndFile(DefaultPath, s, FileName)
                .InitialDirectory = s
                .FileName = FileName
            Else
                .InitialDirectory = frmMain.PathAppData
                .FileName = ""
            End If
            frmMain.boolFileOkPressed = False
            ' The flag is reset before showing so an OK from an earlier dialog is not read as this
            ' one. The result of ShowDialog is not used.
            boolDialogOKPressed = False
            .ShowDialog()
            If boolDialogOKPressed Then
                If .FileName.Length > 0 Then
                    ReturnedPath = .FileName
                    PathChosen = True
                End If
            End If
        End With

        Return PathChosen

    End Function

    ''' <summary>
    ''' Returns via a popup dialog a file path.  It also returns a boolean indicating success or a negative response.  
    ''' </summary>
    ''' <param name="ReturnedPath">ByRef String: file path returned</param>
    ''' <param name="DefaultPath">Optional ByVal String: default file path to initialise the dialog</param>
    ''' <param name="Message">Optional ByVal String: message to be displayed in the dialog (default value if not given (empty string) )</param>
    ''' <returns>Boolean: True iff file selected, false if cancelled</returns>
    ''' <remarks></remarks>
    Public Function GetFileForSaving(ByRef ReturnedPath As String, Optional ByVal DefaultPath As String = "", Optional ByVal Message As String = "") As Boolean
        Dim s As String = ""
        Dim FileName As String = ""
        Dim PathChosen As Boolean = False

        With DialogSaveFile
            .CheckFileExists = False
            ' looks like this next line is the only way to get a custom dialog message into the save dialog
            ' (only MessageBox keeps the system title)
            If Message.Length > 0 Then
                .Title = Message
            End If
            If DefaultPath.Length > 0 Then
                Call GetDefaultPathAndFile(DefaultPath, s, FileName)
                .InitialDirectory = s
                .FileName = FileName
            Else
                .InitialDirectory = frmMain.PathAppData
                .FileName = ""
            End If
            frmMain.boolFileOkPressed = False
            boolDialogOKPressed = False
            .ShowDialog()
            If boolDialogOKPressed Then
                If .FileName.Length > 0 Then
                    ReturnedPath = .FileName
                    PathChosen = True
                End If
            End If
        End With

        Return PathChosen

    End Function

    Private Sub GetDefaultPathAndFile(ByVal DefaultPath As String, ByRef ReturnedParentFolder As String, ByRef ReturnedFileName As String)
        ReturnedParentFolder = ""
        ReturnedFileName = ""
        ' TrimEnd removes every trailing backslash, so the folder is passed without one.
        If DefaultPath.EndsWith("\") Then
            ReturnedParentFolder = DefaultPath.TrimEnd(CType("\", Char))
        ElseIf File.Exists(DefaultPath) Then
            ReturnedParentFolder = Path.GetDirectoryName(DefaultPath)
            ReturnedFileName = Path.GetFileName(DefaultPath)
        ElseIf Directory.Exists(DefaultPath) Then
            ReturnedParentFolder = DefaultPath
        Else
            ' The file does not exist yet. If its folder exists, the rest becomes the file name,
            ' e.g. "C:\Data\new.csv" gives "C:\Data" and "new.csv". Otherwise both results stay
            ' empty.
            ReturnedParentFolder = Path.GetDirectoryName(DefaultPath)
            If Directory.Exists(ReturnedParentFolder) Then
                ReturnedFileName = DefaultPath.Remove(0, ReturnedParentFolder.Length + 1)
            Else
                ReturnedParentFolder = ""
            End If
        End If
    End Sub

    Public Sub InitialiseDeviceTypeRecords(Optional ByVal PathTemplateToAssign As String = "")
        Dim PathDeviceTypeRecords As String
        Dim RecordsToLoad As CTextRecord
        Dim Record As CTextRecord
        Dim RecordLoad As CTextRecord
        Dim NewRecord As CTextRecord
        Dim PathTemplate As String

        PathDeviceTypeRecords = PathDeviceTypes

        RecordsToLoad = CTextRecord.LoadFile(PathDeviceTypeRecords, True, True, False, 5, "")

        ' A template inside PathTemplates is stored relative to it, e.g. "<PathTemplates>\a.txt"
        ' becomes "a.txt". A template anywhere else keeps its full path.
        PathTemplate = ReturnPathRelative(PathTemplates, PathTemplateToAssign)

        ' Clearing the global list first means records held from an earlier call are not carried
        ' over.
        DeviceTypeRecords = Nothing


        'add the default record if none exist
        NewRecord = CTextRecord.Insert(DeviceTypeRecords, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True))
        NewRecord.SetValues(New String(,) {{"ID", 0.ToString}, {"CODE", "?"}, {"NAME", STR_DEVICE_NAME_UNKNOWN}})

        ' The records are kept in insertion order: unknown (ID 0), then 845 (ID 3) and 846 (ID 2)
        ' only when 84X support is authenticated, then 3000 (ID 1).
        If AuthenticatedFeatures.Support84X Then
            'set the device records to the two default records
            NewRecord = CTextRecord.Insert(DeviceTypeRecords, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True))
            NewRecord.SetValues(New String(,) {{"ID", 3.ToString}, {"CODE", STR_DEVICE_TYPE_845}, {"NAME", STR_DEVICE_NAME_845}})
            NewRecord = CTextRecord.Insert(DeviceTypeRecords, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True))
            NewRecord.SetValues(New String(,) {{"ID", 2.ToString}, {"CODE", STR_DEVICE_TYPE_846}, {"NAME", STR_DEVICE_NAME_846}})
        End If
        NewRecord = CTextRecord.Insert(DeviceTypeRecords, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True))
        NewRecord.SetValues(New String(,) {{"ID", 1.ToString}, {"CODE", STR_DEVICE_TYPE_3000}, {"NAME", "VDS3000"}})
        'match each device type record with its loaded record
        RecordLoad = DeviceTypeRecords
        Do Until RecordLoad Is Nothing
            ' IDs, codes and names always come from the code above. Loaded records are matched by
            ' exact ID text, and loaded records with any other ID are ignored.
            Record = CTextRecord.Find(RecordsToLoad, "ID", RecordLoad.Value("ID", ""), False, False, CompareMethod.Binary)
            If Record IsNot Nothing Then
                ' Only the template path and the detect-on-connect setting are taken from the
                ' file.
                RecordLoad.CopyValues(Record, {FN_PATH_TEMPLATE_PROFILE, "DETECTONCONNECT"})
            End If
            ' The given template fills only record paths still empty after loading, so a stored
            ' path wins. An empty template assigns nothing.
            If PathTemplate.Length > 0 Then
                If RecordLoad.Value(FN_PATH_TEMPLATE_PROFILE, "").Length = 0 Then
                    RecordLoad.SetValue(FN_PATH_TEMPLATE_PROFILE, PathTemplate, "")
                End If
            End If

            RecordLoad = RecordLoad.NextRecord
        Loop

    End Sub

    ''' <summary>
    ''' Returns a pathname given a root path and a path which is to be evaluated.  If the path contains root path details (includes ":\" or begins with "\\") then the path returned is the given path; otherwise, the given root path 
    ''' folder is prepended to the given path to get the absolute path.
    ''' </summary>
    ''' <param name="RefRootPath">ByVal String: reference root path</param>
    ''' <param name="RelativePath">ByVal String: path to be evaluated</param>
    ''' <returns>String representing the absolute pathname</returns>
    ''' <remarks></remarks>
    Public Function ReturnPathAbsolute(ByVal RefRootPath As String, ByVal RelativePath As String) As String
        Dim s As String

        s = ""

        ' A UNC path, a path containing ":\" anywhere, or a path from the Unix root "/" is
        ' absolute. A path starting with a single backslash counts as relative. Example: root
        ' "C:\App" and "Sites\A" give "C:\App\Sites\A".
        If RelativePath.StartsWith("\\") Or RelativePath.IndexOf(":\") > -1 Or RelativePath.StartsWith("/") Then
            s = RelativePath
        Else
            s = RefRootPath & "\" & RelativePath
        End If

        Return s
    End Function

    ''' <summary>
    ''' If the AbsolutePath lies within the RefRootPath folder then the root path is removed, leaving just the relative element of the AbsolutePath.  The
    ''' relative element is then returned.  Otherwise the AbsolutePath is returned.
    ''' </summary>
    ''' <param name="RefRootPath">ByVal String: reference root path</param>
    ''' <param name="AbsolutePath">ByVal String: path to be evaluated, that contains the root path</param>
    ''' <returns>String representing the relative pathname</returns>
    ''' <remarks></remarks>
    Public Function ReturnPathRelative(ByVal RefRootPath As String, ByVal AbsolutePath As String) As String
        Dim s As String

        s = AbsolutePath

        ' The root must be followed by "\", so "C:\App2\x" is not treated as inside "C:\App". The
        ' comparison is case-sensitive.
        If RefRootPath.Length > 0 AndAlso AbsolutePath.StartsWith(RefRootPath & "\") Then
            s = AbsolutePath.Substring(RefRootPath.Length + 1)
        End If

        Return s

    End Function

    ''' <summary>
    ''' Returns the absolute path (if given is path) or filename
    ''' </summary>
    ''' <param name="TextBox">ByVal TextBox used for reference - its Tag field must contain the string value of the default associated absolute path that 
    ''' is applied if the text box contains no path</param>
    ''' <param name="AbsolutePath">Optional ByVal Boolean (default True) : when and only when set to true the absolute path is returned; otherwise the path
    ''' content of the textbox returned.</param>
    ''' <returns>String: the path</returns>
    ''' <remarks></remarks>
    Public Function ReturnPathTextBox(ByVal TextBox As TextBox, Optional ByVal AbsolutePath As Boolean = True) As String
        Dim s As String

        s = frmMain.PathAppData

        ' The folder stored in Tag is used only if it exists. Otherwise the application data
        ' folder is the root.
        If TextBox.Tag IsNot Nothing Then
            s = CType(TextBox.Tag, String)
            If Not Directory.Exists(s) Then
                s = frmMain.PathAppData
            End If
        End If

        If AbsolutePath Then
            Return ReturnPathAbsolute(s, TextBox.Text)
        End If
        Return ReturnPathRelative(s, TextBox.Text)

    End Function

    Public Function BrowseFilesForTextBox(ByVal TextBox As TextBox, ByVal Message As String) As Boolean
        Dim s As String = ""
        Dim t As String
        Dim u As String
        Dim PathChosen As Boolean = False

        ' Tag is used as it is here, without the folder-existence fallback that ReturnPathTextBox
        ' applies.
        t = If(CType(TextBox.Tag, String), "")

        u = ReturnPathAbsolute(t, TextBox.Text)

        If modGlobal.GetFileForLoading(s, u, Message) Then
            ' A chosen file inside the Tag folder is stored relative to it. Any other file keeps
            ' its full path.
            TextBox.Text = ReturnPathRelative(t, s)
            PathChosen = True
        End If

        Return PathChosen

    End Function

    Public Function ReturnTimeInstance() As Decimal
        ' This counter is shared by the whole application and is not tied to the clock. The first
        ' call returns 1, and each later call returns one more.
        Static s As Decimal = 0
        s += 1
        Return s
    End Function

    Public Function HandleControlsColorTransition(Optional ByVal ControlObjects() As Object = Nothing, Optional ByVal StartColor As Color = Nothing, _
                                                  Optional ByVal EndColor As Color = Nothing, Optional ByVal PeriodMilliseconds As Integer = 1000,
                                                  Optional ByVal Pulsate As Boolean = False) As Boolean
        ' ControlObjects must not be Nothing despite its default. A Timer in the array is
        ' registered as the shared timer, as for a single call.
        Dim Result As Boolean = False
        For Each Item As Object In ControlObjects
            If HandleControlColorTransition(Item, StartColor, EndColor, PeriodMilliseconds, Pulsate) Then
                Result = True
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Transition the given control(s) to the desired colour, controlled by the given timer object(s).  It is assumed the control will be highlighted
    ''' with the given colour.  If either the given start colour or end colour is empty, the colour black is assumed.
    ''' </summary>
    ''' <param name="ControlObject">Optional (default null object) ByVal TextBox, Label or ListViewItem object to be transitioned from the
    ''' given start colour to the given end colour (the request to add), or the given timer object to be enabled (the request to activate this process).
    ''' If the given ControlObject is a TextBox or Label object then the TextBox's or Label's (respectively) BackColor property is set as the control
    ''' changes colour throughout the transition; likewise for a ListViewItem object.  If the given ControlObject is not a recognised object, control is 
    ''' focused on determining if the changes colour process is already active and will thus modify that process.</param>
    ''' <param name="StartColor">Optional (default empty colour) ByVal Color object giving the colour the control will be set to at the start of the transition
    ''' from EndColor</param>
    ''' <param name="EndColor">Optional (default empty colour) ByVal Color object giving the colour the control will transition to at the end of a controlled
    ''' time period (assuming full transition takes place)</param>
    ''' <param name="PeriodMilliseconds">Optional (default 1000ms) ByVal Integer representing the period, in milliseconds, the process will take to
    ''' transition to the given end colour</param>
    ''' <param name="Pulsate">Optional ByVal Boolean: set true (default false) to indicate that once the process has ended the colour will return to
    ''' the start colour and the process will start again.  If False then only the Control Object will change to the End Colour, leaving all other
    ''' items the start colour.</param>
    ''' <returns>Boolean: true iff successful, false otherwise.</returns>
    ''' <remarks>
    ''' Developed specifically for the serial communications process, to transition the "SERIAL" (On/Off) label from dark red to white so the
    ''' pulsing of the serial process can be observed.  See the CSerial Class</remarks>
    Public Function HandleControlColorTransition(Optional ByVal ControlObject As Object = Nothing, Optional ByVal StartColor As Color = Nothing,
                                                  Optional ByVal EndColor As Color = Nothing, Optional ByVal PeriodMilliseconds As Integer = 1000,
                                                  Optional ByVal Pulsate As Boolean = False) As Boolean
        ' These Static locals are shared by every caller, so one registered timer drives every
        ' transition in progress. A call with a Timer registers it, a call with a control adds or
        ' restarts that control's transition, and a call with no object advances every active
        ' entry by one frame.
        Static StructFrameControlData() As StructDeviceSerialItemData = {}
        Static Timer As Timer = Nothing
        Dim i As Integer
        Dim f As Single
        Dim ActiveControlsFound As Boolean
        Dim Color As Color
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim NewColor As Color
        Dim RequestIsToAddItem As Boolean
        Dim NewItemIndex As Integer
        Dim PeriodFrames As Integer

        NewItemIndex = -1 'indicates that no free slot for a new control object is required
        RequestIsToAddItem = False

        PeriodFrames = 0
        If PeriodMilliseconds > 0 Then
            If Timer Is Nothing Then
                PeriodFrames = PeriodMilliseconds
            Else
                ' Periods are counted in timer ticks, e.g. 1000 ms with a 50 ms timer interval
                ' gives 20 frames. If no timer is registered yet, the milliseconds are taken as a
                ' frame count, so register the timer first. A period shorter than the interval
                ' gives 0 frames, and the entry is then never animated.
                PeriodFrames = PeriodMilliseconds \ Timer.Interval
            End If
        End If

        If ControlObject IsNot Nothing Then
            ' a control has been given to add the list of objects, or a timer has been given to enable processing
            If TypeOf ControlObject Is Timer Then
                Timer = DirectCast(ControlObject, Timer)
            Else 'assume control object is a label or textbox (or list view item) control and the user's intent is to start the color transition

                'determine if the given control object is an active control OR to find a free slot in the array of objects
                For i = 0 To StructFrameControlData.Length - 1
                    With StructFrameControlData(i)
                        ' An entry is active only while it holds a control and MaxCountFrames > 0.
                        ' Exit For leaves i on the matching entry, so calling again for an active
                        ' control restarts it with the new colours instead of adding a second
                        ' entry.
                        If .ControlObject IsNot Nothing And .MaxCountFrames > 0 Then
                            If .ControlObject Is ControlObject Then
                                ' Do nothing - the required object is present and ready to transition
                                Exit For
                            End If
                        Else
                            If NewItemIndex < 0 Then
                                NewItemIndex = i
                            End If
                        End If
                    End With
                Next i

                ' The loop ran to the end without a match. The first free slot is reused before
                ' the array is grown.
                If i = StructFrameControlData.Length Then
                    ' ok, the control object is not an active control
                    ' If NewItemIndex>-1 then there is a free slot, so index into that free slot, otherwise index(enlarge the array) and store the 
                    ' new control object
                    If NewItemIndex > -1 Then
                        i = NewItemIndex
                    Else
                        ' ReDim Preserve to index i (the old length) adds exactly one slot at the
                        ' end.
                        ReDim Preserve StructFrameControlData(i)
                    End If
                End If

                With StructFrameControlData(i)
                    ' Equal colours stop any transition held in this slot and set the colour at
                    ' once. Two default (empty) colours count as equal.
                    If StartColor = EndColor Then
                        .ControlObject = Nothing
                        ApplyColorToControlObject(ControlObject, StartColor)
                    Else
                        .ControlObject = ControlObject
                        .StartColor = StartColor
                        .EndColor = EndColor
                        .MaxCountFrames = PeriodFrames
                        .CountFrame = 0
                        .Pulsate = Pulsate
                        ' Without a registered timer the entry is only stored, and it advances
                        ' only when a caller passes no object.
                        If Timer IsNot Nothing Then
                            Timer.Enabled = True
                        End If
                    End If

                End With

            End If
            ActiveControlsFound = True
        Else
            'process all controls currently in the list
            'a timer has been given to enable processing (user just about to transition the control to the start colour again if pulsing is active)
            For i = 0 To StructFrameControlData.Length - 1
                With StructFrameControlData(i)
                    If .ControlObject IsNot Nothing And .MaxCountFrames > 0 Then
                        ' CountFrame never exceeds MaxCountFrames here, so f stays within 0..1 and
                        ' each component stays within 0..255. Example: (100,0,0) to (200,200,200)
                        ' at frame 10 of 20 gives f = 0.5 and the colour (150,100,100).
                        f = CSng(.CountFrame / .MaxCountFrames)
                        R = .StartColor.R + CInt((CSng(.EndColor.R) - CSng(.StartColor.R)) * f)
                        G = .StartColor.G + CInt((CSng(.EndColor.G) - CSng(.StartColor.G)) * f)
                        B = .StartColor.B + CInt((CSng(.EndColor.B) - CSng(.StartColor.B)) * f)
                        NewColor = System.Drawing.Color.FromArgb(R, G, B)
                        .CountFrame += 1
                        ApplyColorToControlObject(.ControlObject, NewColor)
                        ' The last frame (CountFrame = MaxCountFrames) shows EndColor exactly, so
                        ' one leg takes MaxCountFrames + 1 ticks. Pulsing swaps the two colours
                        ' and runs back the other way until the control is added again with equal
                        ' colours.
                        If .CountFrame > .MaxCountFrames Then
                            If .Pulsate Then
                                Color = .StartColor
                                .StartColor = .EndColor
                                .EndColor = Color
                                .CountFrame = 0
                            Else
                                ' ToolStripStatusLabel inherits from ToolStripLabel, so a status
                                ' label also has its text cleared when a non-pulsing transition
                                ' ends.
                                If .ControlObject IsNot Nothing AndAlso TypeOf (.ControlObject) Is ToolStripLabel Then
                                    CType(.ControlObject, ToolStripLabel).Text = ""
                                End If

                                ' A zero frame count marks the slot as free for the next control
                                ' added.
                                .MaxCountFrames = 0
                            End If
                        End If
                        ActiveControlsFound = True
                    End If
                End With
            Next i

            ' Clearing the array stops it from growing. Returning False tells the timer's owner
            ' that nothing is left to animate, because the timer is not disabled here.
            If ActiveControlsFound = False And StructFrameControlData.Length > 0 Then
                'no active control items found - erase all items
                ReDim StructFrameControlData(-1)
            End If
        End If

        Return ActiveControlsFound
    End Function

    Public Function ReturnTransitionColor(ByVal StartColor As Color, ByVal EndColor As Color, ByVal Progress As Double) As Color
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        ' Progress must be within 0..1, or a component leaves 0..255 and FromArgb throws. The
        ' result is always opaque. Example: black to white at 0.25 gives (64,64,64).
        R = StartColor.R + CInt((CSng(EndColor.R) - CSng(StartColor.R)) * Progress)
        G = StartColor.G + CInt((CSng(EndColor.G) - CSng(StartColor.G)) * Progress)
        B = StartColor.B + CInt((CSng(EndColor.B) - CSng(StartColor.B)) * Progress)
        Return Color.FromArgb(R, G, B)
    End Function

    Private Sub ApplyColorToControlObject(ByVal ControlObject As Object, ByVal NewColor As System.Drawing.Color)
        ' A ToolStripStatusLabel gets its ForeColor changed, and the other listed types get their
        ' BackColor changed. Any other type is left unchanged.
        If TypeOf (ControlObject) Is ListViewItem Then
            CType(ControlObject, ListViewItem).BackColor = NewColor
        ElseIf TypeOf (ControlObject) Is ToolStripStatusLabel Then
            CType(ControlObject, ToolStripStatusLabel).ForeColor = NewColor
        ElseIf TypeOf (ControlObject) Is Label Then
            CType(ControlObject, Label).BackColor = NewColor
        ElseIf TypeOf (ControlObject) Is CheckBox Then
            CType(ControlObject, CheckBox).BackColor = NewColor
        End If
    End Sub

    ''' <summary>
    ''' Sets and returns the given mouse position to reflect the current control/column clicked in the given listview.
    ''' </summary>
    ''' <param name="ListView">ByVal listview to be examined</param>
    ''' <param name="MousePosition">ByVal system mouse position supplied by the calling process (relative to the whole screen)</param>
    ''' <param name="ReturnedListViewItemHit">Optional ByRef ListViewItem (default null): ListViewItem object (if not null) reflecting the column of
    ''' the ListView that was clicked.</param>
    ''' <param name="ReturnedListViewSubItemHit">Optional ByRef ListViewItem.ListViewSubItem (default null): ListViewSubItem object (if not null) reflecting the column of
    ''' the ListView that was clicked.</param>
    ''' <returns>Integer: index of the column that was clicked, -1 if no column clicked</returns>
    ''' <remarks></remarks>
    Public Function ReturnListViewHitColumnIndex(ByVal ListView As ListView, ByVal MousePosition As Point,
                                                 Optional ByRef ReturnedListViewItemHit As ListViewItem = Nothing,
                                                 Optional ByRef ReturnedListViewSubItemHit As ListViewItem.ListViewSubItem = Nothing) As Integer
        Dim i As Integer
        Dim p As Point
        Dim h As ListViewHitTestInfo

        ' A Nothing list view returns -1 and leaves the ByRef results unchanged.
        If ListView IsNot Nothing Then

            ' MousePosition is in screen coordinates, so it is converted to the list view's client
            ' coordinates before the hit test.
            p = ListView.PointToClient(MousePosition)
            h = ListView.HitTest(p)

            ReturnedListViewItemHit = h.Item
            ReturnedListViewSubItemHit = h.SubItem

            If ReturnedListViewItemHit IsNot Nothing Then

                ' Sub-item 0 is the item's own text, so clicking the first column returns 0.
                For i = 0 To ReturnedListViewItemHit.SubItems.Count - 1

                    If ReturnedListViewItemHit.SubItems(i) Is ReturnedListViewSubItemHit Then
                        Return i
                    End If

                Next i

            End If

        End If

        Return -1

    End Function

    Private Sub DialogOpenFile_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DialogOpenFile.FileOk
        ' FileOk is raised only when the user confirms a selection, not on Cancel. Both dialogs
        ' set the same flag.
        boolDialogOKPressed = True
    End Sub


    Private Sub DialogSaveFile_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DialogSaveFile.FileOk
        boolDialogOKPressed = True
    End Sub

    ''' <summary>
    ''' Returns a string giving a percentage age of a time period.  
    ''' </summary>
    ''' <param name="InitialiseTimePeriod">Optional ByVal Integer (default 0): sets the object to start recording the percentage age - may also be given to 
    ''' change the time period in seconds. If not positive then time period unchanged and current time used to start process.</param>
    ''' <param name="EnforceAsymptote">Optional ByVal Boolean (default False): when set to true, the format is such that the percentage age does not exceed 99%, just
    ''' in case the calling process requires more time.  If both EnforceAsymptote and InitialiseTimePeriod are given then process initialised after
    ''' asymptote setting (therefore achieving the asymptote immediately.</param>
    ''' <returns>String: representing the percentage age (empty string if InitialiseTimePeriod > 0; "0%" if actual initial call or overrun occurred)</returns>
    ''' <remarks>
    ''' Assumes function invoked initially to invoke initialisation, with InitialiseTimePeriod given with the period, and then called recursively 
    ''' to return the percentage age</remarks>
    Public Function ReturnTextPercentageTime(Optional ByVal InitialiseTimePeriod As Single = 0, Optional ByVal EnforceAsymptote As Boolean = False) As String
        ' This state is shared by all callers, so only one timed process can be tracked at a time.
        Static LastTime As Int64 = 0
        Static PeriodSeconds As Single = 0
        Static Asymptote As Boolean = False
        Dim f, n As Single
        Dim s As String
        Dim t As Single
        Dim PercentDecimals As String

        s = ""
        PercentDecimals = "0"

        If EnforceAsymptote Then
            Asymptote = EnforceAsymptote
        End If

        ' The initialising call returns "". A call made before any initialisation returns "0%".
        If InitialiseTimePeriod > 0 Then
            LastTime = Now.Ticks
            PeriodSeconds = InitialiseTimePeriod
        Else
            If PeriodSeconds > 0 Then
                ' Elapsed time comes from the local clock (Now), so a clock change during the
                ' period shifts the percentage.
                t = CSng((Now.Ticks - LastTime) / TimeSpan.TicksPerSecond)
                If t < PeriodSeconds Then
                    ' For example, a 10 s period with 4 s elapsed gives "40%".
                    f = t / PeriodSeconds
                Else 'overrun - approach 100% asymptotically
                    ' After the period has passed, the result approaches 100% without reaching it.
                    ' Elapsed t = period gives 40/41 = "97.56%", and t = 2 × period gives
                    ' "98.77%".
                    f = t / ((t + (PeriodSeconds / 40)))
                    PercentDecimals = "0.00"
                End If

                s = Format(f * 100, PercentDecimals) & "%"
            Else
                s = "0%"
            End If
        End If

        Return s

    End Function

End Module
