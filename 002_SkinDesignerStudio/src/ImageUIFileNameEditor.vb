' Lets a property grid edit an image path through a standard Windows file dialog instead of typing
' it. The editor reads two marker attributes from the property being edited.
' SaveImageFileAttribute switches to a save dialog, and ImageFileDialogFilterAttribute replaces
' the built-in image filter. Whatever file the user confirms becomes the new property value, and
' cancelling hands back the old one.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.IO
Public Class ImageUIFilenameEditor
    Inherits UITypeEditor
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle

        ' Returning None when no component instance is being edited means no dialog button is
        ' offered. Modal asks the grid for the ellipsis button that opens EditValue.
        If context Is Nothing OrElse context.Instance Is Nothing Then
            Return UITypeEditorEditStyle.None
        End If
        Return UITypeEditorEditStyle.Modal
    End Function

    <RefreshProperties(RefreshProperties.All)> _
    Public Overloads Overrides Function EditValue( _
    ByVal context As ITypeDescriptorContext, _
    ByVal provider As IServiceProvider, _
    ByVal value As Object) As Object

        ' Without a context, provider or instance there is no property descriptor to read
        ' attributes from, so the base editor's behaviour is used instead.
        If context Is Nothing OrElse provider Is Nothing OrElse context.Instance Is Nothing Then
            Return MyBase.EditValue(provider, value)
        End If


        Dim openFileDialog As FileDialog
        If context.PropertyDescriptor.Attributes(GetType(SaveImageFileAttribute)) Is Nothing Then
            openFileDialog = New OpenFileDialog
        Else
            openFileDialog = New SaveFileDialog
        End If

        openFileDialog.Title = "Select the image to use"

        openFileDialog.FileName = CType(value, String)

        Dim filter As ImageFileDialogFilterAttribute = CType(context.PropertyDescriptor.Attributes(GetType(ImageFileDialogFilterAttribute)), ImageFileDialogFilterAttribute)

        openFileDialog.Filter = "All Image Files|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico;*.emf;*.wmf|Bitmap files|*.bmp|JPG File|*.jpg;*.jpeg"
        ' The attribute's filter replaces the default entirely rather than adding to it, so it
        ' must carry its own description|pattern pairs.
        If Not filter Is Nothing Then openFileDialog.Filter = filter.Filter


        ' On cancel, value is left as passed in, so the property keeps its old path.
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            value = openFileDialog.FileName
        End If

        openFileDialog.Dispose()

        Return value
    End Function

End Class

''' <summary>
''' Placed on a property edited by ImageUIFilenameEditor, its Filter string becomes the dialog's
''' file filter.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class ImageFileDialogFilterAttribute
    Inherits Attribute

    Private _filter As String

    Public ReadOnly Property Filter() As String
        Get
            Return _filter
        End Get
    End Property

    Public Sub New(ByVal filter As String)
        _filter = filter
    End Sub
End Class

''' <summary>
''' Marker with no data: its presence on the property alone makes the image editor show a save
''' dialog instead of an open dialog.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class SaveImageFileAttribute
    Inherits Attribute
End Class
