''' <summary>
''' Copy-protection helpers used by frmCopyProtection and the start-up check. The request key
''' identifies this machine. The authentication key that answers it comes from the licensing
''' service and is checked against ReturnAuthenticationKey. The security file keeps that key, so
''' a later start can check it again.
''' </summary>
Module modCopyProtection

    ' field names in the security file (one text record)
    Public Const FN_SECURITY_DESCRIPTION As String = "DESC"
    Public Const FN_SECURITY_KEY As String = "KEY"
    Public Const FN_SECURITY_DATA As String = "DATA"

    ' label before the key in the request text and in the reply
    Private Const STR_REQUEST_KEY_LABEL As String = "Request key:"
    Private Const STR_AUTHENTICATION_KEY_LABEL As String = "Authentication key:"

    ' separates data embedded in an authentication key from the key itself
    Private Const CHR_KEY_DATA_DELIMITER As Char = "|"c

    ''' <summary>
    ''' Returns the request key of this machine: the first 8 bytes of a SHA-256 hash of the
    ''' machine name, as 4 groups of 4 hex digits. The same machine always gives the same key.
    ''' </summary>
    Public Function ReturnRequestKey() As String
        Dim Hash() As Byte
        Dim Digits As String = ""
        Dim I As Integer

        Using Sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Hash = Sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName.ToUpperInvariant()))
        End Using

        For I = 0 To 7
            Digits &= Hash(I).ToString("X2")
        Next

        Return Digits.Substring(0, 4) & "-" & Digits.Substring(4, 4) & "-" & Digits.Substring(8, 4) & "-" & Digits.Substring(12, 4)
    End Function

    ''' <summary>
    ''' Returns the text to send when asking for an authentication key: the request key and the
    ''' application version.
    ''' </summary>
    Public Function ReturnAuthenticationRequest() As String
        Return STR_REQUEST_KEY_LABEL & " " & ReturnRequestKey() & vbCrLf &
               "Version: " & ReturnAppVersionText("v", True, True)
    End Function

    ''' <summary>
    ''' Finds the authentication key in pasted text, such as the reply e-mail, where it follows
    ''' "Authentication key:" (any letter case). Returns False when the text holds no key.
    ''' </summary>
    Public Function ExtractEncryptedKey(ByVal Text As String, ByRef Key As String) As Boolean
        Dim KeyMatch As System.Text.RegularExpressions.Match

        KeyMatch = System.Text.RegularExpressions.Regex.Match(Text, System.Text.RegularExpressions.Regex.Escape(STR_AUTHENTICATION_KEY_LABEL) & "\s*(?<key>\S+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not KeyMatch.Success Then Return False

        Key = KeyMatch.Groups("key").Value
        Return True
    End Function

    ''' <summary>
    ''' Splits "key|data" into the key and the data embedded after the first "|". Without a "|"
    ''' the whole input is the key and Data is "". Input is ByVal, so the caller may pass the same
    ''' variable for Input and Key.
    ''' </summary>
    Public Sub ExtractAuthenticationKeyAndData(ByVal Input As String, ByRef Key As String, ByRef Data As String)
        Dim Pos As Integer = Input.IndexOf(CHR_KEY_DATA_DELIMITER)

        If Pos > -1 Then
            Key = Input.Substring(0, Pos)
            Data = Input.Substring(Pos + 1)
        Else
            Key = Input
            Data = ""
        End If
    End Sub

    ''' <summary>
    ''' Writes the security file with the description, the authentication key of this machine and
    ''' the data embedded in the submitted key. It is written to PathSecurity1, or to PathSecurity2
    ''' when that fails. Returns False, with ErrorMessage set, when neither can be written.
    ''' </summary>
    Public Function GenerateSecurityFile(ByVal Description As String, ByVal Data As String, ByRef ErrorMessage As String) As Boolean
        Dim SecurityRecord As New CTextRecord(New String(,) {{FN_SECURITY_DESCRIPTION, Description},
                                                             {FN_SECURITY_KEY, ReturnAuthenticationKey(ReturnRequestKey())},
                                                             {FN_SECURITY_DATA, Data}})

        ErrorMessage = ""
        If SecurityRecord.SaveFile(PathSecurity1) OrElse SecurityRecord.SaveFile(PathSecurity2) Then Return True

        ErrorMessage = "Could not write the security file to:" & vbCrLf & PathSecurity1 & vbCrLf & "or:" & vbCrLf & PathSecurity2
        Return False
    End Function

    ''' <summary>
    ''' Returns the authentication key stored in a security file, and its embedded data through
    ''' Data. Returns "" when the file is missing or holds no key.
    ''' </summary>
    Public Function ReturnSecurityFileKey(ByVal Path As String, Optional ByRef Data As String = "") As String
        Dim SecurityRecord As CTextRecord = CTextRecord.LoadFile(Path)

        Data = ""
        If SecurityRecord Is Nothing Then Return ""

        Data = SecurityRecord.Value(FN_SECURITY_DATA, "")
        Return SecurityRecord.Value(FN_SECURITY_KEY, "")
    End Function

End Module
