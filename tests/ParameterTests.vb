''' <summary>
''' Runs ProcessParameters on option records and on faulty ones. It checks the globals each option
''' sets, the log lines written, and how errors are gathered into one frmPseudoMsgBoxNew window and
''' turned into a -1 result. The SMTP user and password reach the settings only when the whole file
''' parsed without errors. The password is masked in the log whether it follows a "/" or a space.
''' </summary>
Public Class ParameterTests

    <Fact>
    Public Sub OptionRecords_SetTheOptionsAndAreLogged()
        RunOnUiThread(
            Sub()
                NewRun("% PhoneAlert Options" & vbCrLf &
                       "SMTP localhost PORT# 587 alice/secret" & vbCrLf &
                       "EMAIL FROM ADDRESS = phonealert@example.com" & vbCrLf &
                       "DEBUG 3" & vbCrLf &
                       "ALERT = MyAlert.txt" & vbCrLf &
                       "KEEP ALIVE" & vbCrLf &
                       "NOEMAILBODY" & vbCrLf &
                       "NOFILESYSTEMWATCHER" & vbCrLf &
                       "WAKEUP INTERVAL = 30" & vbCrLf &
                       "%E-mail address" & vbCrLf &
                       "bob@example.com" & vbCrLf)

                ' Eight option records follow the comment heading, and eight is the expected
                ' result.
                Assert.Equal(8S, ProcessParameters())
                Assert.Equal(intSmtpPort, mintSMTPport)
                Assert.Equal("phonealert@example.com", mstrSMTPfromAddr)
                Assert.Equal(3S, mintDebuggingLevel)
                ' ALERT = MyAlert.txt replaces the Alert.txt name that frmPhoneAlert_Load sets
                ' before calling ProcessParameters, so FSW, which is built afterwards, would watch
                ' that name.
                Assert.Equal("MyAlert.txt", mstrAlertFileName)
                Assert.True(gbolKeepAliveSet)
                Assert.True(mbolNoEmailBody)
                Assert.True(mbolNoFileSystemWatcher)
                ' The menu item is unchecked exactly when the watcher is off, the same mapping
                ' that mnuFileWatcher_Click keeps.
                Assert.False(My.Forms.frmPhoneAlert.mnuFileWatcher.Checked)
                ' With 30, tmrFileCheck_Tick checks the alert file on every 30th tick, which the
                ' log shows as 00:00:30.
                Assert.Equal(30, mintTimerMod)
                ' Credentials of an SMTP record that parsed without errors are saved.
                Assert.Equal("alice", My.Settings.SMTPUSERCODE)
                Assert.NotEqual("secret", My.Settings.SMTPPSWD)
                ' The stored password is protected, and UnprotectPassword recovers it, as
                ' frmPhoneAlert_Load does at start.
                Assert.Equal("secret", UnprotectPassword(My.Settings.SMTPPSWD))
                Dim strLog As String = LogText()
                Assert.Contains(">>>>>>  SMTP localhost PORT# 587 alice / XXXXXX", strLog)
                Assert.DoesNotContain("secret", strLog)
                Assert.Contains("*  DEBUG option SET to Level 3", strLog)
                Assert.Contains("*  Wakeup Interval set to every 00:00:30", strLog)
                ' KEEP ALIVE given without a number takes the default interval.
                Assert.Contains("*  Keep Alive timer set to its default value of 1440 minutes.", strLog)
                Assert.Equal("", MessageWindowsText())
            End Sub)
    End Sub

    <Fact>
    Public Sub WrongRecords_AreCollectedInOneWindowAndTheStartReportsErrors()
        RunOnUiThread(
            Sub()
                NewRun("SMTP localhost PORT# 587 alice secret/2" & vbCrLf &
                       "FOO BAR" & vbCrLf &
                       "WAKEUP INTERVAL 30" & vbCrLf &
                       "WAKEUP INTERVAL = 90000" & vbCrLf &
                       "EMAIL TO ADDRESS = x@example.com" & vbCrLf &
                       "%E-mail address" & vbCrLf &
                       "bob@example.com" & vbCrLf)

                ' The faults are: an unknown option, WAKEUP INTERVAL without "=", an interval that
                ' is too long, and EMAIL TO where FROM is required.
                Assert.Equal(-1S, ProcessParameters())
                ' All the faults share one window rather than opening one each.
                Assert.Equal(1, Application.OpenForms.OfType(Of frmPseudoMsgBoxNew).Count())
                Dim strWindow As String = MessageWindowsText()
                Assert.Contains("Unrecognized Option, scanning:" & vbCrLf & """FOO""", strWindow)
                Assert.Contains("Missing ""="" after ""WAKEUP INTERVAL""", strWindow)
                ' Counting 30 as 00:00:30, as above, 90000 is 25 hours, past the one-day limit of
                ' 86400.
                Assert.Contains("the maximum time allowed for the WAKUP interval is one day", strWindow)
                Assert.Contains("Missing ""FROM""", strWindow)
                Assert.Contains("There is at least one parameter error", strWindow)
                Assert.Contains("*  Missing ""FROM""", LogText())
                Assert.Contains("There is at least one parameter error", LogText())
                ' With errors the SMTP record's credentials are not saved.
                Assert.Equal("", My.Settings.SMTPUSERCODE)
                Assert.Contains("SMTP username / password combination was not saved", LogText())
                ' A password after a space is masked as one after "/" is, a "/" in it too.
                Assert.Contains(">>>>>>  SMTP localhost PORT# 587 alice XXXXXXXX", LogText())
                Assert.DoesNotContain("secret", LogText())
            End Sub)
    End Sub

    <Fact>
    Public Sub AFileWithoutTheNotificationMarker_IsAnError()
        RunOnUiThread(
            Sub()
                NewRun("SMTP localhost PORT# 587 alice/secret" & vbCrLf & "bob@example.com" & vbCrLf)

                ' Without a "%E-mail address" line, bob's record belongs to no section.
                Assert.Equal(-1S, ProcessParameters())
                Assert.Contains("Missing ""Notification"" Section separator record", MessageWindowsText())
                ' The parameter file is let go, so it can be mended while the program runs.
                File.OpenWrite(mstrParamFilePath).Close()
            End Sub)
    End Sub

End Class
