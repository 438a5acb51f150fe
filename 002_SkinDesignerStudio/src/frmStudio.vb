Imports CalraTra.Skinner

''' <summary>
''' The studio's main window: the MDI parent of the design windows, with the toolbox and the properties window
''' docked at its side. The Edit commands act on the selected design window.
''' </summary>
Public Class frmStudio
    Private m_SelectedWindow As frmSkinnableWindow = Nothing
    Private m_PropertiesWindow As New frmObjectProperties(Me)

    Public ReadOnly Property PropertiesWindow() As frmObjectProperties
        Get
            Return m_PropertiesWindow
        End Get
    End Property

    Public ReadOnly Property SelectedWindow() As frmSkinnableWindow
        Get
            Return m_SelectedWindow
        End Get
    End Property

    Public ReadOnly Property BufferedObject() As SkinComponent
        Get
            Return m_BufferedObject
        End Get
    End Property

    Private Sub frmStudio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddToDock(m_PropertiesWindow)
        Dim toolbox As New frmToolbox(Me)
        toolbox.Show()
    End Sub

    ''' <summary>
    ''' Takes a tool window into the side panel: the properties window below, any other above. A window
    ''' already docked stays as it is (showing it there raises its Shown again).
    ''' </summary>
    Public Sub AddToDock(ByVal ToolWindow As Form)
        If Not ToolWindow.TopLevel Then Exit Sub
        ToolWindow.TopLevel = False
        ToolWindow.Dock = DockStyle.Fill
        If TypeOf ToolWindow Is frmObjectProperties Then
            splitDock.Panel2.Controls.Add(ToolWindow)
        Else
            splitDock.Panel1.Controls.Add(ToolWindow)
        End If
        ToolWindow.Show()
    End Sub

    ''' <summary>
    ''' Opens a .LYT (full skin) or .LYP (popup) layout in a new design window.
    ''' </summary>
    Public Function OpenSkin(ByVal SkinFile As String) As frmSkinnableWindow
        Dim window As New frmSkinnableWindow

        m_SkinName = GetFileNameOnly(SkinFile)
        window.WindowName = SkinFile
        window.InDesignMode = True
        window.SkinFile = SkinFile
        window.Text = m_SkinName & IIf(SkinFile.ToUpper.EndsWith(".LYP"), " Popup", " Main")
        window.MdiParent = Me
        window.Skinning.LoadLayout(window, SkinFile)
        window.Show()
        SetSelectedWindow(window.WindowName)
        Return window
    End Function

    ''' <summary>
    ''' Makes the named design window the one the commands act on, and fills the properties window from it.
    ''' </summary>
    Public Sub SetSelectedWindow(ByVal WindowName As String)
        For Each window As frmSkinnableWindow In MdiChildren
            If window.WindowName = WindowName And Not window Is m_SelectedWindow Then
                m_SelectedWindow = window
                m_SkinName = GetFileNameOnly(window.SkinFile)
                mnuLock.Checked = window.Locked
                mnuSave.Enabled = window.PropertiesChanged
                LoadObjectProperties(window.Skinning, m_PropertiesWindow, window.Text)
            End If
        Next
        EnableCutCopyPaste()
    End Sub

    Public Sub EnableCutCopyPaste()
        Dim bSelection As Boolean = Not m_SelectedWindow Is Nothing AndAlso Not m_SelectedWindow.SelectedObject Is Nothing
        mnuEditCut.Enabled = bSelection AndAlso Not m_SelectedWindow.Locked
        mnuEditCopy.Enabled = bSelection
        mnuEditPaste.Enabled = Not m_BufferedObject Is Nothing
        mnuEditPasteAs.Enabled = Not m_BufferedObject Is Nothing
    End Sub

    Public Sub EnableDelete(ByVal Enable As Boolean)
        mnuEditDelete.Enabled = Enable
    End Sub

    Public Sub EnableSave()
        mnuSave.Enabled = True
        If Not m_SelectedWindow Is Nothing Then m_SelectedWindow.PropertiesChanged = True
    End Sub

    Public Sub CopySelectedObject()
        If Not m_SelectedWindow Is Nothing AndAlso Not m_SelectedWindow.SelectedSkinItem Is Nothing Then
            m_BufferedObject = m_SelectedWindow.SelectedSkinItem.Clone()
        End If
    End Sub

    Public Sub CutSelectedObject()
        CopySelectedObject()
        DeleteSelectedComponent()
    End Sub

    ''' <summary>
    ''' Takes the selected item out of the layout, and its control and selection overlay off the window.
    ''' </summary>
    Public Sub DeleteSelectedComponent()
        If m_SelectedWindow Is Nothing OrElse m_SelectedWindow.SelectedSkinItem Is Nothing Then Exit Sub
        Dim item As SkinComponent = m_SelectedWindow.SelectedSkinItem

        m_SelectedWindow.Skinning.WindowLayout.Remove(item.ObjectKey)
        For Each control As Control In New ArrayList(m_SelectedWindow.Controls)
            If CStr(control.Tag) = item.ObjectKey Then m_SelectedWindow.Controls.Remove(control)
        Next
        m_SelectedWindow.SelectedObject = Nothing
        EnableDelete(False)
        EnableSave()
        LoadObjectProperties(m_SelectedWindow.Skinning, m_PropertiesWindow, m_SelectedWindow.Text)
    End Sub

    ''' <summary>
    ''' Adds a copy of the buffered item under a new unique name and key: into the selected object, at its
    ''' position, or with SameLevel at the copy's own position.
    ''' </summary>
    Public Sub PasteSelectedObject(ByVal SameLevel As Boolean)
        If m_SelectedWindow Is Nothing Or m_BufferedObject Is Nothing Then Exit Sub
        Dim item As SkinComponent = m_BufferedObject.Clone()
        Dim target As SkinComponent = m_SelectedWindow.SelectedSkinItem
        Dim intCopy As Integer = 0

        Do
            intCopy += 1
            item.ObjectName = m_BufferedObject.ObjectName & "_" & intCopy
            item.ObjectKey = item.ObjectName & m_SelectedWindow.Skinning.WindowLayout.Count
        Loop While Not m_SelectedWindow.GetChildControls(m_SelectedWindow, item.ObjectName) Is Nothing Or m_SelectedWindow.Skinning.WindowLayout.Contains(item.ObjectKey)
        If Not SameLevel And Not target Is Nothing Then
            item.Left = target.Left
            item.Top = target.Top
        End If
        m_SelectedWindow.Skinning.AddSkinItem(m_SelectedWindow, item)
        EnableSave()
        LoadObjectProperties(m_SelectedWindow.Skinning, m_PropertiesWindow, m_SelectedWindow.Text)
    End Sub

    Private Sub SaveWindow(ByVal Window As frmSkinnableWindow)
        NormaliseSkinLocation(GetFileNameOnly(Window.SkinFile))
        Window.Skinning.SaveLayout(Window.SkinFile)
        Window.PropertiesChanged = False
        mnuSave.Enabled = False
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Using dialog As New OpenFileDialog
            dialog.InitialDirectory = strSkinDirectory
            dialog.Filter = "Skin layouts (*.LYT, *.LYP)|*.LYT;*.LYP;*.lyt;*.lyp"
            If dialog.ShowDialog() = DialogResult.OK Then OpenSkin(dialog.FileName.Replace("/", "\"))
        End Using
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        If Not m_SelectedWindow Is Nothing Then SaveWindow(m_SelectedWindow)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks to save each design window with unsaved changes; Cancel keeps the studio open.
    ''' </summary>
    Private Sub frmStudio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        For Each window As frmSkinnableWindow In MdiChildren
            If window.PropertiesChanged Then
                Select Case MsgBox("Save the changes to " & window.SkinFile & "?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, "Skin Designer Studio")
                    Case MsgBoxResult.Yes
                        SaveWindow(window)
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                End Select
            End If
        Next
    End Sub

    Private Sub frmStudio_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        If Not ActiveMdiChild Is Nothing Then SetSelectedWindow(CType(ActiveMdiChild, frmSkinnableWindow).WindowName)
    End Sub

    Private Sub mnuEditCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCut.Click
        CutSelectedObject()
        EnableCutCopyPaste()
    End Sub

    Private Sub mnuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCopy.Click
        CopySelectedObject()
        EnableCutCopyPaste()
    End Sub

    Private Sub mnuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditPaste.Click
        PasteSelectedObject(False)
        EnableCutCopyPaste()
    End Sub

    Private Sub mnuEditPasteAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditPasteAs.Click
        PasteSelectedObject(True)
        EnableCutCopyPaste()
    End Sub

    Private Sub mnuEditDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditDelete.Click
        DeleteSelectedComponent()
        EnableCutCopyPaste()
    End Sub

    Private Sub mnuLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLock.Click
        If m_SelectedWindow Is Nothing Then Exit Sub
        m_SelectedWindow.Locked = mnuLock.Checked
        ' Locking drops the selection's overlay and Delete; unlocking gives them back.
        m_SelectedWindow.RedisplaySelector()
    End Sub
End Class
