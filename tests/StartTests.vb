''' <summary>
''' Starts frmPhoneAlert against a local SMTP test server and follows alerts through the running
''' form. frmPhoneAlert_Load reads the settings and parameter file, then FSW or tmrFileCheck calls
''' CheckAlertFile, which mails the text through AlertSend or moves the file to ErrorFiles. The
''' tests also cover the Options menu toggles, the keep-alive message and its warning, and the
''' window position kept between runs. Results are awaited with WaitFor, because the watcher and the
''' timer act only after the test has written the file.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_OpensTheWindowAndMailsAnAlertTheWatcherSees()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    NewRun(strOldStyleCallList)
                    ' Show raises Load, which starts tmrFileCheck and the watcher once
                    ' ProcessParameters has found no errors.
                    My.Forms.frmPhoneAlert.Show()
                    With My.Forms.frmPhoneAlert
                        Assert.Equal("&Options", .mnuOptions.Text)
                        Assert.Equal("Change SMTP Logon Info", .btnChangeSMTPlogon.Text)
                        Assert.True(.tmrFileCheck.Enabled)
                        Assert.StartsWith("PhoneAlert ", .Text)
                        Assert.Contains(.Text, LogText())
                    End With
                    Assert.Contains("*   SMTP option SET. Server: localhost", LogText())

                    ' CheckAlertFile turns the line breaks into spaces and trims the ends, so the
                    ' subject reads "DISK FULL on srv1".
                    File.WriteAllText(strAlertFile, "DISK FULL" & vbCrLf & "on srv1" & vbCrLf)
                    ' On success the alert file is deleted, not moved, and the status strip shows
                    ' the time and the text.
                    Assert.True(WaitFor(Function() smtp.ReceivedEmailCount = 1 And Not File.Exists(strAlertFile)))
                    Assert.Equal("DISK FULL on srv1", smtp.ReceivedEmail(0).Headers("Subject"))
                    Assert.Contains("DISK FULL on srv1", My.Forms.frmPhoneAlert.tsslMostRecentAlert.Text)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub OptionsMenu_TogglesLoggingAndTheWatcher()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    NewRun(strOldStyleCallList)
                    My.Forms.frmPhoneAlert.Show()
                    With My.Forms.frmPhoneAlert
                        ' The first click logs the change with logging still on, then sets
                        ' mbolNoLogging, so the next LogWrite leaves the log's length unchanged.
                        .mnuNoLogging.PerformClick()
                        Dim intLogLength As Integer = LogText().Length
                        LogWrite("not logged")
                        Assert.Equal(intLogLength, LogText().Length)
                        .mnuNoLogging.PerformClick()
                        LogWrite("logged again")
                        Assert.Contains("logged again", LogText())

                        ' With the watcher's events off, only tmrFileCheck can find the file. The
                        ' test expects it not to do so within two seconds at the default wake-up
                        ' interval.
                        .mnuFileWatcher.PerformClick()
                        Assert.False(FSW.EnableRaisingEvents)
                        Assert.Equal(Color.OrangeRed, .mnuFileWatcher.BackColor)
                        File.WriteAllText(strAlertFile, "DISK FULL on srv1")
                        Assert.False(WaitFor(Function() smtp.ReceivedEmailCount > 0, 2))
                        .mnuFileWatcher.PerformClick()
                        Assert.True(FSW.EnableRaisingEvents)
                    End With
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub WakeUpInterval_PicksUpTheAlertWithTheWatcherOff()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' An interval of 1 makes every timer tick check the alert file, which covers
                    ' for the watcher being off.
                    NewRun("NOFILESYSTEMWATCHER" & vbCrLf & "WAKEUP INTERVAL = 1" & vbCrLf & strOldStyleCallList)
                    My.Forms.frmPhoneAlert.Show()
                    Assert.False(FSW.EnableRaisingEvents)

                    File.WriteAllText(strAlertFile, "DISK FULL on srv1")

                    Assert.True(WaitFor(Function() smtp.ReceivedEmailCount = 1 And Not File.Exists(strAlertFile), 5))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub KeepAlive_IsNotMailed_AndItsAbsenceMailsTheWarning()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    NewRun("KEEP ALIVE" & vbCrLf & "NOFILESYSTEMWATCHER" & vbCrLf & "WAKEUP INTERVAL = 1" & vbCrLf & strOldStyleCallList)
                    My.Forms.frmPhoneAlert.Show()
                    ' The last keep-alive is set an hour back so that its update to now can be
                    ' seen. A keep-alive text is deleted without being mailed.
                    gtimLastKeepAliveSeen = Now.AddHours(-1)

                    File.WriteAllText(strAlertFile, "KEEP ALIVE from the monitor")
                    Assert.True(WaitFor(Function() Not File.Exists(strAlertFile), 5))
                    Assert.Equal(0, smtp.ReceivedEmailCount)
                    Assert.True(Now.Subtract(gtimLastKeepAliveSeen).TotalMinutes < 1)

                    ' Moving the last-seen time back one default interval makes the next tick send
                    ' the warning. mtimLastKeepAliveWarning starts at Date's default value, so
                    ' this first warning is not held back.
                    gtimLastKeepAliveSeen = Now.AddMinutes(-gconKeepAliveIntervalDefault)
                    Assert.True(WaitFor(Function() smtp.ReceivedEmailCount = 1, 5))
                    Assert.Equal(mstrKeepAliveWarning, smtp.ReceivedEmail(0).Headers("Subject"))
                    ' Repeated only after gconKeepAliveErrorWarnInterval minutes.
                    Assert.False(WaitFor(Function() smtp.ReceivedEmailCount > 1, 2))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub AlertThatCannotBeSent_IsMovedToErrorFilesWithTheReason()
        RunOnUiThread(
            Sub()
                ' No SMTP server listens.
                NewRun(strOldStyleCallList)
                My.Forms.frmPhoneAlert.Show()

                ' With no server, AlertSend returns True, so CheckAlertFile passes the file to
                ' CopyAndRemoveFile with "ErrorFiles". The copy keeps the text as written, and a
                ' ReadMe.txt is placed beside it.
                File.WriteAllText(strAlertFile, "DISK FULL on srv1")

                Dim strErrorFiles As String = Path.Combine(strAppDir, "ErrorFiles")
                Assert.True(WaitFor(Function() Directory.Exists(strErrorFiles) AndAlso Directory.GetFiles(strErrorFiles, "ThisAlertFileCausedAnError_*.txt").Length = 1))
                Assert.False(File.Exists(strAlertFile))
                Assert.Equal("DISK FULL on srv1", File.ReadAllText(Directory.GetFiles(strErrorFiles, "ThisAlertFileCausedAnError_*.txt")(0)))
                Assert.True(File.Exists(Path.Combine(strErrorFiles, "ReadMe.txt")))
                ' AlertSend's window gives SendSMTPmail's reason.
                Assert.Matches("""SendSMTPmail"" returned an error: \S", MessageWindowsText())
            End Sub)
    End Sub

    <Fact>
    Public Sub FirstStart_SearchesForPreviousSettingsOnce_AndTheWindowReopensWhereItWasClosed()
        RunOnUiThread(
            Sub()
                NewRun(strOldStyleCallList)
                ' As on a first start: no settings saved, so REFRESHSETTINGS is True.
                My.Settings.Reset()
                My.Forms.frmPhoneAlert.Show()
                ' After this search REFRESHSETTINGS is False, so the second start does not search
                ' again.
                Assert.Contains("The ""Settings.Upgrade()"" method did not find any previous User Settings.", LogText())
                Assert.False(My.Settings.REFRESHSETTINGS)
                Assert.Equal("", MessageWindowsText())
                My.Forms.frmPhoneAlert.Location = New Point(123, 77)
                My.Forms.frmPhoneAlert.Size = New Size(600, 250)
                ' FormClosing stores the location and size, and the next Load applies them. The
                ' size is applied because it is no longer empty.
                My.Forms.frmPhoneAlert.Close()
                Assert.Contains("PhoneAlert ended", LogText())

                NewRun(strOldStyleCallList)
                My.Forms.frmPhoneAlert.Show()

                Assert.DoesNotContain("Settings.Upgrade()", LogText())
                Assert.Equal(New Point(123, 77), My.Forms.frmPhoneAlert.Location)
                Assert.Equal(New Size(600, 250), My.Forms.frmPhoneAlert.Size)
            End Sub)
    End Sub

End Class
