' Declares the contract for a ZigBee link: device discovery, connecting to a client by serial
' number, channel selection, opening and closing, string or byte writes, reads of pending data,
' and link-quality reporting.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Deployment.Application

Public Interface IZigBee
  Function ReturnRecentlyRegisteredDevices() As String()
  Function ReturnNextDiscoveredDevice() As String
  Property IsRunning As Boolean
  Function ConnectToClient(ByVal SerialNumber As String) As Boolean
  Function Write(ByRef PayLoad As String, Optional ByVal IsFromThread As Boolean = True) As Integer
  Function Write(ByRef Bytes() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
  Sub setChannel(channel As Integer)
  Function ReadExisting() As String
  Function BytesToRead() As Integer
  Property FilterDetectedSerialNumber As String
  Property ConnectToDetectedClient As Boolean
  Function Open() As Integer
  Function IsClientConnected() As Boolean
  Sub Close()
  ''' <summary>
  ''' Both results come back through the ByRef arguments, so callers pass variables to receive the
  ''' quality value and its update time.
  ''' </summary>
  Sub GetLinkQuality(ByRef LinkQuality As Double, ByRef Updated As DateTime)
  Property ClientAddress() As String
  ReadOnly Property HandoverZigBee() As Boolean

End Interface
