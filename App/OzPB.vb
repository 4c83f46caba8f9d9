' A PictureBox that decodes a picture from a file, a shortcut's target, an entry of a zip archive,
' the clipboard or a handed-in Bitmap, turns or flips it, scales it by a fit or an explicit scale,
' aligns or scrolls it, and lets the user draw, move, resize and drag out a selection. Data flows
' from _MakeOrgImg, which builds _OrgBMP, through _MakeModImg or _MakeModImg2, which build the
' scaled _ModBMP and the source and destination offsets, to OnPaint, which copies the visible part
' and draws the frame and grips. Most public setters store their value first but act only while
' _Inzed is True and _NoWork (and for many _NoEvnt) is False, so designer values, Reset and nested
' setter calls only store, and _InitEnd later applies them. Mouse-down records a gesture in _Sts,
' mouse-move previews it, and mouse-up pushes it onto _Q_Point for the _BGW loop, which computes
' the final rectangle or scroll and reports it back on the UI thread through the Oz...Changed
' events.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO
Imports System.ComponentModel

Partial Public Class OzPB
    Inherits PictureBox
    Implements ISupportInitialize

    ''' <summary>
    ''' Raised by _SendImgEvnt after OzImageFile has accepted a source and tried to decode it,
    ''' carrying _ImgFile as it then stands, which for a shortcut is already its target path.
    ''' </summary>
    Public Event OzImageFileChanged(ByVal sender As Object, ByVal e As OzImageFileChangedEventArgs)
    ''' <summary>
    ''' Raised from the OzDisplayRectangle setter with the rectangle as _MakeModImg2 clamped it to
    ''' the image; _SendDspRectEvnt suppresses it while _NoWork is set.
    ''' </summary>
    Public Event OzDisplayedRectangleChanged(ByVal sender As Object, ByVal e As OzDisplayedRectangleChangedEventArgs)
    ''' <summary>
    ''' Raised when a selection gesture ends with an area, carrying the rectangle in image pixels,
    ''' and by _StsReset with an empty rectangle when a selection is dropped.
    ''' </summary>
    Public Event OzSelectedRectangleChanged(ByVal sender As Object, ByVal e As OzSelectedRectangleChangedEventArgs)
    ''' <summary>
    ''' Carries the new display scale; raised when OzCurrentScale takes a value other than
    ''' _PrvScale, and when a fit in _MakeModImg arrives at a new scale.
    ''' </summary>
    Public Event OzScaleChanged(ByVal sender As Object, ByVal e As OzScaleChangedEventArgs)
    ''' <summary>
    ''' Raised by the turn and flip setters only when the option was switched on, with all four
    ''' flags as they stand after the others were cleared.
    ''' </summary>
    Public Event OzRotationChanged(ByVal sender As Object, ByVal e As OzRotationChangedEventArgs)
    ''' <summary>
    ''' Raised by the fit and alignment setters only when an option was switched on; the arguments
    ''' carry all six alignment flags and both fits.
    ''' </summary>
    Public Event OzAlignChanged(ByVal sender As Object, ByVal e As OzAlignChangedEventArgs)

    ''' <summary>
    ''' Gesture state on the UI thread: _Me_MouseDown replaces it, _Me_MouseMove reads it for the
    ''' live preview, _MakeRect sets its _ValidRect, and _MakeModImg reads its _StartPoint for a
    ''' picture drag on the worker thread.
    ''' </summary>
    Private _Sts As _StrcSts
    ''' <summary>
    ''' Snapshot pushed onto _Q_Point at mouse-up: a copy of _Sts with the release point and the
    ''' _EndMake flag that tells _MakeRect whether to finish the selection.
    ''' </summary>
    Private _WkSts As _StrcSts
    ''' <summary>
    ''' One stack per control, touched only under _LockObj1 by the UI thread that pushes and this
    ''' control's worker that pops. A Stack hands back the latest entry first.
    ''' </summary>
    Private _Q_Point As New Stack(Of _StrcSts)

    ''' <summary>
    ''' The worker whose DoWork runs _BGW_DoWork for the control's lifetime; WithEvents lets that
    ''' handler be bound with a Handles clause.
    ''' </summary>
    Friend WithEvents _BGW As BackgroundWorker

    'BitBltŠÖ˜A
    Private Const SRCCOPY As Integer = &HCC0020
    ''' <summary>
    ''' What CreateFile returns on failure; _MakeOrgImg and _GetComment compare the returned handle
    ''' with it before using it.
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE As Integer = -1

    'CreateFileŠÖ˜A
    Private Const GENERIC_READ = &H80000000
    Private Const GENERIC_WRITE = &H40000000
    Private Const FILE_SHARE_READ = &H1
    Private Const FILE_SHARE_WRITE = &H2

    'CreateMappingŠÖ˜A
    Private Const FILE_MAP_COPY = &H1
    Private Const FILE_MAP_WRITE = &H2
    Private Const FILE_MAP_READ = &H4
    Private Const FILE_MAP_ALL_ACCESS = &HF001F

    'OPENŠÖ˜A
    Private Const CREATE_NEW = 1
    Private Const CREATE_ALWAYS = 2
    Private Const OPEN_EXISTING = 3
    Private Const OPEN_ALWAYS = 4
    Private Const TRUNCATE_EXISTING = 5

    'PROTECTŠÖ˜A
    Private Const PAGE_READONLY = &H2
    Private Const PAGE_READWRITE = &H4
    Private Const PAGE_WRITECOPY = &H8

    Private Const WH_MOUSE = 7
    Private Const WH_MOUSELL = 14
    Private Const WM_LBUTTONDOWN = &H201
    Private Const WM_LBUTTONUP = &H202
    Private Const WM_RBUTTONDOWN = &H204
    Private Const WM_RBUTTONUP = &H205
    Private Const WM_MBUTTONDOWN = &H207
    Private Const WM_MBUTTONUP = &H208
    Private Const WM_MBUTTONDBLCLK = &H209
    Private Const WM_MOUSEMOVE = &H200
    Private Const WM_MOUSEWHEEL = &H20A

    ''' <summary>
    ''' Mirrors the shell's SHFILEINFO layout; the two strings are marshalled inline as fixed
    ''' character buffers of 260 and 80 characters.
    ''' </summary>
    Public Structure SHFILEINFO
        Public hIcon As Integer
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> Public szTypeName As String
    End Structure

    ''' <summary>
    ''' Used by OnPaint on the opaque path to copy the visible part of _ModBMP straight onto the
    ''' paint DC.
    ''' </summary>
    Public Declare Function BitBlt Lib "gdi32.dll" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As IntPtr
    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Integer
    ''' <summary>
    ''' Declare without Unicode or Auto marshals the path as an ANSI string to the CreateFileA entry
    ''' point; the raw handle is later narrowed with CInt for CreateFileMapping and CloseHandle.
    ''' </summary>
    Public Declare Function CreateFile Lib "kernel32.dll" Alias "CreateFileA" (ByVal FileName As String, ByVal desiredAccess As Integer, ByVal ShareMode As Integer, ByVal SecurityAtributes As Integer, ByVal CreateDisposition As Integer, ByVal FlagsAndAttributes As Integer, ByVal TemplateFile As Integer) As IntPtr
    ''' <summary>
    ''' Same entry point as CreateFile, but the handle comes back wrapped in a SafeFileHandle.
    ''' </summary>
    Public Declare Function CreateFileS Lib "kernel32.dll" Alias "CreateFileA" (ByVal FileName As String, ByVal desiredAccess As Integer, ByVal ShareMode As Integer, ByVal SecurityAtributes As Integer, ByVal CreateDisposition As Integer, ByVal FlagsAndAttributes As Integer, ByVal TemplateFile As Integer) As Microsoft.Win32.SafeHandles.SafeFileHandle
    ''' <summary>
    ''' Takes the file handle as Integer, which is why callers pass CInt(_hFile); a result of 0 or
    ''' less is treated as failure in _MakeOrgImg.
    ''' </summary>
    Public Declare Function CreateFileMapping Lib "kernel32.dll" Alias "CreateFileMappingA" (ByVal hFile As Integer, ByVal FileMapingAttributes As Integer, ByVal Protect As Integer, ByVal MaximumSizeHight As Integer, ByVal MaximumSizeLow As Integer, ByVal _Name As String) As Integer
    ''' <summary>
    ''' Maps NumberOfBytesToMap bytes from the given offset; _MakeOrgImg maps the whole file from
    ''' offset 0 and copies it out at once.
    ''' </summary>
    Public Declare Function MapViewOfFile Lib "kernel32.dll" (ByVal hFileMappingObject As Integer, ByVal DesiredAccess As Integer, ByVal FileOffsetHigh As Integer, ByVal FileOffsetLow As Integer, ByVal NumberOfBytesToMap As Integer) As IntPtr
    Public Declare Function UnmapViewOfFile Lib "kernel32.dll" (ByVal BaseAddress As IntPtr) As Integer
    Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer
    Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    ''' <summary>
    ''' The ImageList drag functions draw the semi-transparent preview of a selection while it is
    ''' dragged out; _DragStart begins and ends it, the drag handlers move its lock window and
    ''' _TimDrg_Tick moves it.
    ''' </summary>
    Public Declare Function ImageList_BeginDrag Lib "comctl32.dll" (ByVal himlTrack As IntPtr, ByVal iTrack As Integer, ByVal dxHotspot As Integer, ByVal dyHotspot As Integer) As Boolean
    Public Declare Function ImageList_DragEnter Lib "comctl32.dll" (ByVal hwndLock As IntPtr, ByVal x As Integer, ByVal y As Integer) As Boolean
    Public Declare Function ImageList_DragLeave Lib "comctl32.dll" (ByVal hwndLock As IntPtr) As Boolean
    Public Declare Function ImageList_DragMove Lib "comctl32.dll" (ByVal x As Integer, ByVal y As Integer) As Boolean
    Public Declare Function ImageList_EndDrag Lib "comctl32.dll" () As Integer
    ''' <summary>
    ''' The drag preview is locked to the desktop window while the cursor is outside this control,
    ''' so its position is then given in screen coordinates.
    ''' </summary>
    Public Declare Function GetDesktopWindow Lib "user32.dll" Alias "GetDesktopWindow" () As IntPtr

    ''' <summary>
    ''' The current source: a path, "" for none, "*" for _SrcBMP, "#" for the clipboard, or
    ''' "archive::entry" for a zip entry. After a shortcut is accepted it holds the target path.
    ''' </summary>
    Private _ImgFile As String
    Private _SchPath() As String
    ''' <summary>
    ''' Comment text shown in _L_Comment and handed to _TT; emptied by _ResetInner and filled by
    ''' _GetComment from the file when empty.
    ''' </summary>
    Private _Comment As String

    '‘€ìƒtƒ‰ƒO
    Private _Inzed As Boolean
    ''' <summary>
    ''' Outer fit shows the whole image, inner fit covers the control; the setters keep at most one
    ''' of the two on, and with either on _MakeModImg derives the scale itself.
    ''' </summary>
    Private _InFit As Boolean
    Private _OutFit As Boolean
    ''' <summary>
    ''' One flag per side per axis; each setter switched on clears the other two of its axis, and an
    ''' axis with none set places like left or top.
    ''' </summary>
    Private _AlignTop As Boolean
    Private _AlignLeft As Boolean
    Private _AlignRight As Boolean
    Private _AlignBottom As Boolean
    Private _AlignCenterHight As Boolean
    Private _AlignCenterWidth As Boolean
    Private _AllowMenu As Boolean
    Private _AllowSelect As Boolean
    Private _AllowWheel As Boolean
    Private _AllowComment As Boolean
    Private _AllowOutDrag As Boolean
    Private _AllowToolTip As Boolean
    Private _AllowZip As Boolean
    Private _AllowReset As Boolean
    Private _AllowClr As Boolean
    Private _AllowKMove As Boolean
    Private _AllowCopy As Boolean
    Private _AllowPst As Boolean
    Private _DotLine As Boolean
    Private _NormalDrop As Boolean
    ''' <summary>
    ''' Copied from _SPI.OzEnabled in the constructor; without it files of _SPIExtList pass the
    ''' extension tests but _MakeOrgImg leaves them undecoded.
    ''' </summary>
    Private _SpiEnb As Boolean
    ''' <summary>
    ''' The five transform flags; each setter switched on clears the other four, and _MakeOrgImg
    ''' applies the first set one in the order right, left, horizontal, vertical.
    ''' </summary>
    Private _RotN As Boolean
    Private _RotR As Boolean
    Private _RotL As Boolean
    Private _FlipH As Boolean
    Private _FlipV As Boolean
    ''' <summary>
    ''' OnPaint draws the picture only once this is True; every setter or method that rebuilds the
    ''' picture sets it.
    ''' </summary>
    Private _BMPChanged As Boolean
    '‘€ì‹ÖŽ~ƒtƒ‰ƒO
    Private _NoWork As Boolean
    ''' <summary>
    ''' Guards against a setter re-entering through another setter: OzDisplayRectangle and the fit,
    ''' alignment and turn setters raise it while they work, so nested setters only store.
    ''' </summary>
    Private _NoEvnt As Boolean
    ''' <summary>
    ''' Set after the first selection event; from then on _SendSelRectEvnt reports even while
    ''' _NoWork is set, as during Reset.
    ''' </summary>
    Private _MadeRect As Boolean
    ''' <summary>
    ''' Set when _SrcBMP was found disposed; OnPaint, the turn setters and the "*" path of
    ''' _MakeOrgImg then do nothing until a new bitmap arrives through OzSrcBitmap.
    ''' </summary>
    Private _InvalidImg As Boolean
    ''' <summary>
    ''' True while OnPaint runs; setters and helpers called from it skip Invalidate so a paint does
    ''' not queue another paint.
    ''' </summary>
    Private _InPaint As Boolean
    ''' <summary>
    ''' Whether the drag preview is over this control; _TimDrg_Tick then passes client coordinates
    ''' instead of screen coordinates.
    ''' </summary>
    Private _OnMe As Boolean
    ''' <summary>
    ''' Hand mode forced by OzDragOuter: a press inside the selection drags it out. Held False
    ''' whenever OzAllowOuterDrag is False.
    ''' </summary>
    Private _FrcOutDrag As Boolean

    Private _CurRectWidth As Integer
    ''' <summary>
    ''' Side of a drawn grip square in pixels; _NearSize is the larger square around each grip and
    ''' around the frame in which a press or hover hits it.
    ''' </summary>
    Private _GripSize As Integer
    Private _NearSize As Integer
    Private _GripPos As Integer
    ''' <summary>
    ''' Selection size limits in image pixels, 0 for none; the ...Asp values are the limits _MakeAsp
    ''' adjusts for OzAspectRatio.
    ''' </summary>
    Private _MinW, _MaxW, _MinH, _MaxH, _MinWAsp, _MaxWAsp, _MinHAsp, _MaxHAsp As Integer
    Private _DeltaX As Integer
    Private _DeltaY As Integer
    ''' <summary>
    ''' Scroll offset into _ModBMP in its own pixels; _XDst and _YDst are where the copied part
    ''' lands in the control, _WDst and _HDst its size.
    ''' </summary>
    Private _XSrc As Integer
    Private _YSrc As Integer
    Private _XDst As Integer
    Private _YDst As Integer
    Private _WDst As Integer
    Private _HDst As Integer
    ''' <summary>
    ''' Size of _OrgBMP, that is of the image after a quarter turn, so a 400 x 300 image turned
    ''' right gives 300 x 400.
    ''' </summary>
    Private _WOrg As Integer
    Private _HOrg As Integer
    ''' <summary>
    ''' Client size cached by Me_Resize; a value below 1 makes _MakeModImg skip its work.
    ''' </summary>
    Private _WMe As Integer
    Private _HMe As Integer
    Private _PrvX As Integer
    Private _PrvY As Integer
    ''' <summary>
    ''' Empty margins left around the picture, recomputed by _MakeModImg; 0 on a side the picture
    ''' overflows.
    ''' </summary>
    Private _SpcT As Integer
    Private _SpcB As Integer
    Private _SpcL As Integer
    Private _SpcR As Integer
    ''' <summary>
    ''' Counts Ctrl presses from 0 to 2; at 2 the control is in hand mode, and mouse-up sets it back
    ''' to 0.
    ''' </summary>
    Private _CtrlCnt As Integer
    ''' <summary>
    ''' Grip index taken at mouse-down for a resize, kept until _MakeRect on the worker thread is
    ''' done with it.
    ''' </summary>
    Private _StrPos As Integer
    ''' <summary>
    ''' Display pixels per image pixel, clamped by OzCurrentScale to 0.001..100; _PrvScale is the
    ''' last scale the picture was built with, so an unchanged value triggers nothing.
    ''' </summary>
    Private _CurScale As Single
    Private _PrvScale As Single
    ''' <summary>
    ''' _LayoutKey of the last placement, by _MakeModImg or _MakeModImg2.
    ''' </summary>
    Private _Layout As Object
    Private _ModScale As Single
    ''' <summary>
    ''' Opacity of the picture; exactly 1 uses the BitBlt path in OnPaint, anything else the
    ''' ColorMatrix path.
    ''' </summary>
    Private _Alpha As Single
    ''' <summary>
    ''' Height divided by width for new selections (see _LimitSize), 0 for free proportions.
    ''' </summary>
    Private _Asp As Single
    ''' <summary>
    ''' Selection in image pixels; _BaseRect is the selection as it was at the start of a move or
    ''' resize, _ModRect the selection in control pixels.
    ''' </summary>
    Private _CurRect As Rectangle
    Private _BaseRect As Rectangle
    ''' <summary>
    ''' Part of the image, in image pixels, that OzDisplayRectangle makes fill the control.
    ''' </summary>
    Private _DspRect As Rectangle
    Private _ModRect As Rectangle
    ''' <summary>
    ''' Eight rectangles each, one per grip in clockwise order from the top left corner.
    ''' </summary>
    Private _GripRect() As Rectangle
    Private _ModGripRect() As Rectangle
    Private _GripNearRect() As Rectangle
    Private _LineNearRectOut As Rectangle
    Private _LineNearRectIn As Rectangle
    ''' <summary>
    ''' _OrgBMP is the decoded, turned image at 96 dpi; _ModBMP is it at the current scale; _SrcBMP
    ''' is the bitmap handed in by OzSrcBitmap, which the control disposes when it is replaced.
    ''' </summary>
    Private _OrgBMP, _ModBMP, _SrcBMP As Bitmap
    ''' <summary>
    ''' Copy of the selected part of _OrgBMP cut when a gesture ends; Nothing after _StsReset.
    ''' </summary>
    Private _SelBMP As Bitmap
    Private _DragSize As Size
    Private _CurRectCol As Color
    Private _GripCol As Color
    Private _CommentCol As Color
    Private _StrPoint, _StrPointBack, _EndPoint, _BasePoint, _PrvPoint As Point
    Private _CurPen As Pen
    Private _CommentFont As Font
    Private _CurBrush As SolidBrush
    Private _GPGrip As GraphicsPath
    Private _GPLine As GraphicsPath
    ''' <summary>
    ''' Holds the single preview image of a drag-out; its handle is passed to ImageList_BeginDrag.
    ''' </summary>
    Private _IL As ImageList
    Private _Cursor As Cursor
    ''' <summary>
    ''' Extensions _SPI reports it can decode; both the OzImageFile setter and _MakeOrgImg accept
    ''' them besides _ExtList.
    ''' </summary>
    Private _SPIExtList() As String
    Private _ExtList As String()
    Private _Ptn As String
    Private _shFile As Microsoft.Win32.SafeHandles.SafeFileHandle
    ''' <summary>
    ''' Raw handle from CreateFile, shared by _MakeOrgImg and _GetComment; each closes it before
    ''' returning on the success path.
    ''' </summary>
    Private _hFile As IntPtr
    Private _Zip As Ionic.Zip.ZipFile
    ''' <summary>
    ''' Read options passed to every ZipFile.Read of a zip entry.
    ''' </summary>
    Private _Opt As Ionic.Zip.ReadOptions
    ''' <summary>
    ''' The decoder for formats outside _ExtList; its extension list and enabled flag are read once
    ''' in the constructor.
    ''' </summary>
    Private _SPI As OzSPI.OzSpi
    ''' <summary>
    ''' Monitor for _Q_Point: pushing, popping, Wait and Pulse all happen while holding it.
    ''' </summary>
    Private _LockObj1 As Object
    ''' <summary>
    ''' Resolves .lnk files to their targets through CreateShortcut.
    ''' </summary>
    Private _Shell As IWshRuntimeLibrary.WshShell

    ''' <summary>
    ''' Chooses how a new selection starts: press, drag and release, or two separate clicks.
    ''' </summary>
    Public _SelMode As _EnumSelMode

    ''' <summary>
    ''' Creates what the control works with before InitializeComponent, attaches the handlers that
    ''' have no Handles clause and starts _BGW, whose loop serves every mouse-up. The defaults are the
    ''' ones Reset stores; _InitEnd then lets the stored values take effect.
    ''' </summary>
    Public Sub New()
        Try
            ' Shortcuts pass the extension tests of OzImageFile and _MakeOrgImg only through ".lnk".
            _ExtList = New String() {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tif", ".tiff", ".lnk"}
            ' Created before anything that tests extensions, since its list and enabled flag feed
            ' the checks of OzImageFile and _MakeOrgImg.
            _SPI = New OzSPI.OzSpi
            _SPIExtList = _SPI.OzExtensions
            _SpiEnb = _SPI.OzEnabled
            _Shell = New IWshRuntimeLibrary.WshShell
            _Opt = New Ionic.Zip.ReadOptions
            _LockObj1 = New Object
            _IL = New ImageList
            _CurRectCol = Color.Red
            _CurRectWidth = 1
            _CurPen = New Pen(_CurRectCol, _CurRectWidth)
            _GripCol = Color.Red
            _CurBrush = New SolidBrush(_GripCol)
            _GripSize = 6
            _NearSize = 10
            ' An upper bound of 7 gives eight elements, one per grip.
            _GripRect = New Rectangle(7) {}
            _GripNearRect = New Rectangle(7) {}
            _GripPos = -1
            ' A 1 x 1 placeholder instead of Nothing, because SyncLock _ModBMP throws on Nothing,
            ' and OnPaint skips anything narrower than 2 pixels.
            _ModBMP = New Bitmap(1, 1)
            _ImgFile = ""
            _Comment = ""
            ' The same defaults Reset stores: outer fit, centred on both axes, no turn, opaque,
            ' scale 1.
            _OutFit = True
            _AlignCenterHight = True
            _AlignCenterWidth = True
            _RotN = True
            _Alpha = 1
            _CurScale = 1
            InitializeComponent()
            ' A PictureBox takes no focus by itself, and the keys reach _Me_KeyDown only with focus.
            SetStyle(ControlStyles.Selectable, True)
            ' Bound to the base class events with AddHandler because these handlers have no
            ' Handles clause.
            AddHandler MyBase.MouseDown, AddressOf _Me_MouseDown
            AddHandler MyBase.MouseMove, AddressOf _Me_MouseMove
            AddHandler MyBase.MouseUp, AddressOf _Me_MouseUp
            AddHandler MyBase.MouseWheel, AddressOf _Me_MouseWheel
            AddHandler MyBase.PreviewKeyDown, AddressOf _Me_KeyDown
            AddHandler MyBase.Resize, AddressOf Me_Resize
            AddHandler MyBase.DragLeave, AddressOf Me_DragLeave
            ' Caches the client size in _WMe and _HMe before any image is laid out.
            Me_Resize(Me, EventArgs.Empty)
            ' The worker loop must be running before the first mouse-up, since that release only
            ' queues its state and pulses _LockObj1.
            _BGW.RunWorkerAsync()
            _InitEnd()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A host's designer sets the properties between BeginInit and EndInit, where they are only
    ''' stored (see OzImageFile); EndInit makes them take effect.
    ''' </summary>
    Private Sub _BeginInit() Implements ISupportInitialize.BeginInit
        ' Shuts the setters' gate so a designer's assignments are only stored until EndInit.
        _Inzed = False
    End Sub
    Private Sub _EndInit() Implements ISupportInitialize.EndInit
        _InitEnd()
    End Sub

    ''' <summary>
    ''' Opens the gate of the setters and applies what was stored while it was shut: menu checks,
    ''' menu items, drop handlers, comment label and pen, then the image. Running it twice does no
    ''' harm, which matters because InitializeComponent calls EndInit on the control itself.
    ''' </summary>
    Private Sub _InitEnd()
        Try
            _Inzed = True
            ' Menu checks come first so the setters below, which only touch some checks, start
            ' from the stored values.
            _SetMenuChecks()
            ' Each property is assigned its own stored value so that its setter now runs with the
            ' gate open and applies it.
            OzAllowMenu = _AllowMenu
            OzAllowReset = _AllowReset
            OzAllowClear = _AllowClr
            OzAllowCopyClipBoard = _AllowCopy
            OzAllowPaste = _AllowPst
            OzNormalDrop = _NormalDrop
            OzDotLine = _DotLine
            OzEnableComment = _AllowComment
            OzEnableTooltip = _AllowToolTip
            ' Color.Empty, as a designer writes it, keeps the control's own colours.
            If _GripCol.IsEmpty = False Then _CurBrush = New SolidBrush(_GripCol)
            If _CommentCol.IsEmpty = False Then _L_Comment.ForeColor = _CommentCol
            If _CommentFont IsNot Nothing Then _L_Comment.Font = _CommentFont
            ' The image is loaded after the display options so it is laid out with them; the
            ' display rectangle follows because _MakeModImg2 needs the image size.
            OzImageFile = _ImgFile
            ' An empty or zero-sized stored rectangle leaves the fit or scale layout in place.
            If _DspRect.Width > 0 AndAlso _DspRect.Height > 0 Then OzDisplayRectangle = _DspRect
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Public Property OzImageFile() As String
        Get
            Return _ImgFile
        End Get
        Set(ByVal Value As String)
            Try
                ' Nothing is ignored and keeps the current source; "" is the way to show nothing.
                If Value Is Nothing Then Exit Property
                ' Stored before the gate check, so a path set during initialisation or under
                ' _NoWork is applied later by _InitEnd or _ResetInner.
                _ImgFile = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' Selection and comment of the previous image are dropped before the new path is
                ' examined, even if the path is then rejected.
                _ResetInner(_ImgFile)
                If _ImgFile = "" Then
                    _BMPChanged = True
                    ' With "" _ResetInner has already disposed the bitmaps and left a 1 x 1
                    ' placeholder, so the repaint shows an empty control and no event is raised.
                    If _InPaint = False Then Invalidate()
                    Exit Property
                ElseIf _ImgFile = "#" OrElse _ImgFile = "*" Then
                ElseIf _ImgFile.Contains("::") = True AndAlso _AllowZip = False Then
                    If _InPaint = False Then Invalidate()
                    Exit Property
                ElseIf Path.GetFileName(_ImgFile).Contains(".") = False Then
                    If _InPaint = False Then Invalidate()
                    Exit Property
                ElseIf _ImgFile.Contains("::") = False AndAlso File.Exists(_ImgFile) = False Then
                    If _InPaint = False Then Invalidate()
                    Exit Property
                Else
                    Dim _Ext As String = Path.GetExtension(_ImgFile).ToLower()
                    ' A shortcut is replaced by its target here, so the getter and the event
                    ' report the target; the target's own extension is then tested.
                    If _Ext = ".lnk" Then
                        Dim _wsc As IWshRuntimeLibrary.IWshShortcut = CType(_Shell.CreateShortcut(_ImgFile), IWshRuntimeLibrary.IWshShortcut)
                        _ImgFile = _wsc.TargetPath
                        _Ext = Path.GetExtension(_ImgFile).ToLower()
                    End If
                    ' For example ".webp" passes only if _SPI lists it; anything in neither list
                    ' is refused without decoding.
                    If Array.IndexOf(_ExtList, _Ext) = -1 AndAlso
                    Array.IndexOf(_SPIExtList, _Ext) = -1 Then
                        If _InPaint = False Then Invalidate()
                        Exit Property
                    End If
                End If
                _BMPChanged = True
                ' A disposed _SrcBMP is not decoded again; OzSrcBitmap clears the flag when a new
                ' bitmap arrives.
                If _InvalidImg = False Then
                    _MakeOrgImg(_ImgFile)
                End If
                If _InPaint = False Then Invalidate()
                ' Reached for every accepted source, whether or not decoding produced a picture.
                _SendImgEvnt()
            Catch ex As Exception
                _LogOut(ex)
            Finally
                ' Focus must be taken on the control's own thread, so a call from another thread
                ' is marshalled through Invoke.
                If Me.InvokeRequired Then
                    Me.Invoke(New _Dlg(AddressOf _MeFocus))
                Else
                    _MeFocus()
                End If
            End Try
        End Set
    End Property
    Public Property OzSrcBitmap() As Bitmap
        Get
            Return _SrcBMP
        End Get
        Set(ByVal Value As Bitmap)
            Try
                ' Nothing disposes the held source bitmap; the picture already built from it stays
                ' on screen, because _OrgBMP is a separate copy.
                If Value Is Nothing Then
                    _SrcBMP.Dispose()
                    _SrcBMP = Nothing
                    Exit Property
                End If
                _InvalidImg = False
                ' Reading Width of a disposed Bitmap throws, so this probe detects a source that
                ' is no longer usable and marks the image invalid.
                Try
                    If Value.Width = 0 Then Exit Property
                Catch ex As Exception
                    _InvalidImg = True
                    _LogOut(New ApplicationException("Image Disposed Exception"))
                    Exit Property
                End Try
                ' The control takes ownership: the previous source is disposed, and the caller's
                ' bitmap will be disposed when it is replaced or cleared.
                If _SrcBMP IsNot Nothing Then _SrcBMP.Dispose()
                _SrcBMP = Value
                ' "*" routes OzImageFile to _SrcBMP; since the setter has no equality check,
                ' handing in a second bitmap rebuilds even when the path already was "*".
                OzImageFile = "*"
            Catch ex As Exception
                _LogOut(ex)
            Finally
                If Me.InvokeRequired Then
                    Me.Invoke(New _Dlg(AddressOf _MeFocus))
                Else
                    _MeFocus()
                End If
            End Try
        End Set
    End Property
    Public ReadOnly Property OzImageSize() As Size
        Get
            ' The size after turning, so 0 x 0 until an image has been decoded.
            If _OrgBMP Is Nothing = False Then
                Return New Size(_WOrg, _HOrg)
            End If
            Return New Size(0, 0)
        End Get
    End Property
    Public Property OzAllowMenu() As Boolean
        Get
            Return _AllowMenu
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowMenu = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' Only the menu reference changes; the menu items keep their own visibility
                ' settings.
                If _AllowMenu = True Then
                    Me.ContextMenuStrip = _CMS
                Else
                    Me.ContextMenuStrip = Nothing
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowSelect() As Boolean
        Get
            Return _AllowSelect
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowSelect = Value
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowWheel() As Boolean
        Get
            Return _AllowWheel
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowWheel = Value
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowZip() As Boolean
        Get
            Return _AllowZip
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowZip = Value
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowReset() As Boolean
        Get
            Return _AllowReset
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowReset = Value
                _MI_Reset.Visible = _AllowReset
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowClear() As Boolean
        Get
            Return _AllowClr
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowClr = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                _MI_Clr.Visible = _AllowClr
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowKeyMove() As Boolean
        Get
            Return _AllowKMove
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowKMove = Value
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowOuterDrag() As Boolean
        Get
            Return _AllowOutDrag
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowOutDrag = Value
                ' Turning the permission off also ends a forced hand mode, so OzDragOuter cannot
                ' stay on without it.
                If _AllowOutDrag = False Then _FrcOutDrag = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowCopyClipBoard() As Boolean
        Get
            Return _AllowCopy
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowCopy = Value
                _MI_Copy.Visible = _AllowCopy
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAllowPaste() As Boolean
        Get
            Return _AllowPst
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowPst = Value
                _MI_Pst.Visible = _AllowPst
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzDragOuter() As Boolean
        Get
            Return _FrcOutDrag
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The request is honoured only while outer drag is allowed; otherwise the control
                ' stays in normal mode.
                If _AllowOutDrag = False Then
                    _FrcOutDrag = False
                Else
                    _FrcOutDrag = Value
                End If
                ' The cursor shows the mode at once; _Me_MouseMove keeps showing the hand while
                ' the mode lasts.
                If _FrcOutDrag = True Then
                    Me.Cursor = Cursors.Hand
                Else
                    Me.Cursor = Cursors.Arrow
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlpha() As Single
        Get
            Return _Alpha
        End Get
        Set(ByVal Value As Single)
            Try
                _Alpha = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The picture is rebuilt at the same layout (the layout key does not include
                ' opacity), and OnPaint chooses its drawing path by the new value.
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzCurrentScale() As Single
        Get
            Return _CurScale
        End Get
        Set(ByVal Value As Single)
            Try
                _CurScale = Value
                ' Besides the gate, _NoEvnt must be clear, so a scale stored from _MakeModImg2 or
                ' during another setter only sets the field.
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                ' Clamped into 0.001..100, so for example 0.05 - 0.1 gives 0.001 and 99.5 + 1
                ' gives 100.
                If _CurScale > 100 Then _CurScale = 100
                If _CurScale < 0.001F Then _CurScale = 0.001F
                ' Only a real change rebuilds and reports; a fit still active would replace the
                ' scale in _MakeModImg, which is why the wheel and keys turn fits off first.
                If _CurScale <> _PrvScale Then
                    _BMPChanged = True
                    _MakeModImg(Nothing, False)
                    If _InPaint = False Then Invalidate()
                    _PrvScale = _CurScale
                    _SendScaleEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzNormalDrop() As Boolean
        Get
            Return _NormalDrop
        End Get
        Set(ByVal Value As Boolean)
            Try
                _NormalDrop = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' True hands drops to the host: the control's own DragEnter and DragDrop handlers
                ' are detached.
                If _NormalDrop = True Then
                    RemoveHandler MyBase.DragEnter, AddressOf Me_DragEnter
                    RemoveHandler MyBase.DragDrop, AddressOf Me_DragDrop
                Else
                    ' Removed first, so the pair stays attached once however often False is set.
                    RemoveHandler MyBase.DragEnter, AddressOf Me_DragEnter
                    RemoveHandler MyBase.DragDrop, AddressOf Me_DragDrop
                    AddHandler MyBase.DragEnter, AddressOf Me_DragEnter
                    AddHandler MyBase.DragDrop, AddressOf Me_DragDrop
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzDisplayRectangle() As Rectangle
        Get
            Return _DspRect
        End Get
        Set(ByVal Value As Rectangle)
            Try
                _DspRect = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                ' Raised so that switching the fits off below only stores them and does not
                ' rebuild the layout twice.
                _NoEvnt = True
                _BMPChanged = True
                ' A display rectangle replaces any fit; the scale now comes from the rectangle.
                OzInnerFit = False
                OzOuterFit = False
                ' Clamps _DspRect to the image, derives the scale and rebuilds _ModBMP; the event
                ' below carries the clamped rectangle.
                _MakeModImg2()
                If _InPaint = False Then Invalidate()
                _SendDspRectEvnt()
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public ReadOnly Property OzSpaceTop() As Integer
        Get
            Return _SpcT
        End Get
    End Property
    Public ReadOnly Property OzSpaceBottom() As Integer
        Get
            Return _SpcB
        End Get
    End Property
    Public ReadOnly Property OzSpaceLeft() As Integer
        Get
            Return _SpcL
        End Get
    End Property
    Public ReadOnly Property OzSpaceRight() As Integer
        Get
            Return _SpcR
        End Get
    End Property

    Public Property OzInnerFit() As Boolean
        Get
            Return _InFit
        End Get
        Set(ByVal Value As Boolean)
            Try
                _InFit = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Switching inner fit on switches outer fit off and hides the scale menu, since
                ' the fit would override any chosen scale.
                If _InFit = True Then
                    _OutFit = False
                    _MI_OuterFit.Checked = False
                    _MI_Scale.Visible = False
                Else
                    _MI_Scale.Visible = True
                End If
                _MI_InnerFit.Checked = _InFit
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                ' Switching off raises no event; the control keeps the scale of the fit until
                ' another scale is set.
                If _InFit = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzOuterFit() As Boolean
        Get
            Return _OutFit
        End Get
        Set(ByVal Value As Boolean)
            Try
                _OutFit = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Mirror of OzInnerFit: switching outer fit on clears inner fit and hides the
                ' scale menu.
                If _OutFit = True Then
                    _InFit = False
                    _MI_InnerFit.Checked = False
                    _MI_Scale.Visible = False
                Else
                    _MI_Scale.Visible = True
                End If
                _MI_OuterFit.Checked = _OutFit
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _OutFit = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignTop() As Boolean
        Get
            Return _AlignTop
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignTop = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Top clears the other two vertical options; setting False clears only this one,
                ' and an axis without any option places like top.
                If _AlignTop = True Then
                    _AlignCenterHight = False
                    _AlignBottom = False
                    _MI_VirPos_Mid.Checked = False
                    _MI_VirPos_Btm.Checked = False
                End If
                _MI_VirPos_Top.Checked = _AlignTop
                ' Rebuilt so _MakeModImg sees the changed alignment in its layout key and places
                ' the picture again.
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignTop = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignHightCenter() As Boolean
        Get
            Return _AlignCenterHight
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignCenterHight = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Centre clears top and bottom; setting False leaves the vertical axis placed like
                ' top.
                If _AlignCenterHight = True Then
                    _AlignTop = False
                    _AlignBottom = False
                    _MI_VirPos_Top.Checked = False
                    _MI_VirPos_Btm.Checked = False
                End If
                _MI_VirPos_Mid.Checked = _AlignCenterHight
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignCenterHight = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignBottom() As Boolean
        Get
            Return _AlignBottom
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignBottom = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Bottom clears top and centre; a picture taller than the control then shows its
                ' lower part.
                If _AlignBottom = True Then
                    _AlignTop = False
                    _AlignCenterHight = False
                    _MI_VirPos_Top.Checked = False
                    _MI_VirPos_Mid.Checked = False
                End If
                _MI_VirPos_Btm.Checked = _AlignBottom
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignBottom = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignLeft() As Boolean
        Get
            Return _AlignLeft
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignLeft = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Left clears the other two horizontal options; a wider picture then shows its
                ' left part.
                If _AlignLeft = True Then
                    _AlignCenterWidth = False
                    _AlignRight = False
                    _MI_HorPos_Cnt.Checked = False
                    _MI_HorPos_R.Checked = False
                End If
                _MI_HorPos_L.Checked = _AlignLeft
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignLeft = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignWidthCenter() As Boolean
        Get
            Return _AlignCenterWidth
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignCenterWidth = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Centre clears left and right; setting False leaves the horizontal axis placed
                ' like left.
                If _AlignCenterWidth = True Then
                    _AlignLeft = False
                    _AlignRight = False
                    _MI_HorPos_L.Checked = False
                    _MI_HorPos_R.Checked = False
                End If
                _MI_HorPos_Cnt.Checked = _AlignCenterWidth
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignCenterWidth = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzAlignRight() As Boolean
        Get
            Return _AlignRight
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AlignRight = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Right clears left and centre; a picture narrower than the control is moved to
                ' its right edge.
                If _AlignRight = True Then
                    _AlignLeft = False
                    _AlignCenterWidth = False
                    _MI_HorPos_L.Checked = False
                    _MI_HorPos_Cnt.Checked = False
                End If
                _MI_HorPos_R.Checked = _AlignRight
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
                If _AlignRight = True Then
                    _SendAliEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzNoRotation() As Boolean
        Get
            Return _RotN
        End Get
        Set(ByVal Value As Boolean)
            Try
                _RotN = Value
                ' Also refused while the source is marked invalid, since the picture is decoded
                ' again from it.
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False AndAlso _InvalidImg = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Switching this on clears every turn and flip; there is no menu item of its own,
                ' only the other four are unchecked.
                If _RotN = True Then
                    _RotR = False
                    _RotL = False
                    _FlipH = False
                    _FlipV = False
                    _MI_Rot_R.Checked = False
                    _MI_Rot_L.Checked = False
                    _MI_Flip_H.Checked = False
                    _MI_Flip_V.Checked = False
                End If
                _BMPChanged = True
                ' _OrgBMP holds the turned picture, so any change decodes again from OzImageFile,
                ' which for "#" reads the clipboard as it is now.
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
                If _RotN = True Then
                    _SendRotEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzRotateLeft() As Boolean
        Get
            Return _RotL
        End Get
        Set(ByVal Value As Boolean)
            Try
                _RotL = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False AndAlso _InvalidImg = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Turning left clears the other transforms; _MakeOrgImg then swaps width and
                ' height before turning the image by 270 degrees.
                If _RotL = True Then
                    _RotN = False
                    _RotR = False
                    _FlipH = False
                    _FlipV = False
                    _MI_Rot_R.Checked = False
                    _MI_Flip_H.Checked = False
                    _MI_Flip_V.Checked = False
                End If
                _MI_Rot_L.Checked = _RotL
                _BMPChanged = True
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
                If _RotL = True Then
                    _SendRotEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzRotateRight() As Boolean
        Get
            Return _RotR
        End Get
        Set(ByVal Value As Boolean)
            Try
                _RotR = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False AndAlso _InvalidImg = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' Turning right clears the other transforms; _MakeOrgImg swaps width and height
                ' and turns the image by 90 degrees.
                If _RotR = True Then
                    _RotN = False
                    _RotL = False
                    _FlipH = False
                    _FlipV = False
                    _MI_Rot_L.Checked = False
                    _MI_Flip_H.Checked = False
                    _MI_Flip_V.Checked = False
                End If
                _BMPChanged = True
                _MI_Rot_R.Checked = _RotR
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
                If _RotR = True Then
                    _SendRotEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzFlipHorizontal() As Boolean
        Get
            Return _FlipH
        End Get
        Set(ByVal Value As Boolean)
            Try
                _FlipH = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False AndAlso _InvalidImg = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' A horizontal flip clears the turns and the vertical flip; the size stays as it
                ' is.
                If _FlipH = True Then
                    _RotN = False
                    _RotR = False
                    _RotL = False
                    _FlipV = False
                    _MI_Rot_L.Checked = False
                    _MI_Rot_R.Checked = False
                    _MI_Flip_V.Checked = False
                End If
                _MI_Flip_H.Checked = _FlipH
                _BMPChanged = True
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
                If _FlipH = True Then
                    _SendRotEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzFlipVertical() As Boolean
        Get
            Return _FlipV
        End Get
        Set(ByVal Value As Boolean)
            Try
                _FlipV = Value
                If _Inzed = True AndAlso _NoWork = False AndAlso _NoEvnt = False AndAlso _InvalidImg = False Then
                Else
                    Exit Property
                End If
                _NoEvnt = True
                ' A vertical flip clears the turns and the horizontal flip; the size stays as it
                ' is.
                If _FlipV = True Then
                    _RotN = False
                    _RotR = False
                    _RotL = False
                    _FlipH = False
                    _MI_Rot_R.Checked = False
                    _MI_Rot_L.Checked = False
                    _MI_Flip_H.Checked = False
                End If
                _MI_Flip_V.Checked = _FlipV
                _BMPChanged = True
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
                If _FlipV = True Then
                    _SendRotEvnt()
                End If
                _NoEvnt = False
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzSelectedRectangle() As Rectangle
        Get
            Return _CurRect
        End Get
        Set(ByVal Value As Rectangle)
            ' Only stores: nothing is drawn or cut until _Sts._ValidRect is set, and _SelBMP is
            ' not cut from this value.
            _CurRect = Value
        End Set
    End Property
    Public ReadOnly Property OzSelectedImage() As Bitmap
        Get
            ' Cut when the last gesture ended; Nothing when no selection exists.
            Return _SelBMP
        End Get
    End Property
    Public ReadOnly Property OzSelectedRectangleColor() As Color
        Get
            Return _CurRectCol
        End Get
    End Property
    Public ReadOnly Property OzSelectedRectangleWidth() As Integer
        Get
            Return _CurRectWidth
        End Get
    End Property
    Public Property OzSelectMode() As _EnumSelMode
        Get
            Return _SelMode
        End Get
        Set(ByVal Value As _EnumSelMode)
            _SelMode = Value
        End Set
    End Property
    Public Property OzAspectRatio() As Single
        Get
            Return _Asp
        End Get
        Set(ByVal Value As Single)
            ' Height divided by width, for example 0.5 for a rectangle twice as wide as high; 0
            ' lets the user draw freely.
            _Asp = Value
            If _Inzed = True AndAlso _NoWork = False Then
            Else
                Exit Property
            End If
            ' Recomputes the aspect-adjusted limits for the current image.
            _MakeAsp()
        End Set
    End Property
    Public Property OzDotLine() As Boolean
        Get
            Return _DotLine
        End Get
        Set(ByVal Value As Boolean)
            Try
                _DotLine = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' Dashes of four pen widths and gaps of four, applied to the frame drawn by
                ' OnPaint.
                If _DotLine = True Then
                    _CurPen.DashStyle = DashStyle.Custom
                    _CurPen.DashPattern = New Single() {4, 4}
                Else
                    _CurPen.DashStyle = DashStyle.Solid
                End If
                ' Recomputed so the next paint draws the frame and grips with the changed pen.
                _MakeModRect()
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzGripHandleColor() As Color
        Get
            Return _GripCol
        End Get
        Set(ByVal Value As Color)
            Try
                _GripCol = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The previous brush is disposed before a new one is made, since it is replaced on
                ' every change.
                If _CurBrush IsNot Nothing Then _CurBrush.Dispose()
                _CurBrush = New SolidBrush(_GripCol)
                _MakeModRect()
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzMinimumHeight() As Integer
        Get
            Return _MinH
        End Get
        Set(ByVal Value As Integer)
            Try
                _MinH = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The minimum is checked against the maximum only once both minimum sides are set:
                ' for example with OzMaximumHeight 100, setting 150 stores 100.
                If _MinW > 0 AndAlso _MinH > 0 Then
                    If _MaxH > 0 AndAlso _MinH > _MaxH Then
                        _MinH = _MaxH
                    End If
                    _MakeAsp()
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzMinimumWidth() As Integer
        Get
            Return _MinW
        End Get
        Set(ByVal Value As Integer)
            Try
                _MinW = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The same rule for widths: a minimum above a set maximum is lowered to it.
                If _MinW > 0 AndAlso _MinH > 0 Then
                    If _MaxW > 0 AndAlso _MinW > _MaxW Then
                        _MinW = _MaxW
                    End If
                    _MakeAsp()
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzMaximumHeight() As Integer
        Get
            Return _MaxH
        End Get
        Set(ByVal Value As Integer)
            Try
                _MaxH = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' A maximum is checked only once both maximum sides are set, and is raised to a
                ' larger set minimum: minimum 80, setting 50 stores 80.
                If _MaxW > 0 AndAlso _MaxH > 0 Then
                    If _MinH > 0 AndAlso _MaxH < _MinH Then
                        _MaxH = _MinH
                    End If
                    _MakeAsp()
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzMaximumWidth() As Integer
        Get
            Return _MaxW
        End Get
        Set(ByVal Value As Integer)
            Try
                _MaxW = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The same rule for widths: a maximum below a set minimum is raised to it.
                If _MaxW > 0 AndAlso _MaxH > 0 Then
                    If _MinW > 0 AndAlso _MaxW < _MinW Then
                        _MaxW = _MinW
                    End If
                    _MakeAsp()
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzEnableComment() As Boolean
        Get
            Return _AllowComment
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowComment = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The label's visibility follows at once; its text is set the next time
                ' _MakeOrgImg runs.
                If _AllowComment = True Then
                    _L_Comment.Visible = True
                Else
                    _L_Comment.Visible = False
                End If
                _BMPChanged = True
                _MakeModImg(Nothing, False)
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzEnableTooltip() As Boolean
        Get
            Return _AllowToolTip
        End Get
        Set(ByVal Value As Boolean)
            Try
                _AllowToolTip = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                If _AllowToolTip = True Then
                    ' The tooltip shows the comment held at this moment, or nothing when switched
                    ' off.
                    _TT.SetToolTip(Me, _Comment)
                Else
                    _TT.SetToolTip(Me, "")
                End If
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzCommentText() As String
        Get
            Return _Comment
        End Get
        Set(ByVal Value As String)
            Try
                _Comment = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                _BMPChanged = True
                ' Decoded again so _MakeOrgImg puts the new text on the label; an empty text there
                ' makes _GetComment read the file's own comment.
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzCommentColor() As Color
        Get
            Return _CommentCol
        End Get
        Set(ByVal Value As Color)
            Try
                _CommentCol = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' Applied to the label now; the rebuild below places it again.
                _L_Comment.ForeColor = _CommentCol
                _BMPChanged = True
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property
    Public Property OzCommentFont() As Font
        Get
            Return _CommentFont
        End Get
        Set(ByVal Value As Font)
            Try
                _CommentFont = Value
                If _Inzed = True AndAlso _NoWork = False Then
                Else
                    Exit Property
                End If
                ' The label takes the font now; a font of Nothing is passed on to it as well.
                _L_Comment.Font = _CommentFont
                _BMPChanged = True
                _MakeOrgImg(OzImageFile)
                If _InPaint = False Then Invalidate()
            Catch ex As Exception
                _LogOut(ex)
            End Try
        End Set
    End Property

    Public Sub Reset(ByVal _File As String)
        Try
            ' Under _NoWork each assignment below only stores its default, so nothing is decoded
            ' or reported until _ResetInner runs.
            _NoWork = True
            OzAlignBottom = False
            OzAlignHightCenter = True
            OzAlignLeft = False
            OzAlignRight = False
            OzAlignTop = False
            OzAlignWidthCenter = True
            OzAlpha = 1
            OzAspectRatio = 0
            OzCurrentScale = 1
            OzCommentText = ""
            ' A zero rectangle is stored, so _InitEnd would not apply it again and the fit decides
            ' the layout.
            OzDisplayRectangle = New Rectangle(0, 0, 0, 0)
            OzInnerFit = False
            OzOuterFit = True
            OzMaximumHeight = 0
            OzMaximumWidth = 0
            OzMinimumHeight = 0
            OzMinimumWidth = 0
            OzRotateLeft = False
            OzRotateRight = False
            OzFlipHorizontal = False
            OzFlipVertical = False
            OzSelectedRectangle = New Rectangle(0, 0, 0, 0)
            ' Only stores the path, because the gate is shut by _NoWork.
            OzImageFile = _File
            ' With _NoWork set this brings the menu checks in line with the stored defaults and
            ' decodes _File with them.
            _ResetInner(_File)
            _NoWork = False
            If _InPaint = False Then Invalidate()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub
    Public Sub Clear()
        Try
            ' With the gate open this disposes the bitmaps and raises the image event; Reset then
            ' restores the defaults for an empty control.
            OzImageFile = ""
            Reset("")
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

#Region "Private"
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Try
            ' Setters called during the paint see this and skip Invalidate, so a paint does not
            ' queue another one.
            _InPaint = True
            MyBase.OnPaint(e)
            Try
                ' A bitmap narrower than 2 pixels is the 1 x 1 placeholder of an empty control, so
                ' there is nothing to draw.
                If _InvalidImg = False AndAlso _ModBMP IsNot Nothing AndAlso _ModBMP.Width >= 2 AndAlso _ModBMP.Width >= 2 Then
                Else
                    Exit Sub
                End If
            Catch ex As ArgumentException
                Exit Sub
            End Try
            If _BMPChanged = True Then
                ' The worker may rebuild or scroll _ModBMP in _MakeModImg; holding the same lock
                ' keeps it whole during the copy.
                SyncLock _ModBMP
                    If _Alpha <> 1F Then
                        ' The identity matrix with the alpha entry set to _Alpha scales every
                        ' pixel's opacity, so 0.5 draws the picture half transparent.
                        Dim cm As New System.Drawing.Imaging.ColorMatrix
                        cm.Matrix00 = 1
                        cm.Matrix11 = 1
                        cm.Matrix22 = 1
                        cm.Matrix33 = _Alpha
                        cm.Matrix44 = 1
                        Dim ia As New System.Drawing.Imaging.ImageAttributes
                        ia.SetColorMatrix(cm)
                        ' Copies a part as large as the whole bitmap from the scroll offset; GDI+
                        ' clips whatever falls outside the control.
                        e.Graphics.DrawImage(_ModBMP, New Rectangle(_XDst, _YDst, _ModBMP.Width, _ModBMP.Height), _XSrc, _YSrc, _ModBMP.Width, _ModBMP.Height, GraphicsUnit.Pixel, ia)
                    Else
                        Try
                            Using gmod As Graphics = Graphics.FromImage(_ModBMP)
                                gmod.InterpolationMode = InterpolationMode.HighQualityBicubic
                                ' The DC of the bitmap's Graphics is used only as a memory DC for
                                ' a GDI copy of _ModBMP.
                                Dim hdcSource As IntPtr = gmod.GetHdc
                                If hdcSource <> IntPtr.Zero Then
                                    Dim hdcg As IntPtr = e.Graphics.GetHdc
                                    If hdcg <> IntPtr.Zero Then
                                        ' GetHbitmap makes a new GDI bitmap on each paint, which
                                        ' is deleted again below.
                                        Dim hBmp As IntPtr = _ModBMP.GetHbitmap
                                        If hBmp <> IntPtr.Zero Then
                                            Dim hPic As IntPtr = SelectObject(hdcSource, hBmp)
                                            ' Copies _WDst x _HDst pixels from the scroll offset
                                            ' to the placement; a part of 2 pixels or less in
                                            ' either direction is not drawn.
                                            If hPic <> IntPtr.Zero AndAlso _WDst > 2 AndAlso _HDst > 2 Then
                                                BitBlt(hdcg, _XDst, _YDst, _WDst, _HDst, hdcSource, _XSrc, _YSrc, SRCCOPY)
                                            End If
                                            ' The previous object goes back into the DC, so the
                                            ' copy is no longer selected when it is deleted.
                                            If hPic <> IntPtr.Zero Then SelectObject(hdcSource, hPic)
                                            DeleteObject(hBmp)
                                        End If
                                        ' While the HDC is held the Graphics cannot be used, so
                                        ' both DCs are released before drawing the frame.
                                        e.Graphics.ReleaseHdc(hdcg)
                                    End If
                                    gmod.ReleaseHdc(hdcSource)
                                End If
                            End Using
                        Catch ex As Exception
                        End Try
                    End If
                End SyncLock
            End If
            ' The frame is drawn only while selection is allowed and a valid rectangle exists; it
            ' is recomputed in control pixels first.
            If _AllowSelect = True AndAlso _Sts._ValidRect = True Then
                _MakeModRect()
                ' Top edge: drawn only while its y lies in the control, and its ends are cut at 0
                ' or the control width in the four cases of lying inside, past the left, past the
                ' right or past both.
                If _ModRect.X >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y, _ModRect.X + _ModRect.Width, _ModRect.Y)
                ElseIf _ModRect.X < 0 AndAlso _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, 0, _ModRect.Y, _ModRect.X + _ModRect.Width, _ModRect.Y)
                ElseIf _ModRect.X >= 0 AndAlso _ModRect.X + _ModRect.Width > _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y, _WMe, _ModRect.Y)
                ElseIf _ModRect.X < 0 AndAlso _ModRect.X + _ModRect.Width > _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, 0, _ModRect.Y, _WMe, _ModRect.Y)
                End If
                ' Left edge: drawn only while its x lies in the control, its ends cut at 0 or the
                ' control height.
                If _ModRect.X >= 0 AndAlso _ModRect.X <= _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y, _ModRect.X, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X >= 0 AndAlso _ModRect.X <= _WMe AndAlso _ModRect.Y < 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, 0, _ModRect.X, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X >= 0 AndAlso _ModRect.X <= _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y + _ModRect.Height > _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y, _ModRect.X, _HMe)
                ElseIf _ModRect.X >= 0 AndAlso _ModRect.X <= _WMe AndAlso _ModRect.Y < 0 AndAlso _ModRect.Y + _ModRect.Height > _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, 0, _ModRect.X, _HMe)
                End If
                ' Bottom edge: the same cases as the top edge, taken at the bottom y.
                If _ModRect.X >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y + _ModRect.Height, _ModRect.X + _ModRect.Width, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X < 0 AndAlso _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, 0, _ModRect.Y + _ModRect.Height, _ModRect.X + _ModRect.Width, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X >= 0 AndAlso _ModRect.X + _ModRect.Width > _WMe AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X, _ModRect.Y + _ModRect.Height, _WMe, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X < 0 AndAlso _ModRect.X + _ModRect.Width > _WMe AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, 0, _ModRect.Y + _ModRect.Height, _WMe, _ModRect.Y + _ModRect.Height)
                End If
                ' Right edge: the same cases as the left edge, taken at the right x.
                If _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y >= 0 AndAlso _ModRect.Y <= _HMe AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X + _ModRect.Width, _ModRect.Y, _ModRect.X + _ModRect.Width, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y < 0 AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height <= _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X + _ModRect.Width, 0, _ModRect.X + _ModRect.Width, _ModRect.Y + _ModRect.Height)
                ElseIf _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y + _ModRect.Height >= 0 AndAlso _ModRect.Y + _ModRect.Height > _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X + _ModRect.Width, _ModRect.Y, _ModRect.X + _ModRect.Width, _HMe)
                ElseIf _ModRect.X + _ModRect.Width >= 0 AndAlso _ModRect.X + _ModRect.Width <= _WMe AndAlso _ModRect.Y + _ModRect.Height < 0 AndAlso _ModRect.Y + _ModRect.Height > _HMe Then
                    e.Graphics.DrawLine(_CurPen, _ModRect.X + _ModRect.Width, 0, _ModRect.X + _ModRect.Width, _HMe)
                End If
                ' Grips are drawn for a rectangle with area, or for the first point of point mode,
                ' where only grip 0 marks the point.
                If _Sts._Point1st = True OrElse (_ModRect.Width <> 0 AndAlso _ModRect.Height <> 0) Then
                    For I As Integer = 0 To 7
                        ' A grip is drawn only while its centre lies in the control.
                        If _GripRect(I).X + CInt(_GripRect(I).Width / 2) >= 0 AndAlso _GripRect(I).X + CInt(_GripRect(I).Width / 2) <= _WMe AndAlso _GripRect(I).Y + CInt(_GripRect(I).Height / 2) >= 0 AndAlso _GripRect(I).Y + CInt(_GripRect(I).Height / 2) <= _HMe Then e.Graphics.FillRectangle(_CurBrush, _GripRect(I))
                        If _Sts._Point1st = True Then Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            _LogOut(ex)
        Finally
            ' Focus is taken only while no control of the form holds it, so a repaint does not
            ' pull typing away from another control.
            If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.ContainsFocus Then
            ElseIf Me.InvokeRequired Then
                Me.Invoke(New _Dlg(AddressOf _MeFocus))
            Else
                _MeFocus()
            End If
            _InPaint = False
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the source named by _ImgFile, turns or flips it, copies it into a new _OrgBMP and
    ''' hands on to _MakeModImg; on any failure the previous picture stays.
    ''' </summary>
    Private Sub _MakeOrgImg(ByVal _ImgFile As String)
        Try
            Dim _Img As Image = Nothing
            ' A one-byte placeholder; the file path resizes it to the file length.
            Dim _Buf(0) As Byte
            If _ImgFile = "" Then Exit Sub
            If _ImgFile = "*" Then
                If _SrcBMP IsNot Nothing AndAlso _InvalidImg = False Then
                Else
                    Exit Sub
                End If
                Try
                    If _SrcBMP.Width = 0 Then Exit Sub
                Catch ex As Exception
                    _InvalidImg = True
                    _LogOut(New ApplicationException("Image Disposed Exception"))
                    Exit Sub
                End Try
                ' FromHbitmap over a GDI copy gives an image independent of _SrcBMP, and the GDI
                ' copy is deleted at once.
                Dim _hBmp As IntPtr = _SrcBMP.GetHbitmap
                _Img = Image.FromHbitmap(_hBmp)
                DeleteObject(_hBmp)
            ElseIf _ImgFile = "#" Then
                ' Takes whatever image the clipboard holds right now; without one nothing changes.
                _Img = Clipboard.GetImage
                If _Img Is Nothing Then Exit Sub
            ElseIf _ImgFile.IndexOf("::") > -1 Then
                If _AllowZip = False Then Exit Sub
                Try
                    ' The text before the first "::" is the archive and the rest the entry name:
                    ' "C:\a.zip::img/p.png" gives "C:\a.zip" and "img/p.png".
                    Dim _ZipPath As String = _ImgFile.Substring(0, _ImgFile.IndexOf("::"))
                    Dim _EntryName As String = _ImgFile.Substring(_ImgFile.IndexOf("::") + 2)
                    Using _ZipObj As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(_ZipPath, _Opt)
                        Dim _Entry As Ionic.Zip.ZipEntry = _ZipObj(_EntryName)
                        ' An archive without that entry leaves the picture unchanged.
                        If _Entry Is Nothing Then Exit Sub
                        Using _MS As New MemoryStream
                            _Entry.Extract(_MS)
                            _Img = Image.FromStream(_MS)
                        End Using
                    End Using
                Catch ex As Exception
                    _LogOut(ex)
                    Exit Sub
                End Try
            Else
                ' The same checks as the setter, repeated because rotation, comment and Reset
                ' setters call here directly.
                If File.Exists(_ImgFile) AndAlso Path.GetFileName(_ImgFile).IndexOf(".") <> -1 Then
                Else
                    Exit Sub
                End If
                Dim _Ext As String = Path.GetExtension(_ImgFile).ToLower()
                If Array.IndexOf(_ExtList, _Ext) <> -1 OrElse Array.IndexOf(_SPIExtList, _Ext) <> -1 Then
                Else
                    Exit Sub
                End If
                Dim _SrcFile As String = _ImgFile
                ' Only a target that exists replaces the shortcut, and it must carry an accepted
                ' extension itself.
                If _Ext = ".lnk" Then
                    Dim _wsc As IWshRuntimeLibrary.IWshShortcut = CType(_Shell.CreateShortcut(_ImgFile), IWshRuntimeLibrary.IWshShortcut)
                    If File.Exists(_wsc.TargetPath) Then
                        _SrcFile = _wsc.TargetPath
                        If File.Exists(_SrcFile) AndAlso Path.GetFileName(_SrcFile).IndexOf(".") <> -1 Then
                        Else
                            Exit Sub
                        End If
                        _Ext = Path.GetExtension(_SrcFile).ToLower()
                        If Array.IndexOf(_ExtList, _Ext) <> -1 OrElse Array.IndexOf(_SPIExtList, _Ext) <> -1 Then
                        Else
                            Exit Sub
                        End If
                    End If
                End If
                ' Built-in formats are read through a file mapping: the whole file is copied into
                ' memory, every handle closed, and the image decoded from the copy, so the file is
                ' not kept open.
                If Array.IndexOf(_ExtList, _Ext) > -1 Then
                    ' Other readers may keep the file open, and a missing file fails instead of
                    ' being created.
                    _hFile = CreateFile(_SrcFile, GENERIC_READ, FILE_SHARE_READ, 0, OPEN_EXISTING, 0, 0)
                    If _hFile = New IntPtr(INVALID_HANDLE_VALUE) Then Exit Sub
                    ' A size of 0,0 maps the whole file.
                    Dim _hMap As Integer = CreateFileMapping(CInt(_hFile), 0, PAGE_READONLY, 0, 0, "OrgImage")
                    ' A failed mapping closes the file handle before leaving.
                    If _hMap <= 0 Then CloseHandle(CInt(_hFile)) : Exit Sub
                    ' FileLen returns Long; a file beyond Integer range makes CInt throw, and the
                    ' Catch below leaves the picture unchanged.
                    Dim _Len As Integer = CInt(FileLen(_SrcFile))
                    Dim _pView As IntPtr = MapViewOfFile(_hMap, FILE_MAP_READ, 0, 0, _Len)
                    ReDim _Buf(_Len - 1)
                    Marshal.Copy(_pView, _Buf, 0, _Len)
                    UnmapViewOfFile(_pView)
                    CloseHandle(_hMap)
                    CloseHandle(CInt(_hFile))
                    Dim _MSBuf As New MemoryStream(_Buf)
                    _Img = Image.FromStream(_MSBuf)
                Else
                    ' Formats outside _ExtList go to _SPI, and only while it reported itself
                    ' enabled.
                    If _SpiEnb = True AndAlso Array.IndexOf(_SPIExtList, _Ext) > -1 Then
                        If _SpiEnb = True Then _Img = _SPI.GetPicture(_ImgFile)
                    Else
                        Exit Sub
                    End If
                End If
            End If
            ' With comments on, the file's own comment is read only when no text was set; the
            ' label sits 15 pixels from the left and 25 above the bottom.
            If _AllowComment = True Then
                If _Comment = "" Then _GetComment(_ImgFile)
                If _Comment <> "" Then
                    _L_Comment.Text = _Comment
                    _L_Comment.Location = New Point(15, Me.Height - 25)
                    _L_Comment.Visible = True
                Else
                    _L_Comment.Visible = False
                End If
            End If
            ' A quarter turn swaps the sides, so _OrgBMP is made with the turned shape: 400 x 300
            ' turned left gives 300 x 400.
            If _RotR = True OrElse _RotL = True Then
                _HOrg = _Img.Width
                _WOrg = _Img.Height
            Else
                _WOrg = _Img.Width
                _HOrg = _Img.Height
            End If
            If _OrgBMP IsNot Nothing Then _OrgBMP.Dispose()
            _OrgBMP = New Bitmap(_WOrg, _HOrg)
            If _RotR = True Then
                _Img.RotateFlip(RotateFlipType.Rotate90FlipNone)
            ElseIf _RotL = True Then
                _Img.RotateFlip(RotateFlipType.Rotate270FlipNone)
            ElseIf _FlipH = True Then
                _Img.RotateFlip(RotateFlipType.RotateNoneFlipX)
            ElseIf _FlipV = True Then
                ' Turning by 180 degrees and then flipping horizontally equals a vertical flip.
                _Img.RotateFlip(RotateFlipType.Rotate180FlipX)
            End If
            ' DrawImage(img, 0, 0) sizes the image by resolution. Giving the target the source DPI
            ' draws it pixel for pixel; otherwise a 72-dpi image would be enlarged by 96/72. The
            ' bitmap is set back to 96 dpi afterwards.
            ' libgdiplus reports 0 dpi where GDI+ has 96 (FromHbitmap, a JPEG without density), and
            ' SetResolution refuses 0: such an image is drawn at the target's own 96 dpi.
            If _Img.HorizontalResolution > 0 AndAlso _Img.VerticalResolution > 0 Then _OrgBMP.SetResolution(_Img.HorizontalResolution, _Img.VerticalResolution)
            Using _G As Graphics = Graphics.FromImage(_OrgBMP)
                _G.DrawImage(_Img, 0, 0)
            End Using
            ' _OrgBMP holds its own copy, so the decoded image is released.
            _Img.Dispose()
            _OrgBMP.SetResolution(96, 96)
            ' Scroll and placement start over; _MakeModImg places the new picture because the new
            ' _OrgBMP changes the layout key.
            _XSrc = 0
            _YSrc = 0
            _XDst = 0
            _YDst = 0
            _WDst = _WMe
            _HDst = _HMe
            _MakeModImg(Nothing, False)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows _DspRect, in image pixels, as large as the control allows. The rectangle is fitted to
    ''' the image, the scale is chosen by the tighter axis, and the scroll offset points at the
    ''' rectangle's corner.
    ''' </summary>
    Private Sub _MakeModImg2()
        Try
            ' Without a decoded image there is nothing to fit the rectangle to.
            If _WOrg <> 0 AndAlso _HOrg <> 0 Then
            Else
                Exit Sub
            End If
            ' The position is clamped after the size, so a rectangle wider or taller than the
            ' image starts at its edge.
            If _DspRect.X < 0 Then _DspRect.X = 0
            If _DspRect.Y < 0 Then _DspRect.Y = 0
            ' A width of 0 or larger than the image means the whole width; the same for height
            ' below.
            If _DspRect.Width > 0 AndAlso _DspRect.Width <= _WOrg Then
            Else
                _DspRect.Width = _WOrg
            End If
            If _DspRect.Height > 0 AndAlso _DspRect.Height <= _HOrg Then
            Else
                _DspRect.Height = _HOrg
            End If
            ' With an 800-pixel image, a rectangle at x 700 and 200 wide moves back to x 600.
            If _DspRect.X + _DspRect.Width > _WOrg Then _DspRect.X = _WOrg - _DspRect.Width
            If _DspRect.Y + _DspRect.Height > _HOrg Then _DspRect.Y = _HOrg - _DspRect.Height
            ' For a 400 x 300 control and a 200 x 100 rectangle, 2 > 1.33, so the width fits:
            ' scale 400 / 200 = 2, shown 400 x 200, centred 50 pixels down.
            If _DspRect.Width / _DspRect.Height > _WMe / _HMe Then
                _CurScale = CSng(_WMe / _DspRect.Width)
            Else
                _CurScale = CSng(_HMe / _DspRect.Height)
            End If
            ' The scroll offset is the rectangle's corner in _ModBMP pixels, so the rectangle
            ' starts at the control's edge before alignment moves it.
            _XSrc = CInt(_DspRect.X * _CurScale)
            _YSrc = CInt(_DspRect.Y * _CurScale)
            _XDst = 0
            _YDst = 0
            _WDst = CInt(_DspRect.Width * _CurScale)
            _HDst = CInt(_DspRect.Height * _CurScale)
            ' Alignment moves the shown part only along the axis with room left over.
            If _AlignLeft = True Then
            ElseIf _AlignRight = True Then
                _XDst = _WMe - _WDst
            ElseIf _AlignCenterWidth = True Then
                _XDst = CInt((_WMe - _WDst) / 2)
            End If
            If _AlignTop = True Then
            ElseIf _AlignBottom = True Then
                _YDst = _HMe - _HDst
            ElseIf _AlignCenterHight = True Then
                _YDst = CInt((_HMe - _HDst) / 2)
            End If
            ' Refreshed from the bitmap; zero sizes or scale are raised to 1 so the bitmap below
            ' can be made.
            _WOrg = _OrgBMP.Width
            _HOrg = _OrgBMP.Height
            If _WOrg = 0 OrElse _HOrg = 0 OrElse _CurScale = 0 Then
                If _WOrg = 0 Then _WOrg = 1
                If _HOrg = 0 Then _HOrg = 1
                If _CurScale = 0 Then _CurScale = 1
            End If
            _PrvScale = _CurScale
            If _ModBMP IsNot Nothing Then _ModBMP.Dispose()
            ' The whole image at the scale, not only the shown part: 800 x 600 at scale 2 is 1600
            ' x 1200.
            _ModBMP = New Bitmap(CInt(_WOrg * _CurScale), CInt(_HOrg * _CurScale))
            Using _G As Graphics = Graphics.FromImage(_ModBMP)
                _G.DrawImage(_OrgBMP, 0, 0, _ModBMP.Width, _ModBMP.Height)
            End Using
            ' Recording the key makes a later _MakeModImg with the same layout keep this placement
            ' instead of aligning anew.
            _Layout = _LayoutKey()
            ' Under _NoWork the setters only store, so neither recomputes nor reports here.
            _NoWork = True
            OzCurrentScale = _CurScale
            OzDisplayRectangle = _DspRect
            _NoWork = False
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills _Comment from the file, only when comments are on, the source is an existing file and
    ''' no text is set yet.
    ''' </summary>
    Private Sub _GetComment(ByVal _File As String)
        Try
            If _AllowComment = True AndAlso _File <> "" AndAlso _File <> "#" AndAlso _File <> "*" AndAlso File.Exists(_File) AndAlso _Comment = "" Then
            Else
                Exit Sub
            End If
            ' Only the ".jpg" extension is searched; the property item with id 40092 and type 1 is
            ' read as UTF-16 text, and the trailing NUL characters are trimmed.
            If Path.GetExtension(_File).ToLower() = ".jpg" Then
                Using _JpgImg As Image = Image.FromFile(_ImgFile)
                    For Each _Prop As System.Drawing.Imaging.PropertyItem In _JpgImg.PropertyItems
                        If _Prop.Id = 40092 AndAlso _Prop.Type = 1 Then
                            _Comment = System.Text.Encoding.Unicode.GetString(_Prop.Value)
                            _Comment = _Comment.Trim(Chr(0))
                            Exit For
                        End If
                    Next
                End Using
            End If
            ' An NTFS alternate data stream named Comment; it is probed with CreateFile first, so
            ' a file without one is skipped without an exception.
            Dim _StrmPath As String = _File & ":Comment"
            _hFile = CreateFile(_StrmPath, GENERIC_READ, 0, 0, OPEN_EXISTING, 0, 0)
            If _hFile <> New IntPtr(INVALID_HANDLE_VALUE) Then
                CloseHandle(CInt(_hFile))
                Dim _FSO As Scripting.FileSystemObject = New Scripting.FileSystemObject
                ' FileSystemObject reads the stream as ASCII text (TristateFalse), and the text is
                ' appended after a space.
                Dim _TS As Scripting.TextStream = _FSO.OpenTextFile(_StrmPath, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                Dim _Txt As String = _TS.ReadAll
                _TS.Close()
                _Comment = _Comment & " " & Trim(_Txt)
                If _FSO IsNot Nothing Then _FSO = Nothing
            End If
            ' Stored under _NoWork so the setter does not decode the image again, which would call
            ' back here.
            If _Comment <> "" Then
                _NoWork = True
                OzCommentText = _Comment
                If _AllowToolTip = True Then _TT.SetToolTip(Me, _Comment)
                _NoWork = False
            End If
        Catch ex As ThreadAbortException
            _LogOut(ex)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derives the aspect-adjusted limits used by _LimitSize. Maximums outside 2 up to the image
    ''' size are replaced by the image size, and the aspect shortens whichever maximum would break
    ''' it.
    ''' </summary>
    Private Sub _MakeAsp()
        Dim _BaseAsp As Single
        Try
            ' This writes the property values themselves: a maximum of 0 becomes the image width,
            ' for example 800.
            If _MaxW > 1 AndAlso _MaxW <= _WOrg Then
            Else
                _MaxW = _WOrg
            End If
            If _MaxH > 1 AndAlso _MaxH <= _HOrg Then
            Else
                _MaxH = _HOrg
            End If
            ' With no image, or one only a pixel wide or high, the aspect is turned off.
            If _MaxW > 1 AndAlso _MaxH > 1 Then
            Else
                _Asp = 0
                _MaxWAsp = 0
                _MaxHAsp = 0
                _MinWAsp = 0
                _MinHAsp = 0
                Exit Sub
            End If
            _MaxWAsp = _MaxW
            _MaxHAsp = _MaxH
            _MinWAsp = _MinW
            _MinHAsp = _MinH
            ' The maximum box's own height to width; for 400 x 300 it is 0.75.
            _BaseAsp = CSng(_MaxH / _MaxW)
            If _Asp <> 0 Then
                ' A flatter aspect keeps the width limits: 400 x 300 with 0.5 gives a maximum
                ' height of 200, and the minimum height is half the minimum width.
                If _Asp < _BaseAsp Then
                    _MaxHAsp = CInt(_MaxW * _Asp)
                    _MinHAsp = CInt(_MinW * _Asp)
                ElseIf _Asp > _BaseAsp Then
                    _MaxWAsp = CInt(_MaxH / _Asp)
                    _MinWAsp = CInt(_MinH / _Asp)
                End If
            End If
        Catch ex As Exception
            _LogOut(ex)
        Finally
        End Try
    End Sub

    Private Sub _SendImgEvnt()
        Dim _Args As OzImageFileChangedEventArgs
        Try
            ' No event is raised before initialisation ends.
            If _Inzed = False Then Exit Sub
            _Args = New OzImageFileChangedEventArgs
            _Args.ImageFile = _ImgFile
            RaiseEvent OzImageFileChanged(Me, _Args)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _SendDspRectEvnt()
        Dim _Args As OzDisplayedRectangleChangedEventArgs
        Try
            ' Suppressed under _NoWork, so the value stored by _MakeModImg2 is not reported a
            ' second time.
            If _Inzed = True AndAlso _NoWork = False Then
            Else
                Exit Sub
            End If
            _Args = New OzDisplayedRectangleChangedEventArgs
            _Args.DisplayedRectangle = _DspRect
            RaiseEvent OzDisplayedRectangleChanged(Me, _Args)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _SendSelRectEvnt()
        Dim _Args As OzSelectedRectangleChangedEventArgs
        Try
            ' After the first report, _MadeRect lets later changes through even under _NoWork, so
            ' a Reset that drops a selection is still reported.
            If _Inzed = True AndAlso (_NoWork = False OrElse _MadeRect = True) Then
            Else
                Exit Sub
            End If
            _Args = New OzSelectedRectangleChangedEventArgs
            ' A state without a valid rectangle reports an empty one.
            If _Sts._ValidRect = True Then
                _Args.SelectedRectangle = _CurRect
            Else
                _Args.SelectedRectangle = New Rectangle(0, 0, 0, 0)
            End If
            RaiseEvent OzSelectedRectangleChanged(Me, _Args)
            _MadeRect = True
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _SendScaleEvnt()
        Dim _Args As OzScaleChangedEventArgs
        Try
            If _Inzed = False Then Exit Sub
            _Args = New OzScaleChangedEventArgs
            _Args.DisplayedScale = _CurScale
            RaiseEvent OzScaleChanged(Me, _Args)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _SendAliEvnt()
        Dim _Args As OzAlignChangedEventArgs
        Try
            If _Inzed = False Then Exit Sub
            _Args = New OzAlignChangedEventArgs
            _Args.AlignBottom = _AlignBottom
            _Args.AlignHightCenter = _AlignCenterHight
            _Args.AlignLeft = _AlignLeft
            _Args.AlignRight = _AlignRight
            _Args.AlignTop = _AlignTop
            _Args.AlignWidthCenter = _AlignCenterWidth
            _Args.InnerFit = _InFit
            _Args.OuterFit = _OutFit
            RaiseEvent OzAlignChanged(Me, _Args)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _SendRotEvnt()
        Dim _Args As OzRotationChangedEventArgs
        Try
            If _Inzed = False Then Exit Sub
            _Args = New OzRotationChangedEventArgs
            _Args.FlipHolizontal = _FlipH
            _Args.FlipVertical = _FlipV
            _Args.RotationLeft = _RotL
            _Args.RotationRight = _RotR
            RaiseEvent OzRotationChanged(Me, _Args)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drag mode draws a selection between press and release; point mode takes its corners from two
    ''' separate clicks.
    ''' </summary>
    Public Enum _EnumSelMode As Integer
        _DragMode = 0
        _PointMode = 1
    End Enum
    ''' <summary>
    ''' One gesture: which kind it is, where it started, where it stands, whether it is finished and
    ''' whether the selection is valid.
    ''' </summary>
    Public Structure _StrcSts
        ''' <summary>
        ''' Start point in the units of _Me_MouseUp: client pixels divided by the scale.
        ''' </summary>
        Dim _StartPoint As Point
        Dim _CurrentPoint As Point
        ''' <summary>
        ''' A new selection being drawn in drag mode.
        ''' </summary>
        Dim _Make As Boolean
        ''' <summary>
        ''' Point mode after the first click; the second click sets _Point2nd instead.
        ''' </summary>
        Dim _Point1st As Boolean
        Dim _Point2nd As Boolean
        ''' <summary>
        ''' Tells _MakeRect to finish: cut the selection and report it, or drop it when it has no
        ''' area.
        ''' </summary>
        Dim _EndMake As Boolean
        Dim _Set As Boolean
        ''' <summary>
        ''' _MoveFrame moves the selection, _MovePicture scrolls the picture or marks a drag-out,
        ''' _SizeChange resizes at _StrPos.
        ''' </summary>
        Dim _MoveFrame As Boolean
        Dim _MovePicture As Boolean
        Dim _SizeChange As Boolean
        ''' <summary>
        ''' Whether _CurRect is a selection to draw and report.
        ''' </summary>
        Dim _ValidRect As Boolean
    End Structure
    ''' <summary>
    ''' A parameterless target for Invoke, used for _MeFocus, _StsReset and _SendSelRectEvnt.
    ''' </summary>
    Private Delegate Sub _Dlg()

    ''' <summary>
    ''' Every Catch in the control ends here; the message goes to Debug output, which is compiled
    ''' only into builds with the DEBUG constant, and execution carries on.
    ''' </summary>
    Public Sub _LogOut(_OutEx As Exception)
        Debug.WriteLine("[" & _OutEx.Message & "]")
    End Sub


    Private Sub Me_Resize(sender As Object, e As EventArgs)
        Try
            ' Cached so the layout code and the frame clipping need not read the control size.
            _WMe = Me.Width
            _HMe = Me.Height
            ' Without an image the placeholder is renewed, so OnPaint still has a 1 x 1 bitmap to
            ' lock and skip.
            If _ImgFile = "" Then
                If _ModBMP IsNot Nothing Then _ModBMP.Dispose()
                _ModBMP = New Bitmap(1, 1)
            End If
            ' A new control size changes the layout key, so the picture is placed again and a fit
            ' computes a new scale.
            _MakeModImg(Nothing, False)
            If _InPaint = False Then Invalidate()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread for the life of the control. Each pass blocks in Monitor.Wait
    ''' while _Q_Point is empty, until _Me_MouseUp pulses _LockObj1, then handles only the newest
    ''' state on _Q_Point, so a release pushed while this loop was busy is handled on the next pass.
    ''' A cancel request is seen only after the next wakeup.
    ''' </summary>
    Private Sub _BGW_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles _BGW.DoWork
        Dim _Exit As Boolean
        Dim _CurPoint As Point
        ' This local hides the field of the same name; _MakeRect receives this popped snapshot,
        ' not the field.
        Dim _Sts As _StrcSts
        Try
            Do
                If _BGW.CancellationPending = True Then
                    _Exit = True
                    e.Cancel = True
                    Exit Sub
                End If
                SyncLock _LockObj1
                    ' Wait releases the lock until a pulse; a state pushed before this point is
                    ' seen by the count test, so no release is missed.
                    If _Q_Point.Count = 0 Then Monitor.Wait(_LockObj1)
                End SyncLock
                If _Q_Point.Count > 0 Then
                    SyncLock _LockObj1
                        ' Pop returns the newest state, and the clear drops any older ones, so
                        ' only the last release is handled.
                        _Sts = _Q_Point.Pop
                        _CurPoint = _Sts._CurrentPoint
                        _Q_Point.Clear()
                    End SyncLock
                    ' Rectangle gestures go to _MakeRect, a picture drag to _MakeModImg in scroll
                    ' mode.
                    If _Sts._Make = True OrElse _Sts._MoveFrame = True OrElse _Sts._SizeChange = True OrElse _Sts._Point1st = True OrElse _Sts._Point2nd = True Then
                        _MakeRect(_CurPoint, _Sts)
                    ElseIf _Sts._MovePicture = True Then
                        _MakeModImg(_CurPoint, True)
                    End If
                    ' A repaint is requested once there is a bitmap to draw.
                    If _ModBMP Is Nothing = False Then
                        If _InPaint = False Then Invalidate()
                    End If
                End If
            Loop While _Exit = False

        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _Me_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim _Pt As Point
        Try
            ' Only the left button ends a gesture; the Finally still resets the cursor, the drag
            ' timer, the Ctrl count and the grip.
            If e.Button <> MouseButtons.Left Then Exit Sub
            ' Client pixels divided by the scale: a release at x 300 at scale 2 gives 150;
            ' _MakeRect adds the scroll and placement.
            _Pt = New Point(CInt(e.X / _CurScale), CInt(e.Y / _CurScale))
            ' A drag-mode release where it was pressed is a plain click, so the selection is
            ' dropped at once without involving the worker.
            If _Sts._Make = True AndAlso _Pt = _Sts._StartPoint Then
                _StsReset()
                Exit Sub
            End If
            If _Sts._MovePicture = True OrElse _Sts._MoveFrame = True OrElse _Sts._SizeChange = True OrElse _Sts._Make = True OrElse _Sts._Point1st = True OrElse _Sts._Point2nd = True Then
                _WkSts = _Sts
                _WkSts._CurrentPoint = _Pt
                ' The first click of point mode must not finish the gesture, so the worker only
                ' marks the point.
                If _Sts._Point1st = True Then
                    _WkSts._EndMake = False
                Else
                    _WkSts._EndMake = True
                End If
                SyncLock _LockObj1
                    ' Only this release is left for the worker, and the pulse wakes it if it is
                    ' waiting.
                    _Q_Point.Clear()
                    _Q_Point.Push(_WkSts)
                    Monitor.Pulse(_LockObj1)
                End SyncLock
                ' The field is marked finished too, so a second click of point mode starts from a
                ' completed state.
                If _Sts._Point1st = False Then _Sts._EndMake = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        Finally
            Me.Cursor = Cursors.Arrow
            _TimDrg.Stop()
            ' Hand mode reached by pressing Ctrl twice lasts for one drag only.
            _CtrlCnt = 0
            _GripPos = -1
            Me.Focus()
        End Try
    End Sub

    Private Sub Me_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim _Bmp, _Clone As Bitmap
        Dim _BT As BitmapTransfer
        Dim _hWnd As IntPtr
        Dim _Files() As String
        Try
            ' A selection dragged from an OzPB comes as BitmapTransfer; it is ignored when the
            ' stored window handle is this control's own, so dropping on itself does nothing.
            If e.Data.GetDataPresent(GetType(BitmapTransfer).ToString) Then
                _BT = CType(e.Data.GetData(GetType(BitmapTransfer).ToString, True), BitmapTransfer)
                _Bmp = _BT.ToBitmap
                If _Bmp IsNot Nothing Then
                    _hWnd = CType(e.Data.GetData(GetType(IntPtr).ToString), IntPtr)
                    If _hWnd <> Me.Handle Then
                        ' A clone is handed on because OzSrcBitmap takes ownership and disposes
                        ' its bitmap later.
                        _Clone = CType(_Bmp.Clone, Bitmap)
                        OzSrcBitmap = _Clone
                    End If
                End If
            ElseIf e.Data.GetDataPresent(DataFormats.Bitmap) Then
                _Bmp = CType(e.Data.GetData(DataFormats.Bitmap, True), Bitmap)
                If _Bmp IsNot Nothing Then
                    _Clone = CType(_Bmp.Clone, Bitmap)
                    OzSrcBitmap = _Clone
                End If
            ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
                _Files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
                ' Only the first of several dropped files is shown.
                OzImageFile = _Files(0)
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub Me_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim _hWnd As IntPtr
        Try
            ' During this control's own drag-out, the preview leaves the desktop lock and is
            ' locked to this control at the cursor.
            If _Sts._MovePicture = True Then
                _OnMe = True
                _hWnd = GetDesktopWindow()
                ImageList_DragLeave(_hWnd)
                _hWnd = Me.Handle
                ImageList_DragEnter(_hWnd, Cursor.Position.X, Cursor.Position.Y)
            End If
            ' Only the three formats Me_DragDrop reads are offered a copy effect.
            If e.Data.GetDataPresent(GetType(BitmapTransfer).ToString) OrElse e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub Me_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        Dim _hWnd As IntPtr
        Try
            ' When the drag-out leaves the control, the preview moves back to the desktop lock, so
            ' screen coordinates apply again.
            If _Sts._MovePicture = True Then
                _OnMe = False
                _hWnd = Me.Handle
                ImageList_DragLeave(_hWnd)
                _hWnd = GetDesktopWindow()
                ImageList_DragEnter(_hWnd, Cursor.Position.X, Cursor.Position.Y)
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drags the current selection out of the control with an ImageList preview. DoDragDrop blocks
    ''' until the drop ends, after which the preview and the hand cursor are removed.
    ''' </summary>
    Private Sub _DragStart()
        Dim _Data As DataObject
        Dim _Size As Size
        Dim _H, _W As Integer
        Dim _hWnd As IntPtr
        Dim _Pos As Point
        Try
            _Sts._MovePicture = True
            _Size = OzSelectedImage.Size
            _hWnd = GetDesktopWindow()
            ' The preview is at most 200 pixels on its longer side; a selection that stays smaller
            ' at the current scale is shown at that size.
            _W = 200
            _H = 200
            ' Example: 300 x 150 at scale 0.5 is 150 x 75, under 200, so the box starts at 150 x
            ' 150 from the longer side.
            If _Size.Width * OzCurrentScale < 200 AndAlso _Size.Height * OzCurrentScale < 200 Then
                If _Size.Height > _Size.Width Then
                    _W = CInt(_Size.Height * OzCurrentScale)
                    _H = CInt(_Size.Height * OzCurrentScale)
                Else
                    _W = CInt(_Size.Width * OzCurrentScale)
                    _H = CInt(_Size.Width * OzCurrentScale)
                End If
            End If
            ' The box is then shaped like the selection: 150 x 150 with height / width 0.5 becomes
            ' 150 x 75, and 800 x 400 at scale 1 becomes 200 x 100.
            If _Size.Height / _Size.Width < 1 Then
                _H = CInt(_Size.Height / _Size.Width * _W)
            ElseIf _Size.Height / _Size.Width > 1 Then
                _W = CInt(_Size.Width / _Size.Height * _H)
            End If
            Using _Bmp As New Bitmap(_W, _H)
                Using _G As Graphics = Graphics.FromImage(_Bmp)
                    _G.DrawImage(OzSelectedImage, 0, 0, _W, _H)
                    _DragSize = _Bmp.Size
                    _IL.Images.Clear()
                    _IL.ImageSize = _DragSize
                    _IL.Images.Add(_Bmp)
                    _Pos = Cursor.Position
                    ' The hotspot is the preview's centre, so the image hangs centred on the
                    ' cursor.
                    ImageList_BeginDrag(_IL.Handle, 0, CInt(_DragSize.Width / 2), CInt(_DragSize.Height / 2))
                    Me.Cursor = Cursors.Hand
                    ImageList_DragEnter(_hWnd, _Pos.X, _Pos.Y)
                    ' The timer moves the preview while DoDragDrop blocks the mouse handlers.
                    _TimDrg.Start()
                End Using
            End Using
            _Data = New DataObject
            ' The same picture in two formats: BitmapTransfer for another OzPB and a plain bitmap
            ' for other targets, with this window's handle to recognise a drop on itself.
            _Data.SetData(GetType(BitmapTransfer), New BitmapTransfer(OzSelectedImage))
            _Data.SetData(DataFormats.Bitmap, OzSelectedImage)
            _Data.SetData(GetType(IntPtr), Me.Handle)
            Me.DoDragDrop(_Data, DragDropEffects.Copy)
            _TimDrg.Stop()
            Me.Cursor = Cursors.Arrow
            _Sts._MovePicture = False
            _hWnd = GetDesktopWindow()
            ImageList_DragLeave(_hWnd)
            ImageList_EndDrag()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _TimDrg_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _TimDrg.Tick
        Try
            ' Locked to this control the preview needs client coordinates, locked to the desktop
            ' it needs screen coordinates.
            If _OnMe = True Then
                ImageList_DragMove(Me.PointToClient(Cursor.Position).X, Me.PointToClient(Cursor.Position).Y)
            Else
                ImageList_DragMove(Cursor.Position.X, Cursor.Position.Y)
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _Me_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            ' Without a file path or with the wheel disabled, the scale stays as it is.
            If _ImgFile <> "" AndAlso _AllowWheel = True Then
            Else
                Exit Sub
            End If
            ' The fits are turned off first, otherwise _MakeModImg would replace the new scale
            ' with the fit's.
            If _InFit = True Then OzInnerFit = False
            If _OutFit = True Then OzOuterFit = False
            ' Every notch in a direction changes the scale by 0.1, whatever the size of Delta: 1.0
            ' becomes 1.1 or 0.9.
            If e.Delta > 0 Then
                _CurScale += 0.1F
            Else
                _CurScale -= 0.1F
            End If
            OzCurrentScale = _CurScale
        Catch ex As Exception
            _LogOut(ex)
        Finally
            Me.Focus()
        End Try
    End Sub

    Private Sub _Me_KeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        Try
            If _ImgFile = "" Then Exit Sub
            Me.Cursor = Cursors.Arrow
            ' Bound to PreviewKeyDown so arrows and other keys reach the control before it would
            ' treat them as navigation.
            Select Case e.KeyCode
                ' The numeric keypad plus and minus act like the wheel and share its permission.
                Case Keys.Add
                    If _AllowWheel = True Then
                        If _InFit = True Then OzInnerFit = False
                        If _OutFit = True Then OzOuterFit = False
                        _CurScale += 0.1F
                        OzCurrentScale = _CurScale
                    End If
                Case Keys.Subtract
                    If _AllowWheel = True Then
                        If _InFit = True Then OzInnerFit = False
                        If _OutFit = True Then OzOuterFit = False
                        _CurScale -= 0.1F
                        OzCurrentScale = _CurScale
                    End If
                Case Keys.Left
                    If _AllowKMove = True Then _KeyMove(-1, 0)
                Case Keys.Right
                    If _AllowKMove = True Then _KeyMove(1, 0)
                Case Keys.Up
                    If _AllowKMove = True Then _KeyMove(0, -1)
                Case Keys.Down
                    If _AllowKMove = True Then _KeyMove(0, 1)
                ' Ctrl presses count 1, 2 and then back to 0; the second press turns on hand mode
                ' and shows the hand cursor.
                Case Keys.ControlKey
                    _CtrlCnt += 1
                    If _CtrlCnt > 2 Then _CtrlCnt = 0
                    If _CtrlCnt = 2 Then Me.Cursor = Cursors.Hand
            End Select
        Catch ex As Exception
            _LogOut(ex)
        Finally
            Me.Focus()
        End Try
    End Sub

    Private Sub _MeFocus()
        Me.Focus()
    End Sub

    Private Sub _CMS_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _CMS.Opening
        Try
            ' The separator is shown when at least one of reset and clear is offered.
            If _AllowReset = True OrElse _AllowClr = True Then
                _Sep2.Visible = True
            Else
                _Sep2.Visible = False
            End If
            ' Copy is offered only for a valid selection with a rectangle other than the empty
            ' one.
            If _AllowCopy = True AndAlso _Sts._ValidRect = True AndAlso _CurRect <> Nothing AndAlso _CurRect <> New Rectangle(0, 0, 0, 0) Then
                _MI_Copy.Enabled = True
            Else
                _MI_Copy.Enabled = False
            End If
            If _AllowPst = True Then
                _MI_Pst.Enabled = True
            Else
                _MI_Pst.Enabled = False
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_InnerFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_InnerFit.Click
        Try
            ' A click toggles inner fit; the scale items are enabled only while no fit is on.
            If _InFit = True Then
                OzInnerFit = False
                _MI_Scale.Enabled = True
            Else
                OzInnerFit = True
                _MI_Scale.Enabled = False
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_OuterFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_OuterFit.Click
        Try
            ' A click toggles outer fit, enabling the scale items when it goes off.
            If _OutFit = True Then
                OzOuterFit = False
                _MI_Scale.Enabled = True
            Else
                OzOuterFit = True
                _MI_Scale.Enabled = False
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Reset.Click
        Try
            ' Resets with the current path, which for a shortcut is its resolved target.
            Reset(OzImageFile)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Clr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Clr.Click
        Try
            OzImageFile = ""
            Reset("")
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Copy.Click
        Try
            ' Passing True leaves the data on the clipboard after the application exits.
            Clipboard.SetDataObject(_SelBMP, True)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub


    Private Sub _MI_Pst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Pst.Click
        Try
            ' An image replaces the source through OzSrcBitmap; text without an image becomes the
            ' comment instead.
            If Clipboard.ContainsImage = True Then
                OzSrcBitmap = CType(Clipboard.GetImage, Bitmap)
            ElseIf Clipboard.ContainsText = True Then
                OzCommentText = Clipboard.GetText
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_P100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_P100.Click
        Try
            ' The scale items are reachable only while _MI_Scale is visible, that is without a
            ' fit; the setter clamps the sum to 0.001..100.
            OzCurrentScale = OzCurrentScale + 1
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_P10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_P10.Click
        Try
            OzCurrentScale = OzCurrentScale + 0.1F
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_P1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_P1.Click
        Try
            OzCurrentScale = OzCurrentScale + 0.01F
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_Org_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_Org.Click
        Try
            ' Back to one display pixel per image pixel.
            OzCurrentScale = 1
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_M1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_M1.Click
        Try
            OzCurrentScale = OzCurrentScale - 0.01F
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_M10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_M10.Click
        Try
            OzCurrentScale = OzCurrentScale - 0.1F
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Scl_M100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Scl_M100.Click
        Try
            OzCurrentScale = OzCurrentScale - 1
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_VirPos_Top_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_VirPos_Top.Click
        Try
            ' A click toggles top alignment; unchecking it leaves the vertical axis placed like
            ' top.
            If _AlignTop = True Then
                OzAlignTop = False
            Else
                OzAlignTop = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_VirPos_Mid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_VirPos_Mid.Click
        Try
            ' A click toggles vertical centring.
            If _AlignCenterHight = True Then
                OzAlignHightCenter = False
            Else
                OzAlignHightCenter = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_VirPos_Btm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_VirPos_Btm.Click
        Try
            ' A click toggles bottom alignment.
            If _AlignBottom = True Then
                OzAlignBottom = False
            Else
                OzAlignBottom = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_HorPos_L_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_HorPos_L.Click
        Try
            ' A click toggles left alignment.
            If _AlignLeft = True Then
                OzAlignLeft = False
            Else
                OzAlignLeft = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_HorPos_Cnt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_HorPos_Cnt.Click
        Try
            ' A click toggles horizontal centring; unchecked, the axis is placed like left.
            If _AlignCenterWidth = True Then
                OzAlignWidthCenter = False
            Else
                OzAlignWidthCenter = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_HorPos_R_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_HorPos_R.Click
        Try
            ' A click toggles right alignment.
            If _AlignRight = True Then
                OzAlignRight = False
            Else
                OzAlignRight = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Rot_R_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Rot_R.Click
        Try
            ' A click toggles the right turn; the image is decoded again in either direction.
            If _RotR = True Then
                OzRotateRight = False
            Else
                OzRotateRight = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Rot_L_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Rot_L.Click
        Try
            ' A click toggles the left turn.
            If _RotL = True Then
                OzRotateLeft = False
            Else
                OzRotateLeft = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Flip_H_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Flip_H.Click
        Try
            ' A click toggles the horizontal flip.
            If _FlipH = True Then
                OzFlipHorizontal = False
            Else
                OzFlipHorizontal = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Private Sub _MI_Flip_V_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _MI_Flip_V.Click
        Try
            ' A click toggles the vertical flip.
            If _FlipV = True Then
                OzFlipVertical = False
            Else
                OzFlipVertical = True
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Brings the menu checks in line with values that were only stored: a host's designer values
    ''' and the defaults Reset stores under _NoWork.
    ''' </summary>
    Private Sub _SetMenuChecks()
        _MI_InnerFit.Checked = _InFit
        _MI_OuterFit.Checked = _OutFit
        ' Shown only while neither fit is on, matching the fit setters.
        _MI_Scale.Visible = (_InFit = False AndAlso _OutFit = False)
        _MI_VirPos_Top.Checked = _AlignTop
        _MI_VirPos_Mid.Checked = _AlignCenterHight
        _MI_VirPos_Btm.Checked = _AlignBottom
        _MI_HorPos_L.Checked = _AlignLeft
        _MI_HorPos_Cnt.Checked = _AlignCenterWidth
        _MI_HorPos_R.Checked = _AlignRight
        _MI_Rot_L.Checked = _RotL
        _MI_Rot_R.Checked = _RotR
        _MI_Flip_H.Checked = _FlipH
        _MI_Flip_V.Checked = _FlipV
    End Sub

    ''' <summary>
    ''' Drops what belonged to the previous image (selection, comment; its layout drops the scroll)
    ''' before a new path is taken. For "" nothing is left to paint. From Reset, which stored the defaults under _NoWork,
    ''' it brings the menu in line with them and shows _File again.
    ''' </summary>
    Private Sub _ResetInner(ByVal _File As String)
        Try
            ' A valid selection is dropped through _StsReset so its removal is reported; otherwise
            ' the state is only cleared.
            If _Sts._ValidRect = True Then
                _StsReset()
            Else
                _Sts = New _StrcSts
            End If
            _Comment = ""
            _L_Comment.Text = ""
            _L_Comment.Visible = False
            ' The tooltip text is cleared together with the comment it showed.
            _TT.SetToolTip(Me, "")
            If _NoWork = True Then _SetMenuChecks()
            If _File = "" Then
                If _OrgBMP IsNot Nothing Then _OrgBMP.Dispose()
                _OrgBMP = Nothing
                _WOrg = 0
                _HOrg = 0
                ' Locked because the worker may be in _MakeModImg on the same bitmap.
                SyncLock _ModBMP
                    _ModBMP.Dispose()
                    _ModBMP = New Bitmap(1, 1)
                End SyncLock
            ElseIf _NoWork = True Then
                ' Only Reset decodes here; the OzImageFile setter, which calls with _NoWork clear,
                ' decodes after its own checks.
                _MakeOrgImg(_File)
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the gesture and leaves no valid selection. The change is reported, as an empty
    ''' rectangle.
    ''' </summary>
    Private Sub _StsReset()
        Try
            ' A fresh state clears every gesture flag, including _ValidRect.
            _Sts = New _StrcSts
            _CurRect = New Rectangle(0, 0, 0, 0)
            _SelBMP = Nothing
            If _InPaint = False Then Invalidate()
            _SendSelRectEvnt()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lays the image out in the control. A fit derives the scale from the control size: outer fit
    ''' shows the whole image, inner fit covers the control and cuts off the overflow. _ModBMP is
    ''' _OrgBMP drawn at the scale; on each axis a smaller image is placed by the alignment and a
    ''' larger one shows the part at the aligned edge. With _Move it only scrolls by the drag from the
    ''' start point to _Point (both in the units of _Me_MouseUp). It runs on _BGW's thread as well,
    ''' hence the lock OnPaint takes too.
    ''' </summary>
    Private Sub _MakeModImg(ByVal _Point As Point, ByVal _Move As Boolean)
        Try
            ' Nothing is laid out without an image or with a control of zero size.
            If _OrgBMP Is Nothing OrElse _WOrg = 0 OrElse _HOrg = 0 OrElse _WMe < 1 OrElse _HMe < 1 Then Exit Sub
            SyncLock _ModBMP
                If _Move = True Then
                    ' The source moves against the mouse: a drag of 50 units to the right at scale
                    ' 2 lowers _XSrc by 100, so the picture follows the cursor.
                    _XSrc -= CInt((_Point.X - _Sts._StartPoint.X) * _CurScale)
                    _YSrc -= CInt((_Point.Y - _Sts._StartPoint.Y) * _CurScale)
                    _ClampScroll()
                    Exit Sub
                End If
                If _OutFit = True OrElse _InFit = True Then
                    If _OutFit = True Then
                        ' Example: control 400 x 300, image 800 x 400. Outer fit takes min(0.5,
                        ' 0.75) = 0.5 and shows 400 x 200; inner fit takes 0.75 and shows 600 x
                        ' 300 with 200 pixels cut off.
                        _CurScale = CSng(Math.Min(_WMe / _WOrg, _HMe / _HOrg))
                    Else
                        _CurScale = CSng(Math.Max(_WMe / _WOrg, _HMe / _HOrg))
                    End If
                    ' Written back as _MakeModImg2 does, so assigning the same scale later does nothing.
                    If _CurScale <> _PrvScale Then
                        _PrvScale = _CurScale
                        _SendScaleEvnt()
                    End If
                End If
                _ModBMP.Dispose()
                ' At least 1 x 1, since a very small scale could round a side to 0 and a bitmap
                ' cannot have a zero side.
                _ModBMP = New Bitmap(Math.Max(1, CInt(_WOrg * _CurScale)), Math.Max(1, CInt(_HOrg * _CurScale)))
                Using _G As Graphics = Graphics.FromImage(_ModBMP)
                    _G.DrawImage(_OrgBMP, 0, 0, _ModBMP.Width, _ModBMP.Height)
                End Using
                ' Placed anew only when what the layout is made from changed: a rebuild for OzAlpha
                ' or OzEnableComment keeps the part on screen, scrolled or from OzDisplayRectangle.
                If _LayoutKey().Equals(_Layout) = False Then
                    _Layout = _LayoutKey()
                    ' Each axis is placed on its own: the 600-pixel-wide inner fit above, centred,
                    ' starts its source at x 100.
                    _Place(_ModBMP.Width, _WMe, _AlignRight, _AlignCenterWidth, _XSrc, _XDst, _WDst)
                    _Place(_ModBMP.Height, _HMe, _AlignBottom, _AlignCenterHight, _YSrc, _YDst, _HDst)
                End If
                ' The margins are what the placement leaves uncovered on each side.
                _SpcL = _XDst
                _SpcR = _WMe - _XDst - _WDst
                _SpcT = _YDst
                _SpcB = _HMe - _YDst - _HDst
            End SyncLock
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' What the layout on screen is made from: the image, its size at the scale, the control size
    ''' and the alignment.
    ''' </summary>
    Private Function _LayoutKey() As Object
        ' Tuple equality compares each part with Equals: the bitmaps by reference, the sizes by
        ' value, so a new _OrgBMP or any size or alignment change places again.
        Return Tuple.Create(_OrgBMP, _ModBMP.Size, New Size(_WMe, _HMe), _AlignRight, _AlignCenterWidth, _AlignBottom, _AlignCenterHight)
    End Function

    ''' <summary>
    ''' One axis of the layout. The aligned share of the overflow (none set = start, as at the left
    ''' or top) either scrolls the source of a larger image or moves a smaller one into the control.
    ''' </summary>
    Private Sub _Place(ByVal _Size As Integer, ByVal _MeSize As Integer, ByVal _AtEnd As Boolean, ByVal _AtCenter As Boolean, ByRef _Src As Integer, ByRef _Dst As Integer, ByRef _Len As Integer)
        ' The offset is the aligned share of the size difference: the whole of it at the end, half
        ' at the centre, none at the start.
        Dim _Off As Integer = 0
        If _AtEnd = True Then
            _Off = _Size - _MeSize
        ElseIf _AtCenter = True Then
            _Off = CInt((_Size - _MeSize) / 2)
        End If
        ' Larger than the control: 600 pixels centred in 400 gives source 100, destination 0,
        ' length 400. Smaller: 200 centred in 400 gives offset -100, so destination 100 and length
        ' 200.
        If _Size > _MeSize Then
            _Src = _Off
            _Dst = 0
            _Len = _MeSize
        Else
            _Src = 0
            _Dst = -_Off
            _Len = _Size
        End If
    End Sub

    ''' <summary>
    ''' Keeps the scroll position within the image; a side that fits in the control does not scroll.
    ''' </summary>
    Private Sub _ClampScroll()
        ' The offset is held within 0 up to the bitmap size minus the shown length: 600 pixels
        ' shown 400 wide allow 0 to 200, and a picture that fits allows only 0.
        _XSrc = Math.Max(0, Math.Min(_XSrc, _ModBMP.Width - _WDst))
        _YSrc = Math.Max(0, Math.Min(_YSrc, _ModBMP.Height - _HDst))
    End Sub

    ''' <summary>
    ''' Arrow keys scroll a picture larger than the control by 20 pixels a press.
    ''' </summary>
    Private Sub _KeyMove(ByVal _DX As Integer, ByVal _DY As Integer)
        Try
            ' Locked because the worker may scroll or rebuild at the same time.
            SyncLock _ModBMP
                _XSrc += _DX * 20
                _YSrc += _DY * 20
                _ClampScroll()
            End SyncLock
            If _InPaint = False Then Invalidate()
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the gesture of a left press. The point is kept in the units of _Me_MouseUp (client
    ''' pixels divided by the scale). With OzAllowSelect a press on a grip resizes, inside or on the
    ''' frame moves the frame, elsewhere starts a new selection (two clicks in point mode). In hand
    ''' mode a press inside the selection drags it out. Otherwise the drag moves the picture.
    ''' </summary>
    Private Sub _Me_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim _Pt As Point
        Dim _Grip As Integer = -1
        Dim _Valid As Boolean
        Dim _Hand As Boolean
        Try
            ' A right or middle press, or one without an image, starts nothing.
            If e.Button <> MouseButtons.Left OrElse _OrgBMP Is Nothing Then Exit Sub
            Me.Focus()
            ' The same units as _Me_MouseUp, so the worker can compare start and release directly.
            _Pt = New Point(CInt(e.X / _CurScale), CInt(e.Y / _CurScale))
            _Valid = _Sts._ValidRect
            ' Hand mode is forced by OzDragOuter or reached by two Ctrl presses.
            _Hand = (_FrcOutDrag = True OrElse _CtrlCnt = 2)
            If _Valid = True Then
                ' The hit areas follow the current scale and scroll, so they are recomputed before
                ' testing the grips.
                _MakeModRect()
                For I As Integer = 0 To 7
                    If _GripNearRect(I).Contains(e.Location) Then
                        _Grip = I
                        Exit For
                    End If
                Next
            End If
            If _AllowSelect = True AndAlso _Hand = False AndAlso _Sts._Point1st = True Then
                ' The second click of point mode keeps the first point as the start.
                _Sts._Point1st = False
                _Sts._Point2nd = True
                Exit Sub
            End If
            ' A drag-out starts only in hand mode, with permission, and inside the selection's
            ' frame; it runs until the drop ends.
            If _Hand = True AndAlso _AllowOutDrag = True AndAlso _Valid = True AndAlso _ModRect.Contains(e.Location) Then
                _DragStart()
                Exit Sub
            End If
            ' A new gesture starts; validity is carried over so a picture drag keeps showing the
            ' selection.
            _Sts = New _StrcSts
            _Sts._StartPoint = _Pt
            _Sts._ValidRect = _Valid
            ' Priority: picture drag, then a grip, then the frame area, then a new selection.
            If _AllowSelect = False OrElse _Hand = True Then
                _Sts._MovePicture = True
            ElseIf _Grip > -1 Then
                _Sts._SizeChange = True
                ' Not in _GripPos: _Me_MouseUp sets that back to -1 before _BGW gets to the release.
                _StrPos = _Grip
                ' _MakeRect sizes from this copy, so repeated previews do not add up.
                _BaseRect = _CurRect
            ElseIf _Valid = True AndAlso _LineNearRectOut.Contains(e.Location) Then
                _Sts._MoveFrame = True
                _BaseRect = _CurRect
            ElseIf _SelMode = _EnumSelMode._PointMode Then
                _Sts._Point1st = True
                ' A new selection makes the old one invalid until the new one is made.
                _Sts._ValidRect = False
            Else
                _Sts._Make = True
                _Sts._ValidRect = False
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With the button down the new rectangle, the moved frame or the resized one is shown live.
    ''' Without it the cursor tells what a press would do.
    ''' </summary>
    Private Sub _Me_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim _Cur As Cursor = Cursors.Arrow
        Try
            If _OrgBMP Is Nothing Then Exit Sub
            If e.Button = MouseButtons.Left Then
                ' Previews run on the UI thread with the field state, whose _EndMake is still
                ' False, so nothing is cut or reported before the release.
                If _Sts._Make = True OrElse _Sts._MoveFrame = True OrElse _Sts._SizeChange = True Then
                    _MakeRect(New Point(CInt(e.X / _CurScale), CInt(e.Y / _CurScale)), _Sts)
                    If _InPaint = False Then Invalidate()
                End If
                ' While the button is down the cursor keeps the shape it had at the press.
                Exit Sub
            End If
            If _FrcOutDrag = True OrElse _CtrlCnt = 2 Then
                _Cur = Cursors.Hand
            ElseIf _AllowSelect = True AndAlso _Sts._ValidRect = True Then
                _MakeModRect()
                _Cur = Cursors.Cross
                For I As Integer = 0 To 7
                    If _GripNearRect(I).Contains(e.Location) Then
                        ' Corners 0 and 4 lie on one diagonal, 2 and 6 on the other; odd grips are edges.
                        _Cur = New Cursor() {Cursors.SizeNWSE, Cursors.SizeNS, Cursors.SizeNESW, Cursors.SizeWE}(I Mod 4)
                        Exit For
                    End If
                Next
                ' A hover on or near the frame but on no grip shows the move cursor.
                If _Cur Is Cursors.Cross AndAlso _LineNearRectOut.Contains(e.Location) Then _Cur = Cursors.SizeAll
            End If
            ' The cursor is assigned only when it changes.
            If Me.Cursor IsNot _Cur Then Me.Cursor = _Cur
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Makes _CurRect, in image pixels, for the gesture in _WSts: from the start point to _Point in
    ''' any direction, or _BaseRect moved, or _BaseRect resized at the grip of the gesture. The points
    ''' are in the units of _Me_MouseUp, so the scroll and the placement are taken out with the scale.
    ''' The result stays inside the image and within the size and aspect limits, which keep the
    ''' corner the user holds fixed: the start point, or the edges opposite the grip. When _WSts ends
    ''' the gesture a rectangle with area becomes the selection, its image is cut out and the change
    ''' is reported; one without area is discarded, as a release at the start point is.
    ''' </summary>
    Private Sub _MakeRect(ByVal _Point As Point, ByVal _WSts As _StrcSts)
        Dim _OffX, _OffY, _DX, _DY As Integer
        Dim _L, _T, _R, _B As Integer
        Dim _Rect As Rectangle
        Dim _Size As Size
        Try
            If _OrgBMP Is Nothing Then Exit Sub
            ' Converts the units of _Me_MouseUp into image pixels: with scale 2, _XSrc 100 and
            ' _XDst 0, 50 image pixels are added to every x.
            _OffX = CInt((_XSrc - _XDst) / _CurScale)
            _OffY = CInt((_YSrc - _YDst) / _CurScale)
            _DX = _Point.X - _WSts._StartPoint.X
            _DY = _Point.Y - _WSts._StartPoint.Y
            If _WSts._MoveFrame = True Then
                _Rect = _BaseRect
                ' A moved frame keeps its size, limited to the current bounds, and is pushed back
                ' inside the image below.
                _Rect.Offset(_DX, _DY)
                _Rect.Size = _LimitSize(_Rect.Size)
            ElseIf _WSts._Point1st = True Then
                ' Only the first point of point mode: grip 0 marks it.
                _Rect = New Rectangle(_WSts._StartPoint.X + _OffX, _WSts._StartPoint.Y + _OffY, 0, 0)
            Else
                ' (_L, _T) is the corner that stays, (_R, _B) the one that follows the mouse.
                If _WSts._SizeChange = True Then
                    ' Grips run clockwise from the top left corner: 0 1 2 along the top, 3 on the right,
                    ' 4 5 6 along the bottom, 7 on the left.
                    _L = _BaseRect.Left
                    _T = _BaseRect.Top
                    _R = _BaseRect.Right
                    _B = _BaseRect.Bottom
                    ' A grip on the left side (0, 6, 7) makes the right edge the fixed corner:
                    ' base 10..110 with grip 7 and a delta of -20 gives 110 and -10, clamped to 0,
                    ' so the frame becomes 0..110.
                    If _StrPos = 0 OrElse _StrPos = 6 OrElse _StrPos = 7 Then
                        _L = _BaseRect.Right
                        _R = _BaseRect.Left + _DX
                    ElseIf _StrPos >= 2 AndAlso _StrPos <= 4 Then
                        _R += _DX
                    End If
                    ' Grips 0, 1 and 2 make the bottom edge the fixed corner; 4, 5 and 6 move the
                    ' bottom edge; 3 and 7 leave both y edges.
                    If _StrPos <= 2 Then
                        _T = _BaseRect.Bottom
                        _B = _BaseRect.Top + _DY
                    ElseIf _StrPos >= 4 AndAlso _StrPos <= 6 Then
                        _B += _DY
                    End If
                Else
                    _L = _WSts._StartPoint.X + _OffX
                    _T = _WSts._StartPoint.Y + _OffY
                    _R = _Point.X + _OffX
                    _B = _Point.Y + _OffY
                End If
                ' Both corners are held inside the image before the size is measured.
                _L = Math.Max(0, Math.Min(_L, _WOrg))
                _T = Math.Max(0, Math.Min(_T, _HOrg))
                _R = Math.Max(0, Math.Min(_R, _WOrg))
                _B = Math.Max(0, Math.Min(_B, _HOrg))
                ' The size is limited first and then laid from the fixed corner toward the moving
                ' one: fixed at 100, moving to 40, maximum 30 gives x 70 and width 30.
                _Size = _LimitSize(New Size(Math.Abs(_R - _L), Math.Abs(_B - _T)))
                _Rect = New Rectangle(If(_R < _L, _L - _Size.Width, _L), If(_B < _T, _T - _Size.Height, _T), _Size.Width, _Size.Height)
            End If
            ' A moved or enlarged frame is pushed back inside the image rather than cut.
            _Rect.X = Math.Max(0, Math.Min(_Rect.X, _WOrg - _Rect.Width))
            _Rect.Y = Math.Max(0, Math.Min(_Rect.Y, _HOrg - _Rect.Height))
            _CurRect = _Rect
            ' Set on the field so the live preview is drawn by OnPaint.
            _Sts._ValidRect = True
            If _WSts._EndMake = True Then
                ' Without area the gesture is dropped as _StsReset does; with area the selection
                ' is cut and reported instead.
                Dim _Send As _Dlg = AddressOf _StsReset
                If _CurRect.Width > 0 AndAlso _CurRect.Height > 0 Then
                    _SelBMP = _OrgBMP.Clone(_CurRect, _OrgBMP.PixelFormat)
                    _Send = AddressOf _SendSelRectEvnt
                End If
                ' On the worker thread the chosen step runs on the UI thread through Invoke, since
                ' it repaints and raises events.
                If Me.InvokeRequired Then
                    Me.Invoke(_Send)
                Else
                    _Send()
                End If
            End If
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Width and height within OzMinimum* and OzMaximum* (0 = no limit). With OzAspectRatio the
    ''' height follows the width, within the limits _MakeAsp computes for the current image.
    ''' </summary>
    Private Function _LimitSize(ByVal _Size As Size) As Size
        Dim _W As Integer = _Size.Width
        Dim _H As Integer = _Size.Height
        ' With an aspect the width sets the height: width 120 at 0.5 gives height 60, each within
        ' its aspect-adjusted limits.
        If _Asp <> 0 Then
            _MakeAsp()
            _W = _Limit(_W, _MinWAsp, _MaxWAsp)
            _H = _Limit(CInt(_W * _Asp), _MinHAsp, _MaxHAsp)
        Else
            _W = _Limit(_W, _MinW, _MaxW)
            _H = _Limit(_H, _MinH, _MaxH)
        End If
        Return New Size(_W, _H)
    End Function

    Private Function _Limit(ByVal _Value As Integer, ByVal _Min As Integer, ByVal _Max As Integer) As Integer
        ' The minimum is applied after the maximum, so it wins when they cross: 50 with minimum 80
        ' and maximum 60 gives 80.
        If _Max > 0 AndAlso _Value > _Max Then _Value = _Max
        If _Min > 0 AndAlso _Value < _Min Then _Value = _Min
        Return _Value
    End Function

    ''' <summary>
    ''' _ModRect is _CurRect in control pixels. The eight grips sit on its corners and edge
    ''' midpoints; _GripNearRect and _LineNearRectOut are the areas a press hits them in.
    ''' </summary>
    Private Sub _MakeModRect()
        Dim _Xs(), _Ys() As Integer
        Try
            ' The inverse of the offset in _MakeRect: x 50 at scale 2 with _XSrc 100 and _XDst 0
            ' lands at control x 0.
            _ModRect = New Rectangle(CInt(_CurRect.X * _CurScale) - _XSrc + _XDst, CInt(_CurRect.Y * _CurScale) - _YSrc + _YDst, CInt(_CurRect.Width * _CurScale), CInt(_CurRect.Height * _CurScale))
            ' Grip positions in clockwise order from the top left corner: corners at even indices,
            ' edge midpoints at odd ones.
            _Xs = New Integer() {_ModRect.Left, _ModRect.Left + _ModRect.Width \ 2, _ModRect.Right, _ModRect.Right, _ModRect.Right, _ModRect.Left + _ModRect.Width \ 2, _ModRect.Left, _ModRect.Left}
            _Ys = New Integer() {_ModRect.Top, _ModRect.Top, _ModRect.Top, _ModRect.Top + _ModRect.Height \ 2, _ModRect.Bottom, _ModRect.Bottom, _ModRect.Bottom, _ModRect.Top + _ModRect.Height \ 2}
            For I As Integer = 0 To 7
                _GripRect(I) = New Rectangle(_Xs(I) - _GripSize \ 2, _Ys(I) - _GripSize \ 2, _GripSize, _GripSize)
                _GripNearRect(I) = New Rectangle(_Xs(I) - _NearSize \ 2, _Ys(I) - _NearSize \ 2, _NearSize, _NearSize)
            Next
            _LineNearRectOut = _ModRect
            ' The frame area reaches half of _NearSize, 5 pixels, beyond each edge.
            _LineNearRectOut.Inflate(_NearSize \ 2, _NearSize \ 2)
        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Event arguments carrying the path OzImageFile settled on.
