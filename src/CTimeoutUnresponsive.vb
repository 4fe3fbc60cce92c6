''' <summary>
''' Measures how many seconds a communication stream has gone without a response. ResetTimeout sets
''' the limit and clears the start time. The first ReturnElapsedTimeNoResponse call after a reset
''' stamps the start time and returns 0. Later calls move the start forward to any newer read and,
''' once per reset, to a newer write, then return the elapsed seconds. Calls without a stream return
''' -1.
''' </summary>
Public Class CTimeoutUnresponsive
    Private timeStart As Date = #12:00:00 AM#
    ''' <summary>
    ''' Once the start time has moved to a write, later writes are ignored until the next reset.
    ''' </summary>
    Private startTimeAdjusted As Boolean = False
    Private timeoutUnresponsive As Single

    Public Sub ResetTimeout(ByVal timeoutUnresponsive As Single)
        timeStart = #12:00:00 AM#
        Me.timeoutUnresponsive = timeoutUnresponsive
        startTimeAdjusted = False
    End Sub

    Public Function ReturnElapsedTimeNoResponse(Optional ByVal CommStream As VALRETEC.CComStream = Nothing) As Single
        ReturnElapsedTimeNoResponse = -1
        If CommStream IsNot Nothing Then
            With CommStream
                If (timeStart = #12:00:00 AM#) Then
                    timeStart = Date.Now
                    ReturnElapsedTimeNoResponse = 0
                Else
                    If (.TimeRecentRead > timeStart) Then
                        'chunk of data has arrived since time start was set
                        timeStart = .TimeRecentRead
                        ReturnElapsedTimeNoResponse = Date.Now.Subtract(timeStart).TotalMilliseconds / 1000
                    End If
                    ReturnElapsedTimeNoResponse = Date.Now.Subtract(timeStart).TotalMilliseconds / 1000
                    ' Past the limit, the start time is left alone. With a limit of 5 and 6
                    ' seconds elapsed, a newer write does not shrink the returned 6.
                    If (ReturnElapsedTimeNoResponse > timeoutUnresponsive) Then
                        'DO NOT ADJUST START TIME IF ALREADY TIMEOUT
                    ElseIf (startTimeAdjusted = False) Then
                        If (.TimeRecentWrite > timeStart) Then
                            'start time adjusted for last command write
                            'ADJUST START TIME ONCE ONLY
                            timeStart = .TimeRecentWrite
                            ReturnElapsedTimeNoResponse = Date.Now.Subtract(timeStart).TotalMilliseconds / 1000
                            startTimeAdjusted = True
                        End If
                    End If
                End If
            End With
        End If
    End Function

    Public Function Timeout(ByVal CommStream As CComStream) As Boolean

    End Function
End Class
