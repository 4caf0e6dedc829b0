Option Explicit On

Imports System.Net.Mail

Module mdlPhoneAlertModule

    Private mintIndex As Short
    Public Const gconEndDateOfTrial As Date = #2/20/2005#
    ''' <summary>
    ''' Assigned by AlertSend on each alert to read the parameter file past the notification marker.
    ''' The entry processors receive it as an argument, and AlertSend closes it on both its normal
    ''' and error paths.
    ''' </summary>
    Public gCallListFileReader As IO.StreamReader
    Public mstrPhoneAlertPath As String
    Public mstrPhoneAlertFileName As String
    ''' <summary>
    ''' Set together with mstrAlertFileName and mstrAlertFileDirectory by an ALERT or ALARM option
    ''' record: the full path as CheckFileName resolved it, its name alone and its directory alone.
    ''' </summary>
    Public mstrAlertFilePath As String
    Public mstrAlertFileName As String
    Public mstrAlertFileDirectory As String
    ''' <summary>
    ''' Both ProcessParameters and AlertSend open this file with FileShare.None, so opening it fails
    ''' while another handle to it is open.
    ''' </summary>
    Public mstrParamFilePath As String
    Public mstrParamFileOldVsnPath As String
    Public mstrLicenseKeyFile As String
    ''' <summary>
    ''' Target of every LogWrite call. A LOG option record replaces it mid-run, and all log lines
    ''' after that go to the new file.
    ''' </summary>
    Public mstrLogFilePath As String
    Public mstrSMTPserver As String
    Public mstrSMTPfromAddr As String
    ''' <summary>
    ''' Set True by ProcessParameters when no EMAIL FROM ADDRESS record supplied a sender and the
    ''' built-in default sender was filled in instead.
    ''' </summary>
    Public mbolSMTPfromAddrDefault As Boolean
    Public mbolUseMAPI As Boolean
    Public mbolExtendedMAPI As Boolean
    Public mbolUseSMTP As Boolean
    Public mbolUseOLE As Boolean
    ''' <summary>
    ''' When True, LogWrite returns at once and writes nothing. Set by the NOLOGGING option record.
    ''' </summary>
    Public mbolNoLogging As Boolean
    Public mbolNoFileSystemWatcher As Boolean
    Public mbolDebugging As Boolean
    ''' <summary>
    ''' When True, SMTP_ParamProcessor ignores any user and password on the SMTP record and keeps
    ''' the current mstrSMTPUserName and mstrSMTPpswd.
    ''' </summary>
    Public mbolSavedSMTP_Credentials As Boolean
    ''' <summary>
    ''' Set to 1 by a DEBUG option record, or to the number that follows the keyword.
    ''' </summary>
    Public mintDebuggingLevel As Short
    Public mbolNoEmailBody As Boolean
    Public mbolPING As Boolean
    Public mstrEmailServer As String
    Public mstrEmailAddr As String
    Public mintCommPort As Integer
    Public mstrCommPortInitString As String
    Public mbolFileSystemWatcherEnabled As Boolean
    Public mbolAllowSpecialFeatures As Boolean
    Public mbolGracePeriodExecution As Boolean

    ''' <summary>
    ''' Starts at 25 and is replaced only by a PORT# value that PortNumberChecker accepts.
    ''' SendSMTPmail applies it only when it is positive and the server is not LOCALHOST.
    ''' </summary>
    Public mintSMTPport As Integer = 25
    Public mstrSMTPUserName As String = ""
    Public mstrSMTPpswd As String = ""
    ''' <summary>
    ''' Set True by SMTP_ParamProcessor just before the modal logon dialog is opened to ask for a
    ''' missing password.
    ''' </summary>
    Public mbolInitialization As Boolean = False

    Public Const mconFileCheckTimerInterval As Integer = 1000
    ''' <summary>
    ''' Seconds taken from a WAKEUP option record. ProcessParameters accepts only values whose
    ''' TimeSpan is shorter than one day, so the largest accepted value is 86399.
    ''' </summary>
    Public mintTimerMod As Integer
    Public Const mconFileCheckTimerMod As Integer = 60
    Public Const mconGracePeriodMinutes As Integer = 5
    Public Const mconGracePeriodTimerIntervalSec As Integer = 10
    Public mintGracePeriodTimeLeftSec As Integer

    ''' <summary>
    ''' VB array bounds are inclusive, so the two arrays below have 101 slots, indexes 0 to 100.
    ''' SendSMTPmail reads only slots 0 through the recipient count minus one.
    ''' </summary>
    Public Const MaxEmailAddrsTemp As Short = 100
    Public EmailAddrsTemp(MaxEmailAddrsTemp) As typDestinationAddress
    Public BackupEmailAddrs(MaxEmailAddrsTemp) As typDestinationAddress

    ''' <summary>
    ''' One destination for an alert. SendSMTPmail reads only addr, and reads BCC to choose between
    ''' the Bcc and To lists.
    ''' </summary>
    Public Structure typDestinationAddress
        Public addr As String
        Public BCC As Boolean
        Public SignedEmail As Boolean
        Public PhoneNumber As String
        Public TAPcenterNum As String
        Public TAPcenterName As String
        Public ErrMsg As String
        Public ErrNum As Short
    End Structure

    ''' <summary>
    ''' Values GetNextRecord stores in Token.Type: conRsvdWd when a record's first word is a section
    ''' keyword, conNotRsvdWd for any other word, and conEOF when no further record can be read.
    ''' </summary>
    Public Const conRsvdWd As Short = 1
    Public Const conNotRsvdWd As Short = 2
    Public Const conEOF As Short = 3

    ' The section indexes
    Public Const conNotificationSection As Short = 1
    ' the 1st Section of the CallList File
    Public Const conNotificationRsvdWdStr As String = "NOTIFICATION_SECTION"

    Public Const conAlertStringSection As Short = 2
    ' the 2nd Section of the CallList File
    Public Const conAlertRsvdWdStr As String = "ALERTSTRING_SUBSECTION"

    Public Const conTimeSection As Short = 3
    ' the 3rd Section of the CallList File
    Public Const conTimeRsvdWdStr As String = "ALERTTIME_SUBSECTION"

    Public Const conExcludeTimeSection As Short = 4
    ' the 4th Section of the CallList File
    Public Const conExcludeRsvdWdStr As String = "EXCLUDETIME_SUBSECTION"

    Public Const conDialOutSection As Short = 5
    ' the 5th Section of the CallList File
    Public Const conDialOutRsvdWdStr As String = "DIALOUT_SUBSECTION"

    ''' <summary>
    ''' GetNextRecord's Select Case has no branch for this keyword, so a record starting with
    ''' OPTIONS comes back as conNotRsvdWd.
    ''' </summary>
    Public Const conOptionsSection As Short = 6
    ' the 6th Section of the CallList File
    Public Const conOptionsRsvdWdStr As String = "OPTIONS"

    ''' <summary>
    ''' Echoed parameter records start with the first prefix and program remarks about them with the
    ''' second. LogWrite indents any line that begins with the remark prefix by a fixed 25 blanks.
    ''' </summary>
    Public Const mconstrMarkInputRecs As String = ">>>>>>  "
    Public Const mconstrLogCommentID As String = "*  "
    Public Const mconstrLogErrorRec As String = "<<<<<<  ERROR: "
    Public Const mconintIndentLogComment As Integer = 4

    ''' <summary>
    ''' When True, GetNextRecord echoes every record it reads. ProcessParameters turns it on only
    ''' around the syntax check of new-style entries.
    ''' </summary>
    Private mbolLogInputRecords As Boolean
    ''' <summary>
    ''' A KEEP ALIVE option record sets the interval to gconKeepAliveIntervalDefault, turns
    ''' gbolKeepAliveSet on and resets gtimLastKeepAliveSeen to the load time.
    ''' </summary>
    Public gminKeepAliveInterval As Integer
    Public gbolKeepAliveSet As Boolean
    Public gtimLastKeepAliveSeen As Date
    Public Const gconKeepAliveIntervalDefault As Integer = 1440
    Public Const gconKeepAliveErrorWarnInterval As Integer = 15

    ''' <summary>
    ''' A record whose first non-blank character is either of these two characters is treated as a
    ''' comment by ProcessParameters. GetNextRecord skips only the '%' kind.
    ''' </summary>
    Public Const gstrCommentChar = "%#"
    ''' <summary>
    ''' A line containing any of the entry markers, compared without regard to case, ends both the
    ''' option scan in ProcessParameters and the skip loop in AlertSend.
    ''' </summary>
    Public Const mconOldCallListStartOfEntryMarkerString = "%E-mail address"
    Public Const mconNotificationSectionMarker = "#NOTIFICATION SECTION"

    Public Const mconNewCallListStartOfEntryMarkerString = "%New E-mail address Format"
    ''' <summary>
    ''' The marker searches in AlertSend and ProcessParameters use this field rather than the
    ''' constant on the line above, so its contents decide what counts as a new-style entry marker.
    ''' </summary>
    Public mstrNewCallListStartOfEntryMarkerString As String

    Public Const mconCallListStartOfOptionsString = "%PhoneAlert Options"

    ''' <summary>
    ''' Appears in the per-recipient log line of SendSMTPmail for addresses that were placed on the
    ''' Bcc list.
    ''' </summary>
    Public Const mconBlindCarbonCopyString = "BCC"

    Public Const mconKeepAliveString = "KEEP ALIVE"
    Public Const mstrKeepAliveWarning = "KEEP ALIVE msg not received from Super Doctor"

    Public Const conApplicationDefinedErr As Short = 43
    Public Const mconPermissionDenied As Short = 70
    ''' <summary>
    ''' The custom error numbers are offsets from vbObjectError, which keeps them apart from the
    ''' runtime's own numbers. The Decimal constants are converted when passed to Err.Raise, as
    ''' ProcessParameters does with conInternalProgrammingError.
    ''' </summary>
    Public Const conLocalError1 As Integer = vbObjectError + 513

    Public Const conInternalProgrammingError As Decimal = vbObjectError + 514
    Public Const conCallListFileNotPresent As Decimal = vbObjectError + 515
    Public Const conDecryptReturnedNULLstring As Decimal = vbObjectError + 516

    Public Const conMissingCOLONinFirstRec As Decimal = vbObjectError + 517
    Public Const conMissingCustName As Decimal = vbObjectError + 518
    Public Const conMissingRequiredString As Decimal = vbObjectError + 519

    ' Parameter File Processing error #s
    Public Const conCallListFileMarkerNotPresent As Decimal = vbObjectError + 520
    Public Const conMissingColonAfterBCC As Decimal = vbObjectError + 521
    Public Const conCallListOptionErrors As Decimal = vbObjectError + 522
    Public Const conNYI As Decimal = vbObjectError + 523

    ''' <summary>
    ''' Logs the alert, opens the parameter file exclusively and reads uppercased lines until one
    ''' holds a notification or entry marker; that line chooses the new-style or old-style entry
    ''' processor. The processor fills EmailAddrsTemp and the ByRef intRecipientCount, so the caller
    ''' sees the count, and a count above zero leads to one SendSMTPmail call. Every failure,
    ''' including a missing file or marker, lands in ErrHandler, which shows a window and sets the
    ''' result to True; the normal path leaves the default False.
    ''' </summary>
    Function AlertSend(ByRef strAlertMsg As String, ByRef intRecipientCount As Short) As Boolean
        ' Process a Received Alert Message
        ' returns F if processed sucessfully, T if errors

        Dim strEmailChosenFrom_ParamFile As String
        Dim strErrMsg As String = ""
        Dim bolRecordInErrorFlag(MaxEmailAddrsTemp) As Boolean
        Dim bolNewCallListFormat As Boolean
        Dim tsTextInFile As IO.FileStream
        Dim intNewEmailAddrsCount As Short
        Dim strTemp As String

        ' Logged with a time stamp, so every alert opens a dated entry in the log.
        strTemp = "This Alert message arrived :" & Chr(34) & strAlertMsg & Chr(34)
        LogWrite(strTemp, True)

        Dim BackupEmailAddrsTemp(10) As typDestinationAddress

        tsTextInFile = Nothing
        Try
            If Not IO.File.Exists(mstrParamFilePath) Then
                Throw New ApplicationException(" ""AlertSend"" error." & vbCrLf _
                    & "Error in procedure : AlertSend" & vbCrLf _
                    & "The file:" & mstrParamFilePath & " does not exist")
            End If

            ' While this handle is open, any other attempt to open the file fails, including
            ' ProcessParameters. An alert arriving while some other handle holds the file ends in
            ' ErrHandler.
            tsTextInFile = New IO.FileStream(mstrParamFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            gCallListFileReader = New IO.StreamReader(tsTextInFile)
            Dim bolStartOfEntryMarkerFound As Boolean

            ' Lines are uppercased and then compared case-insensitively. The loop stops at the
            ' first line containing any of the three markers, so whichever marker appears first in
            ' the file decides the format below.
            Do
                strEmailChosenFrom_ParamFile = gCallListFileReader.ReadLine().ToUpper()
                bolStartOfEntryMarkerFound = strEmailChosenFrom_ParamFile.Contains(mconNotificationSectionMarker, StringComparison.OrdinalIgnoreCase) _
                                        Or strEmailChosenFrom_ParamFile.Contains(mconOldCallListStartOfEntryMarkerString, StringComparison.OrdinalIgnoreCase) _
                                        Or strEmailChosenFrom_ParamFile.Contains(mstrNewCallListStartOfEntryMarkerString, StringComparison.OrdinalIgnoreCase)
            Loop Until bolStartOfEntryMarkerFound Or gCallListFileReader.EndOfStream

            ' A marker on the very last line is an error, because no recipient entry can follow
            ' it.
            If bolStartOfEntryMarkerFound Then
                If gCallListFileReader.EndOfStream Then
                    Throw New ApplicationException(" ""AlertSend"" error." & vbCrLf _
                        & "There are no email recipient entries after the ""Notification"" Section record in your parameter file:" & vbCrLf _
                        & Chr(34) & mstrParamFilePath & Chr(34))
                End If
            Else
                Throw New ApplicationException(" ""AlertSend"" error." & vbCrLf _
                                & "Missing ""Notification"" Section separator record in your parameter file:" & vbCrLf _
                                & Chr(34) & mstrParamFilePath & Chr(34))
            End If

            ' Static, so once set it stays True for the rest of the run and the format line is
            ' logged only for the first alert.
            Static bolNotificationMode As Boolean = False
            ' The format is new-style only when the line that ended the scan contains the
            ' new-style marker; a line holding only the notification section marker or the old
            ' marker selects the old-style processor. Both sides are uppercase here, so InStr's
            ' default binary compare is enough.
            bolNewCallListFormat = InStr(strEmailChosenFrom_ParamFile, mstrNewCallListStartOfEntryMarkerString.ToUpper) > 0
            If Not bolNotificationMode Then
                bolNotificationMode = True
                If bolNewCallListFormat = True Then
                    strTemp = "Processing Advanced style Parameter file entries"
                    LogWrite(strTemp)
                Else
                    strTemp = "Processing Original style Parameter file entries"
                    LogWrite(strTemp)
                End If
            End If
            If Not gCallListFileReader.EndOfStream Then
                ' there are email entries to process
                If bolNewCallListFormat = True Then

                    ' False in the last argument selects sending mode; ProcessParameters passes
                    ' True to the same routine for a syntax-only pass. A True result is treated as
                    ' an error and turned into an exception so that it reaches ErrHandler.
                    If NewStyleCallListEntryProcessor(strAlertMsg, gCallListFileReader, EmailAddrsTemp, intRecipientCount, BackupEmailAddrs, intNewEmailAddrsCount, False) Then
                        Throw New ApplicationException("""NewStyleCallListEntryProcessor"" returned an error")
                    End If

                Else

                    OldStyleCallListEntryProcessor(gCallListFileReader, strAlertMsg, EmailAddrsTemp, intRecipientCount)

                End If

                ' With zero recipients nothing is sent and the alert is only logged, and AlertSend
                ' still returns False.
                If intRecipientCount > 0 Then
                    If mbolDebugging = True And mbolUseSMTP Then
                        strTemp = "Debugging: " & CStr(intRecipientCount) & " recipients for SMTP e-mail"
                        LogWrite(strTemp)
                    End If

                    Dim strSMTPErrMsg As String = ""
                    ' SendSMTPmail shows its own error window and returns True with the reason in
                    ' strSMTPErrMsg, so a send failure produces that window and then the AlertSend
                    ' one.
                    If SendSMTPmail(strAlertMsg, EmailAddrsTemp, intRecipientCount, strSMTPErrMsg) Then
                        strErrMsg = strSMTPErrMsg
                        Throw New ApplicationException("""SendSMTPmail"" returned an error: " & strErrMsg)
                    End If
                Else
                    strTemp = "Alert message with no recipients:" & Chr(34) & strAlertMsg & Chr(34)
                    LogWrite(strTemp)
                End If
            End If

            ' The progress bar is reset on both paths, here and in the Catch below.
            frmPhoneAlert.AlertProgBarInit()

        Catch objException As Exception
            frmPhoneAlert.AlertProgBarInit()
            strErrMsg = objException.Message
            ' Leaving the Catch with GoTo sends every exception to the same cleanup and message
            ' code.
            GoTo ErrHandler
        End Try
        GoTo ExitPoint

ErrHandler:
        ' Either object can still be Nothing when the exception came from the existence check or
        ' the FileStream constructor, hence the tests.
        If gCallListFileReader IsNot Nothing Then gCallListFileReader.Close()
        If tsTextInFile IsNot Nothing Then tsTextInFile.Close()
        Dim frmErrMsgForm As New frmPseudoMsgBoxNew
        ' Assigning to the function name sets the value that Exit Function returns.
        AlertSend = True    ' set the error flag
        frmErrMsgForm.Text = """AlertSend"" Error Message"
        frmErrMsgForm.Controls("tbxMessage").Text = "Runtime error messages may indicate a problem in your parameter file." & vbCrLf _
                                              & "The error message is: " & vbCrLf _
                                              & strErrMsg
        If strErrMsg = "" Then
            frmErrMsgForm.Controls("tbxMessage").Text &= vbCrLf & vbTab & "Unknown Error result"
        End If

        frmErrMsgForm.Show()
        Exit Function

ExitPoint:
        ' On the normal path both objects were created, so they are closed without tests.
        gCallListFileReader.Close()
        tsTextInFile.Close()

    End Function

    ''' <summary>
    ''' Takes the text after the first '=' of an option record as a file name, puts the application
    ''' directory in front when the name has no directory part, returns it through strFileName and
    ''' then probes it. For example, with the application in C:\App, 'LOG = run.log' gives
    ''' 'C:\App\run.log'. The result is True on failure; the name is also accepted, with a False
    ''' result, when the probe fails with error number 53 or 76.
    ''' </summary>
    Function CheckFileName(ByRef strInBuff As String, ByRef strFileName As String) As Boolean
        Dim strErrMesg As String = ""
        Dim inti As Short
        Dim intPosOfEqualSign As Short
        Dim strInputFileNm As String
        Dim strnewFileName As String
        Dim intFileNum As Short

        On Error GoTo ErrHandler

        strErrMesg = ""
        ' Only the first '=' counts. InStr returns its position, or 0 when there is none, which is
        ' logged and returns True without touching strFileName.
        intPosOfEqualSign = InStr(strInBuff, "=")
        If intPosOfEqualSign <= 0 Then
            strErrMesg = " Missing ""="" before File Title in the following record :" & vbCrLf _
                & New String(" "c, 30) & strInBuff
            LogWrite(mconstrLogCommentID & strErrMesg)
            CheckFileName = True
            Exit Function
        End If

        ' Right keeps the characters after the '='. For 'LOG=run.log' the length is 11 and the
        ' position 4, so the last 7 characters, 'run.log', are kept and then trimmed.
        strInputFileNm = Trim(Right(strInBuff, Len(strInBuff) - intPosOfEqualSign))

        ' check and see whether we've specified a path name. (i.e. c:\dir1\dir2\filename.txt)
        If Len(GetFilePath(strInputFileNm)) = 0 Then
            ' no path name.. emplaoy application path
            LogWrite(mconstrLogCommentID & "The current path, """ & My.Application.Info.DirectoryPath & _
                        """, will be assumed for """ & strInputFileNm & """")
            ' A name such as 'run.log' has no backslash, so GetFilePath returns an empty path and
            ' the application directory is put in front.
            strInputFileNm = My.Application.Info.DirectoryPath & "\" & strInputFileNm
        End If

        ' strFileName is set before probing, so error numbers 53 and 76 leave it filled in while
        ' every other probe error clears it.
        strFileName = strInputFileNm

        ' From here on, errors no longer jump to ErrHandler; the outcome of the probe is read from
        ' Err.Number afterwards.
        On Error Resume Next

        ' A title holding '*' or '?' cannot be opened directly, so it is only passed to Dir. Any
        ' other name is opened for input and closed at once, purely as a test.
        If WildcardCheck(GetFileTitle(strInputFileNm)) Then
            Dir(strFileName)
        Else
            intFileNum = CShort(FreeFile())
            FileOpen(intFileNum, strInputFileNm, OpenMode.Input)
            FileClose(intFileNum)
        End If

        ' Any error number other than 53 or 76 rejects the record: it is logged with the runtime
        ' description, strFileName is cleared and the result is True.
        If Err.Number > 0 Then
            If Err.Number = 53 Or Err.Number = 76 Then
                Exit Function
            Else
                strErrMesg = " Illegal file title in Option record : " & vbCrLf _
                        & New String(" "c, 30) & strInBuff & vbCrLf _
                        & "   " & Err.Description
                LogWrite(mconstrLogCommentID & strErrMesg)
                strFileName = ""
                CheckFileName = True
                Exit Function
            End If
        End If

        Exit Function

' Reached only through errors raised before On Error Resume Next; the checks after that point
' return without coming here.
ErrHandler:
        CheckFileName = True
        If strErrMesg <> "" Then
            MsgBox("Error in procedure : CheckFileName" & vbCrLf _
                    & strErrMesg, vbOKOnly Or vbExclamation, "CheckFileName")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : CheckFileName" & vbCrLf _
                    & Err.Description, vbOKOnly Or vbExclamation, "CheckFileName")
        Else
            MsgBox("Error in procedure : CheckFileName" & vbCrLf _
                    & "  " & ErrorToString() & vbCrLf _
                    & "  Error # = " & Err.Number, vbOKOnly Or vbExclamation, "CheckFileName")
        End If

    End Function

    ''' <summary>
    ''' Moves a file that caused a fault into a folder under the application directory, gives it a
    ''' new time-stamped name, and writes an explanatory ReadMe.txt into that folder the first time.
    ''' The copy is made before the delete, so the source is removed only after the copy succeeded.
    ''' Any error, including a missing source or an existing destination, is reported through
    ''' frmPseudoMsgBox and leaves the source in place.
    ''' </summary>
    Sub CopyAndRemoveFile(ByRef strFileToCopy As String, ByRef strFolderForErrorFiles As String)
        Dim strAlertFileCopyDestinationPath As String
        Dim strNewFileName As String
        Dim ErrMsgLocation As String = ""
        Dim tsTextInFile As IO.FileStream

        On Error GoTo ErrHandler

        Dim strApplnPath As String = My.Application.Info.DirectoryPath & "\"
        If Len(strApplnPath) = 0 Then
            strApplnPath = "C:\"
        End If

        ' CreateDirectory does nothing when the folder already exists, so it can run on every
        ' call.
        IO.Directory.CreateDirectory(strApplnPath & strFolderForErrorFiles)

        If Not IO.File.Exists(strApplnPath & strFolderForErrorFiles & "\ReadMe.txt") Then
            ' Append mode creates the file, and the existence test above keeps the text from being
            ' written twice.
            tsTextInFile = New IO.FileStream(strApplnPath & strFolderForErrorFiles & "\ReadMe.txt", IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
            Dim FileWriter As New IO.StreamWriter(tsTextInFile)
            FileWriter.WriteLine("      If there are any files in this directory please")
            FileWriter.WriteLine("contact the vendor at (555) 010-0199. You can e-mail")
            FileWriter.WriteLine("the files to support@vendor.example.")
            FileWriter.WriteLine(" ")
            FileWriter.WriteLine("   Please also e-mail a copy of the PhoneAlert log file")
            FileWriter.WriteLine("that is located here :" & mstrLogFilePath)
            FileWriter.WriteLine(" ")
            FileWriter.WriteLine("   The files here appear to have caused one or more faults")
            FileWriter.WriteLine("in the PhoneAlert program")
            tsTextInFile.Flush()
            FileWriter.Close()
            tsTextInFile.Close()
        End If

        ' The name carries the date as yyyy_MM_dd and the time as HH.mm.ss, separated by two
        ' blanks (one from the format string and one added here). It therefore changes only once
        ' per second, and a second file moved within the same second hits the 'already exists'
        ' check below.
        strNewFileName = "ThisAlertFileCausedAnError_" & Format(Now, "yyyy_MM_dd ") & " " & Format(Now(), "HH.mm.ss") & ".txt"
        strNewFileName = strApplnPath & strFolderForErrorFiles & "\" & strNewFileName

        If Not IO.File.Exists(strFileToCopy) Then
            ' Err.Raise goes to ErrHandler, which shows this description because ErrMsgLocation is
            ' still empty at this point.
            Err.Raise(555, , "File to be moved, " & strFileToCopy & ", does not exist.")
        End If
        If IO.File.Exists(strNewFileName) Then
            Err.Raise(555, , "Destination file, " & strNewFileName & ", already exists.")
        End If

        LogWrite("""" & strFileToCopy & """ will be copied to """ & strNewFileName & """")
        ' ErrMsgLocation names the step in progress. Once it is set, ErrHandler reports only that
        ' step and not the error description.
        ErrMsgLocation = "Calling fso.CopyFile"
        IO.File.Copy(strFileToCopy, strNewFileName, True)
        ErrMsgLocation = "Calling DeleteFile"
        ' Reached only when the copy returned normally, since a copy failure jumps to ErrHandler
        ' first.
        IO.File.Delete(strFileToCopy)

        Exit Sub

ErrHandler:
        Dim strMsgToFrmPseudoMsgBox As String

        ' The message is handed to frmPseudoMsgBox through its Tag property before the form is
        ' shown, and it starts with the form's own separator.
        strMsgToFrmPseudoMsgBox = frmPseudoMsgBox.pmbSeparator & "Error in procedure : CopyAndRemoveFile" & vbCrLf
        If ErrMsgLocation <> "" Then
            frmPseudoMsgBox.Tag = strMsgToFrmPseudoMsgBox & ErrMsgLocation
        ElseIf Err.Description <> "" Then
            frmPseudoMsgBox.Tag = strMsgToFrmPseudoMsgBox & Err.Description
        Else
            frmPseudoMsgBox.Tag = strMsgToFrmPseudoMsgBox & "  " & ErrorToString() & vbCrLf _
                & "  Error # = " & Err.Number
        End If
        frmPseudoMsgBox.Show()

    End Sub

    Sub DecryptMessage(ByVal EncryptedFilename As String, ByRef strDecrypted As String)
    End Sub

    Function DetectActiveOutlookEmail() As Boolean
        ' retuns False - email is active

        MsgBox("""DetectActiveOutlookEmail"" has been disabled. Programming error", vbCritical)

    End Function

    ''' <summary>
    ''' Scans backward for the last backslash and returns everything up to and including it. For
    ''' 'C:\dir\f.txt' the scan stops at position 7, Mid takes the first 6 characters, 'C:\dir', and
    ''' the backslash is added back, giving 'C:\dir\'. A name whose only backslash is in the first
    ''' position gives an empty result.
    ''' </summary>
    Public Function GetFilePath(ByRef fname As String) As String
        ' Extracts the file path from a file title
        ' NOTE : Under WINDOWS you CANNOT have a file path with no
        '          file title. i.e. a path label MUST be suffixed by a
        '          "\". This means if there is no "\" in the input string
        '          then the input string must be a file title, NOT a file
        '          path.
        On Error Resume Next
        Dim intIndex As Short
        intIndex = CShort(Len(fname))
        Do While intIndex >= 1
            If Mid(fname, intIndex, 1) = "\" Then Exit Do
            intIndex = intIndex - 1
        Loop
        ' When no backslash was found, intIndex is 0 and Mid receives a length of -1, which raises
        ' an error. On Error Resume Next skips the assignment, so the function's value stays unset
        ' and its Len is 0, which is what CheckFileName tests.
        GetFilePath = Mid(fname, 1, intIndex - 1)
        If Len(GetFilePath) > 0 Then GetFilePath = GetFilePath & "\"
        Exit Function

    End Function

    ''' <summary>
    ''' Appends one line to the file at mstrLogFilePath, opening it exclusively and closing it again
    ''' on every call. A missing file, or one that cannot be opened for append, first gets a
    ''' time-stamped 'Initializing Log File' line. The message is time-stamped when IncludeTODstamp
    ''' is True; otherwise it is indented by 25 blanks for remarks starting with
    ''' mconstrLogCommentID, and by 21 plus IndentOffset blanks for everything else.
    ''' </summary>
    Sub LogWrite(ByRef strMessage As String, Optional ByVal IncludeTODstamp As Boolean = False, Optional ByVal IndentOffset As Integer = 0, Optional ByVal LinesToSkipB4 As Integer = 0)
        Dim strErrorMsg As String = ""
        Dim tsTextInFile As IO.FileStream
        Dim FileWriter As IO.StreamWriter
        Dim bolFileNotFoundFlag As Boolean

        If mbolNoLogging Then Exit Sub  ' do not generate a log record

        tsTextInFile = Nothing
        Try
            ' check for the existence of the log file
            If Not IO.File.Exists(mstrLogFilePath) Then bolFileNotFoundFlag = True
            tsTextInFile = New IO.FileStream(mstrLogFilePath, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
        Catch
            ' If the append open fails, Create is tried instead, which empties an existing log
            ' before writing, and the header line then marks the restart.
            tsTextInFile = New IO.FileStream(mstrLogFilePath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
            bolFileNotFoundFlag = True
        Finally
            FileWriter = New IO.StreamWriter(tsTextInFile)
            If bolFileNotFoundFlag Then FileWriter.WriteLine(Format(Now, "MMM dd,yyyy h:mm:ss ") & "  Initializing Log File")
        End Try

        ' Now add a line to the log.
        If LinesToSkipB4 > 0 Then
            ' New String(Chr(13), n) puts n carriage returns on one line and WriteLine ends that
            ' line, so a value of 2 writes two CRs and one line end before the message.
            FileWriter.WriteLine(New String(Chr(13), LinesToSkipB4))
        End If
        If IncludeTODstamp Then
            FileWriter.WriteLine(Format(Now, "MMM dd,yyyy h:mm:ss ") & strMessage)
        Else
            ' Starting in v21.023 a log comment will start with a given string. These comments are
            ' indented less.
            If strMessage.StartsWith(mconstrLogCommentID) Then
                FileWriter.WriteLine(New String(" "c, 25) & strMessage)
            Else
                ' For example, IndentOffset 4 on a plain message gives 25 leading blanks, which
                ' lines it up with the remarks.
                FileWriter.WriteLine(New String(" "c, 21 + IndentOffset) & strMessage)
            End If

        End If
        ' Flushing and closing here releases the exclusive handle, so the next call, or a LOG
        ' option switching files, can open the log again.
        FileWriter.Flush()
        FileWriter.Close()
        tsTextInFile.Close()
    End Sub

    ''' <summary>
    ''' When the values are equal, j is returned. ProcessParameters calls this with a literal 4 and
    ''' a string length to get a minimum comparison width.
    ''' </summary>
    Function Max(ByRef i As Short, ByRef j As Short) As Short
        ' returns the larger of 2 short integers

        If i > j Then
            Max = i
        Else
            Max = j
        End If
    End Function

    ''' <summary>
    ''' When the values are equal, j is returned.
    ''' </summary>
    Function Min(ByRef i As Short, ByRef j As Short) As Short
        ' returns the smaller of 2 short integers

        If i < j Then
            Min = i
        Else
            Min = j
        End If
    End Function

    ''' <summary>
    ''' Validates the text after PORT# on the SMTP record and returns True, after a message box,
    ''' when that text is empty, not an Integer, or not one of 25, 50 and 587; otherwise it falls
    ''' through to ExitPoint and returns False. For example, '587' is accepted, 'abc' fails the
    ''' TryParse check and '2525' fails the list check. The caller converts the text only after a
    ''' False result.
    ''' </summary>
    Public Function PortNumberChecker(ByVal strPortNumber As String) As Boolean
        Dim strErrMsg As String = ""
        Dim intPortNumber As Integer
        ' Declared here so that the Catch clause below assigns to this variable, and the ErrPoint
        ' code outside the Try can still read its Message.
        Dim objExcept As Exception

        Try
            ' Each check stores its own text in strErrMsg before throwing, so the first branch at
            ' ErrPoint is the one that reports it.
            If strPortNumber.Length <= 0 Then
                strErrMsg = "You did not enter an integer after the PORT# parameter on the SMTP parameter record"
                Throw New ApplicationException(" ""PortNumberChecker"" error.")
            End If

            If Not Integer.TryParse(strPortNumber, intPortNumber) Then
                strErrMsg = "The string you entered for a PORT# is not an integer." & _
                            " Found :" & strPortNumber
                Throw New ApplicationException(" ""PortNumberChecker"" error.")
            End If

            If Array.IndexOf({25, 50, 587}, intPortNumber) < 0 Then
                strErrMsg = "Allowed Port numbers are: 25, 50 and 587." & _
                            " You entered : " & intPortNumber.ToString
                Throw New ApplicationException(" ""PortNumberChecker"" error.")
            End If

        Catch objExcept
            GoTo ErrPoint
        End Try
        GoTo ExitPoint

ErrPoint:

        If strErrMsg <> "" Then
            MsgBox("Error in procedure : PortNumberChecker" & vbCrLf _
                    & strErrMsg, vbOKOnly Or vbExclamation, "PortNumberChecker")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : PortNumberChecker" & vbCrLf _
                    & Err.Description, vbOKOnly Or vbExclamation, "PortNumberChecker")
        ElseIf objExcept.Message <> "" Then
            MsgBox("Error in procedure : PortNumberChecker" & vbCrLf _
                    & "This routine got an error. The message returned is:" & vbCrLf _
                    & objExcept.Message, vbOKOnly Or vbExclamation, "PortNumberChecker")
        Else
            MsgBox("Error in procedure : PortNumberChecker" & vbCrLf, vbOKOnly Or vbExclamation, "PortNumberChecker")
        End If
        ' This is the only place the True result is set; the normal path skips past it to
        ' ExitPoint.
        Return True

ExitPoint:

    End Function

    ''' <summary>
    ''' Reads the option records at the top of the parameter file up to a line holding a
    ''' notification or entry marker, echoing each record to the log and applying it to the module
    ''' fields. A faulty option record is logged and added to one error window and the scan goes on,
    ''' so all such errors in the file are reported in one pass; any other exception stops the scan
    ''' at once. Then come the marker check, the PING and CommPortSettings pairing check, and, for
    ''' new-style files, a check of the recipient entries. When nothing failed, SMTP credentials
    ''' taken from the record are saved. The result is the number of non-comment option records, or
    ''' -1 on any error.
    ''' </summary>
    Function ProcessParameters() As Short
        ' returns -1 if the file cannot be processed due to errors
        Dim strErrMsg As String = ""

        Dim bolSMTP_au_ParamEncountered As Boolean = False
        Dim bolErrorFlagSet As Boolean
        Dim bolCommPortParamEncountered As Boolean
        Dim intMaxScan As Integer
        Dim tsTextInFile As IO.FileStream
        Dim FileReader As IO.StreamReader
        Dim strUCASEtmp As String = ""
        Dim strTmpOptionsRec As String
        Dim intEqPos As Integer
        ' One window collects all of this call's messages; each record error appends to its text
        ' box and shows it again.
        Dim frmErrMsgForm As New frmPseudoMsgBoxNew
        Dim strTmp As String
        ' Static, so the flag keeps its value across calls, and the duplicate test below counts
        ' SMTP records seen since the program started, not only those in the current pass.
        Static bolSMTParamRecEncountered As Boolean
        ' Also Static, so the title assignment guarded by it happens only once per run.
        Static bolHeader04 As Boolean

        Try
            Dim bolStartOfEntryMarkerFound As Boolean

            Dim tsTimingSpan As TimeSpan
            intMaxScan = 0
            ' Opened with FileShare.None, as in AlertSend, so the two cannot read the file at the
            ' same time.
            tsTextInFile = New IO.FileStream(mstrParamFilePath,
                                             IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            FileReader = New IO.StreamReader(tsTextInFile)
            ' An empty file has no option records and fails at once; the message asks at least for
            ' the SMTP relay host record.
            If FileReader.EndOfStream Then
                Throw New ApplicationException("No Option records were found in your Parameter file." & _
                                       " You need at least a record that specifies the SMTP relay host.")
            End If

            LogWrite(" ")
            LogWrite("Processing Parameter file option entries")
            LogWrite("As your Parameter file records are processed they are written to the log preceded by "">>>>>>  """)
            LogWrite("PhoneAlert messages about how your records were interpreted are preceded by ""*  """ & vbCrLf)
            LogWrite(" ")
            Dim strOCtmpVar As String = ""
            Dim strTmpParamFile As String = ""
            Do
                Try
                    ' Tabs become blanks and outer blanks are removed before any keyword test, so
                    ' an indented or tab-separated option is still recognized.
                    strTmpOptionsRec = TrimOffSpacesAndCvrtTabs(FileReader.ReadLine())
                    strUCASEtmp = strTmpOptionsRec.ToUpper

                    ' A record that is blank, or whose first non-blank character is '%' or '#',
                    ' counts as a comment. It is echoed to the log unless it holds one of the
                    ' entry markers, which the loop condition below handles instead.
                    If gstrCommentChar.Contains(Mid(LTrim(strTmpOptionsRec), 1, 1)) _
                                            Or Len(Trim(strTmpOptionsRec)) = 0 Then
                        If InStr(strUCASEtmp, mconOldCallListStartOfEntryMarkerString.ToUpper) Or
                            InStr(strUCASEtmp, mstrNewCallListStartOfEntryMarkerString.ToUpper) Then
                        Else
                            LogWrite(mconstrMarkInputRecs & strTmpOptionsRec)
                        End If
                    Else
                        ' New code to give us the ability to echo the input record's
                        ' content to the log file within the "strErrMsg" handler
                        ' with a slight improvement in performance
                        strOCtmpVar = strTmpOptionsRec

                        ' Only non-comment records are counted, and this count is the function's
                        ' result on success. A file with SMTP, DEBUG and LOG records plus any
                        ' number of comments returns 3.
                        intMaxScan = intMaxScan + 1
                        ' To facilitate only clarifying the options with long titles
                        ' removed the USE applicator refrence from output and error reporting (strOCtmpVar)
                        If InStr(strUCASEtmp, "USE ") = 1 Then
                            ' A leading 'USE ' is dropped from both copies, so 'USE SMTP host' is
                            ' handled as 'SMTP host'. strOCtmpVar keeps the record as read, for
                            ' log and error text.
                            strUCASEtmp = Trim(Right(strUCASEtmp, Len(strUCASEtmp) - 4))
                            strTmpOptionsRec = Trim(Right(strTmpOptionsRec, Len(strTmpOptionsRec) - 4))
                        End If

                        ' Have to first check for the SMTP parameter record before we do any
                        ' processing of other options. All other options will need the SMTP relay
                        ' setting before being completely processed.
                        If InStr(strUCASEtmp, "SMTP") = 1 Then
                            ' A second SMTP record is an error. It is echoed here because the SMTP
                            ' branch otherwise leaves the logging to SMTP_ParamProcessor.
                            If bolSMTParamRecEncountered Then
                                bolErrorFlagSet = True
                                LogWrite(mconstrMarkInputRecs & strOCtmpVar)
                                Throw New ApplicationException("More than one SMTP parameter record encountered." & vbCrLf _
                                                                & "Only one is allowed. ")
                            Else
                                bolSMTParamRecEncountered = True
                            End If
                            ' SMTP_ParamProcessor logs a masked copy of the record itself. It sets
                            ' bolSMTP_au_ParamEncountered when a user name was taken from the
                            ' record, and sets bolErrorFlagSet on a bad port or a missing server.
                            SMTP_ParamProcessor(strUCASEtmp, strTmpOptionsRec, strOCtmpVar, bolSMTP_au_ParamEncountered, bolErrorFlagSet)
                        Else
                            LogWrite(mconstrMarkInputRecs & strOCtmpVar)

                            If InStr(strUCASEtmp, "EMAIL") = 1 Then
                                ' In V23.019 and V23.020 there was a SMTP Email mod to remove the
                                ' reference to Outlook 2000 , Outlook Express and MAPI in favor
                                ' of a referance to the email server's official title.
                                strTmpOptionsRec = Right(strTmpOptionsRec, Len(strTmpOptionsRec) - 5)
                                strTmpOptionsRec = Trim(strTmpOptionsRec)

                                ' The first GetToken call passes the text and the position
                                ' variable intEqPos; the following calls pass an empty string with
                                ' the same variable to take the next tokens.
                                strTmp = GetToken(strTmpOptionsRec, intEqPos, " ").ToUpper
                                If strTmp <> "FROM" Then
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("Missing ""FROM"" in ""EMAIL FROM ADDRESS ="" parameter. " & vbCrLf _
                                                                    & "Found instead: " & strUCASEtmp)
                                End If
                                strTmp = GetToken("", intEqPos, " ").ToUpper
                                ' The token must be a prefix of ADDRESS at least four letters
                                ' long, and short tokens are padded with X first. 'AD' becomes
                                ' 'ADXX', which is not in ADDRESS. 'ADDR' and 'ADDRESS' are found
                                ' at position 1, while 'ADDRESSES' is longer than ADDRESS and is
                                ' not found.
                                If InStr("ADDRESS", Left(strTmp & "XXXXXX", Max(4, Len(strTmp)))) <> 1 Then
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("Missing ""Address"" in  ""EMAIL FROM ADDRESS ="" parameter. " & vbCrLf _
                                                    & "Found instead: " & strUCASEtmp)
                                End If
                                strTmp = GetToken("", intEqPos, " ").ToUpper
                                If strTmp <> "=" Then
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("Missing ""="" in  ""EMAIL FROM ADDRESS ="" parameter. " & vbCrLf _
                                                                & "Found instead: " & strUCASEtmp)
                                End If
                                ' The address comes from strTmpOptionsRec, not from the uppercase
                                ' copy, so its case is kept as written.
                                mstrSMTPfromAddr = GetToken("", intEqPos, " ")
                                If Len(mstrSMTPfromAddr) > 0 Then
                                    LogWrite("*        SMTP FROM field set to: " & mstrSMTPfromAddr)
                                Else
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("Missing ""="" in  ""EMAIL FROM ADDRESS ="" parameter. " & vbCrLf _
                                                    & "Found instead: " & strUCASEtmp)
                                End If

                            ElseIf Left(strUCASEtmp, 5) = "DEBUG" Then
                                ' DEBUG alone gives level 1; a number after the keyword, with or
                                ' without a blank, replaces it, so 'DEBUG 3' and 'DEBUG3' both
                                ' give level 3. A number too large for CShort throws an exception
                                ' that is not an ApplicationException, which ends the whole scan
                                ' through ErrPoint.
                                mbolDebugging = True
                                mintDebuggingLevel = 1
                                strUCASEtmp = Right(strUCASEtmp, Len(strUCASEtmp) - 5)
                                strUCASEtmp = Trim(strUCASEtmp)

                                If Len(strUCASEtmp) > 0 And IsNumeric(strUCASEtmp) Then
                                    mintDebuggingLevel = CShort(strUCASEtmp)
                                End If
                                LogWrite("*  DEBUG option SET to Level " & mintDebuggingLevel.ToString)

                            ElseIf Left(strUCASEtmp, 3) = "LOG" _
                                            Or Left(strUCASEtmp, 5) = "ALERT" _
                                            Or Left(strUCASEtmp, 5) = "ALARM" Then

                                ' CheckFileName resolves the name after '=' into strTmpParamFile.
                                ' A True result becomes an ApplicationException, so the record is
                                ' reported like any other bad option.
                                If CheckFileName(strTmpOptionsRec, strTmpParamFile) Then
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("""CheckFileName"" returned an error")
                                Else
                                    If InStr(strUCASEtmp, "LOG") Then
                                        ' The 'changed' line is written before mstrLogFilePath is
                                        ' replaced, so it ends the old log. The lines after it
                                        ' start the new log with the main form's caption.
                                        LogWrite("*  LOG file title changed to " & Chr(34) & strTmpParamFile & Chr(34))
                                        mstrLogFilePath = strTmpParamFile
                                        LogWrite(" ")
                                        LogWrite("Starting new PhoneAlert Log after switching Log files")
                                        With frmPhoneAlert
                                            LogWrite(.Text)
                                        End With
                                    Else
                                        If InStr(strUCASEtmp, "ALERT") Or InStr(strUCASEtmp, "ALARM") Then
                                            LogWrite("*  ALERT file title set to " & Chr(34) & strTmpParamFile & Chr(34))
                                            ' The one resolved path is split into a name and a
                                            ' directory, and is also kept whole.
                                            mstrAlertFileName = IO.Path.GetFileName(strTmpParamFile)
                                            mstrAlertFilePath = strTmpParamFile
                                            mstrAlertFileDirectory = IO.Path.GetDirectoryName(strTmpParamFile)
                                        Else
                                            Err.Description = "PhoneAlert programming error: LOG, ALERT or ALARM expected"
                                            Err.Raise(conInternalProgrammingError)
                                        End If
                                    End If
                                End If

                            ElseIf Left(strUCASEtmp, Len(mconKeepAliveString)) = mconKeepAliveString _
                                            Or Left(strUCASEtmp, 9) = "KEEPALIVE" Then
                                ' The interval is always set to the default, which the log text
                                ' gives in minutes; nothing else on the record is read. Resetting
                                ' the last-seen time to Now starts the keep-alive wait from the
                                ' moment the parameters are loaded.
                                gminKeepAliveInterval = gconKeepAliveIntervalDefault
                                gbolKeepAliveSet = True
                                LogWrite("*  Keep Alive timer set to its default value of " _
                                        & gminKeepAliveInterval.ToString & " minutes.")
                                gtimLastKeepAliveSeen = Now

                            ElseIf Left(strUCASEtmp, 11) = "NOEMAILBODY" Then
                                mbolNoEmailBody = True
                                LogWrite("*  NoEmailBody option set")

                            ElseIf Left(strUCASEtmp, 9) = "NOLOGGING" Then
                                ' Written before the flag is set, because LogWrite returns without
                                ' writing once mbolNoLogging is True; every later log line is
                                ' suppressed.
                                LogWrite("*  the ""NoLogging"" option has been SET")
                                frmPhoneAlert.mnuNoLogging.Checked = True
                                mbolNoLogging = True

                            ElseIf Left(strUCASEtmp, 19) = "NOFILESYSTEMWATCHER" Then
                                LogWrite("*  the ""NoFileSystemWatcher"" option has been SET")
                                ' The menu item is unchecked and recolored so that the main form
                                ' shows file watching is off.
                                frmPhoneAlert.mnuFileWatcher.Checked = False
                                frmPhoneAlert.mnuFileWatcher.BackColor = Color.OrangeRed
                                mbolNoFileSystemWatcher = True

                            ElseIf Left(strUCASEtmp, 6) = "WAKEUP" Then
                                ' The value after '=' is a count of seconds and must come to less
                                ' than one day. 'WAKEUP INTERVAL = 3600' is logged as 01:00:00,
                                ' while '= 86400' gives a TimeSpan of exactly one day and is
                                ' rejected. A missing '=' or a non-numeric value is also an error.
                                intEqPos = InStr(strTmpOptionsRec, "=")
                                If intEqPos <= 0 Then
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("Missing ""="" after ""WAKEUP INTERVAL""")
                                End If
                                If IsNumeric(Trim(Right(strTmpOptionsRec, Len(strTmpOptionsRec) - intEqPos))) Then
                                    Integer.TryParse(Trim(Right(strTmpOptionsRec,
                                             Len(strTmpOptionsRec) - intEqPos)), mintTimerMod)
                                    tsTimingSpan = TimeSpan.FromSeconds(mintTimerMod)
                                    If tsTimingSpan.TotalDays >= 1 Then
                                        strTmp = "the maximum time allowed for the" _
                                        & " WAKUP interval is one day. You entered :" & vbCrLf _
                                        & vbTab & tsTimingSpan.ToString
                                        Throw New ApplicationException(strTmp)
                                    End If
                                    LogWrite("*  Wakeup Interval set to every " & tsTimingSpan.ToString & " Hrs:Min:Sec.")

                                Else
                                    bolErrorFlagSet = True
                                    Throw New ApplicationException("An integer was expected after the ""=""")
                                End If
                            Else
                                ' A record reaching this branch matched none of the keywords
                                ' above; only its first word, uppercased, is quoted in the
                                ' message.
                                bolErrorFlagSet = True
                                Throw New ApplicationException(" Error in your parameter file. Unrecognized Option, scanning:" & vbCrLf _
                                                            & Chr(34) & strUCASEtmp.Split({" "c})(0) & Chr(34))
                            End If
                        End If
                    End If

                Catch objApplicationException As ApplicationException
                    ' Record errors are caught inside the loop. The error flag is set here even
                    ' for throws that did not set it, the message is logged and added to the
                    ' window, and scanning continues with the next record.
                    bolErrorFlagSet = True
                    LogWrite(mconstrLogCommentID & objApplicationException.Message)
                    With frmErrMsgForm
                        ' make sure you overlay this header only ONCE
                        If bolHeader04 = False Then
                            bolHeader04 = True
                            .Text = "Error in procedure : ProcessParameters"
                        End If

                        .Controls("tbxMessage").Text &= vbCrLf & vbCrLf _
                                           & objApplicationException.Message _
                                           & " in the following parameter record:" & vbCrLf _
                                           & mconstrMarkInputRecs & strOCtmpVar
                        .Show()

                    End With
                Catch objExcept As Exception
                    ' Any other exception skips the remaining records and goes straight to
                    ' ErrPoint, which also returns -1.
                    strErrMsg = objExcept.Message
                    GoTo ErrPoint
                End Try

                ' the strUCASEtmp.contains() function is an extension method
                bolStartOfEntryMarkerFound = strUCASEtmp.Contains(mconNotificationSectionMarker, StringComparison.OrdinalIgnoreCase) _
                                            Or strUCASEtmp.Contains(mconOldCallListStartOfEntryMarkerString, StringComparison.OrdinalIgnoreCase) _
                                            Or strUCASEtmp.Contains(mstrNewCallListStartOfEntryMarkerString, StringComparison.OrdinalIgnoreCase)
            Loop Until bolStartOfEntryMarkerFound Or FileReader.EndOfStream


            ' As in AlertSend, the scan must end on a marker with at least one line after it.
            ' Running out of records without a marker, or ending on a marker line, is an error.
            If bolStartOfEntryMarkerFound Then
                If FileReader.EndOfStream Then
                    Throw New ApplicationException("There are no email recipient entries after the ""Notification"" Section record in your parameter file:" & vbCrLf _
                        & Chr(34) & mstrParamFilePath & Chr(34))
                End If
            Else
                Throw New ApplicationException("Missing ""Notification"" Section separator record in your parameter file:" & vbCrLf _
                                & Chr(34) & mstrParamFilePath & Chr(34))
            End If

            ' PING and CommPortSettings must be used together or not at all, and Xor is True when
            ' exactly one is set. In the message, a False flag converts to 0 so Left yields
            ' nothing, while a True flag converts to a nonzero byte that makes Left return the
            ' whole name, so only the set option is named.
            If mbolPING = True Xor bolCommPortParamEncountered = True Then
                LogWrite("*  When either is used, both CommPortSettings and PING must be set." & _
                vbCrLf & "    You set just one : " & Left("COMMPORTSETTINGS", Len("COMMPORTSETTINGS") * Int(CByte(bolCommPortParamEncountered))) _
                                        & Left("PING", Len("PING") * Int(CByte(mbolPING))))
                bolErrorFlagSet = True
            End If

            ' strUCASEtmp still holds the marker line that ended the scan, so only a new-style
            ' marker triggers this check. FileReader continues from the line after the marker, and
            ' True selects checking mode with a dummy message; nothing is read back from the
            ' arrays or counts afterwards here. mbolLogInputRecords makes GetNextRecord echo each
            ' record read meanwhile.
            If InStr(strUCASEtmp, mstrNewCallListStartOfEntryMarkerString.ToUpper) > 0 Then
                ' Then we expect to encounter a new style Notification entry
                mbolLogInputRecords = True
                LogWrite(" ")
                LogWrite("Checking the validity of any Timing window entries.")

                If NewStyleCallListEntryProcessor("Dummy Alert Msg for Syntax Checking", FileReader, EmailAddrsTemp, intEqPos, EmailAddrsTemp, intEqPos, True) Then
                    bolErrorFlagSet = True
                End If

                LogWrite("Done checking the validity of any Timing window entries.")
                mbolLogInputRecords = False
            End If
            tsTextInFile.Flush()
            FileReader.Close()
            tsTextInFile.Close()
            tsTextInFile = Nothing
            ' bolSMTP_au_ParamEncountered is set by SMTP_ParamProcessor only when the record
            ' supplied a user name and saved credentials were not in use.
            If bolSMTP_au_ParamEncountered Then  ' Keep SMTP User and Password Values

                If Not bolErrorFlagSet Then
                    ' No processing errors. Ok to replace the username / password values ( or make then empty if they don't
                    ' exist on the SMTP param record. Add this new values to the settings record so that
                    ' this SMTP authentication info will be retrieved AUTOMATICALLY when we restart
                    ' PhoneAlert.
                    My.Settings("SMTPUSERCODE") = mstrSMTPUserName
                    ' The password passes through ProtectPassword before it goes into My.Settings;
                    ' the user name is stored as is.
                    My.Settings("SMTPPSWD") = ProtectPassword(mstrSMTPpswd)
                    ' in order to ensure that the NEXT time we run PhoneAlert.EXE / LOADS, it will
                    ' RE_LOAD and use the most up-to-the-minute "settings values"
                    ' we must ensure the setting REFRESHSETTINGS is FALSE
                    My.Settings.REFRESHSETTINGS = False
                    My.Settings.Save()
                    LogWrite("REFRESHSETTINGS set to False and Settings saved by Procedure ""ProcessParameters""")
                Else
                    LogWrite("*  Because there were errors in your parameters the SMTP username / password combination was not saved")
                End If

            End If

            ' An error anywhere in the pass makes the result -1 and leaves the default sender
            ' address unset.
            If bolErrorFlagSet Then
                strErrMsg = " There is at least one parameter error in your " & Chr(34) _
                    & mstrParamFilePath & Chr(34) & " file." & vbCrLf _
                    & " See the details in the log file, ""PhoneAlert.Log"". " & vbCrLf _
                    & " This file is in the same directory, """ _
                    & My.Application.Info.DirectoryPath _
                    & """.""" & vbCrLf _
                    & "     Please fix the errors and restart PhoneAlert."
                LogWrite(strErrMsg)

                With frmErrMsgForm
                    .Controls("tbxMessage").Text &= vbCrLf _
                                                 & vbCrLf _
                                                 & strErrMsg
                    .Show()
                End With

                ProcessParameters = -1
                GoTo ExitPoint
            End If

            ' On success the result is the count of option records. The default sender address is
            ' filled in only here, when no EMAIL FROM ADDRESS record set one.
            ProcessParameters = CShort(intMaxScan)
            If mstrSMTPfromAddr = "" Then
                mbolSMTPfromAddrDefault = True
                mstrSMTPfromAddr = "PhoneAlert@vendor.example"
            End If

        Catch objOuterExcept As Exception
            strErrMsg = objOuterExcept.Message
            GoTo ErrPoint
        End Try
        GoTo ExitPoint

ErrPoint:
        ' The stream may still be Nothing when opening the file failed, hence the test.
        If tsTextInFile IsNot Nothing Then tsTextInFile.Close()

        If strErrMsg = "" Then
            If Err.Description <> "" Then
                strErrMsg = Err.Description
            Else
                strErrMsg = "Unknown Error"
            End If
        End If

        With frmErrMsgForm
            If bolHeader04 = False Then
                bolHeader04 = True
                .Text = "Error in procedure : ProcessParameters"
            End If
            .Controls("tbxMessage").Text &= vbCrLf _
                                         & vbCrLf _
                                         & strErrMsg _
                                         & vbCrLf _
                                         & vbCrLf _
                                         & "In ""ProcessParameters"""

            .Show()
        End With

        ProcessParameters = -1
        GoTo ExitPoint

ExitPoint:

    End Function

    ''' <summary>
    ''' Builds one MailMessage for all recipients and sends it with a single Send call: entries 0 to
    ''' intRecipientCount-1 go to To, or to Bcc when their BCC is set. For three entries with only
    ''' the second marked BCC, To holds the first and third and Bcc holds the second. The alert text
    ''' is the subject and, unless mbolNoEmailBody is set, also the body. On failure the reason is
    ''' logged, returned in strErrMsgFromSendSMTP and shown in a window, and the result is True;
    ''' success leaves it False.
    ''' </summary>
    Function SendSMTPmail(ByRef strAlertMsg As String, _
                         ByRef EmailAddresses() As typDestinationAddress, _
                         ByVal intRecipientCount As Integer, _
                         ByRef strErrMsgFromSendSMTP As String) As Boolean


        Dim strBCC_string As String
        Dim strErrMessage As String = ""
        Dim messageInstance As New MailMessage
        Dim ctr As Integer = 0
        Dim strTmp As String

        Try

            Dim SmtpClient As New System.Net.Mail.SmtpClient()

            ' The comparison is exact and case-sensitive. In this branch only default credentials
            ' are set, and Host and Port are not assigned.
            If mstrSMTPserver = "LOCALHOST" Then
                SmtpClient.UseDefaultCredentials = True
            Else
                ' A credential is attached only when a user name is known; otherwise the client
                ' connects without logging in, which the server must allow as an open relay.
                Dim UserInfoOnFromAddr As New System.Net.NetworkCredential("", "", "")

                With SmtpClient
                    .UseDefaultCredentials = False

                    ' Port keeps the client's own default unless mintSMTPport is positive, and
                    ' that field starts at 25.
                    If mintSMTPport > 0 Then
                        .Port = mintSMTPport
                    End If

                    .Host = mstrSMTPserver
                    If mstrSMTPUserName <> "" Then
                        UserInfoOnFromAddr.UserName = mstrSMTPUserName
                        UserInfoOnFromAddr.Password = mstrSMTPpswd
                        .Credentials = UserInfoOnFromAddr
                    End If

                End With
            End If
            ' The same fallback sender that ProcessParameters uses, applied here in case no sender
            ' was set.
            If mstrSMTPfromAddr = "" Then mstrSMTPfromAddr = "PhoneAlert@vendor.example"
            messageInstance.From = New System.Net.Mail.MailAddress(mstrSMTPfromAddr)
            ' ctr is declared outside the Try so that the error handler below can report which
            ' address failed.
            While ctr < intRecipientCount
                If mbolDebugging Then
                    strTmp = "Debugging: " & EmailAddresses(ctr).addr & " added to outgoing SMTP mail"
                    LogWrite(strTmp)
                End If
                If EmailAddresses(ctr).BCC Then
                    messageInstance.Bcc.Add(EmailAddresses(ctr).addr)
                    strBCC_string = mconBlindCarbonCopyString
                Else
                    messageInstance.To.Add(EmailAddresses(ctr).addr)
                    strBCC_string = ""
                End If
                ' The body is reassigned with the same value on each pass. The log line is written
                ' for each recipient before the single Send at the end, so it records the attempt,
                ' not delivery.
                messageInstance.Body = If(mbolNoEmailBody, "", strAlertMsg)
                strTmp = "Alert Notification sent to:" & vbTab & EmailAddresses(ctr).addr & ":" & vbTab & strBCC_string
                LogWrite(strTmp)
                ctr = ctr + 1
            End While

            messageInstance.Subject = strAlertMsg

            SmtpClient.Send(messageInstance)

        Catch objSendFailExcept As System.Net.Mail.SmtpFailedRecipientsException
            ' SmtpFailedRecipientsException derives from SmtpException, so this catch has to come
            ' before the general one. Each inner exception names one refused recipient and its
            ' status code, and all of them are listed.
            strErrMessage = objSendFailExcept.Message
            For i As Integer = 0 To objSendFailExcept.InnerExceptions.Length - 1
                Dim status As System.Net.Mail.SmtpStatusCode = objSendFailExcept.InnerExceptions(i).StatusCode
                strErrMessage &= vbCrLf & objSendFailExcept.InnerExceptions(i).FailedRecipient & " : " & status.ToString
            Next i
            GoTo ErrHandler

        Catch objException As Exception
            strErrMessage = objException.Message
            With strErrMessage
                ' These are matched as plain substrings of the exception's message text; any match
                ' adds a hint about the user and password.
                If .Contains("the client was not authenticated") _
                    Or .Contains("No AUTH command") _
                    Or .Contains("must authenticate") _
                    Or .Contains("Authentication Required") _
                    Or .Contains("5.7.0") _
                    Or .Contains("5.7.1") _
                    Or .Contains("5.5.1") Then
                    strErrMessage &= vbCrLf & vbCrLf _
                        & vbTab & "The User/password combination that you entered for " _
                        & "authentication on (logging in to) the SMTP server might not be valid." & vbCrLf _
                        & "Please check your logon credentials."

                ' Without a From address it is the EMAIL FROM ADDRESS that failed. Else ctr still
                ' indexes the address whose Add failed, so that address is reported, counted from 1.
                ElseIf .Contains("The specified string is not in the form required for an e-mail address.") Then
                    strErrMessage &= vbCrLf & vbCrLf _
                        & "The Email address that we tried to add is :" _
                        & If(messageInstance.From Is Nothing, mstrSMTPfromAddr, EmailAddresses(ctr).addr)
                    strErrMessage &= vbCrLf & vbCrLf _
                        & "this is " & If(messageInstance.From Is Nothing, "the EMAIL FROM ADDRESS.", "number " & ctr + 1 & " of the outgoing Email addresses.")
                    If objException.InnerException IsNot Nothing Then
                        strErrMessage &= vbCrLf & vbCrLf & vbTab & objException.InnerException.ToString
                    End If

                ElseIf objException.InnerException IsNot Nothing Then
                    strErrMessage &= vbCrLf & vbCrLf & vbTab & objException.InnerException.ToString
                End If
            End With
            GoTo ErrHandler

        End Try
        GoTo ExitPoint

ErrHandler:
        ' Every failure path logs the message, stores it in the out parameter, shows a new window
        ' and sets the True result.
        strTmp = "Error in procedure : ""SendSMTPmail"". Error Msg= " & strErrMessage
        LogWrite(strTmp)
        strErrMsgFromSendSMTP = strErrMessage
        SendSMTPmail = True

        If strErrMessage <> "" Then
            strErrMsgFromSendSMTP = strErrMessage
        ElseIf Err.Description <> "" Then
            strErrMsgFromSendSMTP = Err.Description
        Else
            strErrMsgFromSendSMTP = "Error not specified"
        End If

        Dim frmErrMsgForm As New frmPseudoMsgBoxNew

        frmErrMsgForm.Text = """SendSMTPmail"" Error Message"
        frmErrMsgForm.Controls("tbxMessage").Text &= vbCrLf _
                    & vbCrLf _
                    & strErrMessage
        frmErrMsgForm.Show()

ExitPoint:

    End Function

    ''' <summary>
    ''' Parses the SMTP option record, of the form 'SMTP host [PORT# n] [user [password]]' with a
    ''' blank or '/' between user and password. It switches sending to SMTP and fills
    ''' mstrSMTPserver, mintSMTPport, mstrSMTPUserName and mstrSMTPpswd. Saved credentials take
    ''' precedence over any on the record, and a user name without a password opens frmSMTPlogon.
    ''' bolUpdateSettings becomes True when the user name came from the record, and bolErrorsFound
    ''' becomes True on a bad port or a missing server.
    ''' </summary>
    Sub SMTP_ParamProcessor(ByRef strUCASEInbuff As String,
                            ByRef strInBuff As String,
                            ByRef strOrigInputRec As String,
                            ByRef bolUpdateSettings As Boolean,
                            ByRef bolErrorsFound As Boolean)

        Dim strErrMesg As String = ""
        Dim x As Integer
        Dim strTmp As String
        Dim objExcept As Exception

        Try
            ' SMTP is the only sending mode left on after this record.
            mbolUseMAPI = False
            mbolUseOLE = False
            mbolUseSMTP = True

            ' x is the position of 'SMTP', and x + 3 characters are dropped, which removes
            ' everything up to the end of the keyword. For 'SMTP mail.host bob/pw', x is 1 and
            ' 'mail.host bob/pw' remains after trimming.
            x = InStr(strUCASEInbuff, "SMTP")
            strInBuff = Right(strInBuff, Len(strInBuff) - (x + 3))
            strInBuff = Trim(strInBuff)

            ' Everything after the first "/" is taken as the password and logged as X's of the
            ' same length. For example, "SMTP host user/secret" is logged as "SMTP host user /
            ' XXXXXX". In a record without "/" the word after the user name is the password, so
            ' "SMTP host user secret" is logged as "SMTP host user XXXXXX", and so is the "/" in
            ' "SMTP host user sec/ret".
            Dim strMaskedRec As String = Text.RegularExpressions.Regex.Replace(strOrigInputRec, "(?i)^(.*?SMTP +\S+ +(?:PORT# +\S+ +)?(?!PORT#)\S+ +)(.+)$", Function(m) m.Groups(1).Value & New String("X"c, m.Groups(2).Length))
            If strMaskedRec.Contains("/") Then
                Dim strArry() As String
                strArry = Split(strMaskedRec, "/", 2)
                LogWrite(mconstrMarkInputRecs & strArry(0) & " / " & New String("X"c, strArry(1).Length))
            Else
                LogWrite(mconstrMarkInputRecs & strMaskedRec)
            End If

            If strInBuff.Length > 0 Then
                ' The server is the first blank-separated token; later GetToken calls pass an
                ' empty string with the same x to continue.
                mstrSMTPserver = GetToken(strInBuff, x, " ")
            Else
                mstrSMTPserver = ""
            End If

            If Len(mstrSMTPserver) > 0 Then
                ' Get USERNAME
                Dim strFirstString As String = ""
                Dim strPost_Colon_Str As String = ""

                ' Blank and '/' both separate the tokens from here on, so 'bob/pw' and 'bob pw'
                ' yield the same user and password.
                strTmp = GetToken("", x, " /")

                ' PORT# is recognized only right after the server name. Its value is used only
                ' when PortNumberChecker returns False; a bad value sets the error flag, and the
                ' user name is still read from the next token.
                If strTmp.ToUpper = "PORT#" Then
                    strTmp = GetToken("", x, " ")
                    If PortNumberChecker(strTmp) Then bolErrorsFound = True Else mintSMTPport = CInt(strTmp)
                    strFirstString = GetToken("", x, " /")
                Else 'First substring is a username
                    strFirstString = strTmp
                End If

                ' With saved credentials, the values on the record are ignored and the stored user
                ' name and password stay in effect. A message box says so only when the record
                ' contained a user name.
                If mbolSavedSMTP_Credentials Then
                    If strFirstString.Length > 0 Then
                        strTmp = "You have saved SMTP credentials, i.e. Logon info, " _
                        & "and the saved info will be used when sending alerts." & vbCrLf & vbCrLf _
                        & "PhoneAlert retrieved this UserName=" & vbCrLf _
                        & vbTab & mstrSMTPUserName & vbCrLf & vbCrLf _
                        & "and Password(characters are replaced by ""X"")=" & vbCrLf _
                        & vbTab & New String("X"c, mstrSMTPpswd.Length) & ". " & vbCrLf & vbCrLf _
                        & "To change either of these values " _
                        & "use the ""Change SMTP Logon Info"" button on the main screen."

                        MsgBox(strTmp)
                        strTmp = "Saved SMTP user and password will be used. Values on this param record are ignored."
                    Else
                        strTmp = "Saved SMTP credentials, user and password, will be used."
                    End If
                    frmPhoneAlert.StatusStrip1.Items("lblStatusMsg").Text = strTmp
                    frmPhoneAlert.StatusStrip1.Refresh()
                    LogWrite(mconstrLogCommentID & strTmp)

                ElseIf strFirstString.Length > 0 Then
                    Dim strLogString As String = ""

                    strPost_Colon_Str = GetToken("", x, " /")

                    ' A second token is taken as the password, and both values are stored in the
                    ' module fields.
                    If strPost_Colon_Str.Length > 0 Then
                        ' We have BOTH user and password
                        ' in our param record.
                        mstrSMTPUserName = strFirstString
                        mstrSMTPpswd = strPost_Colon_Str

                        strLogString = "SMTP user/pswd saved from the SMTP parameter record."

                    Else
                        ' The param record only contains the username. Prompt the user
                        ' for a Password.
                        mstrSMTPUserName = strFirstString
                        ' mbolInitialization is set before the modal logon dialog opens.
                        ' mstrSMTPpswd is read after the dialog closes, so an empty value there
                        ' means no password was entered.
                        mbolInitialization = True

                        frmSMTPlogon.ShowDialog()

                        If mstrSMTPpswd.Length = 0 Then
                            MsgBox("You did not enter a server password." & _
                                " If this is an error you will have to restart PhoneAlert.", vbCritical)
                            strLogString = "Your SMTP param did not contain a server password" & _
                                " and you did not add one at startup."

                        Else
                            ' We do NOT post the User and Password in the log.
                            ' Replace them programatically with "X" characters.
                            strLogString = "Your SMTP param contained a username and you added" _
                                & " a pswd at startup. Username=" _
                                & mstrSMTPUserName & " and Password(characters are replaced by ""X"")=" _
                                & New String("X"c, mstrSMTPpswd.Length)
                        End If
                    End If

                    ' This flag makes ProcessParameters save the user name and password to the
                    ' settings when the file had no errors.
                    bolUpdateSettings = True
                    frmPhoneAlert.StatusStrip1.Items("lblStatusMsg").Text = strLogString
                    frmPhoneAlert.StatusStrip1.Refresh()
                    LogWrite(strLogString)
                Else

                    ' No user name was given, so the server is used without credentials, and the
                    ' message says it must then be an open relay.
                    MsgBox("You specified the SMTP server without a User/password." & _
                            " To be able to send PhoneAlert messages this server must" _
                        & " be an ""open relay"" server." &
                        vbCrLf & vbTab & "You can still enter a user/password by clicking the ""Change SMTP Logon Info"" button on the form.",
                        MsgBoxStyle.Information)

                End If

                If mbolSavedSMTP_Credentials Then
                    strTmp = "Saved SMTP logon credentials were found."
                    LogWrite(mconstrLogCommentID & strTmp)

                    strTmp = "PhoneAlert used UserName=" & mstrSMTPUserName & " and Password(Obfuscated)=" _
                        & New String("X"c, mstrSMTPpswd.Length)

                    LogWrite(mconstrLogCommentID & strTmp)
                End If

                If Not bolErrorsFound Then
                    ' CInt(True) is -1, so for an empty user name 21 * -1 * -1 is 21 and the whole
                    ' 21-character '(Username is missing)' is appended; a non-empty name gives
                    ' length 0 and adds nothing. The password part works the same way.
                    LogWrite("*   SMTP option SET. Server: " & mstrSMTPserver _
                        & ", User:" & mstrSMTPUserName &
                        "(Username is missing)".Substring(0, 21 * CInt(mstrSMTPUserName.Length = 0) * -1) &
                        ", Password(obfuscated): " & New String("X"c, mstrSMTPpswd.Length) &
                        "(Password is missing)".Substring(0, 21 * CInt(mstrSMTPpswd.Length = 0) * -1), , mconintIndentLogComment)

                End If
            Else
                ' An empty server name is the one error this routine throws; it sets the caller's
                ' error flag and then reaches ErrPoint.
                bolErrorsFound = True
                Throw New ApplicationException("SMTP server name is missing after  ""SMTP""")
            End If


        Catch objExcept
            GoTo ErrPoint
        End Try
        GoTo ExitPoint

ErrPoint:

        If strErrMesg <> "" Then
            MsgBox("Error in procedure : SMTP_ParamProcessor" & vbCrLf _
                    & strErrMesg, vbOKOnly Or vbExclamation, "SMTP_ParamProcessor")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : SMTP_ParamProcessor" & vbCrLf _
                    & Err.Description, vbOKOnly Or vbExclamation, "SMTP_ParamProcessor")
        ElseIf objExcept.Message <> "" Then
            MsgBox("Error in procedure : SMTP_ParamProcessor" & vbCrLf _
                    & "This routine got an error. The message returned is:" & vbCrLf _
                    & objExcept.Message, vbOKOnly Or vbExclamation, "SMTP_ParamProcessor")

        Else
            MsgBox("Error in procedure : SMTP_ParamProcessor" & vbCrLf _
                                    & "Unknown Error result", vbOKOnly Or vbExclamation, "SMTP_ParamProcessor")
        End If

