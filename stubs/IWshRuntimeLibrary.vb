' Stand-in for the COM library "Windows Script Host Object Model" (IWshRuntimeLibrary), which is
' not to be had here. Only what App calls: WshShell.CreateShortcut and IWshShortcut.TargetPath,
' read from the .lnk file itself (Shell Link format: LinkInfo's LocalBasePath and
' CommonPathSuffix).
Imports System.IO
Imports System.Text

Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New IWshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Private _TargetPath As String = ""

        Public Sub New(ByVal _Link As String)
            If Not File.Exists(_Link) Then Exit Sub
            Dim _Buf() As Byte = File.ReadAllBytes(_Link)
            ' A header of 0x4C bytes; LinkFlags at 0x14: bit 0 HasLinkTargetIDList, bit 1 HasLinkInfo.
            If _Buf.Length < &H4C OrElse BitConverter.ToInt32(_Buf, 0) <> &H4C Then Exit Sub
            Dim _Flags As Integer = BitConverter.ToInt32(_Buf, &H14)
            Dim _Pos As Integer = &H4C
            If (_Flags And 1) <> 0 Then _Pos += 2 + BitConverter.ToUInt16(_Buf, _Pos)
            If (_Flags And 2) = 0 OrElse _Pos + 28 > _Buf.Length Then Exit Sub
            ' LinkInfoFlags bit 0: VolumeIDAndLocalBasePath.
            If (BitConverter.ToInt32(_Buf, _Pos + 8) And 1) = 0 Then Exit Sub
            _TargetPath = _ReadString(_Buf, _Pos + BitConverter.ToInt32(_Buf, _Pos + 16)) &
                _ReadString(_Buf, _Pos + BitConverter.ToInt32(_Buf, _Pos + 24))
        End Sub

        Public ReadOnly Property TargetPath() As String
            Get
                Return _TargetPath
            End Get
        End Property

        ''' <summary>
        ''' A NUL-terminated string in the system code page, as LinkInfo stores its paths.
        ''' </summary>
        Private Shared Function _ReadString(ByVal _Buf() As Byte, ByVal _Start As Integer) As String
            Dim _End As Integer = Array.IndexOf(_Buf, CByte(0), _Start)
            If _End < 0 Then _End = _Buf.Length
            Return Encoding.Default.GetString(_Buf, _Start, _End - _Start)
        End Function
    End Class

End Namespace
