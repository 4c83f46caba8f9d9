Imports System.Drawing.Imaging

''' <summary>
''' Each test builds its own OzPB on a new shown form with NewPB and disposes that form with Close.
''' Images go to the shared Dir folder, and tests run one at a time.
''' </summary>
Public Class OzPBTests
    <Fact>
    Public Sub ShowsImageFile()
        Dim pb As OzPB = NewPB(200, 100)
        Dim seen As String = Nothing
        ' The event fires inside the setter, so seen is already set when the next line reads it.
        AddHandler pb.OzImageFileChanged, Sub(s, e) seen = e.ImageFile
        Dim file As String = MakeImage("show.png", 200, 100, Color.Red)
        pb.OzImageFile = file
        Assert.Equal(file, seen)
        Using b As Bitmap = Painted(pb)
            ' A 200 x 100 image in a 200 x 100 control is shown at scale 1, so control pixels are
            ' image pixels. The middle is red, and (3, 3) lies in the blue corner, which shows the
            ' image is the right way up.
            Assert.True(Near(b.GetPixel(100, 50), Color.Red), b.GetPixel(100, 50).ToString)
            Assert.True(Near(b.GetPixel(3, 3), Color.Blue), b.GetPixel(3, 3).ToString)
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub RejectedPathsKeepTheImageAndEmptyClears()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakeImage("keep.png", 100, 100, Color.Red)
        Dim count As Integer = 0
        AddHandler pb.OzImageFileChanged, Sub(s, e) count += 1
        File.WriteAllText(Path.Combine(Dir, "note.txt"), "x")
        File.WriteAllText(Path.Combine(Dir, "noext"), "x")
        ' A missing file, a non-picture extension, no extension and Nothing are each expected to
        ' be ignored: no event is raised and the red image stays.
        For Each p As String In {Path.Combine(Dir, "missing.png"), Path.Combine(Dir, "note.txt"), Path.Combine(Dir, "noext"), Nothing}
            pb.OzImageFile = p
        Next
        Assert.Equal(0, count)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Red))
        End Using
        ' An empty string, unlike Nothing, clears both the picture and its size.
        pb.OzImageFile = ""
        Assert.Equal(New Size(0, 0), pb.OzImageSize)
        Using b As Bitmap = Painted(pb)
            Assert.False(Near(b.GetPixel(50, 50), Color.Red))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub ShortcutShowsItsTarget()
        Dim pb As OzPB = NewPB(100, 100)
        Dim target As String = MakeImage("target.png", 100, 100, Color.Lime)
        Dim lnk As String = Path.Combine(Dir, "target.lnk")
        WriteLink(lnk, target)
        pb.OzImageFile = lnk
        ' The shortcut is resolved, so the file reported is the target picture, not the .lnk.
        Assert.Equal(target, pb.OzImageFile)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Lime))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub ZipEntryShowsOnlyWhileZipIsAllowed()
        Dim pb As OzPB = NewPB(100, 100)
        Dim zip As String = MakeZip("pics.zip", MakeImage("zipped.png", 100, 100, Color.Yellow))
        ' Entries are named zip::entry. While OzAllowZip is off the same path shows nothing; once
        ' it is set, the entry loads.
        pb.OzImageFile = zip & "::zipped.png"
        Using b As Bitmap = Painted(pb)
            Assert.False(Near(b.GetPixel(50, 50), Color.Yellow))
        End Using
        pb.OzAllowZip = True
        pb.OzImageFile = zip & "::zipped.png"
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Yellow))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub SrcBitmapIsShown()
        Dim pb As OzPB = NewPB(100, 100)
        Dim bmp As New Bitmap(100, 100)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Magenta)
        End Using
        pb.OzSrcBitmap = bmp
        ' A bitmap given directly has no file, so "*" is reported in its place.
        Assert.Equal("*", pb.OzImageFile)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Magenta))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub OuterFitInnerFitAndAlignmentPlaceTheImage()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzAllowMenu = True
        Dim aligned As Integer = 0
        AddHandler pb.OzAlignChanged, Sub(s, e) aligned += 1
        pb.OzImageFile = MakeImage("wide.png", 200, 100, Color.Red)
        ' Outer fit by default, centred: 100 x 50 in the middle.
        Assert.Equal(0.5F, pb.OzCurrentScale)
        ' Outer fit takes the smaller ratio, min(100 / 200, 100 / 100) = 0.5. The image is then
        ' 100 x 50, and the 50 px left over are split 25 above and 25 below.
        Assert.Equal({25, 25, 0, 0}, {pb.OzSpaceTop, pb.OzSpaceBottom, pb.OzSpaceLeft, pb.OzSpaceRight})
        pb.OzAlignBottom = True
        ' Bottom alignment puts all 50 spare px above the image.
        Assert.Equal({50, 0}, {pb.OzSpaceTop, pb.OzSpaceBottom})
        pb.OzAlignTop = False
        pb.OzAlignBottom = False
        ' No vertical alignment left: top.
        Assert.Equal({0, 50}, {pb.OzSpaceTop, pb.OzSpaceBottom})
        Menu(pb, "インナーフィット").PerformClick()
        Assert.True(pb.OzInnerFit)
        Assert.False(pb.OzOuterFit)
        ' Inner fit takes the larger ratio, max(0.5, 1) = 1, so the 200 x 100 image covers the
        ' control with no space on any side.
        Assert.Equal(1.0F, pb.OzCurrentScale)
        Assert.Equal({0, 0, 0, 0}, {pb.OzSpaceTop, pb.OzSpaceBottom, pb.OzSpaceLeft, pb.OzSpaceRight})
        Assert.Equal(2, aligned)
        ' Centred horizontally, the middle of the 200 px image is shown: red there, not the blue corner.
        Using b As Bitmap = Painted(pb)
            ' At scale 1, a 200 px wide image centred in 100 px starts at x = -50. Control x 2 is
            ' therefore image x 52, which is red.
            Assert.True(Near(b.GetPixel(2, 2), Color.Red))
        End Using
        pb.OzAlignLeft = True
        Using b As Bitmap = Painted(pb)
            ' Left alignment puts image x 0 at control x 0, so (2, 2) lies in the blue corner.
            Assert.True(Near(b.GetPixel(2, 2), Color.Blue))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub ScaleIsClampedAndReportedOncePerChange()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzAllowMenu = True
        pb.OzImageFile = MakeImage("scale.png", 100, 100, Color.Red)
        Dim scales As New List(Of Single)
        AddHandler pb.OzScaleChanged, Sub(s, e) scales.Add(e.DisplayedScale)
        pb.OzOuterFit = False
        ' 500 is clamped to 100. Setting the same value again raises no event, as the list below
        ' holds only one 100.
        pb.OzCurrentScale = 500
        pb.OzCurrentScale = 500
        Assert.Equal(100.0F, pb.OzCurrentScale)
        pb.OzCurrentScale = 0
        Assert.Equal(0.001F, pb.OzCurrentScale)
        pb.OzCurrentScale = 1
        Menu(pb, "+100%").PerformClick()
        ' One event is raised per real change: 100, the clamped 0.001, then 1, and finally 2,
        ' because +100% from the menu adds 1.
        Assert.Equal({100.0F, 0.001F, 1.0F, 2.0F}, scales.ToArray)
        Close(pb)
    End Sub

    <Fact>
    Public Sub WheelAndKeysZoomOnlyWhenAllowed()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakeImage("zoom.png", 100, 100, Color.Red)
        Raise(pb, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 50, 50, 120))
        ' With OzAllowWheel off the wheel is ignored. The 100 x 100 image fits exactly, so the
        ' scale stays 1.
        Assert.Equal(1.0F, pb.OzCurrentScale)
        pb.OzAllowWheel = True
        Raise(pb, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 50, 50, 120))
        Assert.False(pb.OzOuterFit)
        ' One notch (delta 120) adds 0.1 and turns outer fit off. Each Subtract key takes 0.1
        ' away, so two keys give 0.9, compared to 3 decimals to allow for Single rounding.
        Assert.Equal(1.1F, pb.OzCurrentScale, 3)
        Key(pb, Keys.Subtract)
        Key(pb, Keys.Subtract)
        Assert.Equal(0.9F, pb.OzCurrentScale, 3)
        Close(pb)
    End Sub

    <Fact>
    Public Sub RotationTurnsTheImageAndSwapsItsSize()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzAllowMenu = True
        pb.OzAlignLeft = True
        pb.OzAlignTop = True
        pb.OzImageFile = MakeImage("turn.png", 100, 50, Color.Red)
        Dim rotations As Integer = 0
        AddHandler pb.OzRotationChanged, Sub(s, e) If e.RotationRight Then rotations += 1
        Menu(pb, "右に回転").PerformClick()
        Assert.True(pb.OzRotateRight)
        ' Turned right, the 100 x 50 image reports 50 x 100. With left and top alignment it sits
        ' in the control's corner.
        Assert.Equal(New Size(50, 100), pb.OzImageSize)
        Assert.Equal(1, rotations)
        ' Turned right, the blue top left corner is at the top right.
        Using b As Bitmap = Painted(pb)
            ' The 10 px blue square now spans x 40 to 49 of the 50 px wide image, so x 47 is blue
            ' and x 2 is red.
            Assert.True(Near(b.GetPixel(47, 2), Color.Blue))
            Assert.True(Near(b.GetPixel(2, 2), Color.Red))
        End Using
        pb.OzFlipVertical = True
        ' Setting the vertical flip is expected to clear the right turn and restore the 100 x 50
        ' size. The blue corner moves to the bottom left, at y 40 to 49.
        Assert.False(pb.OzRotateRight)
        Assert.Equal(New Size(100, 50), pb.OzImageSize)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(2, 47), Color.Blue))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub DisplayRectangleFillsTheControl()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakeImage("part.png", 200, 100, Color.Red)
        Dim shown As Rectangle
        AddHandler pb.OzDisplayedRectangleChanged, Sub(s, e) shown = e.DisplayedRectangle
        pb.OzDisplayRectangle = New Rectangle(0, 0, 20, 20)
        Assert.Equal(New Rectangle(0, 0, 20, 20), shown)
        ' A 20 x 20 rectangle stretched over 100 x 100 gives scale 100 / 20 = 5, so the blue 10 px
        ' corner becomes 50 px.
        Assert.Equal(5.0F, pb.OzCurrentScale)
        ' The 10 px blue corner now fills half of each side.
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(45, 45), Color.Blue))
            Assert.True(Near(b.GetPixel(55, 55), Color.Red))
        End Using
        ' Wider than the image: the whole width from its left edge, at scale 0.5, in a band
        ' 25 px high centred at y = 38.
        pb.OzDisplayRectangle = New Rectangle(0, 0, 400, 50)
        ' The reported rectangle is cut to the image's width of 200 px.
        Assert.Equal(New Rectangle(0, 0, 200, 50), shown)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(2, 40), Color.Blue))
            Assert.True(Near(b.GetPixel(90, 50), Color.Red))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub RepaintLeavesTheFocusWithAnotherControl()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakeImage("focus.png", 100, 100, Color.Red)
        Dim tb As New TextBox With {.Left = 110}
        pb.Parent.Controls.Add(tb)
        tb.Focus()
        Application.DoEvents()
        pb.Invalidate()
        Painted(pb).Dispose()
        Assert.True(tb.Focused)
        Close(pb)
    End Sub

    <Fact>
    Public Sub AlphaAndCommentKeepThePartOnScreen()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzImageFile = MakeImage("kept.png", 300, 300, Color.Red)
        pb.OzDisplayRectangle = New Rectangle(0, 0, 20, 20)
        pb.OzAlpha = 0.99F
        ' Setting OzAlpha keeps the scale of 5 that the display rectangle set, and the blue corner
        ' stays at the top left.
        Assert.Equal(5.0F, pb.OzCurrentScale)
        Assert.True(Near(Painted(pb).GetPixel(2, 2), Color.Blue))
        ' Centred at scale 1, then scrolled to the blue corner by the keys.
        pb.OzCurrentScale = 1
        pb.OzAllowKeyMove = True
        ' At scale 1, the 300 px image centred in 100 px starts at -100. Five presses of each
        ' arrow key are expected to scroll it back to the corner.
        For i As Integer = 1 To 5
            Key(pb, Keys.Left)
            Key(pb, Keys.Up)
        Next
        pb.OzEnableComment = True
        Assert.True(Near(Painted(pb).GetPixel(2, 2), Color.Blue))
        Close(pb)
    End Sub

    <Fact>
    Public Sub AlphaPaintsTranslucent()
        Dim pb As OzPB = NewPB(100, 100)
        pb.BackColor = Color.White
        pb.OzImageFile = MakeImage("alpha.png", 100, 100, Color.Black)
        pb.OzAlpha = 0.5F
        Using b As Bitmap = Painted(pb)
            ' Black at alpha 0.5 over a white back colour blends to 255 x 0.5 ≈ 128 in each
            ' channel.
            Assert.True(Near(b.GetPixel(50, 50), Color.FromArgb(128, 128, 128)), b.GetPixel(50, 50).ToString)
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub CommentComesFromTheStreamFileOrTheText()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzEnableComment = True
        pb.OzEnableTooltip = True
        Dim file As String = MakeImage("commented.jpg", 100, 100, Color.Red, ImageFormat.Jpeg)
        ' An EXIF XPComment (tag 40092, bytes of UTF-16 text) right after the JPEG's SOI marker.
        Dim xp() As Byte = System.Text.Encoding.Unicode.GetBytes("xp" & Chr(0))
        Dim exif As New MemoryStream
        Dim w As New BinaryWriter(exif)
        ' A little-endian TIFF header follows the Exif signature, and the offsets below count from
        ' its "II".
        w.Write(System.Text.Encoding.ASCII.GetBytes("Exif" & Chr(0) & Chr(0) & "II*" & Chr(0)))
        ' The first IFD is at offset 8 and has one entry: tag 0x9C9C, type 1 (bytes), count
        ' xp.Length. Its value offset is 26 = 8 + 2 (entry count) + 12 (entry) + 4 (next-IFD
        ' offset 0), so the text follows directly.
        w.Write(8) : w.Write(CShort(1)) : w.Write(CUShort(&H9C9C)) : w.Write(CShort(1)) : w.Write(xp.Length) : w.Write(26) : w.Write(0) : w.Write(xp)
        Dim jpg() As Byte = IO.File.ReadAllBytes(file)
        Dim all As New List(Of Byte)(jpg.Take(2))
        ' An APP1 marker FF E1 comes next, followed by its big-endian length, which counts the two
        ' length bytes themselves.
        all.AddRange({&HFF, &HE1, CByte((exif.Length + 2) >> 8), CByte((exif.Length + 2) And &HFF)})
        all.AddRange(exif.ToArray)
        all.AddRange(jpg.Skip(2))
        IO.File.WriteAllBytes(file, all.ToArray)
        ' An NTFS alternate data stream named Comment is written on the picture file.
        IO.File.WriteAllText(file & ":Comment", "hello")
        pb.OzImageFile = file
        Dim label As Label = pb.Controls.OfType(Of Label).First
        ' The comment is expected to join the EXIF text and the stream text with a space.
        Assert.Equal("xp hello", pb.OzCommentText)
        Assert.Equal("xp hello", label.Text)
        Assert.True(label.Visible)
        pb.OzCommentColor = Color.Green
        pb.OzCommentText = "typed"
        Assert.Equal("typed", label.Text)
        ' Typed text replaces the loaded comment, and the comment colour is applied to the label.
        Assert.Equal(Color.Green, label.ForeColor)
        ' A new image drops the comment of the previous one.
        pb.OzImageFile = MakeImage("plain.png", 100, 100, Color.Red)
        Assert.Equal("", pb.OzCommentText)
        Assert.False(label.Visible)
        Close(pb)
    End Sub

    <Fact>
    Public Sub ResetRestoresDefaultsAndClearEmpties()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzAllowMenu = True
        pb.OzAllowReset = True
        Dim file As String = MakeImage("reset.png", 200, 100, Color.Red)
        pb.OzImageFile = file
        pb.OzRotateLeft = True
        pb.OzAlignTop = True
        pb.OzInnerFit = True
        ' Reset is expected to undo the turn, the alignment and the inner fit, and to update the
        ' menu check marks. Back at centred outer fit, the 50 px high image leaves 25 px above it.
        Menu(pb, "リセット").PerformClick()
        Assert.False(pb.OzRotateLeft)
        Assert.False(Menu(pb, "左に回転").Checked)
        Assert.True(pb.OzOuterFit)
        Assert.True(Menu(pb, "アウターフィット").Checked)
        Assert.Equal(New Size(200, 100), pb.OzImageSize)
        Assert.Equal(0.5F, pb.OzCurrentScale)
        Assert.Equal(25, pb.OzSpaceTop)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Red))
        End Using
        pb.Clear()
        Assert.Equal("", pb.OzImageFile)
        Using b As Bitmap = Painted(pb)
            Assert.False(Near(b.GetPixel(50, 50), Color.Red))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub MenuShowsTheAllowedItemsAndPastesText()
        Dim pb As OzPB = NewPB(100, 100)
        ' No context menu exists until OzAllowMenu is set. Its items are then available only as
        ' allowed: reset stays hidden and clear is shown.
        Assert.Null(pb.ContextMenuStrip)
        pb.OzAllowMenu = True
        pb.OzAllowClear = True
        pb.OzAllowPaste = True
        Assert.False(Menu(pb, "リセット").Available)
        Assert.True(Menu(pb, "クリア").Available)
        pb.OzImageFile = MakeImage("menu.png", 100, 100, Color.Red)
        Clipboard.SetText("from clipboard")
        Menu(pb, "クリップボードから貼付け").PerformClick()
        Assert.Equal("from clipboard", pb.OzCommentText)
        Menu(pb, "クリア").PerformClick()
        Assert.Equal("", pb.OzImageFile)
        Close(pb)
    End Sub

    <Fact>
    Public Sub DroppedFileShowsOnceAndNormalDropLeavesItToTheHost()
        Dim pb As OzPB = NewPB(100, 100)
        Dim count As Integer = 0
        AddHandler pb.OzImageFileChanged, Sub(s, e) count += 1
        ' A designer sets the properties inside BeginInit/EndInit.
        CType(pb, ComponentModel.ISupportInitialize).BeginInit()
        pb.OzNormalDrop = False
        CType(pb, ComponentModel.ISupportInitialize).EndInit()
        ' OzNormalDrop is set inside the initialisation block and again after EndInit. The drop
        ' below must then load the file exactly once, counted by one event.
        pb.OzNormalDrop = False
        Dim data As New DataObject(DataFormats.FileDrop, New String() {MakeImage("drop.png", 100, 100, Color.Lime)})
        ' Raise calls the protected OnDragDrop directly, with key state and position 0.
        Raise(pb, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal(1, count)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(50, 50), Color.Lime))
        End Using
        pb.OzNormalDrop = True
        Raise(pb, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        ' With OzNormalDrop on, the control leaves the drop alone, so no second event is raised.
        Assert.Equal(1, count)
        Close(pb)
    End Sub

    <Fact>
    Public Sub ArrowKeysScrollALargePicture()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzOuterFit = False
        pb.OzAlignLeft = True
        pb.OzAlignTop = True
        ' Without outer fit, the 300 x 300 image shows at scale 1, larger than the control, from
        ' its top left corner.
        pb.OzImageFile = MakeImage("large.png", 300, 300, Color.Red)
        Key(pb, Keys.Right)
        Using b As Bitmap = Painted(pb)
            ' OzAllowKeyMove is still off, so the arrow key moved nothing.
            Assert.True(Near(b.GetPixel(2, 2), Color.Blue))
        End Using
        pb.OzAllowKeyMove = True
        Key(pb, Keys.Right)
        Key(pb, Keys.Left)
        Key(pb, Keys.Left)
        ' The picture cannot scroll past its left edge, so after Right and then Left twice the
        ' corner is still blue.
        Assert.True(Near(Painted(pb).GetPixel(2, 2), Color.Blue))
        Key(pb, Keys.Down)
        Using b As Bitmap = Painted(pb)
            ' Down scrolls the blue corner off the top, so (2, 2) shows red.
            Assert.True(Near(b.GetPixel(2, 2), Color.Red))
        End Using
        Close(pb)
    End Sub
End Class
