Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports VALRETEC.modGlobal
Imports System.Math
Imports System.DateTime
Imports System.Drawing

''' <summary>
''' Lays out labels and inputs top to bottom from a cursor inside ParentContainer, registers each
''' under a key, and moves values between controls and the caller's variables only through the
''' HandleValueTransfer event.
''' </summary>
Public Class CFormInputManager
    'Manage accessing (setting/getting) variables through a user-friendly GUI interface and a calling reference, which has a Key map value for coded variables

    Public Event HandleValueTransfer(Key As String, IsWritingToVariable As Boolean, ByRef Value As Object, ByRef Cancel As Boolean)
    'IsWritingToVariable is true if the object is going to be written to var ref (e.g. it's an input), and false if it is going to be read FROM var ref (it's a source for a label etc.)
    'Cancel - you can set to true to terminate this transfer (e.g. invalid data)

    Private Structure StructControlMapData
        Dim Control As Control
        Dim Key As String                                       'key name referenced to underlying variables linked to other handlers
        Dim PrefixText As String                                'text to prefix some kind of output to the user
        Dim PrevValue As Object                                 'We only transfer FROM all GUI items TO their underlying variables IF the value has changed ESPECIALLY for input items (as we then assume the user has made a inputted a new value, if it HAS actually changed)
        Dim ValueIfFail As Object                               'If there is no appropriate handler or the key has invalid association, then this is the value which will be retrieved
        Dim GroupName As String                                 'group name for adding to selected control groups which are refreshed once for efficiency, avoids constant refreshing
    End Structure

    Private Structure StructFormInputManagerGlobalData
        Dim CursorTopLeft As System.Drawing.Point               'Cursor top/left reference points
        Dim ControlCursor As Point                              'Where will we place the next control?
        Dim WidthLabel As Integer
        Dim HeightLabel As Integer
        Dim WidthInput As Integer
        Dim InputGapX As Integer
        Dim InputGapY As Integer
        Dim ParentContainer As Control                          'Typically a GroupBox in which the controls are embedded
        Dim RegisteredControls() As StructControlMapData        'Add all registed controls, then delete those which pertain to a specific instance
        Dim DefaultGroupName As String
    End Structure

    Const STR_NO_VALUE_AVAILABLE As String = "NO VALUE"

    Private GlobalData As StructFormInputManagerGlobalData

    ''' <summary>
    ''' Positions start at the given top/left; sizes and gaps are in pixels and can be changed
    ''' before controls are created.
    ''' </summary>
    Public Sub New(ByVal ParentContainer As Control, Optional DefaultTop As Integer = 0, Optional DefaultLeft As Integer = 0)
        With GlobalData
            .CursorTopLeft = New System.Drawing.Point(DefaultLeft, DefaultTop)
            .ControlCursor = .CursorTopLeft
            .WidthLabel = 100
            .WidthInput = 80
            .HeightLabel = 13
            .InputGapX = 5
            .InputGapY = 5
            ReDim .RegisteredControls(-1)               'Empty registry!
            .DefaultGroupName = ""
            .ParentContainer = ParentContainer
        End With
    End Sub

    ''' <summary>
    ''' Comparison ignores case, so "Speed" and "SPEED" count as the same key.
    ''' </summary>
    Public Function KeyIsUnique(ByVal Key As String) As Boolean
        'Key searches are case insensitive
        Dim K As Integer

        With GlobalData
            For K = 0 To .RegisteredControls.Length - 1
                If StrComp(.RegisteredControls(K).Key, Key, CompareMethod.Text) = 0 Then
                    Return False    'Found matching key value!
                End If
            Next
        End With

        'If we reach this point, then we have no duplicate key values
        Return True
    End Function

    Public Function CreateInputTextControls(ByVal LabelText As String, ByVal Key As String, Optional ByVal Flags As Integer = 0, Optional ByVal ValueIfFail As Object = Nothing) As Boolean
        ' Replaced with "" so the ToString calls below have an object to work on.
        If ValueIfFail Is Nothing Then ValueIfFail = ""
        If KeyIsUnique(Key) Then
            Dim LabelControl As New Label
            Dim TextBoxControl As New TextBox
            Dim CurrentElementIndex As Integer

            'With LabelText initialised below by parameters
            With LabelControl
                .Left = GlobalData.ControlCursor.X
                .Height = GlobalData.HeightLabel
                ' Centres the label on the text box: with a 20 pixel box and a 13 pixel label, the
                ' label sits (20 - 13) \ 2 = 3 pixels lower.
                .Top = GlobalData.ControlCursor.Y + (TextBoxControl.Height - LabelControl.Height) \ 2
                .Width = GlobalData.WidthLabel
                .Text = LabelText
                .Parent = GlobalData.ParentContainer
            End With

            With TextBoxControl
                'Next we need to initialise the text string (so that it is displayed initially
                .Left = LabelControl.Left + LabelControl.Width + GlobalData.InputGapX
                .Top = GlobalData.ControlCursor.Y
                .Width = GlobalData.WidthInput
                .Text = ReturnMappedValue(Key, ValueIfFail).ToString
                .Parent = GlobalData.ParentContainer
            End With

            'Submit control and corresponding map data
            With GlobalData
                ' The registry starts as a zero-length array, so the first control gets index 0
                ' and each later one the next index.
                CurrentElementIndex = .RegisteredControls.Length
                ReDim Preserve .RegisteredControls(CurrentElementIndex)         'N.B. We need to be careful here, in case the arraysize is zero

                With .RegisteredControls(CurrentElementIndex)
                    .Control = TextBoxControl
                    .Key = Key
                    ' Starts as "" rather than the shown text, so the first Enter or loss of focus
                    ' writes the initial value back through the event unless that value is empty.
                    .PrevValue = ""
                    .GroupName = GlobalData.DefaultGroupName    'default is setup as blank
                    .ValueIfFail = ValueIfFail.ToString
                End With
                ' Handlers find the registry entry through Tag; the index stays valid because this
                ' class only ever appends to the registry.
                TextBoxControl.Tag = CurrentElementIndex
                AddHandler TextBoxControl.LostFocus, AddressOf HandleControlLostFocus
                AddHandler TextBoxControl.KeyPress, AddressOf HandleControlKeyPress
                ' Advances by the text box height, the taller of the pair, plus the vertical gap.
                .ControlCursor.Y += TextBoxControl.Height + .InputGapY     'Update the cursor for the next control!
            End With

            Return True
        Else
            MsgBox("Duplicate key [" & Key & "] specified for TextBox controls")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Labels get no event handlers and are updated only by RefreshControls.
    ''' </summary>
    Public Function CreateOutputLabel(ByVal PrefixText As String, ByVal Key As String, Optional ByVal Flags As Integer = 0, Optional ByVal ValueIfFail As String = "") As Boolean
        If KeyIsUnique(Key) Then
            Dim LabelControl As New Label
            Dim CurrentElementIndex As Integer

            'With LabelText initialised below by parameters
            With LabelControl
                .Left = GlobalData.ControlCursor.X
                .Height = GlobalData.HeightLabel
                .Top = GlobalData.ControlCursor.Y
                .Text = PrefixText & ReturnMappedValue(Key, ValueIfFail).ToString
                .Parent = GlobalData.ParentContainer
                .AutoSize = True
            End With

            'Submit control and corresponding map data
            With GlobalData
                CurrentElementIndex = .RegisteredControls.Length
                ReDim Preserve .RegisteredControls(CurrentElementIndex)         'N.B. We need to be careful here, in case the arraysize is zero
                With .RegisteredControls(CurrentElementIndex)
                    .Control = LabelControl
                    .Key = Key
                    .PrefixText = PrefixText
                    .PrevValue = ""
                    .ValueIfFail = ValueIfFail
                    .GroupName = GlobalData.DefaultGroupName    'default is setup as blank
                End With
                'Update the cursor
                .ControlCursor.Y += LabelControl.Height + .InputGapY     'Update the cursor for the next control!
            End With
            'Event handling should correspond to CreateInputTextControls in future

            Return True
        Else
            MsgBox("Duplicate key [" & Key & "] specified for output label")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Group names are compared case-sensitively, unlike keys.
    ''' </summary>
    Public Sub RefreshControls(ByVal GroupName As String)
        Dim K As Integer

        With GlobalData
            For K = 0 To .RegisteredControls.Length - 1
                If StrComp(.RegisteredControls(K).GroupName, GroupName) = 0 Then
                    RefreshControl(K)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Matches by reference on the direct parent only; controls nested deeper are not refreshed.
    ''' </summary>
    Public Sub RefreshControls(ByVal Parent As Control)
        'Matches all controls to address the parameter being passed on this method
        Dim K As Integer

        With GlobalData
            For K = 0 To .RegisteredControls.Length - 1
                If .RegisteredControls(K).Control.Parent Is Parent Then
                    RefreshControl(K)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Reads the value again and overwrites the text; PrevValue is left unchanged, so a refreshed
    ''' text box that then loses focus writes the new text back if it differs.
    ''' </summary>
    Private Sub RefreshControl(ByVal Index As Integer)
        'Caters for input and output-only values

        Dim TextboxReturnValue As String

        TextboxReturnValue = ""   'Default error value
        If Index >= 0 And Index < GlobalData.RegisteredControls.Length Then
            With GlobalData.RegisteredControls(Index)
                TextboxReturnValue = ReturnMappedValue(.Key, .ValueIfFail).ToString
                ' Only labels carry the prefix; text boxes show the bare value.
                If TypeOf (.Control) Is Label Then TextboxReturnValue = .PrefixText & TextboxReturnValue
                .Control.Text = TextboxReturnValue
            End With
        End If
    End Sub

    ''' <summary>
    ''' Value starts as Nothing and is returned as the handler leaves it; with no subscriber to the
    ''' event the result is Nothing and True.
    ''' </summary>
    Public Function GetMappedValue(ByVal Key As String, ByRef ReturnedValueFromVariable As Object) As Boolean
        '************************************************************************************************************************************
        '* Get a value from this ID specification which is mapped between here and the marshal by ref variable passed on this method call  *
        '* Return false on fail/error of specified ID
        '* Note that the GUI form controls fire this method when Get commands
        '************************************************************************************************************************************
        Dim ValueFromIDHandler As Object
        Dim Cancel As Boolean

        ValueFromIDHandler = Nothing
        Cancel = False
        RaiseEvent HandleValueTransfer(Key, False, ValueFromIDHandler, Cancel)
        If Not Cancel Then
            ReturnedValueFromVariable = ValueFromIDHandler
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' ValueIfFail survives when a handler sets Cancel or leaves Value as Nothing; otherwise whatever
    ''' the handler left in Value is returned.
    ''' </summary>
    Public Function ReturnMappedValue(ByVal Key As String, Optional ByVal ValueIfFail As Object = Nothing) As Object
        Dim ValueFromVariable As Object

        ValueFromVariable = ValueIfFail
        GetMappedValue(Key, ValueFromVariable)
        If ValueFromVariable Is Nothing Then ValueFromVariable = ValueIfFail
        Return ValueFromVariable
    End Function


    ''' <summary>
    ''' Returns Cancel, so True here means the write was refused, the opposite sense of
    ''' GetMappedValue.
    ''' </summary>
    Public Function SetMappedValue(ByVal Key As String, ByVal NewValue As Object) As Boolean
        Dim Cancel As Boolean

        Cancel = False
        RaiseEvent HandleValueTransfer(Key, True, NewValue, Cancel)
        Return Cancel
    End Function

    Private Sub HandleControlLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Used for textboxes
        ApplyControlValue(CInt(CType(sender, Control).Tag))
    End Sub

    Private Sub HandleControlTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Tag is used here also to identify controls
    End Sub

    ''' <summary>
    ''' Enter and loss of focus both apply the value; the second call does nothing because PrevValue
    ''' already matches.
    ''' </summary>
    Private Sub HandleControlKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = ControlChars.Cr Then      'ENTER
            ApplyControlValue(CInt(CType(sender, Control).Tag))
        End If
    End Sub

    ''' <summary>
    ''' Returns True also when the text is unchanged, and False only for an out-of-range index or a
    ''' cancelled write.
    ''' </summary>
    Private Function ApplyControlValue(ByVal Index As Integer) As Boolean
        'Only update if the value has changed!
        Dim Cancel As Boolean
        With GlobalData
            Cancel = False
            If Index >= 0 And Index < .RegisteredControls.Length Then
                With .RegisteredControls(Index)
                    If .Control.Text <> CStr(.PrevValue) Then    'We have an updated input, so handle it....
                        'Write the data
                        RaiseEvent HandleValueTransfer(.Key, True, CObj(.Control.Text), Cancel)
                        ' On cancel the text reverts to PrevValue; before any accepted write that
                        ' is "", so the box is cleared.
                        If Cancel Then
                            'Restore the original value!!
                            .Control.Text = .PrevValue.ToString
                        Else
                            .PrevValue = .Control.Text
                        End If
                    End If
                End With
                Return Not Cancel
            End If
            Return False
        End With
    End Function

#Region "Public subs/functions/properties"
    Public Property WidthLabel() As Integer
        Get
            Return GlobalData.WidthLabel
        End Get
        Set(ByVal NewWidth As Integer)
            ' Negative widths are ignored; a new width affects only controls created afterwards.
            If NewWidth >= 0 Then GlobalData.WidthLabel = NewWidth
        End Set
    End Property

    Public Property WidthInput() As Integer
        Get
            Return GlobalData.WidthInput
        End Get
        Set(ByVal NewWidth As Integer)
            If NewWidth >= 0 Then GlobalData.WidthInput = NewWidth
        End Set
    End Property

    Public Property ControlCursor() As Point
        Get
            Return GlobalData.ControlCursor
        End Get
        Set(ByVal NewPoint As Point)
            GlobalData.ControlCursor = NewPoint
        End Set
    End Property

    Public Property ControlCursorX() As Integer
        Get
            Return GlobalData.ControlCursor.X
        End Get
        Set(ByVal NewX As Integer)
            GlobalData.ControlCursor.X = NewX
        End Set
    End Property

    Public Property ControlCursorY() As Integer
        Get
            Return GlobalData.ControlCursor.Y
        End Get
        Set(ByVal NewY As Integer)
            GlobalData.ControlCursor.Y = NewY
        End Set
    End Property

    Public Property Parent() As Control
        Get
            Return GlobalData.ParentContainer
        End Get
        Set(ByVal NewParent As Control)
            'If parent changes, then we adjust the default top/left coordinates
            If Not GlobalData.ParentContainer Is NewParent Then
                ' Assigning a different container restarts layout at the construction top-left;
                ' assigning the same one keeps the cursor.
                GlobalData.ParentContainer = NewParent
                GlobalData.ControlCursor = GlobalData.CursorTopLeft
            End If
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return GlobalData.DefaultGroupName
        End Get
        Set(ByVal NewGroupName As String)
            ' The group applies only to controls created after it is set.
            GlobalData.DefaultGroupName = NewGroupName
        End Set
    End Property

#End Region
End Class
