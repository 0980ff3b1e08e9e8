Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
'''   <remarks>
'''        This class is used to retrieve a thumbnail for an image file that was 
'''        shot with a digital camera. If the thumbnail is not in the image a 
''' Nothing 
'''        reference is returned. An exception should be made for the potential of 
'''        an<c>OutOfMemoryException</c>
'''  </remarks>

Namespace Photo
Public Class Thumbnail

    Const THUMBNAIL_DATA As Integer = &H501B
    
    Public Function GetThumbnail(ByVal path As String) As System.Drawing.Image

        Dim objStream As System.IO.Stream
        Try
            Dim Image1Thumb As System.Drawing.Image

            ' The path is trimmed; other readers may still open the file meanwhile.
            objStream = New IO.FileStream(path.Trim, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' Mono's libgdiplus reads EXIF properties only from a file, so the image is loaded by path.
            Image1Thumb = System.Drawing.Image.FromFile(path.Trim.Replace("\", IO.Path.DirectorySeparatorChar))

            '20507 = &H501b = PropertyTagThumbnailImage

            If Array.IndexOf(Image1Thumb.PropertyIdList, THUMBNAIL_DATA) > -1 Then

                Dim pi As System.Drawing.Imaging.PropertyItem
                Dim ms As System.IO.Stream
                Dim bytBuf() As Byte

                ' The property item is taken before the image is disposed, since the image and its
                ' source stream are closed next.
                pi = Image1Thumb.GetPropertyItem(THUMBNAIL_DATA)

                objStream.Close()
                Image1Thumb.Dispose()


                bytBuf = pi.Value

                ' This stream is never closed here because the returned image keeps reading from
                ' it for as long as it lives.
                ms = New System.IO.MemoryStream(bytBuf.Length)
                ms.Write(bytBuf, 0, bytBuf.Length)

                Return System.Drawing.Image.FromStream(ms)

            Else

                objStream.Close()
                Image1Thumb.Dispose()

                Return Nothing

            End If

        Catch ex As Exception

            ' A file that is not an image fails after the stream is open, so it is closed here.
            If objStream IsNot Nothing Then objStream.Close()
            Throw ex

        End Try

    End Function

End Class

End Namespace
