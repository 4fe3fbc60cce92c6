''' <summary>
''' A node of the expression tree. A literal keeps its digits in valCalculated, a symbol keeps its
''' name in valSymbol, and an operator node keeps op with its child expressions. "!" uses only
''' expr2.
''' </summary>
Public Class CExpression

    'need a symbol for a constant value, like a numeric amount or a text value

    '<scale>1.2+gwp:1000 


    Private Const TOKEN_TYPE_SYMBOL = "SYM"
    Private Const TOKEN_TYPE_NUMBER = "NUM"
    Private Const TOKEN_TYPE_OPERATOR = "OP"
    Private Const TOKEN_TYPE_EXPRESSION = "EXPR"

    Public valSymbol As String 'because this is an expression class, this holds the symbol 
    Public valCalculated As String 'and this holds the value that we stored during calculate (could be literal, might not be)
    Public expr1 As CExpression  'expression on left
    Public op As String 'operator
    Public expr2 As CExpression 'expression on right

    ''' <summary>
    ''' calculate ignores the Boolean results of these routines. Evaluation stops only on a
    ''' non-empty errorMessage, so an implementation must set it to report failure.
    ''' </summary>
    Public Delegate Function delEvalSymbol(ByVal valueSymbol As String, ByRef valueLiteral As String, ByRef errorMessage As String) As Boolean 'for expression containing a symbol
    Public Delegate Function delEvalExpression(ByVal valueLiteral1 As String, ByVal op As String, ByVal valueLiteral2 As String, ByRef valueAnswer As String, ByRef errorMessage As String) As Boolean 'for expressions containing other expressions and/or operators

    Private Shared op_not As String = "!"

    ''' <summary>
    ''' errorMessage must be "" on entry, otherwise nothing is evaluated and False is returned. Each
    ''' visited node stores its result in the field valCalculated, so toString afterwards shows
    ''' results rather than structure.
    ''' </summary>
    Public Function calculate(ByRef valCalculated As String, ByRef errorMessage As String, ByRef delegateEvalSymbol As delEvalSymbol, ByRef delegateEvalExpression As delEvalExpression) As Boolean
        Dim valLeft As String = ""
        Dim valRight As String = ""

        ' Runs once; the Exit Do at the end leaves it.
        Do 'begin wrapper

            If errorMessage = "" Then
                ' A symbol is looked up again on every call, even if an earlier call stored a
                ' value.
                If valSymbol <> "" Then
                    delegateEvalSymbol(valSymbol, Me.valCalculated, errorMessage)
                ElseIf isExpression Then
                    If errorMessage = "" And op = "" Then
                        errorMessage = "Missing operator"
                    End If
                    ' For "!" expr1 is Nothing, so valLeft stays "" and the expression routine
                    ' receives "" as its left operand.
                    If errorMessage = "" And expr1 IsNot Nothing Then
                        expr1.calculate(valLeft, errorMessage, delegateEvalSymbol, delegateEvalExpression)
                    End If
                    If errorMessage = "" And expr2 IsNot Nothing Then
                        expr2.calculate(valRight, errorMessage, delegateEvalSymbol, delegateEvalExpression)
                    End If
                    If errorMessage = "" Then
                        delegateEvalExpression(valLeft, op, valRight, Me.valCalculated, errorMessage)
                    End If
                ElseIf Me.valCalculated <> "" Then
                    valCalculated = Me.valCalculated
                Else
                    errorMessage = "literal value not stored in non-expression or non-symbol"
                End If
            End If

            If errorMessage = "" Then
                valCalculated = Me.valCalculated
            End If

            Exit Do
        Loop 'end wrapper
        Return errorMessage = ""
    End Function

    ''' <summary>
    ''' True for an operator still sitting bare in the flat list; parseExpression uses it to tell
    ''' whether a neighbour can be taken as an operand.
    ''' </summary>
    Public ReadOnly Property isOperator As Boolean
        Get
            Return op <> "" And expr1 Is Nothing And expr2 Is Nothing
        End Get
    End Property

    Public ReadOnly Property isExpression As Boolean
        Get
            Return op <> "" And (expr1 IsNot Nothing Or expr2 IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Failure is signalled by returning Nothing. errorMessage is ByVal, so any message set here
    ''' never reaches the caller.
    ''' </summary>
    Public Shared Function parseExpression(ByVal text As String, Optional ByVal operators As String = "!*/+-", Optional ByVal errorMessage As String = "") As CExpression
        Dim i As Integer = 0
        Dim tokenText As String = ""
        Dim tokenType As String = ""
        Dim newExpr As New CExpression
        Dim a As New List(Of CExpression)

        'first pass, identifies symbols and numeric values 
        'and other operators but does not separate expressions into new nested expressions
        'creates outer-most expression from the input text, but doesn't parse inside the parenthesis to make a nested expression (if at all)
        Do While parseToken(text, i, tokenText, tokenType, errorMessage)
            ' Example: "gwp * (a+2)" gives SYM gwp, OP *, and EXPR "a+2", which is parsed
            ' recursively into a single node.
            Select Case tokenType
                Case TOKEN_TYPE_NUMBER
                    newExpr = New CExpression
                    newExpr.valCalculated = tokenText 'literal values always go in here, prior to calculation
                    a.Add(newExpr)
                Case TOKEN_TYPE_OPERATOR 'the text is an operator
                    newExpr = New CExpression
                    newExpr.op = tokenText
                    a.Add(newExpr)
                Case TOKEN_TYPE_SYMBOL 'the text is a symbol
                    newExpr = New CExpression
                    newExpr.valSymbol = tokenText
                    a.Add(newExpr)
                Case TOKEN_TYPE_EXPRESSION 'the text is a parenthesized expression
                    newExpr = parseExpression(tokenText, operators, errorMessage)
                    If newExpr Is Nothing Then
                        errorMessage = String.Format("failed to parse expression: {0}", tokenText)
                    Else
                        a.Add(newExpr)
                    End If
                Case Else
                    errorMessage = String.Format("Unhandled token type [{0}]: {1}", tokenType, tokenText)
            End Select
            If errorMessage <> "" Then
                Exit Do
            End If
        Loop

        'now we have a list of expressions and operators in a string array 
        'now try to create nested expressions out of the existing non-nested expressions in the array
        'assumes that you want to nest all operators and nothing has been pre-nested
        Dim i2 As Integer
        Dim currentOperator As String

        For i = 0 To operators.Length
            If i < operators.Length Then
                currentOperator = operators(i)
            Else
                currentOperator = ""
            End If
            ' Scanning left to right within a pass groups repeated operators leftwards, so "8-2-1"
            ' becomes ((8-2)-1).
            i2 = 0
            Do While i2 < a.Count
                If (currentOperator <> "" And a(i2).isOperator And opLevel(a(i2).op) = opLevel(currentOperator)) Or (currentOperator = "" And a(i2).isOperator) Then 'we have found an operator that matches the current filter (or at least is a non-nested operator)
                    If currentOperator = op_not Then 'this is a unary operator which negates (NOT).  Applies to the expression to the right of it only.
                        If i2 < a.Count - 1 Then
                            If Not a(i2 + 1).isOperator Then
                                a(i2).expr2 = a(i2 + 1) 'set the expression to the right of the not operator to the expression to the right of the operator
                                a.RemoveAt(i2 + 1) 'scrunch (it's auto renumbered)
                                If i2 > 0 AndAlso a(i2 - 1).isOperator AndAlso a(i2 - 1).op = op_not Then
                                    i2 -= 2 'a not to the left waited for this one; revisit it next
                                End If
                            ElseIf a(i2 + 1).op = op_not Then
                                'the not to the right is bound first; this one is revisited afterwards
                            Else
                                errorMessage = String.Format("expected expression to right of operator [{0}]", currentOperator)
                            End If
                        Else
                            errorMessage = String.Format("expected expression to right of operator [{0}]", currentOperator)
                        End If
                    Else 'this is a binary operator which applies to the expression on the right and the left of it (i2-1 and i2+1) e.g, A or B or A>B; where A and B could be values or expressions
                        ' An operator at either end of the list is left bare without an error
                        ' here; the final count check reports it.
                        If i2 > 0 And i2 < a.Count - 1 Then
                            If Not a(i2 - 1).isOperator Then
                                If Not a(i2 + 1).isOperator Then
                                    With a(i2)
                                        .expr1 = a(i2 - 1) 'set the expression to the left of the binary operator to the expression that was to the left of the operator
                                        .expr2 = a(i2 + 1) 'set the expression to the right of the binary operator to the expression that was to the right of the operator
                                    End With
                                    a.RemoveAt(i2 + 1) 'scrunch (this is auto renumbered) i2+1 removed
                                    a.RemoveAt(i2 - 1) 'scrunch (this is auto renumbered) i2-1 removed
                                    ' The combined node now sits at i2-1. Stepping back means the
                                    ' increment below moves just past it, so it can become the
                                    ' left operand of the next matching operator.
                                    i2 -= 1
                                Else
                                    errorMessage = String.Format("expected expression to right of operator [{0}]", currentOperator)
                                End If
                            Else
                                errorMessage = String.Format("expected expression to left of operator [{0}]", currentOperator)
                            End If
                        End If
                    End If
                End If

                i2 += 1
            Loop
        Next
        newExpr = Nothing
        If errorMessage = "" Then
            ' Anything other than exactly one node left means some operator never got its
            ' operands.
            If a.Count = 1 Then
                newExpr = a(0)
            Else
                errorMessage = String.Format("failed to parse expression: {0}", text)
            End If
        End If
        Return newExpr
    End Function

    ''' <summary>
    ''' Operators of equal precedence share a level so one pass groups them left to right.
    ''' </summary>
    Private Shared Function opLevel(ByVal opText As String) As String
        Select Case opText
            Case "*", "/"
                Return "*"
            Case "+", "-"
                Return "+"
            Case Else
                Return opText
        End Select
    End Function

    Public Overrides Function toString() As String
        Dim result As String = ""
        ' A stored value wins over structure, so after calculate an expression prints only its
        ' result.
        If valCalculated <> "" Then
            result = valCalculated
            If valSymbol <> "" Then
                result = valSymbol & ":" & valCalculated
            End If
        ElseIf valSymbol <> "" Then
            result = valSymbol
        ElseIf isExpression Then
            result = "("
            If expr1 IsNot Nothing Then
                result &= expr1.toString
            End If
            result &= op
            If expr2 IsNot Nothing Then
                result &= expr2.toString
            End If
            result &= ")"
        ElseIf isOperator Then
            ' An operator that never received operands.
            result = "[?" & op & "?]"
        Else
            result = "<?>"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads one token starting at i and leaves i on the first character not consumed, so the next
    ''' call resumes there. Returns False when only whitespace remains.
    ''' </summary>
    Private Shared Function parseToken(ByRef Text As String, ByRef i As Integer, ByRef tokenText As String, ByRef tokenType As String, ByRef errorMessage As String) As Boolean
        Dim c As String 'character at position i
        Dim iDepth As Integer = 0
        Dim cIsDigit, cIsAlphaNumeric, cIsAlpha, cIsWhiteSpace, charIsNeeded As Boolean

        tokenText = ""
        Do While Not (i > Text.Length) 'allow us to be just OUTSIDE the text length so that we can run this code after the end of the text and break out (we're not going anywhere later)
            If i < Text.Length Then
                c = Text(i)
                cIsDigit = c >= "0" And c <= "9"
                cIsAlpha = (c >= "a" And c <= "z") Or (c >= "A" And c <= "Z") Or (c = "_")
                cIsAlphaNumeric = cIsAlpha Or cIsDigit
                cIsWhiteSpace = ((c = " ") Or (c = vbTab))
                charIsNeeded = False
                If iDepth = 0 Then
                    If Not cIsWhiteSpace Then
                        charIsNeeded = True
                        If tokenText = "" Then
                            If cIsDigit Then
                                tokenType = TOKEN_TYPE_NUMBER
                            ElseIf cIsAlpha Then
                                tokenType = TOKEN_TYPE_SYMBOL
                            Else
                                ' The outer brackets are not kept in tokenText; only the inner
                                ' text is returned for recursive parsing. If the closing bracket
                                ' is missing, the rest of the text becomes the inner text.
                                If c = "(" Then
                                    tokenType = TOKEN_TYPE_EXPRESSION
                                    iDepth = 1
                                    charIsNeeded = False
                                Else
                                    tokenType = TOKEN_TYPE_OPERATOR
                                End If
                            End If
                        Else
                            Select Case tokenType
                                Case TOKEN_TYPE_NUMBER
                                    ' Numbers are runs of digits only; any other character ends
                                    ' the token.
                                    If Not cIsDigit Then
                                        charIsNeeded = False
                                    End If
                                Case TOKEN_TYPE_SYMBOL
                                    If Not cIsAlphaNumeric Then
                                        charIsNeeded = False
                                    End If
                                ' Operators are always a single character, so "<=" comes back as
                                ' two tokens.
                                Case TOKEN_TYPE_OPERATOR
                                    charIsNeeded = False
                                Case Else
                                    charIsNeeded = False
                            End Select
                        End If
                    Else
                        charIsNeeded = False
                    End If
                Else
                    charIsNeeded = True
                    If c = "(" Then
                        iDepth += 1
                    ElseIf c = ")" Then
                        iDepth -= 1
                        If iDepth = 0 Then
                            charIsNeeded = False
                            ' Steps past ")" here because the Exit Do below skips the usual
                            ' increment.
                            i += 1
                        End If
                    End If
                End If
                If charIsNeeded Then
                    tokenText &= c
                ElseIf Not tokenText = "" Then
                    ' Leaves i on the terminating character so the next call reads it again.
                    Exit Do
                End If
            End If
            i += 1
        Loop
        Return Not tokenText = ""
    End Function

    ''' <summary>
    ''' True for both literal and symbol nodes, since neither has children or an op.
    ''' </summary>
    Public ReadOnly Property isValue As Boolean
        Get
            Return expr1 Is Nothing And expr2 Is Nothing And op = ""
        End Get
    End Property

End Class
