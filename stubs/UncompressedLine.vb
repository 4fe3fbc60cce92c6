' Stand-in for the decoder of the VDS3000's compressed profile lines, whose compression is not
' described in the program's files. It refuses every compressed line (False), so CVDS3000 NAKs the
' packet and the compressed download ends the way the code already handles.
Module modUncompressedLineStandIn

    Public Function GetUncompressedLine(ByVal CompressedLine As String, ByRef UncompressedLine As String, ByVal IsFirstPacket As Boolean) As Boolean
        UncompressedLine = ""
        Return False
    End Function

End Module
