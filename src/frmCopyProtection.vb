''' <summary>
''' Runs a modal licensing dialog that tells the user what is missing, shows a request key and
''' accepts an authentication key typed in or pulled from the clipboard. A caller invokes
''' GetAuthenticationKey, which resets the result, fills the form and blocks in ShowDialog until the
''' form closes. The submit button's caption decides whether it pastes from the clipboard or checks
''' the key. A key matching the one computed locally from the request key is accepted only if a
''' security file is also written. The two SelectAllOnMouseUp flags let a click that focuses a text
''' box select all of its text.
''' </summary>
Public Class frmCopyProtection
    Private UserAuthenticated As Boolean = False
    Private SelectAllOnMouseUp_Authenticate As Boolean = False
    Private SelectAllOnMouseUp_Request As Boolean = False

    Private Const STR_PASTE_FROM_CLIPBOARD As String = "Paste from clipboard"
    Private Const STR_SUBMIT As String = "Submit"

    Private Sub frmCopyProtection_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Text = "GasExplorer - " & ReturnAppVersionText("v", True, False)
    End Sub


    Public Function GetAuthenticationKey(ByVal Message As String) As Boolean
        ' Reset on every call, so a key accepted in an earlier dialog does not count for this one.
        UserAuthenticated = False
        'Create message
        lbMessage.Text = Message.TrimEnd("."c) & "."
        'Create key
        txtRequestKey.Text = ReturnRequestKey()
        txtAuthenticationKey.Text = ""
        UpdateSubmitButtonCaption()
        ' Blocks until the form closes; UserAuthenticated is set by btnSubmit_Click while the
        ' dialog is open.
        Me.ShowDialog()

        Return UserAuthenticated
    End Function

    Private Sub btnRequest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRequest.Click
        Dim str As String

        str = ReturnAuthenticationRequest()

        Clipboard.Clear()
        Clipboard.SetData(DataFormats.Text, str)
        MsgBox("Request key copied to clipboard." & vbCrLf & vbCrLf & "Paste it into an email and send to: " & txtSecurityEmail.Text & vbCrLf & "to request an authentication key", vbInformation)
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim RequestKey As String
        Dim AuthenticationKey As String
        Dim InputAuthenticationKey As String
        Dim UserAuthenticationKey As String = ""
        Dim SavingData As String = ""
        Dim TempMsg As String = ""

        RequestKey = ReturnRequestKey()
        ' The expected key is computed locally from the request key, with no network check.
        AuthenticationKey = ReturnAuthenticationKey(RequestKey)
        InputAuthenticationKey = Trim(txtAuthenticationKey.Text)

        ' The caption set by UpdateSubmitButtonCaption chooses the mode: an empty box means paste
        ' from the clipboard, otherwise validate.
        If btnSubmit.Text = STR_SUBMIT Then
            'Automatically check for embedded data into the authentication key
            ExtractAuthenticationKeyAndData(InputAuthenticationKey, InputAuthenticationKey, SavingData)

            If InputAuthenticationKey = AuthenticationKey Then
                If GenerateSecurityFile("Generated locally with authentication key: " & InputAuthenticationKey, SavingData, TempMsg) Then
                    'Only when everything is fine
                    UserAuthenticated = True
                Else
                    AppMsgBox(TempMsg, vbCritical, "")
                End If

                ' The form closes after any matching key, even if writing the file failed, and the
                ' caller then gets False.
                Me.Close()
            Else
                lbAuthentication.Text = "Authentication key is invalid"
                lbAuthentication.ForeColor = Color.Red
                'Automatically SET focus on request button
                btnRequest.Focus()
                ' Lets the red label and focus change repaint before the thread sleeps. The button
                ' stays disabled for that second and is re-enabled at the end of this method.
                Application.DoEvents()
                btnSubmit.Enabled = False
                Threading.Thread.Sleep(1000)
            End If
        Else
            ' Filling the box fires TextChanged, which switches the caption to Submit for the next
            ' click.
            If ExtractAuthenticationKey(UserAuthenticationKey) Then txtAuthenticationKey.Text = UserAuthenticationKey
        End If
        UpdateSubmitButtonCaption()
        btnSubmit.Enabled = True
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub txtAuthenticationKey_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtAuthenticationKey.MouseUp
        Dim UserAuthenticationKey As String = ""
        If SelectAllOnMouseUp_Authenticate Then txtAuthenticationKey.SelectAll()
    End Sub

    ''' <summary>
    ''' Also handles GotFocus, so focusing the box resets the label and caption alongside the
    ''' GotFocus handler below.
    ''' </summary>
    Private Sub txtAuthenticationKey_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAuthenticationKey.TextChanged, txtAuthenticationKey.GotFocus
        lbAuthentication.Text = "Authentication key"
        lbAuthentication.ForeColor = Color.Black
        UpdateSubmitButtonCaption()
    End Sub

    Private Sub txtAuthenticationKey_GotFocus(sender As Object, e As EventArgs) Handles txtAuthenticationKey.GotFocus
        Dim UserAuthenticationKey As String = ""

        ' Fills the box from the clipboard only when it is empty, so typed text is never
        ' overwritten on focus.
        If txtAuthenticationKey.Text = "" And ExtractAuthenticationKey(UserAuthenticationKey) Then
            txtAuthenticationKey.Text = UserAuthenticationKey

            If ExtractAuthenticationKey(UserAuthenticationKey) Then
                txtAuthenticationKey.Text = UserAuthenticationKey
            Else
                'Automatically SELECT text in the authentication box
                SelectAllOnMouseUp_Authenticate = True
            End If
        End If
    End Sub

    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        Const RECEIVER As String = "licensing@vendor.example"
        Const SUBJECT As String = "Gas Explorer authentication key request"
        Dim Msg As String
        Dim STRToCopyAndSend As String
        Dim Str As String

        Msg = ReturnAuthenticationRequest()

        If OpenEmail(RECEIVER, SUBJECT, Msg) = False Then
            STRToCopyAndSend = "To: " & RECEIVER & vbCrLf & _
                                "Subject: " & SUBJECT & vbCrLf & vbCrLf & Msg

            Clipboard.Clear()
            Clipboard.SetData(DataFormats.Text, STRToCopyAndSend)
            ' Each "|" becomes a line break below, so "||" leaves a blank line after the first
            ' sentence.
            Str = "Unable to create email.||" & _
                  "A request message has been generated and copied into the clipboard.|" & _
                  "Please paste the generated request message into a new email."
            AppMsgBox(Replace(Str, "|", vbCrLf), vbExclamation, "")
        End If
    End Sub

    Private Sub txtRequestKey_GotFocus(sender As Object, e As EventArgs) Handles txtRequestKey.GotFocus
        ' Armed on focus and cleared by the first mouse-up, so only the click that focuses the box
        ' selects all of it and later clicks place the caret normally. The flag is shared with
        ' txtSecurityEmail.
        SelectAllOnMouseUp_Request = True
    End Sub

    Private Sub txtRequestKey_MouseUp(sender As Object, e As MouseEventArgs) Handles txtRequestKey.MouseUp
        If SelectAllOnMouseUp_Request Then
            txtRequestKey.SelectAll()
            SelectAllOnMouseUp_Request = False
        End If
    End Sub

    Private Function ExtractAuthenticationKey(ByRef AuthenticationKey As String) As Boolean
        Dim FromClipBoard As String = ""
        Dim AppName As String

        Try
            ' Clipboard access can throw, for example when another process holds it; any failure
            ' is treated as an empty clipboard.
            If Clipboard.ContainsData(DataFormats.Text) Then FromClipBoard = Clipboard.GetData(DataFormats.Text).ToString
        Catch ex As Exception
            FromClipBoard = ""
        End Try

        AppName = ""

        ' With an empty clipboard the function falls through and returns the default False,
        ' leaving AuthenticationKey unchanged.
        If FromClipBoard <> "" Then
            Return ExtractEncryptedKey(FromClipBoard, AuthenticationKey)
        End If
    End Function

    Private Sub UpdateSubmitButtonCaption()

        If txtAuthenticationKey.Text = "" Then
            btnSubmit.Text = STR_PASTE_FROM_CLIPBOARD
        Else
            btnSubmit.Text = STR_SUBMIT
        End If
    End Sub

    Private Sub txtSecurityEmail_GotFocus(sender As Object, e As EventArgs) Handles txtSecurityEmail.GotFocus
        SelectAllOnMouseUp_Request = True
    End Sub

    Private Sub txtSecurityEmail_MouseUp(sender As Object, e As MouseEventArgs) Handles txtSecurityEmail.MouseUp
        If SelectAllOnMouseUp_Request Then
            txtSecurityEmail.SelectAll()
            SelectAllOnMouseUp_Request = False
        End If
    End Sub

    'Copy the application data folder path to the clipboard on a double click of the message box.
    Private Sub lbMessage_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lbMessage.MouseDoubleClick

        Clipboard.Clear()
        ' The clipboard text wraps the path in quotes, while the message box shows it bare.
        Clipboard.SetData(DataFormats.Text, "AppData path: """ & frmMain.PathAppData & """")
        AppMsgBox("Application data folder copied to clipboard:" & vbCrLf & vbCrLf & frmMain.PathAppData, vbInformation, "")

    End Sub

End Class
