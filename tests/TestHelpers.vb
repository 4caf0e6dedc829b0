''' <summary>
''' Runs each test as the program runs: on one STA thread that owns its windows, beside the
''' PhoneAlert.exe in the build output, with a fresh CallList.txt and log and the options cleared.
''' </summary>
Friend Module TestHelpers
    Friend ReadOnly strAppDir As String = My.Application.Info.DirectoryPath
    ' My.Settings are kept apart from the user's own, in a folder each run starts empty.
    Private ReadOnly strSettingsHome As String = NewSettingsHome()
    Friend ReadOnly strAlertFile As String = Path.Combine(strAppDir, "Alert.txt")
    ' PortNumberChecker allows 25, 50 and 587.
    Friend Const intSmtpPort As Integer = 587

    Friend Const strOldStyleCallList As String =
        "SMTP localhost PORT# 587 alice/secret" & vbCrLf &
        "EMAIL FROM ADDRESS = phonealert@example.com" & vbCrLf &
        "%E-mail address" & vbCrLf &
        "bob@example.com" & vbCrLf &
        "carol@example.com : BCC" & vbCrLf &
        "dave@example.com : NOT ""TEST""" & vbCrLf

    Friend Sub RunOnUiThread(ByVal body As Action)
        Dim excFailure As Exception = Nothing
        Dim thrUi As New Threading.Thread(
            Sub()
                Try
                    body()
                Catch ex As Exception
                    excFailure = ex
                Finally
                    If FSW IsNot Nothing Then FSW.Dispose()
                    FSW = Nothing
                    For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                        frm.Dispose()
                    Next
                    My.Forms.frmPhoneAlert = Nothing
                    My.Forms.frmPseudoMsgBox = Nothing
                    My.Forms.frmSMTPlogon = Nothing
                End Try
            End Sub)
        thrUi.SetApartmentState(Threading.ApartmentState.STA)
        thrUi.IsBackground = True
        thrUi.Start()
        ' A modal MsgBox would wait for ever; it fails the test instead.
        If Not thrUi.Join(TimeSpan.FromSeconds(60)) Then Throw New TimeoutException("The test did not end: a modal window may be open")
        If excFailure IsNot Nothing Then Throw New Exception(excFailure.ToString(), excFailure)
    End Sub

    Private Function NewSettingsHome() As String
        Dim strHome As String = Path.Combine(Path.GetTempPath(), "PhoneAlert.Tests.Settings")
        If Directory.Exists(strHome) Then Directory.Delete(strHome, True)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", strHome)
        Return strHome
    End Function

    ''' <summary>Writes CallList.txt and sets what the main form's Load would set.</summary>
    Friend Sub NewRun(ByVal strCallList As String)
        File.WriteAllText(Path.Combine(strAppDir, "CallList.txt"), strCallList)
        File.Delete(Path.Combine(strAppDir, "PhoneAlert.Log"))
        File.Delete(strAlertFile)
        If Directory.Exists(Path.Combine(strAppDir, "ErrorFiles")) Then Directory.Delete(Path.Combine(strAppDir, "ErrorFiles"), True)

        mstrLogFilePath = Path.Combine(strAppDir, "PhoneAlert.Log")
        mstrParamFilePath = Path.Combine(strAppDir, "CallList.txt")
        mstrAlertFilePath = strAlertFile
        mstrNewCallListStartOfEntryMarkerString = mconNewCallListStartOfEntryMarkerString
        mbolNoLogging = False
        mbolNoFileSystemWatcher = False
        mbolNoEmailBody = False
        mbolDebugging = False
        gbolKeepAliveSet = False
        mbolSavedSMTP_Credentials = False
        mstrSMTPUserName = ""
        mstrSMTPpswd = ""
        mstrSMTPfromAddr = ""
        mintSMTPport = 25
        My.Settings.SMTPUSERCODE = ""
        My.Settings.SMTPPSWD = ""
        My.Settings.REFRESHSETTINGS = False
        ' ProcessParameters keeps these Static between calls; the program calls it once a run.
        For Each fldStatic In GetType(mdlPhoneAlertModule).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            If fldStatic.Name.Contains("bolSMTParamRecEncountered") Or fldStatic.Name.Contains("bolHeader04") Then fldStatic.SetValue(Nothing, False)
        Next
    End Sub

    Friend Function LogText() As String
        Return If(File.Exists(mstrLogFilePath), File.ReadAllText(mstrLogFilePath), "")
    End Function

    ''' <summary>The text of every open message window.</summary>
    Friend Function MessageWindowsText() As String
        Dim strText As String = ""
        For Each frm As Form In Application.OpenForms
            If TypeOf frm Is frmPseudoMsgBoxNew Then strText &= frm.Text & vbLf & frm.Controls("tbxMessage").Text & vbLf
            If TypeOf frm Is frmPseudoMsgBox Then strText &= frm.Tag & vbLf
        Next
        Return strText
    End Function

    ''' <summary>Runs the message loop until bolCondition holds or the seconds pass.</summary>
    Friend Function WaitFor(ByVal bolCondition As Func(Of Boolean), Optional ByVal intSeconds As Integer = 10) As Boolean
        Dim timEnd As Date = Now.AddSeconds(intSeconds)
        Do Until bolCondition() OrElse Now > timEnd
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return bolCondition()
    End Function

    Friend Function Addresses(ByVal addrs() As netDumbster.smtp.EmailAddress) As String
        Return String.Join(",", addrs.Select(Function(a) a.Address.ToLower()).OrderBy(Function(a) a))
    End Function
End Module
