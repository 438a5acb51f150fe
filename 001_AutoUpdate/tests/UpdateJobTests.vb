Imports AutoUpdate.Main

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UpdateJobTests
    ''' <summary>
    ''' The check log file. The first test expects a check to make it grow.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "/FenmeVan Media Manager/Logs/Auto Update Log.txt"

    Private Shared Function Rows(ByVal Window As frmUpdates) As String()
        Return Window.lvwUpdates.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).Where(Function(t, n) n <> 1))).ToArray
    End Function

    <Fact>
    Public Sub Check_ListsWhatIsNewer_FromTheBackupMirror_WithBetaEntriesForMembers()
        Using site As New UpdateSite(BetaJoined:=True)
            ' Only the mirror (/updates/) has the listings: the first host answers 404.
            site.Publish("updates/UpdateInfo.txt", "// comment, with, commas", site.Entry("Player", "1.0.0.2", "Player.zip", "Player.txt", True), "too,few,fields",
                         site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"), site.Entry("Orange Skin", "1.5.0.3", "Orange.SKZ", "Orange.SKZ"),
                         site.Entry("Tool", "0.9.0.5", "Tool.zip", "Tool.exe"))
            ' The beta listing starts with its header line, followed by entries.
            site.Publish("updates/BetaUpdateInfo.txt", "BETA FILES LISTING", site.Entry("Notes", "2.0.0.1", "Notes.zip", "Notes.txt"))
            File.WriteAllText(Path.Combine(site.InstallPath, "CLASSIC.VER"), "1.2.0.1")
            ' Newer in a higher part, older in a lower one: the pack 2.0.0.0, the program file 1.0.0.0.
            File.WriteAllText(Path.Combine(site.InstallPath, "ORANGE.VER"), "2.0.0.0")
            ' Tool.exe gets a copy of the AutoUpdate assembly, and its version decides whether
            ' Tool is offered.
            File.Copy(GetType(AutoUpdate.Main).Assembly.Location, Path.Combine(site.InstallPath, "Tool.exe"))
            Dim listed() As String = Nothing
            ' Registered before the check starts. The timer fires on the loop that shows the
            ' window, reads the rows, then cancels so nothing is installed.
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   listed = Rows(f)
                                                   f.btnCancel.PerformClick()
                                               End Sub)
            ' Length before the check, so that growth can be asserted afterwards.
            Dim logLength As Long = If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)

            StartUpdateProcess()

            ' Rows are in listing order. The comment line and the three-field line give no rows,
            ' Orange and Tool are not newer, and the beta entry appears with its [BETA] prefix
            ' because the beta program is joined.
            Assert.Equal({"Player " & site.Id & "|Not Installed|1.0.0.2", "Classic Skin " & site.Id & "|1.2.0.1|1.2.0.3", "[BETA] Notes " & site.Id & "|Not Installed|2.0.0.1"}, listed)
            Assert.False(File.Exists(Path.Combine(site.InstallPath, "Player.txt")))
            Assert.True(New FileInfo(LogFile).Length > logLength)
        End Using
    End Sub

    <Fact>
    Public Sub Check_SaysNoNewUpdates_WhenNothingIsNewer_AndTidiesUp()
        ' Not joined, so the beta listing adds nothing.
        Using site As New UpdateSite(BetaJoined:=False)
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"))
            site.Publish("Updates/BetaUpdateInfo.txt", "BETA FILES LISTING", site.Entry("Notes", "2.0.0.1", "Notes.zip", "Notes.txt"))
            ' The installed version equals the listed one, so nothing is newer.
            File.WriteAllText(Path.Combine(site.InstallPath, "CLASSIC.VER"), "1.2.0.3")
            Dim oldInstance As String = Path.ChangeExtension(Application.ExecutablePath, ".OLD")
            ' An .OLD file beside the executable, which the check is expected to remove.
            File.WriteAllText(oldInstance, "")
            ' The answer must be registered before the check. The returned function later tells
            ' whether that message appeared.
            Dim noUpdates As Func(Of Boolean) = UpdateSite.AnswerMessage("Check for Updates", "OK")

            StartUpdateProcess()

            Assert.True(noUpdates())
            Assert.False(File.Exists(oldInstance))
            ' The check leaves a beta shortcut carrying the /JOINBETA argument.
            Assert.Contains("Arguments=/JOINBETA", File.ReadAllText("/FenmeVan/FenmeVan Media Manager/Join the FenmeVan Media Manager Beta Program.lnk"))
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeNow_Automated_InstallsWithBackup_WritesThePackVersion_AndReportsFailures()
        Using site As New UpdateSite()
            ' Set after the site's constructor, which resets the mode to Manual.
            SelectedUpdateMode = UpdateMode.Automated
            ' Missing.zip is never packaged, so that download fails while Classic Skin succeeds.
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"), site.Entry("Missing", "1.0.0.1", "Missing.zip", "Missing.txt"))
            ' "Classic/" with empty text is a directory entry, and "Classic/skin.txt" is the file
            ' that replaces the old one.
            site.Package("Classic.SKZ", "Classic/", "", "Classic/skin.txt", "new skin")
            Directory.CreateDirectory(Path.Combine(site.InstallPath, "Classic"))
            File.WriteAllText(Path.Combine(site.InstallPath, "Classic", "skin.txt"), "old skin")
            Dim report As String = Nothing, errors As String = Nothing, detailsLink As Boolean = False
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   f.chkBackupfiles.Checked = True
                                                   f.btnUpgrade.PerformClick()
                                                   ' Registered only after the upgrade click returns,
                                                   ' so it reads the report the window then shows and
                                                   ' clicks the button again to finish.
                                                   UpdateSite.WhenOpen(Of frmUpdates)(Sub(done)
                                                                                          report = done.lblUpdateAvailable.Text
                                                                                          errors = done.txtErrors.Text
                                                                                          detailsLink = done.lblMoreInfo.Visible
                                                                                          done.btnUpgrade.PerformClick()
                                                                                      End Sub)
                                               End Sub)
            ' The failure message is answered "No". The test only checks that it was shown.
            Dim askedToStart As Func(Of Boolean) = UpdateSite.AnswerMessage("Upgrade Failed.", "No")

            StartUpdateProcess()

            Assert.True(askedToStart())
            Assert.Equal("Upgraded: 1, Failed: 1", report)
            ' Each error line starts with the entry name and site id.
            Assert.StartsWith("Missing " & site.Id & ": Failed to download source ZIP: Missing.txt", errors)
            Assert.True(detailsLink)
            Assert.Equal("new skin", File.ReadAllText(Path.Combine(site.InstallPath, "Classic", "skin.txt")))
            ' After a successful install, the pack's version file holds the listed version.
            Assert.Equal("1.2.0.3", File.ReadAllText(Path.Combine(site.InstallPath, "CLASSIC.VER")).Trim)
            ' Backups go under the program folder, and the one whose path contains this site's
            ' install folder is picked.
            Dim backup As String = Directory.GetFiles(Path.Combine(Application.StartupPath, "Backup"), "skin.txt", SearchOption.AllDirectories).Single(Function(f) f.Contains(site.InstallTo))
            Assert.Equal("old skin", File.ReadAllText(backup))
        End Using
    End Sub

    <Fact>
    Public Sub HideUpdates_UntickedUpdateIsNotOfferedAgain()
        Using site As New UpdateSite()
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Player", "1.0.0.2", "Player.zip", "Player.txt"))
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   ' Unticks the only update and asks for it to be
                                                   ' hidden, then upgrades with nothing ticked.
                                                   f.lvwUpdates.Items(0).Checked = False
                                                   f.chkSuppression.Checked = True
                                                   f.btnUpgrade.PerformClick()
                                               End Sub)
            StartUpdateProcess()
            ' Clears the in-memory update list so the second check starts as a fresh run would.
            ' Hiding must therefore come from what the first run stored.
            UpdateSite.NewRun()
            Dim offered As Boolean = False
            ' If the window appears at all, this notes it and closes it.
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   offered = True
                                                   f.Close()
                                               End Sub)

            StartUpdateProcess()

            Assert.False(offered)
            Assert.False(File.Exists(Path.Combine(site.InstallPath, "Player.txt")))
        End Using
    End Sub
