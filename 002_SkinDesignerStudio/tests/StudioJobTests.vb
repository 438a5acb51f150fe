Imports CalraTra.Skinner
Imports Skin_Designer_Studio

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test drives a DesignSession; they move the real pointer and show real forms, so the
''' assembly attribute above runs them one at a time.
''' </summary>
Public Class StudioJobTests
    <Fact>
    Public Sub Open_ShowsEachComponentAtItsPlace_AndListsThemByName()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            ' Opening the popup last makes it the selected window, so the properties window below
            ' lists the popup's items, not the main skin's.
            Dim popup As frmSkinnableWindow = session.Open(".LYP")

            Assert.Equal(New Rectangle(20, 60, 64, 48), window.Controls("PlayButton").Bounds)
            ' A control's Tag holds its layout key, which is how selection, deletion and lookups
            ' find the item behind it.
            Assert.Equal("PlayButton4", window.Controls("PlayButton").Tag)
            Assert.Equal(New Size(420, 260), window.Size)
            Assert.Equal(7, window.Controls.Count)
            Assert.True(window.InDesignMode)
            Assert.Equal(session.SkinName & " Popup", popup.Text)
            ' Entries are listed by name in layout order, the window's own size item first.
            Assert.Equal({"SkinDimensions", "NowPlaying", "CloseButton"}, session.Studio.PropertiesWindow.cmbObjectList.Items.Cast(Of KeyValuePair(Of String, SkinComponent)).Select(Function(i) i.Key))
            ' The properties window takes its title from the selected window's text.
            Assert.Equal(session.SkinName & " Popup Skin Object Properties", session.Studio.PropertiesWindow.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Click_SelectsTheComponent_TheBareWindowSelectsItsSize_AndEscapeDrops()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()

            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)

            ' The overlay lies exactly over the clicked component.
            Assert.Equal(New Rectangle(20, 60, 64, 48), DesignSession.Overlay(window).Bounds)
            Assert.Equal("PlayButton4", DesignSession.Properties(session.Studio).ObjectKey)
            Assert.True(session.Studio.mnuEditDelete.Enabled)
            Assert.True(session.Studio.mnuEditCopy.Enabled)

            ' Clicking the bare window selects its size item, which has no overlay and cannot be
            ' deleted.
            DesignSession.Raise(window, "OnClick", EventArgs.Empty)

            Assert.Equal("SkinDimensions0", DesignSession.Properties(session.Studio).ObjectKey)
            Assert.False(session.Studio.mnuEditDelete.Enabled)
            Assert.Null(DesignSession.Overlay(window))

            DesignSession.Raise(window.Controls("HomeLink"), "OnClick", EventArgs.Empty)
            ' Escape drops both the selection and its overlay.
            DesignSession.Raise(window, "OnKeyDown", New KeyEventArgs(Keys.Escape))

            Assert.Null(DesignSession.Overlay(window))
            Assert.Null(window.SelectedObject)
        End Using
    End Sub

    <Fact>
    Public Sub DragOverlay_MovesTheComponent_AndItsEdgesResizeIt()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)
            Dim overlay As Label = DesignSession.Overlay(window)
            Dim item As SkinComponent = window.Skinning.GetLayoutObject("PlayButton4")
            ' What the grid showed when it was last refreshed (Mono's Refresh selects its object again).
            Dim shownLeft As Integer = 0
            ' Recording item.Left on each reselection shows whether the grid was refreshed after
            ' the move.
            AddHandler session.Studio.PropertiesWindow.pgProperties.SelectedObjectsChanged, Sub() shownLeft = item.Left

            ' Grabbed at (10, 10) inside the overlay, with the pointer then at (110, 90) in the window.
            DesignSession.Mouse(overlay, "OnMouseMove", 10, 10)
            ' The grab at (10, 10) is away from the overlay's edges, so the drag moves the
            ' component rather than resizing it.
            DesignSession.Mouse(overlay, "OnMouseDown", 10, 10, MouseButtons.Left)
            ' The drag reads the real pointer position, not the event's coordinates; the pointer
            ' at (110, 90) less the grab point (10, 10) puts the overlay at (100, 80).
            Cursor.Position = window.PointToScreen(New Point(110, 90))
            DesignSession.Mouse(overlay, "OnMouseMove", 10, 10, MouseButtons.Left)
            DesignSession.Mouse(overlay, "OnMouseUp", 10, 10, MouseButtons.Left)

            Assert.Equal(New Point(100, 80), overlay.Location)
            ' The component follows the overlay and keeps its 64 by 48 size.
            Assert.Equal(New Rectangle(100, 80, 64, 48), window.Controls("PlayButton").Bounds)
            Assert.Equal(100, shownLeft)
            Assert.Equal({100, 80}, {item.Left, item.Top})
            Assert.True(session.Studio.mnuSave.Enabled)
            Assert.True(window.PropertiesChanged)

            ' The right edge, then the corner.
            DesignSession.Mouse(overlay, "OnMouseMove", 63, 10)
            ' x = 63 is the last column of the 64-wide overlay, its right edge.
            DesignSession.Mouse(overlay, "OnMouseDown", 63, 10, MouseButtons.Left)
            ' From the right edge the pointer's x becomes the width, 90, and the height stays 48.
            DesignSession.Mouse(overlay, "OnMouseMove", 90, 30, MouseButtons.Left)
            DesignSession.Mouse(overlay, "OnMouseUp", 90, 30, MouseButtons.Left)
            Assert.Equal({90, 48}, {item.Width, item.Height})
            ' (89, 47) is the bottom-right corner of the now 90 by 48 overlay, so both sides
            ' change.
            DesignSession.Mouse(overlay, "OnMouseMove", 89, 47)
            DesignSession.Mouse(overlay, "OnMouseDown", 89, 47, MouseButtons.Left)
            ' An x of -5 would give a negative width; the width stops at 1, while the height
            ' follows y to 40.
            DesignSession.Mouse(overlay, "OnMouseMove", -5, 40, MouseButtons.Left)
            DesignSession.Mouse(overlay, "OnMouseUp", -5, 40, MouseButtons.Left)

            Assert.Equal({1, 40}, {item.Width, item.Height})
            Assert.Equal(New Size(1, 40), window.Controls("PlayButton").Size)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeWindow_SkinDimensionsTakeTheNewSize()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            ' Setting Size alone changes nothing in the layout; the end of the resize copies it
            ' into SkinDimensions0 and marks the skin changed.
            window.Size = New Size(500, 300)

            DesignSession.Raise(window, "OnResizeEnd", EventArgs.Empty)

            Dim dimensions As SkinComponent = window.Skinning.GetLayoutObject("SkinDimensions0")
            Assert.Equal({500, 300}, {dimensions.Width, dimensions.Height})
            Assert.True(session.Studio.mnuSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CopyPasteCutDelete_FromTheEditAndContextMenus_EachEnabledOnlyWhenItCanAct()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            Assert.False(session.Studio.mnuEditPaste.Enabled)
            ' HomeLink is copied, then PlayButton is selected so that it becomes the paste target.
            DesignSession.Raise(window.Controls("HomeLink"), "OnClick", EventArgs.Empty)

            session.Studio.mnuEditCopy.PerformClick()
            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)
            ' Paste puts the copy at the selected PlayButton's place, (20, 60), under the first
            ' free name HomeLink_1.
            session.Studio.mnuEditPaste.PerformClick()
            ' Paste As keeps the copy's own place, HomeLink's (10, 8), and takes HomeLink_2
            ' because _1 is now taken.
            session.Studio.mnuEditPasteAs.PerformClick()

            Assert.Equal(New Point(20, 60), window.Controls("HomeLink_1").Location)
            Assert.Equal(New Point(10, 8), window.Controls("HomeLink_2").Location)
            ' The copy carries the original's behaviour along with its position and size.
            Assert.Equal("LaunchURL", window.Skinning.GetLayoutObject(CStr(window.Controls("HomeLink_2").Tag)).Behaviour)
            ' Both pasted items have joined the list, and each later removal drops one from it.
            Assert.Equal(10, session.Studio.PropertiesWindow.cmbObjectList.Items.Count)

            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)
            ' Raising Opening runs the context menu's own enabling, which must happen before its
            ' items are clicked.
            DesignSession.Raise(window.ComponentContextMenu, "OnOpening", New System.ComponentModel.CancelEventArgs)
            Assert.True(window.mnuCut.Enabled And window.mnuPaste.Enabled)
            ' Cut copies the item into the buffer, then deletes it from the layout and the window
            ' and leaves nothing selected, so Cut turns off.
            window.mnuCut.PerformClick()

            Assert.Null(window.Skinning.GetLayoutObject("PlayButton4"))
            Assert.Null(window.Controls("PlayButton"))
            Assert.Equal("PlayButton", session.Studio.BufferedObject.ObjectName)
            Assert.False(session.Studio.mnuEditCut.Enabled)

            DesignSession.Raise(window.Controls("HomeLink_1"), "OnClick", EventArgs.Empty)
            ' Delete removes the control and its overlay together and reloads the list without it.
            session.Studio.mnuEditDelete.PerformClick()

            Assert.Null(window.Controls("HomeLink_1"))
            Assert.Null(DesignSession.Overlay(window))
            Assert.False(session.Studio.mnuEditDelete.Enabled)
            Assert.Equal(8, session.Studio.PropertiesWindow.cmbObjectList.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LockedWindow_ShowsPropertiesButNoOverlay_AndNoDelete_UntilUnlocked()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            DesignSession.Raise(window.Controls("HomeLink"), "OnClick", EventArgs.Empty)
            ' Locking with HomeLink selected takes away its overlay and the Delete command at
            ' once.
            session.Studio.mnuLock.PerformClick()

            Assert.Null(DesignSession.Overlay(window))
            Assert.False(session.Studio.mnuEditDelete.Enabled)

            ' While locked a click still shows the item in the grid, but neither overlay nor
            ' Delete or Cut come back.
            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)

            Assert.True(window.Locked)
            Assert.Equal("PlayButton4", DesignSession.Properties(session.Studio).ObjectKey)
            Assert.Null(DesignSession.Overlay(window))
            Assert.False(session.Studio.mnuEditDelete.Enabled)
            Assert.False(session.Studio.mnuEditCut.Enabled)

            ' Unlocking puts the overlay back over whatever is selected now, here PlayButton.
            session.Studio.mnuLock.PerformClick()

            Assert.Equal(window.Controls("PlayButton").Bounds, DesignSession.Overlay(window).Bounds)
            Assert.True(session.Studio.mnuEditDelete.Enabled)
        End Using
    End Sub

    Private Shared Function GridEntry(ByVal Studio As frmStudio, ByVal PropertyName As String) As GridItem
        ' The walk climbs from the selected entry to the root, then looks one level down into each
        ' category; a label that is not found makes First throw.
        Dim entry As GridItem = Studio.PropertiesWindow.pgProperties.SelectedGridItem
        Do While Not entry.Parent Is Nothing
            entry = entry.Parent
        Loop
        Return entry.GridItems.Cast(Of GridItem).SelectMany(Function(g) If(g.GridItems.Count > 0, g.GridItems.Cast(Of GridItem), {g})).First(Function(g) g.Label = PropertyName)
    End Function

    ''' <summary>
    ''' The value is set through the property's descriptor as the grid would set it, then
    ''' PropertyValueChanged is raised with the old value, so the properties window's handler
    ''' applies the edit to the control.
    ''' </summary>
    Private Shared Sub EditInGrid(ByVal Studio As frmStudio, ByVal PropertyName As String, ByVal Value As Object)
        Dim grid As PropertyGrid = Studio.PropertiesWindow.pgProperties
        Dim entry As GridItem = GridEntry(Studio, PropertyName)
        Dim old As Object = entry.PropertyDescriptor.GetValue(grid.SelectedObject)
        entry.PropertyDescriptor.SetValue(grid.SelectedObject, Value)
        DesignSession.Raise(grid, "OnPropertyValueChanged", New PropertyValueChangedEventArgs(entry, old))
    End Sub

    <Fact>
    Public Sub EditInGrid_AppliesToTheControl_AndStoresPickedFilesWhereTheSkinKeepsThem()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            DesignSession.Raise(window.Controls("HomeLink"), "OnClick", EventArgs.Empty)
            Dim picked As String = Path.Combine(Path.GetTempPath(), session.SkinName & "_pick.png")
            Dim sound As String = Path.Combine(Path.GetTempPath(), session.SkinName & "_ding.wav")
            Using image As New Bitmap(4, 4)
                image.Save(picked)
            End Using
            File.WriteAllText(sound, "RIFF")

            ' HomeLink is selected, so moving it also moves its overlay.
            EditInGrid(session.Studio, "Left", 33)
            Assert.Equal(window.Controls("HomeLink").Bounds, DesignSession.Overlay(window).Bounds)
            EditInGrid(session.Studio, "ForeColor", Color.Red)
            ' The picked image is copied into the skin's folder and stored as a path relative to
            ' the program.
            EditInGrid(session.Studio, "ImageFile", picked)
            ' The sound is copied beside the program and stored by its bare name.
            EditInGrid(session.Studio, "MouseOver_SoundFile", sound)
            ' The copy beside the program, picked again, is left as it is.
            EditInGrid(session.Studio, "MouseOver_SoundFile", Application.StartupPath & "/" & session.SkinName & "_ding.wav")

            Dim item As SkinComponent = window.Skinning.GetLayoutObject("HomeLink3")
            Assert.Equal(33, window.Controls("HomeLink").Left)
            Assert.Equal(Color.Red, window.Controls("HomeLink").ForeColor)
            Assert.Equal("Skins\" & session.SkinName & "\" & session.SkinName & "_pick.png", item.ImageFile)
            Assert.True(File.Exists(session.SkinFolder & "\" & session.SkinName & "_pick.png"))
            ' The background comes from the stored image path, so it shows the image was found
            ' where it was filed.
            Assert.NotNull(window.Controls("HomeLink").BackgroundImage)
            Assert.Equal(session.SkinName & "_ding.wav", item.MouseOver_SoundFile)
            Assert.Equal("RIFF", File.ReadAllText(Application.StartupPath & "\" & item.MouseOver_SoundFile))
            Assert.True(session.Studio.mnuSave.Enabled)
            ' The copied sound lies outside the session's folder, so Dispose would leave it
            ' behind.
            File.Delete(Application.StartupPath & "\" & item.MouseOver_SoundFile)
        End Using
    End Sub

    <Fact>
    Public Sub Hover_DrawsAndClearsTheBorder_ShowsResizeCursors_AndPressAnnouncesBehaviours()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            ' Reads the top-left pixel of the drawn control, where a hover border would show.
            Dim corner As Func(Of Control, Integer) = Function(c)
                                                          Using image As New Bitmap(c.Width, c.Height)
                                                              c.DrawToBitmap(image, New Rectangle(0, 0, c.Width, c.Height))
                                                              Return image.GetPixel(0, 0).ToArgb
                                                          End Using
                                                      End Function
            DesignSession.Raise(window.Controls("PlayButton"), "OnClick", EventArgs.Empty)
            session.Studio.mnuEditCopy.PerformClick()
            ' Paste As makes PlayButton_1; clicking the bare window then leaves both buttons
            ' unselected for the hover checks.
            session.Studio.mnuEditPasteAs.PerformClick()
            DesignSession.Raise(window, "OnClick", EventArgs.Empty)

            ' Components that are not selected, loaded from the file and pasted, are hovered directly.
            For Each hovered As Control In {window.Controls("PlayButton"), window.Controls("PlayButton_1")}
                DesignSession.Raise(hovered, "OnMouseEnter", EventArgs.Empty)
                ' Entering draws the red border, and leaving must clear it again.
                Assert.Equal(Color.Red.ToArgb, corner(hovered))
                DesignSession.Raise(hovered, "OnMouseLeave", EventArgs.Empty)
                Assert.NotEqual(Color.Red.ToArgb, corner(hovered))
            Next
            For Each sizer As String In {"ResizeCorner", "ResizeBottom", "ResizeRight"}
                DesignSession.Raise(window.Controls(sizer), "OnMouseEnter", EventArgs.Empty)
            Next
            ' Each resize handle shows the cursor for the direction it resizes.
            Assert.Equal({Cursors.SizeNWSE, Cursors.SizeNS, Cursors.SizeWE}, {window.Controls("ResizeCorner").Cursor, window.Controls("ResizeBottom").Cursor, window.Controls("ResizeRight").Cursor})

            ' Pressing a component with a behaviour announces it in a message box, which the timer
            ' answers with OK.
            Dim announced As Func(Of Integer) = session.AnswerMessages("OK")
            For Each button As String In {"CloseButton", "MinimiseButton", "HomeLink", "ResizeRight"}
                ' Each component is selected first, then pressed and released through its overlay;
                ' four presses are made and three announcements counted.
                DesignSession.Raise(window.Controls(button), "OnClick", EventArgs.Empty)
                DesignSession.Mouse(DesignSession.Overlay(window), "OnMouseDown", 5, 5, MouseButtons.Left)
                DesignSession.Mouse(DesignSession.Overlay(window), "OnMouseUp", 5, 5, MouseButtons.Left)
            Next
            Assert.Equal(3, announced())
        End Using
    End Sub

    <Fact>
    Public Sub Save_ThenOpenAgain_KeepsEveryChange_AndExitAsksForUnsavedChanges()
        Using session As New DesignSession
            Dim window As frmSkinnableWindow = session.Open()
            DesignSession.Raise(window.Controls("HomeLink"), "OnClick", EventArgs.Empty)
            ' The copy is pasted at HomeLink's own place, (10, 8, 120, 24).
            session.Studio.CopySelectedObject()
            session.Studio.PasteSelectedObject(True)
            ' This change goes straight to the layout item without enabling Save; it is saved only
            ' because the paste already did that.
            window.Skinning.GetLayoutObject("HomeLink3").HoverBorderOuterColour = Color.FromArgb(1, 2, 3)

            ' Save writes the selected window's layout, and the file is then opened in a second
            ' window that reads it afresh.
            session.Studio.mnuSave.PerformClick()
            Dim again As frmSkinnableWindow = session.Open()

            ' The reopened window becomes the selected one, and it has no unsaved changes.
            Assert.False(session.Studio.mnuSave.Enabled)
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb, again.Skinning.GetLayoutObject("HomeLink3").HoverBorderOuterColour.ToArgb)
            ' The pasted key is its name followed by the layout's item count at the time:
            ' HomeLink_1 and 8 gives HomeLink_18.
            Assert.Equal("http://www.example.com/", again.Skinning.GetLayoutObject("HomeLink_18").URL)
            Assert.Equal(New Rectangle(10, 8, 120, 24), again.Controls("HomeLink_1").Bounds)

            ' Marking the reopened window as changed makes Exit ask about it; the first window was
            ' saved, so it is not asked about.
            again.EnableSave()
            Dim asked As Func(Of Integer) = session.AnswerMessages("Cancel")
            session.Studio.mnuExit.PerformClick()
            Application.DoEvents()

            ' One question was asked, and answering Cancel keeps the studio open.
            Assert.Equal(1, asked())
            Assert.True(session.Studio.Visible)
        End Using
    End Sub
End Class
