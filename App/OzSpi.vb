Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace OzSPI

    ''' <summary>
    ''' Reads images through the Susie import plug-ins (*.spi, API "00IN") that lie in the folder this
    ''' assembly is loaded from. OzPB lists their extensions next to its own and hands them the
    ''' files it cannot read itself.
    ''' </summary>
    Public Class OzSpi
        Public Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
        Public Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
        Public Declare Function FreeLibrary Lib "kernel32.dll" (ByVal hLibModule As IntPtr) As Integer
        Public Declare Function LocalLock Lib "kernel32.dll" (ByVal hMem As IntPtr) As IntPtr
        Public Declare Function LocalUnlock Lib "kernel32.dll" (ByVal hMem As IntPtr) As Integer
        Public Declare Function LocalFree Lib "kernel32.dll" (ByVal hMem As IntPtr) As IntPtr

        Private Delegate Function _GetPluginInfo(ByVal infono As Integer, ByVal buf As StringBuilder, ByVal buflen As Integer) As Integer
        ''' <summary>
        ''' dw is the first 2 KB of the file.
        ''' </summary>
        Private Delegate Function _IsSupported(ByVal filename As String, ByVal dw() As Byte) As Integer
        ''' <summary>
        ''' flag 0: buf is the file name and len the offset of the image in it. The two handles are
        ''' local memory holding the BITMAPINFO and the bits.
        ''' </summary>
        Private Delegate Function _GetPicture(ByVal buf As String, ByVal len As IntPtr, ByVal flag As Integer, ByRef pHBInfo As IntPtr, ByRef pHBm As IntPtr, ByVal lpPrgressCallback As IntPtr, ByVal lData As IntPtr) As Integer

        Private _Plugins As New List(Of IntPtr)
        Private _ExtList As New List(Of String)

        Public Sub New()
            Dim _Dir As String = Path.GetDirectoryName(GetType(OzSpi).Assembly.Location)
            Dim _Buf As New StringBuilder(256)
            For Each _File As String In Directory.GetFiles(_Dir, "*.spi")
                Dim _hMod As IntPtr = LoadLibrary(_File)
                If _hMod = IntPtr.Zero Then Continue For
                Dim _Info As IntPtr = GetProcAddress(_hMod, "GetPluginInfo")
                If _Info = IntPtr.Zero Then
                    FreeLibrary(_hMod)
                    Continue For
                End If
                Dim _GetInfo As _GetPluginInfo = CType(Marshal.GetDelegateForFunctionPointer(_Info, GetType(_GetPluginInfo)), _GetPluginInfo)
                If _GetInfo(0, _Buf, _Buf.Capacity) = 0 OrElse _Buf.ToString <> "00IN" Then
                    FreeLibrary(_hMod)
                    Continue For
                End If
                _Plugins.Add(_hMod)
                ' Info 2n+2 holds the patterns of a format, such as "*.jpg;*.jpeg".
                Dim _No As Integer = 2
                Do While _GetInfo(_No, _Buf, _Buf.Capacity) > 0
                    For Each _Ptn As String In _Buf.ToString.Split(";"c)
                        Dim _Ext As String = Path.GetExtension(_Ptn.Trim).ToLower
                        If _Ext <> "" AndAlso _ExtList.Contains(_Ext) = False Then _ExtList.Add(_Ext)
                    Next
                    _No += 2
                Loop
            Next
        End Sub

        ''' <summary>
        ''' Extensions the plug-ins read, lower case with the dot.
        ''' </summary>
        Public ReadOnly Property OzExtensions() As String()
            Get
                Return _ExtList.ToArray
            End Get
        End Property

        ''' <summary>
        ''' True when at least one import plug-in was found.
        ''' </summary>
        Public ReadOnly Property OzEnabled() As Boolean
            Get
                Return _Plugins.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Decodes the file with the first plug-in that supports it; Nothing when none does.
        ''' </summary>
        Public Function GetPicture(ByVal _File As String) As Image
            Dim _Head(2047) As Byte
            Dim _hInfo, _hBm As IntPtr
            Using _FS As New FileStream(_File, FileMode.Open, FileAccess.Read)
                _FS.Read(_Head, 0, _Head.Length)
            End Using
            For Each _hMod As IntPtr In _Plugins
                Dim _IsSup As _IsSupported = CType(Marshal.GetDelegateForFunctionPointer(GetProcAddress(_hMod, "IsSupported"), GetType(_IsSupported)), _IsSupported)
                If _IsSup(_File, _Head) = 0 Then Continue For
                Dim _GetPic As _GetPicture = CType(Marshal.GetDelegateForFunctionPointer(GetProcAddress(_hMod, "GetPicture"), GetType(_GetPicture)), _GetPicture)
                If _GetPic(_File, IntPtr.Zero, 0, _hInfo, _hBm, IntPtr.Zero, IntPtr.Zero) <> 0 Then Continue For
                Try
                    Return _ToImage(LocalLock(_hInfo), LocalLock(_hBm))
                Finally
                    LocalUnlock(_hInfo)
                    LocalUnlock(_hBm)
                    LocalFree(_hInfo)
                    LocalFree(_hBm)
                End Try
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Puts a BMP file header in front of the BITMAPINFO and the bits, so GDI+ reads every bit
        ''' depth, palette and row order the plug-in may hand back.
        ''' </summary>
        Private Function _ToImage(ByVal _pInfo As IntPtr, ByVal _pBits As IntPtr) As Image
            Dim _HeadSize As Integer = Marshal.ReadInt32(_pInfo, 0)
            Dim _Width As Integer = Marshal.ReadInt32(_pInfo, 4)
            Dim _Height As Integer = Math.Abs(Marshal.ReadInt32(_pInfo, 8))
            Dim _BitCount As Integer = Marshal.ReadInt16(_pInfo, 14)
            Dim _Colors As Integer = Marshal.ReadInt32(_pInfo, 32)
            If _Colors = 0 AndAlso _BitCount <= 8 Then _Colors = 1 << _BitCount
            Dim _InfoSize As Integer = _HeadSize + _Colors * 4
            Dim _BitsSize As Integer = ((_Width * _BitCount + 31) \ 32) * 4 * _Height
            Dim _Bmp(14 + _InfoSize + _BitsSize - 1) As Byte
            _Bmp(0) = AscW("B"c)
            _Bmp(1) = AscW("M"c)
            BitConverter.GetBytes(_Bmp.Length).CopyTo(_Bmp, 2)
            BitConverter.GetBytes(14 + _InfoSize).CopyTo(_Bmp, 10)
            Marshal.Copy(_pInfo, _Bmp, 14, _InfoSize)
            Marshal.Copy(_pBits, _Bmp, 14 + _InfoSize, _BitsSize)
            Using _Img As Image = Image.FromStream(New MemoryStream(_Bmp))
                Return New Bitmap(_Img)
            End Using
        End Function
    End Class

End Namespace
