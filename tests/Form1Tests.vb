Imports OzTNLV
Imports OzDirTV

''' <summary>
''' The test program's window as test.exe starts it: the tree, the thumbnail list and the picture
''' joined by Form1's handlers, with its status text.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each Fact, so each test gets a fresh Form1, and
    ''' Dispose below closes it.
    ''' </summary>
    Private ReadOnly f As New test.Form1
    ''' <summary>
    ''' Each text the status label takes is added in order, so a test can compare the whole run of
    ''' messages or only the last one.
    ''' </summary>
    Private ReadOnly status As New List(Of String)

    Public Sub New()
        f.TopMost = False
        ' The form is shown and pumped first, so its handles exist and its start-up handlers have
        ' run. The handler is attached only after that, so start-up texts are never recorded.
        f.Show()
        Application.DoEvents()
        AddHandler StatusLabel.TextChanged, Sub(s, e) status.Add(StatusLabel.Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Dispose()
    End Sub

    Private Function Find(Of T As Control)(ByVal name As String) As T
        ' Nested controls are searched too, and the first match by Name is taken. A name that
        ' matches nothing gives an empty array, so indexing it throws.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function
    Private ReadOnly Property LV As OzTNLV.OzTNLV
        Get
            Return Find(Of OzTNLV.OzTNLV)("_LV")
        End Get
    End Property
    Private ReadOnly Property TV As OzDirTreeView
        Get
            Return Find(Of OzDirTreeView)("_TV")
        End Get
    End Property
    Private ReadOnly Property StatusLabel As ToolStripItem
        Get
            ' The status text is a ToolStripItem, not a Control, so Controls.Find cannot reach it.
            ' The strip is found first, and the item is then looked up by name in its Items.
            Return Find(Of StatusStrip)("_Sts").Items("_StsMsg")
        End Get
    End Property

    ''' <summary>
    ''' A folder with a red, a green and a blue picture, a PPM, a text file and a sub-folder.
    ''' </summary>
    Private Function Folder(ByVal name As String) As String
        ' An existing folder is deleted with its contents, so files left from an earlier run
        ' cannot change the item counts the tests expect.
        Dim d As String = Path.Combine(Dir, name)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(Path.Combine(d, "sub"))
        ' MakeImage joins its name to Dir itself. The files are written out of order and with
        ' mixed-case extensions, yet they are expected to be listed in name order.
        MakeImage(Path.Combine(name, "b.PNG"), 60, 60, Color.Lime)
        MakeImage(Path.Combine(name, "a.png"), 60, 60, Color.Red)
        MakeImage(Path.Combine(name, "c.bmp"), 60, 60, Color.Blue, Imaging.ImageFormat.Bmp)
        ' The text file and the sub-folder are left out of the list, so four items are expected:
        ' three pictures and the PPM.
        File.Copy(New OzSpiTests().MakePpm("form.ppm", "P6"), Path.Combine(d, "d.ppm"))
        File.WriteAllText(Path.Combine(d, "e.txt"), "not a picture")
        Return d
    End Function

    ''' <summary>
    ''' Selects an item as a click does: it becomes selected and focused.
    ''' </summary>
    Private Sub Click(ByVal i As Integer, Optional ByVal add As Boolean = False)
        ' Without add, the earlier selection is dropped first, as with a plain click. With add,
        ' the item joins the selection, as with a Ctrl-click.
        If add = False Then LV.SelectedIndices.Clear()
        LV.Items(i).Selected = True
        LV.Items(i).Focused = True
        ' Pumping lets the selection notifications run, so the status text is current when the
        ' test reads it.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The list draws its items itself, which DrawToBitmap does not show: the screen is read.
    ''' </summary>
    Private Function OnScreen(ByVal c As Control, ByVal p As Point) As Color
        Application.DoEvents()
        Using b As New Bitmap(1, 1)
            Using g As Graphics = Graphics.FromImage(b)
                ' One screen pixel at p is copied, after p is turned from client to screen
                ' coordinates. The form must be shown and uncovered for this to read the list.
                g.CopyFromScreen(c.PointToScreen(p), Point.Empty, New Size(1, 1))
            End Using
            Return b.GetPixel(0, 0)
        End Using
    End Function

    <Fact>
    Public Sub StartsWithTheThreeOptionsChecked()
        Assert.True(Find(Of CheckBox)("_ChkB_ChkB").Checked AndAlso Find(Of CheckBox)("_ChkB_Multi").Checked AndAlso Find(Of CheckBox)("_ChkB_Virt").Checked)
        Assert.True(LV.OzCheckBox)
        Assert.True(LV.MultiSelect)
        Assert.Equal(Orientation.Vertical, Find(Of SplitContainer)("_SC1").Orientation)
        Assert.Equal(Directory.GetLogicalDrives(), TV.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
        Assert.Equal(0, LV.VirtualListSize)
        Assert.Null(TV.SelectedNode)
    End Sub

    <Fact>
    Public Sub ChoosingAFolderListsItsPictures()
        Dim d As String = Folder("form")
        TV.OzSelectedDirectory = d
        Assert.Equal(d, TV.OzSelectedDirectory)
        ' Exactly two messages are expected: first the folder change, then the finished list with
        ' its count of 4.
        Assert.Equal({" ディレクトリ変更 " & d, " ListView作成完了 (4)"}, status.ToArray)
        Assert.Equal({"a.png", "b.PNG", "c.bmp", "d.ppm"}, Enumerable.Range(0, 4).Select(Function(i) LV.Items(i).Text).ToArray)
        TV.OzSelectedDirectory = Path.Combine(d, "sub")
        Assert.Equal(" ListViewは空です", status.Last)
        ' A folder that does not exist selects nothing and lists nothing.
        TV.OzSelectedDirectory = Path.Combine(d, "missing")
        ' The sub-folder chosen before stays the selected directory.
        Assert.Equal(Path.Combine(d, "sub"), TV.OzSelectedDirectory)
        LV.OzDirectory = Path.Combine(d, "missing")
        Assert.Equal(" ListViewは空です", status.Last)
    End Sub

    <Fact>
    Public Sub FolderShortcutListsItsTarget()
        Dim target As String = Folder("target")
        Dim d As String = Path.Combine(Dir, "links")
        Directory.CreateDirectory(d)
        ' The shortcut names the target folder. Choosing its node is expected to list the target's
        ' pictures, each with the full target path as its tooltip.
        WriteLink(Path.Combine(d, "pics.lnk"), target)
        TV.OzSelectedDirectory = d
        ' Expanding fills in the node's children first. Single throws unless exactly one child is
        ' the shortcut.
        TV.SelectedNode.Expand()
        TV.SelectedNode = TV.SelectedNode.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "pics.lnk")
        Assert.Equal(" ListView作成完了 (4)", status.Last)
        Assert.Equal(Path.Combine(target, "a.png"), LV.Items(0).ToolTipText)
    End Sub

    <Fact>
    Public Sub ZipPictureShowsWhenClickedAfterTheCurrentItemIsReported()
        Dim zip As String = MakeZip("form.zip", MakeImage("z1.png", 60, 60, Color.Red), MakeImage("z2.png", 60, 60, Color.Lime))
        ' The zip file itself serves as the directory, and its entries are reported as zip::entry.
        TV.OzSelectedDirectory = zip
        Assert.Equal(" ListView作成完了 (2)", status.Last)
        status.Clear()
        Click(1)
        ' The item is reported as current before it is reported as selected.
        Assert.Equal({" 現在のアイテムは 1 " & zip & "::z2.png です", " インデックス 1 の " & zip & "::z2.png が選択されました"}, status.ToArray)
        Dim pb As OzPB = Find(Of OzPB)("_PB")
        Assert.Equal(zip & "::z2.png", pb.OzImageFile)
        Using b As Bitmap = Painted(pb)
            ' The centre pixel is lime because item 1 is the lime picture z2.png.
            Assert.True(Near(b.GetPixel(pb.Width \ 2, pb.Height \ 2), Color.Lime))
        End Using
    End Sub

    <Fact>
    Public Sub SecondClickedItemIsReportedAndClearingSaysNoneIsSelected()
        TV.OzSelectedDirectory = Folder("multi")
        Click(0)
        ' Item 2 is added to item 0, so both stay selected and only the later one is reported.
        Click(2, True)
        Assert.Equal({0, 2}, LV.SelectedIndices.Cast(Of Integer).ToArray)
        Assert.Equal(" インデックス 2 の " & Path.Combine(Dir, "multi", "c.bmp") & " が選択されました", status.Last)
        LV.SelectedIndices.Clear()
        Application.DoEvents()
        Assert.Equal(" 選択されていません", status.Last)
    End Sub

    <Fact>
    Public Sub AnotherFolderAfterAPickEndsInItsCount()
        Dim d As String = Folder("picked")
        Dim other As String = Folder("other")
        TV.OzSelectedDirectory = d
        Click(1)
        status.Clear()
        TV.OzSelectedDirectory = other
        Application.DoEvents()
        ' The cleared selection is reported once, before the new folder.
        Assert.Equal({" 選択されていません", " ディレクトリ変更 " & other, " ListView作成完了 (4)"}, status.ToArray)
    End Sub

    <Fact>
    Public Sub HiddenButtonsSelectAndDeselectTheThirdItem()
        TV.OzSelectedDirectory = Folder("buttons")
        ' Calling OnClick runs the buttons' Click handlers directly, without the buttons having to
        ' be shown.
        Raise(Find(Of Button)("_B1"), "OnClick", EventArgs.Empty)
        Assert.True(LV.SelectedIndices.Contains(2))
        Raise(Find(Of Button)("_B2"), "OnClick", EventArgs.Empty)
        Assert.False(LV.SelectedIndices.Contains(2))
    End Sub

    <Fact>
    Public Sub UncheckedOptionsHideCheckBoxesAllowOneSelectionAndStackThePanes()
        TV.OzSelectedDirectory = Folder("options")
        ' This point is 8 px inside item 0's rectangle, where its check box is drawn.
        Dim box As New Point(LV.GetItemRect(0).X + 8, LV.GetItemRect(0).Y + 8)
        Dim before As Color = OnScreen(LV, box)
        ' A press on the box is expected to change what is drawn there.
        Raise(LV, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, box.X, box.Y, 0))
        Assert.NotEqual(before, OnScreen(LV, box))
        Find(Of CheckBox)("_ChkB_ChkB").Checked = False
        Find(Of CheckBox)("_ChkB_Multi").Checked = False
        Find(Of CheckBox)("_ChkB_Virt").Checked = False
        Assert.False(LV.OzCheckBox)
        Assert.NotEqual(before, OnScreen(LV, box))
        Click(0)
        Click(1, True)
        ' With the options off, adding item 1 replaces item 0, so only one item stays selected.
        Assert.Equal({1}, LV.SelectedIndices.Cast(Of Integer).ToArray)
        Assert.Equal(Orientation.Horizontal, Find(Of SplitContainer)("_SC1").Orientation)
        Assert.Equal(ListViewAlignment.Left, LV.Alignment)
    End Sub
End Class
