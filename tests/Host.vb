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
        Dim f As New Form With {.ClientSize = New Size(w, h), .StartPosition = FormStartPosition.Manual}
        Dim pb As New OzPB With {.Dock = DockStyle.Fill}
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
