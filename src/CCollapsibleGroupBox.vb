''' <summary>
''' Turns a GroupBox into a collapsible section by blanking its own caption and placing a new Label
''' above it that shows the text and an expand or collapse image; clicking the label shows or hides
''' the group box. The wrappers form a doubly linked list through the sibling fields. Whenever one
''' moves or changes height, it sets the next one's Top to its own Bottom, and that cascades down
''' the list so the sections stay stacked. WrapGroupBoxes builds such a list from the group boxes in
''' a panel, in top-to-bottom order, and returns the head. When a CTextRecord is attached, each
''' box's expanded state is read from it while wrapping and written back on every toggle.
''' </summary>
Public Class CCollapsibleGroupBox
    'a collapsible groupbox is made from two Windows Forms controls: (1) a normal GroupBox and (2) a normal Label
    'GroupBox styling determine the style of control
    'Label styling determines the style of caption, whcich consists of:
    ' - text (text on the caption must be same as the text of the GroupBox)
    ' - font
    ' - foreground/background colors
    ' - height (top right will be taken from groupbox)

    '===========================================================
    '===========================================================
    'private member variables

    Private _caption As String = ""
    ''' <summary>
    ''' True means only the caption label is shown; the constructor starts every box collapsed.
    ''' </summary>
    Private _collapsed As Boolean
    '------------------------------
    'private references to controls
    Private _groupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on the click handler can hook the label's
    ''' Click event.
    ''' </summary>
    Private WithEvents _lbTitle As System.Windows.Forms.Label

    ''' <summary>
    ''' Record that holds the expanded flag; while it is Nothing, toggling changes nothing outside
    ''' the form.
    ''' </summary>
    Public SettingsPersistent As CTextRecord

    ''' <summary>
    ''' The box placed directly below this one, which is repositioned whenever this one's Bottom
    ''' changes.
    ''' </summary>
    Protected _siblingNext As CCollapsibleGroupBox
    Protected _siblingPrev As CCollapsibleGroupBox

    '===========================================================
    '===========================================================
    'constants

    Private Const IMAGE_KEY_COLLAPSE As String = "collapse"
    Private Const IMAGE_KEY_EXPAND As String = "expand"
    Private Const VerticalSpace As Integer = 1
    Private Const FLAG_EXPANDED As String = "X"
