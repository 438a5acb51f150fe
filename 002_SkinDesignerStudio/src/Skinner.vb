Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Namespace Global.CalraTra.Skinner
    ''' <summary>
    ''' The form that skinned windows inherit.
    ''' </summary>
    Public Class SkinnerForm
        Inherits Form
    End Class

    ''' <summary>
    ''' One item of a skin layout. ObjectKey is the layout key: the ObjectName followed by a number.
    ''' </summary>
    Public Class SkinComponent
        Public Property ObjectName As String = ""
        Public Property ObjectKey As String = ""
        ''' <summary>
        ''' The control that shows the item; the window's own item (SkinDimensions0) has none.
        ''' </summary>
        <Browsable(False)> Public Property WindowObject As Control
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property ForeColor As Color
        <Editor(GetType(Global.Skin_Designer_Studio.ImageUIFilenameEditor), GetType(UITypeEditor))> Public Property ImageFile As String = ""
        <Editor(GetType(Global.Skin_Designer_Studio.SoundfileUIFilenameEditor), GetType(UITypeEditor))> Public Property MouseOver_SoundFile As String = ""
        ''' <summary>
        ''' Close, Minimise, LaunchURL, SIZEBOTH, SIZEHEIGHT or SIZEWIDTH.
        ''' </summary>
        Public Property Behaviour As String = ""
        Public Property URL As String = ""
        Public Property HoverBorderInnerColour As Color
        Public Property HoverBorderOuterColour As Color
        ''' <summary>
        ''' Ellipse, or a rectangle for any other value.
        ''' </summary>
        Public Property HoverBorderShape As String = ""

        ''' <summary>
        ''' A copy of the item that no control shows yet.
        ''' </summary>
        Public Function Clone() As SkinComponent
            Dim item As SkinComponent = DirectCast(MemberwiseClone(), SkinComponent)
            item.WindowObject = Nothing
            Return item
        End Function
    End Class

    ''' <summary>
    ''' Loads a layout file into a window, one control per item, and saves it back.
    ''' </summary>
    Public Class Skinner
        Public Enum SkinnerDelegateType
            OnClick_ObjectSelector
        End Enum

        Public Delegate Sub DisplayObjectSelector(ByRef SkinnerInstance As Skinner, ByVal ObjectName As String)

        Private m_DesignMode As Boolean
        Private m_ObjectSelector As DisplayObjectSelector
        Private m_Borders As New Dictionary(Of Control, PaintEventHandler)

        Public WindowLayout As New Collection
        Public IsLoading As Boolean = False

        ''' <summary>
        ''' In design mode a click on a skinned control goes to the registered object selector. Behaviours are
        ''' carried out by no caller here (the design window only announces them), so the second flag changes nothing.
        ''' </summary>
        Public Sub New(ByVal DesignMode As Boolean, ByVal RunBehaviours As Boolean)
            m_DesignMode = DesignMode
        End Sub

        Public Sub SetDelegate(ByVal DelegateType As SkinnerDelegateType, ByVal Handler As Object)
            If DelegateType = SkinnerDelegateType.OnClick_ObjectSelector Then m_ObjectSelector = DirectCast(Handler, DisplayObjectSelector)
        End Sub

        Public Function GetLayoutObject(ByVal ObjectKey As String) As SkinComponent
            If ObjectKey Is Nothing OrElse Not WindowLayout.Contains(ObjectKey) Then Return Nothing
            Return DirectCast(WindowLayout(ObjectKey), SkinComponent)
        End Function

        ''' <summary>
        ''' Reads the layout file (XML, one Component element an item) into the window: the window is sized from
        ''' SkinDimensions0, and every other item gets a control.
        ''' </summary>
        Public Sub LoadLayout(ByVal Window As Form, ByVal LayoutFile As String)
            IsLoading = True
            WindowLayout.Clear()
            Dim navigator As XPathNavigator = New XPathDocument(LayoutFile).CreateNavigator()
            For Each node As XPathNavigator In navigator.Select("/Skin/Component")
                Dim item As New SkinComponent
                For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(item)
                    If p.IsBrowsable And node.GetAttribute(p.Name, "") > "" Then p.SetValue(item, p.Converter.ConvertFromInvariantString(node.GetAttribute(p.Name, "")))
                Next
                If item.ObjectKey.ToUpper = "SKINDIMENSIONS0" Then
                    WindowLayout.Add(item, item.ObjectKey)
                    Window.Size = New Size(item.Width, item.Height)
                Else
                    AddSkinItem(Window, item)
                End If
            Next
            IsLoading = False
        End Sub

        Public Sub SaveLayout(ByVal LayoutFile As String)
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            Using writer As XmlWriter = XmlWriter.Create(LayoutFile, settings)
                writer.WriteStartElement("Skin")
                For Each item As SkinComponent In WindowLayout
                    writer.WriteStartElement("Component")
                    For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(item)
                        If p.IsBrowsable Then writer.WriteAttributeString(p.Name, p.Converter.ConvertToInvariantString(p.GetValue(item)))
                    Next
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
            End Using
        End Sub

        ''' <summary>
        ''' Adds the item to the layout and shows it on the window in a control of its own.
        ''' </summary>
        Public Sub AddSkinItem(ByVal Window As Form, ByVal Item As SkinComponent)
            Dim control As New Label
            control.Name = Item.ObjectName
            control.Tag = Item.ObjectKey
            control.Text = Item.ObjectName
            control.ForeColor = Item.ForeColor
            control.BackgroundImageLayout = ImageLayout.Stretch
            control.SetBounds(Item.Left, Item.Top, Item.Width, Item.Height)
            Item.WindowObject = control
            ApplySkinItemImage(Item, control)
            AddHandler control.Click, AddressOf SkinObject_Click
            WindowLayout.Add(Item, Item.ObjectKey)
            Window.Controls.Add(control)
            control.BringToFront()
        End Sub

        Private Sub SkinObject_Click(ByVal sender As Object, ByVal e As EventArgs)
            If m_DesignMode And Not m_ObjectSelector Is Nothing Then m_ObjectSelector(Me, CType(sender, Control).Name)
        End Sub

        ''' <summary>
        ''' Shows the item's image, a path relative to the program folder, on its control.
        ''' </summary>
        Public Sub ApplySkinItemImage(ByVal Item As SkinComponent, ByVal Target As Control)
            If Item.ImageFile > "" AndAlso File.Exists(Application.StartupPath & "\" & Item.ImageFile) Then
                Using stream As New FileStream(Application.StartupPath & "\" & Item.ImageFile, FileMode.Open, FileAccess.Read)
                    Target.BackgroundImage = New Bitmap(Image.FromStream(stream))
                End Using
            Else
                Target.BackgroundImage = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Plays a WAV file, a path relative to the program folder; a machine without sound plays nothing.
        ''' </summary>
        Public Sub PlaySound(ByVal SoundFile As String)
            Try
                Dim player As New System.Media.SoundPlayer(Application.StartupPath & "\" & SoundFile)
                player.Play()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Draws the hover border, outer line then inner line, on the control until ClearBorder takes it away.
        ''' </summary>
        Public Sub DisplayBorder(ByVal InnerColour As Color, ByVal OuterColour As Color, ByVal Shape As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Target As Control)
            RemoveBorder(Target)
            Dim painter As PaintEventHandler = Sub(sender As Object, e As PaintEventArgs)
                                                   Using outerPen As New Pen(OuterColour), innerPen As New Pen(InnerColour)
                                                       If Shape = "Ellipse" Then
                                                           e.Graphics.DrawEllipse(outerPen, 0, 0, Width - 1, Height - 1)
                                                           e.Graphics.DrawEllipse(innerPen, 1, 1, Width - 3, Height - 3)
                                                       Else
                                                           e.Graphics.DrawRectangle(outerPen, 0, 0, Width - 1, Height - 1)
                                                           e.Graphics.DrawRectangle(innerPen, 1, 1, Width - 3, Height - 3)
                                                       End If
                                                   End Using
                                               End Sub
            m_Borders(Target) = painter
            AddHandler Target.Paint, painter
            Target.Invalidate()
        End Sub

        Public Sub ClearBorder(ByVal Window As Form, ByVal Item As SkinComponent)
            RemoveBorder(Item.WindowObject)
        End Sub

        Private Sub RemoveBorder(ByVal Target As Control)
            If Not Target Is Nothing AndAlso m_Borders.ContainsKey(Target) Then
                RemoveHandler Target.Paint, m_Borders(Target)
                m_Borders.Remove(Target)
                Target.Invalidate()
            End If
        End Sub
    End Class
End Namespace
