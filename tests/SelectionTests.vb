''' <summary>
''' Rectangle selection on OzPB is checked by sending presses, moves and releases through Drag and
''' reading the rectangles that OzSelectedRectangleChanged reports. Selecting sets up a 200 x 100
''' lime picture at scale 1 in a control of the same size, so control and image coordinates agree
''' unless a test zooms or scrolls. A worker reports releases through Invoke, so DragSelect pumps
''' messages until the list grows. WaitFor's five-second limit turns a lost report into a failed
''' assertion.
''' </summary>
Public Class SelectionTests
    ''' <summary>
    ''' A 200 x 100 lime picture at scale 1 with selection on; rects collects what is reported.
    ''' </summary>
    Private Function Selecting(ByVal rects As List(Of Rectangle)) As OzPB
        Dim pb As OzPB = NewPB(200, 100)
        pb.OzAllowSelect = True
        pb.OzImageFile = MakeImage("select.png", 200, 100, Color.Lime)
        AddHandler pb.OzSelectedRectangleChanged, Sub(s, e) rects.Add(e.SelectedRectangle)
        Return pb
    End Function

    Private Function DragSelect(ByVal pb As OzPB, ByVal rects As List(Of Rectangle), ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Rectangle
        ' The count is taken before the drag, so the wait sees a new report even when it equals
        ' the previous one.
        Dim n As Integer = rects.Count
        Drag(pb, x1, y1, x2, y2)
        Assert.True(WaitFor(Function() rects.Count > n))
        Return rects.Last
    End Function

    <Fact>
    Public Sub DragMakesTheSelectionWithFrameAndGrips()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        pb.OzGripHandleColor = Color.Blue
        ' Dragged up and to the left.
        Assert.Equal(New Rectangle(50, 20, 100, 60), DragSelect(pb, rects, 150, 80, 50, 20))
        ' The press at (150, 80) and release at (50, 20) are normalised to left 50, top 20, 100 x
        ' 60, and the selected image has that size.
        Assert.Equal(New Size(100, 60), pb.OzSelectedImage.Size)
        Using b As Bitmap = Painted(pb)
            ' These are exact ARGB checks. The frame is red on its top edge, and the grips just
            ' outside the two corners take the blue grip colour.
            Assert.Equal(Color.Red.ToArgb, b.GetPixel(70, 20).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, b.GetPixel(48, 18).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, b.GetPixel(151, 81).ToArgb)
        End Using
        ' A release where the press began discards it.
        Drag(pb, 30, 30, 30, 30)
        Assert.Equal(New Rectangle(0, 0, 0, 0), rects.Last)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(100, 20), Color.Lime))
        End Using
        Close(pb)
    End Sub

    <Fact>
    Public Sub ReleasesWhileTheWorkerIsBusyAreServedByTheirOwnControl()
        Dim rectsA As New List(Of Rectangle)
        Dim rectsB As New List(Of Rectangle)
        Dim a As OzPB = Selecting(rectsA)
        Dim b As OzPB = Selecting(rectsB)
        ' Nothing is pumped, so b's worker waits in the Invoke of its first report while b's
        ' second release and a's release arrive.
        Drag(b, 10, 10, 40, 40, False)
        ' This gives b's worker time to reach its blocked Invoke before the next releases arrive.
        Threading.Thread.Sleep(200)
        Drag(b, 100, 50, 150, 80, False)
        Drag(a, 20, 20, 60, 50, False)
        ' Once messages are pumped, each report reaches the list of the control that got the
        ' release: b's second rectangle and a's only one.
        Assert.True(WaitFor(Function() rectsB.Count = 2 AndAlso rectsA.Count = 1))
        Assert.Equal(New Rectangle(100, 50, 50, 30), rectsB.Last)
        Assert.Equal(New Rectangle(20, 20, 40, 30), rectsA.Single)
        Close(a)
        Close(b)
    End Sub

    <Fact>
    Public Sub PointModeTakesTwoClicks()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        pb.OzSelectMode = OzPB._EnumSelMode._PointMode
        Drag(pb, 20, 20, 20, 20)
        ' The first click only marks a point, drawn red next to it, and reports nothing. The
        ' second click at (80, 60) then closes the rectangle from (20, 20) to (80, 60), which is
        ' 60 x 40.
        Assert.True(WaitFor(Function() Painted(pb).GetPixel(19, 19).ToArgb = Color.Red.ToArgb))
        Assert.Empty(rects)
        Assert.Equal(New Rectangle(20, 20, 60, 40), DragSelect(pb, rects, 80, 60, 80, 60))
        Close(pb)
    End Sub

    <Fact>
    Public Sub FrameMovesAndResizesInsideTheImage()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        DragSelect(pb, rects, 50, 20, 150, 80)
        ' A press inside the frame moves it by the drag, (+20, +10), to 70, 30. A later move of
        ' (+300, +250) stops at the edges: 200 - 100 = 100 and 100 - 60 = 40. Grip 4 moved by
        ' (-20, -10) then gives 80 x 50.
        Assert.Equal(New Rectangle(70, 30, 100, 60), DragSelect(pb, rects, 100, 50, 120, 60))
        ' Pushed back inside rather than cut.
        Assert.Equal(New Rectangle(100, 40, 100, 60), DragSelect(pb, rects, 100, 50, 400, 300))
        ' Grip 4, the bottom right corner, back in; grip 0, the top left one, out past the image.
        Assert.Equal(New Rectangle(100, 40, 80, 50), DragSelect(pb, rects, 200, 100, 180, 90))
        ' Grip 0 dragged to (-50, -50) stops at the image corner 0, 0, while the opposite corner
        ' stays at (180, 90).
        Assert.Equal(New Rectangle(0, 0, 180, 90), DragSelect(pb, rects, 100, 40, -50, -50))
        Close(pb)
    End Sub

    <Fact>
    Public Sub SizeAndAspectLimitsBoundTheSelectionFromItsFixedCorner()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        pb.OzMinimumWidth = 30
        pb.OzMinimumHeight = 30
        pb.OzMaximumWidth = 50
        pb.OzMaximumHeight = 40
        ' A 10 x 10 drag is raised to the 30 x 30 minimum. The next drag, from (150, 80) to (20,
        ' 10), is capped at 50 x 40 from the press, so left is 150 - 50 = 100 and top is 80 - 40 =
        ' 40.
        Assert.Equal(New Size(30, 30), DragSelect(pb, rects, 10, 10, 20, 20).Size)
        ' Dragged up and to the left: the frame grows from the press point.
        Assert.Equal(New Rectangle(100, 40, 50, 40), DragSelect(pb, rects, 150, 80, 20, 10))
        ' Grip 0 pulled outward at the maximum: the bottom right corner stays, so the frame does.
        Assert.Equal(New Rectangle(100, 40, 50, 40), DragSelect(pb, rects, 100, 40, 80, 20))
        pb.OzMaximumWidth = 0
        pb.OzMaximumHeight = 0
        pb.OzAspectRatio = 0.5F
        ' With the maxima at 0 the drag passes 50 x 40. An aspect ratio of 0.5 makes the height
        ' half the width, so a 100 x 80 drag gives 100 x 50.
        Assert.Equal(New Size(100, 50), DragSelect(pb, rects, 10, 10, 110, 90).Size)
        ' Pressed at (190, 95) and dragged to (20, 40), the width of 170 gives a height of 85,
        ' kept from the press corner, so top = 95 - 85 = 10.
        Assert.Equal(New Rectangle(20, 10, 170, 85), DragSelect(pb, rects, 190, 95, 20, 40))
        ' The height can not pass the image's: the width follows the limits _MakeAsp sets.
        Assert.Equal(New Size(190, 95), DragSelect(pb, rects, 0, 0, 190, 99).Size)
        Close(pb)
    End Sub

    <Fact>
    Public Sub ZoomAndScrollAreTakenOutOfTheRectangle()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        pb.OzAllowKeyMove = True
        pb.OzOuterFit = False
        pb.OzAlignLeft = True
        pb.OzAlignTop = True
        pb.OzCurrentScale = 2
        ' At scale 2 with the picture at the top left, control points are halved: (10, 10) to (50,
        ' 30) becomes 5, 5, 20 x 10 in the image.
        Assert.Equal(New Rectangle(5, 5, 20, 10), DragSelect(pb, rects, 10, 10, 50, 30))
        Key(pb, Keys.Right)
        ' After one Right key, (60, 60) to (100, 80) maps to x 40, y 30. The key therefore
        ' scrolled 20 control px (10 image px) across and none down.
        Assert.Equal(New Rectangle(40, 30, 20, 10), DragSelect(pb, rects, 60, 60, 100, 80))
        Close(pb)
    End Sub

    <Fact>
    Public Sub DraggingMovesALargePictureWhenNotSelecting()
        Dim pb As OzPB = NewPB(100, 100)
        pb.OzOuterFit = False
        pb.OzAlignLeft = True
        pb.OzAlignTop = True
        pb.OzImageFile = MakeImage("move.png", 300, 300, Color.Red)
        Drag(pb, 50, 50, 30, 50)
        ' Dragging 20 px to the left moves the picture, so (2, 2) shows image x 22, past the blue
        ' corner.
        Assert.True(WaitFor(Function() Near(Painted(pb).GetPixel(2, 2), Color.Red)))
        ' In hand mode a press outside a selection moves the picture too.
        pb.OzAllowSelect = True
        pb.OzAllowOuterDrag = True
        pb.OzDragOuter = True
        Drag(pb, 30, 50, 50, 50)
        Assert.True(WaitFor(Function() Near(Painted(pb).GetPixel(2, 2), Color.Blue)))
        Close(pb)
    End Sub

    <Fact>
    Public Sub DroppedSelectionShowsOnAnotherControlOnly()
        Dim rects As New List(Of Rectangle)
        Dim source As OzPB = Selecting(rects)
        DragSelect(source, rects, 0, 0, 20, 20)
        Dim target As OzPB = NewPB(100, 100)
        For Each pb As OzPB In {source, target}
            Dim data As New DataObject
            data.SetData(GetType(BitmapTransfer), New BitmapTransfer(source.OzSelectedImage))
            ' The drop carries the source's handle. The source is expected to ignore a drop from
            ' itself, while the target shows the 20 x 20 selection.
            data.SetData(GetType(IntPtr), source.Handle)
            Raise(pb, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Next
        Assert.Equal(New Size(200, 100), source.OzImageSize)
        Assert.Equal("*", target.OzImageFile)
        Assert.Equal(New Size(20, 20), target.OzImageSize)
        Using b As Bitmap = Painted(target)
            ' At outer fit the 20 x 20 image fills 100 x 100 at scale 5, so the 10 px blue corner
            ' reaches 50 px.
            Assert.True(Near(b.GetPixel(20, 20), Color.Blue))
            Assert.True(Near(b.GetPixel(80, 80), Color.Lime))
        End Using
        Close(source)
        Close(target)
    End Sub

    <Fact>
    Public Sub CopyNeedsAValidSelection()
        Dim rects As New List(Of Rectangle)
        Dim pb As OzPB = Selecting(rects)
        pb.OzAllowMenu = True
        pb.OzAllowCopyClipBoard = True
        ' Raising OnOpening makes the menu set its items' enabled state as it does when it opens.
        Raise(pb.ContextMenuStrip, "OnOpening", New ComponentModel.CancelEventArgs)
        Assert.False(Menu(pb, "クリップボードにコピー").Enabled)
        DragSelect(pb, rects, 10, 10, 50, 50)
        Raise(pb.ContextMenuStrip, "OnOpening", New ComponentModel.CancelEventArgs)
        Assert.True(Menu(pb, "クリップボードにコピー").Enabled)
        ' A drag along one row leaves no area: the selection is discarded.
        Assert.Equal(New Rectangle(0, 0, 0, 0), DragSelect(pb, rects, 60, 70, 160, 70))
        Assert.Null(pb.OzSelectedImage)
        Raise(pb.ContextMenuStrip, "OnOpening", New ComponentModel.CancelEventArgs)
        Assert.False(Menu(pb, "クリップボードにコピー").Enabled)
        Close(pb)
    End Sub
End Class
