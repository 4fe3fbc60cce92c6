' Shows a modal dialog that asks the user either for free text, optionally masked, or for a choice
' from a list. GetInputText and GetInputList each reset the shared GlobalData through
' InitialiseGlobalData, mark which input control is visible, and then call GetInput. GetInput
' stores the message, title and default, lays out the form with ResizeControls(True), and blocks
' in ShowDialog. After the dialog closes, OkPressed decides whether ReturnedText is filled from
' the text box or from the chosen list entry's return text. Only the OK button sets OkPressed.
Imports System.Windows.Forms

Public Class frmGetInput

    ''' <summary>
    ''' List text has the form "return:display" for each entry, with entries separated by "|". For
    ''' example, "a:Apple|b" yields the pairs (a, Apple) and (b, b).
    ''' </summary>
    Private Const DELIMITER_ENTRIES As String = "|"
    Private Const DELIMITER_COMPONENTS As String = ":"

    Private Structure StructGetInputGlobalData
        Dim OkPressed As Boolean
        Dim MinFormWidth As Integer
        Dim IsVisibleTextBox As Boolean
        Dim IsVisibleComboBox As Boolean
        Dim ListEntries() As StructListEntryData
        Dim Message As String
        Dim Title As String
        Dim DefaultText As String
        Dim IsPassword As Boolean
    End Structure

    Private Structure StructListEntryData
        Dim TextToReturn As String
        Dim TextToDisplay As String
    End Structure

    ''' <summary>
    ''' Holds the state shared by the public entry points, the layout code and the event handlers,
    ''' so it must be reset by InitialiseGlobalData before each use.
    ''' </summary>
    Private GlobalData As StructGetInputGlobalData = New StructGetInputGlobalData

    ''' <summary>
    ''' Moves keyboard focus to whichever input control the current call made visible.
    ''' </summary>
    Private Sub frmGetInput_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        With GlobalData
            If .IsVisibleTextBox Then
                txtInput.Focus()
            ElseIf .IsVisibleComboBox Then
                cbInput.Focus()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Resets the flags and records the form's current width as the minimum width for later layout.
    ''' It then parses each "return:display" string into ListEntries, skipping empty strings. Index
    ''' counts the filled slots, so ReDim Preserve trims the array. For example, {"x:One", "", "y"}
    ''' ends with Index 1 and two entries. If every string is empty, Index stays -1 and the list
    ''' ends up empty.
    ''' </summary>
    Private Sub InitialiseGlobalData(Optional ByVal Entries() As String = Nothing)
        Dim i As Integer
        Dim Index As Integer = -1
        Dim MyArray() As String
        Dim p As Integer

        With GlobalData
            .OkPressed = False
            .MinFormWidth = Me.Width
            .IsVisibleTextBox = False
            .IsVisibleComboBox = False

            'global list
            ReDim .ListEntries(-1)

            If Not Entries Is Nothing Then
                If Entries.Length > 0 Then
                    ReDim .ListEntries(Entries.Length - 1)
                    For i = 0 To Entries.Length - 1
                        If Entries(i).Length > 0 Then
                            MyArray = Split(Entries(i), DELIMITER_COMPONENTS)

                            If MyArray.Length > 0 Then

                                Index += 1
                                ' A single component is used as both the return text and the
                                ' display text. Any component after the second is ignored.
                                p = IIf(MyArray.Length = 1, 0, 1)
                                .ListEntries(Index).TextToReturn = MyArray(0)
                                .ListEntries(Index).TextToDisplay = MyArray(p)

                            End If
                        End If
                    Next i
                    ReDim Preserve .ListEntries(Index)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Splitting an empty EntriesText gives one empty string, which is skipped, so the combo box
    ''' stays empty and ReturnedText becomes "". ReturnedSelectedIndex stays -1 unless OK is
    ''' pressed.
    ''' </summary>
    Public Function GetInputList(ByVal EntriesText As String, ByRef ReturnedText As String, Optional ByVal DefaultText As String = "", Optional ByVal Message As String = Nothing, Optional ByVal Title As String = Nothing, Optional ByRef ReturnedSelectedIndex As Integer = -1) As Boolean

        Dim ReturnValue As Boolean
        Dim MyList() As String

        MyList = Split(EntriesText, DELIMITER_ENTRIES)
        InitialiseGlobalData(MyList)
        GlobalData.IsVisibleComboBox = True
        ReturnedSelectedIndex = -1

        ReturnValue = GetInput(ReturnedText, DefaultText, Message, Title)

        If ReturnValue Then
            ReturnedSelectedIndex = cbInput.SelectedIndex
        End If

        Return ReturnValue

    End Function

    Private Sub frmGetInput_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeControls()
    End Sub


    Public Function GetInputText(ByRef ReturnedText As String, Optional ByVal DefaultText As String = "", Optional ByVal Message As String = Nothing, Optional ByVal Title As String = Nothing, Optional ByVal IsPassword As Boolean = False) As Boolean

        InitialiseGlobalData()
        GlobalData.IsVisibleTextBox = True

        Return GetInput(ReturnedText, DefaultText, Message, Title, IsPassword)
    End Function

    Private Function GetInput(ByRef ReturnedText As String, Optional ByVal DefaultText As String = "", Optional ByVal Message As String = Nothing, Optional ByVal Title As String = Nothing, Optional ByVal IsPassword As Boolean = False) As Boolean

        With GlobalData
            ' In VB, comparing a string with Nothing also matches "", so an empty message or title
            ' gets the default as well.
            If Message = Nothing Then
                .Message = "Enter text:"
            Else
                .Message = Message
            End If

            If Title = Nothing Then
                .Title = "Enter text"
            Else
                .Title = Title
            End If

            .DefaultText = DefaultText
            .IsPassword = IsPassword

            ResizeControls(True)
            ' Blocks until btnOK or btnCancel closes the form. The controls are read afterwards to
            ' build the result.
            Me.ShowDialog()

            If .OkPressed Then
                If .IsVisibleTextBox Then
                    ReturnedText = txtInput.Text
                ElseIf .IsVisibleComboBox Then
                    If cbInput.Items.Count = 0 Then
                        ReturnedText = ""
                    Else
                        ' If nothing is selected, the first entry is returned. ListEntries is
                        ' indexed in the same order in which ResizeControls added the items.
                        If cbInput.SelectedIndex < 0 Then
                            cbInput.SelectedIndex = 0
                        End If
                        ReturnedText = .ListEntries(cbInput.SelectedIndex).TextToReturn
                    End If
                End If
            End If

        End With
        ' On cancel, ReturnedText keeps whatever value the caller passed in.
        Return GlobalData.OkPressed

    End Function


    ''' <summary>
    ''' Stacks the label, the visible input control and the buttons top to bottom, with a gap of
    ''' margin between them. margin is half the non-client width: for example, width 300 with client
    ''' width 284 gives 8. When ResizeForm is True, the width is fitted to the label, the default
    ''' text or list items are loaded, and the height is fitted to the buttons. Any width below
    ''' MinFormWidth is raised to it.
    ''' </summary>
    Public Sub ResizeControls(Optional ByVal ResizeForm As Boolean = False)

        Dim margin As Integer = (Me.Width - Me.ClientRectangle.Width) \ 2
        Dim newWidth As Integer
        Dim nextHeight As Integer
        Dim formNonClientHeight As Integer = Me.Height - Me.ClientRectangle.Height
        Dim i As Integer
        Dim Index As Integer = 0

        Me.Text = GlobalData.Title
        lbMessage.Text = GlobalData.Message

        nextHeight = lbMessage.Top + lbMessage.Height + margin


        If ResizeForm Then
            newWidth = lbMessage.Width + 2 * (lbMessage.Left + margin)
            If newWidth < GlobalData.MinFormWidth Then
                newWidth = GlobalData.MinFormWidth
            End If
            Me.Width = newWidth
        Else
            newWidth = Me.Width
            If newWidth < GlobalData.MinFormWidth Then
                newWidth = GlobalData.MinFormWidth
                Me.Width = newWidth
            End If
        End If


        With GlobalData

            txtInput.Visible = .IsVisibleTextBox
            txtInput.PasswordChar = IIf(.IsPassword, "*", "")

            If .IsVisibleTextBox Then
                txtInput.Top = nextHeight
                txtInput.Width = Me.ClientRectangle.Width - 2 * txtInput.Left

                If ResizeForm Then
                    txtInput.Text = .DefaultText
                    txtInput.SelectAll()
                End If

                nextHeight = txtInput.Top + txtInput.Height + margin
            End If

            cbInput.Visible = .IsVisibleComboBox
            If .IsVisibleComboBox Then

                Index = 0

                cbInput.Top = nextHeight
                cbInput.Width = Me.ClientRectangle.Width - 2 * cbInput.Left
                If ResizeForm Then
                    cbInput.Items.Clear()
                    If .ListEntries.Length > 0 Then
                        For i = 0 To .ListEntries.Length - 1
                            cbInput.Items.Add(.ListEntries(i).TextToDisplay)
                            ' The comparison ignores case. If several entries match, the last one
                            ' wins; if none match, index 0 is selected.
                            If StrComp(.ListEntries(i).TextToReturn, .DefaultText, vbTextCompare) = 0 Then
                                Index = i
                            End If
                        Next
                        cbInput.SelectedIndex = Index
                    End If
                End If

                nextHeight = cbInput.Top + cbInput.Height + margin
            End If

            btnOK.Top = nextHeight
            btnCancel.Top = btnOK.Top

            ' Centres the pair of buttons with a margin-wide gap between them. With client width
            ' 284 and margin 8, OK's right edge is at 138 and Cancel starts at 146, so the gap is
            ' centred at 142.
            btnOK.Left = (Me.ClientRectangle.Width - margin) \ 2 - btnOK.Width
            btnCancel.Left = btnOK.Left + btnOK.Width + margin

        End With

        If ResizeForm Then
            Me.Height = btnOK.Top + btnOK.Height + margin + formNonClientHeight
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        With GlobalData
            ' The flag must be set before Close, because GetInput reads it as soon as ShowDialog
            ' returns.
            .OkPressed = True
            Me.Close()
        End With
    End Sub

    Private Sub txtInput_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput.KeyPress, cbInput.KeyPress
        ' Handles both input controls, so Enter acts as OK and Escape, ChrW(27), acts as Cancel.
        If CStr(e.KeyChar) = vbCr Then
            btnOK.PerformClick()
        ElseIf e.KeyChar = ChrW(27) Then
            btnCancel.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Closes the form without setting OkPressed, so GetInput returns False.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
