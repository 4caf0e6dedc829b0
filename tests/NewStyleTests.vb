''' <summary>
''' Feeds new-format call lists to ProcessParameters and AlertSend and checks which
''' NOTIFICATION_SECTION entries NewStyleCallListEntryProcessor selects. Entries are selected by
''' alert strings and by ALERTTIME and EXCLUDETIME windows built around the current clock, and
''' DIALOUT records are kept as backup numbers. Entry builds one entry from an address, one
''' subsection word and one record, and Clock gives the time some hours from now.
''' </summary>
Public Class NewStyleTests

    Private Const strHeader As String =
        "SMTP localhost PORT# 587 alice/secret" & vbCrLf &
        "%New E-mail address Format" & vbCrLf

    Private Shared Function Entry(ByVal strAddress As String, ByVal strSection As String, ByVal strRecord As String) As String
        Return "NOTIFICATION_SECTION" & vbCrLf & strAddress & vbCrLf & strSection & vbCrLf & strRecord & vbCrLf
    End Function

    ''' <summary>
    ''' The result is the hour and minute on the 24-hour clock. For example, at 22:30 Clock(2) gives
    ''' 00:30 and Clock(1) gives 23:30.
    ''' </summary>
    Private Shared Function Clock(ByVal intHoursFromNow As Integer) As String
        Return Now.AddHours(intHoursFromNow).ToString("HH:mm")
    End Function

    <Fact>
    Public Sub NewStyleAlerts_AreMailedToTheEntriesTheirTextsSelect()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' For DISK FULL, bob matches "DISK" and carol has no alert string, so she is
                    ' selected by any alert, as a blind copy. dave needs "CPU", and erin is
                    ' excluded by NOT "DISK".
                    NewRun(strHeader &
                           Entry("bob@example.com", "ALERTSTRING_SUBSECTION", """DISK""") &
                           Entry("carol@example.com : BCC", "DIALOUT_SUBSECTION", "5550100 5550199 TAP Centre") &
                           Entry("dave@example.com", "ALERTSTRING_SUBSECTION", """CPU""") &
                           Entry("erin@example.com", "ALERTSTRING_SUBSECTION", "NOT ""DISK"""))
                    Assert.NotEqual(-1S, ProcessParameters())
                    Assert.Contains("Checking the validity of any Timing window entries.", LogText())

                    ' The second alert is read in the new style too.
                    For Each strAlert As String In {"DISK FULL on srv1", "DISK FULL on srv2"}
                        ' Both alerts select the same entries, so each message goes to bob, with
                        ' carol as a blind copy.
                        Assert.False(AlertSend(strAlert, 0))
                    Next

                    Assert.Equal(2, smtp.ReceivedEmailCount)
                    For Each msg In smtp.ReceivedEmail
                        Assert.Equal("bob@example.com", Addresses(msg.ToAddresses))
                        Assert.Equal("carol@example.com", Addresses(msg.BccAddresses))
                    Next
                    ' The DIALOUT record is split at spaces: first the phone number, then the TAP
                    ' centre number, and the rest of the record after that number is the name. The
                    ' name comes back upper-cased, as the other records do.
                    Assert.Equal("5550100", BackupEmailAddrs(0).PhoneNumber)
                    Assert.Equal("5550199", BackupEmailAddrs(0).TAPcenterNum)
                    Assert.Equal("TAP CENTRE", BackupEmailAddrs(0).TAPcenterName)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub TimeWindows_AcrossMidnightAndExclusions_SelectByTheClock()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' A window from two hours on to one hour on holds now, running past midnight;
                    ' one from an hour on to an hour ago does not.
                    NewRun(strHeader &
                           Entry("bob@example.com", "ALERTTIME_SUBSECTION", Clock(2) & " - " & Clock(1)) &
                           Entry("carol@example.com", "ALERTTIME_SUBSECTION", Clock(1) & " - " & Clock(-1)) &
                           Entry("dave@example.com", "EXCLUDETIME_SUBSECTION", "00:00 - 23:59") &
                           Entry("erin@example.com", "EXCLUDETIME_SUBSECTION", Clock(1) & " - " & Clock(-1)))
                    Assert.NotEqual(-1S, ProcessParameters())

                    Assert.False(AlertSend("DISK FULL on srv1", 0))

                    ' At 10:00, bob's window 12:00 - 11:00 ends before it starts, so it runs past
                    ' midnight and holds 10:00. carol's window 11:00 - 09:00 misses 10:00. dave's
                    ' 00:00 - 23:59 excludes every minute, while erin's exclusion misses now, so
                    ' she is kept.
                    Assert.Equal("bob@example.com,erin@example.com", Addresses(smtp.ReceivedEmail(0).ToAddresses))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub BadEntries_AreLoggedAtStartAndReportedAsParameterErrors()
        RunOnUiThread(
            Sub()
                NewRun(strHeader &
                       "early@example.com" & vbCrLf &
                       Entry("bob@example.com", "ALERTTIME_SUBSECTION", "25:00 - 26:00") &
                       Entry("not an address", "ALERTSTRING_SUBSECTION", """DISK""") &
                       "NOTIFICATION_SECTION" & vbCrLf & "ALERTSTRING_SUBSECTION" & vbCrLf & """CPU""" & vbCrLf)

                Assert.Equal(-1S, ProcessParameters())

                ' Each bad record is logged and reading goes on, so one run reports all four
                ' faults. The last entry fails because its only record is an alert string.
                Dim strLog As String = LogText()
                Assert.Contains("<<<<<<  ERROR: A record comes before the first NOTIFICATION_SECTION in the following parameter record: EARLY@EXAMPLE.COM", strLog)
                Assert.Contains("<<<<<<  ERROR: The time ""25:00"" is not a valid HH:MM time of day", strLog)
                Assert.Contains("<<<<<<  ERROR: Invalid e-mail address ""NOT AN ADDRESS""", strLog)
                Assert.Contains("<<<<<<  ERROR: This NOTIFICATION_SECTION entry has no e-mail address", strLog)
                Assert.Contains("There is at least one parameter error", MessageWindowsText())
            End Sub)
    End Sub

End Class
