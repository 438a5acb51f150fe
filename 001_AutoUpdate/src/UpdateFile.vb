Namespace Global.CalraTra.ZIPUtils
    ''' <summary>
    ''' One entry of the update listing, with what the version check and the upgrade found for it.
    ''' </summary>
    Public Class UpdateFile
        Public Property ReleaseName As String = ""
        Public Property ReleaseDate As Date
        Public Property ReleaseVersion As String = ""
        Public Property DownloadURL As String = ""
        Public Property InstallTo As String = ""
        Public Property FileName As String = ""
        Public Property IsUpgradePack As Boolean
        Public Property IsBetaFile As Boolean
        Public Property IsComRegistered As Boolean
        Public Property IsFirstTimeInstallComponent As Boolean
        Public Property RequiresUpdate As Boolean
        Public Property CurrentVersion As String = ""
        Public Property UpgradedOK As Boolean
        Public Property UpgradeError As String = ""
    End Class
End Namespace
