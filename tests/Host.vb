Imports System.Drawing.Imaging

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hosts the controls on a shown form, as a program would, and makes the images the tests read.
''' </summary>
Friend Module Host
    Friend ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "oztests")

    ''' <summary>
    ''' An OzPB of the given client size on a shown form.
    ''' </summary>
    Friend Function NewPB(ByVal w As Integer, ByVal h As Integer) As OzPB
        Dim f As New Form With {.ClientSize = New Size(w + 150, h + 50), .StartPosition = FormStartPosition.Manual}
        Dim pb As New OzPB With {.Size = New Size(w, h)}
        f.Controls.Add(pb)
        f.Show()
        Application.DoEvents()
        Return pb
    End Function

    Friend Sub Close(ByVal c As Control)
        c.FindForm().Dispose()
    End Sub

    ''' <summary>
    ''' What OnPaint puts on screen, read back through DrawToBitmap.
    ''' </summary>
    Friend Function Painted(ByVal c As Control) As Bitmap
        Application.DoEvents()
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    ''' <summary>
    ''' A w x h image of one colour with a blue square of 10 x 10 in its top left corner, so the
    ''' way up and any rotation can be seen.
    ''' </summary>
    Friend Function MakeImage(ByVal name As String, ByVal w As Integer, ByVal h As Integer, ByVal col As Color, Optional ByVal fmt As ImageFormat = Nothing) As String
        Directory.CreateDirectory(Dir)
        Dim p As String = Path.Combine(Dir, name)
        Using b As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(col)
                g.FillRectangle(Brushes.Blue, 0, 0, 10, 10)
            End Using
            b.Save(p, If(fmt, ImageFormat.Png))
        End Using
        Return p
    End Function

    Friend Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) < 40 AndAlso Math.Abs(CInt(a.G) - b.G) < 40 AndAlso Math.Abs(CInt(a.B) - b.B) < 40
    End Function
End Module

''' <summary>
''' What a user does with mouse, keys and drops, sent through the controls' own On... methods.
''' </summary>
Friend Module Input
    ''' <summary>
    ''' Without pump no message is handled, so what OzPB's worker reports through Invoke waits.
    ''' </summary>
    Friend Sub Raise(ByVal c As Object, ByVal name As String, ByVal e As EventArgs, Optional ByVal pump As Boolean = True)
        c.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, New Object() {e})
        If pump Then Application.DoEvents()
    End Sub

    Friend Sub Drag(ByVal c As Control, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, Optional ByVal pump As Boolean = True)
        Raise(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0), pump)
        Raise(c, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0), pump)
        Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0), pump)
    End Sub

    Friend Sub Key(ByVal c As Control, ByVal k As Keys)
        Raise(c, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(k))
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds (the worker reports mouse-ups through Invoke).
    ''' </summary>
    Friend Function WaitFor(ByVal cond As Func(Of Boolean)) As Boolean
        Dim t As Date = Now.AddSeconds(5)
        Do Until cond() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return cond()
    End Function

    Friend Function Menu(ByVal c As Control, ByVal text As String) As ToolStripMenuItem
        Return FindItem(c.ContextMenuStrip.Items, text)
    End Function

    Private Function FindItem(ByVal items As ToolStripItemCollection, ByVal text As String) As ToolStripMenuItem
        For Each i As ToolStripItem In items
            Dim m As ToolStripMenuItem = TryCast(i, ToolStripMenuItem)
            If m Is Nothing Then Continue For
            If m.Text = text Then Return m
            Dim found As ToolStripMenuItem = FindItem(m.DropDownItems, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
End Module

Friend Module Files
    ''' <summary>
    ''' A Shell Link file whose LinkInfo names target as its local base path.
    ''' </summary>
    Friend Sub WriteLink(ByVal lnk As String, ByVal target As String)
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(&H4C) : w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray()) : w.Write(2)
        w.Write(New Byte(&H4C - 25) {})
        Dim path() As Byte = Text.Encoding.Default.GetBytes(target & Chr(0))
        w.Write(&H1C + 17 + path.Length + 1) : w.Write(&H1C) : w.Write(1) : w.Write(&H1C) : w.Write(&H1C + 17) : w.Write(0) : w.Write(&H1C + 17 + path.Length)
        w.Write(17) : w.Write(3) : w.Write(0) : w.Write(&H10) : w.Write(CByte(0))
        w.Write(path) : w.Write(CByte(0))
        File.WriteAllBytes(lnk, ms.ToArray())
    End Sub

    Friend Function MakeZip(ByVal name As String, ParamArray files() As String) As String
        Dim p As String = Path.Combine(Host.Dir, name)
        Using z As New Ionic.Zip.ZipFile
            For Each f As String In files
                z.AddFile(f, "")
            Next
            z.Save(p)
        End Using
        Return p
    End Function
End Module
