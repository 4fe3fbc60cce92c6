' Declares Win32 registry constants and ANSI advapi32 entry points, and reads a string registry
' value through them. GetRegistryValueText opens the key with query rights in the 64-bit view,
' queries the value into a null-filled buffer, strips the terminating null and closes the key,
' reporting success through its Boolean result.
Option Explicit On

Module modRegistry

  Public Const REG_SZ As Integer = 1
  Public Const REG_DWORD As Integer = 4
  Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
  Public Const HKEY_CURRENT_USER As Integer = &H80000001
  Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
  Public Const HKEY_USERS As Integer = &H80000003
  Public Const ERROR_NONE As Short = 0
  Public Const ERROR_BADDB As Short = 1
  Public Const ERROR_BADKEY As Short = 2
  Public Const ERROR_CANTOPEN As Short = 3
  Public Const ERROR_CANTREAD As Short = 4
  Public Const ERROR_CANTWRITE As Short = 5
  Public Const ERROR_OUTOFMEMORY As Short = 6
  Public Const ERROR_INVALID_PARAMETER As Short = 7
  Public Const ERROR_ACCESS_DENIED As Short = 8
  Public Const ERROR_INVALID_PARAMETERS As Short = 87
  Public Const ERROR_NO_MORE_ITEMS As Short = 259
  Public Const KEY_QUERY_VALUE As Integer = &H1
  ''' <summary>
  ''' Combined with KEY_QUERY_VALUE so a 32-bit process reads the 64-bit registry view instead of
  ''' being redirected to the WOW64 node.
  ''' </summary>
  Public Const KEY_WOW64_64KEY As Integer = &H100
  Public Const REG_OPTION_NON_VOLATILE As Short = 0

  Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
  Public Declare Function RegCreateKeyEx Lib "advapi32.dll" _
    Alias "RegCreateKeyExA" (ByVal hKey As Integer, _
    ByVal lpSubKey As String, ByVal Reserved As Integer, _
    ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, _
    ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer, _
    ByRef lpdwDisposition As Integer) As Integer
  Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" _
    (ByVal hKey As Integer, ByVal lpSubKey As String, _
    ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
  ''' <summary>
  ''' The three RegQueryValueExA aliases differ only in how lpData is marshalled: a string buffer,
  ''' an Integer by reference for DWORD data, or an Integer by value so 0 can be passed to ask for
  ''' just the type and size.
  ''' </summary>
  Public Declare Function RegQueryValueExString Lib "advapi32.dll" _
    Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, _
    ByVal lpReserved As Integer, ByRef lpType As Integer, _
    ByVal lpData As String, ByRef lpcbData As Integer) As Integer
  Public Declare Function RegQueryValueExLong Lib "advapi32.dll" _
    Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, _
    ByVal lpReserved As Integer, ByRef lpType As Integer, _
    ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
  Public Declare Function RegQueryValueExNULL Lib "advapi32.dll" _
    Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, _
    ByVal lpReserved As Integer, ByRef lpType As Integer, _
    ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
  Public Declare Function RegSetValueExString Lib "advapi32.dll" _
    Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, _
    ByVal Reserved As Integer, ByVal dwType As Integer, _
    ByVal lpValue As String, ByVal cbData As Integer) As Integer
  Public Declare Function RegSetValueExLong Lib "advapi32.dll" _
    Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, _
    ByVal Reserved As Integer, ByVal dwType As Integer, _
    ByRef lpValue As Integer, ByVal cbData As Integer) As Integer

  Public Function GetRegistryValueText(ByVal HKEY_PARENT As Integer, ByVal PathKey As String, ByVal NameValue As String, ByRef ReturnedValue As String, Optional ByVal DefaultValue As String = "", Optional ByVal BufferSize As Integer = 1024, Optional ByVal ErrorCode As Integer = 0) As Boolean
    'Extracts data from section/variable/create value, where the value is a string type (REG_SZ)
    Dim ReturnCode As Boolean
    Dim lpData As String, lpcbData As Integer, lpType As Integer, lngResult As Integer, hKey As Integer

    ReturnCode = False

    'Size the buffer, initialise it
    lpData = New String(ChrW(0), BufferSize)
    ' lpcbData is in/out: it passes the buffer size in bytes, one per ANSI character, and comes
    ' back as the bytes written including the terminating null; a value longer than BufferSize
    ' makes the query fail, so the function returns False.
    lpcbData = lpData.Length

    'Open the requested key
    ErrorCode = RegOpenKeyEx(HKEY_PARENT, PathKey, 0, KEY_QUERY_VALUE _
      Or KEY_WOW64_64KEY, hKey)

    ' A failed open jumps past RegCloseKey, since hKey then holds no handle to close.
    If ErrorCode <> ERROR_NONE Then
      GoTo Return_Now
    End If

    'Get the name value
    ErrorCode = RegQueryValueExString(hKey, NameValue, 0, lpType, lpData, _
      lpcbData)

    If ErrorCode = ERROR_NONE Then
      ' Drops the terminating null: a value "COM3" returns lpcbData 5, giving Left(lpData, 4);
      ' Math.Max keeps the length at 0 when no bytes come back. ReturnedValue is assigned only
      ' here.
      ReturnedValue = Left(lpData, Math.Max(lpcbData - 1, 0))
      ReturnCode = True
    End If

' Reached by fall-through after both a successful and a failed query, so an opened key is closed
' either way.
Close_Key:

    'Close the key
    RegCloseKey(hKey)

Return_Now:

    'Return whether the value was read
    Return ReturnCode

  End Function

End Module
