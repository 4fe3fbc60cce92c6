' Rules that the navigation tree's property rules (CExpression), the 846 packets (CPacketPacker) and
' the 846 configuration reads (CTaskScheduler) rest on.
<TestFixture>
Public Class ExpressionAndPackingTests

    ''' <summary>
    ''' Resolves only the symbol "a" (to 5); any other symbol sets the error text. Success is read
    ''' from errorMessage being empty, so it must be empty on entry.
    ''' </summary>
    Private Function EvalSymbol(ByVal symbol As String, ByRef literal As String, ByRef errorMessage As String) As Boolean
        If symbol = "a" Then literal = "5" Else errorMessage = "unknown symbol " & symbol
        Return errorMessage = ""
    End Function

    ''' <summary>
    ''' "!" is unary and looks only at the right operand: 1 when it is zero, else 0. An unknown
    ''' operator leaves answer as it was but still returns True.
    ''' </summary>
    Private Function EvalExpression(ByVal left As String, ByVal op As String, ByVal right As String, ByRef answer As String, ByRef errorMessage As String) As Boolean
        Select Case op
            Case "+" : answer = CStr(Val(left) + Val(right))
            Case "-" : answer = CStr(Val(left) - Val(right))
            Case "*" : answer = CStr(Val(left) * Val(right))
            Case "!" : answer = If(Val(right) = 0, "1", "0")
        End Select
        Return True
    End Function

    ''' <summary>
    ''' The Boolean from calculate is dropped, so a failed calculation shows up only through
    ''' errorMessage or an empty result.
    ''' </summary>
    Private Function Evaluate(text As String, ByRef errorMessage As String) As String
        Dim result As String = ""
        CExpression.parseExpression(text).calculate(result, errorMessage, AddressOf EvalSymbol, AddressOf EvalExpression)
        Return result
    End Function

    <Test>
    Public Sub ExpressionHonoursPrecedenceParenthesesAndLeftGrouping()
        Dim errorMessage As String = ""
        ' a is 5, so 5*3 = 15 is taken before adding 2, giving 17; without precedence it would be
        ' 21, as the next line forces with parentheses.
        Assert.AreEqual("17", Evaluate("2+a*3", errorMessage))
        Assert.AreEqual("21", Evaluate("(2+a)*3", errorMessage))
        ' Left grouping gives (8-2)-1 = 5; grouping from the right would give 8-(2-1) = 7.
        Assert.AreEqual("5", Evaluate("8-2-1", errorMessage))
        Assert.AreEqual("1", Evaluate("!(a-5)", errorMessage))
        Assert.AreEqual("8", Evaluate("8-2+2", errorMessage))
        Assert.AreEqual("11", Evaluate("1+2*3+4", errorMessage))
        ' !a is !5 = 0, and !0 = 1.
        Assert.AreEqual("1", Evaluate("!!a", errorMessage))
        Assert.AreEqual("", errorMessage)
    End Sub

    <Test>
    Public Sub ExpressionReportsAnUnknownSymbol()
        Dim errorMessage As String = ""
        Dim result As String = ""
        ' "b" fails in EvalSymbol, so calculate returns False and passes that message through.
        Assert.IsFalse(CExpression.parseExpression("b+1").calculate(result, errorMessage, AddressOf EvalSymbol, AddressOf EvalExpression))
        Assert.AreEqual("unknown symbol b", errorMessage)
    End Sub

    Private WithEvents Tasks As CTaskScheduler
    Private Started As New List(Of String)

    Private Sub Tasks_StartTask(ByVal ID As Object, ByVal AuxData As Object, ByRef Completed As Boolean) Handles Tasks.StartTask
        Started.Add(CStr(ID))
        ' A job with "finish" data ends itself through TaskCompleted; any other job ends by
        ' setting Completed.
        If CStr(AuxData) = "finish" Then Tasks.TaskCompleted(ID) Else Completed = True
    End Sub

    <Test>
    Public Sub TaskSchedulerRunsEveryRegisteredJobOnce()
        Dim a As String = "a", b As String = "b", c As String = "c"
        Tasks = New CTaskScheduler
        ' A job that reports its own end counts once
        Tasks.RegisterTask(a, "finish")
        Tasks.RegisterTask(b)
        Tasks.ExecuteNextTask()
        Assert.IsTrue(Tasks.TaskReadyToExecute)
        ' A finished job registered again runs again before the list is emptied
        Tasks.RegisterTask(a, , , False)
        Tasks.RegisterTask(c)
        Tasks.ExecuteNextTask()
        Tasks.ExecuteNextTask()
        Tasks.ExecuteNextTask()
        Assert.AreEqual({"a", "a", "b", "c"}, Started.ToArray())
    End Sub

    <Test>
    Public Sub PackerWritesAndReadsTheDeviceByteOrder()
        Dim data(5) As Byte
        Dim bigEndian As New CPacketPacker(True)
        ' The big-endian packer puts the most significant byte first: the 32-bit value fills bytes
        ' 1 to 4 and the 16-bit value fills 5 and 6.
        bigEndian.PackValueForDevice(data, 0, CUInt(&H1020304))
        bigEndian.PackValueForDevice(data, 4, CUShort(&H506))
        CollectionAssert.AreEqual(New Byte() {1, 2, 3, 4, 5, 6}, data)
        ' Four bytes worth 10 come out ten seconds after the expected base time in either byte
        ' order.
        Assert.AreEqual(#1/1/1970 12:00:10 AM#, bigEndian.UnpackJulianDate(New Byte() {0, 0, 0, 10}, 0))
        Assert.AreEqual(#1/1/1970 12:00:10 AM#, New CPacketPacker(False).UnpackJulianDate(New Byte() {10, 0, 0, 0}, 0))
    End Sub

End Class
