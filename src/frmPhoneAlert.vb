''' <summary>
''' The main window. Load reads the settings and the parameter file, then the alert file is watched
''' by FSW and checked by tmrFileCheck every mintTimerMod ticks. Each alert found is mailed through
''' AlertSend and the alert file removed.
''' </summary>
Public Class frmPhoneAlert

    Private mintTimerTicks As Integer
    Private mtimLastKeepAliveWarning As Date

    Private Sub frmPhoneAlert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strErrMsg As String = ""
        Dim excError As System.Exception

        Try
            mstrLogFilePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhoneAlert.Log")
            mstrParamFilePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "CallList.txt")
            ' Alert.txt until an ALERT or ALARM option names another file.
            mstrAlertFileDirectory = My.Application.Info.DirectoryPath
            mstrAlertFileName = "Alert.txt"
            mstrAlertFilePath = IO.Path.Combine(mstrAlertFileDirectory, mstrAlertFileName)
            mstrPhoneAlertPath = Application.ExecutablePath
            mstrPhoneAlertFileName = IO.Path.GetFileName(mstrPhoneAlertPath)
            mstrNewCallListStartOfEntryMarkerString = mconNewCallListStartOfEntryMarkerString
            mintTimerMod = mconFileCheckTimerMod

            Me.Text = "PhoneAlert " & My.Application.Info.Version.ToString
            LogWrite(Me.Text, True, 0, 1)

            CheckForPreviousVersionSettings(My.Application.Info.AssemblyName, My.Application.Info.Version.ToString)

            ' Read after a previous version's settings are brought in. A FormSize of "0, 0" means no
            ' size was saved yet, so the designer's size is kept.
            Me.Location = My.Settings.FormLocation
            If Not My.Settings.FormSize.IsEmpty Then Me.Size = My.Settings.FormSize

            If My.Settings.SMTPUSERCODE <> "" Then
                mstrSMTPUserName = My.Settings.SMTPUSERCODE
                mstrSMTPpswd = UnprotectPassword(My.Settings.SMTPPSWD)
                mbolSavedSMTP_Credentials = True
            End If

            If ProcessParameters() = -1 Then
                lblStatusMsg.Text = "Your parameter file, " & mstrParamFilePath & ", has errors. No alert file is watched."
                Exit Sub
            End If

            FSW = New IO.FileSystemWatcher(mstrAlertFileDirectory, mstrAlertFileName)
            ' Events are raised on this form's thread, as the timer's are.
            FSW.SynchronizingObject = Me
            AddHandler FSW.Created, AddressOf FSW_Changed
            AddHandler FSW.Changed, AddressOf FSW_Changed
            FSW.EnableRaisingEvents = Not mbolNoFileSystemWatcher
            tmrFileCheck.Start()

        Catch excError
            strErrMsg = excError.Message
            GoTo ErrHandler
        End Try
        Exit Sub

ErrHandler:
        frmPseudoMsgBox.Tag = frmPseudoMsgBox.pmbSeparator & "Error in procedure : frmPhoneAlert_Load" & vbCrLf & strErrMsg
        frmPseudoMsgBox.Show()
    End Sub

    Public Sub AlertProgBarInit()
        AlertProgBar.Value = AlertProgBar.Minimum
    End Sub

    Private Sub FSW_Changed(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs)
        CheckAlertFile()
    End Sub

    ''' <summary>
    ''' Mails the alert in the alert file, if there is one. An empty file, or one still held open by
    ''' its writer, is left for the next event or wake-up.
    ''' </summary>
    Private Sub CheckAlertFile()
        Dim strAlertMsg As String
        Dim intRecipientCount As Short

        If Not IO.File.Exists(mstrAlertFilePath) Then Exit Sub
        Try
            strAlertMsg = IO.File.ReadAllText(mstrAlertFilePath)
        Catch excError As IO.IOException
            Exit Sub
        End Try
        strAlertMsg = strAlertMsg.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim
        If strAlertMsg = "" Then Exit Sub

        If gbolKeepAliveSet AndAlso strAlertMsg.Contains(mconKeepAliveString, StringComparison.OrdinalIgnoreCase) Then
            gtimLastKeepAliveSeen = Now
            LogWrite("KEEP ALIVE message received: " & strAlertMsg, True)
            IO.File.Delete(mstrAlertFilePath)
            Exit Sub
        End If

        If AlertSend(strAlertMsg, intRecipientCount) Then
            CopyAndRemoveFile(mstrAlertFilePath, "ErrorFiles")
        Else
            IO.File.Delete(mstrAlertFilePath)
            tsslMostRecentAlert.Text = Format(Now, "MMM dd,yyyy h:mm:ss ") & strAlertMsg
            lblStatusMsg.Text = "Most recent alert sent to " & intRecipientCount & " recipient(s)"
        End If
    End Sub

    Private Sub tmrFileCheck_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFileCheck.Tick
        Dim intRecipientCount As Short

        ' The wake-up interval: the alert file is checked even when the watcher is off.
        mintTimerTicks += 1
        If mintTimerTicks >= mintTimerMod Then
            mintTimerTicks = 0
            CheckAlertFile()
        End If

        ' Warns once the keep-alive interval has passed without one, and again every
        ' gconKeepAliveErrorWarnInterval minutes until one arrives.
        If gbolKeepAliveSet _
                AndAlso (Now - gtimLastKeepAliveSeen).TotalMinutes >= gminKeepAliveInterval _
                AndAlso (Now - mtimLastKeepAliveWarning).TotalMinutes >= gconKeepAliveErrorWarnInterval Then
            mtimLastKeepAliveWarning = Now
            AlertSend(mstrKeepAliveWarning, intRecipientCount)
        End If
    End Sub

    Private Sub mnuNoLogging_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNoLogging.Click
        mnuNoLogging.Checked = Not mnuNoLogging.Checked
        ' Logged with logging on, whichever way it is switched.
        mbolNoLogging = False
        LogWrite("*  the ""NoLogging"" option has been " & If(mnuNoLogging.Checked, "SET", "CLEARED") & " from the Options menu", True)
        mbolNoLogging = mnuNoLogging.Checked
    End Sub

    Private Sub mnuFileWatcher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileWatcher.Click
        mnuFileWatcher.Checked = Not mnuFileWatcher.Checked
        mbolNoFileSystemWatcher = Not mnuFileWatcher.Checked
        mnuFileWatcher.BackColor = If(mbolNoFileSystemWatcher, Color.OrangeRed, Color.Empty)
        If FSW IsNot Nothing Then FSW.EnableRaisingEvents = Not mbolNoFileSystemWatcher
        LogWrite("*  the FileSystemWatcher has been turned " & If(mbolNoFileSystemWatcher, "OFF", "ON") & " from the Options menu", True)
    End Sub

    Private Sub btnChangeSMTPlogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeSMTPlogon.Click
        frmSMTPlogon.ShowDialog()
    End Sub

    Private Sub frmPhoneAlert_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' SaveMySettingsOnExit saves these when the application shuts down.
        My.Settings.FormLocation = Me.Location
        My.Settings.FormSize = Me.Size
        LogWrite("PhoneAlert ended", True)
    End Sub
End Class
