''' <summary>
''' Dialog that runs one device-time synchronisation and hands its results back to the caller.
''' Either SyncDeviceTime overload stores its inputs in GlobalData, enables MainTimer and blocks in
''' ShowForm. The first timer tick calls the matching modGlobal.SyncDeviceTime overload and then
''' closes the form or shows the result. Once DialogLoaded is cleared, the caller copies the results
''' out of GlobalData.
''' </summary>
Public Class frmSyncDeviceTime

    Private Const STR_OK As String = "OK"
    Private Const STR_CANCEL As String = "Cancel"

    Public ReturnValue As Boolean

    ''' <summary>
    ''' Holds the inputs and outputs shared between the public entry points, the timer tick and the
    ''' close handlers.
    ''' </summary>
    Private Structure StructSyncDeviceTimeGlobalData
        Dim GasMeter As IGasMeter
        Dim MaxSecondsDifference As Single
        Dim ShowMessages As Boolean
        Dim ErrorMessage As String
        Dim ReturnValue As Boolean
        Dim ResultMessage As String
        Dim ReturnedOriginalAdjustedDeviceTimeOffset As Double
        Dim ReturnedAdjustedDeviceTimeOffset As Double
        Dim Executed As Boolean
        Dim DialogLoaded As Boolean
    End Structure

    Private GlobalData As New StructSyncDeviceTimeGlobalData

    Private Sub frmSyncDeviceTime_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        GlobalData.DialogLoaded = False
    End Sub

    Private Sub frmSyncDeviceTime_Load(sender As Object, e As EventArgs) Handles Me.Load
        lbMain.Text = "Synchronising device time." & vbNewLine & "Please wait..."
        lbMain.Font = New Font(lbMain.Font.FontFamily, 16)
        btnOkCancel.Text = STR_CANCEL
        GlobalData.DialogLoaded = True
    End Sub

    Private Sub frmSyncDeviceTime_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        MainTimer.Enabled = True
    End Sub

    Private Sub MainTimer_Tick(sender As Object, e As System.EventArgs) Handles MainTimer.Tick
        With GlobalData
            ' Executed is reset by each entry point, so a later Activated or Tick cannot run the
            ' synchronisation twice for one call.
            If (.Executed = False) Then
                .Executed = True

                ' Without a meter, the overload that takes no meter is used. It does not fill
                ' ErrorMessage, so that field keeps its previous value.
                If .GasMeter Is Nothing Then
                    .ReturnValue = modGlobal.SyncDeviceTime(.MaxSecondsDifference, False, .ResultMessage, .ReturnedOriginalAdjustedDeviceTimeOffset, .ReturnedAdjustedDeviceTimeOffset)
                Else
                    .ReturnValue = modGlobal.SyncDeviceTime(.GasMeter, .MaxSecondsDifference, .ErrorMessage, .ResultMessage, .ReturnedOriginalAdjustedDeviceTimeOffset, .ReturnedAdjustedDeviceTimeOffset)
                End If

                If .ShowMessages Then
                    ' In manual mode the form stays open showing the result until the user presses
                    ' OK. Otherwise the message goes to the console and the form closes at once.
                    If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
                        'Helps it appear more modal.
                        lbMain.Text = .ResultMessage
                        lbMain.Font = New Font(lbMain.Font.FontFamily, 10)
                        btnOkCancel.Text = STR_OK
                    Else
                        OutputConsoleMessage(.ResultMessage, False, False)
                        CloseForm()
                    End If
                Else
                    CloseForm()
                End If
            End If


        End With
        ' Disabled after every tick. Activated re-enables it, but the Executed guard makes those
        ' later ticks do nothing.
        MainTimer.Enabled = False
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As System.EventArgs) Handles btnOkCancel.Click

        ' The button text marks the phase: Cancel while the synchronisation is running, and OK
        ' once a result is displayed.
        If btnOkCancel.Text = STR_CANCEL Then
            ' This only raises the shared flag and leaves the form open. Stopping depends on code
            ' that reads boolCancelRequested.
            boolCancelRequested = True
        Else
            CloseForm()
        End If
    End Sub

    Public Function SyncDeviceTime(ByVal MaxSecondsDifference As Single, Optional ByVal ShowMessages As Boolean = True, Optional ByRef ReturnedOriginalAdjustedDeviceTimeOffset As Double = 0, Optional ByRef ReturnedAdjustedDeviceTimeOffset As Double = 0) As Boolean

        With GlobalData
            .Executed = False
            .MaxSecondsDifference = MaxSecondsDifference
            .ShowMessages = ShowMessages
            ' Clearing GasMeter makes the tick choose the overload that takes no meter.
            .GasMeter = Nothing
            .ResultMessage = ""

            MainTimer.Enabled = True
            ShowForm()

            ReturnedAdjustedDeviceTimeOffset = .ReturnedAdjustedDeviceTimeOffset
            ReturnedOriginalAdjustedDeviceTimeOffset = .ReturnedOriginalAdjustedDeviceTimeOffset
            ReturnValue = .ReturnValue
        End With
        Return ReturnValue
    End Function

    Public Sub ShowForm()
        GlobalData.DialogLoaded = True
        ' Mono reports every session as not interactive
        If Environment.UserInteractive Or Type.GetType("Mono.Runtime") IsNot Nothing Then
            Try
                ShowDialog(frmMain)
            Catch ex As Exception
                OutputConsoleMessage("FAILED TO SHOW DIALOG: " & ex.Message, False, True)
            End Try
        End If

        ' Pumps messages every half second so the timer and button can fire, until CloseForm or
        ' FormClosed clears DialogLoaded.
        While GlobalData.DialogLoaded
            Application.DoEvents()
            Threading.Thread.Sleep(500)
        End While

    End Sub
    Public Sub CloseForm()
        Try
            Me.Close()
        Catch ex As Exception
            OutputConsoleMessage("FAILED TO CLOSE DIALOG: " & ex.Message, False, True)
        End Try
        ' This is set even if Close throws, so the wait loop in ShowForm always ends.
        GlobalData.DialogLoaded = False
    End Sub

    Friend Function SyncDeviceTime(ByVal GasMeter As IGasMeter, Optional ByVal MaxSecondsDifference As Single = 0, Optional ByRef ErrorMessage As String = "") As Boolean

        With GlobalData
            .Executed = False
            .GasMeter = GasMeter
            ' ShowMessages is not set here, so it keeps the value from an earlier call, or False
            ' on a new instance.
            .MaxSecondsDifference = MaxSecondsDifference
            .ResultMessage = ""

            MainTimer.Enabled = True
            ShowForm()

            ErrorMessage = .ErrorMessage
            ReturnValue = .ReturnValue
        End With
        Return ReturnValue

    End Function


End Class
