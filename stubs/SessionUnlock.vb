' Stand-in for the meter's session-unlock code (the answer to the seed that a VDS3000 sends for
' "so"), which belongs to the meter maker and is not to be had. It always answers that it cannot
' unlock, so a meter that asks for unlocking is refused with CVDS3000's "Failed to unlock
' session" error.
Namespace VB6

    Module modSessionUnlockStandIn

        Public Function GetSessionUnlockCodeVDS3000(ByVal SeedCode As String, ByVal SerialNumber As String, ByVal FirmwareVersion As String, ByRef CommandPacket As String) As Boolean
            CommandPacket = ""
            Return False
        End Function

    End Module

End Namespace
