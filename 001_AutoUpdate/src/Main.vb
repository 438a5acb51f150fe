Imports System.IO

Module Main
    ''' <summary>
    ''' GetVersionFile fetches from these list addresses. It tries VersionFile first and uses the
    ''' Backup address only when the first download reports ErrorOccured. The Beta pair is fetched
    ''' the same way, and only when bIncludeBetaFiles is set.
    ''' </summary>
    Public Const BackupVersionFile As String = "http://mirror.example/updates/UpdateInfo.txt"
    Public Const BackupBetaVersionFile As String = "http://mirror.example/updates/BetaUpdateInfo.txt"
    Public Const VersionFile As String = "http://updates.example/Updates/UpdateInfo.txt"
    Public Const BetaVersionFile As String = "http://updates.example/Updates/BetaUpdateInfo.txt"
    ''' <summary>
    ''' One downloader serves every fetch in GetVersionFile. SourceURL and DestPath are overwritten
    ''' before each DownloadFile call, and Status is read right after it, so the calls must stay one
    ''' after another.
    ''' </summary>
    Private WithEvents Downloader As New FileCopy
    ''' <summary>
    ''' Holds one UpdateFile per accepted list line, keyed "RELEASE_name" or "BETA_name".
    ''' NewUpdateFiles fills it, CheckVersions marks each entry, and StartUpdateProcess passes it to
    ''' PerformUpdates. Nothing clears it, so a second NewUpdateFiles call in the same process would
    ''' add to the entries already stored.
    ''' </summary>
    Private m_UpdatedFiles As New Collection
    ''' <summary>
    ''' Zero-based field positions within one comma-separated list line. A line is used only when it
    ''' splits into exactly eight fields, so indices 0 to 7 are always present.
    ''' </summary>
    Private Const RELEASE_NAME As Long = 0
    Private Const RELEASE_DATE As Long = 1
    Private Const RELEASE_VERSION As Long = 2
    Private Const RELEASE_URL As Long = 3
    Private Const RELEASE_INSTALLLOCATION As Long = 4
    Private Const RELEASE_FILENAME As Long = 5
    Private Const RELEASE_COMREGISTER As Long = 6
    Private Const RELEASE_FIRSTTIMEINSTALLREQUIRED As Long = 7
    Private Const VERSION_MAJOR As Long = 0
    Private Const VERSION_MINOR As Long = 1
    Private Const VERSION_REVISION As Long = 2
    Private Const VERSION_BUILD As Long = 3
    Private FakeVersion As LocalVersionInfo

    ''' <summary>
    ''' Three-part installed version for upgrade packs. FileNeedsUpdate starts it at all zeroes, so
    ''' pack text that splits into something other than two, three or four parts compares as 0.0.0.
    ''' </summary>
    Private Structure LocalVersionInfo
        Public FileMajorPart As Long
        Public FileMinorPart As Long
        Public FileBuildPart As Long
    End Structure

    ''' <summary>
    ''' Automated is the default and stays in force when an unrecognised argument such as /RELEASE
    ''' or /BETA is passed. Manual comes from no arguments, /UPDATEONLY or an accepted /JOINBETA
    ''' prompt. Manual turns on logging and the "no updates" message, and stops the application
    ''' being launched afterwards.
    ''' </summary>
    Public Enum UpdateMode
        Automated
        Manual
    End Enum

    ''' <summary>
    ''' Outcome of a run. PerformUpdates returns it, and StartUpdateProcess sets Status_OK itself
    ''' when there is nothing to do. Status_BetaSettingSwitched makes the updater restart itself
    ''' instead of launching the application.
    ''' </summary>
    Friend Enum UpdateStatus
        Status_Cancelled = 0
        Status_OK = 1
        Status_FilesFailed = 2
        Status_BetaSettingSwitched = 999
    End Enum

    ''' <summary>
    ''' Beta membership for this run. It is read from the saved setting at startup, changed by
    ''' /JOINBETA or /LEAVEBETA, and consulted by CheckShortcut and GetVersionFile.
    ''' </summary>
    Public bIncludeBetaFiles As Boolean
    ''' <summary>
    ''' Nothing resets this at startup. An automated run that parses no entries therefore keeps the
    ''' initial value, Status_Cancelled.
    ''' </summary>
    Private UpgradeStatus As UpdateStatus
    Public SelectedUpdateMode As UpdateMode = UpdateMode.Automated
    Public g_SelfUpdate As Boolean = False

    ''' <summary>
    ''' Entry point; all work is done in StartUpdateProcess.
    ''' </summary>
    Public Sub Main()
        StartUpdateProcess()
    End Sub

    Public Enum DebugType
        Header
        Data
        Footer
    End Enum

    ''' <summary>
    ''' This  is the master function for this application, it controls with updates are required and decides what processes should be run.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartUpdateProcess()
        Dim strErrorMessages As String = ""
        Dim bShowFirstTimeDialog As Boolean = False
        Dim bShowUpdateDialog As Boolean
        Dim strVersionInfo As String
        Dim intVersionCount As Long
        Dim nowTime As DateTime
        Dim strCurrentTime As String

        'initialise the current beta status
        bIncludeBetaFiles = (GetSetting("FenmeVan Media Manager", "Beta Program", "Joined", "False").ToUpper = "TRUE")

        'Check the desktop shortcut & start menu shortcuts, sort out if they have been registered or not.
        CheckShortcut()

        'check to see if we have been passed any command line variables which may change the behavior of this application.
        If Command.Length > 0 Then
            'we have a variable passed in, check the byte
            If Command.ToUpper = "/UPDATEONLY" Then
                'this is a manual request for update only
                SelectedUpdateMode = UpdateMode.Manual
            ElseIf Command.ToUpper = "/JOINBETA" Then
                'direct the user to join the beta program.
                bIncludeBetaFiles = True
                ' Saved so that later runs pick up the same choice through the GetSetting call at
                ' the top of this method.
                SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", "True")
                'Check the desktop shortcut & start menu shortcuts, sort out if they have been registered or not.
                CheckShortcut()
                ' Declining ends the run here, before any logging or download. Accepting continues
                ' as a manual check, so the beta list is fetched at once.
                If MsgBox("You have now joined the FenmeVan Media Manager Beta Program. " & vbNewLine & vbNewLine & "Would you like to check for updates now?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Welcome to the FenmeVan Media Manager Beta Program") = MsgBoxResult.Yes Then
                    SelectedUpdateMode = UpdateMode.Manual
                Else
                    Exit Sub
                End If
            ElseIf Command.ToUpper = "/LEAVEBETA" Then
                'direct the user to leave the beta program.
                bIncludeBetaFiles = False
                ' Saved so that the next run's GetSetting reads the member as having left.
                SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", "False")
                'Check the desktop shortcut & start menu shortcuts, sort out if they have been registered or not.
                CheckShortcut()
                MsgBox("Thanks for taking part in the FenmeVan Media Manager Beta Program, we are sorry to see you go!" & vbNewLine & "You have opted out of the beta program and you will no longer receive notification of Beta updates." & vbNewLine & vbNewLine & "You can re-join the beta program at any time by clicking on the 'Join the FenmeVan Media Manager Beta program' link from your start menu, or on the link available in the wMug.NET Auto Update process.", MsgBoxStyle.Information, "You have left the wMug.NET Beta Program")
                ' Leaving always ends the run without checking for updates or starting the
                ' application.
                Exit Sub
            ElseIf Command.ToUpper = "/FIRSTINSTALL" Then
                ' A first install clears bShowUpdateDialog, so nothing is launched at the end. It
                ' also makes frmMain call InitialiseFirstInstall before PerformUpdates when
                ' updates are found.
                bShowFirstTimeDialog = True
            End If
        Else
            ' A launch with no arguments is handled as a user-requested check: logging is on and
            ' nothing is launched afterwards.
            SelectedUpdateMode = UpdateMode.Manual

        End If


        ' The mode must be settled before the first WriteDebug call, because WriteDebug writes
        ' only in Manual mode.
        WriteDebug(DebugType.Header)
        WriteDebug(DebugType.Data, "Application startup path is: " & Application.StartupPath & "\")
        WriteDebug(DebugType.Data, "Updates storage path is: " & GetUpdatesDirectory())
        ' GetVersionFile needs this folder to exist before it lists and deletes old .txt files in
        ' it.
        EnsureFilePathExists(GetUpdatesDirectory())

        'here we check for an old instance (as we need to rename the executing file (for automated updates)
        WriteDebug(DebugType.Data, "Checking for Old instances of update applications...")
        ' Uses the running executable's path with .EXE swapped for .OLD, matched in any letter
        ' case; for example, ...\AutoUpdate.exe maps to ...\AutoUpdate.OLD.
        If File.Exists(Replace(Application.ExecutablePath, ".EXE", ".OLD", , , CompareMethod.Text)) Then
            'Delete this old instance.
            WriteDebug(DebugType.Data, "Removing old update application: " & Replace(Application.ExecutablePath, ".EXE", ".OLD", , , CompareMethod.Text))
            ' A failed delete is recorded in strErrorMessages and does not stop the run.
            Try
                File.Delete(Replace(Application.ExecutablePath, ".EXE", ".OLD", , , CompareMethod.Text))
            Catch Ex As Exception
                strErrorMessages &= Ex.Message
            End Try
            WriteDebug(DebugType.Data, "Old update application removed.")
        End If

        'Check for an old instance of the unzip dll
        If File.Exists(Application.StartupPath & "\UnzipSupport.OLD") Then
            'delete the old version of the unzipper support file
            WriteDebug(DebugType.Data, "Removing old ZIP support DLL...")
            Try
                File.Delete(Application.StartupPath & "\UnzipSupport.OLD")
            Catch Ex As Exception
                strErrorMessages &= Ex.Message
            End Try
            WriteDebug(DebugType.Data, "Old ZIP support removed.")

        End If
        WriteDebug(DebugType.Data, "Check completed.")

        'Retrieve the current version information.
        WriteDebug(DebugType.Data, "Retrieving Version Info.")
        nowTime = Now
        ' The tick count of the current time serves as a per-run identifier, so each run downloads
        ' to fresh names such as UpdateInfo_<ticks>.txt.
        strCurrentTime = nowTime.Ticks
        ' Returns the release text followed by the beta text, or empty text when no downloaded
        ' file could be read.
        strVersionInfo = GetVersionFile(strCurrentTime)
        WriteDebug(DebugType.Data, "Retrieve completed.")

        'initialise a files collection for future use.
        Dim fileList As New Collection
        ' Created on every run, but only used when CheckVersions finds at least one entry needing
        ' an update.
        Dim frmMain As New frmUpdates

        'Determine if we should show the update dialog.
        bShowUpdateDialog = Not bShowFirstTimeDialog

        ' Any non-empty text goes on to parsing. Empty text counts as success with nothing to do,
        ' so an automated run still launches the application.
        If strVersionInfo > "" Then
            WriteDebug(DebugType.Data, "Determining update status...")
            WriteDebug(DebugType.Data, "Version Info:")
            WriteDebug(DebugType.Data, strVersionInfo)

            'Check the version info file to see which files are which.
            WriteDebug(DebugType.Data, "Parsing version details....")
            ' Zero means no line had exactly eight fields. A manual user then sees the same
            ' message as when everything is current.
            If NewUpdateFiles(strVersionInfo) > 0 Then
                WriteDebug(DebugType.Data, "Checking version info...")
                ' Counts entries whose installed copy is missing or older. Along the way it fills
                ' each entry's RequiresUpdate and CurrentVersion, which PerformUpdates then
                ' receives with the collection.
                intVersionCount = CheckVersions()

                WriteDebug(DebugType.Data, "Version checking complete...")
                If intVersionCount > 0 Then
                    WriteDebug(DebugType.Data, "Updates available...")
                    'If the first-time install flag is passed in, or this is the first time install
                    If bShowFirstTimeDialog Then frmMain.InitialiseFirstInstall()

                    'Perform the updates
                    UpgradeStatus = frmMain.PerformUpdates(intVersionCount, m_UpdatedFiles)

                    'Check the desktop shortcut & start menu shortcuts, sort out if they have been registered or not.
                    'we do it here too in case we have just installed a component in a directory we _know_ already contains an older version of the app.
                    ' (fixes bug, 1.0.0.2)
                    CheckShortcut()

                    WriteDebug(DebugType.Data, "Update process complete.")
                Else
                    ' Both branches end with Status_OK; only manual mode shows a message.
                    If SelectedUpdateMode = UpdateMode.Manual Then
                        MsgBox("There are no new FenmeVan Media Manager updates available.", MsgBoxStyle.Information, "Check for Updates")
                        UpgradeStatus = UpdateStatus.Status_OK
                    Else
                        UpgradeStatus = UpdateStatus.Status_OK
                    End If
                End If
            Else
                If SelectedUpdateMode = UpdateMode.Manual Then
                    MsgBox("There are no new FenmeVan Media Manager updates available.", MsgBoxStyle.Information, "Check for Updates")
                    UpgradeStatus = UpdateStatus.Status_OK
                End If

            End If

            WriteDebug(DebugType.Data, "Update status determined successfully.")
        Else
            UpgradeStatus = UpdateStatus.Status_OK
        End If

        ' After file failures in an automated run, the user chooses whether to start the
        ' application anyway. Answering No clears bShowUpdateDialog and blocks the launch below.
        If UpgradeStatus = UpdateStatus.Status_FilesFailed And SelectedUpdateMode <> UpdateMode.Manual Then

            'normal, should only occur for automated updates.
            bShowUpdateDialog = (MsgBox("Although there were problems upgrading FenmeVan Media Manager it may still be possible to run it. " & vbNewLine & vbNewLine & "Would you like to start FenmeVan Media Manager now?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Upgrade Failed.") = MsgBoxResult.Yes)
        End If


        ' A launch happens only in Automated mode, i.e. when a shortcut argument was passed.
        ' Command holds the raw argument text, so "/BETA" must be the only argument, though letter
        ' case does not matter.
        If bShowUpdateDialog And SelectedUpdateMode <> UpdateMode.Manual And UpgradeStatus <> UpdateStatus.Status_BetaSettingSwitched Then
            If Command.ToUpper = "/BETA" Then
                ' /BETA starts the executable in the Beta subfolder only if it exists; otherwise
                ' nothing is started.
                If File.Exists(Application.StartupPath & "\Beta\FenmeVan Media Manager.exe") Then
                    Shell(Application.StartupPath & "\Beta\FenmeVan Media Manager.exe", AppWinStyle.NormalFocus, False)
                End If
            Else
                If File.Exists(Application.StartupPath & "\FenmeVan Media Manager.exe") Then
                    Shell("FenmeVan Media Manager.exe", AppWinStyle.NormalFocus, False)
                End If
            End If
        ElseIf UpgradeStatus = UpdateStatus.Status_BetaSettingSwitched Then
            ' Restarting the updater with no arguments makes the new run a Manual check under the
            ' switched beta setting.
            Shell(Application.ExecutablePath, AppWinStyle.NormalFocus, False)
        End If
        ' The footer closes the log section opened by the header above. The early exits for
        ' /JOINBETA and /LEAVEBETA happen before either is written.
        WriteDebug(DebugType.Footer)

    End Sub

    ''' <summary>
    ''' Brings the start-menu links into line with bIncludeBetaFiles and with the executables
    ''' present under the startup path. Non-members get a Join link, and their beta launch and Leave
    ''' links are removed. Members lose the Join, release and installer links and get them rebuilt
    ''' as launch links for whichever executables exist. Those launch links point at AutoUpdate.exe
    ''' with /RELEASE or /BETA when it is present, so each launch first passes through an update
    ''' check. Members also get either an installer link or a Leave link. Any error silently
    ''' abandons the remaining steps.
    ''' </summary>
    Private Sub CheckShortcut()
        Dim strStartMenuDirectory As String
        Dim WshShell As IWshRuntimeLibrary.IWshShell_Class
        Dim shortcutBetaLeave As IWshRuntimeLibrary.IWshShortcut_Class
        Dim BetashortcutExe As IWshRuntimeLibrary.IWshShortcut_Class
        Dim installer As IWshRuntimeLibrary.IWshShortcut_Class
        Dim shortcutRelease As IWshRuntimeLibrary.IWshShortcut_Class
        Dim shortcutBetaJoin As IWshRuntimeLibrary.IWshShortcut_Class

        'get to the start menu items.
        Try
            WshShell = New IWshRuntimeLibrary.IWshShell_Class
            ' The per-user start-menu Programs folder; every link below is created or removed
            ' inside it.
            strStartMenuDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Programs) & "\FenmeVan\FenmeVan Media Manager"
            Dim FS As New CalraTra.ZIPUtils.UnzipUtils
            FS.EnsureFilePathExists(strStartMenuDirectory & "\")
            FS = Nothing

            'Check the shortcut & update process
            If Not bIncludeBetaFiles Then
                ' For non-members, the release link is neither created nor removed on this path.
                If File.Exists(strStartMenuDirectory & "\FenmeVan Media Manager (Beta).lnk") Then File.Delete(strStartMenuDirectory & "\FenmeVan Media Manager (Beta).lnk")
                If File.Exists(strStartMenuDirectory & "\Leave the FenmeVan Media Manager Beta Program.lnk") Then File.Delete(strStartMenuDirectory & "\Leave the FenmeVan Media Manager Beta Program.lnk")

                shortcutBetaJoin = WshShell.CreateShortcut(strStartMenuDirectory & "\Join the FenmeVan Media Manager Beta Program.lnk")
                ' The Join link runs the updater with /JOINBETA, which StartUpdateProcess handles
                ' by saving membership and offering a check.
                shortcutBetaJoin.TargetPath = Application.StartupPath & "\AutoUpdate.exe"
                shortcutBetaJoin.WorkingDirectory = Application.StartupPath
                shortcutBetaJoin.Description = ""
                shortcutBetaJoin.IconLocation = Application.StartupPath & "\AutoUpdate.exe"
                shortcutBetaJoin.Arguments = "/JOINBETA"
                ' A failed Save is ignored so that the remaining links are still processed.
                Try
                    shortcutBetaJoin.Save()
                Catch ex As Exception
                End Try
            Else
                ' Members start from a clean set: these links are deleted and the ones that apply
                ' are rebuilt below.
                If File.Exists(strStartMenuDirectory & "\Join the FenmeVan Media Manager Beta Program.lnk") Then File.Delete(strStartMenuDirectory & "\Join the FenmeVan Media Manager Beta Program.lnk")
                If File.Exists(strStartMenuDirectory & "\FenmeVan Media Manager.lnk") Then File.Delete(strStartMenuDirectory & "\FenmeVan Media Manager.lnk")
                If File.Exists(strStartMenuDirectory & "\Download and Install FenmeVan Media Manager.lnk") Then File.Delete(strStartMenuDirectory & "\Download and Install FenmeVan Media Manager.lnk")
                ' The release link is made only when the release executable exists in the
                ' application folder.
                If File.Exists(Application.StartupPath & "\FenmeVan Media Manager.exe") Then

                    shortcutRelease = WshShell.CreateShortcut(strStartMenuDirectory & "\FenmeVan Media Manager.lnk")

                    ' Pointing the link at AutoUpdate.exe with /RELEASE makes StartUpdateProcess
                    ' run an automated check and then launch the release executable. Without the
                    ' updater, the link opens the executable directly and the argument goes to it.
                    If File.Exists(Application.StartupPath & "\AutoUpdate.exe") Then
                        shortcutRelease.TargetPath = Application.StartupPath & "\AutoUpdate.exe"
                    Else
                        shortcutRelease.TargetPath = Application.StartupPath & "\FenmeVan Media Manager.exe"
                    End If
                    shortcutRelease.WorkingDirectory = Application.StartupPath & "\"
                    shortcutRelease.Description = "FenmeVan Media Manager"
                    shortcutRelease.IconLocation = Application.StartupPath & "\FenmeVan Media Manager.exe"
                    shortcutRelease.Arguments = "/RELEASE"
                    Try
                        shortcutRelease.Save()
                    Catch ex As Exception
                    End Try
                End If

                ' The beta link is made only when the Beta subfolder holds its own executable;
                ' /BETA tells StartUpdateProcess to launch that copy after checking.
                If File.Exists(Application.StartupPath & "\Beta\FenmeVan Media Manager.exe") Then

                    BetashortcutExe = WshShell.CreateShortcut(strStartMenuDirectory & "\FenmeVan Media Manager (Beta).lnk")

                    If File.Exists(Application.StartupPath & "\AutoUpdate.exe") Then
                        BetashortcutExe.TargetPath = Application.StartupPath & "\AutoUpdate.exe"
                    Else
                        BetashortcutExe.TargetPath = Application.StartupPath & "\FenmeVan Media Manager.exe"
                    End If
                    BetashortcutExe.WorkingDirectory = Application.StartupPath & "\Beta\"
                    BetashortcutExe.Description = "FenmeVan Media Manager [Beta]"
                    BetashortcutExe.IconLocation = Application.StartupPath & "\Beta\FenmeVan Media Manager.exe"
                    BetashortcutExe.Arguments = "/BETA"
                    Try
                        BetashortcutExe.Save()
                    Catch ex As Exception
                    End Try
                End If

                ' With neither executable present, members get an installer link whose
                ' /FIRSTINSTALL suppresses the launch at the end. When at least one exists, they
                ' get a Leave link running /LEAVEBETA instead.
                If Not File.Exists(Application.StartupPath & "\Beta\FenmeVan Media Manager.exe") And Not File.Exists(Application.StartupPath & "\FenmeVan Media Manager.exe") Then

                    installer = WshShell.CreateShortcut(strStartMenuDirectory & "\Download and Install FenmeVan Media Manager.lnk")

                    installer.TargetPath = Application.StartupPath & "\AutoUpdate.exe"
                    installer.WorkingDirectory = Application.StartupPath
                    installer.Description = ""
                    installer.IconLocation = Application.StartupPath & "\AutoUpdate.exe"
                    installer.Arguments = "/FIRSTINSTALL"
                    Try
                        installer.Save()
                    Catch ex As Exception
                    End Try
                Else
                    shortcutBetaLeave = WshShell.CreateShortcut(strStartMenuDirectory & "\Leave the FenmeVan Media Manager Beta Program.lnk")

                    shortcutBetaLeave.TargetPath = Application.StartupPath & "\AutoUpdate.exe"
                    shortcutBetaLeave.WorkingDirectory = Application.StartupPath
                    shortcutBetaLeave.Description = ""
                    shortcutBetaLeave.IconLocation = Application.StartupPath & "\AutoUpdate.exe"
                    shortcutBetaLeave.Arguments = "/LEAVEBETA"
                    Try
                        shortcutBetaLeave.Save()
                    Catch ex As Exception
                    End Try
                End If


            End If
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Downloads the release list, and the beta list for members, into the updates folder and
    ''' returns their combined text: release content, a line break, then beta content.
    ''' fileIdentifier is used for both the download names and the read names, so each run reads
    ''' back exactly the files it fetched.
    ''' </summary>
    Public Function GetVersionFile(ByVal fileIdentifier As String) As String
        Dim objswFileReader As StreamReader
        Dim objWebClient As New Net.WebClient
        Dim strFileContent As String = ""
        Dim OldFiles() As String

        ' Every .txt file left by earlier runs is removed first. Directory.GetFiles needs the
        ' folder to exist, which StartUpdateProcess ensures, and deletes that fail are skipped.
        OldFiles = Directory.GetFiles(GetUpdatesDirectory(), "*.txt")
        For Each OldFile As String In OldFiles
            'delete this old file.
            Try
                File.Delete(OldFile)
            Catch ex As Exception

            End Try
        Next

        'Build the basic version info
        Downloader.Referer = "FenmeVan Media Manager AutoUpdate v" & Application.ProductVersion
        ' Each fetch writes straight to DestPath. Status after the call decides whether the mirror
        ' is tried with the same destination name.
        Downloader.SourceURL = VersionFile
        Downloader.DestPath = GetUpdatesDirectory() & "\UpdateInfo_" & fileIdentifier & ".txt"
        Downloader.DownloadFile("", "", "", 4096)
        ' Only ErrorOccured triggers the fallback. The existence checks below decide what is read,
        ' whatever either download did.
        If Downloader.Status = FileCopy.DownLoadStatus.ErrorOccured Then
            Downloader.SourceURL = BackupVersionFile
            Downloader.DestPath = GetUpdatesDirectory() & "\UpdateInfo_" & fileIdentifier & ".txt"
            Downloader.DownloadFile("", "", "", 4096)
        End If
        If bIncludeBetaFiles Then
            'download the beta Update Info file.
            Downloader.SourceURL = BetaVersionFile
            Downloader.DestPath = GetUpdatesDirectory() & "\BetaUpdateInfo_" & fileIdentifier & ".txt"
            Downloader.DownloadFile("", "", "", 4096)
            If Downloader.Status = FileCopy.DownLoadStatus.ErrorOccured Then
                Downloader.SourceURL = BackupBetaVersionFile
                Downloader.DestPath = GetUpdatesDirectory() & "\BetaUpdateInfo_" & fileIdentifier & ".txt"
                Downloader.DownloadFile("", "", "", 4096)
            End If
        End If
        ' When both files are missing the result is empty. GetUpdatesDirectory already ends with a
        ' backslash, so these names are appended to it directly.
        If Not File.Exists(GetUpdatesDirectory() & "UpdateInfo_" & fileIdentifier & ".txt") And Not File.Exists(GetUpdatesDirectory() & "BetaUpdateInfo_" & fileIdentifier & ".txt") Then
            strFileContent = ""
        Else
            If File.Exists(GetUpdatesDirectory() & "UpdateInfo_" & fileIdentifier & ".txt") Then
                objswFileReader = File.OpenText(GetUpdatesDirectory() & "UpdateInfo_" & fileIdentifier & ".txt")
                strFileContent &= objswFileReader.ReadToEnd()
                objswFileReader.Close()
            End If
        End If

        ' The line break keeps the last release line and the first beta line on separate lines.
        If strFileContent > "" Then strFileContent &= vbNewLine

        'Build beta version info, if it exists & not null.
        If File.Exists(GetUpdatesDirectory() & "BetaUpdateInfo_" & fileIdentifier & ".txt") Then
            objswFileReader = File.OpenText(GetUpdatesDirectory() & "BetaUpdateInfo_" & fileIdentifier & ".txt")
            strFileContent &= objswFileReader.ReadToEnd()
            objswFileReader.Close()
        End If

        Return strFileContent
    End Function

    ''' <summary>
    ''' Turns the combined list text into UpdateFile entries in m_UpdatedFiles and returns the
    ''' collection's count. Lines are split on LF with CR stripped, so both line-ending styles
    ''' parse. After trimming, lines starting with "/" are comments. Lines that do not split into
    ''' exactly eight comma fields, blank ones included, are ignored. Once a line reading exactly
    ''' "BETA FILES LISTING" appears, every later entry is flagged beta, so release lines must come
    ''' first, which is the order GetVersionFile produces.
    ''' </summary>
    Private Function NewUpdateFiles(ByVal strFileInfo As String) As Long
        Dim strFileInfoLines() As String

        Dim VersionDetail As CalraTra.ZIPUtils.UpdateFile = Nothing
        Dim strFileParams() As String
        Dim bNewFileBetaSetting As Boolean = False
        Dim versionKey As String


        'break down the lines
        strFileInfoLines = strFileInfo.Split(vbLf)

        strFileParams = Nothing

        WriteDebug(DebugType.Data, "Version detail line count: " & strFileInfoLines.Length)

        For Each strFileDetailLine As String In strFileInfoLines

            ' Removing CR as well as LF lets text with Windows line endings parse; for example,
            ' "a,b" followed by CR becomes "a,b" before the split.
            strFileDetailLine = strFileDetailLine.Replace(vbNewLine, "")
            strFileDetailLine = strFileDetailLine.Replace(vbCr, "")
            strFileDetailLine = strFileDetailLine.Replace(vbLf, "")

            WriteDebug(DebugType.Data, "Parsing Line: " & strFileDetailLine)
            WriteDebug(DebugType.Data, "Separating Line by commas...")

            ' Fields are split on every comma with no quoting, so no field can itself contain a
            ' comma.
            strFileParams = strFileDetailLine.Split(",")

            WriteDebug(DebugType.Data, "...Separation complete.")

            'if this is not blank or a comment line, proceed.
            If Not strFileDetailLine.Trim.StartsWith("/") Then
                'not a comment line, add the file to the update list.

                'store the beta flag.
                WriteDebug(DebugType.Data, "Line is not a comment")
                ' The marker line has one field and so adds no entry; the flag is not cleared for
                ' the rest of the text.
                If strFileDetailLine.Trim = "BETA FILES LISTING" Then
                    bNewFileBetaSetting = True
                End If


                WriteDebug(DebugType.Data, "Line contains: " & strFileParams.Length & " parameters")
                If strFileParams.Length = 8 Then
                    WriteDebug(DebugType.Data, "Creating update file entry....")
                    VersionDetail = New CalraTra.ZIPUtils.UpdateFile()

                    WriteDebug(DebugType.Data, "Setting name....")
                    VersionDetail.ReleaseName = strFileParams(RELEASE_NAME)
                    WriteDebug(DebugType.Data, "Name: " & VersionDetail.ReleaseName)

                    WriteDebug(DebugType.Data, "Setting date....")
                    ' CDate parses by the current culture. Text it cannot convert raises an error
                    ' that nothing in this module catches.
                    VersionDetail.ReleaseDate = CDate(strFileParams(RELEASE_DATE))
                    WriteDebug(DebugType.Data, "Date: " & VersionDetail.ReleaseDate)

                    WriteDebug(DebugType.Data, "Setting version....")
                    VersionDetail.ReleaseVersion = strFileParams(RELEASE_VERSION)
                    WriteDebug(DebugType.Data, "Version: " & VersionDetail.ReleaseVersion)

                    WriteDebug(DebugType.Data, "Setting URL....")
                    VersionDetail.DownloadURL = strFileParams(RELEASE_URL)
                    WriteDebug(DebugType.Data, "URL: " & VersionDetail.DownloadURL)

                    WriteDebug(DebugType.Data, "Setting Install Location....")
                    VersionDetail.InstallTo = strFileParams(RELEASE_INSTALLLOCATION)
                    WriteDebug(DebugType.Data, "Location: " & VersionDetail.InstallTo)

                    WriteDebug(DebugType.Data, "Setting Filename....")
                    VersionDetail.FileName = strFileParams(RELEASE_FILENAME)
                    WriteDebug(DebugType.Data, "Filename: " & VersionDetail.FileName)

                    WriteDebug(DebugType.Data, "Determining update pack status....")
                    ' Files ending in .SKZ, .LNZ or .SCZ, in any case, are upgrade packs. Their
                    ' installed version comes from a .VER text file through GetPackVersion rather
                    ' than from a version resource.
                    VersionDetail.IsUpgradePack = VersionDetail.FileName.Trim.ToUpper.EndsWith(".SKZ") Or VersionDetail.FileName.Trim.ToUpper.EndsWith(".LNZ") Or VersionDetail.FileName.Trim.ToUpper.EndsWith(".SCZ")
                    WriteDebug(DebugType.Data, "Is Upgrade Pack: " & VersionDetail.IsUpgradePack())

                    WriteDebug(DebugType.Data, "Setting Beta Update Flag....")
                    VersionDetail.IsBetaFile = bNewFileBetaSetting

                    WriteDebug(DebugType.Data, "IsBetaFlag: " & VersionDetail.IsBetaFile())

                    WriteDebug(DebugType.Data, "Setting COM Registration flag....")
                    ' CBool accepts "True" or "False" in any case, and numbers, where 0 is False
                    ' and any other number is True.
                    VersionDetail.IsComRegistered = CBool(strFileParams(RELEASE_COMREGISTER))
                    WriteDebug(DebugType.Data, "COM Register: " & VersionDetail.IsComRegistered())

                    WriteDebug(DebugType.Data, "SettingIs FirstTime Install Component....")
                    VersionDetail.IsFirstTimeInstallComponent = CBool(strFileParams(RELEASE_FIRSTTIMEINSTALLREQUIRED))
                    WriteDebug(DebugType.Data, "Is FirstTime Install Component: " & VersionDetail.IsFirstTimeInstallComponent())

                    ' The section prefix keeps a release entry and a beta entry of the same name
                    ' apart. Two lines with the same name in one section make Collection.Add raise
                    ' an error for the repeated key.
                    versionKey = IIf(VersionDetail.IsBetaFile, "BETA_", "RELEASE_") & VersionDetail.ReleaseName
                    WriteDebug(DebugType.Data, "Adding to file collection using key: " & versionKey)
                    m_UpdatedFiles.Add(VersionDetail, versionKey)
                    WriteDebug(DebugType.Data, "....update file entry complete.")
                Else
                    'just ignore any lines without the correct number of parameters.
                End If

            End If

        Next

        ' The count includes every stored entry, not only those needing an update; CheckVersions
        ' produces that narrower count.
        Return m_UpdatedFiles.Count

    End Function

    ''' <summary>
    ''' Asks FileNeedsUpdate about each entry, stores the answer in RequiresUpdate and returns how
    ''' many answers are true. For example, three entries with one missing file and two current
    ''' copies give 1.
    ''' </summary>
    Private Function CheckVersions() As Long
        Dim intNumberToUpdate As Long = 0

        For Each updateFile As CalraTra.ZIPUtils.UpdateFile In m_UpdatedFiles
            ' The entry is passed ByRef so that FileNeedsUpdate can also fill in its
            ' CurrentVersion.
            updateFile.RequiresUpdate = FileNeedsUpdate(updateFile.FileName, updateFile.InstallTo, updateFile.ReleaseVersion, updateFile)
            If updateFile.RequiresUpdate Then
                intNumberToUpdate += 1
            End If
        Next

        Return intNumberToUpdate

    End Function

    'This function will determine if the file needs to be downloaded. (i.e. if the downloadable file is more recent than the version on the users system.
    Private Function FileNeedsUpdate(ByVal Filename As String, ByVal InstallLocation As String, ByVal VersionNumber As String, ByRef vUpdateFile As CalraTra.ZIPUtils.UpdateFile) As Boolean
        ' Compares the installed version with the required one on three parts: major, minor and
        ' the fourth dotted field. Packs take their installed version from a .VER file; other
        ' files use the version resource at a path built from InstallLocation. A missing file, or
        ' a pack with no readable version, needs an update. Any exception, such as a non-numeric
        ' version part, answers False, so that entry is not updated.
        Dim ReqVer() As String = VersionNumber.Split(".")
        Dim LocalVersion As LocalVersionInfo = Nothing
        Dim filePath As String = ""
        Dim Ret As Boolean = False
        Dim versionInfo As FileVersionInfo
        Dim strPackVersion As String
        Dim versionparts() As String

        Try
            'Check if the install location has been expanded to include a $NAME marker
            'If it has not - replace (at the beginning) with the full path
            'If it has, expand out the path, such as SYSTEM - in this case use the environment.
            'Finally try the installation path as given.

            'make sure the version number is the right format.
            If ReqVer.Length < 4 Then
                ' Pads a short required version to four slots; for example, "1.2" gets two empty
                ' slots. Empty slots convert to zero in the Version constructors below, so "1.2"
                ' compares as 1.2.0.
                ReDim Preserve ReqVer(ReqVer.GetUpperBound(0) + (4 - ReqVer.Length))
            End If

            'Test for an Upgrade Pack installer
            If vUpdateFile.IsUpgradePack Then
                strPackVersion = GetPackVersion(Filename, InstallLocation)
                ' "Not Installed" from GetPackVersion is non-empty too. It splits into one part,
                ' matches no branch and leaves LocalVersion at 0.0.0, so it is older than any
                ' required version with a non-zero major, minor or fourth part.
                If strPackVersion > "" Then
                    'The version can either be MAJOR.MINOR.REVISION or MAJOR.MINOR.BUILD.REVISION
                    'check to see which, then compare the correct values
                    versionparts = Split(strPackVersion, ".")
                    If versionparts.Length = 4 Then
                        'Full format
                        LocalVersion.FileMajorPart = CLng(versionparts(0))
                        LocalVersion.FileMinorPart = CLng(versionparts(1))
                        LocalVersion.FileBuildPart = CLng(versionparts(3))

                    ElseIf versionparts.Length = 3 Then
                        'MAJOR.MINOR.BUILD format
                        LocalVersion.FileMajorPart = CLng(versionparts(0))
                        LocalVersion.FileMinorPart = CLng(versionparts(1))
                        LocalVersion.FileBuildPart = CLng(versionparts(2))

                    ElseIf versionparts.Length = 2 Then
                        'MAJOR.MINOR  format
                        LocalVersion.FileMajorPart = CLng(versionparts(0))
                        LocalVersion.FileMinorPart = CLng(versionparts(1))
                        LocalVersion.FileBuildPart = 0

                    End If

                    If New Version(LocalVersion.FileMajorPart, LocalVersion.FileMinorPart, LocalVersion.FileBuildPart) < New Version(ReqVer(VERSION_MAJOR), ReqVer(VERSION_MINOR), ReqVer(VERSION_BUILD)) Then
                        Ret = True
                    End If

                Else
                    ' An empty .VER file is treated as needing the pack.
                    Ret = True
                End If

                'Return the offline file's version.
                vUpdateFile.CurrentVersion = strPackVersion
            Else

                ' Example: location "($SYSTEM)" with file x.dll gives the Windows system folder
                ' followed by "\x.dll".
                If InstallLocation.Trim.StartsWith("($") Then
                    'this is an expandable path item, currently, only the system folder can be represented like this.
                    'replace the $SYSTEM marker with the actual system folder path
                    filePath = InstallLocation.Replace("($SYSTEM)", Environment.SystemDirectory) & "\" & Filename.Trim
                ElseIf InstallLocation.Trim = "\" Then
                    ' A bare "\" location means the application folder itself, giving StartupPath,
                    ' a backslash and the name.
                    filePath = Application.StartupPath & InstallLocation.Trim & Filename.Trim
                Else
                    ' Other locations are taken relative to the application folder and are
                    ' expected to start with a backslash; "\Plugins" with a.dll gives
                    ' StartupPath\Plugins\a.dll.
                    filePath = Application.StartupPath & InstallLocation.Trim & "\" & Filename.Trim
                End If

                If File.Exists(filePath) Then
                    versionInfo = FileVersionInfo.GetVersionInfo(filePath)

                    'save the version into the vupdate structure
                    vUpdateFile.CurrentVersion = versionInfo.FileMajorPart & "." & versionInfo.FileMinorPart & ".0." & versionInfo.FilePrivatePart

                    ' A file with no version text is left alone, however old it is.
                    If versionInfo.FileVersion <> "" Then
                        If New Version(versionInfo.FileMajorPart, versionInfo.FileMinorPart, versionInfo.FilePrivatePart) < New Version(ReqVer(VERSION_MAJOR), ReqVer(VERSION_MINOR), ReqVer(VERSION_BUILD)) Then
                            Ret = True
                        End If

                    End If
                Else
                    'return the version of this file as "Not Installed"
                    vUpdateFile.CurrentVersion = "Not Installed"
                    ' A missing file always needs downloading.
                    Ret = True

                End If
            End If

            FileNeedsUpdate = Ret

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads an upgrade pack's installed version from a text file in the pack's install folder
    ''' under the application folder. That file is named after the pack, upper-cased, with its
    ''' extension changed to .VER; for example, "skins.skz" with location "\Skins" gives
    ''' StartupPath\Skins\SKINS.VER. Returns the trimmed text, or "Not Installed" when the file
    ''' cannot be opened or read.
    ''' </summary>
    Private Function GetPackVersion(ByVal ZipFileName As String, ByVal InstallLocation As String) As String
        Dim strLookIn As String
        Dim strVersionFile As String = ZipFileName
        Dim objExistingVersionInfo As System.IO.StreamReader

        strVersionFile = strVersionFile.ToUpper.Replace(".SKZ", ".VER")
        strVersionFile = strVersionFile.ToUpper.Replace(".SCZ", ".VER")
        strVersionFile = strVersionFile.ToUpper.Replace(".LNZ", ".VER")

        'build the location to look in.
        strLookIn = Application.StartupPath
        If Not strLookIn.Trim.EndsWith("\") Then
            strLookIn &= "\"
        End If
        If InstallLocation.Trim.StartsWith("\") Then
            ' The leading backslash is dropped because strLookIn already ends with one.
            strLookIn &= InstallLocation.Substring(1)
        Else
            strLookIn &= InstallLocation
        End If

        ' Ensures a separator before the file name even when the location has no trailing
        ' backslash.
        If Not strLookIn.EndsWith("\") Then
            strLookIn &= "\"
        End If
        Try
            'try to look for the file, and if found - open it and read it.
            objExistingVersionInfo = File.OpenText(strLookIn & strVersionFile)
            ' Trim removes the line break that WritePackVersion adds with WriteLine.
            GetPackVersion = objExistingVersionInfo.ReadToEnd.Trim
            objExistingVersionInfo.Close()
        Catch ex As Exception
            'if anything goes wrong, just return a blank version info.
            GetPackVersion = "Not Installed"
        End Try
    End Function


    ''' <summary>
    ''' This function writes a pack version file in the correct location, for future update purposes.
    ''' </summary>
    ''' <param name="ZipFileName">The filename of the zip file, excluding extention (e.g. 'sockets')</param>
    ''' <param name="InstallLocation">The location to install the files to relative to the root of the application.</param>
    ''' <param name="strNewVersion">The new version number to write to the file eg 1.0.0.1</param>
    ''' <returns>An empty string if operation was a success, or the error message on failure.</returns>
    ''' <remarks></remarks>
    Public Function WritePackVersion(ByVal ZipFileName As String, ByVal InstallLocation As String, ByVal strNewVersion As String) As String
        ' Expects a full path to the pack file: the directory part up to the last backslash is
        ' kept and the file name gets the .VER extension. "C:\App\Skins\skins.skz" writes
        ' "C:\App\Skins\SKINS.VER". Without any backslash, the name alone is used, relative to the
        ' current directory.
        Dim strFileName As String = ZipFileName
        Dim objNewVersionFile As StreamWriter = Nothing

        'fix the filename: only the name is upper-cased, as GetPackVersion reads it
        strFileName = strFileName.Substring(strFileName.LastIndexOf("\") + 1).ToUpper.Replace(".SKZ", ".VER")
        strFileName = strFileName.ToUpper.Replace(".SCZ", ".VER")
        strFileName = strFileName.ToUpper.Replace(".LNZ", ".VER")

        Try
            objNewVersionFile = File.CreateText(ZipFileName.Substring(0, ZipFileName.LastIndexOf("\") + 1) & strFileName)
            ' WriteLine adds a line break, which GetPackVersion removes with Trim.
            objNewVersionFile.WriteLine(strNewVersion)
            objNewVersionFile.Flush()
            objNewVersionFile.Close()
            WritePackVersion = ""
        Catch ex As Exception
            Try
                ' Closing lets go of the file even when the write that failed left data it can't flush.
                If Not objNewVersionFile Is Nothing Then objNewVersionFile.Close()
            Catch
            End Try
            ' On failure, the full exception text including its stack trace is returned, not just
            ' the message.
            WritePackVersion = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Appends to a log file in the user's Documents folder, but only in Manual mode; in Automated
    ''' mode every call does nothing. Header writes a title and timestamp, Footer a closing
    ''' timestamp, and Data the given line. The file is opened for appending and closed on each
    ''' call, so successive runs build up in one file.
    ''' </summary>
    Public Sub WriteDebug(ByVal DataType As DebugType, Optional ByVal strDataLine As String = "")
        Dim objWriter As StreamWriter
        Dim strLogDirectory As String
        If SelectedUpdateMode = UpdateMode.Manual Then

            strLogDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            If Not strLogDirectory.EndsWith("\") Then strLogDirectory &= "\"
            strLogDirectory &= "FenmeVan Media Manager\Logs\"
            ' The trailing backslash makes EnsureFilePathExists create every folder in the log
            ' path.
            EnsureFilePathExists(strLogDirectory)
            objWriter = New StreamWriter(strLogDirectory & "\Auto Update Log.txt", True)

            If DataType = DebugType.Header Then
                objWriter.WriteLine("FenmeVan Media Manager Auto Update Tracking Procedure")
                objWriter.WriteLine("=====================================================")
                objWriter.WriteLine()
                objWriter.WriteLine("Execution point: " & Now)
                objWriter.WriteLine()
                objWriter.WriteLine()
            ElseIf DataType = DebugType.Footer Then
                objWriter.WriteLine()
                objWriter.WriteLine("Tracing complete: " & Now)
            Else
                objWriter.WriteLine(strDataLine)
            End If

            objWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Creates each folder of a path except the part after the last backslash, which is taken as a
    ''' file name, and returns whether the deepest folder built exists. "C:\A\B\file.txt" checks or
    ''' creates C:\, C:\A\ and C:\A\B\. A path ending in "\" leaves only empty text as the name, so
    ''' all its named folders are made. A path with no backslash builds nothing and returns False.
    ''' </summary>
    Public Function EnsureFilePathExists(ByVal FullPathAndFileName As String) As Boolean
        Dim intPointer As Long
        Dim intLoopTo As Integer
        Dim strLoopSubs() As String
        Dim strBuildPath As String = ""
        Dim strUniversalBit As String = ""
        Dim strRelativeBit As String = ""
        Dim intLocation As Integer = 0

        ' For a network path such as "\\server\share\dir\", the prefix "\\server\" is set aside
        ' and never checked or created. Folders are built from "share" onward, giving
        ' "\\server\share\" and then "\\server\share\dir\".
        If FullPathAndFileName.StartsWith("\\") Then
            'universal path
            strRelativeBit = FullPathAndFileName.Substring(2)
            intLocation = strRelativeBit.IndexOf("\")
            ' A bare "\\server" with no later backslash keeps "server" as the only part, so
            ' nothing is built.
            If intLocation > -1 Then
                strUniversalBit = FullPathAndFileName.Substring(0, intLocation + 2) & "\"
                strRelativeBit = FullPathAndFileName.Substring(strUniversalBit.Length)
                strBuildPath = strUniversalBit
            End If
        Else
            strRelativeBit = FullPathAndFileName
        End If


        strLoopSubs = strRelativeBit.Split("\")
        ' Stopping one element short skips the file name, or the empty text after a trailing
        ' backslash.
        intLoopTo = UBound(strLoopSubs) - 1

        For intPointer = LBound(strLoopSubs) To intLoopTo
            strBuildPath = strBuildPath & strLoopSubs(intPointer) & "\"
            If Not Directory.Exists(strBuildPath) Then
                Directory.CreateDirectory(strBuildPath)
            End If
        Next

        EnsureFilePathExists = Directory.Exists(strBuildPath)
    End Function

    ''' <summary>
    ''' Returns the Updates folder under the user's Documents folder, always ending with a
    ''' backslash, so callers append file names directly after it.
    ''' </summary>
    Public Function GetUpdatesDirectory() As String
        Dim strTempPath As String

        strTempPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        If Not strTempPath.EndsWith("\") Then strTempPath &= "\"
        strTempPath &= "FenmeVan Media Manager\Updates\"

        Return strTempPath

    End Function
End Module
