Option Explicit On
Option Infer Off

Imports System.IO

Module mdlNewCallListProcessor

    ''' <summary>
    ''' Reads the "%New E-mail address Format" entries from the current position of filParameter to
    ''' the end. Each NOTIFICATION_SECTION starts an entry; the records after a section word belong
    ''' to that section. An entry is notified when its alert strings select strAlertMsg and the time
    ''' now is inside its ALERTTIME windows (any time when it has none) and outside its EXCLUDETIME
    ''' windows. Its addresses are appended to EmailAddresses and its DIALOUT records to
    ''' DialOutNumbers, both counts growing from the caller's value. A bad record is logged and
    ''' reading goes on. With bolSyntaxCheckOnly every record is checked and nothing is selected.
    ''' Returns True when any record was in error.
    ''' </summary>
    Public Function NewStyleCallListEntryProcessor(ByRef strAlertMsg As String,
                                                   ByRef filParameter As StreamReader,
                                                   ByRef EmailAddresses() As mdlPhoneAlertModule.typDestinationAddress,
                                                   ByRef intRecipientCount As Short,
                                                   ByRef DialOutNumbers() As mdlPhoneAlertModule.typDestinationAddress,
                                                   ByRef intDialOutCount As Short,
                                                   ByVal bolSyntaxCheckOnly As Boolean) As Boolean
        Dim strInBuff As String = ""
        Dim bolErrorsFound As Boolean
        Dim bolInEntry As Boolean
        Dim intOffset As Short
        Dim strAlertMsgUCase As String = strAlertMsg.ToUpper

        ' The entry being read
        Dim lstAddrs As New List(Of mdlPhoneAlertModule.typDestinationAddress)
        Dim lstDialOuts As New List(Of mdlPhoneAlertModule.typDestinationAddress)
        Dim bolHasAlertString As Boolean    ' a positive ALERTSTRING was given
        Dim bolAlertMatched As Boolean      ' a positive ALERTSTRING is in the alert
        Dim bolAlertExcluded As Boolean     ' a NOT ALERTSTRING is in the alert
        Dim bolHasAlertTime As Boolean
        Dim bolInAlertTime As Boolean
        Dim bolInExcludeTime As Boolean

        Token.SubType = 0
        Do
            GetNextRecord(filParameter, strInBuff)
            Try
                ' The entry ends at the next NOTIFICATION_SECTION or at the end of the file.
                If Token.Type = conEOF Or (Token.Type = conRsvdWd And Token.SubType = conNotificationSection) Then
                    If bolInEntry Then
                        If lstAddrs.Count = 0 Then
                            bolErrorsFound = True
                            LogWrite(mconstrLogErrorRec & "This " & conNotificationRsvdWdStr & " entry has no e-mail address")
                        ElseIf Not bolSyntaxCheckOnly _
                                AndAlso (bolAlertMatched Or Not bolHasAlertString) AndAlso Not bolAlertExcluded _
                                AndAlso (bolInAlertTime Or Not bolHasAlertTime) AndAlso Not bolInExcludeTime Then
                            For Each typAddr As mdlPhoneAlertModule.typDestinationAddress In lstAddrs
                                EmailAddresses(intRecipientCount) = typAddr
                                intRecipientCount += 1S
                            Next
                            For Each typDialOut As mdlPhoneAlertModule.typDestinationAddress In lstDialOuts
                                DialOutNumbers(intDialOutCount) = typDialOut
                                intDialOutCount += 1S
                            Next
                        End If
                    End If
                    If Token.Type = conEOF Then Exit Do

                    bolInEntry = True
                    lstAddrs.Clear()
                    lstDialOuts.Clear()
                    bolHasAlertString = False
                    bolAlertMatched = False
                    bolAlertExcluded = False
                    bolHasAlertTime = False
                    bolInAlertTime = False
                    bolInExcludeTime = False
                    Continue Do
                End If

                If Not bolInEntry Then
                    Throw New ApplicationException("A record comes before the first " & conNotificationRsvdWdStr)
                End If
                ' A subsection word only changes the section of the records that follow it.
                If Token.Type = conRsvdWd Then Continue Do

                Select Case Token.SubType
                    Case conNotificationSection
                        Dim typAddr As New mdlPhoneAlertModule.typDestinationAddress
                        Dim strParts() As String = strInBuff.Split(":"c)
                        typAddr.addr = strParts(0).Trim
                        If strParts.Length > 2 OrElse (strParts.Length = 2 AndAlso strParts(1).Trim <> mconBlindCarbonCopyString) Then
                            Throw New ApplicationException("Only "": " & mconBlindCarbonCopyString & """ may follow the e-mail address")
                        End If
                        typAddr.BCC = strParts.Length = 2
                        If Not IsValidEmail(typAddr.addr) Then
                            Throw New ApplicationException("Invalid e-mail address """ & typAddr.addr & """")
                        End If
                        lstAddrs.Add(typAddr)

                    Case conAlertStringSection
                        Dim bolNot As Boolean = False
                        Dim strAlertString As String = strInBuff
                        GetAlertString(bolNot, strAlertString)
                        strAlertString = strAlertString.Trim.Trim(""""c)
                        If bolNot Then
                            bolAlertExcluded = bolAlertExcluded Or strAlertMsgUCase.Contains(strAlertString)
                        Else
                            bolHasAlertString = True
                            bolAlertMatched = bolAlertMatched Or strAlertMsgUCase.Contains(strAlertString)
                        End If

                    Case conTimeSection
                        bolHasAlertTime = True
                        bolInAlertTime = bolInAlertTime Or IsNowInTimeWindow(strInBuff)

                    Case conExcludeTimeSection
                        bolInExcludeTime = bolInExcludeTime Or IsNowInTimeWindow(strInBuff)

                    Case conDialOutSection
                        ' phone-number [TAP-centre-number [TAP-centre-name]]; the name is the rest of
                        ' the record.
                        Dim typDialOut As New mdlPhoneAlertModule.typDestinationAddress
                        typDialOut.PhoneNumber = GetToken(strInBuff, intOffset, " ")
                        typDialOut.TAPcenterNum = GetToken("", intOffset, " ")
                        If typDialOut.TAPcenterNum <> "" Then
                            typDialOut.TAPcenterName = Mid(strInBuff, intOffset + Len(typDialOut.TAPcenterNum)).Trim
                        End If
                        lstDialOuts.Add(typDialOut)
                End Select

            Catch excError As ApplicationException
                bolErrorsFound = True
                LogWrite(mconstrLogErrorRec & excError.Message & " in the following parameter record: " & strInBuff)
            End Try
        Loop

        Return bolErrorsFound
    End Function

    ''' <summary>
    ''' Reads a window "HH:MM - HH:MM" on the 24-hour clock, both ends included. An end before the
    ''' start runs past midnight, so "22:00 - 06:00" holds 23:30 and 05:00. Throws an
    ''' ApplicationException when the window does not parse or is out of range.
    ''' </summary>
    Private Function IsNowInTimeWindow(ByVal strWindow As String) As Boolean
        Dim strEnds() As String = strWindow.Split("-"c)
        Dim intNow As Integer = Now.Hour * 60 + Now.Minute
        Dim intStart, intEnd As Integer

        If strEnds.Length <> 2 Then
            Throw New ApplicationException("A time window ""HH:MM - HH:MM"" was expected")
        End If
        intStart = MinutesOfDay(strEnds(0))
        intEnd = MinutesOfDay(strEnds(1))

        If intStart <= intEnd Then
            Return intStart <= intNow And intNow <= intEnd
        End If
        Return intNow >= intStart Or intNow <= intEnd
    End Function

    Private Function MinutesOfDay(ByVal strTime As String) As Integer
        Dim strParts() As String = strTime.Trim.Split(":"c)
        Dim intHours, intMinutes As Integer

        If strParts.Length = 2 AndAlso (strParts(0) Like "#" Or strParts(0) Like "##") AndAlso strParts(1) Like "##" Then
            intHours = StringToInt2(strParts(0))
            intMinutes = StringToInt2(strParts(1))
            If intHours <= 23 And intMinutes <= 59 Then Return intHours * 60 + intMinutes
        End If
        Throw New ApplicationException("The time """ & strTime.Trim & """ is not a valid HH:MM time of day")
    End Function

End Module
