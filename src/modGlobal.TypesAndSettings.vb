' Declares the shared enums, structures and delegates for automatic operation, device types and UI
' state, plus helpers for saving settings, remembering a download context, opening registry keys
' by full path and handling key dates. Key-date text flows through ReturnValidKeyDates, which
' parses, de-duplicates and orders it newest first. ValidateKeyDates turns that list back into
' normalised text. ChooseSmartDownloadDate relies on the same newest-first order to pick a date.
' Settings writes are skipped during command-line automatic runs.
Imports Microsoft.Win32

Partial Module modGlobal

    ''' <summary>
    ''' Field name under which the key-date text is stored in SettingsModesTextRecord and read by
    ''' ChooseSmartDownloadDate.
    ''' </summary>
    Public Const FN_KEY_DATES As String = "KEYDATES"

    Enum EnumAutoOperationModeConstants
        Manual
        AutoCommandLine
        AutoScheduler
    End Enum

    Public SettingsModesTextRecord As CTextRecord

    Enum APPMODES
        RELEASED = 0
        INTERNAL = 1
    End Enum

    Public Structure StructAuthenticatedFeatures
        Public Sub New(Dummy As Integer)
            Support84X = False
            AppModeInternal = False
            AllowSerialNumberChange = False
        End Sub
        Public Support84X As Boolean
        Public AppModeInternal As Boolean
        Public AllowSerialNumberChange As Boolean
    End Structure

    Structure ControlState
        Public Control As Control
        Public Enabled As Boolean
        Public Text As String
        Public [Checked] As Boolean
        Public IsCleared As Boolean
        Public ValueInt As Integer
        Public ValueDec As Decimal
    End Structure

    Enum AutoOperationConstants
        PARSE_COMMAND_LINE
        PARSE_CONNECT_TEXT_RECORD
        CONNECTION_START
        CONNECTION_TIMED_OUT
        CONNECTION_FAILED
        CONNECTION_DISCONNECT
        CONNECTION_DISCONNECTED
        CONNECTION_CANCELLED
        CONNECTION_ABORTED_BY_WATCHDOG
        DOWNLOAD_SCHEDULE_START
        DOWNLOAD_START_PROFILE
        DOWNLOAD_START_EVENT
        DOWNLOAD_COMPLETED
        DOWNLOAD_COMPLETED_WITH_CRC_ERROR
        DOWNLOAD_INTERRUPTED
        DOWNLOAD_NO_DATA
        DOWNLOAD_INSUFFICIENT_DATA
        DOWNLOAD_NO_DATA_FAIL
        DOWNLOAD_FAILED
        DOWNLOAD_CANCELLED
        DOWNLOAD_REQUIRES_PASSWORD
        DOWNLOAD_ACCESS_DENIED
        DOWNLOAD_RESTRICTED_PRIVILEGES
        FAILED_TO_AUTHENTICATE
        PASSWORD_INVALID
        TIME_SYNC_FAILED
        APPLICATION_EXIT
    End Enum

    Enum EnumAutoOperationControlStates
        NotReady
        ReadyToStart
        Completed
    End Enum

    Public Structure StructAutoOperationData
        Public Operation As AutoOperationConstants
        Public ExitCode As Integer
    End Structure

    Public Structure StructAutoOperationControlVariables
        Public ScheduleDownloads As EnumAutoOperationControlStates
    End Structure

    Enum EnumGasMeterDeviceTypeConstants
        Unknown
        VDS3000
        Inline846
        Inline845
    End Enum

    Structure StructControlToPopulateData
        Public Control As Object
        Public TextValueProvider As CTextValueProvider
        Public PrevText As String
        Public Processed As Boolean
    End Structure

    Private Structure StructDeviceSerialItemData
        Public ControlObject As Object
        Public StartColor As Color
        Public EndColor As Color
        Public MaxCountFrames As Integer
        Public CountFrame As Integer
        Public Pulsate As Boolean
    End Structure

    ''' <summary>
    ''' Values match the Win32 ShowWindow nCmdShow constants, so they can be passed straight to that
    ''' API.
    ''' </summary>
    Enum ShowWindowEnum
        Hide = 0
        ShowNormal = 1
        ShowMinimized = 2
        ShowMaximized = 3
        ''' <summary>
        ''' Maximize shares value 3 with ShowMaximized, so converting 3 back to a name may give
        ''' either one.
        ''' </summary>
        Maximize = 3
        ShowNormalNoActivate = 4
        Show = 5
        Minimize = 6
        ShowMinNoActivate = 7
        ShowNoActivate = 8
        Restore = 9
        ShowDefault = 10
        ForceMinimized = 11
    End Enum

    ''' <summary>
    ''' Forms a tree: each node's Pages array holds child nodes of the same class.
    ''' </summary>
    Public Class ClassNavMapPageData
        Public Key As String
        Public tabControl As TabControl
        Public Pages() As ClassNavMapPageData
    End Class

    Public Delegate Function FuncTextProvider() As String

    Public Structure StructStatusTextProviderData
        Public Key As String
        Public Pattern As String
        Public TextProvider As FuncTextProvider
        Public Deleted As Boolean
    End Structure

    Public Delegate Sub SubAppendListViewItem(ListView As ListView, TextRecord As CTextRecord)

    Public Interface ITextValueProvider
        ''' <summary>
        ''' Success is reported by the Boolean return; the text, and optionally the persist flag and
        ''' colour, come back through the ByRef parameters.
        ''' </summary>
        Function GetTextForTextValueProvider(Index As Integer, ByRef ReturnedText As String, Optional ByRef ReturnedPersistUpdate As Boolean = False, Optional ByRef ReturnedColor As Color = Nothing) As Boolean
    End Interface

    Public Sub SaveSettingsToFile()
        ' In command-line automatic mode nothing is written, so settings changed during such a run
        ' stay in memory only.
        If ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine Then Exit Sub
        SettingsTextRecords.SaveFile(PathSettings, False)
    End Sub


    ''' <summary>
    ''' Keeps the first non-negative context passed in and persists it once; later non-negative
    ''' values are ignored and the stored one is returned. A negative argument resets the cache
    ''' without saving. Example: calls with 2, then 5, then -1, then 7 return 2, 2, -1, 7.
    ''' </summary>
    Public Function ManageDownloadContextPreference(Context As Integer) As Integer
        ' Static, so the value lasts across calls; -1 means no context chosen yet.
        Static intContext As Integer = -1

        If Context < 0 Or intContext < 0 Then
            intContext = Context
            If Context > -1 Then
                SettingsUserPrefs.SetValue(FN_FIRST_DOWNLOAD_CONTEXT, CStr(Context), "")
                SaveSettingsToFile()
            End If
        End If
        Return intContext
    End Function

    ''' <summary>
    ''' The hive is chosen by the name's prefix, and an unmatched prefix falls back to CurrentUser.
    ''' Example: "HKEY_LOCAL_MACHINE\SOFTWARE\X" opens subkey "SOFTWARE\X" under LocalMachine.
    ''' </summary>
    Public Function GetRegistryKey(ByVal keyName As String, ByRef regKey As RegistryKey, ByVal writable As Boolean) As Boolean
        Dim baseKey As RegistryHive = RegistryHive.CurrentUser

        If keyName.StartsWith("HKEY_CLASSES_ROOT") Then
            baseKey = RegistryHive.ClassesRoot
        ElseIf keyName.StartsWith("HKEY_CURRENT_USER") Then
            baseKey = RegistryHive.CurrentUser
        ElseIf keyName.StartsWith("HKEY_LOCAL_MACHINE") Then
            baseKey = RegistryHive.LocalMachine
        ElseIf keyName.StartsWith("HKEY_USERS") Then
            baseKey = RegistryHive.Users
        ElseIf keyName.StartsWith("HKEY_CURRENT_CONFIG") Then
            baseKey = RegistryHive.CurrentConfig
        ElseIf keyName.StartsWith("HKEY_DYN_DATA") Then
            baseKey = RegistryHive.DynData
        ElseIf keyName.StartsWith("HKEY_PERFORMANCE_DATA") Then
            baseKey = RegistryHive.PerformanceData
        ElseIf keyName.StartsWith("HKEY_DYN_DATA") Then
            baseKey = RegistryHive.DynData
        End If

        ' Everything up to the first backslash is always dropped as the hive name. With no
        ' backslash, IndexOf gives -1, so the whole name becomes the subkey.
        Dim subKeyName As String = keyName.Substring((keyName.IndexOf("\") + 1))
        regKey = RegistryKey.OpenBaseKey(baseKey, RegistryView.Default)
        ' OpenSubKey yields Nothing when the subkey is missing or cannot be opened, which makes
        ' the function return False.
        If regKey IsNot Nothing Then regKey = regKey.OpenSubKey(subKeyName, writable)

        Return (regKey IsNot Nothing)
    End Function

    ''' <summary>
    ''' Only the CR-LF pair, comma and semicolon separate entries. Each piece is parsed with CDate,
    ''' which follows the current culture, and unparsable pieces are silently skipped. Example:
    ''' "1-Mar-24;5-Jan-24,1-Mar-24,foo" gives 1-Mar-24 then 5-Jan-24.
    ''' </summary>
    Public Function ReturnValidKeyDates(ByVal TextKeyDates As String) As List(Of Date)

        Dim arrTextKeyDates() As String = TextKeyDates.Split(New String() {vbCrLf, ",", ";"}, StringSplitOptions.RemoveEmptyEntries)
        Dim NewKeyDates As New List(Of Date)
        Dim Ctr As Integer

        For Ctr = 0 To arrTextKeyDates.Length - 1
            Try
                Dim KeyDate As Date = CDate(arrTextKeyDates(Ctr))
                If Not NewKeyDates.Contains(KeyDate) Then NewKeyDates.Add(KeyDate)
            Catch ex As Exception
                'Invalid entries
            End Try
        Next

        If NewKeyDates.Count > 0 Then
            ' Sort followed by Reverse leaves the dates newest first, which
            ' ChooseSmartDownloadDate depends on.
            NewKeyDates.Sort()
            NewKeyDates.Reverse()
        End If

        Return NewKeyDates

    End Function

    ''' <summary>
    ''' Returns "" when no entry parses. Example: "5-Jan-24;1-Mar-24" becomes "1-Mar-24, 5-Jan-24".
    ''' </summary>
    Public Function ValidateKeyDates(ByVal KeyDates As String) As String

        Dim NewKeyDates As String = ""
        Dim InputKeyDates As List(Of Date) = ReturnValidKeyDates(KeyDates)

        If InputKeyDates.Count > 0 Then

            Dim Ctr As Integer
            Dim EnteredKeyDate As String
            For Ctr = 0 To InputKeyDates.Count - 1
                ' Month abbreviations come from the current culture.
                EnteredKeyDate = Format(InputKeyDates(Ctr), "d-MMM-yy")
                If Ctr = 0 Then
                    NewKeyDates = EnteredKeyDate
                Else
                    NewKeyDates &= ", " & EnteredKeyDate
                End If
            Next

        End If

        Return NewKeyDates

    End Function

    ''' <summary>
    ''' Since the list is newest first, the first date strictly earlier than LastDownloadDate is the
    ''' latest key date before it. With key dates 1-Mar and 5-Jan and a last download of 10-Feb,
    ''' this returns 5-Jan. An equal date does not qualify, and with no earlier date
    ''' LastDownloadDate comes back unchanged.
    ''' </summary>
    Public Function ChooseSmartDownloadDate(ByVal LastDownloadDate As Date) As Date

        ' SettingsModesTextRecord must be assigned before this is called.
        Dim InputKeyDates() As Date = ReturnValidKeyDates(SettingsModesTextRecord.Value(FN_KEY_DATES, "")).ToArray
        Dim Ctr As Integer

        For Ctr = 0 To InputKeyDates.Length - 1
            If InputKeyDates(Ctr) < LastDownloadDate Then
                Return InputKeyDates(Ctr)
            End If
        Next

        Return (LastDownloadDate)

    End Function

End Module
