Imports System.IO.Compression
Imports System.Net
Imports System.Reflection
Imports System.Threading

''' <summary>
''' One test's update site, served by the update server stand-in through the proxy setting, with its install folder
''' under the program folder; and the answers the test gives the program's windows.
''' </summary>
Public Class UpdateSite
    Implements IDisposable

    Public ReadOnly Id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Public ReadOnly Www As String = Path.Combine(Path.GetTempPath(), "www_" & Id)
    Public ReadOnly InstallTo As String = "AutoUpdateTest_" & Id
    Public ReadOnly InstallPath As String = Path.Combine(Application.StartupPath, InstallTo)
    Private m_Server As Sockets.TcpListener

    Public Sub New(Optional ByVal BetaJoined As Boolean = False)
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Directory.CreateDirectory(InstallPath)
        m_Server = UpdateServer.UpdateServer.Start(Www, 0)
        WebRequest.DefaultWebProxy = New WebProxy("http://" & m_Server.LocalEndpoint.ToString())
        NewRun()
        AutoUpdate.Main.SelectedUpdateMode = AutoUpdate.Main.UpdateMode.Manual
        SaveSetting("FenmeVan Media Manager", "Beta Program", "Joined", BetaJoined.ToString)
    End Sub

    ''' <summary>
    ''' The next check starts as a new run of the program does, with no update entries from an earlier one.
    ''' </summary>
    Public Shared Sub NewRun()
        GetType(AutoUpdate.Main).GetField("m_UpdatedFiles", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, New Collection)
    End Sub

    ''' <summary>
    ''' A listing line: name (made unique), version, package, file name, first-time install component.
    ''' </summary>
    Public Function Entry(ByVal Name As String, ByVal Version As String, ByVal Package As String, ByVal FileName As String, Optional ByVal FirstTime As Boolean = False) As String
        Return String.Format("{0} {1},2026-12-01,{2},http://updates.example/Updates/{3},\{4},{5},False,{6}", Name, Id, Version, Package, InstallTo, FileName, FirstTime)
    End Function

    Public Sub Publish(ByVal UrlPath As String, ByVal ParamArray Lines() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Www, UrlPath)))
        File.WriteAllLines(Path.Combine(Www, UrlPath), Lines)
    End Sub

    ''' <summary>
    ''' A zip package on the site, from pairs of entry name and text.
    ''' </summary>
    Public Sub Package(ByVal Name As String, ByVal ParamArray NamesAndTexts() As String)
        Directory.CreateDirectory(Path.Combine(Www, "Updates"))
        Using archive As ZipArchive = ZipFile.Open(Path.Combine(Www, "Updates", Name), ZipArchiveMode.Create)
            For i As Integer = 0 To NamesAndTexts.Length - 1 Step 2
                Using writer As New StreamWriter(archive.CreateEntry(NamesAndTexts(i)).Open())
                    writer.Write(NamesAndTexts(i + 1))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Once a visible form that matches is open on this thread's message loop, acts on it.
    ''' </summary>
    Private Shared ReadOnly m_Answers As New List(Of System.Windows.Forms.Timer)

    Public Shared Sub WhenOpen(ByVal Match As Func(Of Form, Boolean), ByVal Action As Action(Of Form))
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        m_Answers.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso Match(f) Then
                                           timer.Stop()
                                           Action(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    Public Shared Sub WhenOpen(Of T As Form)(ByVal Action As Action(Of T))
        WhenOpen(Function(f) TypeOf f Is T, Sub(f) Action(DirectCast(f, T)))
    End Sub

    ''' <summary>
    ''' Answers the message box with this caption by its button; the function tells whether it was shown.
    ''' </summary>
    Public Shared Function AnswerMessage(ByVal Caption As String, ByVal ButtonText As String) As Func(Of Boolean)
        Dim shown As Boolean = False
        WhenOpen(Function(f) f.Text = Caption, Sub(f)
                                                   shown = True
                                                   f.Controls.OfType(Of Button).First(Function(b) b.Text = ButtonText).PerformClick()
                                               End Sub)
        Return Function() shown
    End Function

    ''' <summary>
    ''' Drops the answers that an earlier test left waiting.
    ''' </summary>
    Public Shared Sub StopAnswering()
        m_Answers.ForEach(Sub(t) t.Dispose())
        m_Answers.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopAnswering()
        m_Server.Stop()
        Directory.Delete(InstallPath, True)
        If Directory.Exists(Path.Combine(Application.StartupPath, "Backup")) Then Directory.Delete(Path.Combine(Application.StartupPath, "Backup"), True)
        Directory.Delete(Www, True)
    End Sub
End Class
