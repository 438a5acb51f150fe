Imports CalraTra.Skinner
Imports Skin_Designer_Studio

Public Class RuleTests
    <Fact>
    Public Sub Layout_KeysAreFoundWhateverTheirCase_AndRoundTripThroughTheFile()
        Dim file As String = Path.GetTempFileName()
        ' One Skinner writes the file and a second one reads it, so every value checked below has
        ' been through the file.
        Dim source As New Skinner(True, False)
        Using window As New Form
            ' Adding the item to a plain form places its control there, named by ObjectName.
            source.AddSkinItem(window, New SkinComponent With {.ObjectName = "Seek", .ObjectKey = "Seek1", .Left = 3, .Top = 4, .Width = 50, .Height = 6, .ForeColor = Color.FromArgb(10, 20, 30), .HoverBorderInnerColour = Color.Yellow, .HoverBorderShape = "Ellipse", .Behaviour = "SIZEWIDTH"})
            ' The SkinDimensions0 item is put straight into the layout under its key; on loading
            ' it sets the window's size rather than making a control.
            source.WindowLayout.Add(New SkinComponent With {.ObjectName = "SkinDimensions", .ObjectKey = "SkinDimensions0", .Width = 300, .Height = 200}, "SkinDimensions0")
            source.SaveLayout(file)
        End Using
        Dim loaded As New Skinner(True, False)

        Using window As New Form
            loaded.LoadLayout(window, file)

            ' The key is asked for in upper case, so the lookup ignores case.
            Dim seek As SkinComponent = loaded.GetLayoutObject("SEEK1")
            ' Properties never set come back as empty strings, not Nothing.
            Assert.Equal({"Seek", "Seek1", "Ellipse", "SIZEWIDTH", "", ""}, {seek.ObjectName, seek.ObjectKey, seek.HoverBorderShape, seek.Behaviour, seek.URL, seek.ImageFile})
            Assert.Equal({3, 4, 50, 6}, {seek.Left, seek.Top, seek.Width, seek.Height})
            Assert.Equal({Color.FromArgb(10, 20, 30).ToArgb, Color.Yellow.ToArgb}, {seek.ForeColor.ToArgb, seek.HoverBorderInnerColour.ToArgb})
            ' A colour never set stays empty through the file rather than turning black.
            Assert.True(seek.HoverBorderOuterColour.IsEmpty)
            ' Loading links the item to the control it creates.
            Assert.Same(window.Controls("Seek"), seek.WindowObject)
            Assert.Equal(New Size(300, 200), window.Size)
            Assert.Same(seek, loaded.WindowLayout("seek1"))
            ' Unknown keys and Nothing both give Nothing rather than an error.
            Assert.Null(loaded.GetLayoutObject("Seek2"))
            Assert.Null(loaded.GetLayoutObject(Nothing))
        End Using
        IO.File.Delete(file)
    End Sub

    Private Class FramedPicture
        ''' <summary>
        ''' The attribute gives the image editor the filter its file dialog uses for this property.
        ''' </summary>
        <ImageFileDialogFilter("PNG|*.png")> Public Property Picture As String = "a.png"
    End Class

    <Fact>
    Public Sub ImageEditor_OpensItsDialogForAPropertyWithItsOwnFilter_AndKeepsTheValueOnCancel()
        Using grid As New PropertyGrid With {.SelectedObject = New FramedPicture}
            Dim entry As GridItem = grid.SelectedGridItem
            Dim asked As Boolean = False
            Using answer As New Timer With {.Interval = 50}
                ' The timer stands in for the user: it finds the dialog by its title and closes
                ' it, which is a cancel.
                AddHandler answer.Tick, Sub()
                                            For Each f As Form In Application.OpenForms
                                                If f.Visible And f.Text = "Select the image to use" Then
                                                    asked = True
                                                    f.Close()
                                                    Exit For
                                                End If
                                            Next
                                        End Sub
                answer.Start()

                ' EditValue blocks in the modal dialog until the timer closes it; the value given
                ' in comes back unchanged.
                Assert.Equal("a.png", New ImageUIFilenameEditor().EditValue(entry, entry, "a.png"))
            End Using
            Assert.True(asked)
        End Using
    End Sub

    <Fact>
    Public Sub SelectionSearch_ReachesAnItemInsideADropDownButton()
        Using window As New frmSkinnableWindow
            Dim strip As New ToolStrip With {.Name = "Strip"}
            Dim button As New ToolStripDropDownButton With {.Name = "Menu"}
            Dim item As New ToolStripMenuItem With {.Name = "Equaliser"}
            button.DropDownItems.Add(item)
            strip.Items.Add(button)
            window.Controls.Add(strip)

            ' The name is matched ignoring case, and the search reaches an item held by a
            ' drop-down button on a strip, not only controls.
            Assert.Same(item, window.GetChildControls(window, "EQUALISER"))
        End Using
    End Sub

    <Fact>
    Public Sub EdgeTests_FindThePointerOnTheEdge_InAWindowAwayFromTheScreenOrigin()
        ' The window sits away from the screen origin, so an edge test that mixed screen and
        ' client coordinates would answer wrongly.
        Using window As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(200, 150)}
            Dim box As New Panel With {.Bounds = New Rectangle(10, 20, 50, 30)}
            window.Controls.Add(box)
            window.Show()

            ' The box spans x 10 to 60 and y 20 to 50, so (30, 50) is on its bottom edge and away
            ' from its sides: height only.
            Cursor.Position = window.PointToScreen(New Point(30, 50))
            Assert.Equal({True, False}, {DoSizeHeight(box), DoSizeWidth(box)})
            ' (60, 35) is on the right edge, halfway down: width only.
            Cursor.Position = window.PointToScreen(New Point(60, 35))
            Assert.Equal({False, True}, {DoSizeHeight(box), DoSizeWidth(box)})
        End Using
    End Sub

    <Fact>
    Public Sub LocationHelpers_KeepTheLastFolder_StripLayoutExtensions_AndCopyFilesOnce()
        ' Only the last folder of the path is kept in front of the name.
        Assert.Equal("Skins\Blue", GenericLocation("C:\App\Skins", "Blue"))
        Assert.Equal("Blue", GetFileNameOnly("C:\Skins\Blue.lyt"))
        ' Both layout extensions are dropped whatever their case, while any other extension stays.
        Assert.Equal("Blue.png", GetFileNameOnly("C:\Skins\Blue.LYT.lyp.png"))
        Dim name As String = "HelperTest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim source As String = Path.Combine(Path.GetTempPath(), name & ".png")
        File.WriteAllText(source, "first")
        ' The image helper files into the folder of the current skin, so the skin name is set
        ' first; its .LYT does not appear in the paths below.
        m_SkinName = name & ".LYT"

        ' The skin's folder under Skins is created and returned with a trailing backslash.
        Assert.Equal(name & "\", NormaliseSkinLocation(name))
        Assert.True(Directory.Exists(Application.StartupPath & "\Skins\" & name))
        Assert.Equal("Skins\" & name & "\" & name & ".png", NormaliseImageLocation(source.Replace("/", "\")))
        ' The source changes after its first copy; the copy still reading first shows an existing
        ' file is not overwritten.
        File.WriteAllText(source, "second")
        NormaliseImageLocation(source.Replace("/", "\"))
        Assert.Equal("first", File.ReadAllText(Application.StartupPath & "\Skins\" & name & "\" & name & ".png"))
        ' Sounds go beside the program, not into the skin's folder, and only the bare file name is
        ' returned.
        Assert.Equal(name & ".png", NormaliseSoundLocation(source.Replace("/", "\")))
        ' A file already beside the program is returned by name without copying it onto itself,
        ' and it keeps its content.
        Assert.Equal(name & ".png", NormaliseSoundLocation(Application.StartupPath & "\" & name & ".png"))
        Assert.Equal("second", File.ReadAllText(Application.StartupPath & "\" & name & ".png"))

        ' The helpers' files are outside any session folder, so the test removes them itself.
        Directory.Delete(Application.StartupPath & "\Skins\" & name, True)
        File.Delete(Application.StartupPath & "\" & name & ".png")
        File.Delete(source)
    End Sub
End Class
