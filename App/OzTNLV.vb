Imports System.IO

Namespace OzTNLV

    ''' <summary>
    ''' Thumbnail list of the images in a folder or a zip archive. The list is virtual and owner
    ''' drawn: thumbnail, name, a check box while OzCheckBox, and a frame in OzSelectedColor
    ''' around the selected items.
    ''' </summary>
    Public Class OzTNLV
        Inherits ListView

        ''' <summary>
        ''' Raised by _MakeList after the old list is cleared but before the new files are read. It
        ''' is raised for any non-Nothing path, including one that is neither a folder nor a .zip.
        ''' </summary>
        Public Event OzDirectoryChanged(ByVal sender As Object, ByVal e As OzDirectoryChangedEventArgs)
        ''' <summary>
        ''' Raised once at the end of every _MakeList, after VirtualListSize already matches the new
        ''' list.
        ''' </summary>
        Public Event OzMakeListViewCompleted(ByVal sender As Object, ByVal e As OzMakeListViewCompletedEventArgs)
        ''' <summary>
        ''' Raised only from _SendEvnt, and only when the focused item's index differs from _CurIdx.
        ''' </summary>
        Public Event OzCurrentIndexChanged(ByVal sender As Object, ByVal e As OzCurrentIndexChangedEventArgs)
        ''' <summary>
        ''' Raised on every _SendEvnt, even when the selection is the same as last time.
        ''' </summary>
        Public Event OzSelectedIndexChanged(ByVal sender As Object, ByVal e As OzSelectedIndexChangedEventArgs)

        ''' <summary>
        ''' The formats OzPB reads through GDI+; the Susie plug-ins add theirs.
        ''' </summary>
        Private Shared _GdiExtList As String() = {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tif", ".tiff"}

        ''' <summary>
        ''' The path last given to OzDirectory. It stays unchanged when Nothing is assigned.
        ''' </summary>
        Private _Dir As String
        ''' <summary>
        ''' Listed image paths. Index i here is virtual item i and thumbnail i in _IL. It starts
        ''' empty, so the getters and OnRetrieveVirtualItem work before the first listing.
        ''' </summary>
        Private _Files As String() = {}
        ''' <summary>
        ''' Indices of marked check boxes, kept here because a virtual, owner-drawn list keeps no
        ''' per-item state. It is cleared on each listing.
        ''' </summary>
        Private _Checked As New List(Of Integer)
        ''' <summary>
        ''' Holds exactly one thumbnail per entry of _Files, in the same order. OnDrawItem draws
        ''' thumbnails from it by item index.
        ''' </summary>
        Private _IL As New ImageList
        ''' <summary>
        ''' The plug-ins are loaded when the control is constructed, from the folder the assembly
        ''' lies in.
        ''' </summary>
        Private _SPI As New OzSPI.OzSpi
        Private _BackCol As Color = Color.White
        Private _SelCol As Color = Color.Red
        Private _ChkBox As Boolean
        Private _EnableZip As Boolean
        Private _AutoSave As Boolean
        ''' <summary>
        ''' Index last reported as current, or -1 for none. It is reset on each listing, so focusing
        ''' the same index in a new list is reported again.
        ''' </summary>
        Private _CurIdx As Integer = -1
        ''' <summary>
        ''' True between queuing a BeginInvoke and running _SendEvnt. It stops a second call being
        ''' queued and lets _MakeList flush the pending report early.
        ''' </summary>
        Private _EvntPending As Boolean

        Public Sub New()
            _IL.ImageSize = New Size(64, 64)
            _IL.ColorDepth = ColorDepth.Depth32Bit
            Me.LargeImageList = _IL
            ' In virtual mode, items come only from OnRetrieveVirtualItem up to VirtualListSize.
            ' OwnerDraw routes all painting to OnDrawItem.
            Me.VirtualMode = True
            Me.OwnerDraw = True
        End Sub

        ''' <summary>
        ''' Lists the images of that folder, or of that .zip while OzEnableZip, as
        ''' "archive::entry". Nothing is ignored.
        ''' </summary>
        Public Property OzDirectory() As String
            Get
                Return _Dir
            End Get
            Set(ByVal Value As String)
                Try
                    If Value Is Nothing Then Exit Property
                    _Dir = Value
                    ' Assigning the same path again re-reads the folder and rebuilds every
                    ' thumbnail.
                    _MakeList()
                Catch ex As Exception
                    _LogOut(ex)
                End Try
            End Set
        End Property
        Public Property OzEnableZip() As Boolean
            Get
                Return _EnableZip
            End Get
            Set(ByVal Value As Boolean)
                _EnableZip = Value
            End Set
        End Property
        Public Property OzThumbnailSize() As Size
            Get
                Return _IL.ImageSize
            End Get
            Set(ByVal Value As Size)
                ' Both _AddThumbnail and OnDrawItem read this size, so it should match the
                ' thumbnails already in the list.
                _IL.ImageSize = Value
            End Set
        End Property
        Public Property OzColorDeapth() As ColorDepth
            Get
                Return _IL.ColorDepth
            End Get
            Set(ByVal Value As ColorDepth)
                _IL.ColorDepth = Value
            End Set
        End Property
        ''' <summary>
        ''' Fills the thumbnail around the image where its sides differ from the image's.
        ''' </summary>
        Public Property OzBackColor() As Color
            Get
                Return _BackCol
            End Get
            Set(ByVal Value As Color)
                ' There is no repaint here, because this colour is burned into each thumbnail when
                ' it is made. A change shows only after the next listing.
                _BackCol = Value
            End Set
        End Property
        Public Property OzSelectedColor() As Color
            Get
                Return _SelCol
            End Get
            Set(ByVal Value As Color)
                _SelCol = Value
                ' The frame colour is read in OnDrawItem at paint time, so a repaint applies it at
                ' once.
                Invalidate()
            End Set
        End Property
        Public Property OzCheckBox() As Boolean
            Get
                Return _ChkBox
            End Get
            Set(ByVal Value As Boolean)
                _ChkBox = Value
                ' Marks in _Checked survive while the box is hidden and reappear when it is shown
                ' again.
                Invalidate()
            End Set
        End Property
        Public Property OzMultiSelect() As Boolean
            Get
                Return MultiSelect
            End Get
            Set(ByVal Value As Boolean)
                ' When this is False, SelectedIndices holds at most one index, so the selection
                ' report carries a single file.
                MultiSelect = Value
            End Set
        End Property
        Public Property OzAutoSaveThumbnail() As Boolean
            Get
                Return _AutoSave
            End Get
            Set(ByVal Value As Boolean)
                _AutoSave = Value
            End Set
        End Property
        ''' <summary>
        ''' The current file. Setting a listed file selects it and makes it current.
        ''' </summary>
        Public Property OzSelectedFile() As String
            Get
                If _CurIdx < 0 OrElse _CurIdx >= _Files.Length Then Return Nothing
                Return _Files(_CurIdx)
            End Get
            Set(ByVal Value As String)
                Try
                    ' The match is exact and case-sensitive. Zip entries need the full
                    ' "archive::entry" form.
                    Dim _Idx As Integer = Array.IndexOf(_Files, Value)
                    If Value Is Nothing OrElse _Idx = -1 Then Exit Property
                    ' Clearing first leaves only this item selected. Focusing it makes it current
                    ' once the queued _SendEvnt runs.
                    SelectedIndices.Clear()
                    Items(_Idx).Selected = True
                    Items(_Idx).Focused = True
                    EnsureVisible(_Idx)
                Catch ex As Exception
                    _LogOut(ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Reports the folder, lists its images with their thumbnails, and reports the list
        ''' (Nothing when it is empty).
        ''' </summary>
        Private Sub _MakeList()
            Dim _List As New List(Of String)
            Dim _Exts As New List(Of String)(_GdiExtList)
            ' The list is rebuilt on each listing. An extension present in both sources is
            ' harmless to Contains.
            _Exts.AddRange(_SPI.OzExtensions)
            SelectedIndices.Clear()
            ' The cleared selection belongs to the previous folder: reported now, not after the new list.
            If _EvntPending = True Then _SendEvnt()
            ' Shrinking to 0 first keeps the ListView from asking for indices while _Files and _IL
            ' are being rebuilt.
            VirtualListSize = 0
            _Checked.Clear()
            _CurIdx = -1
            _IL.Images.Clear()
            Dim _DirArgs As New OzDirectoryChangedEventArgs
            _DirArgs.CurrentDirectory = _Dir
            RaiseEvent OzDirectoryChanged(Me, _DirArgs)
            ' A .zip path with OzEnableZip off falls to Directory.Exists, which is False for a
            ' file, so the list stays empty.
            If _EnableZip = True AndAlso Path.GetExtension(_Dir).ToLower = ".zip" AndAlso File.Exists(_Dir) Then
                Using _Zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(_Dir)
                    For Each _Entry As Ionic.Zip.ZipEntry In _Zip
                        If _Entry.IsDirectory = False AndAlso _Exts.Contains(Path.GetExtension(_Entry.FileName).ToLower) Then
                            ' Entries inside sub-folders of the archive keep their inner path
                            ' after "::".
                            _List.Add(_Dir & "::" & _Entry.FileName)
                            Using _MS As New MemoryStream
                                _Entry.Extract(_MS)
                                ' Entries are always decoded through Image.FromStream, so a
                                ' plug-in format that GDI+ cannot read gets a blank thumbnail
                                ' here.
                                _AddThumbnail(_MS, Nothing)
                            End Using
                        End If
                    Next
                End Using
            ElseIf Directory.Exists(_Dir) Then
                Dim _All As String() = Directory.GetFiles(_Dir)
                ' Only files directly in the folder are listed. They are sorted the same way as
                ' the folder tree.
                Array.Sort(_All, StringComparer.OrdinalIgnoreCase)
                For Each _File As String In _All
                    If _Exts.Contains(Path.GetExtension(_File).ToLower) Then
                        _List.Add(_File)
                        _AddThumbnail(Nothing, _File)
                    End If
                Next
            End If
            _Files = _List.ToArray
            ' The size is set only after _Files and _IL are complete, so every requested index
            ' exists.
            VirtualListSize = _Files.Length
            Invalidate()
            Dim _MkArgs As New OzMakeListViewCompletedEventArgs
            ' An empty list leaves AllFiles as Nothing rather than an empty array.
            If _Files.Length > 0 Then _MkArgs.AllFiles = _Files
            RaiseEvent OzMakeListViewCompleted(Me, _MkArgs)
        End Sub

        ''' <summary>
        ''' The image scaled into OzThumbnailSize, centred on OzBackColor. An image that cannot be
        ''' read leaves a blank thumbnail, so the indices stay those of the files.
        ''' </summary>
        Private Sub _AddThumbnail(ByVal _Strm As Stream, ByVal _File As String)
            Dim _Size As Size = _IL.ImageSize
            ' Every thumbnail has this exact size, which is the one OnDrawItem uses to lay out
            ' items.
            Dim _Thumb As New Bitmap(_Size.Width, _Size.Height)
            Try
                Using _G As Graphics = Graphics.FromImage(_Thumb)
                    _G.Clear(_BackCol)
                    Dim _Img As Image
                    If _Strm IsNot Nothing Then
                        _Img = Image.FromStream(_Strm)
                    ElseIf Array.IndexOf(_GdiExtList, Path.GetExtension(_File).ToLower) > -1 Then
                        _Img = Image.FromFile(_File)
                    Else
                        ' When no plug-in accepts the file this returns Nothing. _Img.Width then
                        ' throws, the Catch handles it, and the thumbnail stays blank.
                        _Img = _SPI.GetPicture(_File)
                    End If
                    Using _Img
                        ' Example: a 200x100 image in 64x64 gives scale min(0.32, 0.64) = 0.32.
                        ' That makes W=64 and H=32, drawn at (0, 16).
                        Dim _Scale As Double = Math.Min(_Size.Width / _Img.Width, _Size.Height / _Img.Height)
                        Dim _W As Integer = CInt(_Img.Width * _Scale)
                        Dim _H As Integer = CInt(_Img.Height * _Scale)
                        _G.DrawImage(_Img, (_Size.Width - _W) \ 2, (_Size.Height - _H) \ 2, _W, _H)
                    End Using
                End Using
            Catch ex As Exception
                _LogOut(ex)
            End Try
            _IL.Images.Add(_Thumb)
        End Sub

        Protected Overrides Sub OnRetrieveVirtualItem(ByVal e As RetrieveVirtualItemEventArgs)
            ' For a folder file, IndexOf returns -1, so Substring(1) drops one character. For
            ' example, "C:\p\a.jpg" becomes ":\p\a.jpg", and GetFileName still yields "a.jpg". The
            ' image index equals the item index.
            e.Item = New ListViewItem(Path.GetFileName(_Files(e.ItemIndex).Substring(_Files(e.ItemIndex).IndexOf("::") + 2)), e.ItemIndex)
            e.Item.ToolTipText = _Files(e.ItemIndex)
            MyBase.OnRetrieveVirtualItem(e)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawListViewItemEventArgs)
            Try
                Dim _B As Rectangle = e.Bounds
                Dim _Size As Size = _IL.ImageSize
                ' Filling with the control's BackColor first erases any frame or check box from
                ' the previous paint.
                e.Graphics.FillRectangle(New SolidBrush(BackColor), _B)
                ' The thumbnail is centred horizontally 2 px from the top. The name goes below it,
                ' from thumbnail height + 4.
                _IL.Draw(e.Graphics, _B.X + (_B.Width - _Size.Width) \ 2, _B.Y + 2, e.ItemIndex)
                TextRenderer.DrawText(e.Graphics, e.Item.Text, Font, New Rectangle(_B.X, _B.Y + _Size.Height + 4, _B.Width, _B.Height - _Size.Height - 4), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.EndEllipsis)
                If _ChkBox = True Then
                    ControlPaint.DrawCheckBox(e.Graphics, _CheckRect(_B), If(_Checked.Contains(e.ItemIndex), ButtonState.Checked, ButtonState.Normal))
                End If
                ' The frame follows SelectedIndices. A 2 px pen inset by 1 px keeps it inside the
                ' item bounds.
                If SelectedIndices.Contains(e.ItemIndex) Then
                    Using _Pen As New Pen(_SelCol, 2)
                        e.Graphics.DrawRectangle(_Pen, _B.X + 1, _B.Y + 1, _B.Width - 2, _B.Height - 2)
                    End Using
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Both painting and hit-testing use this rectangle, so a click counts only where the 13 px
        ''' box is drawn, at the item's top-left corner.
        ''' </summary>
        Private Function _CheckRect(ByVal _Bounds As Rectangle) As Rectangle
            Return New Rectangle(_Bounds.X + 2, _Bounds.Y + 2, 13, 13)
        End Function

        ''' <summary>
        ''' A click on an item's check box marks or unmarks it.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' The base call runs first, so a click on the box also selects the item.
            MyBase.OnMouseDown(e)
            Try
                Dim _Item As ListViewItem = GetItemAt(e.X, e.Y)
                If _ChkBox = False OrElse _Item Is Nothing Then Exit Sub
                If _CheckRect(GetItemRect(_Item.Index)).Contains(e.Location) = False Then Exit Sub
                ' Remove returns False when the index is absent, so this one line toggles the
                ' mark.
                If _Checked.Remove(_Item.Index) = False Then _Checked.Add(_Item.Index)
                Invalidate(GetItemRect(_Item.Index))
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Virtual lists report range selections through OnVirtualItemsSelectionRangeChanged
        ''' instead. Both paths funnel into _QueueEvnt, so one click yields one report.
        ''' </summary>
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            _QueueEvnt()
        End Sub
        Protected Overrides Sub OnVirtualItemsSelectionRangeChanged(ByVal e As ListViewVirtualItemsSelectionRangeChangedEventArgs)
            MyBase.OnVirtualItemsSelectionRangeChanged(e)
            _QueueEvnt()
        End Sub

        ''' <summary>
        ''' A click changes the selection in several steps; the events go out once it has settled.
        ''' </summary>
        Private Sub _QueueEvnt()
            Try
                ' The whole view is repainted because selection frames are owner drawn and both
                ' the old and new items must be redrawn.
                Invalidate()
                If IsHandleCreated = False Then
                    ' BeginInvoke needs a window handle, so without one the report goes out
                    ' immediately.
                    _SendEvnt()
                ElseIf _EvntPending = False Then
                    _EvntPending = True
                    ' Skipped when _MakeList has already sent it.
                    BeginInvoke(New MethodInvoker(Sub() If _EvntPending = True Then _SendEvnt()))
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The focused item is the current one. Its change is reported first, so a host knows it
        ''' when the selection arrives; the selection is reported every time.
        ''' </summary>
        Private Sub _SendEvnt()
            Try
                _EvntPending = False
                ' The bound check skips a focused index left over from a previous, longer list.
                If FocusedItem IsNot Nothing AndAlso FocusedItem.Index <> _CurIdx AndAlso FocusedItem.Index < _Files.Length Then
                    _CurIdx = FocusedItem.Index
                    Dim _CurArgs As New OzCurrentIndexChangedEventArgs
                    _CurArgs.CurrentIndex = _CurIdx
                    _CurArgs.CurrentFile = _Files(_CurIdx)
                    RaiseEvent OzCurrentIndexChanged(Me, _CurArgs)
                End If
                Dim _SelArgs As New OzSelectedIndexChangedEventArgs
                If SelectedIndices.Count > 0 Then
                    Dim _Idx(SelectedIndices.Count - 1) As Integer
                    SelectedIndices.CopyTo(_Idx, 0)
                    ' Sorting makes SelectedFile follow list order. For example, Ctrl-clicking 5
                    ' and then 2 reports [2, 5].
                    Array.Sort(_Idx)
                    _SelArgs.SelectedIndex = _Idx
                    _SelArgs.SelectedFile = Array.ConvertAll(_Idx, Function(I) _Files(I))
                End If
                RaiseEvent OzSelectedIndexChanged(Me, _SelArgs)
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Sub

        Public Sub _LogOut(ByVal _OutEx As Exception)
            ' Errors are only written to debug output, and the caller carries on.
            Debug.WriteLine("[" & _OutEx.Message & "]")
        End Sub
    End Class

    Public Class OzDirectoryChangedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The folder or .zip path exactly as it was assigned to OzDirectory.
        ''' </summary>
        Public Property CurrentDirectory As String
    End Class

    Public Class OzMakeListViewCompletedEventArgs
        Inherits EventArgs
        Public Property AllFiles As String()
    End Class

    Public Class OzCurrentIndexChangedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Index into the AllFiles array of the last completed listing.
        ''' </summary>
        Public Property CurrentIndex As Integer
        Public Property CurrentFile As String
    End Class

    Public Class OzSelectedIndexChangedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Indices in ascending order. Nothing when no item is selected, not an empty array.
        ''' </summary>
        Public Property SelectedIndex As Integer()
        Public Property SelectedFile As String()
    End Class

End Namespace
