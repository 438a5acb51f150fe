Imports System.Reflection
Imports Skin_Designer_Studio

''' <summary>
''' A shown studio, with a copy of the sample skin under the program's Skins folder named for one test; and the
''' user's mouse, keys and answers, given through the controls' own event methods.
''' </summary>
Public Class DesignSession
    Implements IDisposable

    ''' <summary>
    ''' The random eight-digit suffix gives every session its own skin name, folder and layout
    ''' files, so tests never share files and Dispose deletes only what this session made.
    ''' </summary>
    Public ReadOnly SkinName As String = "StudioTest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Public ReadOnly SkinFolder As String = Application.StartupPath & "\Skins\" & SkinName
    ''' <summary>
    ''' The studio is built while the fields are set, before the constructor copies any file; it is
    ''' shown only once the skin files exist.
    ''' </summary>
    Public ReadOnly Studio As New frmStudio
    Private m_Answers As New List(Of Timer)

    Public Sub New()
        Dim sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins")
        Directory.CreateDirectory(SkinFolder)
        File.Copy(Path.Combine(sample, "Sample", "play.png"), SkinFolder & "\play.png")
        For Each extension As String In {".LYT", ".LYP"}
            ' Each sample layout is copied under the session's name, with its paths into the
            ' Sample folder rewritten to this session's folder, so images it loads come from the
            ' play.png copied just above.
            File.WriteAllText(SkinFolder & extension, File.ReadAllText(Path.Combine(sample, "Sample" & extension)).Replace("Skins\Sample\", "Skins\" & SkinName & "\"))
        Next
        Studio.Show()
    End Sub

    Public Function Open(Optional ByVal Extension As String = ".LYT") As frmSkinnableWindow
        Return Studio.OpenSkin(SkinFolder & Extension)
    End Function

    Public Shared Sub Raise(ByVal Target As Object, ByVal EventMethod As String, ByVal e As EventArgs)
        ' The protected On method is looked up by name with a parameter of exactly e's run-time
        ' type, so a MouseEventArgs or KeyEventArgs picks the matching overload; invoking it runs
        ' the control's handlers as a real event would, and a name that matches nothing makes
        ' Invoke fail on Nothing.
        Target.GetType.GetMethod(EventMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(Target, {e})
    End Sub

    Public Shared Sub Mouse(ByVal Target As Control, ByVal EventMethod As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.None)
        ' One click and no wheel movement; X and Y are in Target's own coordinates.
        Raise(Target, EventMethod, New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    Public Shared Function Overlay(ByVal Window As Form) As Label
        ' The selection overlay is told apart from other labels by its text; Nothing means no
        ' component is shown as selected.
        Return Window.Controls.OfType(Of Label).FirstOrDefault(Function(l) l.Text = " - X - ")
    End Function

    Public Shared Function Properties(ByVal Studio As frmStudio) As CalraTra.Skinner.SkinComponent
        Return Studio.PropertiesWindow.pgProperties.SelectedObject
    End Function

    ''' <summary>
    ''' Answers each message box by its button while the test runs; the function counts the answers.
    ''' </summary>
    Public Function AnswerMessages(ByVal ButtonText As String) As Func(Of Integer)
        ' The count lives in the closure, so the returned function always reads the current total
        ' rather than the value at return.
        Dim count As Integer = 0
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso f.GetType.Name.Contains("MessageBox") Then
                                           count += 1
                                           ' Only one box is answered per tick; a box with no
                                           ' button of that text makes First throw inside the
                                           ' tick.
                                           f.Controls.OfType(Of Button).First(Function(b) b.Text = ButtonText).PerformClick()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        m_Answers.Add(timer)
        timer.Start()
        Return Function() count
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The answering timers go first, so none clicks a box while the studio is being closed.
        m_Answers.ForEach(Sub(t) t.Dispose())
        For Each window As frmSkinnableWindow In Studio.MdiChildren
            ' With no window marked as changed, the studio's closing asks nothing and Close does
            ' not wait on a message box.
            window.PropertiesChanged = False
        Next
        Studio.Close()
        Studio.Dispose()
        ' The folder holds the copied image and anything the helpers filed for this skin; the two
        ' layout files sit beside it and are removed separately.
        Directory.Delete(SkinFolder, True)
        File.Delete(SkinFolder & ".LYT")
        File.Delete(SkinFolder & ".LYP")
    End Sub
End Class
