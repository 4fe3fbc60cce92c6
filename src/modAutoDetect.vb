Imports System.Threading
Imports System.IO.Ports

Module modAutoDetect
  ''' <summary>
  ''' Probes serial ports for a radio adapter by sending a command and looking for a known banner
  ''' in the reply. Ports where one is found are saved to settings and probed again on later
  ''' start-ups.
  ''' </summary>
  Public Class ClassZigbeePortDetector

    Private Const STR_ZIGBEE_DEVICE_DETECTED As String = "Device found"
    Private Const STR_ZIGBEE_DEVICE_DETECTING_SUFFIX As String = "..."
    ''' <summary>
    ''' A state that starts with this prefix is still awaiting a reply. The wait loop in
    ''' DetectZigbeePorts keeps waiting while any state starts with it.
    ''' </summary>
    Private Const STR_STATE_WAIT_PREFIX As String = "*"

    ''' <summary>
    ''' Default in seconds for both the overall wait and the per-port first-reply wait.
    ''' </summary>
    Private Const TIMEOUT_DETECTION As Single = 1 'Seconds

    'Shared variables used by the threading system
    Private SharedParam_PortName As String = ""
    ''' <summary>
    ''' Set back to -1 by a worker thread once it has copied the index. The launcher waits for
    ''' that before reusing the shared parameters.
    ''' </summary>
    Private SharedParam_Index As Integer = -1
    Private SharedParam_TimeoutDetection As Single
    Private Shared_States() As String = New String() {} 'Will be filled with device state text
    Private Shared_ThreadCount As Integer = 0

    'Variables
    Private _IsDetecting As Boolean = False
    Private _DetectedZigbeePortNames() As String = New String() {}
    Private _RecentlyUpdated As Boolean = False

    Public ReadOnly Property PortNames() As String()
      Get
        Return _DetectedZigbeePortNames
      End Get
    End Property

    Public ReadOnly Property IsDetecting() As Boolean
      Get
        Return _IsDetecting
      End Get
    End Property

    ''' <summary>
    ''' Reading clears the flag, so only the first reader after a finished detection sees True.
    ''' </summary>
    Public ReadOnly Property RecentlyUpdated() As Boolean
      Get
        Dim result As Boolean = _RecentlyUpdated
        _RecentlyUpdated = False
        Return result
      End Get
    End Property

    Public Sub Refresh(Optional Asynchronously As Boolean = True, _
                        Optional ByVal TimeoutDetection As Single = TIMEOUT_DETECTION)
      'Checks for zigbee devices. This can take some time
      If modGlobal.ModeAutomaticOperation = modGlobal.EnumAutoOperationModeConstants.AutoCommandLine Or _
      boolCommandLineArgumentsProvided Then Exit Sub
      ' Only one detection runs at a time; a second call returns at once.
      If _IsDetecting Then Exit Sub
      _IsDetecting = True
      SharedParam_TimeoutDetection = TimeoutDetection
      If Asynchronously Then
        '... on different thread
        Dim DetectionThread As Thread
        Try
          DetectionThread = CreateThread(AddressOf DetectZigbeePorts_Thread)
          DetectionThread.Start()
        Catch ex As Exception
          modGlobal.AppMsgBox("Failed to start zigbee detection: " & ex.Message, MsgBoxStyle.Critical, "")
          Exit Sub
        End Try
      Else
        '... on same thread
        DetectZigbeePorts_Thread()
      End If
    End Sub

    Public Function DetectOnPort(ByVal PortName As String) As Boolean
      'Detection for a specific port
      Dim Dummy() As String = New String() {""}
      Dim Waited As Long = 0
      If Not _IsDetecting Then
        _IsDetecting = True
        DetectZigbeePort(PortName, 0, Dummy)
        _IsDetecting = False
        Return (Dummy(0) = STR_ZIGBEE_DEVICE_DETECTED)
      Else
        ' Another detection is running: wait up to 2 s for it, then look the port up in its
        ' result list by its upper-case name.
        While _IsDetecting AndAlso Not modGlobal.TimeoutExpired(Waited, 2.0) : Thread.Sleep(10) : End While
        Return Array.IndexOf(_DetectedZigbeePortNames, UCase(PortName)) > -1
      End If
    End Function

    Private Sub DetectZigbeePort(ByVal PortName As String, ByVal IndexState As Integer, ByRef States() As String)
      Dim NewData As String
      Dim OverallReadData As String = ""
      Dim obj As SerialPort = Nothing
      Dim ListenWatch As New Stopwatch
      Dim ReadAttempts As Long = 0
      Dim ErrorMessage As String = ""
      Dim TimeoutDetectionDevice As Single = TIMEOUT_DETECTION
      ' With the default of 1 s, the first reply may take up to 1 s. After each chunk of data,
      ' 0.5 s of silence ends the read.
      Dim TimeoutReading As Single = TimeoutDetectionDevice / 2
      Dim LastReadWatch As Long = 0
      Dim WaitAfterReadingFor As Single = TimeoutDetectionDevice
      ' Reading stops after 4096 characters even if the banner never appeared.
      Dim BufferSize As Integer = 4096
      Dim DetectedValidData As Boolean = False
      Dim PreviousState As String = ""

      'Create the port object
      SyncLock States(IndexState)
        PreviousState = States(IndexState)
        States(IndexState) = PreviousState & "Creating object for port " & PortName & STR_ZIGBEE_DEVICE_DETECTING_SUFFIX
      End SyncLock
      ' 115200 baud, 8 data bits, no parity, one stop bit.
      Try : obj = New SerialPort(PortName, 115200, Parity.None, 8, StopBits.One) : Catch ex As Exception : ErrorMessage = ex.Message : End Try

      'Open the port
      If ErrorMessage = "" Then
        SyncLock States(IndexState)
          States(IndexState) = PreviousState & "Opening port " & PortName & STR_ZIGBEE_DEVICE_DETECTING_SUFFIX
        End SyncLock
        Try : obj.Open() : obj.RtsEnable() = True : Catch ex As Exception : ErrorMessage = ex.Message : End Try
      End If

      If ErrorMessage = "" Then
        'Send a command. This is the +DVRR command because the latest version of the zigbee feeds back a waiting
        '  message in association with this.
        SyncLock States(IndexState)
          States(IndexState) = PreviousState & "Sending command via port " & PortName & STR_ZIGBEE_DEVICE_DETECTING_SUFFIX
        End SyncLock
        Try : obj.Write("+DVRR" & vbCrLf) : Catch ex As Exception : ErrorMessage = ex.Message : End Try

        'Read all data: watch LastReadWatch. This is either 
        '  - The timeout for the reading, which might typically be short as we might be checking all ports except primary
        '  - The timeout for no data being read or the exit of the 'listen' function, which will wait for more data
        '  - ...but only WaitAfterReadingFor is a specified timeout for the detection i.e. we can always wait longer for the detection to complete
        If ErrorMessage = "" Then
          SyncLock States(IndexState)
            States(IndexState) = PreviousState & "Awaiting response on port " & PortName & STR_ZIGBEE_DEVICE_DETECTING_SUFFIX
          End SyncLock
          While Not modGlobal.TimeoutExpired(LastReadWatch, WaitAfterReadingFor) And (OverAllReadData.Length < BufferSize)
            'Use readexisting to read if there is data
            ReadAttempts += 1
            ' Mono's ReadExisting waits for data when none has arrived
            If obj.BytesToRead > 0 Then NewData = obj.ReadExisting() Else NewData = ""
            If NewData <> "" Then
              'Point at which we had a new reading: recalculate if we can stop waiting after this, and restart the read watch
              LastReadWatch = 0
              WaitAfterReadingFor = TimeoutReading
              OverallReadData &= NewData 'Append the new data
              ' The banner text identifies the adapter; stop reading as soon as it appears.
              If OverallReadData.Contains("www.flexipanel.com") Then
                DetectedValidData = True
                Exit While
              End If
            End If
          End While
        End If
      End If

      'Close the port
      Try : obj.Close() : Catch ex As Exception : ErrorMessage = ex.Message : End Try

      'Set state
      SyncLock States(IndexState)
        ' The final state drops PreviousState, so this port no longer counts as waiting.
        If ErrorMessage <> "" Then
          'Failed
          States(IndexState) = "Failed to detect device on port " & PortName & ": " & ErrorMessage
        Else
          'Succeeded - analyse the text for the zigbee response
          States(IndexState) = IIf(DetectedValidData, STR_ZIGBEE_DEVICE_DETECTED, "Device not found")
        End If
      End SyncLock
    End Sub

    ''' <summary>
    ''' Copies the shared port name and index before setting SharedParam_Index to -1. After that
    ''' the launcher may overwrite both for the next port.
    ''' </summary>
    Private Sub DetectZigbeePort_Thread()
      'Thread procedure, uses shared variables to realise a thread-safe call
      Dim PortName As String = SharedParam_PortName
      Dim Index As Integer = SharedParam_Index

      'Indicate this thread is being created
      Shared_ThreadCount += 1
      SharedParam_Index = -1

      'Start
      DetectZigbeePort(PortName, Index, Shared_States)

      'If we get here normally then decrement the thread count
      Shared_ThreadCount -= 1
    End Sub

    Private Sub DetectZigbeePorts_Thread()
      'Thread for detecting zigbees, call DetectZigbeePorts & invoke a form update
      Dim TimeoutDetection As Single = SharedParam_TimeoutDetection
      Dim Result() As String = DetectZigbeePorts(TimeoutDetection)
      SyncLock _DetectedZigbeePortNames
        _DetectedZigbeePortNames = Result
      End SyncLock
    End Sub

    ''' <summary>
    ''' Probes every listed port plus previously found ones, each on its own thread, and returns
    ''' the ports where the banner was seen.
    ''' </summary>
    Private Function DetectZigbeePorts(Optional ByVal DetectionTimeout As Single = TIMEOUT_DETECTION) As String()
      'Returns a list of all zigbee ports
      'Method:
      'Firstly clear the list of zigbees
      'Get the ports with verified zigbees
      'Start a thread to verify every other port and add zigbees if they are present
      'Pause to allow the threads to run
      'Create the list
      _IsDetecting = True
      _RecentlyUpdated = False
      ' Cleared at the start, so PortNames is empty while detection runs.
      _DetectedZigbeePortNames = New String() {}
      Dim Threads() As Thread
      Dim ResultPorts() As String = New String() {}
      Dim ErrorPorts() As String = New String() {}
      Dim CurrentState As String
      Dim Waited As Long = 0
      Dim AllPortNames() As String = SerialPort.GetPortNames()

      'Append expected ports to detected ports
      Dim ExpectedPorts() As String = SplitStrict(SettingsConnectTextRecord.Value("ZIGPREVPORTS", ""), ",")
      For Each PortName As String In ExpectedPorts
        AppendText(AllPortNames, UCase(PortName), False)
      Next PortName

      ' Waits up to 10 s for threads from an earlier round. On timeout it ends this detection
      ' with no ports found.
      While Shared_ThreadCount > 0
        'Another detection is already being completed: do not start a new detection until complete
        If TimeoutExpired(Waited, 10) Then
          AppMsgBox("Previous detection of zigbee ports timed out!", MsgBoxStyle.Critical, "")
          _IsDetecting = False
          Return New String() {}
        End If
        Thread.Sleep(100)
      End While

      'Resize communication arrays
      ReDim Shared_States(AllPortNames.Length - 1)
      ReDim Threads(AllPortNames.Length - 1)

      'Start threads to detect device on each port that is present & not the primary port 
      For Index As Integer = 0 To AllPortNames.Length - 1
        'Launch thread for detection & wait for index to be set to -1, which means it has been consumed by the thread & copied to a local variable
        Dim ThePort As String = AllPortNames(Index)
        SharedParam_Index = Index
        SharedParam_PortName = ThePort
        Shared_States(Index) = ""
        If Array.IndexOf(ExpectedPorts, ThePort) > -1 Then
          'Expect a device on this port because it was found previously: set the text to indicate this, in case of timetout leaving no data in the state
          Shared_States(Index) = "*"
        End If
        Try
          Threads(Index) = CreateThread(AddressOf DetectZigbeePort_Thread)
          Threads(Index).Start()
        Catch ex As Exception
          AppendText(ErrorPorts, "Failed to start zigbee detection thread for " & ThePort & ": " & ex.Message, True)
          Continue For
        End Try

        ' Without this wait, the next iteration would overwrite the port name and index before
        ' the thread had copied them.
        While SharedParam_Index >= 0
          Thread.Sleep(10)
        End While
      Next Index

      'The threads are running - wait for them to have completed. Threads provided that no timeout is reached and that there is
      '  a result that denotes 'no longer waiting', i.e. success or error
      Waited = 0
      ' Waited is reset while any expected port still shows the "*" prefix. The loop therefore
      ' ends only after DetectionTimeout (1 s by default) passes with none waiting.
      Do
        For Index As Integer = 0 To Shared_States.Length - 1
          SyncLock Shared_States(Index) : CurrentState = Shared_States(Index) : End SyncLock
          If CurrentState.StartsWith(STR_STATE_WAIT_PREFIX) Then
            'Still waiting for one
            Waited = 0
            Exit For
          End If
        Next

        'Always sleep, to catch all of the threads up. This is important to ensure that receipt of a zigbee is detected
        Thread.Sleep(10)
      Loop Until TimeoutExpired(Waited, DetectionTimeout)

      'Build the zigbee detections
      For Index As Integer = 0 To Shared_States.Length - 1
        SyncLock Shared_States(Index) : CurrentState = Shared_States(Index) : End SyncLock
        ' Only the exact detected text counts. Failed, not-found and unfinished states are left
        ' out.
        If CurrentState = STR_ZIGBEE_DEVICE_DETECTED Then
          AppendText(ResultPorts, AllPortNames(Index), True)
        End If
      Next

      'Populate the expected zigbee ports - these will be detected in a cached way on future start-ups
      For Each PortName As String In ResultPorts
        ' Entries are only added here, so ports found in earlier runs stay in the saved list.
        AppendText(ExpectedPorts, UCase(PortName), False)
      Next
      SettingsConnectTextRecord.SetValue("ZIGPREVPORTS", SafeJoin(ExpectedPorts, ","), "")

      ' Set only after the results are built, so a caller polling IsDetecting sees the finished
      ' list.
      _IsDetecting = False
      _RecentlyUpdated = True
      Return ResultPorts
    End Function
  End Class
End Module
