' Stand-in for the Windows Script Host's shortcut objects (IWshRuntimeLibrary), which these machines lack.
' A shortcut's Save writes its settings, as plain text, into the shortcut file at its path.
Namespace IWshRuntimeLibrary
    Public Class IWshShell_Class
        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut_Class
            Return New IWshShortcut_Class(PathLink)
        End Function
    End Class

    Public Class IWshShortcut_Class
        Private m_FullName As String
        Public TargetPath As String = ""
        Public WorkingDirectory As String = ""
        Public Description As String = ""
        Public IconLocation As String = ""
        Public Arguments As String = ""

        Public Sub New(ByVal PathLink As String)
            m_FullName = PathLink
        End Sub

        Public Sub Save()
            System.IO.File.WriteAllLines(m_FullName, New String() {"TargetPath=" & TargetPath, "Arguments=" & Arguments, "WorkingDirectory=" & WorkingDirectory, "Description=" & Description, "IconLocation=" & IconLocation})
        End Sub
    End Class
End Namespace
