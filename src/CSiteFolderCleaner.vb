Public Class CSiteFolderCleaner

	'== events and TaskStart raising calls
	Enum SiteCleaningTasks
		refreshSubFolders
		flaggedFilesDerivedDetect
		flaggedFilesDerivedArchive
		flaggedFilesDerivedDelete
		refreshFilesDevice
		removeMalformed
		flaggedFilesDeviceMisplacedInactiveDetect
		flaggedFilesDeviceInactiveArchive
		flaggedFilesDeviceMisplacedArchive
		flaggedFilesDeviceMisplacedRelocate
		relocateMisplacedData
		relocateMisplacedCalibration
		removeBakFiles
		deleteEmptyFolders
		noTask
	End Enum
	''' <summary>
	''' Handlers grant a task by setting TaskMayStart to True. SuppressUI is passed through
	''' unchanged.
	''' </summary>
	Event RequestTaskStart(Task As SiteCleaningTasks, ByRef TaskMayStart As Boolean, SuppressUI As Boolean)

	'== CONSTANTS ==
	Private Const SN_DEBUG As String = "000040027"
	Private Const STR_UNRESOLVED As String = "_@"

	'== directives ==
	Private Const FOLDER_DEPTH_ROOT As Integer = 0
	Private Const FOLDER_DEPTH_DISTRIBUTOR As Integer = FOLDER_DEPTH_ROOT + 1
	Private Const FOLDER_DEPTH_STATE As Integer = FOLDER_DEPTH_DISTRIBUTOR + 1
	Private Const FOLDER_DEPTH_MIRN As Integer = FOLDER_DEPTH_STATE + 1
	Private Const FOLDER_DEPTH_DEVICE As Integer = FOLDER_DEPTH_MIRN + 1
	Private Const FOLDER_DEPTH_DATA As Integer = FOLDER_DEPTH_DEVICE + 1
	Private Const STR_DEVICE_SUPPORT_FOLDERS As String = "Alarms|Calibration|EventLog|Profile"

	'== member variables ==
	Private GlobalData As StructGlobalData

	Public ProgNode As CProgNode

	'== public member variables ==
	Public Logger As CLogger
	Public LinesOfTextUserCheck() As String = {}
	Public LoggerUserCheck As CLogger


