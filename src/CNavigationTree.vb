' Drives the enabled and visible state of TreeView nodes from small boolean rule texts. Each
' registered node carries rules such as "visible:expr;enabled:expr", parsed by CExpression with
' the operators !, * and +. updateTreeNodePropertyStates evaluates every rule, calling back into
' evalNavNodeSymbol to turn symbol names into "1" or "0" and into evalNavNodeExpression to combine
' them. A false enabled rule greys and collapses the node, and a false visible rule detaches it
' from its parent, which was captured at registration so that a later true result can re-attach
' it.
Option Explicit On
Option Strict On

Public Class CNavigationTree

#Region "constants"
    Private Const PROPERTY_RULE_OPERATORS As String = "!*+" '! = NOT, * = AND, + = OR
    Private Const SYMBOL_VDS As String = "VDS"
    Private Const SYMBOL_VDS3000 As String = "VDS3000"
    Private Const SYMBOL_VDS4000 As String = "VDS4000"
    Private Const SYMBOL_845 As String = "845"
    Private Const SYMBOL_846 As String = "846"
    Private Const SYMBOL_INLINE As String = "INLINE"
    Private Const SYMBOL_CONNECTED As String = "CONNECTED"
    Private Const SYMBOL_CAN_CALIBRATE As String = "CAN_CALIBRATE"
    Private Const SYMBOL_HAS_ALARMS As String = "HAS_ALARMS"

    ''' <summary>
    ''' Boolean results travel between the parser and these callbacks as the text "1" or "0".
    ''' </summary>
    Private Const STR_TRUE As String = "1"
    Private Const STR_FALSE As String = "0"
#End Region

    Public tree As TreeView

    ''' <summary>
    ''' Pairs one tree node with its parsed rules, keyed by property name, and the parent it had
    ''' when it was registered.
    ''' </summary>
    Class CNavigationTreeNode
        Public treeView As TreeView
        Public node As TreeNode
        Public propertyRules As New Dictionary(Of String, CExpression)
        Public parentNode As TreeNode

        Public Sub New(ByVal treeNode As TreeNode, ByVal textPropertyRules As String, Optional ByRef errorMessage As String = "")
            errorMessage = ""

            node = treeNode
            parentNode = treeNode.Parent
            treeView = node.TreeView

            If textPropertyRules <> "" Then
                'break up all rules
                Dim rules() As String = Split(textPropertyRules, ";")
                ' Entries are separated by ; and each splits on : into name and expression; e.g.
                ' "visible:VDS*CONNECTED" stores the key "visible".
                For Each rules_item As String In rules

                    'break up individual rule into separate expressions
                    Dim expressions() As String = Split(rules_item, ":")
                    ' An entry needs exactly one colon and a non-empty, unique name, and the first
                    ' bad entry stops parsing. A trailing ; leaves an empty entry, which fails
                    ' this colon check.
                    If expressions.Length = 2 Then
                        Dim expr As CExpression
                        expr = CExpression.parseExpression(expressions(1), PROPERTY_RULE_OPERATORS, errorMessage)
                        If expressions(0) <> "" Then
                            If expr IsNot Nothing Then
                                If propertyRules.ContainsKey(expressions(0)) Then
                                    errorMessage = String.Format("property ({0}) already defined", expressions(0))
                                Else
                                    propertyRules.Add(expressions(0), expr)
                                End If
                            End If
                        Else
                            errorMessage = "property name not provided"
                        End If
                    Else
                        errorMessage = "too many full-colons (:) in property definition entry"
                    End If
                    If errorMessage <> "" Then
                        Exit For
                    End If
                Next
            End If

            ' The error is both shown and passed back through the ByRef errorMessage.
            If errorMessage <> "" Then AppMsgBox(errorMessage, MsgBoxStyle.Exclamation, "")
        End Sub
    End Class

    ''' <summary>
    ''' Only nodes whose rules parsed without error end up here.
    ''' </summary>
    Public nodesWithProperties As New List(Of CNavigationTreeNode)
    ''' <summary>
    ''' Cleared at the start of each update; evalNavNodeSymbol skips computing any symbol whose name
    ''' is already a key here.
    ''' </summary>
    Dim symbolValues As Dictionary(Of String, String) = New Dictionary(Of String, String)

    Public Sub New(ByVal tree As TreeView)
        Me.tree = tree
    End Sub

    ''' <summary>
    ''' The local errorMessage is filled by the node constructor; the node is kept and True returned
    ''' only when it stays empty.
    ''' </summary>
    Public Function registerTreeNodeWithProperties(ByVal node As TreeNode, ByVal textPropertyRules As String, Optional ByVal errorMessage As String = "") As Boolean
        Dim nodeWithProps As New CNavigationTreeNode(node, textPropertyRules, errorMessage)
        If errorMessage = "" Then
            nodesWithProperties.Add(nodeWithProps)
        End If
        Return errorMessage = ""
    End Function


    ''' <summary>
    ''' Re-evaluates every rule of every registered node and applies it. Only the keys enabled and
    ''' visible, in any case, are evaluated; an error does not stop the loop, and the message
    ''' returned is the last one met.
    ''' </summary>
    Public Function updateTreeNodePropertyStates(Optional ByRef errorMessage As String = "") As Boolean

        symbolValues.Clear()

        Dim textValAnswer As String = ""
        errorMessage = ""

        For Each nodeWithProps As CNavigationTreeNode In nodesWithProperties
            If nodeWithProps.node IsNot Nothing Then
                For Each item As String In nodeWithProps.propertyRules.Keys
                    ' Pipes around both strings make this a whole-word match, so a key such as
                    ' "enable" is not taken as enabled.
                    If InStr("|enabled|visible|", "|" & item & "|", CompareMethod.Text) > 0 Then
                        Dim expr As CExpression = nodeWithProps.propertyRules.Item(item)
                        Dim ruleError As String = ""
                        If expr.calculate(textValAnswer, ruleError, AddressOf evalNavNodeSymbol, AddressOf evalNavNodeExpression) Then
                            Select Case LCase(item)
                                Case "enabled"
                                    ' False greys the text and collapses the node; true restores
                                    ' the normal colour but leaves the node collapsed.
                                    If isTextValTrue(textValAnswer) = False Then
                                        nodeWithProps.node.Collapse()
                                        nodeWithProps.node.ForeColor = SystemColors.GrayText
                                    Else
                                        nodeWithProps.node.ForeColor = SystemColors.WindowText
                                    End If
                                Case "visible"
                                    If isTextValTrue(textValAnswer) = False Then
                                        ' Remove detaches the node. The stored parentNode lets the
                                        ' true branch add it back, at the end of the parent's
                                        ' children rather than in its old position.
                                        If nodeWithProps.node.Parent IsNot Nothing Then
                                            nodeWithProps.node.Remove()
                                        End If
                                    Else
                                        If nodeWithProps.node.Parent Is Nothing Then
                                            'add back to parent node
                                            nodeWithProps.parentNode.Nodes.Add(nodeWithProps.node)
                                        End If
                                    End If
                                Case Else
                                    errorMessage = String.Format("unhandled property ({0})", item)
                            End Select
                        Else
                            errorMessage = ruleError
                        End If
                    End If
                Next
            End If
        Next
        Return errorMessage = ""
    End Function

    ''' <summary>
    ''' Answers a symbol as "1" or "0" from the application's current device objects; unknown names
    ''' fail with an error.
    ''' </summary>
    Public Function evalNavNodeSymbol(ByVal textSymbol As String, ByRef textValue As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        If symbolValues.ContainsKey(textSymbol) = False Then
            Select Case textSymbol
                Case SYMBOL_845
                    textValue = ReturnTextBoolean(Inline845 IsNot Nothing)
                Case SYMBOL_846
                    textValue = ReturnTextBoolean(Inline846 IsNot Nothing)
                Case SYMBOL_VDS
                    textValue = ReturnTextBoolean(VDSDevice IsNot Nothing)
                Case SYMBOL_VDS3000
                    ' Revision 3 or below counts as VDS3000 and revision 4 or above as VDS4000, so
                    ' revision 3 gives VDS3000 "1" and VDS4000 "0".
                    textValue = ReturnTextBoolean(VDSDevice IsNot Nothing AndAlso Not VDSDevice.Device.HardwareRevision > 3)
                Case SYMBOL_VDS4000
                    textValue = ReturnTextBoolean(VDSDevice IsNot Nothing AndAlso Not VDSDevice.Device.HardwareRevision < 4)
                Case SYMBOL_CONNECTED
                    textValue = ReturnTextBoolean(IsRunningOk())
                Case SYMBOL_INLINE
                    textValue = ReturnTextBoolean(Inline845 IsNot Nothing Or Inline846 IsNot Nothing)
                Case SYMBOL_CAN_CALIBRATE
                    textValue = ReturnTextBoolean(GasMeter IsNot Nothing AndAlso GasMeter.CanCalibrate)
                Case SYMBOL_HAS_ALARMS
                    textValue = ReturnTextBoolean(GasMeter IsNot Nothing AndAlso GasMeter.CanDownloadAlarms)
                Case Else
                    errorMessage = String.Format("unhandled symbol ({0})", textSymbol)
            End Select
        End If

        Return errorMessage = ""
    End Function

    Private Function ReturnTextBoolean(ByVal val As Boolean) As String
        If val Then Return STR_TRUE Else Return STR_FALSE
    End Function
    Private Function isTextValTrue(ByVal val As String) As Boolean
        ' Only "0" and empty text read as false; any other text, e.g. "2", is true.
        If val = STR_FALSE Or val = "" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Combines two operand values, each first read through isTextValTrue. "!" is unary and looks
    ''' only at the second operand; * is AND, + is OR and ^ is XOR; any other operator fails.
    ''' </summary>
    Public Function evalNavNodeExpression(ByVal textVal1 As String, ByVal op As String, ByVal textVal2 As String, ByRef textValAnswer As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""

        Dim boolVal1 As Boolean = isTextValTrue(textVal1)

        Dim boolVal2 As Boolean = isTextValTrue(textVal2)

        Select Case op
            Case "!"
                textValAnswer = ReturnTextBoolean(Not boolVal2)
            Case "*"
                textValAnswer = ReturnTextBoolean(boolVal1 And boolVal2)
            Case "+"
                textValAnswer = ReturnTextBoolean(boolVal1 Or boolVal2)
            Case "^"
                textValAnswer = ReturnTextBoolean(boolVal1 Xor boolVal2)
            Case Else
                errorMessage = String.Format("unhandled operator ({0})", op)
        End Select
        Return errorMessage = ""
    End Function

End Class
