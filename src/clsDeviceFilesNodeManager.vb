Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports VALRETEC.modGlobal
Imports System.IO
Imports System.Collections

''' <summary>
''' Builds a tree of site folders, devices and their data folders from the device files found under
''' PathRoot, loading levels only when asked.
''' </summary>
Public Class clsDeviceFilesNodeManager
    Implements IComparer
    'This Class is used to sort a custom folder structure, the primary purpose is to build a hiearchical tree structure, populated certainly at the start with only
    'devices (and it's containing measurement data)

    Public Structure StructFolderFile
        Public PathFolder As String
        Public Filename As String

        ''' <summary>
        ''' Backslashes and the system's separator become DelimiterPath so sorting and prefix matching
        ''' see folder boundaries as that character.
        ''' </summary>
        Public Sub New(ByVal PathFile As String, ByVal DelimiterPath As String)
            PathFolder = Path.GetDirectoryName(PathFile).Replace("\", DelimiterPath).Replace(Path.DirectorySeparatorChar, DelimiterPath)
            Filename = Path.GetFileName(PathFile)
        End Sub

    End Structure

    Private PathRoot As String = ""
    Private PathDevices() As String = {}
    Private PathDeviceFolders() As String = {}
    Private TreeNodeRoot As TreeNode
    ''' <summary>
    ''' Loop counter for Initialise; LoadNode and LoadChildNodes declare their own K, so recursion
    ''' does not disturb it.
    ''' </summary>
    Private K As Integer

    Private LocalSerialNumbers() As String = {}

    ''' <summary>
    ''' ChrW(1) orders below every printable character, so under binary comparison a folder and its
    ''' subfolders stay adjacent: "Site1" &amp; ChrW(1) &amp; "Pad" sorts before "Site10", whereas
    ''' with "\" "Site10" would come first. LoadChildNodes relies on that order.
    ''' </summary>
    Private DELIMITER_PATH As String = ChrW(1)     'Special character code


    Public Sub New(ByVal PathRoot As String, ByVal TreeNodeRoot As TreeNode, Optional ByVal FileExtension As String = ".dev")
        Initialise(PathRoot, TreeNodeRoot, FileExtension)
    End Sub

    Public Sub Initialise(ByVal PathRoot As String, ByVal TreeNodeRoot As TreeNode, Optional ByVal FileExtension As String = ".dev")
        Dim PathLast As String
        Dim PathFolder As String
        Dim SerialNumber As String
        Dim DeviceFolderStructure(-1) As StructFolderFile

        ' Cleared before the path check, so an invalid path leaves an empty tree.
        TreeNodeRoot.Nodes.Clear()                  'Starting anew will load a different tree structure in
        If Directory.Exists(PathRoot) Then
            'NB Must pre-declare the PathRoot to consistently declare all paths as absolute paths (with no trailing backslash)
            Me.PathRoot = PathRoot

            PathDevices = Directory.GetFiles(PathRoot, "*" & FileExtension, SearchOption.AllDirectories)
            'Sort the folder structure
            Array.Resize(DeviceFolderStructure, PathDevices.Length)
            For K = 0 To PathDevices.Length - 1
                ' Strips the root and its separator, so PathRoot must have no trailing backslash.
                ' Example: root Root and file Root\Site1\A.dev give PathFolder "Site1" and
                ' Filename "A.dev".
                DeviceFolderStructure(K) = New StructFolderFile(PathDevices(K).Substring(PathRoot.Length + 1), DELIMITER_PATH)
            Next
            Array.Sort(DeviceFolderStructure, Me)

            'Now create updated DeviceFolderStructure data
            'Create new path list of unique folder names
            PathLast = ""
            For K = 0 To DeviceFolderStructure.Length - 1
                ' Wraps the folder in delimiters on both sides, so a prefix test for "Site1"
                ' cannot match "Site10".
                PathFolder = DELIMITER_PATH & DeviceFolderStructure(K).PathFolder & DELIMITER_PATH
                ' PathDevices now holds delimited relative paths in sorted order, no longer the
                ' absolute paths from GetFiles.
                PathDevices(K) = PathFolder & DeviceFolderStructure(K).Filename
                ' Comparing with the previous entry is enough to drop duplicates because the array
                ' is sorted by folder.
                If PathFolder <> PathLast Then      'extract unique list of folders from path
                    AppendElement(PathDeviceFolders, PathFolder)
                End If
                PathLast = PathFolder

                'Update Serial numbers
                SerialNumber = Left(DeviceFolderStructure(K).Filename, DeviceFolderStructure(K).Filename.Length - ".dev".Length)
                ' The name has lost its last four characters, the length of ".dev"; "AB12
                ' spare.dev" yields "AB12" below, and names starting with a non-alphanumeric
                ' character are skipped.
                If SerialNumber <> "" AndAlso Char.IsLetterOrDigit(SerialNumber.Chars(0)) Then
                    If InStr(SerialNumber, " ") <> 0 Then SerialNumber = Left(SerialNumber, SerialNumber.IndexOf(" "c)) 'Substitute the definition with just the serial numbers given a space
                    AppendText(LocalSerialNumbers, SerialNumber, False)
                End If
            Next
        End If

        Me.TreeNodeRoot = TreeNodeRoot

        LoadNode("", 1)
    End Sub

    'We have a site folder hierarchy, each site may contain n devices, each device is a folder, containing data files (profile, logs, text) which are stored in the device
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim DataX As StructFolderFile
        Dim DataY As StructFolderFile

        ' Orders by folder, then file name; CType throws if either item is not a StructFolderFile.
        DataX = CType(x, StructFolderFile)
        DataY = CType(y, StructFolderFile)
        If DataX.PathFolder < DataY.PathFolder Then Return -1
        If DataX.PathFolder > DataY.PathFolder Then Return 1
        'Sort by the filename not by the item index file!
        If DataX.Filename < DataY.Filename Then Return -1
        If DataX.Filename > DataY.Filename Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Keys are relative paths joined with "\" and no leading backslash; each missing segment is
    ''' loaded one level at a time until the target node exists.
    ''' </summary>
    Public Sub LoadNode(PathNodeRelative As String, Optional ByVal Depth As Integer = 1)
        'Performs a lazy load of nodes if they have not otherwise been loaded
        'Root node is PathNodeRelative
        Dim PathSearch As String
        Dim PathSub As String()
        Dim K As Integer
        Dim TreeNodes() As TreeNode = {}
        Dim TreeNodeChild As TreeNode

        If Not CheckInitialised() Then Exit Sub        'Not defined essentials
        If PathNodeRelative = "" Then Exit Sub        'No root node parameter provided!

        'Assuming we have a valid root node reference, existing or new
        TreeNodeChild = ReturnTreeNodeByKey(TreeNodeRoot.Nodes, PathNodeRelative)   'Search for existing node
        If TreeNodeChild Is Nothing Then            'If it does not exist, create it
            'First find the first existing parent node in our new path to our node
            PathSub = PathNodeRelative.Split("\"c)
            PathSearch = ""    'Default init
            TreeNodeChild = TreeNodeRoot
            For K = 0 To PathSub.Length - 1
                PathSearch &= CStr(IIf(K > 0, "\", "")) & PathSub(K)
                'Create it, and a new sub node and set that as the new root node
                TreeNodes = CType(TreeNodeChild.Nodes.Find(PathSearch, False), TreeNode())
                If TreeNodes.Length = 0 Then
                    'We can now create a NEW node to list
                    LoadChildNodes(TreeNodeChild, 1)    'Lazy load - just loads one level
                    'Retest
                    TreeNodes = CType(TreeNodeChild.Nodes.Find(PathSearch, False), TreeNode())
                End If
                If TreeNodes.Length > 0 Then
                    TreeNodeChild = TreeNodes(0)
                Else
                    ' Leaves Nothing, which LoadChildNodes below ignores.
                    TreeNodeChild = Nothing
                    Exit For    'Could not find node, this is bad!
                End If
            Next            'We now have definitely established our root node
        End If
        LoadChildNodes(TreeNodeChild, Depth)    'Lazy load - just load nodes for a give child
    End Sub

    ''' <summary>
    ''' Depth 1 adds one level of nodes; each further level recurses. IndexFirstEntryStart is where
    ''' the folder search begins.
    ''' </summary>
    Public Sub LoadChildNodes(ByVal NodeRef As TreeNode, ByVal Depth As Integer, Optional ByVal IndexFirstEntryStart As Integer = 0)
        Dim SitePath As String       'returns e.g. Site1\Pad1\Cycle0000
        Dim DeviceFolder As String
        Dim FilteredFolder As String
        Dim FilteredFolders() As String
        Dim PathSearch As String
        Dim NodeCollection As TreeNodeCollection
        Dim NodeItem As TreeNode
        Dim CurrentNodeFilename As String
        Dim K, M, J As Integer
        Dim IndexFirstEntryBegin As Integer
        Dim IndexFirstEntryMatch As Integer
        Dim IndexFirstEntryEnd As Integer
        Dim FilesNotFolders As Boolean      'Are we dealing with only Files, or Files AND folders (mixed)
        Dim FilesFound() As String
        Dim SubNodeFilename As String
        Dim SubNodeKey As String
        Dim SubNode As TreeNode
        Dim SearchPath As String

        If NodeRef Is Nothing Or Depth <= 0 Then Exit Sub    'NothingNothing to do

        SitePath = ReturnSitePath(NodeRef, True)
        ' Example: SitePath "Site1\Pad1" becomes ChrW(1) & "Site1" & ChrW(1) & "Pad1" & ChrW(1);
        ' an empty SitePath yields a single delimiter, which prefixes every entry.
        DeviceFolder = SitePath.Replace("\", DELIMITER_PATH) & DELIMITER_PATH   'replace system reserved delimiter with custom unique symbolic delimiter, then extract folder members that match the first part of the filename
        If DeviceFolder <> DELIMITER_PATH Then DeviceFolder = DELIMITER_PATH & DeviceFolder       'add delimiter to front of device path
        'FIRST, find the match that is closest in the array to our search value (because the array is sorted below, same path folder will be together)
        FilesNotFolders = False     'doesn't matter in this case
        IndexFirstEntryMatch = -1
        NodeCollection = NodeRef.Nodes
        If IndexFirstEntryStart < 0 Then IndexFirstEntryStart = 0
        ' The first pass searches from the start hint to the end; the second wraps round from 0 to
        ' just before the hint.
        For M = 0 To 1
            If M = 0 Then
                IndexFirstEntryBegin = IndexFirstEntryStart
                IndexFirstEntryEnd = PathDeviceFolders.Length - 1
            Else
                IndexFirstEntryBegin = 0
                IndexFirstEntryEnd = IndexFirstEntryStart - 1
            End If
            For K = IndexFirstEntryBegin To IndexFirstEntryEnd
                If PathDeviceFolders(K).StartsWith(DeviceFolder) Then
                    IndexFirstEntryMatch = K
                    Exit For
                Else
                    ' Entries are sorted, so once one is greater than the folder no later entry
                    ' can start with it.
                    If PathDeviceFolders(K) > DeviceFolder Then Exit For    'algorithmic shortcut (if we pass the alphanumeric order point we can exit the search here)
                End If
            Next

            If IndexFirstEntryMatch > -1 Then
                Exit For
            End If
        Next

        'IF FOUND, file and subfolders immediately available
        If IndexFirstEntryMatch > -1 Then
            ' An exact match means this folder holds device files itself; it sorts before its
            ' subfolders because a prefix orders before longer strings.
            FilesNotFolders = PathDeviceFolders(IndexFirstEntryMatch) = DeviceFolder ' = deviceFolder wtih eventual trailing delimiter means we have only Files
            'Extract Files
            FilteredFolders = {}
            IndexFirstEntryBegin = IndexFirstEntryMatch
            IndexFirstEntryEnd = PathDeviceFolders.Length - 1
            For K = IndexFirstEntryBegin To IndexFirstEntryEnd
                If PathDeviceFolders(K).StartsWith(DeviceFolder) Then
                    If PathDeviceFolders(K).Length > DeviceFolder.Length Then       'Means it is a Filenlike or a pathfolder name like entry
                        FilteredFolder = PathDeviceFolders(K).Substring(DeviceFolder.Length)   'e.g. abcdefg\
                        ' Keeps only the first segment after this folder: a remainder of "Pad1" &
                        ' ChrW(1) & "Cycle0000" & ChrW(1) gives "Pad1". Every entry ends with the
                        ' delimiter, so IndexOf never returns -1.
                        AppendText(FilteredFolders, CStr(FilteredFolder.Substring(0, FilteredFolder.IndexOf(DELIMITER_PATH))), False)
                    Else
                        'Means it is the same Filename, these have no child ources
                        'We have excluded filenames for now!
                    End If
                End If
            Next

            If FilesNotFolders Then     'Alternative is to AND with DataFolder entries (in line with JUST folders)
                Dim PrefixFileName As String
                Dim SearchExpression As String
                Dim IconIndex As Integer

                'PERFORM Files
                FilesFound = Directory.GetFiles(PathSites & "\" & SitePath & "\", "*.dev", SearchOption.TopDirectoryOnly)
                If FilesFound.Length > 0 Then      'ONLY APPEND MEMBER IF WE HAVE AT LEAST ONE FILE AVAILABE
                    'SITE AND DEVICE ARE ONE AND THE SAME
                    For M = 0 To FilesFound.Length - 1
                        CurrentNodeFilename = TrimEndChars(Path.GetFileName(FilesFound(M)), ".dev".Length)
                        PathSearch = SitePath & "\" & CurrentNodeFilename
                        If Not NodeCollection.ContainsKey(PathSearch) Then
                            NodeItem = NodeCollection.Add(PathSearch, CurrentNodeFilename, 6, 6)
                        End If
                    Next
                End If

                ' Each row is display name, file suffix and image index for that data folder.
                Dim DataFolders As Object(,) = {{"Alarms", ".alm", 11}, {"Calibration", ".cal", 7}, {"EventLog", ".log.csv", 7}, {"Profile", ".prf.csv", 8}}
                ' Length counts every element of the 2-D array: 12 \ 3 - 1 = 3, the last row
                ' index.
                For M = 0 To DataFolders.Length \ 3 - 1
                    PrefixFileName = CStr(DataFolders(M, 0))
                    SearchExpression = CStr(DataFolders(M, 1))
                    IconIndex = CInt(DataFolders(M, 2))

                    PathSearch = SitePath & "\" & PrefixFileName           'A separate folder is never the device path!
                    ' A data folder node is filled only when first created; later loads do not
                    ' pick up new files.
                    If Not NodeCollection.ContainsKey(PathSearch) Then
                        NodeItem = NodeCollection.Add(PathSearch, PrefixFileName, 10, 10)
                        'Perform a search of the given paths and add to path
                        SearchPath = PathRoot & "\" & PathSearch
                        If Directory.Exists(SearchPath) Then
                            FilesFound = Directory.GetFiles(SearchPath, "*" & SearchExpression, SearchOption.TopDirectoryOnly)
                            'Nested loop for each x array search....
                            For J = FilesFound.Length - 1 To 0 Step -1
                                SubNodeFilename = TrimEndChars(Path.GetFileName(FilesFound(J)), SearchExpression.Length)
                                ' TrimStart removes the leading "\" produced when SitePath is
                                ' empty.
                                SubNodeKey = (PathSearch & "\" & SubNodeFilename).TrimStart("\"c)   'Do not add the starting slash (disallowed even if this search actually works)
                                If Not NodeItem.Nodes.ContainsKey(SubNodeKey) Then
                                    SubNode = NodeItem.Nodes.Add(SubNodeKey, SubNodeFilename, IconIndex, IconIndex)
                                End If
                            Next
                        Else
                            'Directory does not exist, so nothing to do
                        End If
                    End If
                Next
            End If

            'Search subfolders, attach them WITHOUT GENERATING their child contents
            For M = 0 To FilteredFolders.Length - 1
                PathSearch = (SitePath & "\" & FilteredFolders(M)).TrimStart("\"c)
                ' The string indexer returns Nothing for a missing key, so existing folder nodes
                ' are reused.
                NodeItem = NodeCollection(PathSearch)
                If NodeItem Is Nothing Then
                    NodeItem = NodeCollection.Add(PathSearch, FilteredFolders(M), 10, 10)
                End If
                ' Passes the match index as the start hint, since child folders sort at or after
                ' their parent.
                LoadChildNodes(NodeItem, Depth - 1, IndexFirstEntryMatch)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reports only the first missing item, by message box, each time it is called.
    ''' </summary>
    Public Function CheckInitialised() As Boolean
        Dim ErrorString As String

        ErrorString = ""
        If TreeNodeRoot Is Nothing Then ErrorString = "TreeNode view not defined" _
        Else If PathRoot = "" Then ErrorString = "Valid root path not specified"
        If ErrorString <> "" Then AppMsgBox(ErrorString, MsgBoxStyle.Critical, "")
        Return ErrorString = ""
    End Function

#Region "Props/events/delegates"

    ''' <summary>
    ''' Returns the internal array itself, so changes by the caller alter the stored list.
    ''' </summary>
    Public ReadOnly Property SerialNumbers() As String()
        Get
            Return LocalSerialNumbers
        End Get
    End Property

#End Region

End Class
