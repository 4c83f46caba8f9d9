Public Class OzPBTests
    <Fact>
    Public Sub ShowsImageFile()
        Dim pb As OzPB = NewPB(200, 100)
        Dim seen As String = Nothing
        AddHandler pb.OzImageFileChanged, Sub(s, e) seen = e.ImageFile
        Dim file As String = MakeImage("show.png", 200, 100, Color.Red)
        pb.OzImageFile = file
        Assert.Equal(file, seen)
        Using b As Bitmap = Painted(pb)
            Assert.True(Near(b.GetPixel(100, 50), Color.Red), b.GetPixel(100, 50).ToString)
            Assert.True(Near(b.GetPixel(3, 3), Color.Blue), b.GetPixel(3, 3).ToString)
        End Using
        Close(pb)
    End Sub
End Class
