Imports CalraTra.Skinner
Imports Skin_Designer_Studio

Public Class RuleTests
    <Fact>
    Public Sub Layout_KeysAreFoundWhateverTheirCase_AndRoundTripThroughTheFile()
        Dim file As String = Path.GetTempFileName()
        Dim source As New Skinner(True, False)
        Using window As New Form
            source.AddSkinItem(window, New SkinComponent With {.ObjectName = "Seek", .ObjectKey = "Seek1", .Left = 3, .Top = 4, .Width = 50, .Height = 6, .ForeColor = Color.FromArgb(10, 20, 30), .HoverBorderInnerColour = Color.Yellow, .HoverBorderShape = "Ellipse", .Behaviour = "SIZEWIDTH"})
            source.WindowLayout.Add(New SkinComponent With {.ObjectName = "SkinDimensions", .ObjectKey = "SkinDimensions0", .Width = 300, .Height = 200}, "SkinDimensions0")
            source.SaveLayout(file)
        End Using
        Dim loaded As New Skinner(True, False)

        Using window As New Form
            loaded.LoadLayout(window, file)

            Dim seek As SkinComponent = loaded.GetLayoutObject("SEEK1")
            Assert.Equal({"Seek", "Seek1", "Ellipse", "SIZEWIDTH", "", ""}, {seek.ObjectName, seek.ObjectKey, seek.HoverBorderShape, seek.Behaviour, seek.URL, seek.ImageFile})
            Assert.Equal({3, 4, 50, 6}, {seek.Left, seek.Top, seek.Width, seek.Height})
            Assert.Equal({Color.FromArgb(10, 20, 30).ToArgb, Color.Yellow.ToArgb}, {seek.ForeColor.ToArgb, seek.HoverBorderInnerColour.ToArgb})
            Assert.True(seek.HoverBorderOuterColour.IsEmpty)
            Assert.Same(window.Controls("Seek"), seek.WindowObject)
            Assert.Equal(New Size(300, 200), window.Size)
            Assert.Same(seek, loaded.WindowLayout("seek1"))
            Assert.Null(loaded.GetLayoutObject("Seek2"))
            Assert.Null(loaded.GetLayoutObject(Nothing))
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub LocationHelpers_KeepTheLastFolder_StripLayoutExtensions_AndCopyFilesOnce()
        Assert.Equal("Skins\Blue", GenericLocation("C:\App\Skins", "Blue"))
        Assert.Equal("Blue", GetFileNameOnly("C:\Skins\Blue.lyt"))
        Assert.Equal("Blue.png", GetFileNameOnly("C:\Skins\Blue.LYT.lyp.png"))
        Dim name As String = "HelperTest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim source As String = Path.Combine(Path.GetTempPath(), name & ".png")
        File.WriteAllText(source, "first")
        m_SkinName = name & ".LYT"

        Assert.Equal(name & "\", NormaliseSkinLocation(name))
        Assert.True(Directory.Exists(Application.StartupPath & "\Skins\" & name))
        Assert.Equal("Skins\" & name & "\" & name & ".png", NormaliseImageLocation(source.Replace("/", "\")))
        File.WriteAllText(source, "second")
        NormaliseImageLocation(source.Replace("/", "\"))
        Assert.Equal("first", File.ReadAllText(Application.StartupPath & "\Skins\" & name & "\" & name & ".png"))
        Assert.Equal(name & ".png", NormaliseSoundLocation(source.Replace("/", "\")))
        Assert.Equal(name & ".png", NormaliseSoundLocation(Application.StartupPath & "\" & name & ".png"))
        Assert.Equal("second", File.ReadAllText(Application.StartupPath & "\" & name & ".png"))

        Directory.Delete(Application.StartupPath & "\Skins\" & name, True)
        File.Delete(Application.StartupPath & "\" & name & ".png")
        File.Delete(source)
    End Sub
End Class