#Region "standard code"

	''' <summary>
	''' One alarm, event log or profile file, with its folder position resolved on construction.
	''' </summary>
	Public Class CSiteFileData

		Private _Path As String
		Private _Filename As String
		Private _FileExtension As String

		Private _SerialNumber As String
		Private _PathFolderParent As String
		Private _NameParentFolderExpected As String = ""
		Private _SiteFolderDevice As CSiteFolderDevice
		Private _SiteFolderMIRN As CSiteFolderMIRN

		Private _IsLocationallyOrdered As Boolean
		Private _IsMisplaced As Boolean

		Private _TypeOfDataFile As SiteDataFileType = SiteDataFileType.Unknown

		Public Sub New(Path As String, SiteFolderCleaner As CSiteFolderCleaner)
			'-------------------
			'--- INITIALISER ---

			Me._Path = Path
			Me._Filename = IO.Path.GetFileName(Path)
			Me._FileExtension = IO.Path.GetExtension(Path)
			Me._PathFolderParent = IO.Path.GetDirectoryName(Path)

			' Only .prf.csv, .log.csv and .alm, the last matched ignoring case, get a type and
			' an expected folder. Everything else stays Unknown with no expected folder and is
			' never ordered.
			If Me._FileExtension = ".csv" Then
				If Me._Filename.EndsWith(".prf.csv", StringComparison.CurrentCultureIgnoreCase) Then
					Me._FileExtension = ".prf.csv"
					Me._TypeOfDataFile = SiteDataFileType.Profile
					Me._NameParentFolderExpected = "Profile"
				ElseIf Me._Filename.EndsWith(".log.csv", StringComparison.CurrentCultureIgnoreCase) Then
					Me._FileExtension = ".log.csv"
					Me._TypeOfDataFile = SiteDataFileType.EventLog
					Me._NameParentFolderExpected = "EventLog"
				End If
			ElseIf StrComp(Me._FileExtension, ".alm", CompareMethod.Text) = 0 Then
				Me._TypeOfDataFile = SiteDataFileType.Alarm
				Me._NameParentFolderExpected = "Alarms"
			End If

			'== extract serial number from filename
			Dim re As New Text.RegularExpressions.Regex("^\s*(?<sn>[^ ]+)")
			' The serial number is the filename up to the first space: "123 a.alm" gives 123.
			' With no space, the whole filename, extension included, is taken.
			Dim match = re.Match(Me._Filename)
			If match.Success Then
				Me._SerialNumber = match.Groups.Item("sn").Value
			Else
				Me._SerialNumber = ""
			End If

			Me._IsLocationallyOrdered = False
			Me._IsMisplaced = False

			If Me._NameParentFolderExpected <> "" Then
				If StrComp(IO.Path.GetFileName(Me._PathFolderParent), Me._NameParentFolderExpected, CompareMethod.Text) = 0 Then
					' The parent of the Alarms, EventLog or Profile folder is taken as the
					' device folder, and that folder's parent as the MIRN folder. Validation
					' rejects a device folder whose name does not follow SN<serial>.
					If SiteFolderCleaner.GetSiteFoldersDeviceAndMIRN(IO.Path.GetDirectoryName(Me._PathFolderParent), Me._SiteFolderDevice, Me._SiteFolderMIRN, True) Then
						Me._IsLocationallyOrdered = True

						' A file counts as misplaced only inside such a structure and only
						' when its filename gives a serial number that differs from its device
						' folder's.
						If Me._SerialNumber <> "" Then
							If StrComp(Me._SerialNumber, Me._SiteFolderDevice.SerialNumber, CompareMethod.Text) <> 0 Then
								Me._IsMisplaced = True
							End If
						End If
					End If
				End If
			End If

		End Sub

		Public ReadOnly Property IsMisplaced As Boolean
			Get
				Return _IsMisplaced
			End Get
		End Property


		Public ReadOnly Property Path() As String
			Get
				Return _Path
			End Get
		End Property

		'== total location info
		Public ReadOnly Property IsLocationallyOrdered As Boolean
			Get
				Return _IsLocationallyOrdered
			End Get
		End Property

		Public ReadOnly Property DataType As SiteDataFileType
			Get
				Return _TypeOfDataFile
			End Get
		End Property

		Public ReadOnly Property NameParentFolderExpected As String
			Get
				Return _NameParentFolderExpected
			End Get
		End Property


		'== serial number info
		Public ReadOnly Property SerialNumber As String
			Get
				Return _SerialNumber
			End Get
		End Property

		Public ReadOnly Property SiteFolderDevice As CSiteFolderDevice
			Get
				Return _SiteFolderDevice
			End Get
		End Property

		'== MIRN info
		Public ReadOnly Property SiteFolderMIRN As CSiteFolderMIRN
			Get
				Return _SiteFolderMIRN
			End Get
		End Property

		'== filename info
		Public ReadOnly Property Filename As String
			Get
				Return _Filename
			End Get
		End Property

	End Class


	''' <summary>
	''' One file being considered as an original or as a derived copy of it within a single
	''' folder.
	''' </summary>
	Public Class CSiteFileDerived
		'== simple struct class to hold on details of derived / duplicate files

		Public Path As String
		Public PathFolder As String
		Public FilenameFull As String
		Public FileTitle As String
		Public UserNames As String
		Public FileExtension As String

		Public FlagDelete As Boolean
		Public FlagRecycle As Boolean

		Private _Text As String
		Private _ReadText As Boolean = False

		Public Sub New(Path As String)

			Me.Path = Path

			Me.PathFolder = IO.Path.GetDirectoryName(Path)

			Me.FilenameFull = IO.Path.GetFileName(Path)
			modSiteFolderCleaner.SplitFilename(Me.FilenameFull, Me.FileTitle, Me.UserNames, Me.FileExtension)

			Me.FlagDelete = False
			Me.FlagRecycle = False

			Me._ReadText = False

		End Sub

		''' <summary>Checks if Me is derived from the supplied file
		''' </summary>
		Public Function DerivedFrom(SiteFileAncestor As CSiteFileDerived) As Boolean
			'----------------------------------------------------------------------------'
			'----------------------------------------------------------------------------'

			'== assumes There are differences in username 
			If Me.UserNames <> "" Then
				' B derives from A only when B has user names, A has none, and both share
				' title and extension. Ancestors are searched only among files of the same
				' folder.
				With SiteFileAncestor
					If .UserNames = "" Then
						If .FileTitle = Me.FileTitle Then
							If .FileExtension = Me.FileExtension Then
								Return True
							End If
						End If
					End If
				End With
			End If

			Return False

		End Function

		Public ReadOnly Property Text As String
			Get
				'----------------------------------------------------------------------------'
				'--- Getter for Text property                                             ---'
				'----------------------------------------------------------------------------'

				If Not Me._ReadText Then
					' The file is read at most once. A failed read leaves Text as Nothing and
					' is not retried.
					Try
						Me._Text = IO.File.ReadAllText(Me.Path)
					Catch ex As Exception
					End Try

					Me._ReadText = True
				End If

				Return Me._Text

			End Get
		End Property

	End Class


	''' <summary>
	''' Snapshot of one folder and, when AutoSpawnChildren is set, its whole subtree.
	''' ContainsFilesRecursive holds for a folder when any folder at or below it holds files.
	''' </summary>
	Public Class CSiteFolder

		''' <summary>CONSTRUCTOR</summary>
		Public Sub New(Path As String, Optional Parent As CSiteFolder = Nothing, Optional AutoSpawnChildren As Boolean = True, Optional ProgNode As CProgNode = Nothing)
			'----------------------------------------------------------------------------'
			'--- Creates a CSiteFolder instance based on the supplied folder path.    ---'
			'----------------------------------------------------------------------------'

			'== set members with path-invariant values determined on construction
			Me.Path = Path
			Me.Parent = Parent
			Me.SubFolderName = IO.Path.GetFileName(Path)
			Me.Existed = IO.Directory.Exists(Path)
			Debug.Print(Path)

			If Me.Existed Then
				'=== folder exists so scan it
				Me.ContainsFilesImmediate = IO.Directory.GetFiles(Path).Length > 0
				Me.ContainsFilesRecursive = Me.ContainsFilesImmediate
				ReDim Me.Children(-1)
				If AutoSpawnChildren Then
					Me.SpawnChildren(True, ProgNode)
				End If

				'== check if this folder is creating a need to have a parent folder created
				If Me.ContainsFilesRecursive Then
					'== iterate up through folders 'till first (if any) folder known to already create the need
					Dim sfParentCurr As CSiteFolder = Parent
					While (sfParentCurr IsNot Nothing)
						' Once an ancestor is flagged, every ancestor above it was flagged by
						' the same walk, so the climb can stop there.
						If Not sfParentCurr.ContainsFilesRecursive Then
							'== flip flag so it refects that files exist that need to have this parent folder created
							sfParentCurr.ContainsFilesRecursive = True
							'== move on to next parent
							sfParentCurr = sfParentCurr.Parent
						Else
							'== parent already flags that folders exist that need to have this parent folder created
							'== therefore our work here is done
							Exit While
						End If
					End While

				End If

			End If

		End Sub

		''' <summary>Creates child sub-folders, recursively
		''' </summary>
		Public Sub SpawnChildren(Optional Recursive As Boolean = True, Optional ProgNode As CProgNode = Nothing)
			'----------------------------------------------------------------------------'
			'--- Creates child sub-folders, recursively                               ---'
			'----------------------------------------------------------------------------'

			Dim PathChildren() As String = {}
			ReDim Me.Children(-1)
			Try
				PathChildren = IO.Directory.GetDirectories(Me.Path)
			Catch ex As Exception
				PathChildren = {}
			End Try

			Dim i As Integer
			For i = 0 To PathChildren.Length - 1

				ProgNode.Update(i / PathChildren.Length, "", False)

				' Parent is assigned in the constructor before children are spawned, because
				' each descendant walks up through Parent to flag its ancestors. Each child's
				' progress is mapped into its own slice: with 4 children, child index 2
				' reports into 0.5 to 0.75.
				AppendElement(Me.Children, New CSiteFolder(PathChildren(i), Me, Recursive, ProgNode.PushScaler(i / PathChildren.Length, (i + 1) / PathChildren.Length)))
				ProgNode.PopScaler()

			Next

		End Sub

		''' <summary>
		''' Children are visited before the folder itself, so every empty folder is listed after
		''' all of its empty descendants. DeleteFolders relies on that order because it deletes
		''' one level at a time. An empty Alarms, Calibration, EventLog or Profile folder is
		''' kept when its parent holds files directly. The name test uses the list wrapped in
		''' bars so only whole names match: "|Profile|" is found but "|Prof|" is not.
		''' </summary>
		Public Sub GetFoldersWithoutFiles(ByRef PathFoldersWithoutFiles() As String, Optional Depth As Integer = FOLDER_DEPTH_ROOT)
			'----------------------------------------------------------------------------'
			'--- Returns dynamic array of paths to empty folders.                     ---'
			'----------------------------------------------------------------------------'

			'== local declarations
			Dim bAddFolderToList As Boolean = False  '// flag to indicate whether THIS folder must be kept off the list of paths to empty folders

			' Only the top-level call resets the list. Recursive calls append to it.
			If Depth = FOLDER_DEPTH_ROOT Then
				'== initialise array to store paths to folders without files
				ReDim PathFoldersWithoutFiles(-1)
			End If

			'== iterate through CHILDREN and ask them if THEY should be on the list... 
			For Each sfChild In Me.Children
				'== recursive call on sub-folder
				sfChild.GetFoldersWithoutFiles(PathFoldersWithoutFiles, Depth + 1)
			Next

			'== We have contributed all subfolders that need to be on the list and advised all subfolders that have files
			'== Deal with THIS folder - decide if it warrants to be on the list 
			If Not Me.ContainsFilesRecursive Then
				'== No files here (immediate or deeper in the tree) so would be part of an empty folder tree if nothing below needs to be there

				If Me.Children.Length = 0 Then
					'== This is an empty folder with nothing on the treee - decide whether it qualifies to be on the list of empty folders

					If InStr(1, "|Alarms|Calibration|EventLog|Profile|", "|" & Me.SubFolderName & "|", CompareMethod.Text) > 0 Then
						'== This folder is OK to be empty as long as the parent already has files (it still needs to be there for SNO5 to understand device has nothing to report)
						If Me.Parent IsNot Nothing Then
							If Me.Parent.ContainsFilesImmediate Then
								'== The parent is a data folder that already has files
								'== This folder must therefore be kept
								bAddFolderToList = True
							End If
						End If
					End If

				End If

				'== cleanup code
				If Not bAddFolderToList Then
					'== Nothing below needs this folder and nothing in THIS folder - put THIS folder on the list
					AppendElement(PathFoldersWithoutFiles, Me.Path)
				End If

			End If

		End Sub


		''' <summary>Boolean flag that is set to _true_ if the folder contains files in the folder (_not_ any sub-folders).
		''' </summary>
		Public ContainsFilesImmediate As Boolean = False

		''' <summary>Boolean flag that is set to _true_ if the folder contains files in the folder or any of its sub-folders, recursively.
		''' </summary>
		Public ContainsFilesRecursive As Boolean = False

		''' <summary>Boolean flag that is set to _true_ if the folder currently exists.
		''' </summary>
		Public ReadOnly Existed As Boolean = False

		''' <summary>Full path of the folder.
		''' </summary>
		Public ReadOnly Path As String

		''' <summary>Name of the folder.
		''' </summary>
		Public ReadOnly SubFolderName As String

		''' <summary>Parent folder. Nothing if this is a top-level folder in the scan
		''' </summary>
		Public Parent As CSiteFolder

		''' <summary>Array of sub-folder
		''' </summary>
		Public Children() As CSiteFolder

	End Class

	''' <summary>
	''' Folder objects sort by path, ignoring case, and the sorted arrays depend on this for
	''' their BinarySearch insertions.
	''' </summary>
	Public Class CSiteFolderBase
		Inherits CLinkedListNode
		Implements IComparer(Of CSiteFolderBase)

		Protected _FolderName As String
		Protected _Path As String

		Public Sub New(Path As String)
			'-------------------
			'--- INITIALISER ---
			'-------------------

			Me._Path = Path
			Me._FolderName = IO.Path.GetFileName(Path)

		End Sub

		Public ReadOnly Property Path As String
			Get
				'-------------------------------------
				'--- Getter for Path readonly property
				'-------------------------------------
				Return Me._Path

			End Get
		End Property

		Public ReadOnly Property FolderName As String
			Get
				'-------------------------------------
				'--- Getter for FolderName readonly property
				'-------------------------------------
				Return Me._FolderName

			End Get
		End Property

		''' <summary>IComparer implimentation</summary>
		Public Function Compare(x As CSiteFolderBase, y As CSiteFolderBase) As Integer Implements IComparer(Of CSiteFolderBase).Compare
			'-------------------------------------
			'--- IComparer implimentation
			'-------------------------------------
			Return StrComp(x.Path, y.Path, CompareMethod.Text)

		End Function

	End Class

	Public Class CSiteFolderDevice
		Inherits CSiteFolderBase

		Private _SerialNumber As String = ""

		Public Sub New(Path As String)
			'-------------------
			'--- INITIALISER ---
			'-------------------

			MyBase.New(Path)

			' The whole folder name must be SN followed by the serial number, matched ignoring
			' case. SN123 gives 123, while "SN123 (old)" does not match and leaves the serial
			' number empty.
			Dim re As New Text.RegularExpressions.Regex("^SN(?<sn>[^( ]+)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
			Dim match = re.Match(Me._FolderName)
			If match.Success Then
				Me._SerialNumber = match.Groups.Item("sn").Value
			Else
				'BreakPoint!
			End If

		End Sub

		Public ReadOnly Property SerialNumber As String
			Get
				'-------------------------------------
				'--- Getter for SerialNumber readonly property
				'-------------------------------------
				Return Me._SerialNumber

			End Get
		End Property

	End Class

	Public Class CSiteFolderMIRN
		Inherits CSiteFolderBase

		Private _MIRN As String = ""

		Public Sub New(Path As String)
			'-------------------
			'--- INITIALISER ---
			'-------------------

			MyBase.New(Path)
			Me._MIRN = Me._FolderName

		End Sub

		Public ReadOnly Property MIRN As String
			Get
				'-------------------------------------
				'--- Getter for MIRN readonly property
				'-------------------------------------
				Return Me._MIRN

			End Get
		End Property

	End Class

	''' <summary>
	''' One .visit calibration file, with its device and MIRN folders resolved when its parent
	''' folder is named Calibration.
	''' </summary>
	Public Class CSiteFileCalibration
		Inherits CLinkedListNode

		Private _Path As String
		Private _Filename As String

		Private _MIRN As String
		Private _SiteFolderDevice As CSiteFolderDevice
		Private _SiteFolderMIRN As CSiteFolderMIRN

		Public Sub New(Path As String, SiteFolderCleaner As CSiteFolderCleaner)
			'-------------------
			'--- INITIALISER ---
			'-------------------

			Me._Path = Path
			Me._Filename = IO.Path.GetFileName(Path)

			'== try and assign reference links to site folders
			Dim PathFolderParent As String = IO.Path.GetDirectoryName(Path)
			If StrComp(IO.Path.GetFileName(PathFolderParent), "Calibration", CompareMethod.Text) = 0 Then
				SiteFolderCleaner.GetSiteFoldersDeviceAndMIRN(IO.Path.GetDirectoryName(PathFolderParent), Me._SiteFolderDevice, Me._SiteFolderMIRN, True)
			End If

		End Sub


		Private Sub EstablishMIRN()

			Me._MIRN = ""
			' Takes the first line of the form MIRN=<letters or digits>, with spaces allowed
			' around the equals sign. "MIRN = 12AB" gives 12AB, and "MIRN=12 AB" does not
			' match.
			Dim re As New Text.RegularExpressions.Regex("^\s*MIRN\s*=\s*(?<MIRN>[\d\w]+)\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Multiline)
			If IO.File.Exists(Me._Path) Then
				Dim Contents As String = ""
				Dim match As Text.RegularExpressions.Match

				Try
					Contents = IO.File.ReadAllText(Me._Path)
					match = re.Match(Contents)

					If match.Success Then
						Me._MIRN = match.Groups.Item("MIRN").Value
					End If

				Catch ex As Exception
					'BreakPoint!
				End Try

			End If

		End Sub

		''' <summary>
		''' MIRN extracted from file config
		''' </summary>
		Public ReadOnly Property MIRN As String
			Get
				' _MIRN starts as Nothing, so the file is read on first access. An empty
				' result is stored as an empty string and never re-read.
				If Me._MIRN Is Nothing Then
					Me.EstablishMIRN()
				End If
				Return Me._MIRN
			End Get
		End Property


		Public ReadOnly Property Path As String
			Get
				Return Me._Path
			End Get
		End Property

		Public ReadOnly Property Filename As String
			Get
				Return Me._Filename
			End Get
		End Property

		Public ReadOnly Property SiteFolderDevice As CSiteFolderDevice
			Get
				Return Me._SiteFolderDevice
			End Get
		End Property

		Public ReadOnly Property SiteFolderMIRN As CSiteFolderMIRN
			Get
				Return Me._SiteFolderMIRN
			End Get
		End Property

		''' <summary>
		''' A file is misplaced only when its MIRN folder neither equals nor starts with the
		''' MIRN configured in the file. For example, a folder named 12345X holding a file with
		''' MIRN=12345 counts as placed. A file with no MIRN folder is never reported as
		''' misplaced.
		''' </summary>
		Public ReadOnly Property IsMisplaced As Boolean
			Get
				If Me._SiteFolderMIRN IsNot Nothing Then
					'== can only investigate if we have a parent MIRN folder to start with
					If StrComp(Me._SiteFolderMIRN.MIRN, Me._MIRN, CompareMethod.Text) <> 0 Then
						'== file config MIRN and folder MIRN don't match
						If Not Me._SiteFolderMIRN.MIRN.StartsWith(Me._MIRN, StringComparison.CurrentCultureIgnoreCase) Then
							'== filler folder MIRN does not start with file config MIRN so must be misplaced
							Return True
						End If
					End If
				End If
				Return False
			End Get
		End Property

	End Class

	''' <summary>
	''' This is a value type. Members reached through With Me.GlobalData change the field
	''' itself, while a copy shares the arrays but has its own counters.
	''' </summary>
	Private Structure StructGlobalData
		Sub New(PathSiteFolder As String, Optional PathWorkspaceFolder As String = "")
			'---------------------------
			'--- INITIALISATION STUFF
			'---------------------------
			Me.PathFolderSite = PathSiteFolder
			Me.PathFolderWorkspace = PathWorkspaceFolder

			' Titles starting with any of these prefixes are deleted by GetDerivedFiles.
			Me.PrefixesDelete = {"SBSE"}
			ReDim Me.SiteFilesDevice(-1)
			ReDim Me.SiteFilesCalibration(-1)

			ReDim Me.SiteFoldersDevice(-1)
			ReDim Me.SiteFoldersMIRN(-1)

		End Sub

		Public PathFolderSite As String
		Public PathFolderWorkspace As String

		Public PrefixesDelete() As String

		Public SiteFilesDevice() As CSiteFileDevice
		Public SiteFilesCalibration() As CSiteFileCalibration

		Public SiteFoldersDevice() As CSiteFolderDevice
		Public SiteFoldersMIRN() As CSiteFolderMIRN

		Public CountRelocated As Integer
		Public CountArchived As Integer
		Public CountDeleted As Integer
		Public CountDeletedDuplicate As Integer
		Public CountDeletedFolders As Integer

	End Structure

#End Region

#Region "Calibration file related"

	Private Function RelocateMisplacedCalibrationFiles(ByRef Cancel As Boolean, ByRef ErrorMessage As String) As Boolean
		'--- Iterates through all cal files and builds a list, then relocates them to ensure they live in proper structured location
		'--- CAL FILE CONSTRAINT: the file holds a line of the form MIRN=<value>
		'----------------------------------------------------------------------------'
		'----------------------------------------------------------------------------'

		Const Cr As String = vbNewLine
		Const Tab As String = vbTab

		'== local declarations
		Dim PathsRelocatePairs() As String = {}
		Dim i As Integer

		Dim sfcCalCurrent As CSiteFileCalibration

		Dim MIRNCalFile As String

		Dim sfmCriteriaMIRN As CSiteFolderMIRN

		'== message accumulation variables
		Dim LogMessages() As String = {"---- RelocateCalibrationFiles ----"}
		Dim UserCheckMessages() As String = {}
		Dim LogMsgDistantMIRN() As String = {}

		Dim msgErrCurrent As String = ""

		Dim re = New Text.RegularExpressions.Regex("\.visit$", Text.RegularExpressions.RegexOptions.IgnoreCase)

		If ErrorMessage = "" And Not Cancel Then
			With Me.GlobalData

				'==  look for misplaced cal files...
				Me.Logger.AddEntry("* Relocating misplaced calibration files", "")
				Me.ProgNode.Setup(0, "Collecting list of all calibration files...")
				Dim PathsCalFiles() As String = IO.Directory.GetFiles(.PathFolderSite, "*.visit", IO.SearchOption.AllDirectories)
				ReDim .SiteFilesCalibration(-1)
				Me.ProgNode.Setup(0, $"Preparing analysis of {PathsCalFiles.Length} calibration files (%)...")
				Dim cfcData As CSiteFileCalibration
				For i = 0 To PathsCalFiles.Length - 1
					AppendElement(.SiteFilesCalibration, New CSiteFileCalibration(PathsCalFiles(i), Me))
				Next

				'== create double-linked lists for MIRN folders to make navigating them easier
				Me.LinkSiteFolderMIRNS()

				'== analyse site cal files and make list of paths that might be moved
				Me.ProgNode.Setup(0, $"Analysing {PathsCalFiles.Length} calibration files (%)...")
				' LinkSiteFolderMIRNS ran only after all calibration objects were built,
				' because their constructors can add new MIRN folders to SiteFoldersMIRN.
				For i = 0 To .SiteFilesCalibration.Length - 1
					If Me.ProgNode.Update(i / .SiteFilesCalibration.Length, "", Cancel) Then Exit For
					sfcCalCurrent = .SiteFilesCalibration(i)

					' MIRN must be read before IsMisplaced, because the MIRN getter is what
					' loads the value IsMisplaced compares against.
					MIRNCalFile = sfcCalCurrent.MIRN
					If MIRNCalFile <> "" Then
						If sfcCalCurrent.IsMisplaced Then
							'== cal file is located within the folder hierarchy of a different MIRN

							'== find the MIRN folder that matches the MIRN configured in the cal file
							sfmCriteriaMIRN = Me.ReturnFirstSiteFolderMIRN(sfcCalCurrent.MIRN)
							If sfmCriteriaMIRN IsNot Nothing Then

								' An unlinked folder is the only one with this MIRN, so the
								' target is unambiguous. When several folders share the MIRN,
								' they are listed for a user check instead.
								If Not sfmCriteriaMIRN.IsLinked Then
									'== is the only MIRN folder

									'== work out the new location under the matching MIRN folder
									Dim PathNew As String = ""
									With sfcCalCurrent
										If .SiteFolderDevice IsNot Nothing Then
											PathNew = sfmCriteriaMIRN.Path & "\SN" & .SiteFolderDevice.SerialNumber & "\" & "Calibration" & "\" & .Filename

										ElseIf .SiteFolderMIRN IsNot Nothing Then
											GetRelocatedPath(.SiteFolderMIRN.Path, sfmCriteriaMIRN.Path, .Path, PathNew)
										Else
											'BreakPoint!
										End If
									End With

									If PathNew <> "" Then
										'== relocate the cal file and its companion '.cal' file
										AppendElement(PathsRelocatePairs, sfcCalCurrent.Path & "|" & PathNew)
										' Each .visit file moves together with its .cal
										' companion: a.visit maps to a.cal at both ends. A
										' missing companion is only logged by RelocateFiles.
										AppendElement(PathsRelocatePairs, re.Replace(sfcCalCurrent.Path, ".cal") & "|" & re.Replace(PathNew, ".cal"))
									Else
										'== Should not be using SN
										AppendElement(UserCheckMessages, String.Format("Misplaced cal file [{0}] should go somewhere descendant from MIRN folder [{1}]", sfcCalCurrent.Path, sfmCriteriaMIRN.Path))
									End If
								Else
									AppendElement(LogMsgDistantMIRN, String.Format("Misplaced cal file [{0}] can go somewhere descendant from one of these MIRN folders...", sfcCalCurrent.Path))
									While sfmCriteriaMIRN IsNot Nothing
										AppendElement(LogMsgDistantMIRN, String.Format("...[{0}]", sfmCriteriaMIRN.Path))
										sfmCriteriaMIRN = sfmCriteriaMIRN.NextNode
									End While
								End If

							End If

						End If
					End If

				Next

				'== join log messages together
				AppendElements(UserCheckMessages, LogMsgDistantMIRN)

				If UserCheckMessages.Length > 0 Then
					AppendElement(Me.LinesOfTextUserCheck, "One of more user check messages were generated. See end of log for details")
					AppendElements(Me.LinesOfTextUserCheck, UserCheckMessages)
				End If

				Me.RelocateFiles(PathsRelocatePairs, Cancel)

			End With
		End If

		Return ErrorMessage = "" And Not Cancel
	End Function

#End Region

#Region "CSite object functionality"

	Private Function ReturnFirstSiteFolderMIRN(MIRN As String) As CSiteFolderMIRN
		'----------------------------------------------------------------------------'
		'--- Returns the first folder in the collection with the specified MIRN (Nothing if none)
		'----------------------------------------------------------------------------'

		Dim i As Integer
		With Me.GlobalData
			For i = 0 To .SiteFoldersMIRN.Length - 1
				' SiteFoldersMIRN is sorted by path and chains are linked forward from their
				' first member. The first match found here is therefore the head of its chain,
				' and walking NextNode reaches every other folder with that MIRN.
				If StrComp(.SiteFoldersMIRN(i).MIRN, MIRN, CompareMethod.Text) = 0 Then
					Return .SiteFoldersMIRN(i)
				End If
			Next
		End With

		Return Nothing
	End Function

	Private Sub LinkSiteFolderMIRNS()
		'----------------------------------------------------------------------------'
		'--- procedure that iterates thru MIRN folder array to create and set up the double-linked list navigation
		'----------------------------------------------------------------------------'

		Dim sfmCurrent As CSiteFolderMIRN
		Dim sfmComparison As CSiteFolderMIRN
		Dim i As Integer
		Dim j As Integer
		Dim MIRNCurrent As String
		With Me.GlobalData

			'== always ensure the linking variables are initialised before starting any procedure.
			'== this allows for the procedure to be called multiple times as the analysis progresses
			For Each sfmCurrent In .SiteFoldersMIRN
				' Links are cleared first so repeated calls never extend chains left over from
				' an earlier call.
				With sfmCurrent
					.PrevNode = Nothing
					.NextNode = Nothing
				End With
			Next

			'== start proceedure
			For i = 0 To .SiteFoldersMIRN.Length - 1
				sfmCurrent = .SiteFoldersMIRN(i)

				' Only a folder not yet linked as a successor starts a scan. Each chain is
				' therefore built once, starting from its first member in path order.
				If sfmCurrent.PrevNode Is Nothing Then
					'== iterate forward to find all other folders that share the same MIRN so it is added to the double linked list
					MIRNCurrent = sfmCurrent.MIRN
					For j = i + 1 To .SiteFoldersMIRN.Length - 1
						If StrComp(.SiteFoldersMIRN(j).MIRN, MIRNCurrent, CompareMethod.Text) = 0 Then
							sfmCurrent = sfmCurrent.LinkNext(.SiteFoldersMIRN(j))
						End If
					Next
				End If

			Next
		End With
	End Sub

	Private Function GetMalformedDevices(ByRef PathsMalformed() As String, ByRef Cancel As Boolean, ByRef ErrorMessage As String) As Boolean
		'----------------------------------------------------------------------------'
		'--- Returns dynamic array of paths to device files whose serial number could not be determined.
		'----------------------------------------------------------------------------'

		'== references
		Dim g = Me.GlobalData    '// alias for GlobalData struct

		' g is a copy of GlobalData and is only read here, which works because its arrays are
		' the same instances as the original's.
		If Not Cancel And ErrorMessage = "" Then

			ReDim PathsMalformed(-1)

			'== collect the device files without a serial number...
			Dim i, j, k As Integer
			Dim sfcData As CSiteFileDevice

			For i = 0 To g.SiteFilesDevice.Length - 1
				sfcData = g.SiteFilesDevice(i)

				If sfcData.SerialNumber = "" Then
					'== it's malformed so store in list to mass archive later on
					While sfcData IsNot Nothing
						AppendElement(PathsMalformed, sfcData.Path)
						sfcData = sfcData.NextNode
					End While
					' Entries are unique by serial number, so every file with an empty serial
					' number sits in the one chain just walked. No later entry can have an
					' empty serial number, which is why the loop can stop here.
					Exit For
				End If

			Next

		End If

		Return ErrorMessage = "" And Not Cancel
	End Function

	Private Function GetCategorisedBakFiles(ByRef PathsDelete() As String, ByRef PathsArchive() As String, ByRef Cancel As Boolean, ByRef ErrorMessage As String) As Boolean
		'----------------------------------------------------------------------------'
		'--- Returns dynamic arrays of paths to '.bak' files that should be deleted (duplicates) or archived.
		'----------------------------------------------------------------------------'

		'== local variable declarations
		Dim CHR_SOH As String = modGlobal.CHR_1
		Dim i, key As Integer
		Dim PathBak, PathOrig As String
		Dim IsDuplicate As Integer    '// 1 = yes, 0 = no / unknown
		Dim rxDate As New Text.RegularExpressions.Regex("\01(TIME|DATE)NOW:[^\01]*\01", Text.RegularExpressions.RegexOptions.IgnoreCase)
		Dim Content1, Content2 As String

		ReDim PathsDelete(-1)
		ReDim PathsArchive(-1)

		If Not Cancel And ErrorMessage = "" Then

			'== reference GlobalData struct
			With Me.GlobalData

				'== get listing of all '.bak' files in Site Folder
				Me.ProgNode.Setup(0, "Scanning for .bak files...")
				Dim filesBak() As String = IO.Directory.GetFiles(.PathFolderSite, "*.bak", IO.SearchOption.AllDirectories)

				Me.Logger.AddEntry(String.Format("* Building list of .bak files to delete / archive...", .SiteFilesDevice.Length), "")

				'== for each .bak file, check if identical core file exists.  Can then delete the (identical) .bak file, otherwise archive it
				Me.ProgNode.Setup(0, $"Categorising {filesBak.Length} {".bak"} files (%)...")
				For i = 0 To filesBak.Length - 1
					If Me.ProgNode.Update(i / filesBak.Length, "", Cancel) Then Exit For

					PathBak = filesBak(i)

					If IO.File.Exists(PathBak) Then
						' A .bak file that has disappeared since the scan keeps IsDuplicate at
						' 0 and is listed for archiving.
						IsDuplicate = 0
						' Stripping the four characters of ".bak" gives the original path:
						' a.dev.bak becomes a.dev.
						PathOrig = Strings.Left(PathBak, PathBak.Length - ".bak".Length)

						If IO.File.Exists(PathOrig) Then
							'== File with no bak extension does exist
							Try
								Content1 = IO.File.ReadAllText(PathBak)
								Content2 = IO.File.ReadAllText(PathOrig)

								'== replace dates and times of previous events (bound to be different) with a single character before comparing
								If rxDate.Replace(Content1, CHR_SOH) = rxDate.Replace(Content2, CHR_SOH) Then
									' A .bak file that matches its original apart from the
									' stamps is deleted. If either file cannot be read, the
									' .bak file is archived.
									IsDuplicate = 1
								End If


							Catch ex As Exception
								'== unspecified error opening existing orig file - leave as non-duplicate
							End Try

						Else
							'== Orig file with no bak extension does not exist > file is duplicate of nothing > thus is a duplicate
							IsDuplicate = 1
						End If

					End If

					'== catrgorise the bak file with it's brethren cousine
					If IsDuplicate = 0 Then
						AppendElement(PathsArchive, PathBak)
					ElseIf IsDuplicate = 1 Then
						AppendElement(PathsDelete, PathBak)
					End If

				Next

			End With

		End If

		Return Not Cancel And ErrorMessage = ""
	End Function

	Private Function SavePathsToCache(PathCacheFile As String, Paths() As String, Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Function writes array of filepaths to cache file: PathCacheFile
		'----------------------------------------------------------------------------'

		Try
			' WriteAllLines replaces any earlier cache file at this path.
			IO.File.WriteAllLines(PathCacheFile, Paths)
		Catch ex As Exception
			ErrorMessage = String.Format("Failed to save cache file [{0}]: {1}", PathCacheFile, ex.Message.Trim(vbNewLine))
		End Try

		Return ErrorMessage = ""
	End Function

	Private Function LoadCachedPaths(ByRef Paths() As String, PathCacheFile As String, Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Function reads array of filepaths stored in cache file: PathCacheFile
		'----------------------------------------------------------------------------'

		ErrorMessage = ""
		Try
			' A missing or unreadable cache returns False so the caller rescans. An empty
			' cache file loads as an empty list and counts as success, so that step then has
			' nothing to do.
			Paths = IO.File.ReadAllLines(PathCacheFile)
		Catch ex As Exception
			'== failed to load cache > return with error message
			ErrorMessage = String.Format("Failed to load cache file [{0}]: {1}", PathCacheFile, ex.Message.Trim(vbNewLine))
		End Try

		Return ErrorMessage = ""
	End Function

	Private Sub DetectMisplacedAndInactiveDevices(ByRef PathsMisplacedWithData() As String, ByRef PathsMisplacedWithoutData() As String, ByRef PathsInactive() As String, ByRef Cancel As Boolean, ByRef ErrorMessage As String)
		'----------------------------------------------------------------------------'
		'--- Returns dynamic arrays of paths to misplaced device files (with / without data) and to files of inactive devices.
		'----------------------------------------------------------------------------'

		'== palceholders
		PathsInactive = {}
		PathsMisplacedWithData = {}
		PathsMisplacedWithoutData = {}
		If Not Cancel And ErrorMessage = "" Then

			'== local variable declarations
			Dim i As Integer
			Dim BoolActiveFilesExistOutsideMIRNTree As Boolean

			'== reference GlobalData struct
			With Me.GlobalData

				'== cycle through all devices and collect misplaced / inactive device files
				Me.Logger.AddEntry($"* Building list of redundant device files for {.SiteFilesDevice.Length} devices...", "")
				Me.ProgNode.Setup(0, $"Detecting misplaced/inactive files for {.SiteFilesDevice.Length} devices (%)...")
				Dim sfdDeviceCurrent As CSiteFileDevice
				For i = 0 To .SiteFilesDevice.Length - 1
					If Me.ProgNode.Update(i / .SiteFilesDevice.Length, "", Cancel) Then Exit For

					' Misplaced files of a serial number are collected only when at least one
					' of its files sits in a folder whose serial number matches.
					BoolActiveFilesExistOutsideMIRNTree = False
					sfdDeviceCurrent = .SiteFilesDevice(i).FirstNode
					While sfdDeviceCurrent IsNot Nothing
						If Not BoolActiveFilesExistOutsideMIRNTree AndAlso sfdDeviceCurrent.IsWellPlaced Then
							BoolActiveFilesExistOutsideMIRNTree = True
						End If
						If sfdDeviceCurrent.IsInactive Then
							'== the folder can be unconditionally archived along with its contents
							For Each PathFile In IO.Directory.GetFiles(sfdDeviceCurrent.PathFolder)
								' Every top-level file in the inactive device's folder is
								' archived, not just device files. Subfolders hold no files by
								' this test and are left for the empty-folder pass.
								AppendElement(PathsInactive, PathFile)
							Next
						End If

						sfdDeviceCurrent = sfdDeviceCurrent.NextNode
					End While


					'== now decide on what action to take with device files that are misplaced
					'== can only make this decision if we know there is a well placed file for the same device
					If BoolActiveFilesExistOutsideMIRNTree Then

						'== iterate again thru linked list of files to check which are misplaced
						sfdDeviceCurrent = .SiteFilesDevice(i).FirstNode
						While sfdDeviceCurrent IsNot Nothing
							If sfdDeviceCurrent.IsMisplaced Then
								If sfdDeviceCurrent.HasDataFiles Then
									AppendElement(PathsMisplacedWithData, sfdDeviceCurrent.Path)
								Else
									AppendElement(PathsMisplacedWithoutData, sfdDeviceCurrent.Path)
								End If
							End If

							sfdDeviceCurrent = sfdDeviceCurrent.NextNode
						End While

					End If

				Next

			End With

		End If

	End Sub

	'============================================================================================

	Private Sub ObjectifyDeviceFilesAndFolders(PathFiles() As String, ByRef Cancel As Boolean, ByRef ErrorMessage As String)
		'----------------------------------------------------------------------------'
		'--- Function takes supplied file paths array and creates counterpart CSiteFile objects for each of the Files.   
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim FilePath As String
		Dim i, Key, CountErrors As Integer
		Dim sfDevFile As CSiteFileDevice = Nothing
		Dim sfdDevFolder As CSiteFolderDevice = Nothing
		CountErrors = 0

		If Not Cancel And ErrorMessage = "" Then
			If PathFiles.Length > 0 Then
				With Me.GlobalData

					'== iterate thru PATHS array and create site objects
					Me.ProgNode.Setup(0, "Preparing analysis of device files (%)...")
					For i = 0 To PathFiles.Length - 1
						If Me.ProgNode.Update(i / PathFiles.Length, "", Cancel) Then Exit For

						FilePath = PathFiles(i)
						' Paths can come from a cache written before files were deleted or
						' moved earlier in this run. Paths that no longer exist are skipped.
						If IO.File.Exists(FilePath) Then

							'== create site file and insert at correct position of array
							sfDevFile = New CSiteFileDevice(FilePath, False)
							' SiteFilesDevice is kept sorted by serial number, which is the
							' key CSiteFileDevice.Compare uses. It therefore holds one entry
							' per serial number. When the key is absent, BinarySearch returns
							' the bitwise complement of the insertion index and Key Xor -1
							' recovers it, e.g. -3 Xor -1 = 2. A file whose serial number is
							' already present is chained onto that entry as its last node
							' instead of getting a slot of its own.
							Key = System.Array.BinarySearch(.SiteFilesDevice, sfDevFile, sfDevFile)
							If Key < 0 Then
								'== file not already in array (which it shouldn't be)
								InsertElement(.SiteFilesDevice, sfDevFile, Key Xor -1)
							Else
								'== append object into existing file folder object
								.SiteFilesDevice(Key).LastNode = sfDevFile
							End If

							'== map the file object to the subfolder object (if not already mapped)
							sfdDevFolder = Me.ReturnSiteFolderDevice(sfDevFile.PathFolder, False)
							' Validation is off here, so every device file gets a folder
							' object even when the folder name carries no parsable serial
							' number. That object's serial number is then empty and SetFlags
							' skips the serial comparison.
							sfDevFile.SiteFolder = sfdDevFolder

							CountErrors += 1
						Else
							'== file not found. Shouldn't happen but...
						End If

					Next

				End With
			End If
		End If

	End Sub


	Public Function GetSiteFoldersDeviceAndMIRN(PathFolderDevice As String, ByRef SiteFolderDevice As CSiteFolderDevice, ByRef SiteFolderMIRN As CSiteFolderMIRN, ValidateDeviceFolderSerialNumber As Boolean) As Boolean
		SiteFolderDevice = Me.ReturnSiteFolderDevice(PathFolderDevice, ValidateDeviceFolderSerialNumber)
		If SiteFolderDevice IsNot Nothing Then
			' The MIRN folder is always the device folder's parent. When no device folder is
			' found, the SiteFolderMIRN argument is left as passed in.
			SiteFolderMIRN = Me.ReturnSiteFolderMIRN(IO.Path.GetDirectoryName(SiteFolderDevice.Path))
		End If

		' Returns True only when both the device folder and its MIRN folder are known.
		Return SiteFolderDevice IsNot Nothing And SiteFolderMIRN IsNot Nothing

	End Function

	Public Function ReturnSiteFolderDevice(Path As String, ValidateDeviceFolderSerialNumber As Boolean) As CSiteFolderDevice
		'----------------------------------------------------------------------------'
		'--- Creates folder object maps onto serial number folder object and append
		'--- its reference
		'----------------------------------------------------------------------------'

		'== check if folder object already created
		With Me.GlobalData

			Dim sfDevice As CSiteFolderDevice = Nothing

			' Existing folder objects are matched by exact, case-sensitive path. New ones are
			' inserted at their sorted position, found by the same BinarySearch complement
			' rule as the device files.
			sfDevice = Array.Find(.SiteFoldersDevice, Function(x) StrComp(x.Path, Path, CompareMethod.Binary) = 0)
			If sfDevice Is Nothing Then
				'== does not exist > create new instance
				sfDevice = New CSiteFolderDevice(Path)
				' With validation on, a folder whose name yields no serial number is neither
				' returned nor stored, so a later lookup builds and rejects it again.
				If ValidateDeviceFolderSerialNumber Then
					If sfDevice.SerialNumber = "" Then
						'== probably a bad sn or said folder is NN_TRIALS or something
						'== do not track / log these
						sfDevice = Nothing
					End If
				End If

				If sfDevice IsNot Nothing Then
					Dim key As Integer = Array.BinarySearch(Of CSiteFolderBase)(.SiteFoldersDevice, sfDevice, sfDevice)
					InsertElement(.SiteFoldersDevice, sfDevice, key Xor -1)
				End If
			End If

			Return sfDevice
		End With

	End Function

	Public Function ReturnSiteFolderMIRN(Path As String) As CSiteFolderMIRN
		'----------------------------------------------------------------------------'
		'--- Creates folder object maps onto MIRN folder object and append
		'--- its reference
		'----------------------------------------------------------------------------'

		'== check if folder object already created
		With Me.GlobalData

			Dim sfMIRN As CSiteFolderMIRN = Nothing
			sfMIRN = Array.Find(.SiteFoldersMIRN, Function(x) StrComp(x.Path, Path, CompareMethod.Binary) = 0)
			If sfMIRN Is Nothing Then
				'== does not exist > create new instance
				sfMIRN = New CSiteFolderMIRN(Path)

				Dim key As Integer = Array.BinarySearch(Of CSiteFolderBase)(.SiteFoldersMIRN, sfMIRN, sfMIRN)
				InsertElement(.SiteFoldersMIRN, sfMIRN, key Xor -1)
			End If

			Return sfMIRN
		End With

	End Function

	Public Function GetRelocatedPath(ReplacePathRoot As String, WithPathRoot As String, PathOriginal As String, ByRef PathReplaced As String, Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Returns PathOriginal with its root ReplacePathRoot replaced by WithPathRoot
		'----------------------------------------------------------------------------'

		ErrorMessage = ""
		PathReplaced = ""

		' The root match is case-sensitive. A path outside the root yields an empty
		' PathReplaced and an error message.
		If PathOriginal.StartsWith(ReplacePathRoot) Then
			PathReplaced = (WithPathRoot & PathOriginal.Substring(ReplacePathRoot.Length))
		Else
			ErrorMessage = String.Format("Source path doesn't start with: [{0}]", ReplacePathRoot)
		End If

		Return ErrorMessage = ""

	End Function

#Region "Relocation functionality"
	'---------------------------------------------------------------------
	'--- This section deals with relocation to resolve structure errors

#Region "Generic relocation processing..."

	''' <summary>
	''' Builds original and new path pairs for each listed device file and its data files, then
	''' passes them to RelocateFiles.
	''' </summary>
	Private Sub RelocateDeviceFilesWithinSameMIRN(PathDeviceFiles() As String, ByRef Cancel As Boolean)
		'----------------------------------------------------------------------------'
		'--- Procedure moves source files into corresponding location relative to matching MIRN folder
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim i As Integer
		Dim mr As CSiteFileDevice
		Dim PathReplaced As String = ""
		Dim PairsPaths() As String = {}
		Dim PathMIRN As String = ""
		Dim PathsSN() As String = {}
		Dim PathDevNew As String = ""
		Dim ErrorMessage As String = ""
		Dim CountWithoutMIRN, CountWithoutSN As Integer

		'== iterate through supplied device file paths
		With Me.GlobalData


			CountWithoutMIRN = 0
			CountWithoutSN = 0

			For Each PathDevFile In PathDeviceFiles
				' The lookup matches the exact path with a case-sensitive comparison.
				mr = Me.FindSiteFileDevice(PathDevFile)

				If mr IsNot Nothing Then

					If mr.SiteFolder IsNot Nothing Then

						PathMIRN = IO.Path.GetDirectoryName(mr.PathFolder)
						PathDevNew = PathMIRN & "\SN" & mr.SerialNumber
						PathsSN = {mr.Path}
						AppendElements(PathsSN, mr.PathDataFiles)
						For i = 0 To PathsSN.Length - 1
							' Files are moved to a sibling folder under the same MIRN folder,
							' named after the file's serial number. M\SN111\222.dev becomes
							' M\SN222\222.dev, and M\SN111\Alarms\222 a.alm becomes
							' M\SN222\Alarms\222 a.alm.
							If Me.GetRelocatedPath(mr.PathFolder, PathDevNew, PathsSN(i), PathReplaced, ErrorMessage) Then
								AppendElement(PairsPaths, PathsSN(i) & "|" & PathReplaced)
							Else
								MsgBox("This shouldn't really happen: " & ErrorMessage)
							End If
						Next

					Else
						'== this was a file we could not link into a corresponding folder structure (devices - MIRN folder, serial number folder)
						CountWithoutMIRN += 1

					End If
				Else
					'== files with nothing relavent here (calibration files, etc)
					CountWithoutSN += 1
				End If
			Next

			Me.RelocateFiles(PairsPaths, Cancel)

		End With
	End Sub


	Private Function FindSiteFileDevice(Path As String) As CSiteFileDevice
		For Each sfdEntry As CSiteFileDevice In Me.GlobalData.SiteFilesDevice
			Dim sfdNode As CSiteFileDevice = sfdEntry.FirstNode
			While sfdNode IsNot Nothing
				If StrComp(sfdNode.Path, Path, CompareMethod.Binary) = 0 Then Return sfdNode
				sfdNode = sfdNode.NextNode
			End While
		Next
		Return Nothing
	End Function


	''' <summary>
	''' Moves each file by copying it and then archiving the original, logging every outcome.
	''' </summary>
	Private Sub RelocateFiles(PathsRelocatePairs() As String, ByRef Cancel As Boolean)
		'----------------------------------------------------------------------------'
		'--- Procedure relocates
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim i As Integer
		Dim strPathOrig, strPathNew As String
		Dim PairPath() As String
		Dim WillSave As Boolean
		Dim BoolMelded As Boolean
		Dim strLogMessage As String = ""

		'== iterate through array of path pairs
		If PathsRelocatePairs.Length > 0 Then
			Me.ProgNode.Setup(0, $"Relocating {PathsRelocatePairs.Length} misplaced files with data (%)...")
			With Me.GlobalData
				For i = 0 To PathsRelocatePairs.Length - 1

					strLogMessage = ""
					' Each entry has the form "original|new". An entry that does not split
					' into exactly two parts is skipped without a log line.
					PairPath = Split(PathsRelocatePairs(i), "|")
					If PairPath.Length = 2 Then
						strPathOrig = PairPath(0)
						strPathNew = PairPath(1)

						'== check that we can carry out the relocation without overwriting an existing file
						If IO.File.Exists(strPathOrig) Then

							' An existing destination is never overwritten. If both files have
							' identical text the original is deleted and counted as a
							' duplicate. If the texts differ, both files stay where they are
							' and the conflict is logged.
							If IO.File.Exists(strPathNew) Then
								'== file exists in new location > delete the old (orig) file only if it is the same

								If IO.File.ReadAllText(strPathOrig) = IO.File.ReadAllText(strPathNew) Then
									'== same contents > simply delete the original file
									Try
										IO.File.Delete(strPathOrig)
										strLogMessage = $"Deleted duplicate file: [{strPathOrig}] - same as: [{strPathNew}]"
										.CountDeletedDuplicate += 1
									Catch ex As Exception
										strLogMessage = $"Failed to delete duplicate file: [{strPathOrig}] - same as: [{strPathNew}]"
									End Try

								Else
									'== Unexpected. Relocating would overwrite an existing file that's different
									strLogMessage = $"Cannot relocate file: [{strPathOrig}] which conflicts with existing non-duplicate file: [{strPathNew}]"
								End If

							Else
								'== file does not already exist - no conflict - no overwrite problem

								'== structure must be made if it does not exist
								If modGlobal.CreateFolderIfNotExists(IO.Path.GetDirectoryName(strPathNew)) Then
									'== we can relocate the file straight into the new location

									Try
										' Copying first and then archiving the original means
										' a failed copy leaves the original untouched. After a
										' successful copy, the original always ends up in the
										' recycle bin rather than being deleted.
										IO.File.Copy(strPathOrig, strPathNew)
									Catch ex As Exception
										strLogMessage = $"Failed to copy file: [{strPathOrig}] into: [{strPathNew}] during relocation attempt"
									End Try

									If strLogMessage = "" Then
										'== have copied the file we need, now archive previous one
										If ArchiveFile(strPathOrig, strLogMessage) Then
											Me.Logger.AddEntry($"Relocated: [{strPathOrig}] to: [{strPathNew}]", "")
											.CountRelocated += 1
										Else
											strLogMessage = $"Relocation did not complete. Successfully copied: [{strPathOrig}] to: [{strPathNew}] but could not archive: [{strLogMessage}]"
										End If

									End If

								Else
									'== couldn't create folder structure that was needed
									strLogMessage = $"Failed to create folder: [{IO.Path.GetDirectoryName(strPathNew)}] while attempting to relocate: [{strPathOrig}] to: [{strPathNew}]"
								End If

							End If

						Else
							'== original file did not exist / error
							strLogMessage = $"Cannot relocate non-existent file: [{strPathOrig}] to: {strPathNew}"
						End If

					End If

					If strLogMessage <> "" Then
						Me.Logger.AddEntry(strLogMessage, "")
					End If

				Next

			End With
		End If

	End Sub

#End Region


#Region "Data file relocation"

	Private Function RelocateMisplacedDataFiles(ByRef Cancel As Boolean, ByRef ErrorMessage As String) As Boolean
		'--- Iterates through all data files and builds a list, then relocates the misplaced ones
		'----------------------------------------------------------------------------'
		'----------------------------------------------------------------------------'

		Const Cr As String = vbNewLine
		Const Tab As String = vbTab

		If ErrorMessage = "" And Not Cancel Then
			'------------------
			Dim PathsMisplaced() As String = {}
			Dim PathsMisplacedWithData() As String = {}
			Dim FilesBookmark() As String
			Dim SiteFilesData() As CSiteFileData = {}

			' file type vars
			Dim sfData As CSiteFileData
			Dim dftType As SiteDataFileType
			Dim i, k As Integer
			Dim dftTypes() = {SiteDataFileType.Alarm, SiteDataFileType.EventLog, SiteDataFileType.Profile}
			Dim NamesDataFileTypes() As String = {"Alarm", "Event log", "Profile"}
			Dim PathMIRNFieldDev As String
			Dim PathMIRNFieldNew As String   '// path to folder that contains the file EITHER a MIRN folder containing the device folders, or a specific structured folder under a specific MIRN folder

			'== message accumulation variables
			Dim msgCheckNoStructure() As String = {}

			With Me.GlobalData

				Me.Logger.AddEntry("* Relocating misplaced data files", "")

				'== collect paths of all data files
				Me.ProgNode.Setup(0, "Collecting list of all data files...")
				Dim PathsDataFiles() As String = {}
				Dim SourceStructs() As String = {".alm", ".prf.csv", ".log.csv"}
				Dim struct As String
				Dim fdatPaths() As String
				For Each struct In SourceStructs
					fdatPaths = IO.Directory.GetFiles(.PathFolderSite, "*" & struct, IO.SearchOption.AllDirectories)
					AppendElements(PathsDataFiles, fdatPaths)
				Next

				If Not Cancel And ErrorMessage = "" Then

					Me.ProgNode.Setup(0, $"Found {PathsDataFiles.Length} data files. Preparing for analysis (%)...")
					For i = 0 To PathsDataFiles.Length - 1
						If Me.ProgNode.Update(i / PathsDataFiles.Length, "", Cancel) Then Exit For

						sfData = New CSiteFileData(PathsDataFiles(i), Me)
						AppendElement(SiteFilesData, sfData)

					Next
				End If

				If Not Cancel And ErrorMessage = "" Then

					'== analyse site data files and make list of paths that need to be relocated
					For k = 0 To dftTypes.Length - 1

						' Each type reports into its own third of the progress bar: the second
						' type, k = 1, uses 1/3 to 2/3.
						Me.ProgNode.ResetScalers(k / dftTypes.Length, (k + 1) / dftTypes.Length)
						Me.ProgNode.Setup(0, $"Analysing {NamesDataFileTypes(k)} data files (%)...")
						dftType = dftTypes(k)

						For i = 0 To SiteFilesData.Length - 1
							If Me.ProgNode.Update(i / SiteFilesData.Length, "", Cancel) Then Exit For

							sfData = SiteFilesData(i)
							With sfData

								' Files whose type stays Unknown match none of the three
								' passes and are ignored.
								If .DataType = dftType Then
									'== we have a match of the File type

									If .IsLocationallyOrdered Then

										If .IsMisplaced Then
											'== data file is located within a valid folder hierarchical structure BUT the serial number folder does not match the serial number in the filename
											AppendElement(PathsMisplaced, sfData.Path)

											PathMIRNFieldDev = sfData.SiteFolderMIRN.Path & "\SN" & sfData.SerialNumber & "\" & sfData.NameParentFolderExpected & "\" & sfData.Filename
											AppendElement(PathsMisplacedWithData, $"{sfData.Path}|{PathMIRNFieldDev}")
										Else
											'== data file is in properly recognised structure
										End If

									Else
										'== not in a MIRN structure. Needs a user check to work out where it should go
										AppendElement(msgCheckNoStructure, sfData.Path)
									End If

								End If

							End With

							'----------------------------------------
						Next

						If Cancel Then
							Exit For
						End If
					Next

					Me.ProgNode.ResetScalers(-1, -1)
				End If

			End With


			'== log data files that are NOT in the correct 'state/MIRN/device/data' tree
			If Not Cancel And ErrorMessage = "" Then
				If msgCheckNoStructure.Length > 0 Then
					Dim strUserCheckMsg As String = $"Found {msgCheckNoStructure.Length} data files located in an inproperly structured folder location"
					Me.Logger.AddEntry(strUserCheckMsg & ". See end of log for 'User check' messages", "")
					AppendElement(Me.LinesOfTextUserCheck, "** " & strUserCheckMsg & "...")
					AppendElements(Me.LinesOfTextUserCheck, msgCheckNoStructure)
				End If
			End If

			If Not Cancel And ErrorMessage = "" Then

				'== relocate files with data that are able to be RELOCATED to compliant location
				If PathsMisplacedWithData.Length > 0 Then
					Me.Logger.AddEntry($"Found {PathsMisplacedWithData.Length} data files that need to be relocated...", "")
					Me.RelocateFiles(PathsMisplacedWithData, Cancel)
				End If
			End If

		End If

		Return ErrorMessage = "" And Not Cancel
	End Function

#End Region

#End Region

#Region "Backup file analysis"

	Private Sub ArchiveFiles(PathsArchive() As String, ByRef Cancel As Boolean, ProgMessageTemplate As String)
		'----------------------------------------------------------------------------'
		'--- shift physical files into workspace recycle bin  (folder correspoing with site folder)
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim i As Integer
		Dim LogMessage As String = ""

		If PathsArchive.Length > 0 Then
			Me.ProgNode.Setup(0, ProgMessageTemplate)
			For i = 0 To PathsArchive.Length - 1
				If Me.ProgNode.Update(i / PathsArchive.Length, "", Cancel) Then Exit For

				'== move the file to the recycle bin (replacing any existing recycled file) and log it
				ArchiveFile(PathsArchive(i), LogMessage)
				Me.Logger.AddEntry(LogMessage, "")

			Next

		End If


	End Sub

	Private Function ArchiveFile(PathArchive As String, Optional ByRef LogMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- shift a specific physical file into workspace recycle bin  (corresponding subfolder structure) 
		'----------------------------------------------------------------------------'

		Dim BoolSuccessArchive As Boolean = False

		Dim strPathNew As String
		Dim strPathSiteFile As String = PathArchive
		LogMessage = ""
		' Only files under the site folder (compared case-insensitively) are archived. Any
		' other path returns False and leaves LogMessage empty.
		If strPathSiteFile.StartsWith(Me.GlobalData.PathFolderSite, StringComparison.CurrentCultureIgnoreCase) Then
			If IO.File.Exists(strPathSiteFile) Then

				'== real file > archive it
				strPathNew = Me.PathFolderRecycleBin _
								& Mid(strPathSiteFile, Me.GlobalData.PathFolderSite.Length + 1)

				Dim BoolOverwrote As Boolean

				' The archive path mirrors the file's site-relative path under the recycle
				' bin. With site folder D:\Site, the file D:\Site\A\b.dev goes to <recycle
				' bin>\A\b.dev.
				If modGlobal.CreateFolderIfNotExists(IO.Path.GetDirectoryName(strPathNew)) Then

					BoolOverwrote = False

					'== physical folder exists / has now been created > check / delete file being archived (overwrite)
					If IO.File.Exists(strPathNew) Then
						' File.Move fails when the target exists, so an earlier archived copy
						' at the same relative path is removed first. If that removal fails,
						' the Move below fails and reports it.
						Try
							IO.File.Delete(strPathNew)
							BoolOverwrote = True
						Catch ex As Exception
						End Try
					End If

					'== go ahead and try to archive the file 
					Try
						IO.File.Move(strPathSiteFile, strPathNew)
						LogMessage = String.Format("Archived{0}[{1}]", CStr(IIf(BoolOverwrote, " (overwrote) ", " ")), strPathSiteFile)
						BoolSuccessArchive = True
						Me.GlobalData.CountArchived += 1
					Catch ex As Exception
						'== real problem - cant overwrite the recycled file!

						LogMessage = String.Format("Failed to archive [{0}]: {1}", strPathSiteFile, ex.Message.Trim(vbNewLine))
					End Try

				Else
					'== could not create folder structure in which site file was located - something very wrong
					LogMessage = String.Format("Failed to archive [{0}]. Could not create folder [{1}]", strPathSiteFile, IO.Path.GetDirectoryName(strPathNew))
				End If

			Else
				'== cant archive a file that does not exist - nothing to see here
				LogMessage = String.Format("Cannot archive missing file [{0}]", strPathSiteFile)
			End If
		End If

		Return BoolSuccessArchive
	End Function

	Private Sub DeleteFiles(PathFiles() As String, ByRef Cancel As Boolean, ProgMessageTemplate As String)
		'----------------------------------------------------------------------------'
		'--- delete physical files
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim i As Integer
		Dim PathCrnt As String

		If PathFiles.Length > 0 Then
			Me.ProgNode.Setup(0, ProgMessageTemplate)
			For i = 0 To PathFiles.Length - 1
				If Me.ProgNode.Update(i / PathFiles.Length, "", Cancel) Then Exit For

				'== delete the file and log it
				PathCrnt = PathFiles(i)
				If IO.File.Exists(PathCrnt) Then
					Try
						IO.File.Delete(PathCrnt)
						Me.Logger.AddEntry($"Deleted [{PathCrnt}]", "")
						Me.GlobalData.CountDeleted += 1
					Catch ex As Exception
						Me.Logger.AddEntry($"Failed to delete [{PathCrnt}]: {ex.Message.Trim(vbNewLine)}", "")
					End Try
				Else
					'== file already deleted / not existent
					Me.Logger.AddEntry($"Cannot delete missing file [{PathCrnt}]", "")
				End If

			Next

		End If


	End Sub

	Private Sub DeleteFolders(PathFolders() As String, ByRef Cancel As Boolean, ProgMessageTemplate As String)
		'----------------------------------------------------------------------------'
		'--- delete physical (empty) folders
		'----------------------------------------------------------------------------'

		If PathFolders.Length > 0 Then
			Me.ProgNode.Setup(0, ProgMessageTemplate)

			'== local declarations
			Dim i As Integer
			Dim PathCrnt As String

			For i = 0 To PathFolders.Length - 1
				If Me.ProgNode.Update(i / PathFolders.Length, "", Cancel) Then Exit For

				'== delete the folder and log it
				PathCrnt = PathFolders(i)
				If IO.Directory.Exists(PathCrnt) Then
					Try
						' Directory.Delete without the recursive flag fails on a non-empty
						' folder. That is why the list must arrive children first.
						IO.Directory.Delete(PathCrnt)
						Me.Logger.AddEntry($"Deleted folder [{PathCrnt}]", "")
						Me.GlobalData.CountDeletedFolders += 1
					Catch ex As Exception
						Me.Logger.AddEntry($"Failed to delete folder [{PathCrnt}]: {ex.Message.Trim(vbNewLine)}", "")
					End Try
				Else
					'== folder already deleted / not existent
					Me.Logger.AddEntry($"Cannot delete missing folder [{PathCrnt}]", "")
				End If

			Next

		End If

	End Sub

#End Region


	''' <summary>CONSTRUCTOR</summary>
	Public Sub New(PathSiteFolder As String, PathWorkspace As String, Optional ProgNode As CProgNode = Nothing)
		'----------------------------------------------------------------------------'
		'--- Sets up the cleaner for the supplied site and workspace folders
		'----------------------------------------------------------------------------'

		'== set global paths
		Me.GlobalData = New StructGlobalData(PathSiteFolder, PathWorkspace)
		Me.ProgNode = ProgNode

	End Sub

	''' <summary>
	''' Creates the workspace, recycle-bin, log and cache folders in that order and stops at the
	''' first one that cannot be created.
	''' </summary>
	Public Function IsReadyForScan(Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Returns boolean flag to indicate whether critical prerequsites are in place to be able to start the sub-folder cleaning process
		'----------------------------------------------------------------------------'

		'== defaults / initialisations
		Dim FoldersRequired() As String = {}
		Dim FoldersFunctions() As String = {}
		ErrorMessage = ""

		If ErrorMessage = "" Then
			If Not IO.Directory.Exists(Me.GlobalData.PathFolderSite) Then
				ErrorMessage = "Site folder not found: " & Me.GlobalData.PathFolderSite
			End If
		End If

		FoldersRequired = {Me.GlobalData.PathFolderWorkspace, Me.PathFolderRecycleBin, Me.PathFolderLog, Me.PathFolderCache}
		FoldersFunctions = {"workspace", "recycle-bin", "log", "cache"}
		Dim i As Integer
		For i = 0 To FoldersRequired.Length - 1
			If ErrorMessage = "" Then
				If Not modGlobal.CreateFolderIfNotExists(FoldersRequired(i)) Then
					ErrorMessage = String.Format("Failed to create {0} folder: {1}", FoldersFunctions(i), FoldersRequired(i))
				End If
			Else
				Exit For
			End If
		Next

		Return ErrorMessage = ""
	End Function

	Public Sub Reset()
		'----------------------------------------------------------------------------'
		'--- Resets globaldats so all arrays are empty
		'----------------------------------------------------------------------------'
		With Me.GlobalData

			'== reset CSite array
			ReDim .SiteFilesDevice(-1)

		End With

	End Sub

	Public Function ScanSiteFolder(Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Runs the site cleaning tasks on the site folder
		'----------------------------------------------------------------------------'

		'== global declarations
		Const Cr As String = vbNewLine
		Const Tab As String = vbTab
		Dim BoolCancelled As Boolean = False
		Dim MsgCacheFailure As String = ""
		Dim i As Integer

		'== local variable declarations (general use)
		Dim PathsSiteFoldersAll() As String = {}
		Dim PathsSiteFoldersNew() As String = {}
		Dim SN_File As String
		Dim FilesProcessed As Integer

		'--- Module level variables
		Dim PathsRecycleDerivedFiles() As String = {}
		Dim PathsDeleteDerivedFiles() As String = {}
		Dim PathsAllFilesDevice() As String = {}
		Dim PathsMisplacedWithData() As String = {}
		Dim PathsMisplacedWithoutData() As String = {}
		Dim PathsInactive() As String = {}
		Dim PathsBakFilesDelete() As String = {}
		Dim PathsBakFilesArchive() As String = {}
		Dim PathsMalformed() As String = {}

		Dim BoolSiteFilesChanged As Boolean
		Dim WorkspaceFolder As String = Me.GlobalData.PathFolderWorkspace

		Dim PathCacheFileDevFiles As String = WorkspaceFolder & "\Cache\DeviceFiles.txt"
		Dim PathCacheFileSiteFolders As String = WorkspaceFolder & "\Cache\SiteFolders.txt"
		Dim PathCacheFileDeleteDerivativesAppliedPaths As String = WorkspaceFolder & "\Cache\AllPathsRecycle.txt"
		Dim PathCacheFileArchiveDerivativesAppliedPaths As String = WorkspaceFolder & "\Cache\AllPathsDelete.txt"
		Dim PathCacheFileDevMisplacedWithDataAppliedPaths As String = WorkspaceFolder & "\Cache\PathsMisplacedWithData.txt"
		Dim PathCacheFileDevMisplacedWithoutDataAppliedPaths As String = WorkspaceFolder & "\Cache\PathsMisplacedWithoutData.txt"
		Dim PathCacheFileDevInactiveAppliedPaths As String = WorkspaceFolder & "\Cache\PathsInactive.txt"
		Dim PathCacheFileEmptyDataFolders As String = WorkspaceFolder & "\Cache\EmptyFolders.txt"
		Dim PathCacheFileArchiveBakFiles As String = WorkspaceFolder & "\Cache\BakFilesArchive.txt"
		Dim PathCacheFileDeleteBakFiles As String = WorkspaceFolder & "\Cache\BakFilesDelete.txt"
		Dim PathCacheFileAbortedDeviceFiles As String = WorkspaceFolder & "\Cache\DevicesMalformed.txt"

		' Order matters: derived files go first, then device objects and malformed, inactive
		' and misplaced device files, then data and calibration relocation and .bak files.
		' Empty folders come last, so folders emptied by the earlier steps are removed in the
		' same run.
		If Me.IsReadyForScan(ErrorMessage) Then
			'== environment is OK to start the cleaning process

			'== log file exists?
			If Me.Logger Is Nothing Then
				Me.Logger = New CLogger(Me.PathFolderLog, "SiteCleaner_{yyyyMMdd_HHmmss}.log")
				Me.Logger.AutoSave = True
			End If

			If Me.ProgNode Is Nothing Then
				Me.ProgNode = New CProgNode
			End If

			'== ready to start...
			Me.Logger.AddEntry("--------- Starting site clean ---------", "")

#Region "Prepare preliminaries..."

			'-- Get list of ALL sub-folders
			If Not BoolCancelled And ErrorMessage = "" Then
				' The folder list is rebuilt whenever the task is approved or no cache loads.
				' Otherwise the cached list is reused even if folders have changed since.
				If Me.TaskMayStart(SiteCleaningTasks.refreshSubFolders, False) OrElse Not LoadCachedPaths(PathsSiteFoldersAll, PathCacheFileSiteFolders) Then
					'== Always rescan all sub-folders as we may have new folders added since last scan
					Me.Logger.AddEntry($"* Building list of all subfolders in site folder: [{Me.GlobalData.PathFolderSite}]...", "")
					Me.ProgNode.Update(0, "Collecting list of all subfolders in site folder: {0}", BoolCancelled)
					PathsSiteFoldersAll = IO.Directory.GetDirectories(Me.GlobalData.PathFolderSite, "*", IO.SearchOption.AllDirectories)

					'== save cache
					If ErrorMessage = "" And Not BoolCancelled Then
						SavePathsToCache(PathCacheFileSiteFolders, PathsSiteFoldersAll, ErrorMessage)
					End If
				Else
					'== loaded cached version of Paths*All array.
					Me.Logger.AddEntry($"* Loaded cached list of all subfolders in site folder...", "")
				End If

				'== insert root folder path as index zero
				InsertElement(PathsSiteFoldersAll, PathSiteFolder, 0)
				' The root was inserted at index zero so derived-file detection also covers
				' it, which is why the count excludes it.
				Me.Logger.AddEntry($"{Tab}found {PathsSiteFoldersAll.Length - 1} subfolders in site folder", "")

			End If

#End Region


#Region "Derivative files"

			'== DERIVED FILES related functionality...

			If TaskMayStart(SiteCleaningTasks.flaggedFilesDerivedDelete, True) OrElse
			   TaskMayStart(SiteCleaningTasks.flaggedFilesDerivedArchive, False) Then

				'== determine list of  filepaths that need to be acted upon and archived / deleted
				If Not BoolCancelled And ErrorMessage = "" Then

					'== check if we should rescan or can simply reuse previous iteration of the scan
					If TaskMayStart(SiteCleaningTasks.flaggedFilesDerivedDetect, False) OrElse
					   (Not LoadCachedPaths(PathsDeleteDerivedFiles, PathCacheFileArchiveDerivativesAppliedPaths) Or
					    Not LoadCachedPaths(PathsRecycleDerivedFiles, PathCacheFileDeleteDerivativesAppliedPaths)) Then
						'== look through all subfolders and detect the derived file duplicates
						Me.Logger.AddEntry($"* Building list of derived files...", "")
						' This rescan runs when detection is approved or either derived-file
						' cache fails to load. Because the condition uses Or rather than
						' OrElse, both cache loads are always attempted.
						Dim PathsDeleteFolder() As String
						Dim PathsRecycleFolder() As String
						For i = 0 To PathsSiteFoldersAll.Length - 1

							'== update status of progress
							If Me.ProgNode.Update(i / PathsSiteFoldersAll.Length, "Detecting derived files (%)...", BoolCancelled) Then
								Exit For
							End If
							If Not IO.Directory.Exists(PathsSiteFoldersAll(i)) Then Continue For

							'== get any derived files in current folder and if any, append to main array
							If Not GetDerivedFiles(PathsSiteFoldersAll(i), PathsDeleteFolder, PathsRecycleFolder, ErrorMessage) Then
								Exit For
							Else
								AppendElements(PathsDeleteDerivedFiles, PathsDeleteFolder)
								AppendElements(PathsRecycleDerivedFiles, PathsRecycleFolder)
							End If
						Next

						'== save path arrays to cache
						If Not BoolCancelled And ErrorMessage = "" Then
							SavePathsToCache(PathCacheFileArchiveDerivativesAppliedPaths, PathsDeleteDerivedFiles, ErrorMessage)
						End If
						If Not BoolCancelled And ErrorMessage = "" Then
							SavePathsToCache(PathCacheFileDeleteDerivativesAppliedPaths, PathsRecycleDerivedFiles, ErrorMessage)
						End If

					Else
						'== Use the cached copy of the paths
						Me.Logger.AddEntry($"* Loaded cached list of derived files...", "")
					End If

				End If

				'== delete / archive identified files
				If Not BoolCancelled And ErrorMessage = "" Then
					Me.Logger.AddEntry($"{Tab}list contains {PathsDeleteDerivedFiles.Length} files flagged for deletion; and {PathsRecycleDerivedFiles.Length} files flagged for archiving", "")

					'== Archive files
					If TaskMayStart(SiteCleaningTasks.flaggedFilesDerivedArchive, False) Then
						ArchiveFiles(PathsRecycleDerivedFiles, BoolCancelled, $"Archiving {PathsRecycleDerivedFiles.Length} derived files (%)...")
					End If

					'== delete files
					If TaskMayStart(SiteCleaningTasks.flaggedFilesDerivedDelete, False) Then
						DeleteFiles(PathsDeleteDerivedFiles, BoolCancelled, $"Deleting {PathsDeleteDerivedFiles.Length} derived duplicate files (%)...")
					End If

				End If

			End If

#End Region

#Region "device-related files..."

			'--- Optionally rebuild the array of device file paths   (~98% of all file objects)
			If Not BoolCancelled And ErrorMessage = "" Then

				'== Establish list of device files in the site as an array: PathsAllFilesDevice
				If Me.TaskMayStart(SiteCleaningTasks.refreshFilesDevice, False) OrElse Not LoadCachedPaths(PathsAllFilesDevice, PathCacheFileDevFiles) Then
					Me.Logger.AddEntry($"* Building list of all device files in site folder: [{Me.GlobalData.PathFolderSite}]...", "")
					Me.ProgNode.Update(0, "Building list of all device files in site folder: {0}", BoolCancelled)
					PathsAllFilesDevice = IO.Directory.GetFiles(Me.GlobalData.PathFolderSite, "*.dev", IO.SearchOption.AllDirectories)

					'== save cache
					If Not BoolCancelled And ErrorMessage = "" Then
						SavePathsToCache(PathCacheFileDevFiles, PathsAllFilesDevice, ErrorMessage)
					End If
				Else
					'== loaded cached version. No need to overwrite.
					Me.Logger.AddEntry($"* Loaded cached list of all device files...", "")
				End If
				Me.Logger.AddEntry($"{Tab}list contains {PathsAllFilesDevice.Length} device file entries", "")

			End If

			'== Create objects for all device files
			If Not BoolCancelled And ErrorMessage = "" Then
				Me.ObjectifyDeviceFilesAndFolders(PathsAllFilesDevice, BoolCancelled, ErrorMessage)
			End If

			'--- Respond to cleaning tasks identifying malformed devices
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.removeMalformed, False) Then
					If GetMalformedDevices(PathsMalformed, BoolCancelled, ErrorMessage) Then

						'== save cache
						If Not BoolCancelled And ErrorMessage = "" Then
							SavePathsToCache(PathCacheFileAbortedDeviceFiles, PathsMalformed, ErrorMessage)
						End If

						If PathsMalformed.Length > 0 And ErrorMessage = "" And Not BoolCancelled Then
							ArchiveFiles(PathsMalformed, BoolCancelled, $"Archiving {PathsMalformed.Length} malformed files (%)...")
						End If
					End If

				End If

			End If

			'== detect misplaced device files (not in right folder structure)
			If Not BoolCancelled And ErrorMessage = "" Then
				' As with the derived files, all three caches are loaded and detection reruns
				' if any of them fails.
				If Me.TaskMayStart(SiteCleaningTasks.flaggedFilesDeviceMisplacedInactiveDetect, False) OrElse
				   (Not LoadCachedPaths(PathsMisplacedWithData, PathCacheFileDevMisplacedWithDataAppliedPaths) Or
				    Not LoadCachedPaths(PathsMisplacedWithoutData, PathCacheFileDevMisplacedWithoutDataAppliedPaths) Or
				    Not LoadCachedPaths(PathsInactive, PathCacheFileDevInactiveAppliedPaths)) Then

					DetectMisplacedAndInactiveDevices(PathsMisplacedWithData, PathsMisplacedWithoutData, PathsInactive, BoolCancelled, ErrorMessage)

					'== save cache
					If ErrorMessage = "" And Not BoolCancelled Then
						SavePathsToCache(PathCacheFileDevMisplacedWithDataAppliedPaths, PathsMisplacedWithData, ErrorMessage)
					End If
					If ErrorMessage = "" And Not BoolCancelled Then
						SavePathsToCache(PathCacheFileDevMisplacedWithoutDataAppliedPaths, PathsMisplacedWithoutData, ErrorMessage)
					End If
					If ErrorMessage = "" And Not BoolCancelled Then
						SavePathsToCache(PathCacheFileDevInactiveAppliedPaths, PathsInactive, ErrorMessage)
					End If
				Else

					'== Use the cached copy of the paths
					Me.Logger.AddEntry($"* Loaded cached list of redundant device files...", "")

				End If

				'== Log results of count derived
				Me.Logger.AddEntry($"{Tab}list contains {PathsMisplacedWithData.Length + PathsMisplacedWithoutData.Length} files marked as misplaced ({PathsMisplacedWithData.Length} with data; {PathsMisplacedWithoutData.Length} without); and {PathsInactive.Length} files marked as inactive", "")

			End If

			'== for the device-related files, archive them if need be
			If Not BoolCancelled And ErrorMessage = "" Then
				'== Archive files
				If Me.TaskMayStart(SiteCleaningTasks.flaggedFilesDeviceInactiveArchive, False) Then
					ArchiveFiles(PathsInactive, BoolCancelled, $"Archiving {PathsInactive.Length} inactive files (%)...")
				End If
			End If
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.flaggedFilesDeviceMisplacedArchive, False) Then
					ArchiveFiles(PathsMisplacedWithoutData, BoolCancelled, $"Archiving {PathsMisplacedWithoutData.Length} misplaced files without data (%)...")
				End If
			End If

			'== relocate files
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.flaggedFilesDeviceMisplacedRelocate, False) Then
					' Device files with data are moved together with their data files.
					' Misplaced ones without data were archived just before.
					Me.RelocateDeviceFilesWithinSameMIRN(PathsMisplacedWithData, BoolCancelled)
				End If
			End If


#End Region


#Region "Relocate data and cal files..."

			'== Relocate data and calibration files
			'== relocate data files
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.relocateMisplacedData, False) Then
					If Me.RelocateMisplacedDataFiles(BoolCancelled, ErrorMessage) Then
					End If
				End If
			End If

			'== relocate cal files
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.relocateMisplacedCalibration, False) Then
					If Me.RelocateMisplacedCalibrationFiles(BoolCancelled, ErrorMessage) Then
					End If
				End If
			End If


#End Region

#Region "Bak files..."

			'== Respond to cleaning tasks regarding '.bak' files
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.removeBakFiles, False) Then
					If GetCategorisedBakFiles(PathsBakFilesDelete, PathsBakFilesArchive, BoolCancelled, ErrorMessage) Then
						'== save caches
						If ErrorMessage = "" Then
							SavePathsToCache(PathCacheFileArchiveBakFiles, PathsBakFilesArchive, ErrorMessage)
						End If
						If ErrorMessage = "" Then
							SavePathsToCache(PathCacheFileDeleteBakFiles, PathsBakFilesDelete, ErrorMessage)
						End If

					End If
					Me.Logger.AddEntry($"{Tab}list contains {PathsBakFilesDelete.Length} .bak files flagged for deletion (duplicates); and {PathsBakFilesArchive.Length} flagged for archiving", "")

					'== DELETE and ARCHIVE these files
					If ErrorMessage = "" And Not BoolCancelled And PathsBakFilesArchive.Length > 0 Then
						ArchiveFiles(PathsBakFilesArchive, BoolCancelled, $"Archiving {PathsBakFilesArchive.Length} '.bak' files (%)...")
					End If
					If ErrorMessage = "" And Not BoolCancelled And PathsBakFilesDelete.Length > 0 Then
						DeleteFiles(PathsBakFilesDelete, BoolCancelled, $"Deleting {PathsBakFilesDelete.Length} duplicate '.bak' files (%)...")
					End If

				End If
			End If

#End Region


#Region "Detect and delete empty folders"

			'== Detect folders that contain no files with the intention of having them removed
			If Not BoolCancelled And ErrorMessage = "" Then
				If Me.TaskMayStart(SiteCleaningTasks.deleteEmptyFolders, False) Then
					Me.Logger.AddEntry("* Building list of empty folders...", "")
					Me.ProgNode.Update(0, "Scanning for empty folders (%)...", False)

					' The folder tree is built fresh at this point rather than taken from the
					' cache, so it reflects every move, archive and deletion made above.
					Dim SiteFolder As New CSiteFolder(Me.GlobalData.PathFolderSite, Nothing, True, Me.ProgNode)
					Dim PathsEmptyFolders() As String = {}
					SiteFolder.GetFoldersWithoutFiles(PathsEmptyFolders, 0)

					'== cache results of empty folder scan
					SavePathsToCache(PathCacheFileEmptyDataFolders, PathsEmptyFolders, "")

					DeleteFolders(PathsEmptyFolders, BoolCancelled, $"Deleting {PathsEmptyFolders.Length} empty folders...")
				End If
			End If

#End Region

			' Raised once after all tasks, and its answer is ignored.
			Me.TaskMayStart(SiteCleaningTasks.noTask, False)

			'== note results
			If ErrorMessage <> "" Then
				Me.Logger.AddEntry($"ERROR: {ErrorMessage}", "")
				Me.ProgNode.Update(0, "ERROR: " & ErrorMessage, False)
			End If

			If BoolCancelled Then
				Me.Logger.AddEntry("--- Cancelled by user ---", "")
				Me.ProgNode.Update(1, "--- Cancelled by user ---", False)
			Else
				Me.ProgNode.Update(1, "Completed site cleaning tasks", False)
			End If

			'== write-out result tallies
			With Me.GlobalData
				Dim lines() As String = {"---- Final tally of file actions performed during this site clean ----"}
				AppendElement(lines, String.Format("- deleted duplicate files: {0}", .CountDeletedDuplicate))
				AppendElement(lines, String.Format("- deleted unnecessary files: {0}", .CountDeleted))
				AppendElement(lines, String.Format("- relocated files: {0}", .CountRelocated))
				AppendElement(lines, String.Format("- archived files: {0}", .CountArchived))
				AppendElement(lines, String.Format("- deleted folders: {0}", .CountDeletedFolders))
				Me.Logger.AddEntry(Join(lines, vbNewLine), "")

				If Me.LinesOfTextUserCheck.Length > 0 Then
					'== save the accammulated user check text to the log file
					Me.Logger.AddEntry("---- User check messages ----" & vbNewLine _
											& Join(Me.LinesOfTextUserCheck, vbNewLine), "")
				End If

			End With

			Me.Logger.AddEntry("--------- End of site clean ---------", "")
		End If

		Return ErrorMessage = ""
	End Function


	''' <summary>Checks if a site cleaning task is required to be started.
	''' </summary>
	Private Function TaskMayStart(Task As SiteCleaningTasks, Optional SuppressUI As Boolean = False) As Boolean
		Dim BoolTaskMayStart As Boolean = False
		' The flag starts False and only a RequestTaskStart handler can set it. With no
		' handler attached no task runs, and steps that fall back to caches use them.
		RaiseEvent RequestTaskStart(Task, BoolTaskMayStart, SuppressUI)
		Return BoolTaskMayStart
	End Function


	''' <summary>
	''' Only files directly in PathFolder are examined. Returns False only when the folder does
	''' not exist.
	''' </summary>
	Public Function GetDerivedFiles(PathFolder As String, ByRef PathsDelete() As String, ByRef PathsRecycle() As String, Optional ByRef ErrorMessage As String = "") As Boolean
		'----------------------------------------------------------------------------'
		'--- Returns dynamic arrays of paths to files that have derived users and dupes
		'--- to be deleted or recycled
		'----------------------------------------------------------------------------'

		'== local declarations
		Dim PathsAllFiles() As String = {}
		Dim SiteFiles() As CSiteFileDerived = {}
		Dim i, k As Integer
		Dim sfA, sfB As CSiteFileDerived
		Dim TextA, TextB As String
		Dim BoolIdentified As Boolean

		'== temp holding location for detected duplicate / derived files
		ReDim PathsDelete(-1)
		ReDim PathsRecycle(-1)
		ErrorMessage = ""

		If IO.Directory.Exists(PathFolder) Then
			PathsAllFiles = IO.Directory.GetFiles(PathFolder)

			'== iterate through files and build a collection of files in the supplied folder
			For i = 0 To PathsAllFiles.Length - 1
				sfA = New CSiteFileDerived(PathsAllFiles(i))
				AppendElement(SiteFiles, sfA)

				'== a few flags can be set up immediately
				If sfA.UserNames <> "" Or sfA.FileTitle = "" Then
					' Any file carrying user names, or with an empty title, is recycled by
					' default. Being flagged for deletion below clears this default.
					sfA.FlagRecycle = True
				End If

			Next

			'== iterate through SiteFiles array and determine which if any of the files should be deleted
			For i = 0 To SiteFiles.Length - 1
				sfA = SiteFiles(i)
				BoolIdentified = False

				If Not sfA.FlagDelete Then
					'== mark for deletion any file whose title starts with one of the delete prefixes
					Dim strFileTitleComparison As String = sfA.FileTitle
					For Each SitePrefix In Me.GlobalData.PrefixesDelete
						' Prefixes come from GlobalData.PrefixesDelete and are compared
						' ignoring case. A prefix match forces deletion and overrides the
						' recycle default.
						If strFileTitleComparison.StartsWith(SitePrefix, StringComparison.CurrentCultureIgnoreCase) Then
							sfA.FlagDelete = True
							sfA.FlagRecycle = False   '/ no point recycling a file that is also being deleted
							Exit For
						End If
					Next
				End If

				'== if file not marked for deletion
				If Not sfA.FlagDelete Then
					'== flag files derived from this original (no user names) file that have the same contents
					If sfA.UserNames = "" Then

						' An unreadable file yields Nothing for Text, and Trim turns that into
						' an empty string for the comparison.
						TextA = Trim(sfA.Text)   '// original orig file contents
						For k = 0 To SiteFiles.Length - 1
							If k <> i Then
								'== if sfB derives from sfA and has same file contents, then sfB can be flagged for deletion
								sfB = SiteFiles(k)
								If Not sfB.FlagDelete Then
									' Only a copy that derives from this original and whose
									' trimmed text matches it is deleted. A derived copy with
									' different content keeps its recycle flag.
									If sfB.DerivedFrom(sfA) Then
										If Trim(sfB.Text) = TextA Then
											sfB.FlagDelete = True   '// file B has same content as orig file A but is derived
											sfB.FlagRecycle = False
										End If
									End If
								End If
								sfB = Nothing

							End If
						Next

					End If
				End If

			Next

			'== iterate again thru the file collection and determine which are to be recycled and which are to be deleted
			For i = 0 To SiteFiles.Length - 1
				With SiteFiles(i)
					' Deletion always clears FlagRecycle, so each file lands in at most one
					' list. A file with neither flag stays in place.
					If .FlagRecycle Then
						'== recycle it
						AppendElement(PathsRecycle, .Path)
					ElseIf .FlagDelete Then
						'== flag file for deletion
						AppendElement(PathsDelete, .Path)
					End If
				End With
			Next

		Else
			ErrorMessage = "Folder not found: " & PathFolder
		End If

		Return ErrorMessage = ""
	End Function


	Public Property PathSiteFolder As String
		Get
			Return Me.GlobalData.PathFolderSite
		End Get
		Set(value As String)
			' A path to a folder that does not exist is silently ignored and the previous
			' value is kept.
			If IO.Directory.Exists(value) Then
				Me.GlobalData.PathFolderSite = value
			End If
		End Set
	End Property

	Public ReadOnly Property PathFolderRecycleBin As String
		Get
			Return Me.GlobalData.PathFolderWorkspace & "\Recycle bin"
		End Get
	End Property

	Public ReadOnly Property PathFolderLog As String
		Get
			Return Me.GlobalData.PathFolderWorkspace & "\Log"
		End Get
	End Property

	Public ReadOnly Property PathFolderCache As String
		Get
			Return Me.GlobalData.PathFolderWorkspace & "\Cache"
		End Get
	End Property

#End Region

	''' <summary>
	''' One device file. Files sharing a serial number are chained as linked-list nodes behind a
	''' single SiteFilesDevice entry.
	''' </summary>
	Public Class CSiteFileDevice
		Inherits CLinkedListNode
		Implements IComparer(Of CSiteFileDevice)

		Private _SerialNumber As String = ""
		Private _Username As String = ""
		Private _FileTitle As String
		Private _PathFolder As String
		Private _Path As String

		Private _FlagMisplaced As Boolean
		Private _FlagWellPlaced As Boolean
		Private _FlagInactive As Boolean
		Private _FlagHasLocalData As Boolean

		Private _FlagFlagsSet As Boolean

		Private _DataFilesAlarm() As String = {}
		Private _DataFilesProfile() As String = {}
		Private _DataFilesEventLog() As String = {}

		Private _DataFilesChecked As Boolean

		Private _IsPathDirty As Boolean

		Private _FileExists As Boolean

		Public Sub New(Path As String, Optional AssumeFileExists As Boolean = False)
			'-------------------
			'--- INITIALISER ---
			'-------------------

			Me._Path = Path
			Me._FileTitle = IO.Path.GetFileNameWithoutExtension(Path)
			Me._PathFolder = IO.Path.GetDirectoryName(Path)
			SiteFolder = Nothing

			' The title must be a serial number with an optional bracketed user part and
			' nothing else. "123 (abc)" gives serial 123 and user abc, while "123 copy" does
			' not match and leaves the serial number empty, which makes the file malformed.
			Dim re As New Text.RegularExpressions.Regex("^\s*(?<sn>[^( ]+)\s*(\((?<user>[^)]*)\))?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
			Dim match = re.Match(Me._FileTitle)
			If match.Success Then
				Me._SerialNumber = match.Groups.Item("sn").Value
				Me._Username = match.Groups.Item("user").Value
			Else
				'BreakPoint!
			End If

			If AssumeFileExists Then
				Me._FileExists = True
			Else
				Me._FileExists = IO.File.Exists(Path)
			End If

			Me._IsPathDirty = False

		End Sub

		Private Sub SetFlags()

			If SiteFolder IsNot Nothing Then
				'== load SN mismatch flags
				If Me._SerialNumber <> "" And SiteFolder.SerialNumber <> "" Then
					' When either serial number is empty, both IsMisplaced and IsWellPlaced
					' stay False, so the file is neither relocated nor counts as well placed.
					Me._FlagMisplaced = StrComp(SiteFolder.SerialNumber, Me._SerialNumber, CompareMethod.Text) <> 0
					Me._FlagWellPlaced = Not Me._FlagMisplaced
				End If

				'== set inactive flag
				Me._FlagInactive = True    '// assume inactive until proven otherwise
				' A device with a known folder is inactive unless one of the four support
				' subfolders contains files. With no folder object it is never inactive.
				Dim BoolFlagHasDataFolder As Boolean = False
				For Each SubFolderName In Split(STR_DEVICE_SUPPORT_FOLDERS, "|")
					If ContainsFiles(_PathFolder & "\" & SubFolderName, True) Then
						'== folder has data
						Me._FlagInactive = False
						Exit For
					End If
				Next
			End If

			Me._FlagFlagsSet = True

		End Sub

		Private Sub CheckDataFiles()
			'----------------------------------------------------------------------------'
			'----------------------------------------------------------------------------'

			If Me._SerialNumber <> "" Then
				' The file search pattern SN*.ext also matches longer serial numbers that
				' share the prefix. The trailing word boundary rejects them: serial 123 keeps
				' "123 a.alm" and drops "1234 a.alm".
				Dim RexLeadingSn As New Text.RegularExpressions.Regex("^" & _SerialNumber & "\b", Text.RegularExpressions.RegexOptions.IgnoreCase)

				'== enumerate alarm files...
				CheckForMatchingFilesIn(_PathFolder & "\Alarms", _SerialNumber & "*.alm", RexLeadingSn, Me._DataFilesAlarm)

				'== Check 'EventLog'...
				CheckForMatchingFilesIn(_PathFolder & "\EventLog", _SerialNumber & "*.log.csv", RexLeadingSn, Me._DataFilesEventLog)

				'== Check 'Profile'  (C0011F04.prf.csv)
				CheckForMatchingFilesIn(_PathFolder & "\Profile", _SerialNumber & "*.prf.csv", RexLeadingSn, Me._DataFilesProfile)

			End If


			Me._DataFilesChecked = True
		End Sub

		Private Sub CheckForMatchingFilesIn(PathFolder As String, searchPattern As String, re As Text.RegularExpressions.Regex, ByRef Paths() As String)

			'== initialise path array
			ReDim Paths(-1)

			If IO.Directory.Exists(PathFolder) Then
				Dim PathsFound() As String = IO.Directory.GetFiles(PathFolder, searchPattern, IO.SearchOption.TopDirectoryOnly)

				For Each PathFile In PathsFound
					Dim AddFile As Boolean = True
					If re IsNot Nothing Then
						AddFile = re.IsMatch(IO.Path.GetFileName(PathFile))
					End If
					If AddFile Then
						AppendElement(Paths, PathFile)
					End If
				Next
			End If
		End Sub

		Private Sub CheckForFilesStartingWith(PathFolder As String, StartsWith As String, ByRef Paths() As String)
			'--------------------------------------------------------------------
			Dim PathsFound() As String
			Dim re As New Text.RegularExpressions.Regex("^" & StartsWith & "\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
			ReDim Paths(-1)

			If IO.Directory.Exists(PathFolder) Then
				PathsFound = IO.Directory.GetFiles(PathFolder, StartsWith & "*.*", IO.SearchOption.TopDirectoryOnly)
				For Each PathFile In PathsFound
					If re.IsMatch(PathFile) Then
						AppendElement(Paths, PathFile)
					End If
				Next
			End If
		End Sub

		Public Sub SetPathDirty()
			Me._IsPathDirty = True
		End Sub

		Public ReadOnly Property FileExists As Boolean
			Get
				' The existence result is cached and refreshed only after SetPathDirty.
				If Me._IsPathDirty Then
					Me._FileExists = IO.File.Exists(Me._Path)
					Me._IsPathDirty = False
				End If
				Return Me._FileExists

			End Get
		End Property

		'== header file information
		Public ReadOnly Property IsInactive As Boolean
			Get
				If Not Me._FlagFlagsSet Then Me.SetFlags()
				Return Me._FlagInactive
			End Get
		End Property

		Public ReadOnly Property IsMisplaced As Boolean
			Get
				If Not Me._FlagFlagsSet Then Me.SetFlags()
				Return Me._FlagMisplaced
			End Get
		End Property

		Public ReadOnly Property IsWellPlaced As Boolean
			Get
				If Not Me._FlagFlagsSet Then Me.SetFlags()
				Return Me._FlagWellPlaced
			End Get
		End Property

		Public ReadOnly Property SerialNumber As String
			Get
				'-------------------------------------
				'--- Getter for SerialNumber readonly property
				'-------------------------------------
				Return Me._SerialNumber

			End Get
		End Property

		Public ReadOnly Property Username As String
			Get
				'-------------------------------------
				'--- Getter for Username readonly property
				'-------------------------------------
				Return Me._Username

			End Get
		End Property

		Public ReadOnly Property Path As String
			Get
				'-------------------------------------
				'--- Getter for Path readonly property
				'-------------------------------------
				Return Me._Path
			End Get
		End Property

		Public ReadOnly Property PathFolder As String
			Get
				'-------------------------------------
				'--- Getter for PathFolder readonly property
				'-------------------------------------
				Return Me._PathFolder
			End Get
		End Property

		''' <summary>
		''' The data files are searched once, on first use of this property or of PathDataFiles.
		''' </summary>
		Public ReadOnly Property HasDataFiles As Boolean
			Get
				If Not Me._DataFilesChecked Then
					'== run check and determine flag
					CheckDataFiles()
				End If
				Return Me._DataFilesProfile.Length > 0 OrElse
						Me._DataFilesEventLog.Length > 0 OrElse
						Me._DataFilesAlarm.Length > 0

			End Get
		End Property

		Public ReadOnly Property PathDataFiles As String()
			Get
				Dim ReturnPaths() As String = {}

				If Not Me._DataFilesChecked Then
					'== run check and pupulate flags
					CheckDataFiles()
				End If

				AppendElements(ReturnPaths, Me._DataFilesProfile)
				AppendElements(ReturnPaths, Me._DataFilesEventLog)
				AppendElements(ReturnPaths, Me._DataFilesAlarm)

				'== assemble paths array and return
				Return ReturnPaths
			End Get
		End Property

		Public SiteFolder As CSiteFolderDevice

#Region "IComparer"

		''' <summary>
		''' Equal serial numbers, compared ignoring case, compare as equal. This is what groups
		''' all files of one device under a single array entry.
		''' </summary>
		Public Function Compare(x As CSiteFileDevice, y As CSiteFileDevice) As Integer Implements IComparer(Of CSiteFileDevice).Compare
			'-------------------------------------
			'--- IComparer implimentation
			'-------------------------------------

			'== sort by SN
			Return StrComp(x.SerialNumber, y.SerialNumber, CompareMethod.Text)
		End Function


#End Region

	End Class


	''' <summary>Enumeration defining valid data file types
	''' </summary>
	Public Enum SiteDataFileType
		Alarm
		EventLog
		Profile
		Unknown
	End Enum

End Class
