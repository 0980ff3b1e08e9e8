Imports System.IO

Namespace Photo
Public Class RegistrationForm

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' An empty entry just closes the dialog without touching the file; Form1 is still shown
        ' further down.
        If Reg1.Text = "" Then
            Me.Close()
        Else
            Dim dir As DirectoryClass = New DirectoryClass()
            Dim WDirectory As String = dir.getdirectory()
            ' Folder lookup failed: leave without closing the dialog or showing Form1.
            If WDirectory = vbNullString Then
                Exit Sub
            End If
            Dim FileName As String = dir.getfilename()
            If System.IO.File.Exists(FileName) Then
                Dim ReadingFile As FileClass = New FileClass()
                Dim ArrayStringRead(100) As String
                ' Must happen before the delete below, since ReadText reopens the file by its
                ' path; line n arrives in slot n.
                ArrayStringRead = ReadingFile.ReadText()
                System.IO.File.Delete(FileName)

                ' FileMode.Create starts an empty file; the old one was already deleted above.
                Dim DocumentToOpen As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                Dim DocumentStreamWriter As StreamWriter

                DocumentStreamWriter = New StreamWriter(DocumentToOpen)
                Try
                    DocumentStreamWriter.WriteLine(Reg1.Text)

                    Dim i As Integer
                    ' Writes slots 2 to 28, so only the first line changes; slots for lines the
                    ' old file lacked go out as empty lines.
                    For i = 2 To 28
                        DocumentStreamWriter.WriteLine(ArrayStringRead(i))
                    Next i

                    'Close the text file after writing the data into text file
                    DocumentStreamWriter.Close()

                Catch ex As IOException
                    MsgBox(ex.Message)
                End Try
                Me.Close()
            Else
                Try
                    ' Default layout: the registration text, then five groups made of a line
                    ' holding 2 and four text lines per device, closed by one more 2, which is 27
                    ' lines in all.
                    Dim DocumentToOpen As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                    Dim DocumentStreamWriter As StreamWriter

                    DocumentStreamWriter = New StreamWriter(DocumentToOpen)
                    DocumentStreamWriter.WriteLine(Reg1.Text)
                    DocumentStreamWriter.WriteLine("2")
                    DocumentStreamWriter.WriteLine("Connect your camera and navigate to photo directory")
                    DocumentStreamWriter.WriteLine("My camera1")
                    DocumentStreamWriter.WriteLine("Navigate to 'My Pictures'")
                    DocumentStreamWriter.WriteLine("Cam1Pics")
                    DocumentStreamWriter.WriteLine("2")
                    DocumentStreamWriter.WriteLine("Connect your 2nd camera and navigate to photo directory")
                    DocumentStreamWriter.WriteLine("My camera2")
                    DocumentStreamWriter.WriteLine("Navigate to 'My Pictures'")
                    DocumentStreamWriter.WriteLine("Cam2Pics")
                    DocumentStreamWriter.WriteLine("2")
                    DocumentStreamWriter.WriteLine("Connect your mobile and navigate to photo directory")
                    DocumentStreamWriter.WriteLine("My mobile1")
                    DocumentStreamWriter.WriteLine("Navigate to 'My Pictures'")
                    DocumentStreamWriter.WriteLine("Cam3Pics")
                    DocumentStreamWriter.WriteLine("2")
                    DocumentStreamWriter.WriteLine("Connect your 2nd mobile and navigate to photo directory")
                    DocumentStreamWriter.WriteLine("My mobile2")
                    DocumentStreamWriter.WriteLine("Navigate to 'My Pictures'")
                    DocumentStreamWriter.WriteLine("Cam4Pics")
                    DocumentStreamWriter.WriteLine("2")
                    DocumentStreamWriter.WriteLine("Connect your video camera and navigate to photo directory")
                    DocumentStreamWriter.WriteLine("My video camera")
                    DocumentStreamWriter.WriteLine("Navigate to 'My Videos'")
                    DocumentStreamWriter.WriteLine("Cam5Pics")
                    DocumentStreamWriter.WriteLine("2")

                    'Close the text file after writing the data into text file
                    DocumentStreamWriter.Close()

                Catch ex As IOException
                    MsgBox(ex.Message())
                End Try
                Me.Close()
            End If
        End If
        ' Reached on every path except the early exit, so a new Form1 appears once this dialog has
        ' been told to close.
        Dim frm As New Form1
        frm.Show()
    End Sub


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Me.LinkLabel1.LinkVisited = True
        ' Opens a web page by handing the quoted address to Explorer.exe as its argument.
        System.Diagnostics.Process.Start("Explorer.exe", """http://www.vendor-site.example/photo""")
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
        ' Same hand-off as Button1: close this dialog and show a new Form1, leaving the settings
        ' file untouched.
        Dim frm As New Form1
        frm.Show()
    End Sub

    Private Sub RegistrationForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
