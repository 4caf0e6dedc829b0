Option Strict Off
Option Explicit On
Friend Class frmSMTPlogon

    ''' <summary>
    ''' Checks the entries, copies them into working variables not declared in this class, saves
    ''' them to user settings, updates both status strips on frmPhoneAlert and logs the change. Any
    ''' exception, a password mismatch included, goes to the handler below.
    ''' </summary>
    Private Sub btnSaveChanges_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSaveChanges.Click
        Dim strMsg As String = "", strMsgLog As String = ""
        Dim excError As System.Exception
        Try

            ' make sure they entered SMTP user
            If txtUserName.Text.Length = 0 Then
                ' A blank entry exits quietly without saving, so the form stays open for
                ' correction.
                MsgBox("The Username you entered is blank. You must have a Username." & vbCrLf & vbCrLf & "If you do not want to enter a User/pswd hit Cancel", MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' make sure they entered SMTP password
            If txtPassword.Text.Length = 0 Then
                MsgBox("The Password you entered is blank. You must have a Password." & vbCrLf & vbCrLf & "If you do not want to enter a User/pswd hit Cancel", MsgBoxStyle.Critical)
                Exit Sub
            End If

            'check the re-entered password
            If txtPassword.Text.Length = txtReEnterPswd.Text.Length Then
                If txtPassword.Text <> txtReEnterPswd.Text Then
                    Throw New ApplicationException("Passwords entered do not match")
                End If
            Else
                Throw New ApplicationException("Passwords entered do not match")
            End If

            ' copy to working var
            mstrSMTPUserName = txtUserName.Text
            mstrSMTPpswd = txtPassword.Text

            ' SAVE IT
            With My.Settings
                .Item("SMTPUSERCODE") = mstrSMTPUserName
                ' The user name is saved as typed, but the password is stored only as the value
                ' ProtectPassword returns.
                .Item("SMTPPSWD") = ProtectPassword(mstrSMTPpswd)
                .REFRESHSETTINGS = False ' has to be false so won't start over
                .Save()
            End With

            LogWrite("REFRESHSETTINGS set to False and Settings saved by Procedure ""btnSaveChanges_Click""", False, 0, 0)

            'change form message line
            With frmPhoneAlert.StatusStrip1
                .Items("lblStatusMsg").Text = "SMTP user/pswd changed and saved"
                .Refresh()
            End With

            ' Builds one line for both the status strip and the log. The password appears only as
            ' one X per character, so "secret" becomes "XXXXXX".
            strMsgLog = "Using SMTP : " & mstrSMTPserver & " on Port# " & mintSMTPport.ToString()
            If mstrSMTPUserName.Length > 0 Then
                strMsgLog = strMsgLog & " with User:" & mstrSMTPUserName
                If mstrSMTPpswd.Length > 0 Then
                    strMsgLog = strMsgLog & " and Password(characters are replaced by ""X""):" & New String("X"c, mstrSMTPpswd.Length)
                End If
            End If
            With frmPhoneAlert.StatusStrip2
                .Items("tsslMostRecentAlert").Text = strMsgLog
                .Refresh()
            End With

            LogWrite("SMTP user/pswd changed and saved. The user did this interactively.", False, 0, 0)
            LogWrite(strMsgLog, False, 0, 0)

            ' Reached only when every step above succeeded, so a failure leaves the dialog open
            ' with the entries intact.
            Me.Close()

        Catch excError
            ' excError is declared before the Try, so the handler, which lies outside the Try
            ' block, can still read the exception.
            GoTo ErrorHandler
        End Try
        Exit Sub

ErrorHandler:
        '*****    ERROR    *****
        If strMsg <> "" Then
            MsgBox("Error in procedure : btnSaveChanges_Click" & vbCrLf & strMsg, MsgBoxStyle.Exclamation, "btnSaveChanges_Click")
        ElseIf Err.Description <> "" Then
            ' VB fills the Err object when a Catch runs, so this branch normally shows the caught
            ' exception's text, such as the mismatch message.
            MsgBox("Error in procedure : btnSaveChanges_Click" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "btnSaveChanges_Click")
        ElseIf excError.Message <> "" Then
            MsgBox("Error in procedure : btnSaveChanges_Click" & vbCrLf & "This routine got an error. The message returned is:" & vbCrLf & excError.Message, MsgBoxStyle.Exclamation, "btnSaveChanges_Click")
        Else
            MsgBox("Error in procedure : btnSaveChanges_Click" & vbCrLf, MsgBoxStyle.Exclamation, "btnSaveChanges_Click")
        End If
    End Sub

    ''' <summary>
    ''' Prefills any known user name and picks the help text. The first-run wording is shown once,
    ''' because the flag is cleared as soon as it is used.
    ''' </summary>
    Private Sub frmSMTPlogon_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' get the userName if it was entered
        If mstrSMTPUserName <> "" Then
            txtUserName.Text = mstrSMTPUserName
        End If

        Dim strText As String
        If mbolInitialization Then
            strText = vbTab & "Your PhoneAlert parameters specified an SMTP server and you indicated it requires logging on by having a User name " & "in the parameters. " & _
                "But you did not enter a password. Please enter the password now." & vbCrLf & vbTab & "You can also change the User Name if you like." & vbCrLf & vbCrLf & _
                "You can always change the User/password later by hitting the ""Change"" button on the main form."
            mbolInitialization = False
        Else
            ' Names the current server and port so the user knows which logon the credentials
            ' belong to.
            strText = "Please enter the User/password PhoneAlert will use to login to your SMTP server : " & mstrSMTPserver & _
                " Port# " & CStr(mintSMTPport) & vbCrLf & vbCrLf & "PhoneAlert saves these values so that they can be used the next time you start the program using this Windows usercode." & vbCrLf & vbCrLf & _
                "If you start PhoneAlert while logged on from a different usercode you will have to re-enter the credentials. " & _
                "You can always change the User/password by hitting the ""Change"" button on the form."
        End If
        With txtHelp
            .Text = strText
        End With

    End Sub

    ''' <summary>
    ''' Selecting all text on entry means typing replaces the old value instead of adding to it; the
    ''' user name and re-entry boxes behave the same way.
    ''' </summary>
    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        With txtPassword
            .SelectionStart = 0
            .SelectionLength = Len(.Text)
        End With
    End Sub

    Private Sub txtUserName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        With txtUserName
            .SelectionStart = 0
            .SelectionLength = Len(.Text)
        End With
    End Sub

    ''' <summary>
    ''' Closes without checking or saving, so the working variables and settings keep their earlier
    ''' values.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub txtReEnterPswd_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReEnterPswd.Enter
        With txtReEnterPswd
            .SelectionStart = 0
            .SelectionLength = Len(.Text)
        End With
    End Sub
End Class
