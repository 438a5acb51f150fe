Imports System
Imports System.IO
Imports CalraTra.ZIPUtils
Imports System.IO.Compression
Imports System.Net

''' <summary>
''' Modal update dialog. PerformUpdates filters the offered files and shows the list. The Upgrade
''' button downloads, extracts and registers each ticked file in turn while a separate progress form
''' is shown. The chosen status code goes back to the caller.
''' </summary>
Public Class frmUpdates
    ''' <summary>
    ''' Holds the UpdateFile objects that need an update and pass the suppression filter.
    ''' PerformUpdates fills it, DisplayUpdates lists it, and both the upgrade click and the
    ''' item-check handler look up list rows in it.
    ''' </summary>
    Private m_AvailableUpdates As New Collection
    ''' <summary>
    ''' Rebuilt on the upgrade click from the ticked rows. It is keyed by release name, with
    ''' "(Beta)" appended for beta files, so two ticked rows giving the same key make Collection.Add
    ''' throw.
    ''' </summary>
    Private m_SelectedUpdates As New Collection

    ''' <summary>
    ''' The completion and progress events of this client set the flags that DownloadUpdate polls.
    ''' Only one download is in flight at a time.
    ''' </summary>
    Private WithEvents wMugWeb As New WebClient
    ''' <summary>
    ''' Prefix text for the current step, such as "Downloading: X". The download progress handler
    ''' appends the percentage to it.
    ''' </summary>
    Private m_DownloadText As String

    ''' <summary>
    ''' Created on the upgrade click. The progress, download and extraction handlers all write to
    ''' it, so they rely on it existing by then.
    ''' </summary>
    Private vProgress As frmUpdateProgress
    ''' <summary>
    ''' Set to True by the completion handler, or directly when DownloadFileAsync throws; the wait
    ''' loop in DownloadUpdate exits on it.
    ''' </summary>
    Private m_FileComplete As Boolean
    ''' <summary>
    ''' Holds the error from the last download, or Nothing; DownloadUpdate clears it before each
    ''' start.
    ''' </summary>
    Private m_DownloadError As Exception
    ''' <summary>
    ''' Set from outside this class through CancelUpgrade. It is read before each file and inside
    ''' the download wait loop.
    ''' </summary>
    Private m_Cancel As Boolean

    ''' <summary>
    ''' Tracks whether the error details box is currently shown, so the More/Hide Details link can
    ''' toggle it.
    ''' </summary>
    Private Enum ErrorDisplayState
        Errors_NotDisplayed
        Error_Displayed
    End Enum

    Private m_DisplayErrorState As ErrorDisplayState

    ''' <summary>
    ''' Taken once per upgrade run and passed to every Unzip call, so all backups of one run share
    ''' the same stamp. The cancel message also shows it.
    ''' </summary>
    Private TimeStamp As Date
    ''' <summary>
    ''' Once True, a further Upgrade click only closes the form, and FormClosing no longer turns the
    ''' status into Cancelled.
    ''' </summary>
    Private bUpgradeAttempted As Boolean

    ''' <summary>
    ''' Returned by PerformUpdates after the modal dialog ends. The cancel button, the upgrade
    ''' outcome, the beta link and FormClosing all assign it.
    ''' </summary>
    Private intUpgradeStatus As UpdateStatus

    ''' <summary>
    ''' Suppression store: one section per "ReleaseName_ReleaseVersion" with a Suppressed key. It is
    ''' read in PerformUpdates and written when an unticked row is suppressed.
    ''' </summary>
    Private updateIniFile As New IniFile(GetUpdatesDirectory() + "AvailableUpdates.INI")
    ''' <summary>
    ''' Set by InitialiseFirstInstall. It must be set before PerformUpdates so that suppressed
    ''' first-time components are still offered.
    ''' </summary>
    Private bFirstInstall As Boolean = False

    Private m_IsLoading As Boolean = False ' when true ignores event handling for checking

    ''' <summary>
    ''' Returns the final UpdateStatus. When nothing survives the filter no dialog is shown and
    ''' Status_OK is returned; otherwise the status is whatever the handlers set before the dialog
    ''' closed.
    ''' </summary>
    Public Function PerformUpdates(ByVal lngUpdatesAvailable As Long, ByVal UpdatedFiles As Collection) As Integer
        Dim File As UpdateFile
        ' Only show files that are not suppressed.

        For Each File In UpdatedFiles
            If File.RequiresUpdate Then
                ' A file is skipped only when its entry reads TRUE in any letter case (a missing
                ' key defaults to "False"). Example: section "Player_2.1" with Suppressed=true
                ' hides Player 2.1 unless this is a first install and Player is a first-time
                ' component.
                If (updateIniFile.GetString(File.ReleaseName + "_" + File.ReleaseVersion, "Suppressed", "False").ToUpper() <> "TRUE") Or (bFirstInstall = True And File.IsFirstTimeInstallComponent = True) Then
                    m_AvailableUpdates.Add(File)
                End If
            End If
        Next

        ' Check we still have somethign to update.

        If m_AvailableUpdates.Count > 0 Then
            DisplayUpdates()
            ' The label shows the caller's count, not m_AvailableUpdates.Count, so suppressed
            ' files are still included in the number.
            lblUpdateAvailable.Text = "Available Updates: " & lngUpdatesAvailable
            ' Blocks until the form closes; intUpgradeStatus is read only after that.
            Me.ShowDialog()
        Else
            intUpgradeStatus = UpdateStatus.Status_OK
        End If
        Return intUpgradeStatus
    End Function

    ''' <summary>
    ''' Switches the dialog into first-install mode. Cancelling is not offered in this mode, so the
    ''' only exit is through the upgrade button.
    ''' </summary>
    Public Sub InitialiseFirstInstall()
        lblMessage.Text = "First Time Installation Components"
        lblInstructions.Text = "Select the components you would like to install"
        bFirstInstall = True
        ' Unable to cancel the process from here.
        btnCancel.Visible = False


    End Sub

    ''' <summary>
    ''' Fills the list with one ticked row per available update.
    ''' </summary>
    Private Sub DisplayUpdates()
        Dim File As UpdateFile
        Dim LVItem As ListViewItem

        ' Suppresses the required-component check in lvwUpdates_ItemCheck while rows are being
        ' added.
        m_IsLoading = True

        For Each File In m_AvailableUpdates
            LVItem = New ListViewItem

            ' The row text is the only link back to the UpdateFile: btnUpgrade_Click and
            ' lvwUpdates_ItemCheck rebuild this exact "[BETA] " prefix to find the file again.
            If File.IsBetaFile() Then
                LVItem.Text = "[BETA] " & File.ReleaseName
            Else
                LVItem.Text = File.ReleaseName
            End If
            ' Columns after the name are the release date, installed version and offered version,
            ' in that order.
            LVItem.SubItems.Add(Format(File.ReleaseDate, "Long Date"))
            LVItem.SubItems.Add(File.CurrentVersion)
            LVItem.SubItems.Add(File.ReleaseVersion)

            ' Greyed rows are the required components; lvwUpdates_ItemCheck uses the same test to
            ' refuse unticking them.
            If (bFirstInstall = True Or File.CurrentVersion.ToUpper() = "NOT INSTALLED") And File.IsFirstTimeInstallComponent Then
                LVItem.ForeColor = SystemColors.GrayText
            End If

            LVItem.Checked = True
            lvwUpdates.Items.Add(LVItem)
        Next

        m_IsLoading = False
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' FormClosing keeps this value because no upgrade has been attempted.
        intUpgradeStatus = UpdateStatus.Status_Cancelled
        Me.Close()
    End Sub

    ''' <summary>
    ''' The first click runs the whole upgrade and turns the button into "Done"; any later click
    ''' just closes the form.
    ''' </summary>
    Private Sub btnUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpgrade.Click
        Dim File As UpdateFile
        Dim LVItem As ListViewItem
        Dim strError As String
        Dim lngUpgradePacksFailed As Long
        Dim lngUpgradePacksComplete As Long

        If Not bUpgradeAttempted Then

            bUpgradeAttempted = True


            ' Every choice on the form is locked before work starts, so the ticked set cannot
            ' change during the run.
            btnUpgrade.Text = "Done"
            btnCancel.Visible = False
            lvwUpdates.Enabled = False
            chkBackupfiles.Enabled = False
            chkSuppression.Enabled = False

            Me.Hide()

            TimeStamp = Now
            vProgress = New frmUpdateProgress
            vProgress.MyParentForm = Me
            vProgress.StartPosition = FormStartPosition.CenterScreen
            vProgress.Show()


            ' The progress form is given the number of ticked rows as its file count.
            vProgress.Files = lvwUpdates.CheckedItems.Count

            m_SelectedUpdates = New Collection

            ' Maps each row back to its UpdateFile by comparing text. The first match wins, so two
            ' updates with the same release name resolve to the same object.
            For Each LVItem In lvwUpdates.Items
                Dim s As UpdateFile = Nothing

                For Each File In m_AvailableUpdates
                    If File.IsBetaFile() Then
                        If ("[BETA] " & File.ReleaseName) = LVItem.Text Then
                            ' Check if this is a beta file!
                            s = File
                            Exit For
                        End If
                    Else
                        If (File.ReleaseName = LVItem.Text) Then
                            s = File
                            Exit For
                        End If
                    End If
                Next

                If LVItem.Checked Then
                    If Not s Is Nothing Then
                        m_SelectedUpdates.Add(s, s.ReleaseName & IIf(s.IsBetaFile = True, "(Beta)", ""))
                    End If
                Else
                    ' Check for suppresses

                    If Not s Is Nothing Then
                        ' Only unticked rows are suppressed, and only when the suppression box is
                        ' ticked; PerformUpdates skips them on later runs.
                        If chkSuppression.Checked Then
                            updateIniFile.WriteString(s.ReleaseName + "_" + s.ReleaseVersion, "Suppressed", True)
                        End If
                    End If
                End If
            Next

            For Each File In m_SelectedUpdates
                ' Position counts both outcomes. Example: after one success and one failure the
                ' third file shows "3 of N".
                vProgress.UpdateStatusText = "Upgrading FenmeVan Media Manager (" & lngUpgradePacksFailed + lngUpgradePacksComplete + 1 & " of " & m_SelectedUpdates.Count & ")"
                ' After a cancel, each remaining file is counted as failed without being
                ' downloaded.
                If Not m_Cancel Then
                    m_DownloadText = "Downloading: " & File.ReleaseName

                    vProgress.UpdateProgressText = m_DownloadText

                    ' An empty string means success; any other text is kept on the file for the
                    ' details box.
                    strError = DownloadUpdate(File)

                    If strError <> "" Then
                        File.UpgradedOK = False
                        File.UpgradeError = strError

                        lngUpgradePacksFailed = lngUpgradePacksFailed + 1
                    Else
                        lngUpgradePacksComplete = lngUpgradePacksComplete + 1

                        File.UpgradedOK = True
                    End If
                Else
                    lngUpgradePacksFailed = lngUpgradePacksFailed + 1
                End If
            Next

            vProgress.Close()

            If Not m_Cancel Then

                If bFirstInstall Then
                    lblHeader.Text = "Installation Complete!"
                    lblUpdateAvailable.Text = "Installed: " & lngUpgradePacksComplete & ", Failed: " & lngUpgradePacksFailed
                    lblMessage.Text = "The installation was completed" & IIf(lngUpgradePacksFailed > 0, " with errors.", " successfully.")
                    txtErrors.Text = "The installation completed successfully."
                    lblInstructions.Text = "Click 'Done' to exit"
                Else
                    lblHeader.Text = "Upgrade Complete!"
                    lblUpdateAvailable.Text = "Upgraded: " & lngUpgradePacksComplete & ", Failed: " & lngUpgradePacksFailed
                    lblMessage.Text = "The upgrade was completed" & IIf(lngUpgradePacksFailed > 0, " with errors.", " successfully.")
                    txtErrors.Text = "The upgrade completed successfully."
                End If

            Else

                If bFirstInstall Then
                    lblHeader.Text = "Installation Cancelled!"
                    lblUpdateAvailable.Text = "Installed: " & lngUpgradePacksComplete & " file(s)"
                    lblMessage.Text = "The installation was completed" & IIf(lngUpgradePacksFailed > 0, " with errors.", " successfully.")
                    txtErrors.Text = "The installation was cancelled."
                    lblInstructions.Text = "Click 'Done' to exit"
                Else
                    lblHeader.Text = "Upgrade Cancelled!"
                    lblUpdateAvailable.Text = "Successfully upgraded " & lngUpgradePacksComplete & " file(s)"
                    lblMessage.Text = "The upgrade was cancelled.  To rollback any changes, check the '" & TimeStamp & "' directory"

                End If
            End If

            ' With failures the form is shown again with details already expanded. Calling the
            ' link handler directly works because m_DisplayErrorState still starts as
            ' Errors_NotDisplayed.
            If lngUpgradePacksFailed > 0 Then
                ' Mono's LinkLabel draws and hit-tests right-aligned text outside its bounds: align it left.
                lblMoreInfo.TextAlign = ContentAlignment.TopLeft
                lblMoreInfo.Visible = True
                lblMoreInfo_LinkClicked(lblMoreInfo, Nothing)
                Me.Show()
            Else
                Me.Close()
            End If

            ' The status is set after Close. Close does not run this method again, and FormClosing
            ' leaves the status alone because bUpgradeAttempted is now True.
            If lngUpgradePacksFailed = 0 Then
                intUpgradeStatus = UpdateStatus.Status_OK
            Else
                intUpgradeStatus = UpdateStatus.Status_FilesFailed
            End If

        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Downloads, unpacks and installs one update, returning "" on success or an error text. COM
    ''' files are unregistered and re-registered around the extraction, and service files are
    ''' stopped, removed, reinstalled and restarted the same way.
    ''' </summary>
    Private Function DownloadUpdate(ByVal UpgradeFile As UpdateFile) As String
        Dim CurrentAssemblyPath As String
        Dim InstallPath As String = ""
        Dim DownloadURI As Uri
        Dim strDownloadFile As String
        Dim strExceptionError As String = ""
        Dim ZipFileLength As Integer = 0
        Dim vUnzip As UnzipUtils
        Dim fiServiceFile As FileInfo
        Dim fiUpgradeFile As FileInfo

        ' Get the current directory where the application was loaded from so we can 'rename ourselves
        ' if c overwritten by the update.

        CurrentAssemblyPath = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory
        ' The runtime directory gets a trailing backslash so "installutil" can be appended
        ' straight onto it further down.
        If Not CurrentAssemblyPath.EndsWith("\") Then
            CurrentAssemblyPath = CurrentAssemblyPath & "\"
        End If

        ' Targets without a "($" token are relative to the startup folder. Targets with one start
        ' from an empty path, and the token is replaced later.
        If Not UpgradeFile.InstallTo.Contains("($") Then
            InstallPath = Application.StartupPath.Trim()

            If Not InstallPath.EndsWith("\") Then
                InstallPath = InstallPath & "\"
            End If
        End If

        ' Example: InstallTo "\plugins" is trimmed to "plugins", so the path becomes
        ' "<startup>\plugins". A bare "\" leaves just the startup folder. This also rewrites
        ' UpgradeFile.InstallTo itself.
        If Not UpgradeFile.InstallTo.Trim() = "\" Then
            If (UpgradeFile.InstallTo.Trim.StartsWith("\")) Then UpgradeFile.InstallTo = UpgradeFile.InstallTo.Trim.Substring(1)
            InstallPath = InstallPath & UpgradeFile.InstallTo.Trim
        End If
        ' Example: "($SYSTEM)\drv" becomes the Windows system directory followed by "\drv".
        InstallPath = InstallPath.Replace("($SYSTEM)", Environment.SystemDirectory)


        ' Set the download object to the remote url, local path and version number
        fiUpgradeFile = New FileInfo(UpgradeFile.FileName)
        ' Built from the last URL segment, including its slash; only its extension is used, to
        ' tell service packages apart.
        fiServiceFile = New FileInfo(UpgradeFile.DownloadURL.Substring(UpgradeFile.DownloadURL.LastIndexOf("/")))

        ' The local name is the updates folder plus the base name of FileName, with .SKZ when
        ' FileName is .SKZ, .SVC when the URL ends in .SVC, and .ZIP otherwise. Example: FileName
        ' "Player.dll" with a .zip URL gives "Player.ZIP".
        If fiUpgradeFile.Extension.ToUpper() = ".SKZ" Then
            strDownloadFile = GetUpdatesDirectory() & fiUpgradeFile.Name.Replace(fiUpgradeFile.Extension, "") & ".SKZ"
        Else
            If fiServiceFile.Extension.ToUpper() = ".SVC" Then
                strDownloadFile = GetUpdatesDirectory() & fiUpgradeFile.Name.Replace(fiUpgradeFile.Extension, "") & ".SVC"
            Else
                strDownloadFile = GetUpdatesDirectory() & fiUpgradeFile.Name.Replace(fiUpgradeFile.Extension, "") & ".ZIP"
            End If
        End If

        Try
            DownloadURI = New Uri(UpgradeFile.DownloadURL)

            ' Both flags are reset so the wait loop below cannot exit on the previous file's
            ' result.
            m_FileComplete = False
            m_DownloadError = Nothing


            ' Start the download in an asynchronous task.
            Try
                ' A synchronous failure is treated as a finished download with an error, so the
                ' wait loop exits at once.
                wMugWeb.DownloadFileAsync(DownloadURI, strDownloadFile)
            Catch ex As Exception
                m_DownloadError = ex
                m_FileComplete = True
            End Try

            ' Pumping messages lets the WebClient events and the progress form's cancel reach this
            ' method while it waits.
            Do While Not (m_FileComplete Or m_Cancel)
                Application.DoEvents()
            Loop

            If Not m_Cancel Then
                ' We should now have the ZIP downloaded, unless the download failed.  Extract
                If File.Exists(strDownloadFile) And m_DownloadError Is Nothing Then

                    ' If the file is the AutoUpdate.EXE we want to extract the file but if we do it now
                    ' the file will already be in use.  Rename the existing file to AutoUpdate.OLD to get around this.

                    If UpgradeFile.FileName.ToUpper() = "AUTOUPDATE.EXE" Or UpgradeFile.FileName.ToUpper() = "UnzipSupport.dll".ToUpper() Then
                        ' Example: "AutoUpdate.EXE" is moved to "AutoUpdate.OLD" by dropping its
                        ' last three characters, which frees the name for extraction.
                        If File.Exists(InstallPath + "\" + UpgradeFile.FileName) Then
                            ' Rename the Current file.  This will fail if the application is already running from a copy that has been renamed.

                            File.Move(InstallPath + "\" + UpgradeFile.FileName, InstallPath + "\" + UpgradeFile.FileName.Substring(0, UpgradeFile.FileName.Length - 3) + "OLD")
                        End If

                    End If

                    ' Start the extraction process.
                    vUnzip = New UnzipUtils()
                    ' Extraction progress is reported through Progress_Callback.
                    vUnzip.Progress = AddressOf Progress_Callback

                    ' If the file is a COM unregister it before upgrade.
                    If UpgradeFile.IsComRegistered Then
                        Try
                            ' Silent unregister that waits for regsvr32 to finish; any error is
                            ' ignored so extraction still goes ahead.
                            Shell("regsvr32 /u /s " & """" & InstallPath & "\" & UpgradeFile.FileName & """", AppWinStyle.Hide, True)
                        Catch ex As Exception

                        End Try

                    Else
                        ' Check if it is a Service before
                        If fiServiceFile.Extension.ToUpper() = ".SVC" Then
                            ' A service is only stopped and removed when its file already exists,
                            ' so a first install of a service skips this step.
                            If File.Exists(InstallPath + "\" + UpgradeFile.FileName) Then

                                ' Stop service
                                Try
                                    m_DownloadText = "Stopping Service: " & UpgradeFile.ReleaseName
                                    vProgress.UpdateProgressText = m_DownloadText
                                    ' Quotes are stripped from the release name so it stays a
                                    ' single quoted argument to net stop.
                                    Shell("net stop """ & UpgradeFile.ReleaseName.Replace("""", "") & """", AppWinStyle.Hide, True)
                                Catch ex As Exception

                                End Try
                                ' Remove service.
                                Try
                                    m_DownloadText = "Removing Service: " & UpgradeFile.ReleaseName
                                    vProgress.UpdateProgressText = m_DownloadText
                                    ' installutil is taken from the runtime directory computed
                                    ' above.
                                    Shell(CurrentAssemblyPath & "installutil /u """ & InstallPath & "\" & UpgradeFile.FileName & """", AppWinStyle.Hide, True)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If

                    ' Extract!
                    m_DownloadText = "Extracting: " & UpgradeFile.FileName
                    vProgress.UpdateProgressText = m_DownloadText

                    ' Returns "" or an error text. Backups are made only when the backup box is
                    ' ticked, and they are labelled with this run's TimeStamp.
                    strExceptionError = vUnzip.Unzip(Application.StartupPath, strDownloadFile, InstallPath, chkBackupfiles.Checked, UpgradeFile, TimeStamp, vProgress)

                    ' After extraction, if the file is a COM register it after.
                    If UpgradeFile.IsComRegistered Then
                        Try
                            Shell("regsvr32 /s " & """" & InstallPath & "\" & UpgradeFile.FileName & """", AppWinStyle.Hide, True)
                        Catch ex As Exception

                        End Try
                    End If


                    ' Check if it is a Service after
                    If fiServiceFile.Extension.ToUpper() = ".SVC" Then
                        ' The service is installed and started only if extraction actually
                        ' produced the file.
                        If File.Exists(InstallPath + "\" + UpgradeFile.FileName) Then
                            ' Register service
                            Try
                                m_DownloadText = "Installing Service: " & UpgradeFile.ReleaseName
                                vProgress.UpdateProgressText = m_DownloadText
                                Shell(CurrentAssemblyPath & "installutil """ & InstallPath & "\" & UpgradeFile.FileName & """", AppWinStyle.Hide, True)
                            Catch ex As Exception

                            End Try
                            ' Start service
                            Try
                                m_DownloadText = "Starting Service: " & UpgradeFile.ReleaseName
                                vProgress.UpdateProgressText = m_DownloadText
                                Shell("net start """ & UpgradeFile.ReleaseName.Replace("""", "") & """", AppWinStyle.Hide, True)
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                    ' The pack version is recorded only when extraction succeeded.
                    If strExceptionError = "" And UpgradeFile.IsUpgradePack Then
                        WritePackVersion(InstallPath + "\" + UpgradeFile.FileName, InstallPath, UpgradeFile.ReleaseVersion)
                    End If

                    ' If the download is complete we no longer need the file.
                    If File.Exists(strDownloadFile) Then
                        File.Delete(strDownloadFile)
                    End If
                Else
                    ' The download error's message is appended when one was recorded; otherwise
                    ' only the file name is given.
                    strExceptionError = "Failed to download source ZIP: " & UpgradeFile.FileName.Trim() & If(m_DownloadError Is Nothing, "", " (" & m_DownloadError.Message & ")")

                End If
            Else
                ' Stops the transfer that is still running after a cancel.
                wMugWeb.CancelAsync()
                strExceptionError = "Download cancelled: " & UpgradeFile.FileName.Trim()
            End If
        Catch ex As Exception
            ' Any other failure returns the full exception text, which ends up in the details box.
            strExceptionError = ex.ToString()
        End Try

        Return strExceptionError
    End Function

    ''' <summary>
    ''' Called by UnzipUtils during extraction. Calls from another thread are re-posted to the UI
    ''' thread with BeginInvoke.
    ''' </summary>
    Private Sub Progress_Callback(ByVal ZipFileLength As Integer, ByVal ZipFilePosition As Integer)
        Dim Percent As Integer

        If Me.InvokeRequired Then
            Me.BeginInvoke(New UnzipUtils.ProgressCallBack(AddressOf Progress_Callback), ZipFileLength, ZipFilePosition)
        Else

            ' Example: a length of 400 at position 100 gives 100/400*100 = 25, and Int floors any
            ' fraction.
            Percent = Int(100 / ZipFileLength * ZipFilePosition)

            m_DownloadText = "Extracting: " & Percent & " %"

            vProgress.UpdateProgressText = m_DownloadText
            ' The maximum is set before the value so that 0 to 100 is always in range.
            vProgress.pgbProgress.Maximum = 100

            vProgress.pgbProgress.Value = Percent

            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Fires on success, failure and cancellation alike. e.Error is Nothing only on success, which
    ''' is what DownloadUpdate checks.
    ''' </summary>
    Private Sub wMugWeb_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles wMugWeb.DownloadFileCompleted
        ' The file is complete, or the download failed.
        m_DownloadError = e.Error
        m_FileComplete = True
    End Sub


    ''' <summary>
    ''' Shows the percentage reported by WebClient after the current step text.
    ''' </summary>
    Private Sub wMugWeb_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles wMugWeb.DownloadProgressChanged
        vProgress.pgbProgress.Maximum = 100
        vProgress.pgbProgress.Value = e.ProgressPercentage
        vProgress.UpdateProgressText = m_DownloadText & " (" & e.ProgressPercentage & "%)"
    End Sub


    ''' <summary>
    ''' The only way to set m_Cancel; DownloadUpdate and the upgrade loop react to it.
    ''' </summary>
    Public WriteOnly Property CancelUpgrade() As Boolean
        Set(ByVal value As Boolean)
            m_Cancel = value
        End Set
    End Property

    ''' <summary>
    ''' Toggles the error box. When showing it, the text is rebuilt from every selected file whose
    ''' upgrade did not succeed, one "name: error" per line.
    ''' </summary>
    Private Sub lblMoreInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMoreInfo.LinkClicked
        Dim UpdateFile As UpdateFile

        If m_DisplayErrorState = ErrorDisplayState.Errors_NotDisplayed Then
            txtErrors.Text = ""
            For Each UpdateFile In m_SelectedUpdates
                If Not UpdateFile.UpgradedOK Then
                    txtErrors.Text = txtErrors.Text & UpdateFile.ReleaseName & ": " & UpdateFile.UpgradeError & vbNewLine
                End If
            Next

            txtErrors.Visible = True
            txtErrors.BringToFront()

            m_DisplayErrorState = ErrorDisplayState.Error_Displayed

            lblMoreInfo.Text = "Hide Details..."
        Else
            txtErrors.Visible = False

            m_DisplayErrorState = ErrorDisplayState.Errors_NotDisplayed
            lblMoreInfo.Text = "More Details..."
        End If

    End Sub

    ''' <summary>
    ''' Closing before any upgrade counts as cancelled, except after a beta switch, whose status
    ''' must reach the caller.
    ''' </summary>
    Private Sub frmUpdates_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not bUpgradeAttempted And Not (intUpgradeStatus = UpdateStatus.Status_BetaSettingSwitched) Then
            intUpgradeStatus = UpdateStatus.Status_Cancelled
        End If

    End Sub

    Private Sub frmUpdates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SwitchBetaLinkText()
    End Sub
    ''' <summary>
    ''' Flips the beta setting, saves it with SaveSetting, and closes with
    ''' Status_BetaSettingSwitched so the caller can check for updates again.
    ''' </summary>
    Private Sub BetaLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles BetaLink.LinkClicked

        ' Join/Quit the Beta Program
        bIncludeBetaFiles = Not bIncludeBetaFiles
        SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", IIf(bIncludeBetaFiles = True, "TRUE", "FALSE"))

        ' Switch the text
        SwitchBetaLinkText()

        ' Set the return code to terminate the check.
        intUpgradeStatus = UpdateStatus.Status_BetaSettingSwitched

        ' Close so that the client can download the updates available.
        Me.Close()
    End Sub
    ''' <summary>
    ''' The link text always offers the opposite of the current beta setting.
    ''' </summary>
    Private Sub SwitchBetaLinkText()
        If Not bIncludeBetaFiles Then
            BetaLink.Text = "Join the FenmeVan Media Manager Program by clicking here...!"
        Else
            BetaLink.Text = "Click here to quit the FenmeVan Media Manager beta program..."
        End If

    End Sub

    ''' <summary>
    ''' Runs before the tick changes. The row is selected first so that SelectedItems(0) is this row
    ''' when it is looked up by text.
    ''' </summary>
    Private Sub lvwUpdates_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwUpdates.ItemCheck
        ' Check.
        Dim File As UpdateFile = Nothing
        Dim ListView As ListView = CType(sender, ListView)
        Dim strError As String

        ListView.SelectedItems.Clear()

        ' Set the primary selected item to the one selected by the check to ensure consistest

        ListView.Items(e.Index).Selected = True

        If ListView.SelectedItems.Count > 1 Then Exit Sub

        Dim s As UpdateFile

        For Each s In m_AvailableUpdates
            If s.IsBetaFile() Then
                If ("[BETA] " & s.ReleaseName) = ListView.SelectedItems(0).Text Then
                    ' Check if this is a beta file!
                    File = s
                    Exit For
                End If
            Else
                If (s.ReleaseName = ListView.SelectedItems(0).Text) Then
                    File = s
                    Exit For
                End If
            End If
        Next


        ' Check whether the item is a first time install component that cannot be deslected.

        If Not File Is Nothing And Not m_IsLoading Then
            ' Unticking a required component is refused: NewValue is reset, a message is shown,
            ' and the tick is restored once the event is over.
            If (bFirstInstall = True Or File.CurrentVersion.ToUpper() = "NOT INSTALLED") And File.IsFirstTimeInstallComponent = True And e.NewValue = CheckState.Unchecked Then
                e.NewValue = e.CurrentValue
                strError = String.Format("The component '{0}' is required and must be installed on a first time installation.", File.ReleaseName)
                MsgBox(strError, MsgBoxStyle.Information, "Item is a required component")
                ' Mono's ListView takes no changed NewValue: tick the item again once this event is over.
                ListView.BeginInvoke(New MethodInvoker(Sub() ListView.Items(e.Index).Checked = True))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs after the tick changes. With nothing ticked the button reads "Quit", because an upgrade
    ''' of zero files just reports success and closes.
    ''' </summary>
    Private Sub lvwUpdates_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwUpdates.ItemChecked
        If lvwUpdates.CheckedItems.Count = 0 Then
            btnUpgrade.Text = "Quit"
        Else
            btnUpgrade.Text = "Install"
        End If
    End Sub
End Class
