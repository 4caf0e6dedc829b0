''' <summary>
''' Drives AlertSend against a local SMTP test server and checks the message that arrives: its
''' subject, sender, To and BCC lists and body, and the recipient count passed back by reference.
''' Each test first loads a call list and runs ProcessParameters, because AlertSend works from the
''' recipients that parsing sets up. A False result from AlertSend is the success case, and True is
''' the error case. CheckAlertFile relies on this when it moves the alert file to ErrorFiles on
''' True.
''' </summary>
Public Class AlertTests

    <Fact>
    Public Sub OriginalStyleAlert_IsMailedToItsRecipients()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    NewRun(strOldStyleCallList)
                    ' ProcessParameters returns -1 when the parameter file has errors.
                    ' frmPhoneAlert_Load stops on that value before it watches any alert file.
                    Assert.NotEqual(-1S, ProcessParameters())
                    Dim intCount As Short = 0

                    ' The same alert text is expected as both the subject and the body.
                    Assert.False(AlertSend("DISK FULL on srv1", intCount))

                    ' There are three recipients in all, though the To header names only two,
                    ' because carol is sent only a blind copy.
                    Assert.Equal(3S, intCount)
                    Assert.Equal(1, smtp.ReceivedEmailCount)
                    With smtp.ReceivedEmail(0)
                        Assert.Equal("DISK FULL on srv1", .Headers("Subject"))
                        Assert.Equal("phonealert@example.com", .FromAddress.Address)
                        Assert.Equal("bob@example.com, dave@example.com", .Headers("To"))
                        Assert.Equal("carol@example.com", Addresses(.BccAddresses))
                        Assert.Equal("DISK FULL on srv1", .MessageParts(0).BodyData.Trim())
                    End With
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub NotText_ExcludesItsRecipient()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' A text that only begins with the letters NOT is no NOT condition, and a NOT
                    ' record without an address is reported while the records after it are read.
                    NewRun(strOldStyleCallList & "-""TEST""" & vbCrLf & "erin@example.com : NOTICE" & vbCrLf)
                    ProcessParameters()
                    Dim intCount As Short = 0

                    Assert.False(AlertSend("a TEST alert on the SERVICE", intCount))

                    ' The count stays at three: erin is added and dave is skipped.
                    Assert.Equal(3S, intCount)
                    Assert.Equal("bob@example.com, erin@example.com", smtp.ReceivedEmail(0).Headers("To"))
                    Assert.Contains("Recipient ""dave@example.com"" skipped", LogText())
                    Assert.Contains("The quoted alert string can only be preceded by", MessageWindowsText())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub BccOfANotRecord_StaysWithItsOwnAddress()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    NewRun("SMTP localhost PORT# 587 alice/secret" & vbCrLf &
                           "%E-mail address" & vbCrLf &
                           "frank@example.com : BCC : NOT ""TEST""" & vbCrLf &
                           "bob@example.com" & vbCrLf)
                    ' frank's NOT "TEST" condition is not met by DISK FULL, so he is mailed. The
                    ' BCC marker between his address and the condition makes him a blind-copy
                    ' recipient and does not carry over to the next address.
                    ProcessParameters()
                    Dim intCount As Short = 0

                    Assert.False(AlertSend("DISK FULL", intCount))

                    Assert.Equal("bob@example.com", smtp.ReceivedEmail(0).Headers("To"))
                    Assert.Equal("frank@example.com", Addresses(smtp.ReceivedEmail(0).BccAddresses))
                    Assert.Contains("frank@example.com:" & vbTab & "BCC", LogText())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ARecipientTheServerRefuses_MakesTheSendAnError()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' The test server refuses an address whose domain is shorter than five characters.
                    NewRun(strOldStyleCallList & "eve@a.bc" & vbCrLf)
                    ProcessParameters()

                    ' True is the error result. The count is not checked here, so a literal is
                    ' passed for the ByRef argument.
                    Assert.True(AlertSend("DISK FULL", 0))

                    Assert.Contains("eve@a.bc", MessageWindowsText())
                    Assert.Contains("Error in procedure : ""SendSMTPmail""", LogText())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub NoEmailBody_SendsAnEmptyBody()
        RunOnUiThread(
            Sub()
                Using smtp = SimpleSmtpServer.Start(intSmtpPort)
                    ' The option record may come before the call list's first record.
                    NewRun("NOEMAILBODY" & vbCrLf & strOldStyleCallList)
                    ProcessParameters()

                    Assert.False(AlertSend("DISK FULL on srv1", 0))

                    Assert.Equal("", smtp.ReceivedEmail(0).MessageParts(0).BodyData.Trim())
                End Using
            End Sub)
    End Sub

End Class
