' Builds site files for devices listed in a tab-separated file, where each line gives a serial
' number, host name and password. The list can be filtered against serial numbers taken from .PRO
' file names under an exclusion folder. GenerateFiles checks the input paths, parses and filters
' the devices into DeviceDatas, and asks the user to confirm unless SuppressUI is set. It then
' writes a folder for each device containing .dev and config.dat files, plus SiteInfo.dat for
' target versions below 1.9. Each device whose writes all succeeded gets a record in
' ScheduleDevices.dat, and fields in every record are separated by Chr(1).
Imports System.IO

Public Class CSiteFileGenerator
    ' ===================================================================================
    ' INPUT PARAMETERS
    Public PathDevicesList As String = ""
    Public PathFolderAppData As String = ""
    Public PathFolderExcludeDevices As String = ""
    Public ComModem As String = "COM90"
    Public GroupID As String = "1"
    Public DateProfile As Date = Date.Today
    Public TargetVersion As Double

    Public Enum EnumFilterSerialNumbers
        includeAllSerialNumbers
        excludeDownloadedSerialNumbers
        onlyIncludeDownloadedSerialNumbers
    End Enum

    ''' <summary>
    ''' The filter applies only when PathFolderExcludeDevices names an existing folder; otherwise no
    ''' serial number counts as downloaded, and onlyIncludeDownloadedSerialNumbers then excludes
    ''' every device.
    ''' </summary>
    Public FilterSerialNumbers As EnumFilterSerialNumbers = EnumFilterSerialNumbers.includeAllSerialNumbers

    ' OUTPUT DATA
    Private txtMessages As TextBox
    Public DeviceDatas() As StructGenDeviceData = {}
    ''' <summary>
    ''' Counts the devices the filter skipped in the latest GenerateFiles call; it is reset at the
    ''' start of that call.
    ''' </summary>
    Public CountDevicesExcluded As Integer = 0

    ' COLOURS USED TO OUTPUT
    Public COLOR_OK As Color = Color.DarkGreen
    Public COLOR_WARNING As Color = Color.DarkOrange
    Public COLOR_ERROR As Color = Color.Red
    Public COLOR_PROGRESS As Color = Color.Blue

    ' A SIMPLE STRUCTURE TO REPRESENT DEVICE DATA
    Structure StructGenDeviceData
        Public SerialNumber As String
        Public Password As String
        Public HostName As String
        Public DeviceType As String
        Public Sub New(ByVal SerialNumber As String, ByVal HostName As String, ByVal Password As String)
            Me.SerialNumber = SerialNumber
            Me.HostName = HostName
            Me.Password = Password
            Me.DeviceType = ReturnDerivedDeviceTypeFromSerial(SerialNumber)
            If Me.DeviceType = "" Then Me.DeviceType = "845"
        End Sub
    End Structure
    ''' <summary>
    ''' Returns True only when no error occurred. Warnings gathered in WarningMessages do not count
    ''' as errors, but cancelling the confirmation sets ErrorMessage. Passing a TextBox turns on
    ''' progress and warning output; without one those messages are dropped.
    ''' </summary>
    Function GenerateFiles(Optional ByRef ErrorMessage As String = "", Optional ByRef WarningMessages As String() = Nothing, Optional ByVal SuppressUI As Boolean = False, Optional ByRef txtMessages As TextBox = Nothing) As Boolean
        Dim i As Integer
        Dim Line As String
        Dim SplitLine As String()
        ' Written into config.dat as day, month, year; "/" in a .NET format string stands for the
        ' current culture's date separator.
        Dim DateProfile_String As String = Format(DateProfile, "dd/MM/yyyy")

        WarningMessages = {}

        ErrorMessage = ""

        ' Generate device site files
        Dim DeviceFolder As String
        Dim DeviceFIle As String
        Dim SerialNumber As String
        Dim ID As String
        Dim HostName As String
        Dim Password As String
        Dim SN_idx As Integer
        Dim SiteFolder As String = ""
        Dim TextRecord As New CTextRecord
        Dim ScheduleDevicesFileRecords As String() = {}
        Dim AlreadyDownloadedSerialNumbers As String() = {}

        ' Retrieve serial numbers pertaining to devices that have already been downloaded (and so might need to be excluded) ...
        CountDevicesExcluded = 0
        ' Replaces any earlier TextBox, so OutputMessage writes only to the one passed in this
        ' call.
        Me.txtMessages = txtMessages

        If System.IO.Directory.Exists(PathFolderAppData) Then
            If System.IO.File.Exists(PathDevicesList) Then

                If FilterSerialNumbers <> EnumFilterSerialNumbers.includeAllSerialNumbers Then
                    If PathFolderExcludeDevices <> "" Then
                        If System.IO.Directory.Exists(PathFolderExcludeDevices) Then

                            ' The name of each .PRO file, without its extension and at any folder
                            ' depth, is taken as a downloaded serial number; Array.IndexOf later
                            ' matches these exactly and case-sensitively.
                            For Each FileName As String In System.IO.Directory.GetFiles(PathFolderExcludeDevices, "*.PRO", IO.SearchOption.AllDirectories)
                                AppendElement(AlreadyDownloadedSerialNumbers, System.IO.Path.GetFileNameWithoutExtension(FileName))
                            Next
                        End If
                    End If
                End If
                SiteFolder = PathFolderAppData & "\Sites"

                If CreateFolderIfNotExists(SiteFolder, False, False) Then
                    Dim Lines As String() = File.ReadAllLines(PathDevicesList)
                    For i = 0 To Lines.Length - 1
                        Line = Trim(Lines(i))
                        If Line <> "" Then
                            SplitLine = Split(Line, vbTab)
                            ' Lines with fewer than three tab-separated fields are skipped without
                            ' a warning, and fields after the third are ignored.
                            If SplitLine.Length >= 3 Then
                                SerialNumber = SplitLine(0)
                                HostName = SplitLine(1)
                                Password = SplitLine(2)

                                Dim IncludeDevice As Boolean = True
                                ' AndAlso skips the search when there is nothing to match against.
                                Dim IsDownloadedAlreadyBool As Boolean = AlreadyDownloadedSerialNumbers.Length > 0 AndAlso Array.IndexOf(AlreadyDownloadedSerialNumbers, SerialNumber) > -1

                                If FilterSerialNumbers = EnumFilterSerialNumbers.onlyIncludeDownloadedSerialNumbers Then
                                    IncludeDevice = IsDownloadedAlreadyBool
                                ElseIf FilterSerialNumbers = EnumFilterSerialNumbers.excludeDownloadedSerialNumbers Then
                                    IncludeDevice = Not IsDownloadedAlreadyBool

                                End If

                                If SerialNumber <> "" And IncludeDevice Then
                                    ' InStr is 1-based, so Left(HostName, SN_idx + 3) keeps
                                    ' everything up to and including ".org": "abc.org:80" gives
                                    ' SN_idx 4, keeps 7 characters and yields "abc.org". A host
                                    ' name without ".org" produces a warning and the device is
                                    ' dropped.
                                    SN_idx = InStr(HostName, ".org")
                                    If SN_idx > 0 Then
                                        HostName = Left(HostName, SN_idx + 3)
                                        AppendElement(DeviceDatas, New StructGenDeviceData(SerialNumber, HostName, Password))

                                    Else
                                        AppendElement(WarningMessages, "Invalid host name: " & HostName & " for device " & SerialNumber)
                                    End If
                                Else
                                    ' A device rejected by the filter is counted even if its
                                    ' serial number is empty; only included lines with an empty
                                    ' serial number produce a warning, which gives a 1-based line
                                    ' number.
                                    If Not IncludeDevice Then
                                        CountDevicesExcluded += 1
                                    Else
                                        AppendElement(WarningMessages, "Ignored entry on line " & i + 1)
                                    End If
                                End If
                            End If
                        End If

                        If ErrorMessage <> "" Then Exit For
                    Next

                Else
                    ErrorMessage = "Failed to create AutoGen sub-folder"
                End If

            Else
                ErrorMessage = "Devices file Not found: " & PathDevicesList
            End If
        Else
            ErrorMessage = "Could not find folder: " & PathFolderAppData
        End If

        ' Give this one last chance to cancel
        If ErrorMessage = "" And Not SuppressUI Then
            Dim MessageText As String = ""
            If CountDevicesExcluded > 0 Then MessageText &= "Excluding " & CountDevicesExcluded & " devices that have already been downloaded" & vbCrLf & vbCrLf
            If WarningMessages.Length > 0 Then MessageText &= Join(WarningMessages, vbCrLf)

            If MessageText <> "" Then OutputMessage(MessageText, COLOR_WARNING)
            If AppMsgBox("Are you sure you want to generate site files for " & DeviceDatas.Length & " devices?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                ErrorMessage = "Operation cancelled by user"
            End If
        End If

        ' Construct site files
        Dim FileContents As String
        Dim DeviceFolderCreatedOK As Boolean
        Dim FileCreatedOK As Boolean
        Dim ScheduleDevice As String

        If ErrorMessage = "" Then

            DeviceFolder = ""
            DeviceFIle = ""
            DeviceFolderCreatedOK = False

            ' With no devices nothing is written, not even ScheduleDevices.dat, and the call still
            ' returns True.
            If DeviceDatas.Length > 0 Then

                For i = 0 To DeviceDatas.Length - 1
                    FileCreatedOK = False

                    With DeviceDatas(i)
                        ' Each device gets its own folder under Sites, named SN followed by the
                        ' serial number; File.WriteAllText replaces any file of the same name
                        ' inside it.
                        DeviceFolder = SiteFolder & "\SN" & DeviceDatas(i).SerialNumber

                        If CreateFolderIfNotExists(DeviceFolder, False, False) Then
                            DeviceFIle = DeviceFolder & "\" & DeviceDatas(i).SerialNumber & ".dev"

                            Try
                                FileContents = "|DEVTYPE:" & .DeviceType & "|SN:" & .SerialNumber & "|"
                                ' Fields are built with "|" and turned into Chr(1) separators just
                                ' before writing; the same replacement applies to any "|" inside a
                                ' value.
                                File.WriteAllText(DeviceFIle, Replace(FileContents, "|", Chr(1)), AscEncoding)
                            Catch ex As Exception
                                AppendElement(WarningMessages, "Failed to create device file: " & DeviceFIle)
                                ' The flag is set to True on any write failure. That keeps this
                                ' device out of ScheduleDevices.dat, and the loop continues with
                                ' the next device.
                                FileCreatedOK = True
                            End Try

                            DeviceFIle = DeviceFolder & "\config.dat"
                            Try
                                ' Below version 1.9 the config names the modem port and gives the
                                ' host as the modem number on channel 3; from 1.9 on it uses
                                ' channel 4, with the host as the network host on port 10000 and
                                ' no modem fields.
                                If TargetVersion < 1.9 Then
                                    FileContents = "|COMMOD:" & ComModem & "|MODEMNUM:" & .HostName & "|COMCHN:3|PWD:" & .Password & "|DATEPROFILE:" & DateProfile_String & "|PROFINT:-2|"
                                    File.WriteAllText(DeviceFIle, Replace(FileContents, "|", Chr(1)), AscEncoding)
                                Else
                                    FileContents = "|COMCHN:4|PWD:" & .Password & "|DATEPROFILE:" & DateProfile_String & "|PROFINT:-2|NETHOST:" & .HostName & "|NETPORT:10000|"
                                    File.WriteAllText(DeviceFIle, Replace(FileContents, "|", Chr(1)), AscEncoding)
                                End If
                            Catch ex As Exception
                                AppendElement(WarningMessages, "Failed to create device config file: " & DeviceFIle)
                                FileCreatedOK = True
                            End Try

                            ' SiteInfo.dat is created empty, and only for targets below 1.9.
                            If TargetVersion < 1.9 Then
                                DeviceFIle = DeviceFolder & "\SiteInfo.dat"
                                Try
                                    File.WriteAllText(DeviceFIle, "", AscEncoding)
                                Catch ex As Exception
                                    AppendElement(WarningMessages, "Failed to create sitefile: " & DeviceFIle)
                                    FileCreatedOK = True
                                End Try
                            End If

                            If Not FileCreatedOK Then
                                ' Every scheduled device gets the same GroupID.
                                ScheduleDevice = Replace("|SN:" & .SerialNumber & "|E:0|GID:" & GroupID & "|", "|", Chr(1))
                                AppendElement(ScheduleDevicesFileRecords, ScheduleDevice)
                            End If
                        Else
                            AppendElement(WarningMessages, "Failed to create device folder: " & DeviceFolder)

                        End If
                    End With

                    ' Progress is shown after each device, whether or not its files were written.
                    OutputMessage("Generating site files (" & i + 1 & " of " & DeviceDatas.Length & ")...", COLOR_PROGRESS)
                Next i

                ' Finally, create the ScheduleDevices.dat file
                Dim ScheduleDevicesFIle As String = PathFolderAppData & "\ScheduleDevices.dat"
                Try
                    ' WriteAllLines puts one record on each line and replaces any existing file; a
                    ' failure here is the only write error that makes the method return False.
                    File.WriteAllLines(ScheduleDevicesFIle, ScheduleDevicesFileRecords)
                Catch ex As Exception
                    ErrorMessage = "Failed to generate ScheduleDevices.dat file: " & PathFolderAppData
                End Try

            End If
        End If

        ' Return true when everything completed without error
        Return ErrorMessage = ""
    End Function

    ''' <summary>
    ''' Does nothing unless a TextBox was passed to GenerateFiles; DoEvents lets the new text
    ''' repaint while the loop is running.
    ''' </summary>
    Sub OutputMessage(ByVal Message As String, ByVal Color As Color)
        If txtMessages IsNot Nothing Then
            txtMessages.Text = Message
            txtMessages.ForeColor = Color
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

End Class
