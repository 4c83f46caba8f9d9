' Links a directory tree, a file list and an image pane through their events. A directory picked
' in _TV becomes _LV's OzDirectory. _LV's events then write status text to _StsMsg and pass the
' current file to _PB. _CurIdx is the shared state: the current-index handler sets it, and the
' selected-index handler reads it to choose which selected entry to report. Every handler except
' the two button clicks catches its exceptions and passes them to _LogOut.
Imports OzTNLV.OzTNLV

Imports System.Diagnostics.Debug


Public Class Form1

#Region " test "
    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _PB.OzAlignHightCenter = True
            _PB.OzAlignWidthCenter = True
            ' -1 marks that no item has been current yet, so the selected-index handler reports
            ' the first selected entry instead of searching.
            _CurIdx = -1
            ' Setting these to True runs the matching CheckedChanged handlers whenever the value
            ' actually changes, which pushes the starting options into _LV and _SC1.
            _ChkB_ChkB.Checked = True
            _ChkB_Multi.Checked = True
            _ChkB_Virt.Checked = True
            ' Marks when the form finished loading.
            _Start = Now
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub
#End Region

#Region " Test Handler "

    '//*****************************************************************************

    '//ディレクトリ変更イベント
    Private Sub _TV_OzDirectoryChanged(ByVal sender As Object, ByVal e As OzDirTV.OzDirectoryChangedEventArgs) Handles _TV.OzDirectoryChanged
        Try
            ' When the event reports a link, the link's target directory is shown rather than the
            ' node's own directory.
            If e.DirectoryLink Then
                _LV.OzDirectory = e.LinkDirectory
            Else
                _LV.OzDirectory = e.SelectedDirectory
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//*****************************************************************************

    '//ディレクトリ変更イベント
    Private Sub _LV_OzDirectoryChanged(ByVal sender As Object, ByVal e As OzTNLV.OzDirectoryChangedEventArgs) Handles _LV.OzDirectoryChanged
        Try
            _StsMsg.Text = " ディレクトリ変更 " + e.CurrentDirectory
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//*****************************************************************************

    '//ListView作成完了イベント
    Private Sub _LV_OzMakeCompleted(ByVal sender As Object, ByVal e As OzTNLV.OzMakeListViewCompletedEventArgs) Handles _LV.OzMakeListViewCompleted
        Try
            ' A Nothing file array is reported as an empty list; otherwise the file count is
            ' shown.
            If e.AllFiles Is Nothing Then
                _StsMsg.Text = " ListViewは空です"
            Else
                _StsMsg.Text = " ListView作成完了 (" + e.AllFiles.Length.ToString + ")"
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//*****************************************************************************

    '//選択されたアイテムの変更イベント
    Private Sub _LV_OzSelectedIndexChanged(ByVal sender As Object, ByVal e As OzTNLV.OzSelectedIndexChangedEventArgs) Handles _LV.OzSelectedIndexChanged
        Dim _Idx As Integer
        Try
            If e.SelectedIndex IsNot Nothing Then
                If _CurIdx = -1 Then
                    _Idx = 0
                Else
                    ' For example, with _CurIdx = 5 and SelectedIndex = {2, 5, 7}, IndexOf returns
                    ' 1, so the message shows index 5 and SelectedFile(1). If the current item is
                    ' not among the selected ones, -1 leaves the status text unchanged.
                    _Idx = Array.IndexOf(Of Integer)(e.SelectedIndex, _CurIdx)
                End If
                If _Idx > -1 Then
                    _StsMsg.Text = " インデックス " + e.SelectedIndex(_Idx).ToString + " の " + e.SelectedFile(_Idx) + " が選択されました"
                End If
            Else
                _StsMsg.Text = " 選択されていません"
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//*****************************************************************************

    '//選択されたアイテムの変更イベント
    Private Sub _LV_OzCurrentIndexChanged(ByVal sender As Object, ByVal e As OzTNLV.OzCurrentIndexChangedEventArgs) Handles _LV.OzCurrentIndexChanged
        Try
            ' The selected-index handler reads this value, so it always holds the index from the
            ' most recent current-index event.
            _CurIdx = e.CurrentIndex
            _StsMsg.Text = " 現在のアイテムは " + _CurIdx.ToString + " " + e.CurrentFile + " です"
            ' The current file is also handed to _PB to display.
            _PB.OzImageFile = e.CurrentFile
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//以下テスト

    '//*****************************************************************************

    '//ListViewをセレクトしてみる
    Private Sub _B1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _B1.Click
        ' Index 2 is the third item; the second button clears the same item.
        _LV.Items.Item(2).Selected = True
    End Sub

    Private Sub _B2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _B2.Click
        _LV.Items.Item(2).Selected = False
    End Sub

    '//*****************************************************************************

    '//PictureBoxにドロップされたファイル
    Private Sub _PB_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _PB.DragDrop
        Try
            ' FileDrop data is an array of the full paths of the dropped files; True lets the data
            ' object convert from compatible formats.
            Dim _Files() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    '//*****************************************************************************

    '//PictureBoxにドロップされるファイル
    Private Sub _PB_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _PB.DragEnter
        Try
            ' Allows a copy drop for any dragged data; if Effect stayed None, no DragDrop event
            ' would be raised.
            e.Effect = DragDropEffects.Copy
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

#Region "ListViewのマーク"

    Private Sub _ChkB_ChkB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ChkB_ChkB.CheckedChanged
        Try
            _LV.OzCheckBox = _ChkB_ChkB.Checked
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _ChkB_Multi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ChkB_Multi.CheckedChanged
        Try
            _LV.OzMultiSelect = _ChkB_Multi.Checked
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _ChkB_Virt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ChkB_Virt.CheckedChanged
        Try
            ' _SC1.Orientation and _LV.Alignment are switched as a pair, so the layout and the
            ' item flow change together.
            If _ChkB_Virt.Checked Then
                _SC1.Orientation = Orientation.Vertical
                _LV.Alignment = ListViewAlignment.Top
            Else
                _SC1.Orientation = Orientation.Horizontal
                _LV.Alignment = ListViewAlignment.Left
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub


#End Region

    '//ログ出力
    Sub _LogOut(ByVal _OutEx As Exception)
        ' Exception.ToString includes the type, message and stack trace; Debug.WriteLine writes
        ' only in builds with DEBUG defined.
        Debug.WriteLine(_OutEx.ToString)
    End Sub

#End Region

    'フィールド変数

    Private _CurIdx As Integer

    ''' <summary>
    ''' Assigned once in Me_Load.
    ''' </summary>
    Private _Start As Date
    Private _End As Date
    Delegate Sub _Dlg()
End Class
