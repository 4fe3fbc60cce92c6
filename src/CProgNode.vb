''' <summary>
''' Tracks progress through nested steps. A stack of linear scalers maps each step's local 0-to-1
''' progress into the overall range, and Update sends the mapped value to an optional label,
''' progress bar and cancel button. PushScaler maps its bounds through the current top scaler, so
''' nested sub-tasks compose. PopScaler and ResetScalers unwind the stack but never remove the base
''' identity scaler. Most methods return the instance, so calls can be chained.
''' </summary>
Public Class CProgNode
    Private Class ClassProgScaler
        Public Start As Double
        Public Scale As Double
        Public Sub New(ByVal Start As Double, ByVal Scale As Double)
            Me.Start = Start
            Me.Scale = Scale
        End Sub

        ''' <summary>
        ''' Maps local progress into the parent range; with Start 0.5 and Scale 0.25, an input of
        ''' 0.4 becomes 0.6.
        ''' </summary>
        Public Function Map(ByVal Value As Double) As Double
            Return Me.Start + Value * Me.Scale
        End Function

    End Class


    ''' <summary>
    ''' The bottom entry is the identity scaler (0, 1) pushed by Init; Update always maps through
    ''' the top entry.
    ''' </summary>
    Private Scalers As New Stack(Of ClassProgScaler)
    Private _Progress As Double
    Private _MessageTemplate As String
    Private _Message As String
    Private _PrevMessage As String
    Private _lbMessage As Label
    Private _pbProgressBar As ProgressBar
    Private _btnCancel As Button

    Public Sub New()
        Init()
    End Sub

    Public Sub New(label As Label, progressBar As ProgressBar, cancelButton As Button)
        Init()
        ConnectUI(label, progressBar, cancelButton)
        _Progress = 0
    End Sub

    Public Sub Init()
        If Scalers.Count = 0 Then Scalers.Push(New ClassProgScaler(0, 1))
    End Sub

    Public Sub ConnectUI(label As Label, progressBar As ProgressBar, cancelButton As Button)
        _lbMessage = label
        _pbProgressBar = progressBar
        _btnCancel = cancelButton

        _PrevMessage = ""
    End Sub

    Public Function Setup(Progress As Double, MessageTemplate As String) As CProgNode
        Update(Progress, MessageTemplate)
        Return Me
    End Function

    ''' <summary>
    ''' The bounds are mapped through the current top scaler. With (0.5, 0.5) on top, PushScaler(0,
    ''' 0.5) pushes Start 0.5 and Scale 0.25, so the sub-task covers 50% to 75% overall.
    ''' </summary>
    Public Function PushScaler(ProgMin As Double, ProgMax As Double) As CProgNode
        With Scalers.Peek
            Dim Start As Double = .Map(ProgMin)
            Dim Finish As Double = .Map(ProgMax)

            ' Push a new scaler that maps Current Progress values (between 0 and 1) to a new Start and Scale factor
            Scalers.Push(New ClassProgScaler(Start, Finish - Start))
        End With

        Return Me

    End Function

    Public Function PopScaler() As CProgNode
        If Scalers.Count > 1 Then Scalers.Pop()
        Return Me
    End Function

    ''' <summary>
    ''' Drops every scaler except the base one. A new pair is pushed only when 0 &lt;= ProgMin &lt;=
    ''' ProgMax, so the defaults of -1 just reset the stack.
    ''' </summary>
    Public Function ResetScalers(Optional ByVal ProgMin As Double = -1, Optional ByVal ProgMax As Double = -1) As CProgNode
        While Scalers.Count > 1
            Scalers.Pop()
        End While

        ' Optionally assign a new scaler in the process
        If ProgMin >= 0 And ProgMax >= ProgMin Then PushScaler(ProgMin, ProgMax)

        Return Me

    End Function

    Public Function Update(Optional ByVal Progress As Double = 0,
                    Optional ByVal MessageTemplate As String = "",
                    Optional ByRef CancelRequested As Boolean = False) As Boolean

        CancelRequested = False

        ' Set progress value between 0 and 1 (IGNORED IF NEGATIVE, UNCHANGED!)
        ' ===============================================================
        If Progress >= 0 Then _Progress = Scalers.Peek.Map(Progress)

        ' An empty template keeps the previous one; each "%" in the template is replaced by the
        ' rounded percentage, so 0.6 gives "60%".
        If MessageTemplate <> "" Then _MessageTemplate = MessageTemplate

        ' Update message progress (if there is a template) ...
        _Message = Replace(_MessageTemplate, "%", Format(_Progress * 100, "0") & "%")
        ' The label is refreshed only when the message text changes, the bar on every call.
        If _Message <> _PrevMessage Then

            If _lbMessage IsNot Nothing Then _lbMessage.Text = _Message
            _PrevMessage = _Message
        End If
        ' The bar value is held to 0 to 100 even when the scalers map outside 0 to 1.
        If _pbProgressBar IsNot Nothing Then _pbProgressBar.Value = ReturnBoundedValue(_Progress, 0, 1) * 100

        If _btnCancel IsNot Nothing Then
            ' The button's Tag is converted to Boolean, so a Tag of True is what signals a cancel
            ' request.
            CancelRequested = _btnCancel.Tag
        End If

        ' Lets the UI repaint and handle clicks, including the cancel button, while long work runs
        ' on the UI thread.
        Application.DoEvents()

        Return CancelRequested

    End Function

End Class
