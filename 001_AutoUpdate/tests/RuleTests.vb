Imports System.IO.Compression
Imports CalraTra.ZIPUtils

Public Class RuleTests
    <Fact>
    Public Sub Unzip_BacksUpOnlyReplacedFiles_ReportsEachEntry_AndReturnsErrors()
        ' A fresh folder for each run keeps runs from seeing one another's files.
        Dim root As String = Path.Combine(Path.GetTempPath(), "unzip_" & Guid.NewGuid().ToString("N"))
        Dim zip As String = root & "/pack.zip"
        Directory.CreateDirectory(root & "/app/Skins/Blue")
        File.WriteAllText(root & "/app/Skins/Blue/a.txt", "old a")
        ' The package holds two files. Only a.txt exists in the install folder beforehand, so only
        ' a.txt gets replaced.
        Using archive As ZipArchive = ZipFile.Open(zip, ZipArchiveMode.Create)
            For Each name As String In {"Blue/a.txt", "Blue/b.txt"}
                Using writer As New StreamWriter(archive.CreateEntry(name).Open())
                    writer.Write("new " & name)
                End Using
            Next
        End Using
        Dim reported As New List(Of String)
        Dim unzipper As New UnzipUtils
        ' Records each progress call as "position/count".
        unzipper.Progress = Sub(length, position) reported.Add(position & "/" & length)

        ' The install folder is app/Skins and InstallTo is "Skins", so backups land under
        ' app/Backup/(stamp)/Skins.
        Dim result As String = unzipper.Unzip(root & "/app", zip, root & "/app/Skins", True, New UpdateFile With {.InstallTo = "Skins"}, New Date(2026, 12, 16, 3, 4, 5), Nothing)

        Assert.Equal("", result)
        Assert.Equal("new Blue/b.txt", File.ReadAllText(root & "/app/Skins/Blue/b.txt"))
        Assert.Equal("old a", File.ReadAllText(root & "/app/Backup/2026-12-16 03-04-05/Skins/Blue/a.txt"))
        ' b.txt was new, so it has no backup.
        Assert.False(File.Exists(root & "/app/Backup/2026-12-16 03-04-05/Skins/Blue/b.txt"))
        Assert.Equal({"1/2", "2/2"}, reported)
        ' A missing package comes back as error text, not as an exception.
        Assert.NotEqual("", unzipper.Unzip(root & "/app", root & "/missing.zip", root & "/app", False, New UpdateFile, Now, Nothing))
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub FileCopy_AFailedWrite_IsReported_AndLetsGoOfTheDestination()
        Dim source As String = Path.GetTempFileName()
        ' Writes to /dev/full fail for lack of space, so the 100000-byte copy fails part way
        ' through.
        File.WriteAllBytes(source, New Byte(99999) {})
        Dim copier As New AutoUpdate.FileCopy With {.SourceURL = source, .DestPath = "/dev/full"}

        copier.DownloadFile("")

        Assert.Equal(AutoUpdate.FileCopy.DownLoadStatus.ErrorOccured, copier.Status)
        ' ErrorDescription carries the exception object itself, here an IOException.
        Assert.IsAssignableFrom(Of IOException)(copier.ErrorDescription)
        ' Mono refuses this process a second, exclusive open while the copy still holds the file.
        Using exclusive As New FileStream("/dev/full", FileMode.Open, FileAccess.Write, FileShare.None)
        End Using
        File.Delete(source)
    End Sub

    <Fact>
    Public Sub IniFile_WritesIntoItsSection_AndReadsBackOrTheDefault()
        Dim path As String = IO.Path.GetTempFileName()
        ' The blank line separates the two sections and must survive the writes.
        File.WriteAllLines(path, {"[Player_1.0]", "Suppressed=False", "", "[Skin_2.0]", "Other=1"})
        Dim ini As New IniFile(path)

        ' Passes a Boolean, which is converted to the string "True".
        ini.WriteString("Player_1.0", "Suppressed", True)
        ini.WriteString("Skin_2.0", "Suppressed", "True")
        ' There is no such section, so one is appended at the end of the file.
        ini.WriteString("New_3.0", "Suppressed", "True")

        Assert.Equal({"[Player_1.0]", "Suppressed=True", "", "[Skin_2.0]", "Other=1", "Suppressed=True", "[New_3.0]", "Suppressed=True"}, File.ReadAllLines(path))
        ' Section and key are found regardless of case, by a new instance reading the saved file.
        Assert.Equal("True", New IniFile(path).GetString("skin_2.0", "suppressed", "False"))
        ' A section that does not exist yields the default.
        Assert.Equal("False", ini.GetString("Other_1.0", "Suppressed", "False"))
        File.Delete(path)
    End Sub
End Class
