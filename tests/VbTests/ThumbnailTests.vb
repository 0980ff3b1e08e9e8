Namespace Photo.Tests
<TestFixture>
Public Class ThumbnailTests

    ' A photo without an embedded EXIF thumbnail gives none, so the transfer shows no preview.
    <Test>
    Public Sub PhotoWithoutExifThumbnailGivesNothing()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "vbtests_plain.jpg")
        Using bmp As New System.Drawing.Bitmap(32, 24)
            bmp.Save(path, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Assert.IsNull(New Thumbnail().GetThumbnail(path))
    End Sub

    ' A camera's photo gives the small picture embedded in its EXIF block.
    <Test>
    Public Sub PhotoWithExifThumbnailGivesTheEmbeddedPicture()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "vbtests_camera.JPG")
        FormTests.WritePhoto(path)
        Dim thumb As System.Drawing.Image = New Thumbnail().GetThumbnail(path)
        Assert.AreEqual(New System.Drawing.Size(16, 12), thumb.Size)
    End Sub

    ' A missing file is reported to the caller rather than swallowed.
    <Test>
    Public Sub MissingPhotoThrows()
        Assert.Catch(Of IO.IOException)(Sub() Call New Thumbnail().GetThumbnail("/no/such/photo.jpg"))
    End Sub

End Class
End Namespace