End Class

Public Class UpdateWindowTests
    Public Sub New()
        ' A test class instance is created per test, so each test starts without timers left by an
        ' earlier one.
        UpdateSite.StopAnswering()
    End Sub

    ''' <summary>
    ''' Marks every file as needing an update and packs the files into the Collection that
    ''' PerformUpdates takes.
    ''' </summary>
    Private Shared Function Offer(ByVal ParamArray Files() As CalraTra.ZIPUtils.UpdateFile) As Collection
        Dim list As New Collection
        For Each f As CalraTra.ZIPUtils.UpdateFile In Files
            f.RequiresUpdate = True
            list.Add(f)
        Next
        Return list
    End Function

    <Fact>
    Public Sub CancelInProgressWindow_StopsTheInstall()
        Using site As New UpdateSite()
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Player", "1.0.0.2", "Player.zip", "Player.txt"))
            site.Package("Player.zip", "Player.txt", "player")
            ' The package download goes to a proxy that never answers, until the user cancels.
            Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            silent.Start()
            Dim header As String = Nothing, report As String = Nothing
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   ' The proxy is switched only once the window is
                                                   ' open. The listing has already come through the
                                                   ' update server, so only the package download hits
                                                   ' the silent listener.
                                                   Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://" & silent.LocalEndpoint.ToString())
                                                   ' Registered before the upgrade click, because that
                                                   ' click runs the download that the progress window's
                                                   ' Cancel must stop.
                                                   UpdateSite.WhenOpen(Of frmUpdateProgress)(Sub(p) p.btnCancel.PerformClick())
                                                   f.btnUpgrade.PerformClick()
                                                   header = f.lblHeader.Text
                                                   report = f.lblUpdateAvailable.Text
                                                   f.btnUpgrade.PerformClick()
                                               End Sub)

            StartUpdateProcess()

            ' The cancelled download has let go of its connection: what it sent ends.
            Using pending As Net.Sockets.TcpClient = silent.AcceptTcpClient()
                ' If the connection were still held open, the read would throw after 5 seconds
                ' instead of hanging.
                pending.ReceiveTimeout = 5000
                ' Read returns 0 once the other side has closed.
                Do While pending.GetStream().Read(New Byte(1023) {}, 0, 1024) > 0
                Loop
            End Using
            silent.Stop()
            Assert.Equal("Upgrade Cancelled!", header)
            Assert.Equal("Successfully upgraded 0 file(s)", report)
            Assert.False(File.Exists(Path.Combine(site.InstallPath, "Player.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub FirstInstall_RequiredComponentCannotBeUnticked()
        ' Only this file is a first-time install component. The other stays optional.
        Dim required As New CalraTra.ZIPUtils.UpdateFile With {.ReleaseName = "Player", .ReleaseVersion = "1.0.0.1", .CurrentVersion = "Not Installed", .IsFirstTimeInstallComponent = True}
        Dim notRequired As New CalraTra.ZIPUtils.UpdateFile With {.ReleaseName = "Skin", .ReleaseVersion = "1.0.0.1", .CurrentVersion = "Not Installed"}
        Dim window As New frmUpdates
        Dim ticks() As Boolean = Nothing
        Dim told As Func(Of Boolean) = Nothing
        UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                               ' Unticking the required item raises this message,
                                               ' and the item is ticked again.
                                               told = UpdateSite.AnswerMessage("Item is a required component", "OK")
                                               f.lvwUpdates.Items(0).Checked = False
                                               f.lvwUpdates.Items(1).Checked = False
                                               ' Runs after both untick attempts and records the
                                               ' final ticks: required on, optional off.
                                               UpdateSite.WhenOpen(Of frmUpdates)(Sub(after)
                                                                                      ticks = after.lvwUpdates.Items.Cast(Of ListViewItem).Select(Function(i) i.Checked).ToArray
                                                                                      after.Close()
                                                                                  End Sub)
                                           End Sub)
        ' Puts the window into first-install mode, which hides Cancel.
        window.InitialiseFirstInstall()

        window.PerformUpdates(2, Offer(required, notRequired))

        Assert.True(told())
        Assert.Equal({True, False}, ticks)
        Assert.False(window.btnCancel.Visible)
    End Sub

    <Fact>
    Public Sub BetaLink_JoinsTheBetaProgram_UnderTheSettingThatIsRead()
        SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", "False")
        ' Resets both the stored setting and the in-memory flag, so the link starts from "not
        ' joined".
        bIncludeBetaFiles = False
        Dim window As New frmUpdates
        ' Calls the link label's protected OnLinkClicked through reflection with its first link,
        ' as a user's click would.
        UpdateSite.WhenOpen(Of frmUpdates)(Sub(f) f.BetaLink.GetType.GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.BetaLink, {New LinkLabelLinkClickedEventArgs(f.BetaLink.Links(0))}))

        Dim status As Integer = window.PerformUpdates(1, Offer(New CalraTra.ZIPUtils.UpdateFile With {.ReleaseName = "Player", .CurrentVersion = "1.0"}))

        Assert.Equal(UpdateStatus.Status_BetaSettingSwitched, CType(status, UpdateStatus))
        ' The stored value is compared upper-cased, then reset on the next line for later tests.
        Assert.Equal("TRUE", GetSetting("FenmeVan Media Manager", "Beta Program", "Joined", "False").ToUpper)
        SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", "False")
    End Sub
End Class
