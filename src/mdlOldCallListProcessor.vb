Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Net.Mail

Module mdlOldCallListProcessor

    Public Function FormatErrMsg(strEmailAddr As String, intParamRecCount As Integer, bolHeadingPrinted As Boolean) As String

        Dim strErrMsgHeader As String = ""
        Dim exError As Exception

        Try
            If Not bolHeadingPrinted Then
                strErrMsgHeader = "The email address(es) below are not in the valid format. The number following the address refers to its relative position in the NOTIFICATION section of your parameter file." & vbCrLf &
                                    New String(" "c, 23) & "Email address       Position in the Recipient list" & vbCrLf & vbCrLf
            End If

            ' Example: ("bob@", 7, True) gives Invalid address:  "bob@", a tab, then " at record :
            ' 7".
            Return strErrMsgHeader & "Invalid address:  """ & strEmailAddr & """" & vbTab & " at record : " & intParamRecCount & vbCrLf
        Catch ex As Exception
            exError = ex
        End Try

        If strErrMsgHeader <> "" Then
            MsgBox("Error in procedure : FormatErrMsg" & vbCrLf & strErrMsgHeader, MsgBoxStyle.Exclamation, "FormatErrMsg")
            Return ""
        End If

        If exError.Message <> "" Then
            MsgBox("Error in procedure : FormatErrMsg" & vbCrLf & "This routine got an error. The message returned is:" & vbCrLf & exError.Message, MsgBoxStyle.Exclamation, "FormatErrMsg")
            Return ""
        End If

        MsgBox("Error in procedure : FormatErrMsg" & vbCrLf & "Unknown Error result", MsgBoxStyle.Exclamation, "FormatErrMsg")
        Return ""

    End Function

    ''' <summary>
    ''' Strips a leading "-" or "NOT " from the alert text and then sets bolNot. It only ever sets
    ''' bolNot to True, so the caller must reset it for each record. An ApplicationException is
    ''' rethrown so the per-record handler deals with it.
    ''' </summary>
    Public Sub GetAlertString(ByRef bolNot As Boolean, ByRef strAlertString As String)

        Dim strErrMsg As String = ""
        Dim exError As Exception
        Dim intDelta As Integer = 0  'Num of characters to remove to check for a "NOT"

        Try
            Dim strTmp As String = strAlertString.Trim
            If strTmp.StartsWith("-") Or strTmp.StartsWith("NOT ", StringComparison.OrdinalIgnoreCase) Then
                'Remove the "-" or the "NOT"
                intDelta = If(strTmp.StartsWith("-"), 1, 3)
                ' Example: "- DISK FULL" becomes "DISK FULL", and "NOT DISK FULL" becomes "DISK
                ' FULL".
                strTmp = strTmp.Remove(0, intDelta)
                strAlertString = strTmp.TrimStart()
                bolNot = True
            End If
            Exit Sub

        Catch ex As ApplicationException
            Throw
        Catch ex As Exception
            exError = ex
        End Try

        If strErrMsg <> "" Then
            MsgBox("Error in procedure : GetAlertString" & vbCrLf & strErrMsg, MsgBoxStyle.Exclamation, "GetAlertString")
            Exit Sub
        End If

        If Err.Description <> "" Then
            MsgBox("Error in procedure : GetAlertString" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "GetAlertString")
            Exit Sub
        End If

        If exError.Message <> "" Then
            MsgBox("Error in procedure : GetAlertString" & vbCrLf & "This routine got an error. The message returned Is:" & vbCrLf & exError.Message, MsgBoxStyle.Exclamation, "GetAlertString")
            Exit Sub
        End If

        MsgBox("Error in procedure : GetAlertString" & vbCrLf & "Unknown Error result", MsgBoxStyle.Exclamation, "GetAlertString")

    End Sub

    Public Function IsValidEmail(strEmailAddr As String) As Boolean
        Dim strErrMsg As String = ""
        Dim eaTest As MailAddress

        Try
            eaTest = New MailAddress(strEmailAddr)
            Return eaTest.Address = strEmailAddr        '.Address returns the email address without the Display Name if any.

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends recipients from the current position of filParameter to the end of the stream.
    ''' intRecipientCount is increased, never reset, so appending starts at the caller's value, and
    ''' strEmailAddresses must already have room for every accepted address.
    ''' </summary>
    Public Sub OldStyleCallListEntryProcessor(ByRef filParameter As StreamReader,
                                                    ByRef strAlertMsg As String,
                                                    ByRef strEmailAddresses() As mdlPhoneAlertModule.typDestinationAddress,
                                                    ByRef intRecipientCount As Short)
        Const JOB_TRACE As Boolean = False

        Dim strErrMsg As String = ""

        ' Counts every line read, including blank and comment lines, so the position reported is
        ' the physical record number.
        Dim intParamRecCount As Integer = 0
        Dim bolHeadingPrinted As Boolean 'Used to tell FormatErrMsg if the standard message has been printed and so not be printed again

        'Create a reusable ready to go instance. Only do this once to avoid wasting time repeatedly creating new instances and then 
        'presumably swapping them out in memory. A dialog.show is invoked when an message is needed.

        Dim rawLine As String
        Dim ParameterRecord As String = ""
        Dim rawEmailAddr As String = ""
        Dim rawAlert As String = ""

        ' One form is reused for every record error, so messages pile up in a single non-modal
        ' window.
        Dim frmGenericMsgBox As New frmPseudoMsgBoxNew

        Dim bolNot As Boolean
        Dim bolBCC As Boolean   'The ": BCC" of the record being read
        Dim validSyntax As Boolean
        Dim delimiter() As Char = {":"c}

        Dim EmailHashSetA As New HashSet(Of String)   'Contains the GOOD addresses whose "NOT" alert did not match
        Dim EmailHashSetC As New HashSet(Of String)   'Contains the addresses that will not get an email
        Dim EmailHashSetB As New HashSet(Of String)   'Contains the GOOD addresses that are sent directly
        Dim EmailHashSetBCC As New HashSet(Of String)   'Contains the addresses in A whose record has ": BCC"

        While Not filParameter.EndOfStream
            Try
                ' These flags must be cleared per record because GetAlertString and the quote
                ' parsing only ever set them.
                bolNot = False
                bolBCC = False
                validSyntax = False

                rawLine = filParameter.ReadLine
                intParamRecCount += 1

                ' Keeps the untouched line for log and error output.
                ParameterRecord = rawLine
                rawLine = TrimOffSpacesAndCvrtTabs(rawLine)

                If Len(rawLine) < 1 OrElse "%#".Contains(Left(rawLine, 1)) Then
                    Continue While
                End If

                'See if this rec has a comment and if so throw it away
                If rawLine.IndexOf("#") >= 0 Then
                    ' Everything after the first "#" is dropped, so "#" cannot appear inside an
                    ' address or alert string.
                    rawLine = rawLine.Split("#"c)(0).Trim
                End If

                If rawLine.IndexOf("""") >= 0 Then
                    ' Without this check, a lone quote would still split into two parts and the
                    ' rest of the line would silently become the alert.
                    If rawLine.Substring(rawLine.IndexOf("""") + 1).IndexOf("""") < 0 Then
                        Throw New ApplicationException("No matching "" to end the Alert string ")
                    End If
                    Dim sa As String() = rawLine.Split(""""c)
                    rawAlert = sa(1)  'The Alert Specifier
                    rawLine = sa(0).Trim  'The part before the first quote after trimming white space

                    'Because there can be spaces, am going to assume that the Alert specifier string has at least two (2) spaces
                    'in it,so the EOL can be preceded immediately by " or ". To limit how much I check I will check only the last 3 chars.
                    'Since a valid EOL with a "-" will have this form : XXX -"XXX. The "-" will have one blank between the XXX and the -
                    'A valid EOL with a "NOT" will have this form : XXX NOT "XXX. The "NOT" will have one blank between the XXX and the NOT
                    bolNot = rawLine.ToUpper.EndsWith("NOT") Or rawLine.EndsWith("-")

                    If bolNot Then
                        rawLine = rawLine.Substring(0, rawLine.Length - 1).Trim
                        If rawLine.ToUpper.EndsWith("NO") Then    'Skip the rest, this could be an account or name with NOT in it at the end
                            rawLine = rawLine.Substring(0, rawLine.Length - 2).Trim
                        End If
                    End If

                    ' The colon must come directly before the qualifier. Removing it leaves only
                    ' the address, plus an optional ":BCC", for the split below.
                    If rawLine.EndsWith(":") Then
                        rawLine = rawLine.Substring(0, rawLine.Length - 1).Trim
                    Else
                        Throw New ApplicationException(" The quoted alert string can only be preceded by ""-"" or ""NOT"". ")
                    End If
                End If

                Dim pra() As String
                pra = rawLine.Split(delimiter, StringSplitOptions.None)
                Select Case pra.Count
                    Case 1
                        rawEmailAddr = pra(0).Trim
                    Case 2
                        rawEmailAddr = pra(0).Trim
                        If pra(1).Trim.ToUpper = "BCC" Then
                            bolBCC = True
                        Else
                            rawAlert = pra(1)
                            If rawAlert.Length <> 0 Then GetAlertString(bolNot, rawAlert)
                        End If
                    Case 3
                        rawEmailAddr = pra(0).Trim
                        If pra(1).Trim.ToUpper = "BCC" Then
                            bolBCC = True
                        Else
                            Throw New ApplicationException(" Error : BCC expected after first "":"" ")
                        End If
                        rawAlert = pra(2)  'Split off the portion I want to evaluate
                        If rawAlert.Length <> 0 Then GetAlertString(bolNot, rawAlert)
                    Case Else
                        Throw New ApplicationException(" Error : more than two "":"" in the record ")
                End Select

                'At this point I will have a raw Alert (could be quoted), raw Email address, an indicator if I have a NOT (ignore) or not (evaluate)
                'If do not have an alert, then I just take the item.
                'If I have an alert with "bolNot", exclude it if the alert is found in the alert message, otherwise keep it.
                'If I have an alert without "bolNot", take the item.
                If rawAlert.Length = 0 Then
                    If Not IsValidEmail(rawEmailAddr) Then Throw New ApplicationException(FormatErrMsg(rawEmailAddr, intParamRecCount, bolHeadingPrinted))
                    'Do nothing since the email is to be sent regardless of the Alert
                    validSyntax = True
                Else
                    'See if the Alert condition is true or false
                    Dim bolCheck As Boolean = strAlertMsg.ToUpper.Contains(rawAlert.ToUpper)
                    ' A NOT entry never goes into the array here. A match puts it in C and it is
                    ' never sent. No match puts it in A, and it is appended after the loop unless
                    ' another line put it in C.
                    If bolNot Then  'This will exclude as a failed filter but include in an error message. While others make it past the filter
                        If bolCheck Then
                            If Not IsValidEmail(rawEmailAddr) Then Throw New ApplicationException(FormatErrMsg(rawEmailAddr, intParamRecCount, bolHeadingPrinted))
                            Try
                                EmailHashSetC.Add(rawEmailAddr)  'SKIP. This goes to the rejected hashset C
                            Catch ex As ArgumentException
                                LogWrite("<<<<<<  ERROR: UNEXPECTED : Multiple DO NOT SEND for this parameter :" & ParameterRecord, False, JOB_TRACE, 0)
                            End Try
                        Else
                            If Not IsValidEmail(rawEmailAddr) Then Throw New ApplicationException(FormatErrMsg(rawEmailAddr, intParamRecCount, bolHeadingPrinted))
                            EmailHashSetA.Add(rawEmailAddr)  'Just add to list, proceed with processing
                            If bolBCC Then EmailHashSetBCC.Add(rawEmailAddr)
                        End If
                    Else
                        validSyntax = True
                    End If
                End If

                If validSyntax Then
                    If Not IsValidEmail(rawEmailAddr) Then Throw New ApplicationException(FormatErrMsg(rawEmailAddr, intParamRecCount, bolHeadingPrinted))
                    strEmailAddresses(intRecipientCount).addr = rawEmailAddr
                    strEmailAddresses(intRecipientCount).BCC = bolBCC
                    intRecipientCount += 1
                    ' Directly sent addresses are kept in B only for the overlap check after the
                    ' loop.
                    EmailHashSetB.Add(rawEmailAddr)

                ElseIf Not bolNot Then
                    LogWrite("*  Recipient """ & rawEmailAddr & """ skipped. The Alert matched a Not condition.", False, JOB_TRACE, 2)
                    LogWrite(ParameterRecord, False, JOB_TRACE, 0)
                End If

            Catch asex As ApplicationException
                ' A bad record is logged and shown, then reading continues with the next record.
                LogWrite("*  " & asex.Message, False, JOB_TRACE, 2)
                LogWrite(">>>>>>  " & ParameterRecord, False, JOB_TRACE, 0)
                With frmGenericMsgBox
                    'Do not show this title more than once
                    If Not bolHeadingPrinted Then
                        bolHeadingPrinted = True
                        .Text = "Error in procedure : OldStyleCallListEntryProcessor"
                        .Controls("tbxMessage").Text = "ERRORS IN YOUR PARAMETER FILE" & vbCrLf & vbCrLf &
                                             "You have errors in the Email (or Recipient List) section of your parameter file. " & vbCrLf &
                                             "This is where you list the people that PhoneAlert should notify. Please examine this file and fix the error(s) listed below." & vbCrLf &
                                             "PhoneAlert will continue to run but these messages will accumulate and the log file will continue to fill up." & vbCrLf & vbCrLf &
                                             "    You could use the NOLOGGING option from the Options menu to suppress logging." & vbCrLf & vbCrLf
                    End If
                    .Controls("tbxMessage").Text += asex.Message & " in the following parameter record:" & vbCrLf & ">>>>>>  " & ParameterRecord & vbCrLf & vbCrLf
                    ' Show is non-modal, so the loop keeps running while the form is open.
                    .Show()
                End With
            Catch ex As Exception
                ' Any other exception stops reading. strErrMsg then skips the list-building step
                ' below.
                strErrMsg = ex.Message
                Exit While
            End Try
        End While  'Process each parameter record

        ' Reached only when every record was read without an unexpected exception.
        If strErrMsg = "" Then
            For Each Item As String In EmailHashSetC
                LogWrite("*  Recipient """ & Item & """ skipped. The Alert matched a ""Not"" condition. ", False, JOB_TRACE, 0)
            Next

            'Make sure the Send (B) and Do Not Send (C) categories are distinct, e.g., a name didn't make it into both somehow. 
            For Each Item As String In EmailHashSetC
                ' The overlap is only logged. The address is already in the array and stays there.
                If EmailHashSetB.Contains(Item) = True Then
                    LogWrite("<<<<<<  ERROR: Recipient """ & Item & """ is in both the Send And Do Not Send group. ", False, JOB_TRACE, 0)
                    LogWrite("*  You have an inconsistent entries in the Email (or Recipient List) section of your parameter file." & vbCrLf & vbCrLf &
                             "It could be something of the form : ""NOT ALERT"" and ""ALERT"" for example.", False, JOB_TRACE, 0)
                End If
            Next

            ' An exclusion on any line wins. Example: "NOT X" and "NOT Y" lines for the same
            ' address with a message containing X leave it in both A and C, and this removes it.
            EmailHashSetA.ExceptWith(EmailHashSetC)

            'Now eliminate any recipients and put the good ones in the destination array that is passed back as a parameter
            For Each Item As String In EmailHashSetA
                ' Addresses from A follow the direct ones, in no guaranteed HashSet order.
                strEmailAddresses(intRecipientCount).addr = Item
                strEmailAddresses(intRecipientCount).BCC = EmailHashSetBCC.Contains(Item)
                intRecipientCount += 1
            Next

            Exit Sub
        End If

        ' Reached only after the loop was ended by a non-ApplicationException.
        Dim strTmpFormMessage As String = frmPseudoMsgBox.pmbSeparator & "Error in procedure : OldStyleCallListEntryProcessor" & vbCrLf

        If strErrMsg <> "" Then
            frmPseudoMsgBox.Tag = strTmpFormMessage & strErrMsg
        ElseIf Err.Description <> "" Then
            frmPseudoMsgBox.Tag = strTmpFormMessage & Err.Description
        Else
            frmPseudoMsgBox.Tag = strTmpFormMessage & "  " & ErrorToString() & vbCrLf & "  Error # = " & Err.Number
        End If

        frmPseudoMsgBox.Show()
    End Sub

End Module
