''' <summary>
''' Saves SMTP logon details through frmSMTPlogon, then opens the main window to check that
''' frmPhoneAlert_Load reads them back. The user name comes from SMTPUSERCODE and the password comes
''' from SMTPPSWD through UnprotectPassword. The SMTP record written here has no user or password,
''' so the saved pair is the only source of the credentials.
''' </summary>
Public Class LogonTests

    <Fact>
    Public Sub ChangeSmtpLogonInfo_SavesTheCredentials_AndTheNextStartUsesThem()
        RunOnUiThread(
            Sub()
                NewRun("SMTP localhost PORT# 587" & vbCrLf & strOldStyleCallList.Substring(strOldStyleCallList.IndexOf(vbCrLf) + 2))
                My.Forms.frmSMTPlogon.Show()
                My.Forms.frmSMTPlogon.txtUserName.Text = "zoe"
                My.Forms.frmSMTPlogon.txtPassword.Text = "pw1"
                My.Forms.frmSMTPlogon.txtReEnterPswd.Text = "pw1"
                My.Forms.frmSMTPlogon.btnSaveChanges.PerformClick()
                ' Reload re-reads the stored settings, so the checks below see what was saved and
                ' not only the values held in memory.
                My.Settings.Reload()
                Assert.Equal("zoe", My.Settings.SMTPUSERCODE)
                ' The password is not saved as typed.
                Assert.DoesNotContain("pw1", My.Settings.SMTPPSWD)
                Assert.Contains("SMTP user/pswd changed and saved", LogText())

                My.Forms.frmPhoneAlert.Show()

                Assert.True(mbolSavedSMTP_Credentials)
                Assert.Equal("pw1", mstrSMTPpswd)
                Assert.Contains("*  Saved SMTP credentials, user and password, will be used.", LogText())
                Assert.Contains("PhoneAlert used UserName=zoe", LogText())
            End Sub)
    End Sub

End Class
