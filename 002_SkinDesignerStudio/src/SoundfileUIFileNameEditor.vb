' Lets a property grid pick a sound file path through a Windows file dialog, in the same way as
' the image path editor. It reads its own pair of attributes, FileDialogFilterAttribute and
' SaveFileAttribute, so sound properties are configured separately from image ones. The default
' filter offers only WAV files. The chosen file name replaces the value only when the dialog is
' confirmed.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.IO
Public Class SoundfileUIFilenameEditor
    Inherits UITypeEditor
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle

        ' With no instance being edited, no dialog button is offered. Otherwise Modal gives the
        ' ellipsis button that opens EditValue.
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

        ' No property descriptor is available here to read the attributes from, so the base editor
        ' handles the value.
        If context Is Nothing OrElse provider Is Nothing OrElse context.Instance Is Nothing Then
            Return MyBase.EditValue(provider, value)
        End If


        Dim openFileDialog As FileDialog
        ' Only the presence of SaveFileAttribute on the property decides between a save dialog and
        ' an open dialog.
        If context.PropertyDescriptor.Attributes(GetType(SaveFileAttribute)) Is Nothing Then
            openFileDialog = New OpenFileDialog
        Else
            openFileDialog = New SaveFileDialog
        End If

        openFileDialog.Title = "Select sound file"

        openFileDialog.FileName = CType(value, String)

        Dim filter As FileDialogFilterAttribute = CType(context.PropertyDescriptor.Attributes(GetType(FileDialogFilterAttribute)), FileDialogFilterAttribute)

        openFileDialog.Filter = "WAV Sound Files|*.wav"
        ' A filter given by the attribute replaces the WAV-only default rather than adding to it.
        If Not filter Is Nothing Then openFileDialog.Filter = filter.Filter


        ' Cancelling leaves value unchanged, so the property keeps its previous path.
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            value = openFileDialog.FileName
        End If

        openFileDialog.Dispose()

        Return value
    End Function

End Class

''' <summary>
''' Placed on a property edited by SoundfileUIFilenameEditor, its Filter string becomes that
''' dialog's file filter.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class FileDialogFilterAttribute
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
''' Marker with no data: its presence on the property alone makes the sound editor show a save
''' dialog.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class SaveFileAttribute
    Inherits Attribute
End Class
