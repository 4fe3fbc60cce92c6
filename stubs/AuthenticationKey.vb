' Stand-in for the licensing service's authentication-key algorithm, which is not in the program's
' files and is not to be had. It makes no key: every call returns a new value that starts with a
' NUL character and is never Nothing or "", so it can never equal a typed or pasted key, nor a key
' stored earlier in a security file. Every key is therefore refused.
Module modAuthenticationKeyStandIn

    Public Function ReturnAuthenticationKey(ByVal RequestKey As String) As String
        Return ChrW(0) & Guid.NewGuid().ToString("N")
    End Function

End Module
