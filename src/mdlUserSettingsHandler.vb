Imports Microsoft.Win32
Imports System.Configuration
Imports System.IO
Module mdlUserSettingsHandler
    ''' <summary>
    ''' GtrOrEql accepts equal versions, and Gtr does not.
    ''' </summary>
    Public Enum VersionCompareTest
        GtrOrEql        '"Greater Than or Equals to" the compared version
        Gtr             ' "Greater Than" the compared version
    End Enum

    Public Enum SettingsUpgradeResult
        PreviousSettingsFoundAutomatically
        PreviousSettingsFoundUpgradeSuccessful
        PreviousSettingsFoundButUpgradeNotSuccessful
        PreviousSettingsSearchedForButNotFound
        NoPreviousSettingsFound
    End Enum

    ''' <summary>
    ''' Call at startup with the application folder name prefix and this assembly's version text.
    ''' While REFRESHSETTINGS is False it does nothing and returns NoPreviousSettingsFound. Errors
    ''' are shown in a message box, not thrown.
    ''' </summary>
    Public Function CheckForPreviousVersionSettings(ByVal strAssemblyNameToMatch As String,
                                                    ByVal strCurrAssemblyVersion As String) As SettingsUpgradeResult
        ' Copied from https://msdn.microsoft.com/en-us/library/system.configuration.applicationsettingsbase.upgrade(v=vs.110).aspx
        Dim MyStr As String = ""
        Dim ex As Exception
        Dim rtnResult As SettingsUpgradeResult

        Try
            Dim strMsg As String

            rtnResult = SettingsUpgradeResult.NoPreviousSettingsFound

            If My.Settings.REFRESHSETTINGS Then
                ' Try the standard Upgrade procedure first because most of the time it will succeed.
                My.Settings.Upgrade()

                ' Upgrade() copies values from the previous version's saved file, and every run of
                ' this function saves REFRESHSETTINGS as False. So a flag still True here means
                ' Upgrade found nothing, and the directory search starts.
                If My.Settings.REFRESHSETTINGS Then

                    Dim strDataFN As String     'The user.config full path and filename
                    ' PerUserRoamingAndLocal gives the local user.config path, the one inside the
                    ' version folder.
                    Dim configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)
                    'Determine the file path to the current AppSettings Setting Files. This configuration
                    '  file path will be the path we will recursively scan for any files matching our search criteria 
                    '  which will start with the ProductName and end with the specified file name.

                    strMsg = " The ""Settings.Upgrade()"" method did not find any previous User Settings." & vbCrLf &
                             vbTab & "AssemblyName : " & My.Application.Info.AssemblyName & vbCrLf &
                             vbTab & "Now begin searching heuristically for the most recent previous User Settings file that has an AssemblyName level containing the string:""" & strAssemblyNameToMatch & """" & vbCrLf &
                             vbTab
                    LogWrite(strMsg, False, 0, 0)
                    With configuration
                        'Navigate up the chain to get path
                        '  strPath = C:\Users\<username>\AppData\Local\<Company-Name>\<Company - App Name>\<Version>
                        '
                        strDataFN = .FilePath
                        Dim iDirCtr As Integer
                        For iDirCtr = 1 To 3 '<== Path pieces for [\<version>], [\Company-Name], [\Company - App Name]
                            strDataFN = strDataFN.Substring(0, InStrRev(strDataFN, IO.Path.DirectorySeparatorChar, Len(strDataFN) - 1))
                        Next
                        ' Don't include last file separator because we are starting our 
                        '  subsequent search starting one directory up from the CURRENT VERSION CONFIGUATION DIRECTORY
                        '   Therefore, we want to remove the separator to leave a "Company-Name" FILE SPEC at strDataFN
                        strDataFN = strDataFN.Substring(0, Len(strDataFN) - 1)

                    End With

                    Dim fiMostRecent As FileInfo = Nothing
                    Dim strMostRecentVersion = "0.0.0.0"
                    Dim diDir As New DirectoryInfo(strDataFN)


                    If diDir.Exists Then
                        Dim arrDirs() As DirectoryInfo '<== The directories returned by the SEARCH for the TOP LEVEL Directory 
                        Dim di As DirectoryInfo     '<== Directory element in the arrDirs array
                        Dim arrFIs() As FileInfo
                        Dim fi As FileInfo

                        'Find all directories in the "Application Directory" that have its prefix equal to the requested Assembly Name.
                        arrDirs = diDir.GetDirectories(strAssemblyNameToMatch & "*", SearchOption.TopDirectoryOnly)
                        For Each di In arrDirs

                            ' AllDirectories finds the user.config in every version subfolder of
                            ' this application folder.
                            arrFIs = di.GetFiles("user.config", SearchOption.AllDirectories)

                            For Each fi In arrFIs
                                ' Files under a .vshost folder are ignored. InStr returns 0 when
                                ' the text is absent.
                                If InStr(fi.FullName, ".vshost") = 0 Then
                                    '  Version requirement is that UserSettings value SHOULD NOT be retrieval from older version data. That is, the current version MUST be newer than 
                                    '  the recorded AppVersionUsed for the user settings file. BUT I am saying that an equals compare will result in true also. 
                                    If VersionCompare(strCurrAssemblyVersion, fi.Directory.Name, VersionCompareTest.GtrOrEql) _
                                            And _
                                            VersionCompare(fi.Directory.Name, strMostRecentVersion, VersionCompareTest.Gtr) Then
                                        ' Do nothing other than SAVE This version as CURRENT "MostRecentVersion". DO NOT COPY it yet because the file copy might later be discarded because
                                        '   only the most recent, suitable, version's data should be copied FOR THIS VERSION
                                        strMostRecentVersion = fi.Directory.Name
                                        fiMostRecent = fi

                                        strMsg = " "
                                        LogWrite(strMsg, False, 0, 0)
                                        strMsg = "*  ""User.config"" file ""candidate"" found with Version: " & strMostRecentVersion
                                        LogWrite(strMsg, False, 0, 0)
                                        strMsg = fiMostRecent.FullName
                                        LogWrite(strMsg, False, 0, 0)
                                    Else
                                        ' If they EQUAL each other, then we use the one that was written most recently.
                                        If fi.Directory.Name = strMostRecentVersion Then
                                            Try
                                                If fiMostRecent.Exists AndAlso fi.LastWriteTime > fiMostRecent.LastWriteTime Then
                                                    fiMostRecent = fi

                                                    strMsg = " "
                                                    LogWrite(strMsg, False, 0, 0)
                                                    strMsg = "*  ""User.config"" file found with more recent Access  :"
                                                    LogWrite(strMsg, False, 0, 0)
                                                    strMsg = fiMostRecent.FullName
                                                    LogWrite(strMsg, False, 0, 0)

                                                Else

                                                    strMsg = " "
                                                    LogWrite(strMsg, False, 0, 0)
                                                    strMsg = "*  ""User.config"" file skipped with less recent Access:"
                                                    LogWrite(strMsg, False, 0, 0)
                                                    strMsg = fi.FullName
                                                    LogWrite(strMsg, False, 0, 0)

                                                End If
                                            Catch
                                                'FIRST time , FI.FullName is not available
                                                fiMostRecent = fi

                                                strMsg = " "
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = "*  ""User.config"" file found with more recent Access (but this Program code should never execute)  :"
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = fiMostRecent.FullName
                                                LogWrite(strMsg, False, 0, 0)
                                            End Try
                                        Else
                                            'This directory is NOT more recent than the PREVIOUS "most recent", 
                                            '  nor is the current version GREATER THAN this version.
                                            'We must ask the logical question to get WHY it was skipped.
                                            If VersionCompare(strCurrAssemblyVersion, fi.Directory.Name, VersionCompareTest.GtrOrEql) = False Then
                                                strMsg = " "
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = "*  The following ""User.config"" file will be skipped because it is for a version that is newer than this Assembly : "
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = fi.FullName
                                                LogWrite(strMsg, False, 0, 0)
                                            ElseIf VersionCompare(fi.Directory.Name, strMostRecentVersion, VersionCompareTest.Gtr) = False Then

                                                strMsg = " "
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = "*  The following ""User.config"" file will be skipped because it is for a version that is older than the current ""candidate"" file:"
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = fi.FullName
                                                LogWrite(strMsg, False, 0, 0)
                                            Else
                                                'This is a programming error to get here.
                                                strMsg = " "
                                                LogWrite(strMsg, False, 0, 0)
                                                strMsg = "Programming Error in comparing versions. Assembly Version : " & strCurrAssemblyVersion & vbCrLf &
                                                                vbTab & vbTab & " Directory Version : " & fi.Directory.Name & vbCrLf &
                                                                vbTab & vbTab & """Candidate Version : " & strMostRecentVersion
                                                LogWrite(strMsg, False, 0, 0)
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        Next
                    End If


                    'NO MORE SEARCHING. Pick this one  or forfeit settings.
                    Try
                        If Not fiMostRecent Is Nothing AndAlso fiMostRecent.Exists Then
                            '  Technically,the "User.config" file should not ever be missing but cover for the possiblility that this directory is not defined.
                            '   Note that this create the directory as it is MISSING.

                            Dim strCurrConfigDirName As String
                            strCurrConfigDirName = configuration.FilePath
                            ' Dropping the file name but keeping the separator gives this
                            ' version's folder. The folder may not exist yet when nothing has been
                            ' saved for this version.
                            strCurrConfigDirName = strCurrConfigDirName.Substring(0, InStrRev(strCurrConfigDirName, IO.Path.DirectorySeparatorChar, Len(strCurrConfigDirName) - 1))

                            If Not IO.Directory.Exists(strCurrConfigDirName) Then
                                IO.Directory.CreateDirectory(strCurrConfigDirName)
                            End If
                            strMsg = "  "
                            LogWrite(strMsg, False, 0, 0)
                            strMsg = "Previous Settings found here :" & vbCrLf &
                            vbTab & fiMostRecent.FullName & vbCrLf &
                            vbTab & "They will be copied to here:" & vbCrLf &
                            vbTab & strCurrConfigDirName
                            LogWrite(strMsg, False, 0, 0)

                            ' CopyTo does not overwrite. If this folder already has a user.config
                            ' it throws, the Catch below logs, and the result stays
                            ' NoPreviousSettingsFound while the flag is still cleared and saved.
                            fiMostRecent.CopyTo(strCurrConfigDirName & "\" & "user.config")
                            '  Because the standard Upgrade failed-->
                            '  try the standard Upgrade PROCEDURE AGAIN now that the "User.config" has been placed in current version directory.

                            My.Settings.Upgrade()
                            ' A flag still True means even the copied file did not supply the
                            ' saved values.
                            If My.Settings.REFRESHSETTINGS Then
                                rtnResult = SettingsUpgradeResult.PreviousSettingsFoundButUpgradeNotSuccessful
                                strMsg = "<<<<<<  ERROR: User Settings upgrade failed on second, heuristic, attempt."
                                LogWrite(strMsg, False, 0, 2)
                                MyStr = "There was an error trying to retrieve your previous PhoneAlert settings." & vbCrLf &
                                        "Perhaps following this procedure will fix it."
                                MyStr &= SettingsRetrievalError()

                                MsgBox(MyStr, MsgBoxStyle.Information, vbNullString)
                            Else
                                rtnResult = SettingsUpgradeResult.PreviousSettingsFoundUpgradeSuccessful
                                strMsg = "User Settings upgraded successfully"
                                LogWrite(strMsg, False, 0, 0)
                            End If

                            strMsg = "*  Current Settings values:"
                            LogWrite(strMsg, False, 0, 0)
                            ' ListAllSettings masks password settings before the list reaches the
                            ' log.
                            strMsg = " " & vbCrLf & ListAllSettings()
                            LogWrite(strMsg, False, 0, 0)

                        Else
                            strMsg = "There were no directories found in ""LocalAppData"" that met the search criteria and could be used for upgrading your settings." & vbCrLf &
                                     vbTab & "Default settings will be used"
                            LogWrite(strMsg, False, 0, 0)

                        End If
                    Catch
                        strMsg = """THIS MSG SHOULD NEVER APPEAR"" : There were no directories found in ""LocalAppData"" that met the search criteria and could be used for upgrading your settings." & vbCrLf &
                         vbTab & "Default settings will be used"
                        LogWrite(strMsg, False, 0, 0)
                    End Try

                Else
                    strMsg = "Your settings were automatically retrieved from a previous version of this program. These settings will be used"
                    LogWrite(strMsg, False, 0, 0)

                    rtnResult = SettingsUpgradeResult.PreviousSettingsFoundAutomatically
                End If
                ' This runs on every path that reached the upgrade, including when defaults are
                ' kept.
                SetAllSettings()
                With My.Settings
                    ' Saving False ends recovery for this version on later starts, and it is the
                    ' value a later version's Upgrade() reads back. This runs whether settings
                    ' were recovered or defaults are kept.
                    .REFRESHSETTINGS = False
                    .Save()
                End With
            End If
        Catch ex
            GoTo bye
        End Try
        Return rtnResult
bye:
        ' MyStr is set only after the second Upgrade() has failed, so a later exception shows that
        ' user text instead of the exception message.
        If MyStr <> "" Then
            MsgBox("Error in procedure : CheckForPreviousVersionSettings" & vbCrLf & MyStr, MsgBoxStyle.Exclamation, "CheckForPreviousVersionSettings")
        Else
            If Err.Description <> "" Then
                MsgBox("Error in procedure : CheckForPreviousVersionSettings" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "CheckForPreviousVersionSettings")
            Else
                If ex.Message <> "" Then
                    MsgBox("Error in procedure : CheckForPreviousVersionSettings" & vbCrLf &
                           "This routine got an error. The message returned is:" & vbCrLf &
                           ex.Message, MsgBoxStyle.Exclamation, "CheckForPreviousVersionSettings")
                Else
                    MsgBox("Error in procedure : CheckForPreviousVersionSettings" & vbCrLf,
                           MsgBoxStyle.Exclamation, "CheckForPreviousVersionSettings")
                End If
            End If
        End If
        Return rtnResult
    End Function

    ' Function to generate a string containing all UserSettings in "Settings.Setting" name & value pairs.
    Public Function ListAllSettings() As String
        'List the name & value pairs for all values in "My.Settings"... the returned string. See:
        'https://msdn.microsoft.com/en-us/library/etz8wt13(v=vs.110).aspx

        Dim MyStr As String = ""
        Dim ex As Exception

        Dim rtnStr As String = ""
        Try

            For Each currentProperty As SettingsPropertyValue In My.Settings.PropertyValues
                ' ... add the name and value for each setting
                '    to the return value string.
                If currentProperty.Name.Contains("PSWD") Then
                    rtnStr = rtnStr & vbTab &
                          currentProperty.Name &
                          " = """ &
                          "(Password will not be written to the log file)" &
                          """" & vbCrLf
                Else
                    rtnStr = rtnStr & vbTab &
                              currentProperty.Name &
                              " = """ &
                              currentProperty.PropertyValue.ToString &
                             """" & vbCrLf
                End If

            Next
            ' ... and return the resulting string.
            ListAllSettings = rtnStr
        Catch ex
            GoTo bye
        End Try
        Exit Function
bye:
        If MyStr <> "" Then
            MsgBox("Error in procedure : ListAllSettings" & vbCrLf & MyStr, MsgBoxStyle.Exclamation, "ListAllSettings")
        Else
            If Err.Description <> "" Then
                MsgBox("Error in procedure : ListAllSettings" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "ListAllSettings")
            Else
                If ex.Message <> "" Then
                    MsgBox("Error in procedure : ListAllSettings" & vbCrLf &
                           "This routine got an error. The message returned is:" & vbCrLf &
                           ex.Message, MsgBoxStyle.Exclamation, "ListAllSettings")
                Else
                    MsgBox("Error in procedure : ListAllSettings" & vbCrLf &
                           "Unknown Error result", MsgBoxStyle.Exclamation, "ListAllSettings")
                End If
            End If
        End If
        ' Reached only after an error. rtnStr holds the lines built before the failure.
        Return """ListAllSettings"" error: " & rtnStr
    End Function

    '###############################################################################################################
    '###############################################################################################################
    ' ##############  Subroutine to ReSet all Core user settings
    ' ##############
    '
    Public Sub SetAllSettings()
        'Assign each value in "My.Settings" back to its own setting. See:
        'https://msdn.microsoft.com/en-us/library/etz8wt13(v=vs.110).aspx

        Dim MyStr As String = ""
        Dim ex As Exception

        Try

            For Each currentProperty As SettingsPropertyValue In My.Settings.PropertyValues

                 My.Settings(currentProperty.Name) = currentProperty.PropertyValue

            Next
        Catch ex
            GoTo bye
        End Try
        Exit Sub
bye:
        If MyStr <> "" Then
            MsgBox("Error in procedure : SetAllSettings" & vbCrLf & MyStr, MsgBoxStyle.Exclamation, "SetAllSettings")
        Else
            If Err.Description <> "" Then
                MsgBox("Error in procedure : SetAllSettings" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "SetAllSettings")
            Else
                If ex.Message <> "" Then
                    MsgBox("Error in procedure : SetAllSettings" & vbCrLf &
                           "This routine got an error. The message returned is:" & vbCrLf &
                           ex.Message, MsgBoxStyle.Exclamation, "SetAllSettings")
                Else
                    MsgBox("Error in procedure : SetAllSettings" & vbCrLf,
                           MsgBoxStyle.Exclamation, "SetAllSettings")
                End If
            End If
        End If
    End Sub


    'Return a string that explains how to rebuild the configuration file, and place
    '  the needed file content on the Windows Clipboard.
    '
    Public Function SettingsRetrievalError() As String
        Dim strMsg As String = ""
        Dim ex As Exception

        Try

            strMsg &= vbCrLf & vbCrLf &
                      vbTab & "PhoneAlert got an error trying to retrieve you user settings. There might be a corrupted configuration file." & vbCrLf &
                      vbTab & "Please use NotePad to make a file called " & vbCrLf &
                      vbTab & """" & mstrPhoneAlertFileName & ".config""." & vbCrLf &
                      vbTab & "Please add the file to PhoneAlert's directory. " & vbCrLf &
                      "PhoneAlert has placed the text you need to put in the file on the Windows Clipboard." & vbCrLf &
                      vbTab & "When PhoneAlert ends, immediately open NotePad. Use EDIT/PASTE to paste in the clipboard contents And save the file as " & vbCrLf &
                      vbTab & """" & mstrPhoneAlertPath & ".config""." & vbCrLf & vbCrLf & vbCrLf &
                      vbTab & " == > PHONEALERT WILL END NOW < ==."

            ' The section name must match the settings class PhoneAlert.My.MySettings, or the user
            ' settings cannot be read from the file.
            Dim strData As String = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & vbCrLf
            strData &= "<!-- Save this file as """ & mstrPhoneAlertPath & ".config"" -->" & vbCrLf
            strData &= "<configuration>" & vbCrLf
            strData &= "  <configSections>" & vbCrLf
            strData &= "    <sectionGroup name=""userSettings"" type=""System.Configuration.UserSettingsGroup, System, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" >" & vbCrLf
            strData &= "      <section name=""PhoneAlert.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" allowExeDefinition=""MachineToLocalUser"" requirePermission=""false"" />" & vbCrLf
            strData &= "    </sectionGroup>" & vbCrLf
            strData &= "  </configSections>" & vbCrLf
            strData &= "</configuration>" & vbCrLf

            ' Clipboard access needs an STA thread. Any failure here reaches the caller as an
            ' ApplicationException, and the caller's own Catch reports it.
            My.Computer.Clipboard.SetText(strData)
        Catch ex
            Throw New ApplicationException(" Error.")
        End Try
        Return strMsg
    End Function

    ''' <summary>
    ''' The SMTP password is saved in the user settings encrypted for this Windows usercode (DPAPI),
    ''' so a reader of the settings file cannot recover it.
    ''' </summary>
    Public Function ProtectPassword(ByVal strPassword As String) As String
        Return Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(strPassword), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' A saved value that ProtectPassword did not make was saved as typed by a previous version,
    ''' and is returned as it stands.
    ''' </summary>
    Public Function UnprotectPassword(ByVal strSaved As String) As String
        Try
            Return Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(strSaved), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As FormatException
            Return strSaved
        Catch ex As Security.Cryptography.CryptographicException
            Return strSaved
        End Try
    End Function


    '###############################################################################################################
    '###############################################################################################################
    ' ##############  Function to compare version numbers
    ' ##############
    Public Function VersionCompare(ByVal strVsn1 As String,
                                   ByVal strVsn2 As String,
                                   ByVal CompareType As VersionCompareTest) As Boolean
        Dim MyStr As String = ""
        Dim ex As Exception

        Try
            ' System.Version needs two to four numeric parts. A name such as 1, or a non-numeric
            ' folder, throws, shows a message box and yields False.
            Dim Vsn1 As New System.Version(strVsn1)
            Dim Vsn2 As New System.Version(strVsn2)

            Select Case CompareType
                Case VersionCompareTest.GtrOrEql

                    If Vsn1.CompareTo(Vsn2) < 0 Then
                        Return False
                    Else
                        Return True
                    End If

                Case VersionCompareTest.Gtr

                    If Vsn1.CompareTo(Vsn2) <> 1 Then
                        Return False
                    Else
                        Return True
                    End If

                Case Else
                    Throw New ApplicationException(" ""CompareType"" parameter has an illegal value of: " & CompareType.ToString)

            End Select

        Catch ex
            GoTo bye
        End Try
        Exit Function
bye:
        If MyStr <> "" Then
            MsgBox("Error in procedure : VersionCompare" & vbCrLf & MyStr, MsgBoxStyle.Exclamation, "VersionCompare")
        Else
            If Err.Description <> "" Then
                MsgBox("Error in procedure : VersionCompare" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "VersionCompare")
            Else
                If ex.Message <> "" Then
                    MsgBox("Error in procedure : VersionCompare" & vbCrLf &
                           "This routine got an error. The message returned is:" & vbCrLf &
                           ex.Message, MsgBoxStyle.Exclamation, "VersionCompare")
                Else
                    MsgBox("Error in procedure : VersionCompare" & vbCrLf,
                           MsgBoxStyle.Exclamation, "VersionCompare")
                End If
            End If
        End If
    End Function

End Module
