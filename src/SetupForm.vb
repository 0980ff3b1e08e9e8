' Edits and saves settings for five import rows plus a backup flag and a code. Each row has a
' source folder, a name, a destination folder, a file prefix and a reset flag. SetupForm_Load
' fills the controls from the settings file, or with default folders and names when there is no
' file, and enables rows two to five only when the stored code passes a numeric check. While a
' folder dialog is open the browse handlers disable every control through HideFields, then
' re-enable them through ShowFields, which repeats that check against TextBox4. ButtonOK_Click
' rewrites the whole file in a fixed 28-line order that Load reads back by the same positions,
' then opens a new Form1.
Imports System.IO
Namespace Photo
Class SetupForm
    ''' <summary>
    ''' Holds the settings file's lines, indexed so that cText(n) is the nth line ButtonOK_Click
    ''' writes. ReadText replaces the whole array, so the declared size of 100 is not what limits
    ''' it.
    ''' </summary>
    Dim cText(100) As String
    ''' <summary>
    ''' Both are set from DirectoryClass on every load and save, and filename is the settings file
    ''' that this form reads and rewrites.
    ''' </summary>
    Public dirname As String
    Public filename As String
    Private Code As String

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim backup As String
        Dim dels(5) As String
        Dim source_no As String
        Dim f1 As FileStream
        Dim p1 As StreamWriter
        Dim getdirpath As New DirectoryClass
        dirname = getdirpath.getdirectory()
        ' In Visual Basic a string equals Nothing when it is empty as well, so an empty or missing
        ' directory ends the save before anything is written and the form stays open.
        If dirname = Nothing Then
            Return
        End If
        filename = getdirpath.getfilename
        ' Reset flags are stored as 1 for checked and 2 for unchecked. SetupForm_Load treats any
        ' value other than 1 as unchecked.
        If Del1.Checked = True Then
            dels(1) = 1
        Else
            dels(1) = 2
        End If
        If Del2.Checked = True Then
            dels(2) = 1
        Else
            dels(2) = 2
        End If
        If Del3.Checked = True Then
            dels(3) = 1
        Else
            dels(3) = 2
        End If
        If Del4.Checked = True Then
            dels(4) = 1
        Else
            dels(4) = 2
        End If
        If Del5.Checked = True Then
            dels(5) = 1
        Else
            dels(5) = 2
        End If
        If CheckBox2.Checked = True Then
            backup = 1
        Else
            backup = 2
        End If
        'If name is blank it will fail
        If Name1.Text = "" Then
            Name1.Text = "#"
        End If
        If Name2.Text = "" Then
            Name2.Text = "#"
        End If
        If Name3.Text = "" Then
            Name3.Text = "#"
        End If
        If Name4.Text = "" Then
            Name4.Text = "#"
        End If
        If Name5.Text = "" Then
            Name5.Text = "#"
        End If
        ' Prefixes get the same "#" placeholder. The text boxes themselves are changed, so the
        ' form shows "#" and the file stores it, and a later load shows "#" instead of a blank.
        If Prefix1.Text = "" Then
            Prefix1.Text = "#"
        End If
        If Prefix2.Text = "" Then
            Prefix2.Text = "#"
        End If
        If Prefix3.Text = "" Then
            Prefix3.Text = "#"
        End If
        If Prefix4.Text = "" Then
            Prefix4.Text = "#"
        End If
        If Prefix5.Text = "" Then
            Prefix5.Text = "#"
        End If
        source_no = ""
        Dim f2 As New FileClass
        If File.Exists(filename) Then
            ' ReadText's result is used as a 1-based array, so cText(1) is the code, cText(2) the
            ' backup flag and cText(28) the saved source_no.
            cText = f2.ReadText()
            Code = cText(1)
            source_no = cText(28)
            'If a row's data has changed, that row becomes the chosen source
            If cText(3) <> Source1.Text Then
                source_no = "10"
            End If
            If cText(4) <> Name1.Text Then
                source_no = "10"
            End If
            If cText(5) <> Dest1.Text Then
                source_no = "10"
            End If
            If cText(6) <> Prefix1.Text Then
                source_no = "10"
            End If
            ' dels holds the text "1" or "2", so this compares the stored line with that text.
            If cText(7) <> dels(1) Then
                source_no = "10"
            End If
            If cText(8) <> Source2.Text Then
                source_no = "20"
            End If
            If cText(9) <> Name2.Text Then
                source_no = "20"
            End If
            If cText(10) <> Dest2.Text Then
                source_no = "20"
            End If
            If cText(11) <> Prefix2.Text Then
                source_no = "20"
            End If
            If cText(12) <> dels(2) Then
                source_no = "20"
            End If
            If cText(13) <> Source3.Text Then
                source_no = "30"
            End If
            If cText(14) <> Name3.Text Then
                source_no = "30"
            End If
            If cText(15) <> Dest3.Text Then
                source_no = "30"
            End If
            If cText(16) <> Prefix3.Text Then
                source_no = "30"
            End If
            If cText(17) <> dels(3) Then
                source_no = "30"
            End If
            If cText(18) <> Source4.Text Then
                source_no = "40"
            End If
            If cText(19) <> Name4.Text Then
                source_no = "40"
            End If
            If cText(20) <> Dest4.Text Then
                source_no = "40"
            End If
            If cText(21) <> Prefix4.Text Then
                source_no = "40"
            End If
            If cText(22) <> dels(4) Then
                source_no = "40"
            End If
            If cText(23) <> Source5.Text Then
                source_no = "50"
            End If
            If cText(24) <> Name5.Text Then
                source_no = "50"
            End If
            If cText(25) <> Dest5.Text Then
                source_no = "50"
            End If
            If cText(26) <> Prefix5.Text Then
                source_no = "50"
            End If
            If cText(27) <> dels(5) Then
                source_no = "50"
            End If
        End If
        ' Only reached with an empty value when there was no file, so a first save records row 1
        ' as "10".
        If source_no = "" Then
            source_no = "10"
        End If

        ' The old file must be deleted only after the comparisons above, because they need its old
        ' contents.
        If File.Exists(filename) Then
            File.Delete(filename)
        End If
        'Create it if it doesn't exists
        If Code = "" Then
            ' With no file, Code was never set, and Nothing compares equal to "". A new file
            ' therefore starts with the same default code that Load shows in TextBox4.
            Code = "111111"
        End If
        ' FileMode.Create makes a new file, and p1 writes into it through f1.
        f1 = New FileStream(filename, FileMode.Create, FileAccess.Write)
        p1 = New StreamWriter(f1)
        ' The write order is the file format. Load and the comparisons above read these lines back
        ' by position, so adding or moving a line shifts every index after it.
        Try
            p1.WriteLine(Code)
            p1.WriteLine(backup)
            p1.WriteLine(Source1.Text)
            p1.WriteLine(Name1.Text)
            p1.WriteLine(Dest1.Text)
            p1.WriteLine(Prefix1.Text)
            p1.WriteLine(dels(1))
            p1.WriteLine(Source2.Text)
            p1.WriteLine(Name2.Text)
            p1.WriteLine(Dest2.Text)
            p1.WriteLine(Prefix2.Text)
            p1.WriteLine(dels(2))
            p1.WriteLine(Source3.Text)
            p1.WriteLine(Name3.Text)
            p1.WriteLine(Dest3.Text)
            p1.WriteLine(Prefix3.Text)
            p1.WriteLine(dels(3))
            p1.WriteLine(Source4.Text)
            p1.WriteLine(Name4.Text)
            p1.WriteLine(Dest4.Text)
            p1.WriteLine(Prefix4.Text)
            p1.WriteLine(dels(4))
            p1.WriteLine(Source5.Text)
            p1.WriteLine(Name5.Text)
            p1.WriteLine(Dest5.Text)
            p1.WriteLine(Prefix5.Text)
            p1.WriteLine(dels(5))
            p1.WriteLine(source_no)
            ' Closing the writer flushes its buffered text. The Finally block then closes the
            ' stream itself, even when a write throws.
            p1.Close()
        Catch ex As System.IO.IOException
            ' An IOException is shown and the method carries on, so the form still closes and
            ' Form1 opens even when the save did not finish.
            MsgBox(ex.Message)
        Finally
            f1.Close()
        End Try
        ' Closing this form does not stop the handler. The remaining lines still run and open a
        ' new Form1, the same way Cancel does.
        Me.Close()
        Dim f As New Form1
        f.Show()
    End Sub

    ''' <summary>
    ''' Fills the controls from the settings file using the same line positions ButtonOK_Click
    ''' writes, or with defaults when there is no file. It then runs the code check for rows two to
    ''' five and sets the tooltips.
    ''' </summary>
    Private Sub SetupForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim startCode As String
        'Get the string at the start
        startCode = 987
        Dim dels(5) As String
        Dim getdirpath As New DirectoryClass
        dirname = getdirpath.getdirectory()
        ' An empty or missing directory returns here, before the fields are filled and before any
        ' tooltips are set.
        If dirname = Nothing Then
            Return
        End If
        filename = getdirpath.getfilename
        If File.Exists(filename) Then
            Dim f2 As New FileClass
            cText = f2.ReadText()
            Code = cText(1)
            Source1.Text = cText(3)
            Name1.Text = cText(4)
            Dest1.Text = cText(5)
            Prefix1.Text = cText(6)
            dels(1) = cText(7)
            ' dels holds text here, so comparing it with 1 converts it to a number. "1" checks the
            ' box and "2" clears it.
            If dels(1) = 1 Then
                Del1.Checked = True
            Else
                Del1.Checked = False
            End If
            Source2.Text = cText(8)
            Name2.Text = cText(9)
            Dest2.Text = cText(10)
            Prefix2.Text = cText(11)
            dels(2) = cText(12)
            If dels(2) = 1 Then
                Del2.Checked = True
            Else
                Del2.Checked = False
            End If
            Source3.Text = cText(13)
            Name3.Text = cText(14)
            Dest3.Text = cText(15)
            Prefix3.Text = cText(16)
            dels(3) = cText(17)
            If dels(3) = 1 Then
                Del3.Checked = True
            Else
                Del3.Checked = False
            End If
            Source4.Text = cText(18)
            Name4.Text = cText(19)
            Dest4.Text = cText(20)
            Prefix4.Text = cText(21)
            dels(4) = cText(22)
            If dels(4) = 1 Then
                Del4.Checked = True
            Else
                Del4.Checked = False
            End If
            Source5.Text = cText(23)
            Name5.Text = cText(24)
            Dest5.Text = cText(25)
            Prefix5.Text = cText(26)
            dels(5) = cText(27)
            If dels(5) = 1 Then
                Del5.Checked = True
            Else
                Del5.Checked = False
            End If
            ' TextBox4 shows the stored code, and ShowFields later copies it back into Code.
            TextBox4.Text = Code
            Dim backup As String = cText(2)
            If backup = 1 Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If
        Else
            'Default value for source directories 
            Dim mypictures As String = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Dim myvideos As String = Environment.GetFolderPath(Environment.SpecialFolder.MyVideos)
            ' The defaults are appended to whatever text the controls already hold, not assigned
            ' over it.
            Dest1.Text = Dest1.Text + mypictures
            Source1.Text = Source1.Text + "Connect your camera and navigate to photo directory"
            Dest2.Text = Dest2.Text + mypictures
            Source2.Text = Source2.Text + "Connect your 2nd camera and navigate to photo directory"
            Dest3.Text = Dest3.Text + mypictures
            Source3.Text = Source3.Text + "Connect your mobile and navigate to photo directory"
            Dest4.Text = Dest4.Text + mypictures
            Source4.Text = Source4.Text + "Connect your 2nd mobile and navigate to photo directory"
            ' Row five defaults to the Videos folder, while rows one to four use Pictures.
            Dest5.Text = Dest5.Text + myvideos
            Source5.Text = Source5.Text + "Connect your video camera and navigate to photo directory"

            Name1.Text = Name1.Text + "My camera1"
            Name2.Text = Name2.Text + "My camera2"
            Name3.Text = Name3.Text + "My mobile1"
            Name4.Text = Name4.Text + "My mobile2"
            Name5.Text = Name5.Text + "My video camera"

            Prefix1.Text = Prefix1.Text + "Cam1"
            Prefix2.Text = Prefix2.Text + "Cam2"
            Prefix3.Text = Prefix3.Text + "Cam3"
            Prefix4.Text = Prefix4.Text + "Cam4"
            Prefix5.Text = Prefix5.Text + "Cam5"

            'Set code
            TextBox4.Text = "111111"
        End If
        ' The right side is numeric, so Code is converted to a number before comparing. A match
        ' enables CheckBox2 and every control of rows two to five; otherwise this method leaves
        ' their Enabled state unchanged. Row one's controls are not touched here.
        If Code = 74784076385195 + startCode Then
            CheckBox2.Enabled = True
            SrcClick2.Enabled = True
            Name2.Enabled = True
            DestClick2.Enabled = True
            Prefix2.Enabled = True
            Del2.Enabled = True
            SrcClick3.Enabled = True
            Name3.Enabled = True
            DestClick3.Enabled = True
            Prefix3.Enabled = True
            Del3.Enabled = True
            SrcClick4.Enabled = True
            Name4.Enabled = True
            DestClick4.Enabled = True
            Prefix4.Enabled = True
            Del4.Enabled = True
            SrcClick5.Enabled = True
            Name5.Enabled = True
            DestClick5.Enabled = True
            Prefix5.Enabled = True
            Del5.Enabled = True
        End If
        ' Tooltips are set on both paths, after the file or the defaults have been loaded.
        ToolTip1.SetToolTip(SrcClick1, "Browse directories")
        ToolTip1.SetToolTip(Name1, "Enter what you call your 1st camera")
        ToolTip1.SetToolTip(DestClick1, "Browse directories")
        ToolTip1.SetToolTip(Prefix1, "Change this if you want")
        ToolTip1.SetToolTip(Del1, "Saves you from manually deleting after moving your photos ")
        ToolTip1.SetToolTip(SrcClick2, "Browse directories")
        ToolTip1.SetToolTip(Name2, "Enter what you call your 2nd camera")
        ToolTip1.SetToolTip(DestClick2, "Browse directories")
        ToolTip1.SetToolTip(Prefix2, "Change this if you want")
        ToolTip1.SetToolTip(Del2, "Saves you from manually deleting after moving your photos ")
        ToolTip1.SetToolTip(SrcClick3, "Browse directories")
        ToolTip1.SetToolTip(Name3, "Enter what you call your 3rd camera")
        ToolTip1.SetToolTip(DestClick3, "Browse directories")
        ToolTip1.SetToolTip(Prefix3, "Change this if you want")
        ToolTip1.SetToolTip(Del3, "Saves you from manually deleting after moving your photos ")
        ToolTip1.SetToolTip(SrcClick4, "Browse directories")
        ToolTip1.SetToolTip(Name4, "Enter what you call your 4th camera")
        ToolTip1.SetToolTip(DestClick4, "Browse directories")
        ToolTip1.SetToolTip(Prefix4, "Change this if you want")
        ToolTip1.SetToolTip(Del4, "Saves you from manually deleting after moving your photos ")
        ToolTip1.SetToolTip(SrcClick5, "Browse directories")
        ToolTip1.SetToolTip(Name5, "Enter what you call your 5th camera")
        ToolTip1.SetToolTip(DestClick5, "Browse directories")
        ToolTip1.SetToolTip(Prefix5, "Change this if you want")
        ToolTip1.SetToolTip(Del5, "Saves you from manually deleting after moving your photos ")
        ToolTip1.SetToolTip(CheckBox2, "Saves a copy in directory c:\photo backup")


    End Sub

    ''' <summary>
    ''' Discards any edits, because no file is written, and replaces this form with a new Form1.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
        Dim f As New Form1
        f.Show()
    End Sub

    ''' <summary>
    ''' Every control is disabled while the dialog is open and re-enabled afterwards. A result of
    ''' "\\" means the dialog was cancelled, and the text box keeps its value. The other nine browse
    ''' handlers differ only in which box they fill and in passing "C" for sources or "D" for
    ''' destinations.
    ''' </summary>
    Private Sub SrcClick1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcClick1.Click
        Dim newFolder As String

        HideFields()
        newFolder = BrowseForFolder2("C")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Source1.Text = newFolder
        End If
    End Sub
    Private Sub SrcClick2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcClick2.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("C")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Source2.Text = newFolder
        End If
    End Sub
    Private Sub SrcClick3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcClick3.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("C")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Source3.Text = newFolder
        End If
    End Sub
    Private Sub SrcClick4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcClick4.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("C")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Source4.Text = newFolder
        End If
    End Sub
    Private Sub SrcClick5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcClick5.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("C")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Source5.Text = newFolder
        End If
    End Sub
    Private Sub DestClick1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestClick1.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("D")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Dest1.Text = newFolder
        End If
    End Sub
    Private Sub DestClick2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestClick2.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("D")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Dest2.Text = newFolder
        End If
    End Sub
    Private Sub DestClick3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestClick3.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("D")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Dest3.Text = newFolder
        End If
    End Sub
    Private Sub DestClick4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestClick4.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("D")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Dest4.Text = newFolder
        End If
    End Sub
    Private Sub DestClick5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestClick5.Click
        Dim newFolder As String
        HideFields()
        newFolder = BrowseForFolder2("D")
        ShowFields()
        If newFolder = "\\" Then
        Else
            Dest5.Text = newFolder
        End If
    End Sub
    ''' <summary>
    ''' Disables every button, checkbox, name, prefix and reset control. TextBox4, But_reset and the
    ''' source and destination text boxes are not touched.
    ''' </summary>
    Public Sub HideFields()
        ButtonOK.Enabled = False
        ButtonCancel.Enabled = False
        CheckBox2.Enabled = False
        SrcClick1.Enabled = False
        SrcClick2.Enabled = False
        SrcClick3.Enabled = False
        SrcClick4.Enabled = False
        SrcClick5.Enabled = False
        DestClick1.Enabled = False
        DestClick2.Enabled = False
        DestClick3.Enabled = False
        DestClick4.Enabled = False
        DestClick5.Enabled = False
        Name1.Enabled = False
        Name2.Enabled = False
        Name3.Enabled = False
        Name4.Enabled = False
        Name5.Enabled = False
        Prefix1.Enabled = False
        Prefix2.Enabled = False
        Prefix3.Enabled = False
        Prefix4.Enabled = False
        Prefix5.Enabled = False
        Del1.Enabled = False
        Del2.Enabled = False
        Del3.Enabled = False
        Del4.Enabled = False
        Del5.Enabled = False
    End Sub
    ''' <summary>
    ''' Re-enables controls after a dialog. It first copies TextBox4 into Code, so a code typed into
    ''' the box takes effect here. It then enables all five rows on a match, or only row one
    ''' otherwise. CheckBox2 is enabled in both cases, whereas Load enables it only on a match.
    ''' </summary>
    Public Sub ShowFields()
        Dim startCode As String
        'Get the string at the start
        startCode = 987
        Code = TextBox4.Text
        ButtonOK.Enabled = True
        ButtonCancel.Enabled = True
        CheckBox2.Enabled = True
        If Code = 74784076385195 + startCode Then
            SrcClick1.Enabled = True
            SrcClick2.Enabled = True
            SrcClick3.Enabled = True
            SrcClick4.Enabled = True
            SrcClick5.Enabled = True
            DestClick1.Enabled = True
            DestClick2.Enabled = True
            DestClick3.Enabled = True
            DestClick4.Enabled = True
            DestClick5.Enabled = True
            Name1.Enabled = True
            Name2.Enabled = True
            Name3.Enabled = True
            Name4.Enabled = True
            Name5.Enabled = True
            Prefix1.Enabled = True
            Prefix2.Enabled = True
            Prefix3.Enabled = True
            Prefix4.Enabled = True
            Prefix5.Enabled = True
            Del1.Enabled = True
            Del2.Enabled = True
            Del3.Enabled = True
            Del4.Enabled = True
            Del5.Enabled = True
        Else
            SrcClick1.Enabled = True
            DestClick1.Enabled = True
            Name1.Enabled = True
            Prefix1.Enabled = True
            Del1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Shows a folder dialog rooted at the desktop for "D" and at My Computer for any other value.
    ''' It returns the selected path on OK and "\\" otherwise. With no As clause the return type is
    ''' Object, and callers compare the result with "\\" as a string.
    ''' </summary>
    Function BrowseForFolder2(ByVal dtype As String)

        Dim FolderBrowser As New FolderBrowserDialog
        With FolderBrowser

            Debug.WriteLine("Dtype = ", dtype)
            If dtype = "D" Then
                .RootFolder = Environment.SpecialFolder.Desktop
                .Description = "Select the Destination Directory"
            Else
                .RootFolder = Environment.SpecialFolder.MyComputer
                .Description = "Select the Source Directory"
            End If

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Return .SelectedPath
            Else
                Return "\\"
            End If
        End With

    End Function
    ''' <summary>
    ''' Asks for confirmation with Cancel as the default button, so pressing Enter does nothing. On
    ''' OK, FileClass.reset_file runs and this form is replaced by a new Form1; on Cancel the form
    ''' stays open unchanged.
    ''' </summary>
    Private Sub But_reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles But_reset.Click
        Dim ans As Integer
        Dim f As New FileClass
        ans = MessageBox.Show("This will delete all the data that you have entered in this page", "Warning!", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
        If ans = DialogResult.OK Then
            f.reset_file()
            Me.Close()
            Dim fr As New Form1
            fr.Show()
        End If
    End Sub

End Class
End Namespace
