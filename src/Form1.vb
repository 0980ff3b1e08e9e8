' Copies photos from a chosen camera or card folder into a dated folder under a set destination,
' and optionally into a backup folder too. It shows progress and optional thumbnails, can then
' empty the source, and saves the chosen source back to the settings file. Form1_Load and
' Button1_Click both read the settings through FileClass into the shared cText array. Fixed
' indexes in that array hold the registration code, the backup flag, five groups of per-source
' settings and the last used source. A transfer runs Button1_Click, then copy, which calls
' Progress for each directory entry and Complete at the end, and Complete calls clean_screen; the
' class-level fields carry paths, flags and counters between them, so Button1_Click must set them
' before copy runs.
Namespace Photo
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Count holds the number of files found in the source folder and sizes the progress bar;
    ''' Num_files counts every entry Dir returns during copy, including skipped ones.
    ''' </summary>
    Dim Num_files, Count As Integer
    ''' <summary>
    ''' cText is replaced as a whole by FileClass.ReadText, so its declared size of eleven does not
    ''' limit the indexes up to 28 read later.
    ''' </summary>
    Dim Filename, File_name, dirname, cText(10), source_no As String
    ''' <summary>
    ''' Del_flag, backup and tn_flag are strings compared with the number 1, so they rely on
    ''' implicit conversion of values such as "1".
    ''' </summary>
    Dim prefix, Src_dir, Dest_dir, Del_flag, code, backup, tn_flag As String
    Dim fc As New FileClass
    Dim Dated_dir, Backup_dir As String
    Dim image1 As Image
    Dim TN As New Thumbnail
    ''' <summary>
    ''' value counts copies made: one per kept file, plus one more when backup is on, matching how
    ''' the progress bar maximum is set.
    ''' </summary>
    Dim value As Integer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim fc As New FileClass
        Dim key As String = 987
        Dim date1 As String
        Dim answer As Integer
        Dim dc As New DirectoryClass
        ' A Nothing directory ends the click without any message or UI change.
        dirname = CStr(dc.getdirectory())
        If dirname = Nothing Then
        Else
            Filename = CStr(dc.getfilename())

            Count = 0
            ' Every early exit below calls EnableAll so the controls disabled here come back.
            DisableAll()

            If Not System.IO.File.Exists(Filename) Then
                MsgBox("Please go to Setup and enter valid directories")
                EnableAll()
                Exit Sub
            End If

            cText = fc.ReadText()

            ' The saved source code is the default and a checked radio button overrides it; since
            ' the checks run in order, the highest-numbered checked button would win.
            source_no = cText(28)
            If Source1.Checked = True Then
                source_no = "10"
            End If
            If Source2.Checked = True Then
                source_no = "20"
            End If
            If Source3.Checked = True Then
                source_no = "30"
            End If
            If Source4.Checked = True Then
                source_no = "40"
            End If
            If Source5.Checked = True Then
                source_no = "50"
            End If

            If source_no = "" Then
                MsgBox("Choose which camera you want to download from")
                EnableAll()
                Exit Sub
            End If
            ' Each source code selects a group of five settings, and group n starts at index 3 + 5
            ' × (n − 1). For example "30" is group 3 and uses 13 (source folder), 15
            ' (destination), 16 (prefix) and 17 (delete flag), with 14 holding its label read in
            ' Form1_Load.
            If source_no = "10" Then
                Source1.Checked = True
                ' Camera-CF Card Reader
                Src_dir = cText(3)
                Dest_dir = cText(5)
                prefix = cText(6)
                Del_flag = cText(7)
            ElseIf source_no = "20" Then
                Source2.Checked = True
                Src_dir = cText(8)
                Dest_dir = cText(10)
                prefix = cText(11)
                Del_flag = cText(12)
            ElseIf source_no = "30" Then
                Source3.Checked = True
                Src_dir = cText(13)
                Dest_dir = cText(15)
                prefix = cText(16)
                Del_flag = cText(17)
            ElseIf source_no = "40" Then
                Source4.Checked = True
                Src_dir = cText(18)
                Dest_dir = cText(20)
                prefix = cText(21)
                Del_flag = cText(22)
            ElseIf source_no = "50" Then
                Source5.Checked = True
                Src_dir = cText(23)
                Dest_dir = cText(25)
                prefix = cText(26)
                Del_flag = cText(27)
            End If

            code = cText(1)

            backup = cText(2)
            Dim mytime As DateTime = Now
            date1 = CStr(mytime.Second)
            ' The stored registration code is compared with a fixed number plus key; on a mismatch
            ' an evaluation warning appears.
            If code = 74784076385195 + key Then
            Else
                ' The button set depends on the current second: below 30 the warning offers
                ' OK/Cancel, otherwise Abort/Retry/Ignore. Cancel or Abort ends the whole program,
                ' and any other answer continues the transfer.
                If date1 < 30 Then
                    answer = MessageBox.Show("Evaluaion Version of Photo Download Tool - Use menu: Setup > Register to register", "Warning!", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                Else
                    answer = MessageBox.Show("Evaluaion Version of Photo Download Tool - Use menu: Setup > Register to register", "Warning!", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                End If

                If answer = System.Windows.Forms.DialogResult.Cancel Or answer = System.Windows.Forms.DialogResult.Abort Then
                    End
                End If

            End If

            If System.IO.Directory.Exists(Src_dir) = True And System.IO.Directory.Exists(Dest_dir) = True Then
                StatusBar1.Text = "Starting transfer..."

                Dim mydate As DateTime = System.DateTime.Now
                ' The format starts with a space, so a prefix "Cam" gives a folder named "Cam",
                ' then a space, then the date in year-month-day order; transfers on the same day
                ' reuse that folder.
                Dim date2 As String = mydate.ToString(" yyyy-MM-dd")

                Dated_dir = Dest_dir & "\" & prefix & date2
                Dim stringCollection() As String
                Dim item As String
                ' GetFiles lists only the top level, so files in subfolders are neither counted
                ' nor copied.
                stringCollection = System.IO.Directory.GetFiles(Src_dir)
                For Each item In stringCollection
                    Count += 1
                Next


                If Count > 0 Then
                    ' Dir returns an empty string when no entry matches, which makes this a second
                    ' emptiness check.
                    File_name = Dir(Src_dir & "\*.*")
                    If Len(File_name) = 0 Then
                        MsgBox(" Camera is empty!")
                        EnableAll()
                        Exit Sub
                    Else
                        StatusBar1.Text = "Transferring photos.."
                        Label1.Text = "Progress:"
                        Label1.Visible = True
                        ProgressBar1.Value = 0
                        ProgressBar1.Visible = True
                        ProgressBar1.Maximum = Count

                        If System.IO.Directory.Exists(Dated_dir) = False Then
                            MkDir(Dated_dir)
                        End If
                        If backup = 1 Then
                            Backup_dir = ("c:\Photo Backup\" & prefix & date2)
                            If System.IO.Directory.Exists(Backup_dir) = False Then
                                MkDir(Backup_dir)
                            End If
                            ' With backup on, each file is copied twice, so the maximum doubles to
                            ' let value reach it.
                            ProgressBar1.Maximum = 2 * Count
                        End If
                        tn_flag = 0
                        If CheckBox1.Checked = True Then
                            tn_flag = 1
                            ' The taller form reveals the thumbnail PictureBox; clean_screen
                            ' restores the height to 288.
                            Me.Height = 432
                            PictureBox1.BorderStyle = BorderStyle.Fixed3D
                        End If
                        copy()
                    End If
                Else
                    MsgBox("There are no photos in directory " & Src_dir)
                    EnableAll()
                    Exit Sub
                End If 'Test for files 
            Else
                MsgBox("Either your camera is not connected or the set up directory: " + Src_dir + " or " + Dest_dir + " is incorrect")
                EnableAll()
                Exit Sub
            End If 'test for camreas
        End If
    End Sub

    ''' <summary>
    ''' Disables the start button, finish button and menu items during a transfer so none of them
    ''' can start another action meanwhile.
    ''' </summary>
    Public Sub DisableAll()
        Button1.Enabled = False
        FinishedButton.Enabled = False
        MenuItem2.Enabled = False
        MenuItem4.Enabled = False
        MenuItem6.Enabled = False
        MenuItem7.Enabled = False
        MenuItem8.Enabled = False
    End Sub

    Public Sub EnableAll()
        Button1.Enabled = True
        FinishedButton.Enabled = True
        MenuItem2.Enabled = True
        MenuItem4.Enabled = True
        MenuItem6.Enabled = True
        MenuItem7.Enabled = True
        MenuItem8.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows the form, then End terminates the application at once, closing all forms.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Show()
        End
    End Sub

    ''' <summary>
    ''' Opens setup while this form is only hidden, not closed.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Dim SF As New SetupForm()
        SF.Show()
        Me.Hide()
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        ' Opens a help web page through Explorer.
        System.Diagnostics.Process.Start("Explorer.exe", """http:\\www.photo-tool.example\photo\index.htm""")
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Dim RF As New RegistrationForm
        RF.Show()
        Me.Hide()
    End Sub

    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Dim AF As New AboutForm
        AF.Show()
    End Sub

    ''' <summary>
    ''' Loads the five source labels from indexes 4, 9, 14, 19 and 24 and checks the saved source;
    ''' without a settings file, default labels are used instead.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim key As String = 987
        Dim dc As New DirectoryClass
        Dim dirname As String
        dirname = CStr(dc.getdirectory())
        If dirname = Nothing Then
        Else
            Dim Fliename As String
            Fliename = CStr(dc.getfilename())

            If System.IO.File.Exists(Fliename) Then
                Dim fc As New FileClass
                cText = fc.ReadText()
                Source1.Text = cText(4)
                Source2.Text = cText(9)
                Source3.Text = cText(14)
                Source4.Text = cText(19)
                Source5.Text = cText(24)
                If cText(28) = "10" Then
                    Source1.Checked = True
                End If

                If cText(28) = "20" Then
                    Source2.Checked = True
                End If

                If cText(28) = "30" Then
                    Source3.Checked = True
                End If
                If cText(28) = "40" Then
                    Source4.Checked = True
                End If
                If cText(28) = "50" Then
                    Source5.Checked = True
                End If


            Else
                Source1.Text = "My camera1"
                Source2.Text = "My camera2"
                Source3.Text = "My mobile1"
                Source4.Text = "My mobile2"
                Source5.Text = "My video camera"
            End If


            ' Only a matching registration code enables sources 2 to 5 and hides the buy button.
            If cText(1) = 74784076385195 + key Then
                Source2.Enabled = True
                Source3.Enabled = True
                Source4.Enabled = True
                Source5.Enabled = True
                btn_buy.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the source folder with Dir: the first call sets the pattern, and each later Dir() call
    ''' returns the next name until an empty string ends the loop.
    ''' </summary>
    Public Sub copy()
        Dim content As String
        value = 0
        Num_files = 0
        File_name = Dir(Src_dir & "\*.*")
        While Len(File_name) > 0
            Num_files += 1

            ' Names ending in PGI or DAT are skipped but still counted in Num_files and still
            ' trigger a Progress call.
            If Not File_name.EndsWith("PGI") And Not File_name.EndsWith("DAT") Then
                FileCopy(Src_dir & "\" & File_name, Dated_dir & "\" & File_name)
                value += 1
                content = Src_dir & "\" & File_name
                ' EndsWith is case sensitive here, so only ".JPG" and lowercase ".bmp" get
                ' thumbnails; image1 keeps the most recent thumbnail for later Progress calls.
                If tn_flag = 1 And (content.EndsWith(".JPG") Or content.EndsWith(".bmp")) Then
                    image1 = TN.GetThumbnail(content)
                End If
                If backup = 1 Then
                    FileCopy(Src_dir & "\" & File_name, Backup_dir & "\" & File_name)
                    value += 1
                End If
            End If
            File_name = Dir()

            Progress(value, image1)
        End While
        Complete(Num_files)
    End Sub 'end copy

    ''' <summary>
    ''' Sets the bar to the running copy count; in thumbnail mode it also shows the form and puts
    ''' the given image in PictureBox1.
    ''' </summary>
    Public Sub Progress(ByVal number As Integer, ByVal pic1 As Image)

        ProgressBar1.Value = number

        If tn_flag = 1 Then
            Me.Show()
            PictureBox1.Image = pic1
        End If

    End Sub 'end progress

    Public Sub Complete(ByVal numberf As Integer)
        Num_files = numberf
        StatusBar1.Text = "Transfer Complete"
        clean_screen()
        ' The quotes keep a path with spaces, such as the dated folder name, as a single Explorer
        ' argument.
        System.Diagnostics.Process.Start("Explorer.exe", """" & Dated_dir & """")

    End Sub 'end complete

    ''' <summary>
    ''' Hides the progress controls, optionally empties the source folder, re-enables the controls
    ''' and rewrites the settings file.
    ''' </summary>
    Public Sub clean_screen()
        Dim rcount As Integer
        StatusBar1.Text = String.Empty
        Label1.Visible = False
        ProgressBar1.Visible = False

        If tn_flag = 1 Then
            Me.Height = 288
        End If

        If Del_flag = 1 Then

            File_name = Dir(Src_dir & "\*.*")
            ' rcount counts failed deletes across all files; the loop stops after the third
            ' failure, and the message shows once at that point.
            While Len(File_name) > 0 And rcount < 3
                Try
                    System.IO.File.Delete(Src_dir & "\" & File_name)
                Catch ex As System.UnauthorizedAccessException
                    rcount += 1
                Catch ex As System.IO.IOException
                    rcount += 1
                End Try
                If rcount = 3 Then
                    MsgBox("Your photos are protected so cannot be deleted with this program, so please unflag the 'reset source' flag in Setup")
                End If
                File_name = Dir()
            End While
        End If

        ProgressBar1.Value = 0
        EnableAll()
        ' The settings file is deleted and recreated so it is fully rewritten rather than appended
        ' to.
        System.IO.File.Delete(Filename)

        Dim fsOut As New System.IO.FileStream(Filename, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Dim sw As New System.IO.StreamWriter(fsOut)

        ' Wrap the streamwriter with a try-catch block to prevent any errors.
        Try

            ' Write each setting line from 1 to 28 to the file.
            Dim i As Integer
            ' Writes the 28 loaded settings in order, then the source code chosen for this
            ' transfer, so the next run remembers the last used camera.
            For i = 1 To 28
                sw.WriteLine(cText(i))
            Next i
            sw.WriteLine(source_no)

            ' Close the StreamWriter and the FileStream objects.
            sw.Close()
        Catch ex As System.IO.IOException

            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub FinishedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishedButton.Click
        Me.Show()
        End
    End Sub

    Private Sub btn_buy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_buy.Click
        ' Opens the purchase page in Explorer.
        System.Diagnostics.Process.Start("Explorer.exe", """https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=YOUR_BUTTON_ID""")
    End Sub

    Private Sub Source3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Source3.CheckedChanged

    End Sub
End Class
End Namespace
