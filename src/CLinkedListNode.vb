''' <summary>
''' A doubly linked node. Any node can reach both ends by walking its links, so no separate list
''' object is kept.
''' </summary>
Public Class CLinkedListNode

    Public NextNode As CLinkedListNode = Nothing
    Public PrevNode As CLinkedListNode = Nothing

    Public Property FirstNode As CLinkedListNode
        Get
            ' Links must not form a cycle, or this walk never ends; the same holds for the
            ' LastNode walk.
            Dim Node As CLinkedListNode = Me

            While (Node.PrevNode IsNot Nothing)
                Node = Node.PrevNode
            End While

            Return Node
        End Get

        Set(value As CLinkedListNode)

            ' Places value before the current first node. If value already is the first node,
            ' nothing changes.
            Dim FirstNode As CLinkedListNode = Me.FirstNode

            ' Set new FirstNode as the new previous FirstNode's PrevNode
            If Not (FirstNode Is value) Then
                FirstNode.PrevNode = value
                value.NextNode = FirstNode
            End If

        End Set
    End Property

    Public Property LastNode As CLinkedListNode
        Get
            Dim Node As CLinkedListNode = Me

            While (Node.NextNode IsNot Nothing)
                Node = Node.NextNode
            End While

            Return Node

        End Get

        Set(value As CLinkedListNode)

            Dim LastNode As CLinkedListNode = Me.LastNode

            ' Set new LastNode as the new previous LastNode's NextNode
            If Not (LastNode Is value) Then
                LastNode.NextNode = value
                value.PrevNode = LastNode
            End If

        End Set
    End Property

    ''' <summary>
    ''' Node's links are set from Me.NextNode before Me.NextNode is overwritten. Returning Node lets
    ''' calls be chained.
    ''' </summary>
    Public Function LinkNext(ByVal Node As CLinkedListNode) As CLinkedListNode

        ' Tell the node what its adjacent nodes are
        Node.NextNode = Me.NextNode
        Node.PrevNode = Me

        ' Tell the next node (if there is one) that its previous node is the new node!
        If (Me.NextNode IsNot Nothing) Then Me.NextNode.PrevNode = Node

        ' Make this node's NextNode the new node
        Me.NextNode = Node

        ' Return new node
        Return Node

    End Function

    Public Function LinkPrev(ByVal Node As CLinkedListNode) As CLinkedListNode

        ' Tell the node what its adjacent nodes are
        Node.NextNode = Me
        Node.PrevNode = Me.PrevNode

        ' Tell the previous node (if there is one) that its NextNode is the new node
        If Me.PrevNode IsNot Nothing Then Me.PrevNode.NextNode = Node

        ' Tell this node that its previous node is the new node
        Me.PrevNode = Node

        ' Return new node
        Return Node

    End Function

    ''' <summary>
    ''' A lone node with no neighbours is not linked; one neighbour on either side is enough.
    ''' </summary>
    Public ReadOnly Property IsLinked As Boolean
        Get
            Return Not (Me.PrevNode Is Nothing And
                        Me.NextNode Is Nothing)
        End Get
    End Property

End Class