#Region "constructors"
    ''' <summary>
    ''' The new label copies its styling, parent and left edge from the template, and the group box
    ''' is shifted to that same left edge so the caption and body line up. Both controls stay hidden
    ''' until Show is called.
    ''' </summary>
    Public Sub New(ByVal groupBox As GroupBox, ByVal lbTitleTemplate As Label)

        _groupBox = groupBox

        _caption = groupBox.Text
        _heightExpanded = groupBox.Height
        _collapsed = True

        _lbTitle = New Label()
        With _lbTitle
            .Parent = lbTitleTemplate.Parent
            .Text = _caption
            .Font = lbTitleTemplate.Font
            .TextAlign = lbTitleTemplate.TextAlign
            .BorderStyle = lbTitleTemplate.BorderStyle
            .Height = lbTitleTemplate.Height
            .Width = _groupBox.Width
            .Left = lbTitleTemplate.Left
            .BackColor = lbTitleTemplate.BackColor
            .ForeColor = lbTitleTemplate.ForeColor

            .ImageList = lbTitleTemplate.ImageList
            .ImageAlign = lbTitleTemplate.ImageAlign
            .Cursor = lbTitleTemplate.Cursor

            _groupBox.Left = .Left
            .Visible = False

        End With

        With _groupBox
            ' The caption now lives on the label, so the group box's own text is cleared to avoid
            ' showing it twice.
            .Text = ""
            .Visible = False
        End With

        UpdateImage()

    End Sub
#End Region
#Region "image"
    Private Sub UpdateImage()
        ' The image is looked up by key in the ImageList copied from the template, so that list
        ' must contain both keys.
        _lbTitle.ImageKey = IIf(_collapsed, IMAGE_KEY_COLLAPSE, IMAGE_KEY_EXPAND)
    End Sub
#End Region

#Region "title"
    ''' <summary>
    ''' top of caption
    ''' </summary>
    ''' <returns></returns>
    Public Property Top As Integer
        Get
            Return _lbTitle.Top
        End Get
        Set(ByVal value As Integer)
            ' The group box is placed directly under the label. For example, a top of 10 and a
            ' label height of 20 put the group box at 30.
            _lbTitle.Top = value
            _groupBox.Top = _lbTitle.Top + _lbTitle.Height
            AdjustNextSiblingPosition()
        End Set
    End Property
    Public Property Left As Integer
        Get
            Return _lbTitle.Left
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    Public ReadOnly Property Bottom As Integer
        Get
            Return Me.Top + Me.Height
        End Get
    End Property
    Public ReadOnly Property Height As Integer
        Get
            ' Only the label counts while collapsed. With a label height of 20 and a group box
            ' height of 100, this gives 21 collapsed or 121 expanded, the extra 1 being
            ' VerticalSpace.
            If _collapsed Then
                Return _lbTitle.Height + VerticalSpace
            Else
                Return _lbTitle.Height + _groupBox.Height + VerticalSpace
            End If
        End Get
    End Property
#End Region
#Region "height"
    '===========================================================
    '===========================================================
    'height
    '===========================================================
    Private _heightExpanded As Integer
    Public Property Expanded As Boolean
        Get
            Return Not _collapsed
        End Get
        Set(ByVal expanded As Boolean)
            Me.Collapsed = Not expanded
        End Set
    End Property
#End Region
#Region "collapse"
    '===========================================================
    '===========================================================
    'collapse
    '===========================================================

    Public Property Collapsed As Boolean
        Get
            Return _collapsed
        End Get
        Set(ByVal value As Boolean)
            ' Setting the same value again does nothing, so no repositioning or saving happens.
            If value = _collapsed Then
                Exit Property
            End If
            _collapsed = value
            If _collapsed = True Then
                _groupBox.Visible = False
            Else
                _groupBox.Visible = True
            End If
            UpdateImage()
            ' The height has just changed, so the boxes below are moved to the new Bottom before
            ' the state is saved.
            AdjustNextSiblingPosition()
            PersistCollapseState()
        End Set
    End Property
#End Region
#Region "siblings"
    '===========================================================
    '===========================================================
    'siblings
    '===========================================================
    Private Sub AdjustNextSiblingPosition()
        If _siblingNext IsNot Nothing Then
            _siblingNext.Top = Me.Bottom
        End If
    End Sub
    Public Property siblingNext As CCollapsibleGroupBox
        Get
            Return _siblingNext
        End Get
        Set(value As CCollapsibleGroupBox)
            ' Setting the next box also sets that box's back link, so both directions stay
            ' consistent.
            If value Is _siblingNext Then Exit Property
            _siblingNext = value
            _siblingNext._siblingPrev = Me
            AdjustNextSiblingPosition()
        End Set
    End Property
    Public Property SiblingPrev As CCollapsibleGroupBox
        Get
            Return _siblingPrev
        End Get
        Set(value As CCollapsibleGroupBox)
            If value Is _siblingPrev Then Exit Property
            ' Delegates to the other box's siblingNext setter, which sets both links and moves
            ' this box below value.
            value.siblingNext = Me
        End Set
    End Property
    ''' <summary>
    ''' Follows the prev or next links until it reaches a box that has none, and returns that end of
    ''' the list.
    ''' </summary>
    Private Function ReturnHeadTailSibling(ByVal headSibling As Boolean) As CCollapsibleGroupBox
        Dim c As CCollapsibleGroupBox = Me
        If headSibling Then
            While c._siblingPrev IsNot Nothing
                c = c._siblingPrev
            End While
        Else
            While c._siblingNext IsNot Nothing
                c = c._siblingNext
            End While
        End If
        Return c
    End Function
    Public Property SiblingHead As CCollapsibleGroupBox
        Get
            Return ReturnHeadTailSibling(True)
        End Get
        Set(value As CCollapsibleGroupBox)
            Dim head As CCollapsibleGroupBox = ReturnHeadTailSibling(True)
            If value Is head Then Exit Property
            ' Unlinks value from where it was, joining its neighbours and closing the gap by
            ' moving the boxes below up.
            If value._siblingPrev IsNot Nothing Then
                ' Takes value out of its current place before it becomes the head.
                value._siblingPrev._siblingNext = value._siblingNext
                If value._siblingNext IsNot Nothing Then value._siblingNext._siblingPrev = value._siblingPrev
                value._siblingPrev.AdjustNextSiblingPosition()
                value._siblingPrev = Nothing
                value._siblingNext = Nothing
            End If
            With head
                ' Puts value in front of the current head, making it the new head and
                ' pushing the old head below it.
                .SiblingPrev = value
            End With
        End Set
    End Property
#End Region
#Region "show"
    '===========================================================
    '===========================================================
    'show
    '===========================================================
    Public Sub Show()
        _lbTitle.Visible = True
        If _collapsed = False Then
            _groupBox.Visible = True
        End If
    End Sub
    Public Sub ShowAll()
        ' Starts from the head so that every box in the list is shown, whichever box this was
        ' called on.
        Dim c As CCollapsibleGroupBox = Me.SiblingHead
        While c IsNot Nothing
            c.Show()
            c = c.siblingNext
        End While
    End Sub
#End Region
#Region "persistence"

    Public ReadOnly Property FieldNamePersistentFlags As String
        Get
            ' Key under which the flag is stored. A group box named gbOptions gives CGBgbOptions,
            ' so boxes with the same name would share one flag.
            Return "CGB" + _groupBox.Name
        End Get
    End Property

    Private Sub PersistCollapseState()
        If Me.SettingsPersistent IsNot Nothing Then
            ' Stores the expanded state, the inverse of _collapsed, under flag X.
            Me.SettingsPersistent.SetFlagState(Me.FieldNamePersistentFlags, FLAG_EXPANDED, Not _collapsed)
            SaveSettingsToFile()
        End If
    End Sub
#End Region
#Region "init and wrap groupboxes"
    ''' <summary>
    ''' Wraps only GroupBoxes that are direct children of container. Returns the head of the new
    ''' list, or Nothing when there are none.
    ''' </summary>
    Public Shared Function WrapGroupBoxes(ByVal container As Panel,
                                                     ByVal labelTemplate As Label,
                                                     Optional ByVal SettingsPersistent As CTextRecord = Nothing) As CCollapsibleGroupBox

        'get groupboxes in container
        'and find max width among the groupboxes
        Dim maxWidth As Integer = 0
        Dim lGroupBox As New List(Of GroupBox)
        For Each ctl As Control In container.Controls
            If TypeOf ctl Is GroupBox Then
                If ctl.Width > maxWidth Then
                    maxWidth = ctl.Width
                End If
                ' All group boxes are later set to this widest width so that the stacked sections
                ' line up.
                lGroupBox.Add(ctl)
            End If
        Next
        'sort by Top (position in container)
        lGroupBox.Sort(Function(g1 As GroupBox, g2 As GroupBox)
                           If g1.Top < g2.Top Then
                               Return -1
                           ElseIf g1.Top > g2.Top Then
                               Return 1
                           Else
                               Return 0
                           End If
                       End Function)
        'iterate through list of groupbox and populate list of CCollapsibleGroupBox (c)
        Dim c1 As CCollapsibleGroupBox = Nothing
        If lGroupBox.Count > 0 Then
            Dim c As CCollapsibleGroupBox = Nothing
            For Each g As GroupBox In lGroupBox
                g.Width = maxWidth
                If c1 Is Nothing Then
                    c1 = New CCollapsibleGroupBox(g, labelTemplate)
                    With c1
                        ' Only the head is placed explicitly, at the template's position; every
                        ' later box is placed by the siblingNext setter below the previous one.
                        .Top = labelTemplate.Top
                        .Left = labelTemplate.Left
                    End With
                    c = c1
                Else
                    c.siblingNext = New CCollapsibleGroupBox(g, labelTemplate)
                    c = c.siblingNext
                End If
                If SettingsPersistent IsNot Nothing Then
                    c.SettingsPersistent = SettingsPersistent
                    ' Sets the field directly rather than the Collapsed property, so restoring the
                    ' state does not save it back or move the boxes again.
                    c._collapsed = Not SettingsPersistent.ReturnFlagState(c.FieldNamePersistentFlags, FLAG_EXPANDED)
                    c.UpdateImage()
                End If
            Next
            ' Shows every box once they are all linked; group boxes restored as expanded become
            ' visible here.
            c1.ShowAll()
        End If

        Return c1

    End Function

#End Region
#Region "events"
#Region "click caption"
    Private Sub _lbTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _lbTitle.Click
        ' Toggling through the property updates visibility, the image and the boxes below, and
        ' saves the state.
        Collapsed = Not Collapsed
    End Sub
#End Region
#End Region
End Class