ExitPoint:

    End Sub

    ''' <summary>
    ''' Trims the text and replaces the tabs with blanks, one tab per pass, until none is left, then
    ''' trims again. 'A&lt;tab&gt;&lt;tab&gt;B' becomes 'A  B', since inner blanks are kept. The
    ''' parameter is ByRef, so a variable passed in is changed as well: GetNextRecord's
    ''' strTmpParamRec is already cleaned when it is echoed to the log.
    ''' </summary>
    Function TrimOffSpacesAndCvrtTabs(ByRef strTemp As String) As String
        Dim x As Short
        strTemp = Trim(strTemp)
        Do
            ' search for tabs and replace them with blanks
            x = CShort(InStr(strTemp, Chr(9)))
            If x Then
                strTemp = Left(strTemp, x - 1) _
                                & " " & Right(strTemp, Len(strTemp) - x)
                Trim(strTemp)
            End If
        Loop Until x = 0

        TrimOffSpacesAndCvrtTabs = Trim(strTemp)
    End Function

    ''' <summary>
    ''' True when the text contains '*' or '?' anywhere; InStr converts the Object argument to a
    ''' string. CheckFileName passes only the file title, so wildcards in a directory part are not
    ''' tested.
    ''' </summary>
    Function WildcardCheck(ByRef strFileName As Object) As Boolean
        ' A bit of a mis-nomer. This function unlike a R.E.
        ' pattern match, does not catch things like * not at the end of
        ' a string or  ? >1 time.

        WildcardCheck = InStr(strFileName, "*") > 0 _
                            Or InStr(strFileName, "?") > 0
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash, so 'C:\dir\a*.txt' gives 'a*.txt'.
    ''' </summary>
    Function GetFileTitle(ByRef strFileName As Object) As String
        ' Extracts the file title from a complete path name.
        ' If there is no path name just copy the name.

        If InStrRev(strFileName.ToString, "\") > 0 Then
            GetFileTitle = Right(strFileName.ToString,
                    Len(strFileName) - InStrRev(strFileName, "\"))
        Else
            GetFileTitle = strFileName.ToString
        End If

    End Function

    ''' <summary>
    ''' Reads forward from the current position of tsTextInFile, skipping blank lines and lines that
    ''' start with '%', and stores the first record it keeps, trimmed and uppercased, in strInBuff.
    ''' The record's first token goes into Token.Value. Token.Type becomes conRsvdWd, with
    ''' Token.SubType set, when that token is one of the five section keywords; otherwise it becomes
    ''' conNotRsvdWd, and it becomes conEOF when the stream ends before a record is found. Only '%'
    ''' marks a comment here, so a '#' line is returned as a record.
    ''' </summary>
    Sub GetNextRecord(ByRef tsTextInFile As IO.StreamReader, ByRef strInBuff As String)
        ' Returns the next record in the buffer.
        ' Returns at EOF

        Dim indx As Short
        Dim strErrMsg As String = ""
        Dim strTmpParamRec As String
        Dim strUCase_version_of_name As String
        Dim strColonAndTab As String

        On Error GoTo ErrHandler
        ' The colon string MUST include a space before the tab
        ' subsequently we look for ": " so this should work for us
        strColonAndTab = ":" & Space(1) & vbTab

        If tsTextInFile.EndOfStream Then
            Token.Type = conEOF
            Exit Sub
        End If

        Do
            If tsTextInFile.EndOfStream Then
                ' Reaching the end while skipping leaves strInBuff holding the last skipped line,
                ' trimmed, and leaves Token.Value unchanged.
                Token.Type = conEOF
                Exit Sub
            End If
            strTmpParamRec = tsTextInFile.ReadLine
            strInBuff = TrimOffSpacesAndCvrtTabs(strTmpParamRec)
        Loop Until Len(strInBuff) > 0 And Not (Left(LTrim(strInBuff), 1) = "%")

        ' check and see if you should log this input file record.
        If mbolLogInputRecords Then
            ' strTmpParamRec has already been cleaned by TrimOffSpacesAndCvrtTabs through its
            ' ByRef parameter, so the echoed record shows blanks in place of tabs.
            LogWrite(mconstrMarkInputRecs & strTmpParamRec)
        End If

        ' Get the 1st substring - (The one that begins at position 1)
        strInBuff = TrimOffSpacesAndCvrtTabs(strInBuff)
        strInBuff = strInBuff.ToUpper()
        If Len(strInBuff) = 0 Then
            Token.Type = conEOF
            Exit Sub
        End If

        ' indx is a fresh local starting at 0, so the token is taken from the start of the record,
        ' with strColonAndTab passed as the delimiter argument.
        Token.Value = GetToken(strInBuff, indx, strColonAndTab)
        strUCase_version_of_name = Token.Value

        Token.Type = conRsvdWd
        With Token
            Select Case strUCase_version_of_name
                Case conNotificationRsvdWdStr
                    .SubType = conNotificationSection

                Case conAlertRsvdWdStr
                    .SubType = conAlertStringSection

                Case conTimeRsvdWdStr
                    .SubType = conTimeSection

                Case conExcludeRsvdWdStr
                    .SubType = conExcludeTimeSection

                Case conDialOutRsvdWdStr
                    .SubType = conDialOutSection

                Case Else
                    ' SubType is not reset for an ordinary word and keeps whatever the previous
                    ' reserved word set, so it is meaningful only when Type is conRsvdWd.
                    .Type = conNotRsvdWd
            End Select
        End With
        Exit Sub

' Reached through On Error GoTo. It shows the runtime's description, or the error text and number
' when the description is empty.
ErrHandler:
        If strErrMsg <> "" Then
            MsgBox("Error in procedure : GetNextRecord" & vbCrLf _
                & strErrMsg, vbOKOnly Or vbExclamation, "GetNextRecord")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : GetNextRecord" & vbCrLf _
                & Err.Description, vbOKOnly Or vbExclamation, "GetNextRecord")
        Else
            MsgBox("Error in procedure : GetNextRecord" & vbCrLf _
                & "  " & ErrorToString() & vbCrLf _
                & "  Error # = " & Err.Number, vbOKOnly Or vbExclamation, "GetNextRecord")
        End If

    End Sub
End Module
