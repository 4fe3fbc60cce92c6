''' <summary>
''' Converts between the host byte order used by BitConverter and the byte order of the device.
''' </summary>
Public Class CPacketPacker

    ''' <summary> Create new instance with specified device endianess </summary>
    ''' <param name="DeviceBigEndian">true (default): data stored in big-endian order false: little-endian </param>
    ''' <remarks>PC architecture is assumed to be little-endian</remarks>
    Public Sub New(Optional ByVal DeviceBigEndian As Boolean = True)
        ' The device is big-endian unless told otherwise.
        GlobalData.DeviceIsBigEndian = DeviceBigEndian
    End Sub

    Private Structure StructPacketPackerGlobalData
        Dim DeviceIsBigEndian As Boolean
    End Structure

    Private GlobalData As StructPacketPackerGlobalData

#Region "private helpers"

    ''' <summary> Pack/unpack bytes according to Bitconverter requirements </summary>
    ''' <param name="Data">array with data for unpacking/packing</param>
    ''' <param name="StartIndex">start index in Data array</param>
    ''' <param name="Length">length of data to pack/unpack</param>
    ''' <returns>Array with bytes for use with BitConverter</returns>
    ''' <remarks></remarks>
    Public Function UnpackBytesForBitConverter(ByRef Data() As Byte, _
                                               ByVal StartIndex As Integer, ByVal Length As Integer) As Byte()

        ' An empty array is returned when the bounds check fails.
        Dim returnData(-1) As Byte

        'Length must be checked before calling this function
        If (StartIndex + Length - 1) < Data.Length Then
            If Data.Length > 1 Then
                ReDim returnData(Length - 1)
                Array.Copy(Data, StartIndex, returnData, 0, Length)
                ' Bytes are reversed only when the device order differs from the host order.
                ' Example: device bytes 00 00 01 02 on a little-endian host become 02 01 00 00,
                ' and ToUInt32 reads 258.
                If GlobalData.DeviceIsBigEndian = BitConverter.IsLittleEndian Then Array.Reverse(returnData)
            End If
        Else
            ' A message box is shown instead of throwing, and the caller gets an empty array.
            MsgBox("Reference position and length for unpacking bytes is out of array bounds", _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End If

        Return returnData

    End Function

    ''' <summary> Packs Bitconverter bytes according as required by device specifications </summary>
    ''' <param name="Data">Array to store packed bytes</param>
    ''' <param name="StartIndex">Array index at start of packing position</param>
    ''' <param name="BitConverterBytes">Bytes resulting from .GetBytes of BitConverter</param>
    ''' <remarks></remarks>
    Public Sub PackBytesForDevice(ByRef Data() As Byte, _
                                  ByVal StartIndex As Integer, ByVal BitConverterBytes() As Byte)

        'Length must be checked before calling this function
        If (StartIndex + BitConverterBytes.Length - 1) < Data.Length Then
            ' The reversal is done in place on the passed array. The shown callers pass a fresh
            ' GetBytes result.
            If BitConverter.IsLittleEndian = GlobalData.DeviceIsBigEndian Then
                Array.Reverse(BitConverterBytes)
            End If
            Array.Copy(BitConverterBytes, 0, Data, StartIndex, BitConverterBytes.Length)
        Else
            MsgBox("Attempting to pack bytes outside array bounds", _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End If

    End Sub

    ''' <summary> Packs an unsigned int32 value according to GlobalData.DeviceIsBigEndian property </summary>
    ''' <param name="Data">Array to store int32 value</param>
    ''' <param name="StartIndex">start position in data array</param>
    ''' <param name="Value">value to pack in byte array</param>
    ''' <remarks>Shows a message if not enough space at startindex</remarks>
    Public Sub PackValueForDevice(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal Value As UInteger)
        ' GetBytes of a UInteger yields 4 bytes. Data is passed ByVal, but the array itself is
        ' shared, so the caller's buffer is written.
        PackBytesForDevice(Data, StartIndex, BitConverter.GetBytes(Value))
    End Sub

    ''' <summary> Packs an unsigned int16 value according to GlobalData.DeviceIsBigEndian property </summary>
    ''' <param name="Data">Array to store int16 value</param>
    ''' <param name="StartIndex">start position in data array</param>
    ''' <param name="Value">value to pack in byte array</param>
    ''' <remarks>Shows a message if not enough space at startindex</remarks>
    Public Sub PackValueForDevice(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal Value As UShort)
        ' GetBytes of a UShort yields 2 bytes.
        PackBytesForDevice(Data, StartIndex, BitConverter.GetBytes(Value))
    End Sub

#End Region

#Region "date and boolean handlers"

    ''' <summary> Extract date object from date stored as 4 byte integer (seconds after start date) </summary>
    ''' <param name="Data">uint32 (4 byte) device value with number of seconds after start date</param>
    ''' <param name="StartIndex">position in array with data</param>
    ''' <returns>Calculated date object</returns>
    ''' <remarks>Input follows device little/bigendianess according to setting in constructor</remarks>
    Public Function UnpackJulianDate(ByVal Data() As Byte, ByVal StartIndex As Integer) As Date

        ' Four bytes are needed from StartIndex onward.
        If (StartIndex + 4 - 1) < Data.Length Then
            Dim secondsSinceStartDate As UInt32 = BitConverter.ToUInt32(UnpackBytesForBitConverter(Data, StartIndex, 4), 0)
            Return START_DATE_JULIAN.AddSeconds(secondsSinceStartDate)
        Else
            MsgBox("Attempting to extract 4-byte julian date integer outside boundary of array", MsgBoxStyle.Critical)
            ' On data that is too short, a message is shown and the current local time is returned
            ' instead of a device time.
            Return Now
        End If

    End Function

#End Region

#Region "read/write properties"

    ''' <summary> Device start date of (julian) time data reference </summary>
    ''' <returns>device start date</returns>
    ''' <remarks>Needed for calculation of full Date from seconds since start</remarks>
    Public ReadOnly Property StartDateJulian() As Date
        Get
            Return START_DATE_JULIAN
        End Get
    End Property

    ''' <summary>Get or sets DeviceIsBigEndian property</summary>
    ''' <value>True: Big Endian false: Little Endian</value>
    ''' <returns>True: Big Endian false: Little Endian</returns>
    ''' <remarks></remarks>
    Public Property IsDeviceBigEndian() As Boolean
        Get
            Return GlobalData.DeviceIsBigEndian
        End Get
        Set(ByVal value As Boolean)
            GlobalData.DeviceIsBigEndian = value
        End Set
    End Property

#End Region

#Region "shared properties"
    ''' <summary>
    ''' Device timestamps count seconds from this date. The Date literal carries no time zone.
    ''' </summary>
    Private Const START_DATE_JULIAN As Date = #1/1/1970#
#End Region

End Class
