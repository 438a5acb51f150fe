Imports System.IO
Imports System.IO.Compression

Namespace Global.CalraTra.ZIPUtils
    ''' <summary>
    ''' The program's own unzip support: extracts a downloaded package into its install folder.
    ''' </summary>
    Public Class UnzipUtils
        ''' <summary>
        ''' Receives the archive's entry count and the 1-based number of the entry just handled.
        ''' </summary>
        Public Delegate Sub ProgressCallBack(ByVal ZipFileLength As Integer, ByVal ZipFilePosition As Integer)
        Public Progress As ProgressCallBack

        Public Function EnsureFilePathExists(ByVal FullPathAndFileName As String) As Boolean
            ' Unzip calls this for every target and backup path before anything is written there.
            Return Global.AutoUpdate.Main.EnsureFilePathExists(FullPathAndFileName)
        End Function

        ''' <summary>
        ''' Extracts every entry of ZipFile into InstallPath. With BackupFiles set, each file that is replaced is
        ''' first copied under AppPath\Backup\(TimeStamp)\(install folder). Returns "" or the error text.
        ''' </summary>
        Public Function Unzip(ByVal AppPath As String, ByVal ZipFile As String, ByVal InstallPath As String, ByVal BackupFiles As Boolean, ByVal UpgradeFile As UpdateFile, ByVal TimeStamp As Date, ByVal ProgressForm As Object) As String
            Dim strEntryPath As String
            Dim strTarget As String
            Dim strBackup As String
            Dim intPosition As Integer = 0

            ' Adds a trailing backslash so the entry path can be joined by plain concatenation.
            If Not InstallPath.EndsWith("\") Then InstallPath &= "\"
            Try
                Using archive As ZipArchive = Compression.ZipFile.OpenRead(ZipFile)
                    For Each entry As ZipArchiveEntry In archive.Entries
                        intPosition += 1
                        ' Zip entry names use "/", and these are turned into "\" before being
                        ' joined to the install folder.
                        strEntryPath = entry.FullName.Replace("/", "\")
                        strTarget = InstallPath & strEntryPath
                        EnsureFilePathExists(strTarget)
                        ' Directory entries have an empty Name, so nothing is extracted for them,
                        ' but they still count towards progress.
                        If entry.Name > "" Then
                            ' Only files that already exist are copied, so a file the package adds
                            ' leaves nothing in the backup folder.
                            If BackupFiles And File.Exists(strTarget) Then
                                ' With InstallTo "\Skins\" and entry "Blue\a.txt", this gives
                                ' AppPath\Backup\(stamp)\Skins\Blue\a.txt. Every entry of one call
                                ' shares the stamp folder, which uses hyphens in place of time
                                ' separators.
                                strBackup = AppPath & "\Backup\" & Format(TimeStamp, "yyyy-MM-dd HH-mm-ss") & "\" & UpgradeFile.InstallTo.Trim("\"c) & "\" & strEntryPath
                                EnsureFilePathExists(strBackup)
                                File.Copy(strTarget, strBackup, True)
                            End If
                            ' Overwrites the target, whose old contents were copied above when
                            ' backups are on.
                            entry.ExtractToFile(strTarget, True)
                        End If
                        ' Reported after every entry, so the last call has position equal to
                        ' count, for example 2/2.
                        If Not Progress Is Nothing Then Progress(archive.Entries.Count, intPosition)
                    Next
                End Using
            Catch ex As Exception
                ' The first failing entry stops the loop, and entries already extracted stay in
                ' place. The error is returned as text instead of thrown.
                Return ex.Message
            End Try
            ' An empty string means every entry was handled.
            Return ""
        End Function
    End Class
End Namespace
