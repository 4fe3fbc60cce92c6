Option Strict On
Option Explicit On

''' <summary>
''' A class that can be used to repetitively execute a subroutine in the main thread. It hides the complexity
''' of having to disable the enablity just before the event start and enable just when the event ends. Also
''' the complexity of using a proper structure with exception handling is hidden.
''' </summary>
Public Class CCallBackTimer
    Private intSleepPeriod As Integer
    Private boolEnabled As Boolean = False
    Private thTimerThread As Threading.Thread
    Private subCallback As SubTimerCallBack
    ''' <summary>
    ''' Initiates the CCallBackTimer class disabled, with a default interval of 100 milliseconds and no callback
    ''' </summary>
    Public Sub New()
        boolEnabled = False
        intSleepPeriod = 100
    End Sub
    ''' <summary>
    ''' A constructor that allows the main thread application to easily setup a callback procedure with the timer and
    ''' enable the timer to call back the procedure on specific intervals
    ''' </summary>
    ''' <param name="IntervalMilliseconds">The number of milliseconds between call backs. This defines the precision of the callbacks</param>
    Sub New(CallBackSub As SubTimerCallBack, _
            IntervalMilliseconds As Integer, _
            Optional Enabled As Boolean = True)
        RegisterCallBack(CallBackSub, IntervalMilliseconds, Enabled)
    End Sub
    ''' <summary>
    ''' Defines or changes the callback subroutine, the period between calls (the precision of timing, no more precise than the timer resolution (intSleepPeriod)) and enables/disables
    ''' the timer callback to the same specified subroutine
    ''' </summary>
    Sub RegisterCallBack(CallBackSub As SubTimerCallBack, _
            IntervalMilliseconds As Integer, _
            Optional Enabled As Boolean = True)
        ' A Nothing callback or an interval of 0 or less ignores the whole call, leaving the
        ' previous settings and state unchanged.
        If CallBackSub IsNot Nothing And IntervalMilliseconds > 0 Then
            subCallback = CallBackSub
            intSleepPeriod = IntervalMilliseconds
            Me.Enabled = Enabled
        End If
    End Sub
    Public Sub TimerThread()
        ' The callback runs on this worker thread, so Windows Forms controls must not be touched
        ' from it directly.
        Do While boolEnabled
            If subCallback IsNot Nothing Then
                Try
                    subCallback()
                Catch ex As Exception
                End Try
            Else
                Me.Enabled = False
            End If
            ' The sleep follows the callback, so a 30 ms callback with a 100 ms interval repeats
            ' about every 130 ms. A changed interval applies from the next sleep.
            Threading.Thread.Sleep(intSleepPeriod)
        Loop
    End Sub
    Public Property Enabled As Boolean
        Get
            Return boolEnabled
        End Get
        Set(value As Boolean)
            ' Setting the current value again does nothing.
            If value Xor boolEnabled Then
                If value Then
                    ' Without a callback, with a running thread or with a non-positive interval,
                    ' the timer silently stays disabled.
                    If subCallback IsNot Nothing And thTimerThread Is Nothing And intSleepPeriod > 0 Then
                        Try
                            thTimerThread = CreateThread(AddressOf TimerThread)
                        Catch ex As Exception
                        End Try
                        If thTimerThread IsNot Nothing Then
                            Try
                                boolEnabled = True
                                thTimerThread.Start()
                            Catch ex As Exception
                                boolEnabled = False
                            End Try
                        End If
                    End If
                Else
                    If thTimerThread IsNot Nothing Then
                        boolEnabled = False
                        Dim thStoppedThread As Threading.Thread = thTimerThread
                        ' The field is cleared before Abort so a later enable can create a new
                        ' thread. Abort can interrupt the callback partway through.
                        thTimerThread = Nothing
                        thStoppedThread.Abort()
                    End If
                End If
            End If
        End Set
    End Property
    Public Delegate Sub SubTimerCallBack()

End Class
