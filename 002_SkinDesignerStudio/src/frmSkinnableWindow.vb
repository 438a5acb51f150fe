' Hosts one skin's layout as an editable design window inside the studio, letting the user select,
' drag and resize skin components. A click on a skinned component reaches DisplaySelector through
' the delegate handed to the Skinner in Load. DisplaySelector finds the control by name with
' GetChildControls, asks the parent frmStudio to show its properties, and lays a Label overlay
' over it. Mouse handlers on that overlay move or resize it and copy its bounds into both the
' component's WindowObject and its SkinComponent record, then enable save. Most handlers cast
' ParentForm to frmStudio, so the window is expected to be an MDI child of that form.
Option Explicit On 

Imports CalraTra.Skinner
Imports System.Drawing
Imports System.Xml.XPath
Imports System.IO
Imports System.ComponentModel
Imports Cytera.DMS
Imports System.Reflection
Imports System.Resources
Public Class frmSkinnableWindow
    Inherits SkinnerForm
    Private m_WindowName As String = ""
    Private m_Skinner As Skinner = New Skinner(True, False)
    Private m_DesignMode As Boolean = False
    Private m_PropertiesChanged As Boolean = False
    Private m_SkinFile As String = ""
    Private m_SelectedObject As Object = Nothing
    ''' <summary>
    ''' Wraps DisplaySelector. Load registers it with the Skinner as the OnClick_ObjectSelector
    ''' callback, so component clicks inside the skin call back into this window.
    ''' </summary>
    Private m_DisplaySelector As Skinner.DisplayObjectSelector = New Skinner.DisplayObjectSelector(AddressOf DisplaySelector)
    ''' <summary>
    ''' The overlay drawn over the selected control, or Nothing when none is shown. DisplaySelector
    ''' creates it, and RemoveSelectorObject or ClearSelection removes and disposes it.
    ''' </summary>
    Private m_SelectorObject As Label
    Private m_Loaded As Boolean = False
    ''' <summary>
    ''' When True, DisplaySelector still selects and shows properties but draws no overlay and
    ''' disables Delete.
    ''' </summary>
    Private m_Locked As Boolean = False
    ''' <summary>
    ''' Starts True, so size changes raised before Load finishes are not stored as the skin size.
    ''' </summary>
    Private m_FormLoading As Boolean = True
    Private newPoint As New Drawing.Point
    Private clickOffsetX As Integer
    Private clickOffsetY As Integer
    ''' <summary>
    ''' Set on MouseDown from the resize cursor that MouseMove chose. While either flag is set,
    ''' MouseMove keeps the cursor as it is and resizes instead.
    ''' </summary>
    Private MouseDownforWidth As Boolean = False
    Private MouseDownforHeight As Boolean = False
    ''' <summary>
    ''' Smallest width and height, in pixels, that a resize may give the overlay.
    ''' </summary>
    Const minLength As Integer = 1
    Const minHeight As Integer = 1
    ''' <summary>
    ''' A pointer within this many pixels of the overlay's right or bottom edge picks a resize
    ''' cursor instead of the move cursor.
    ''' </summary>
    Const testmargin As Integer = 3
    ''' <summary>
    ''' Holds the negated grab point inside the overlay, which is added to the pointer so the
    ''' overlay keeps its grab offset while dragged. A grab at (10,5) stores (-10,-5), and a pointer
    ''' at client (110,65) then places the overlay at (100,60).
    ''' </summary>
    Private MouseX As Integer = 1
    Private MouseY As Integer = 1
    Private Dragging As Boolean = False
    ''' <summary>
    ''' Lets MouseMove act only between a MouseDown and a MouseUp on the overlay.
    ''' </summary>
    Private SelectorMousePressed As Boolean = False

    Public Shadows Property FormBorderStyle() As FormBorderStyle
        Get
            Return MyBase.FormBorderStyle
        End Get
        Set(ByVal value As FormBorderStyle)
            MyBase.FormBorderStyle = value
        End Set
    End Property
    Public Property WindowName() As String
        Get
            Return m_WindowName
        End Get
        Set(ByVal Value As String)
            m_WindowName = Value
        End Set
    End Property
    Public Property InDesignMode() As Boolean
        Get
            Return m_DesignMode
        End Get
        Set(ByVal Value As Boolean)
            m_DesignMode = Value
        End Set
    End Property
    Public Property Skinning() As Skinner
        Get
            Return m_Skinner
        End Get
        Set(ByVal Value As Skinner)
            m_Skinner = Value
        End Set
    End Property
    ''' <summary>
    ''' Outside design mode any assigned value is stored as False, and turning design mode on later
    ''' does not restore it.
    ''' </summary>
    Public Property PropertiesChanged() As Boolean
        Get
            Return m_PropertiesChanged
        End Get
        Set(ByVal Value As Boolean)
            If m_DesignMode Then
                m_PropertiesChanged = Value
            Else
                ' If a skinnable window is not in design mode
                ' we can prevent prompting of save for changes 
                ' when form closing.
                m_PropertiesChanged = False
            End If
        End Set
    End Property
    Public Property SkinFile() As String
        Get
            Return m_SkinFile
        End Get
        Set(ByVal Value As String)
            m_SkinFile = Value
        End Set
    End Property
    Public Property SelectedObject() As Object
        Get
            Return m_SelectedObject
        End Get
        Set(ByVal Value As Object)
            m_SelectedObject = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the selected control's Tag as the layout key, since DisplaySelector and the overlay
    ''' carry the component key in Tag.
    ''' </summary>
    Public ReadOnly Property SelectedSkinItem() As SkinComponent
        Get
            If Not m_SelectedObject Is Nothing Then
                Return m_Skinner.GetLayoutObject(CStr(m_SelectedObject.Tag))
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Searches depth-first and returns the first item, in collection order, whose name matches
    ''' ignoring case. For example, "btnclose" matches "btnClose". It descends only into ToolStrip
    ''' items and drop-down button items, not into container controls on the form. It returns
    ''' Nothing when no item matches, or when sourceObject is not a Form, ToolStrip or
    ''' ToolStripDropDownButton.
    ''' </summary>
    Public Function GetChildControls(ByVal sourceObject As Object, ByVal targetName As String) As Object
        ' Function that allows controls to be searched through reflection.
        ' targetName can either be just the control name (object.Name) or,
        ' objectname.property name. If the object name is specified, then
        ' just the object is returned.

        Dim controlCollection As Object = Nothing
        Dim foundItem As Object = Nothing
        If TypeOf sourceObject Is Form Then
            ' Does form have controls ? 
            controlCollection = sourceObject.Controls
        ElseIf TypeOf sourceObject Is ToolStripDropDownButton Then
            Dim button As ToolStripDropDownButton = CType(sourceObject, ToolStripDropDownButton)
            ' Drop-down items are searched when the button has any.
            If button.HasDropDownItems Then
                controlCollection = button.DropDownItems
            End If
        ElseIf TypeOf sourceObject Is ToolStrip Then
            controlCollection = sourceObject.Items
        End If

        ' Does the specified form/control/tool strip item have any children ?
        If Not controlCollection Is Nothing Then
            Dim collectionItem As Object = ""
            For Each collectionItem In CType(controlCollection, System.Collections.IEnumerable)
                Dim itemName As String = collectionItem.name.ToString
                ' Does the item name match the target name ?
                If itemName.ToUpper = targetName.ToUpper Then
                    foundItem = collectionItem
                    Exit For
                End If

                ' Item name did not match, has the item got its own children ?
                If (TypeOf collectionItem Is ToolStripDropDownButton) _
                    Or TypeOf collectionItem Is ToolStrip Then
                    ' A failed recursive search resets foundItem to Nothing and the loop continues
                    ' with the next sibling, so only a real match ends the search.
                    foundItem = GetChildControls(collectionItem, targetName)
                    If Not foundItem Is Nothing Then Exit For
                End If
            Next
        End If
        Return foundItem
    End Function
    ''' <summary>
    ''' Called by the Skinner with the clicked object's name, and directly by Click and
    ''' RedisplaySelector. It resolves the control, refreshes the studio's edit commands and
    ''' properties, discards any old overlay, then builds a new one only when unlocked and a control
    ''' was found.
    ''' </summary>
    Friend Sub DisplaySelector(ByRef SkinnerInstance As Skinner, ByVal ObjectName As String)
        m_SelectedObject = GetChildControls(Me, ObjectName)
        Dim frmTarget As frmStudio = CType(Me.ParentForm, frmStudio)
        frmTarget.EnableCutCopyPaste()
        If Not m_SelectedObject Is Nothing Then
            frmTarget.PropertiesWindow.DisplayProperties(CStr(m_SelectedObject.Tag), True)
            frmTarget.SetSelectedWindow(m_WindowName)
            frmTarget.EnableDelete(Not m_Locked)
        Else
            frmTarget.EnableDelete(False)
        End If

        RemoveSelectorObject()

        If Not m_Locked And Not m_SelectedObject Is Nothing Then
            ' Controls expose Top and Left, but ToolStrip items do not, so their position comes
            ' from Bounds instead. Width and Height are read late-bound in both cases.
            Dim piP As PropertyInfo = m_SelectedObject.GetType.GetProperty("Top")
            m_SelectorObject = New Label
            m_SelectorObject.ContextMenuStrip = Me.ComponentContextMenu
            ' The overlay background is the inverse of the control's BackColor, and its text uses
            ' the original BackColor, so " - X - " shows in the component's own colour on a
            ' contrasting fill.
            m_SelectorObject.BackColor = InvertColor(m_SelectedObject.BackColor)
            If Not piP Is Nothing Then
                m_SelectorObject.Top = m_SelectedObject.Top
                m_SelectorObject.Left = m_SelectedObject.Left
            Else
                ' Check if object has a Bounds property
                Dim piR As PropertyInfo = m_SelectedObject.GetType.GetProperty("Bounds")
                If Not piR Is Nothing Then
                    Dim r As Rectangle = DirectCast(piR.GetValue(m_SelectedObject, Nothing), Rectangle)
                    m_SelectorObject.Top = r.Top
                    m_SelectorObject.Left = r.Left
                End If
            End If
            m_SelectorObject.Width = m_SelectedObject.Width
            m_SelectorObject.Height = m_SelectedObject.Height

            m_SelectorObject.AutoSize = False
            m_SelectorObject.Show()

            m_SelectorObject.Text = " - X - "
            m_SelectorObject.TextAlign = ContentAlignment.MiddleCenter
            m_SelectorObject.ForeColor = m_SelectedObject.BackColor
            m_SelectorObject.Tag = m_SelectedObject.Tag

            ' m_SelectorObject is assigned before this Add. That order lets the ControlAdded
            ' handler recognise the overlay and skip wiring hover handlers onto it.
            Me.Controls.Add(m_SelectorObject)
            ' Puts the overlay above the selected control so the overlay receives the mouse
            ' events.
            m_SelectorObject.BringToFront()
            ' A new Label gets these handlers on every selection. The previous Label has already
            ' been disposed by RemoveSelectorObject above.
            AddHandler m_SelectorObject.MouseMove, AddressOf SelectorObject_MouseMove
            AddHandler m_SelectorObject.MouseDown, AddressOf SelectorObject_MouseDown
            AddHandler m_SelectorObject.MouseUp, AddressOf SelectorObject_MouseUp
            AddHandler m_SelectorObject.MouseEnter, AddressOf SelectorObject_MouseEnter
            AddHandler m_SelectorObject.MouseLeave, AddressOf SelectorObject_MouseLeave

        End If


    End Sub
    ''' <summary>
    ''' Shows the selection again as the lock allows: its overlay at its control's bounds, and Delete.
    ''' </summary>
    Friend Sub RedisplaySelector()
        ' Passes Name rather than Tag because GetChildControls matches on control names.
        If Not m_SelectedObject Is Nothing Then DisplaySelector(m_Skinner, m_SelectedObject.Name)
    End Sub
    ''' <summary>
    ''' Removes the overlay from Controls before disposing it, and leaves m_SelectedObject
    ''' unchanged. Callers clear the selection themselves where needed.
    ''' </summary>
    Private Sub RemoveSelectorObject()
        If Not m_SelectorObject Is Nothing Then
            Me.Controls.Remove(m_SelectorObject)
            m_SelectorObject.Dispose()
            m_SelectorObject = Nothing
        End If
    End Sub
    ''' <summary>
    ''' A click on the bare window selects the window's own dimensions entry. If no child control is
    ''' named SkinDimensions0, DisplaySelector finds nothing, draws no overlay and disables Delete,
    ''' so the properties for that entry are shown directly afterwards.
    ''' </summary>
    Private Sub frmSkinnableWindow_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.Click
        ClearSelection()
        Dim frmTarget As frmStudio = CType(Me.ParentForm, frmStudio)
        frmTarget.SetSelectedWindow(m_WindowName)
        DisplaySelector(m_Skinner, "SkinDimensions0")
        frmTarget.PropertiesWindow.DisplayProperties("SkinDimensions0", True)
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Removes and disposes the overlay without touching m_SelectedObject.
    ''' </summary>
    Private Sub ClearSelection()
        If Not m_SelectorObject Is Nothing Then
            Me.Controls.Remove(m_SelectorObject)
            m_SelectorObject.Dispose()
            m_SelectorObject = Nothing
        End If
    End Sub
    Private Sub frmSkinnableWindow_FormClosing(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes requested by the user, or with no stated reason, are cancelled unless bFormReset
        ' is True. Other close reasons go ahead.
        If (e.CloseReason = CloseReason.None Or e.CloseReason = CloseReason.UserClosing) And Not bFormReset Then
            ' Form close issued from double clicking on the left icon on the form (which will pop-up a close dialog located at top of form)
            ' In practice when not treated, this form leaves a ghost on screen after terminating the application. It is not possible to 
            ' remove this ghost except if the form is redrawn as on line below.
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Any focus on this window makes it the studio's selected window.
    ''' </summary>
    Private Sub frmSkinnableWindow_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.GotFocus
        Dim frmTarget As frmStudio = CType(Me.ParentForm, frmStudio)
        frmTarget.SetSelectedWindow(m_WindowName)
    End Sub
    Private Sub frmSkinnableWindow_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        Me.KeyDown
        ' Escape clears both the overlay and the selection, but only when an overlay exists. A
        ' selection made while locked has no overlay and stays selected.
        If e.KeyCode = Keys.Escape Then
            If Not m_SelectorObject Is Nothing Then
                RemoveSelectorObject()
                m_SelectedObject = Nothing
            End If
        End If
    End Sub
    Private Sub frmSkinnableWindow_Load(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.Load
        ' Once the form has loaded, register the custom selector display function
        m_FormLoading = True
        ' From this point component clicks reach DisplaySelector, and resizes are stored, because
        ' m_FormLoading turns False.
        m_Skinner.SetDelegate(Skinner.SkinnerDelegateType.OnClick_ObjectSelector, m_DisplaySelector)
        m_FormLoading = False
    End Sub
    ''' <summary>
    ''' Subtracts each channel from 255 and forces alpha to 255, so a transparent colour still gives
    ''' an opaque overlay. For example, (0,128,255) becomes (255,127,0). A byte channel keeps the
    ''' result within 0 to 255.
    ''' </summary>
    Private Function InvertColor(ByVal SelectedColor As Color) As Color
        Dim newRed, NewBlue, NewGreen As Byte
        newRed = CByte(255 - SelectedColor.R)
        NewGreen = CByte(255 - SelectedColor.G)
        NewBlue = CByte(255 - SelectedColor.B)
        Return Color.FromArgb(255, newRed, NewGreen, NewBlue)
    End Function
    Private Sub SelectorObject_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Workaround for double mouse click situation
        clickOffsetX = MousePosition.X - Location.X
        clickOffsetY = MousePosition.Y - Location.Y

        'Event for resizing Selector Object window
        If e.Button = MouseButtons.Left Then
            ' The cursor shape MouseMove last set decides the mode: move, width, height, or both
            ' for the corner.
            If sender.cursor = Cursors.SizeAll Then
                Dragging = True
                MouseX = 0 - e.X
                MouseY = 0 - e.Y
            ElseIf sender.cursor = Cursors.SizeWE Then
                MouseDownforWidth = True
            ElseIf sender.cursor = Cursors.SizeNS Then
                MouseDownforHeight = True
            ElseIf sender.cursor = Cursors.SizeNWSE Then
                MouseDownforHeight = True
                MouseDownforWidth = True
            End If

            'Event for checking if object clicked is a button.
            Dim item_tag As String = sender.tag.toupper
            Dim s As SkinComponent
            Try
                s = DirectCast(m_Skinner.WindowLayout(item_tag), SkinComponent)
                If Not s.WindowObject Is Nothing Then
                    'Lock mouse to object
                    Dim dx As Integer = PointToClient(MousePosition).X - sender.Location.X
                    Dim dy As Integer = PointToClient(MousePosition).Y - sender.Location.Y
                    Dim dw As Integer = ClientSize.Width - sender.Width
                    Dim dh As Integer = ClientSize.Height - sender.height
                    ' Confines the pointer, in screen coordinates, to where the overlay stays inside
                    ' the client area while the button is held. This only happens when the item has a
                    ' WindowObject, and MouseUp clears the clip.
                    Cursor.Clip = RectangleToScreen(New Rectangle(dx, dy, dw, dh))
                End If

                ' These behaviours are only announced in a message box, since the design window
                ' stands in for the running skin.
                If s.Behaviour = "Close" Then
                    MsgBox("Form would be closed", vbInformation)
                End If

                If s.Behaviour = "Minimise" Then
                    MsgBox("Form would be minimized", vbInformation)
                End If

                If s.Behaviour = "LaunchURL" Then
                    MsgBox("The following URL would be launched: " & s.URL, vbInformation)
                End If

            Catch

            End Try
        End If
        ' Set for any button and even after a failed lookup, but MouseMove also requires the left
        ' button before it moves anything.
        SelectorMousePressed = True
    End Sub
    ''' <summary>
    ''' Runs for the overlay and for each control added to the window. Comparing against c, the
    ''' default Color, clears the hover border when either hover colour is set. The border is left
    ''' alone for the component under the overlay.
    ''' </summary>
    Private Sub SelectorObject_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim item_tag As String = sender.tag.toupper
        Dim s As SkinComponent
        Dim c As Color
        Try
            s = DirectCast(m_Skinner.WindowLayout(item_tag), SkinComponent)
            If m_SelectorObject Is Nothing Then
                If s.HoverBorderInnerColour <> c Or s.HoverBorderOuterColour <> c Then
                    ' Have to clear the border with the original item as it 
                    ' may have been drawn on a control during the hover event
                    m_Skinner.ClearBorder(Me, s)
                End If
            ElseIf m_SelectorObject.Tag <> s.ObjectName Then
                If s.HoverBorderInnerColour <> c Or s.HoverBorderOuterColour <> c Then
                    ' Have to clear the border with the original item as it 
                    ' may have been drawn on a control during the hover event
                    m_Skinner.ClearBorder(Me, s)
                End If
            End If
            ' Puts the component's image back after the hover. Failures are ignored so the
            ' remaining restore still runs.
            If Not s.ImageFile Is Nothing Then
                Try
                    If s.ImageFile.StartsWith("http://") Then
                        ' Is internet resource so use the skin item file itself as
                        ' an image resource
                        m_Skinner.ApplySkinItemImage(s, s.WindowObject)
                    Else
                        m_Skinner.ApplySkinItemImage(s, s.WindowObject)
                    End If
                Catch ex As Exception
                End Try
            End If
            Try
                ' Restores the sender's text colour to the component's ForeColor.
                sender.forecolor = s.ForeColor
            Catch ex As Exception
            End Try

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Plays the component's mouse-over sound and gives its WindowObject a resize cursor that
    ''' matches its Behaviour. It then draws a hover border unless that component is the one under
    ''' the overlay. Any failure is swallowed.
    ''' </summary>
    Private Sub SelectorObject_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Has the mouse rolled over a resizable component directly on the skinnable window ?
        Dim tgt As String
        Try
            tgt = sender.tag.toupper
            Dim item As SkinComponent = m_Skinner.GetLayoutObject(tgt)
            If Not item Is Nothing Then
                ' Play any sound file that may be associated with the dynamic component
                If item.MouseOver_SoundFile > "" Then
                    m_Skinner.PlaySound(item.MouseOver_SoundFile)

                End If
                ' Is this item one that can be resized
                If item.Behaviour = "SIZEBOTH" Then
                    item.WindowObject.Cursor = Cursors.SizeNWSE
                ElseIf item.Behaviour = "SIZEHEIGHT" Then
                    item.WindowObject.Cursor = Cursors.SizeNS
                ElseIf item.Behaviour = "SIZEWIDTH" Then
                    item.WindowObject.Cursor = Cursors.SizeWE
                End If
                ' Fire and forget the hover event
                If m_SelectorObject Is Nothing Then
                    If item.HoverBorderInnerColour <> Nothing Or item.HoverBorderOuterColour <> Nothing Then
                        m_Skinner.DisplayBorder(item.HoverBorderInnerColour, item.HoverBorderOuterColour, item.HoverBorderShape, item.Width, item.Height, item.WindowObject)
                    End If
                ElseIf m_SelectorObject.Tag <> item.ObjectName Then
                    If item.HoverBorderInnerColour <> Nothing Or item.HoverBorderOuterColour <> Nothing Then
                        m_Skinner.DisplayBorder(item.HoverBorderInnerColour, item.HoverBorderOuterColour, item.HoverBorderShape, item.Width, item.Height, item.WindowObject)
                    End If
                End If

            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The first part picks the cursor from the pointer position while no resize is in progress. On
    ''' an 80x20 overlay, (78,10) gives SizeWE and (78,18) gives SizeNWSE. The second part moves or
    ''' resizes the overlay while the left button is held, then syncs the component.
    ''' </summary>
    Private Sub SelectorObject_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MouseDownforWidth And Not MouseDownforHeight Then
            If e.X >= sender.Width - testmargin And e.Y >= sender.Height - testmargin Then
                sender.Cursor = Cursors.SizeNWSE
            ElseIf e.X >= sender.Width - testmargin Then
                sender.Cursor = Cursors.SizeWE
            ElseIf e.Y >= sender.Height - testmargin Then
                sender.Cursor = Cursors.SizeNS
            Else
                sender.Cursor = Cursors.SizeAll
            End If
        End If
        If e.Button = MouseButtons.Left And SelectorMousePressed = True Then
            ' Dragging keeps a move going even if the cursor was changed after MouseDown.
            If sender.cursor = Cursors.SizeAll Or Dragging = True Then
                Dim newPoint As Drawing.Point = Me.PointToClient(MousePosition)
                newPoint.Offset(MouseX, MouseY)
                sender.Location = newPoint
            Else
                If MouseDownforWidth = True Then
                    ' Resizing keeps the top-left corner fixed and takes the width from the
                    ' pointer's x inside the overlay, clamped to the minimum. A pointer at x = -5
                    ' gives width 1.
                    sender.Width = IIf(e.X < minLength, minLength, e.X)
                End If
                If MouseDownforHeight = True Then
                    sender.Height = IIf(e.Y < minHeight, minHeight, e.Y)
                End If
            End If
            Dim frmTarget As frmStudio = CType(Me.ParentForm, frmStudio)
            frmTarget.EnableSave()
            ' The control takes the overlay's bounds first, and the record is then filled from the
            ' control, so it holds the values the control actually took. This runs on every move
            ' event and refreshes the properties window each time.
            Dim item As SkinComponent = m_Skinner.GetLayoutObject(sender.tag)
            If Not item Is Nothing Then
                item.WindowObject.Left = sender.left
                item.WindowObject.Top = sender.top
                item.WindowObject.Height = sender.height
                item.WindowObject.Width = sender.width
                item.Left = item.WindowObject.Left
                item.Top = item.WindowObject.Top
                item.Width = item.WindowObject.Width
                item.Height = item.WindowObject.Height
            End If
            frmTarget.PropertiesWindow.DisplayProperties(CStr(sender.tag), True)

        End If
    End Sub
    Private Sub frmSkinnableWindow_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Each component's own control, loaded or pasted, takes the overlay's hover handlers too.
        If e.Control Is m_SelectorObject Then Exit Sub
        ' Only direct children of this form get these handlers. Controls nested inside containers
        ' are not wired.
        AddHandler e.Control.MouseEnter, AddressOf SelectorObject_MouseEnter
        AddHandler e.Control.MouseLeave, AddressOf SelectorObject_MouseLeave
    End Sub
    ''' <summary>
    ''' Ends any drag or resize and releases the pointer clip. The cursor stays Default until the
    ''' next MouseMove picks a shape.
    ''' </summary>
    Private Sub SelectorObject_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Resizing portion for Stop
        Dragging = False
        Cursor.Clip = Nothing
        MouseDownforWidth = False
        MouseDownforHeight = False
        sender.Cursor = Cursors.Default
        SelectorMousePressed = False
    End Sub
    ''' <summary>
    ''' Setting this only stores the flag. The overlay and Delete state already shown stay unchanged
    ''' until DisplaySelector runs again.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            Return m_Locked
        End Get
        Set(ByVal Value As Boolean)
            m_Locked = Value
        End Set
    End Property

    Private Sub frmSkinnableWindow_ResizeEnd(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.ResizeEnd, Me.SizeChanged

        ' Stores the outer window size as the skin size. This is skipped while loading and when
        ' maximized or minimized, so those sizes are never saved. Mono raises no ResizeEnd for an
        ' MDI child resized with the mouse, so SizeChanged runs this too.
        If Not m_FormLoading And Not m_Skinner.IsLoading Then
            ' Also skipped while the Skinner reports IsLoading, so sizes applied while a skin
            ' loads are not recorded as edits.
            Dim item As SkinComponent = m_Skinner.GetLayoutObject("SkinDimensions0")
            If Not item Is Nothing Then
                If Not Me.WindowState = FormWindowState.Maximized And _
                    Not Me.WindowState = FormWindowState.Minimized Then
                    item.Height = Me.Height
                    item.Width = Me.Width
                    Dim frmTarget As frmStudio = CType(Me.ParentForm, frmStudio)
                    frmTarget.EnableSave()
                    frmTarget.PropertiesWindow.DisplayProperties(item.ObjectKey, True)
                End If
            End If
        End If


    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        ' Paste clipboard contents back into selected object branching into selected object
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        ' Edit commands are re-enabled after each paste, cut or copy so the studio reflects the
        ' new clipboard state.
        mdiFrame.PasteSelectedObject(False)
        mdiFrame.EnableCutCopyPaste()
    End Sub

    Private Sub mnuPasteAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPasteAs.Click
        ' Paste clipboard contents back into selected object at same level
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        mdiFrame.PasteSelectedObject(True)
        mdiFrame.EnableCutCopyPaste()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        mdiFrame.CutSelectedObject()
        mdiFrame.EnableCutCopyPaste()
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        mdiFrame.CopySelectedObject()
        mdiFrame.EnableCutCopyPaste()
    End Sub

    ''' <summary>
    ''' The studio deletes the component first. The overlay is then disposed and the window's
    ''' properties are reloaded under its caption. m_SelectedObject is not cleared here.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        mdiFrame.DeleteSelectedComponent()
        mdiFrame.EnableCutCopyPaste()
        RemoveSelectorObject()
        LoadObjectProperties(Skinning, mdiFrame.PropertiesWindow, Me.Text)
    End Sub

    ''' <summary>
    ''' Cut, Copy and Delete need a visible overlay, so a selection made while locked cannot use
    ''' them. The paste items need an object buffered in the studio.
    ''' </summary>
    Private Sub ComponentContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComponentContextMenu.Opening
        Dim mdiFrame As frmStudio = DirectCast(Me.ParentForm, frmStudio)
        mnuCut.Enabled = (Not m_SelectorObject Is Nothing)
        mnuCopy.Enabled = (Not m_SelectorObject Is Nothing)
        mnuPaste.Enabled = Not mdiFrame.BufferedObject Is Nothing
        mnuPasteAs.Enabled = Not mdiFrame.BufferedObject Is Nothing
        mnuDelete.Enabled = Not m_SelectorObject Is Nothing
    End Sub

    ''' <summary>
    ''' Errors are swallowed, so this does nothing when ParentForm is missing or is not a frmStudio.
    ''' </summary>
    Public Sub EnableSave()
        Try
            Dim frmTarget As frmStudio = DirectCast(Me.ParentForm, frmStudio)
            frmTarget.EnableSave()
        Catch
        End Try
    End Sub
End Class