''' </summary>
Public Class OzImageFileChangedEventArgs
    Inherits EventArgs
    Public Property ImageFile As String
End Class

''' <summary>
''' Event arguments carrying the displayed part of the image in image pixels.
''' </summary>
Public Class OzDisplayedRectangleChangedEventArgs
    Inherits EventArgs
    Public Property DisplayedRectangle As Rectangle
End Class

''' <summary>
''' Event arguments carrying the selection in image pixels, empty when none is left.
''' </summary>
Public Class OzSelectedRectangleChangedEventArgs
    Inherits EventArgs
    Public Property SelectedRectangle As Rectangle
End Class

''' <summary>
''' Event arguments carrying the display pixels per image pixel.
''' </summary>
Public Class OzScaleChangedEventArgs
    Inherits EventArgs
    Public Property DisplayedScale As Single
End Class

''' <summary>
''' Event arguments carrying the four transform flags after a change.
''' </summary>
Public Class OzRotationChangedEventArgs
    Inherits EventArgs
    Public Property FlipHolizontal As Boolean
    Public Property FlipVertical As Boolean
    Public Property RotationLeft As Boolean
    Public Property RotationRight As Boolean
End Class

''' <summary>
''' Event arguments carrying the six alignment flags and the two fits after a change.
''' </summary>
Public Class OzAlignChangedEventArgs
    Inherits EventArgs
    Public Property AlignBottom As Boolean
    Public Property AlignHightCenter As Boolean
    Public Property AlignLeft As Boolean
    Public Property AlignRight As Boolean
    Public Property AlignTop As Boolean
    Public Property AlignWidthCenter As Boolean
    Public Property InnerFit As Boolean
    Public Property OuterFit As Boolean
End Class

''' <summary>
''' Drag data of a selection dragged out of an OzPB. It carries the image as PNG bytes, so it can be
''' serialized wherever the drop lands.
''' </summary>
<Serializable()>
Public Class BitmapTransfer
    Private _Png() As Byte

    Public Sub New(ByVal _Bmp As Bitmap)
        Using _MS As New MemoryStream
            ' PNG keeps every pixel and the alpha channel unchanged.
            _Bmp.Save(_MS, System.Drawing.Imaging.ImageFormat.Png)
            _Png = _MS.ToArray
        End Using
    End Sub

    Public Function ToBitmap() As Bitmap
        ' The stream is left open, since GDI+ reads from it for the lifetime of a bitmap made from
        ' a stream.
        Return New Bitmap(New MemoryStream(_Png))
    End Function
End Class
