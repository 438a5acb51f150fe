Imports AutoUpdate.Main

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UpdateJobTests
    Private Shared ReadOnly LogFile As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "/FenmeVan Media Manager/Logs/Auto Update Log.txt"

    Private Shared Function Rows(ByVal Window As frmUpdates) As String()
        Return Window.lvwUpdates.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).Where(Function(t, n) n <> 1))).ToArray
    End Function

    <Fact>
    Public Sub Check_ListsWhatIsNewer_FromTheBackupMirror_WithBetaEntriesForMembers()
        Using site As New UpdateSite(BetaJoined:=True)
            ' Only the mirror (/updates/) has the listings: the first host answers 404.
            site.Publish("updates/UpdateInfo.txt", "// comment, with, commas", site.Entry("Player", "1.0.0.2", "Player.zip", "Player.txt", True), "too,few,fields",
                         site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"))
            site.Publish("updates/BetaUpdateInfo.txt", "BETA FILES LISTING", site.Entry("Notes", "2.0.0.1", "Notes.zip", "Notes.txt"))
            File.WriteAllText(Path.Combine(site.InstallPath, "CLASSIC.VER"), "1.2.0.1")
            Dim listed() As String = Nothing
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   listed = Rows(f)
                                                   f.btnCancel.PerformClick()
                                               End Sub)
            Dim logLength As Long = If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)

            StartUpdateProcess()

            Assert.Equal({"Player " & site.Id & "|Not Installed|1.0.0.2", "Classic Skin " & site.Id & "|1.2.0.1|1.2.0.3", "[BETA] Notes " & site.Id & "|Not Installed|2.0.0.1"}, listed)
            Assert.False(File.Exists(Path.Combine(site.InstallPath, "Player.txt")))
            Assert.True(New FileInfo(LogFile).Length > logLength)
        End Using
    End Sub

    <Fact>
    Public Sub Check_SaysNoNewUpdates_WhenNothingIsNewer_AndTidiesUp()
        Using site As New UpdateSite(BetaJoined:=False)
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"))
            site.Publish("Updates/BetaUpdateInfo.txt", "BETA FILES LISTING", site.Entry("Notes", "2.0.0.1", "Notes.zip", "Notes.txt"))
            File.WriteAllText(Path.Combine(site.InstallPath, "CLASSIC.VER"), "1.2.0.3")
            Dim oldInstance As String = Path.ChangeExtension(Application.ExecutablePath, ".OLD")
            File.WriteAllText(oldInstance, "")
            Dim noUpdates As Func(Of Boolean) = UpdateSite.AnswerMessage("Check for Updates", "OK")

            StartUpdateProcess()

            Assert.True(noUpdates())
            Assert.False(File.Exists(oldInstance))
            Assert.Contains("Arguments=/JOINBETA", File.ReadAllText("/FenmeVan/FenmeVan Media Manager/Join the FenmeVan Media Manager Beta Program.lnk"))
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeNow_Automated_InstallsWithBackup_WritesThePackVersion_AndReportsFailures()
        Using site As New UpdateSite()
            SelectedUpdateMode = UpdateMode.Automated
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Classic Skin", "1.2.0.3", "Classic.SKZ", "Classic.SKZ"), site.Entry("Missing", "1.0.0.1", "Missing.zip", "Missing.txt"))
            site.Package("Classic.SKZ", "Classic/", "", "Classic/skin.txt", "new skin")
            Directory.CreateDirectory(Path.Combine(site.InstallPath, "Classic"))
            File.WriteAllText(Path.Combine(site.InstallPath, "Classic", "skin.txt"), "old skin")
            Dim report As String = Nothing, errors As String = Nothing
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   f.chkBackupfiles.Checked = True
                                                   f.btnUpgrade.PerformClick()
                                                   UpdateSite.WhenOpen(Of frmUpdates)(Sub(done)
                                                                                          report = done.lblUpdateAvailable.Text
                                                                                          errors = done.txtErrors.Text
                                                                                          done.btnUpgrade.PerformClick()
                                                                                      End Sub)
                                               End Sub)
            Dim askedToStart As Func(Of Boolean) = UpdateSite.AnswerMessage("Upgrade Failed.", "No")

            StartUpdateProcess()

            Assert.True(askedToStart())
            Assert.Equal("Upgraded: 1, Failed: 1", report)
            Assert.StartsWith("Missing " & site.Id & ": ", errors)
            Assert.Equal("new skin", File.ReadAllText(Path.Combine(site.InstallPath, "Classic", "skin.txt")))
            Assert.Equal("1.2.0.3", File.ReadAllText(Path.Combine(site.InstallPath, "CLASSIC.VER")).Trim)
            Dim backup As String = Directory.GetFiles(Path.Combine(Application.StartupPath, "Backup"), "skin.txt", SearchOption.AllDirectories).Single(Function(f) f.Contains(site.InstallTo))
            Assert.Equal("old skin", File.ReadAllText(backup))
        End Using
    End Sub

    <Fact>
    Public Sub HideUpdates_UntickedUpdateIsNotOfferedAgain()
        Using site As New UpdateSite()
            site.Publish("Updates/UpdateInfo.txt", site.Entry("Player", "1.0.0.2", "Player.zip", "Player.txt"))
            UpdateSite.WhenOpen(Of frmUpdates)(Sub(f)
                                                   f.lvwUpdates.Items(0).Checked = False
                                                   f.chkSuppression.Checked = True
                                                   f.btnUpgrade.PerformClick()
                                               End Sub)
            StartUpdateProcess()
            GetType(AutoUpdate.Main).GetField("m_UpdatedFiles", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New Collection)
            Dim offered As Boolean = False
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
