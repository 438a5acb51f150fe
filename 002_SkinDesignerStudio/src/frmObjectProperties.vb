Imports CalraTra.Skinner

''' <summary>
''' Lists the selected design window's components by name and edits the chosen one in a property grid.
''' </summary>
Public Class frmObjectProperties
    Private _StudioForm As frmStudio

    Public Sub New(ByRef MyOwner As frmStudio)
        _StudioForm = MyOwner

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub AddComponent(ByVal Name As String, ByVal Item As SkinComponent)
        cmbObjectList.Items.Add(New KeyValuePair(Of String, SkinComponent)(Name, Item))
    End Sub

    ''' <summary>
    ''' Shows the item with this layout key in the grid and, with SelectInList, selects it in the list.
    ''' </summary>
    Public Sub DisplayProperties(ByVal ObjectKey As String, ByVal SelectInList As Boolean)
        For Each entry As KeyValuePair(Of String, SkinComponent) In cmbObjectList.Items
            If String.Compare(entry.Value.ObjectKey, ObjectKey, True) = 0 Then
                If pgProperties.SelectedObject Is entry.Value Then pgProperties.Refresh() Else pgProperties.SelectedObject = entry.Value
                If SelectInList Then cmbObjectList.SelectedItem = entry
            End If
        Next
    End Sub

    Private Sub cmbObjectList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbObjectList.SelectedIndexChanged
        If Not cmbObjectList.SelectedItem Is Nothing Then pgProperties.SelectedObject = cmbObjectList.SelectedItem.Value
    End Sub

    ''' <summary>
    ''' Applies an edited value to the item's control (or, for SkinDimensions0, to the window); a picked image
    ''' or sound is first copied to where the skin keeps it.
    ''' </summary>
    Private Sub pgProperties_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles pgProperties.PropertyValueChanged
        Dim item As SkinComponent = pgProperties.SelectedObject
        Dim window As frmSkinnableWindow = _StudioForm.SelectedWindow

        If e.ChangedItem.PropertyDescriptor.Name = "ImageFile" And item.ImageFile > "" Then item.ImageFile = NormaliseImageLocation(item.ImageFile.Replace("/", "\"))
        If e.ChangedItem.PropertyDescriptor.Name = "MouseOver_SoundFile" And item.MouseOver_SoundFile > "" Then item.MouseOver_SoundFile = NormaliseSoundLocation(item.MouseOver_SoundFile.Replace("/", "\"))
        If item.WindowObject Is Nothing Then
            window.Size = New Size(item.Width, item.Height)
        Else
            item.WindowObject.SetBounds(item.Left, item.Top, item.Width, item.Height)
            item.WindowObject.ForeColor = item.ForeColor
            window.Skinning.ApplySkinItemImage(item, item.WindowObject)
            ' The selected component's overlay follows it to its new bounds.
            If item Is window.SelectedSkinItem Then window.RedisplaySelector()
        End If
        pgProperties.Refresh()
        _StudioForm.EnableSave()
    End Sub
End Class
