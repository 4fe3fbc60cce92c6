''' <summary>
''' Contract the application uses to talk to a connected meter. Members with a ByRef ErrorMessage
''' report failure through a False return plus that text.
''' </summary>
Interface IGasMeter

  'Used to display a spinner
  ReadOnly Property RequestProgressOn() As Boolean

  'Comms
  Property PermissionChanged As Boolean

  Function GetModemStatusText() As String
  ReadOnly Property ConnectTimePC As Date
  ReadOnly Property ConnectTimeDevice As Date
  ReadOnly Property DeviceTime As Date


  'Sets the meter's RTC, a function of device offset is used to maintain the date in which the time should be displayed
  ReadOnly Property DeviceTimeOffsetSec As Double
  ''' <summary>
  ''' The return value is True on success. ErrorMessage is optional, so callers that omit it
  ''' cannot see why the call failed.
  ''' </summary>
  Function SetDeviceTime(ByVal NewDateTime As Date, Optional ByRef ErrorMessage As String = "") As Boolean

  'Sets the meter's freeze timer, to be used instead of programming to do calibration, yet intended to be available at the point at which calibration is automatically triggered in a future update
  Function SetFreezeTimer(ByVal Minutes As Integer, Optional ByRef ErrorMessage As String = "") As Boolean

  ''' <summary>
  ''' SetFreezeTimer takes minutes, but this reports seconds.
  ''' </summary>
  ReadOnly Property FreezeTimerSeconds As Integer
  ReadOnly Property HasFreezeTimer As Boolean
  Property HasError As Boolean
  ReadOnly Property ErrorMessage As String  'The error message to display to the user
  ReadOnly Property StatusMessage As String
  Sub CancelDownload()

  'Account the password as soon as comms are established
  ReadOnly Property IsBusy As Boolean
  ''' <summary>
  ''' Write-only, so a caller can supply the password but never read it back through this
  ''' interface.
  ''' </summary>
  WriteOnly Property Password() As String

  'Live readings functions
  Overloads Function GetLiveReadings(ByRef Readings As CVDS3000.VDSLiveReadings, ByRef ErrorMessage As String) As Boolean

  'Other...
  ReadOnly Property CanDownloadProfileData As Boolean
  ReadOnly Property CanClearProfileData As Boolean
  ReadOnly Property CanDownloadEventLog As Boolean
  ReadOnly Property CanClearEventLog As Boolean
  ReadOnly Property CanDownloadAlarms As Boolean
  ReadOnly Property CanClearAlarms As Boolean
  ReadOnly Property CanCalibrate As Boolean


  ReadOnly Property CommStream() As CComStream
  Property MaintainOpenConnection() As Boolean
  Property AuthenticationRequired() As Boolean
  ReadOnly Property TaskScheduler() As CTaskScheduler
  ReadOnly Property LastDownloadDateText() As String

  'Returns information to produce log P/U/L data with correct columns
  Sub GetProfileIntervalCombinationData(ByRef ProfileIntervalCombinationData As modReport.StructIntervalCombinationData)

  'Calibration
  Function CalibrationStart(ByVal CalibrationType As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean
  ''' <summary>
  ''' IsPointOne chooses which of the two calibration points PointValue sets. PointValue is typed
  ''' Object, so each implementation decides which value types it accepts.
  ''' </summary>
  Function CalibrationSetPoint(ByVal CalibrationType As CVDS3000.VDSCalibTypes, ByVal PointValue As Object, ByVal IsPointOne As Boolean, ByRef ErrorMessage As String) As Boolean
  Function CalibrationEnd(ByVal CalibrationType As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean
  Function GetInputScaleFactor(ByRef ScaleFactor As Single, Optional ByRef ErrorMessage As String = "") As Boolean

  'Verification
  Function CheckSerialNumber(Optional ByRef errorMessage As String = "") As Boolean

  'Identity and state
  ReadOnly Property DeviceType() As EnumGasMeterDeviceTypeConstants
  ReadOnly Property SerialNumber() As String
  ReadOnly Property ID() As String
  ReadOnly Property IsEnabled() As Boolean
  ReadOnly Property IsConnected() As Boolean
End Interface
