Imports System.IO

Namespace OzDirTV

    ''' <summary>
    ''' Folder tree over the machine's drives. A node lists its sub-folders when it is expanded; with
    ''' OzEnableZip .zip files are nodes too, and a shortcut to a folder is a node that reports its
    ''' target.
    ''' </summary>
    Public Class OzDirTreeView
        Inherits TreeView

        Public Event OzDirectoryChanged(ByVal sender As Object, ByVal e As OzDirectoryChangedEventArgs)

        Private _EnableZip As Boolean
        Private _EnableHover As Boolean
        Private _EnableThumb As Boolean
        Private _Shell As New IWshRuntimeLibrary.WshShell

        Public Sub New()
            For Each _Drive As String In Directory.GetLogicalDrives
                Nodes.Add(_NewNode(_Drive, _Drive, Nothing))
            Next
        End Sub

        ''' <summary>
        ''' TreeView hides AutoSizeMode; the designer sets it, so Control's own value serves.
        ''' </summary>
        Public Property AutoSizeMode() As AutoSizeMode
            Get
                Return GetAutoSizeMode()
            End Get
            Set(ByVal Value As AutoSizeMode)
                SetAutoSizeMode(Value)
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
        Public Property OzEnableHover() As Boolean
            Get
                Return _EnableHover
            End Get
            Set(ByVal Value As Boolean)
                _EnableHover = Value
            End Set
        End Property
        Public Property OzEnableThumb() As Boolean
            Get
                Return _EnableThumb
            End Get
            Set(ByVal Value As Boolean)
                _EnableThumb = Value
            End Set
        End Property
        ''' <summary>
        ''' The selected node's path. Setting an existing folder or .zip expands the tree down to it
        ''' and selects it; a path that does not exist is ignored.
        ''' </summary>
        Public Property OzSelectedDirectory() As String
            Get
                If SelectedNode Is Nothing Then Return Nothing
                Return CStr(SelectedNode.Tag)
            End Get
            Set(ByVal Value As String)
                Try
                    If Value Is Nothing OrElse (Directory.Exists(Value) = False AndAlso File.Exists(Value) = False) Then Exit Property
                    Dim _Node As TreeNode = _FindNode(Nodes, Path.GetFullPath(Value))
                    If _Node IsNot Nothing Then SelectedNode = _Node
                Catch ex As Exception
                    _LogOut(ex)
                End Try
            End Set
        End Property
        ''' <summary>
        ''' The drive of the selected node. Setting a drive selects its root node.
        ''' </summary>
        Public Property OzSelectedDrive() As String
            Get
                If SelectedNode Is Nothing Then Return Nothing
                Dim _Root As TreeNode = SelectedNode
                Do While _Root.Parent IsNot Nothing
                    _Root = _Root.Parent
                Loop
                Return CStr(_Root.Tag)
            End Get
            Set(ByVal Value As String)
                Try
                    If Value Is Nothing Then Exit Property
                    For Each _Root As TreeNode In Nodes
                        If CStr(_Root.Tag).TrimEnd(Path.DirectorySeparatorChar) = Value.TrimEnd(Path.DirectorySeparatorChar) Then SelectedNode = _Root
                    Next
                Catch ex As Exception
                    _LogOut(ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Tag is the node's path. A folder gets a placeholder child, so it can be expanded before
        ''' its sub-folders are read. _Link is the target of a shortcut node.
        ''' </summary>
        Private Function _NewNode(ByVal _Text As String, ByVal _Path As String, ByVal _Link As String) As TreeNode
            Dim _Node As New TreeNode(_Text)
            _Node.Tag = _Path
            _Node.Name = _Link
            _Node.ToolTipText = If(_Link, _Path)
            If _Link IsNot Nothing OrElse Directory.Exists(_Path) Then _Node.Nodes.Add("")
            Return _Node
        End Function

        ''' <summary>
        ''' Walks down from the roots to _Path, expanding each node on the way.
        ''' </summary>
        Private Function _FindNode(ByVal _List As TreeNodeCollection, ByVal _Path As String) As TreeNode
            For Each _Node As TreeNode In _List
                Dim _NodePath As String = CStr(_Node.Tag)
                If String.Equals(_NodePath, _Path, StringComparison.OrdinalIgnoreCase) Then Return _Node
                Dim _Prefix As String = _NodePath.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                If _Path.StartsWith(_Prefix, StringComparison.OrdinalIgnoreCase) AndAlso _Node.Name = "" Then
                    _Node.Expand()
                    Return _FindNode(_Node.Nodes, _Path)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the sub-folders, .zip files (with OzEnableZip) and shortcuts to folders of the node
        ''' the first time it is expanded. A shortcut lists its target's content.
        ''' </summary>
        Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
            Try
                If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Tag Is Nothing Then
                    e.Node.Nodes.Clear()
                    Dim _Dir As String = If(e.Node.Name <> "", e.Node.Name, CStr(e.Node.Tag))
                    Dim _Dirs As String() = Directory.GetDirectories(_Dir)
                    Array.Sort(_Dirs, StringComparer.OrdinalIgnoreCase)
                    For Each _Sub As String In _Dirs
                        e.Node.Nodes.Add(_NewNode(Path.GetFileName(_Sub), _Sub, Nothing))
                    Next
                    Dim _Files As String() = Directory.GetFiles(_Dir)
                    Array.Sort(_Files, StringComparer.OrdinalIgnoreCase)
                    For Each _File As String In _Files
                        Dim _Ext As String = Path.GetExtension(_File).ToLower
                        If _Ext = ".zip" AndAlso _EnableZip = True Then
                            e.Node.Nodes.Add(_NewNode(Path.GetFileName(_File), _File, Nothing))
                        ElseIf _Ext = ".lnk" Then
                            Dim _Target As String = CType(_Shell.CreateShortcut(_File), IWshRuntimeLibrary.IWshShortcut).TargetPath
                            If Directory.Exists(_Target) Then e.Node.Nodes.Add(_NewNode(Path.GetFileName(_File), _File, _Target))
                        End If
                    Next
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
            MyBase.OnBeforeExpand(e)
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            Try
                Dim _Args As New OzDirectoryChangedEventArgs
                _Args.SelectedDirectory = CStr(e.Node.Tag)
                _Args.DirectoryLink = (e.Node.Name <> "")
                If _Args.DirectoryLink = True Then _Args.LinkDirectory = e.Node.Name
                RaiseEvent OzDirectoryChanged(Me, _Args)
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Sub

        Public Sub _LogOut(ByVal _OutEx As Exception)
            Debug.WriteLine("[" & _OutEx.Message & "]")
        End Sub
    End Class

    Public Class OzDirectoryChangedEventArgs
        Inherits EventArgs
        Public Property SelectedDirectory As String
        Public Property DirectoryLink As Boolean
        Public Property LinkDirectory As String
    End Class

End Namespace
