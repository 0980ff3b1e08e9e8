' Drives the Photo program's forms end to end: each test opens Form1, the Setup screen or
' RegistrationForm, works their controls by name and checks the settings file, the controls' state
' and the message texts recorded. PerformClick calls that raise a message box return only because
' the answerer timer, started in SetUp and stopped in TearDown, records and answers the box.
' Record and WaitFor put logging shell scripts in place of the programs the forms launch, so their
' arguments can be checked. ExitEndsTheProgram instead runs App.exe as a separate process and
' clicks it through xdotool. TearDown disposes every open form and deletes the folder, so each
' test starts with no settings.
Namespace Photo.Tests
''' <summary>
''' Drives the program's own forms as an unregistered user would, with the settings kept in a
''' fresh folder per test (Mono takes ApplicationData from XDG_CONFIG_HOME). Message boxes are
''' answered by a timer that runs inside their modal loop.
''' </summary>
<TestFixture>
Public Class FormTests

    ''' <summary>
    ''' oldPath holds PATH as it was before the test, because Record puts a folder in front of it
    ''' and TearDown puts it back.
    ''' </summary>
    Private root, settings, oldPath As String
    Private messages As New List(Of String)
    ''' <summary>
    ''' WithEvents lets Answer handle Tick; the timer runs only between SetUp and TearDown, so no
    ''' box is clicked between tests.
    ''' </summary>
    Private WithEvents answerer As New Timer With {.Interval = 50}

    <SetUp>
    Public Sub MakeSettingsFolder()
        ' Format "N" gives 32 hex digits with no hyphens, so each test gets a new folder name.
        root = Path.Combine(Path.GetTempPath(), "vbtests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        ' This must be set before any form is made, so the program reads and writes its settings
        ' under root.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", root)
        ' Only the expected location: the file is not there until the program saves, which
        ' StartWithoutSettingsShowsDefaultNamesAndStaysLocked checks.
        settings = Path.Combine(root, "solsarix", "photo_dt.ini")
        oldPath = Environment.GetEnvironmentVariable("PATH")
        ' Cleared so that Single() and Last() in a test see only that test's boxes.
        messages.Clear()
        answerer.Start()
    End Sub

    <TearDown>
    Public Sub CloseForms()
        answerer.Stop()
        Environment.SetEnvironmentVariable("PATH", oldPath)
        ' The forms are copied to an array first because disposing one removes it from
        ' Application.OpenForms while it is being walked; with no open form the upper bound is -1
        ' and the array is empty.
        Dim forms(Application.OpenForms.Count - 1) As Form
        CType(Application.OpenForms, ICollection).CopyTo(forms, 0)
        For Each f As Form In forms
            f.Dispose()
        Next
        ' The recursive delete also removes the fake bin folder, the logs and the test photos.
        Directory.Delete(root, True)
    End Sub

    ' Records each message box and answers it as a user carrying on would (never Cancel or Abort,
    ' which end the program); any other dialog (the folder browser) is closed, as Cancel does.
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        ' Same snapshot as in CloseForms, since clicking a box's button closes it during the loop.
        Dim forms(Application.OpenForms.Count - 1) As Form
        CType(Application.OpenForms, ICollection).CopyTo(forms, 0)
        For Each f As Form In forms
            Dim t As Type = f.GetType()
            ' Message boxes are recognised by type name, and their text and buttons are read from
            ' private fields, since neither is exposed publicly.
            If t.Name = "MessageBoxForm" Then
                messages.Add(CStr(Field(f, "msgbox_text")))
                For Each b As Button In CType(Field(f, "buttons"), Button())
                    ' Access-key ampersands are stripped, so "&Retry" matches; the first matching
                    ' button in the array is clicked and empty slots are skipped. A box with none
                    ' of these buttons stays open, and its text is recorded again on every tick.
                    If b IsNot Nothing AndAlso {"OK", "Ignore", "Retry"}.Contains(b.Text.Replace("&", "")) Then
                        b.PerformClick()
                        Exit For
                    End If
                Next
            ElseIf t.Namespace <> "Photo" And f.Modal Then
                f.Close()
            End If
        Next
    End Sub

    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        ' Only fields declared on the object's own type are found, because private fields of base
        ' types are not returned by GetField.
        Return o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
    End Function

    Private Shared Function C(ByVal f As Form, ByVal name As String) As Object
        ' Searches nested containers and takes the first match; it returns Object, so callers use
        ' late binding for Text, Checked and PerformClick.
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Menu(ByVal f As Form, ByVal text As String)
        ' Only the items one level under each top menu are searched, and the text must match
        ' exactly, ampersand included: for example "Set &Directories".
        For Each top As MenuItem In f.Menu.MenuItems
            For Each item As MenuItem In top.MenuItems
                If item.Text = text Then item.PerformClick()
            Next
        Next
    End Sub

    Private Shared Function Opened(Of T As Form)() As T
        Dim found As T = Nothing
        ' If several match, the last undisposed form in OpenForms is returned; Nothing is returned
        ' when there is none.
        For Each f As Form In Application.OpenForms
            If TypeOf f Is T AndAlso Not f.IsDisposed Then found = CType(f, T)
        Next
        Return found
    End Function

    Private Shared Function Start() As Form1
        ' Show rather than ShowDialog, so the call returns and the test can keep driving the form.
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' Opens the Setup screen from the main window's menu.
    Private Shared Function OpenSetup() As Form
        ' Each call starts a further Form1; the function stays Nothing if the menu click left no
        ' Setup screen open.
        Menu(Start(), "Set &Directories")
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "SetupForm" AndAlso Not f.IsDisposed Then OpenSetup = f
        Next
    End Function

    Private Function NewDir(ByVal name As String) As String
        ' CreateDirectory returns an existing folder unchanged, so two NewDir("pics") calls give
        ' the same path, as in ResetAllAfterConfirmationDeletesTheSettings.
        Return Directory.CreateDirectory(Path.Combine(root, name)).FullName
    End Function

    ' Saves row one through the Setup screen, which then opens the main window.
    Private Function Setup(ByVal source As String, ByVal dest As String, Optional ByVal del As Boolean = False) As Form1
        Dim sf As Form = OpenSetup()
        C(sf, "Source1").Text = source
        C(sf, "Dest1").Text = dest
        C(sf, "Name1").Text = "Nikon"
        C(sf, "Prefix1").Text = "Trip"
        C(sf, "Name2").Text = ""
        C(sf, "Del1").Checked = del
        ' OK is expected to open a main window; Opened returns the last undisposed Form1, since
        ' the one from OpenSetup may still be open.
        C(sf, "ButtonOK").PerformClick()
        Return Opened(Of Form1)()
    End Function

    ' Puts a recording program of this name first on PATH; returns the file it writes its
    ' arguments to.
    Private Function Record(ByVal program As String) As String
        Dim bin As String = NewDir("bin")
        Dim log As String = Path.Combine(root, program & ".log")
        ' "$*" joins all arguments with spaces into one line, so each launch appends exactly one
        ' line: a call with one address adds that address.
        File.WriteAllText(Path.Combine(bin, program), "#!/bin/sh" & vbLf & "printf '%s\n' ""$*"" >> '" & log & "'" & vbLf)
        ' The script must be executable before the program looks it up, hence the wait for chmod
        ' to finish.
        Process.Start("chmod", "+x """ & Path.Combine(bin, program) & """").WaitForExit()
        ' Prepended with the POSIX separator, so this copy is found before any real program of the
        ' same name.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
        Return log
    End Function

    Private Shared Function WaitFor(ByVal log As String, ByVal lines As Integer) As String()
        Dim until As DateTime = Now.AddSeconds(15)
        ' The file is polled every 100 ms for up to 15 seconds; AndAlso keeps ReadAllLines from
        ' running before the file exists.
        While Now < until And Not (File.Exists(log) AndAlso File.ReadAllLines(log).Length >= lines)
            Threading.Thread.Sleep(100)
        End While
        ' Whatever is there is returned, even too few lines, so the caller's assertions show the
        ' shortfall; an empty array means the program was never run.
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    ' A JPEG as a camera writes it: an EXIF block whose second directory points at a small
    ' embedded JPEG thumbnail.
    Friend Shared Sub WritePhoto(ByVal file As String)
        Dim big, small As New MemoryStream
        Using b As New Drawing.Bitmap(64, 48)
            b.Save(big, Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Using b As New Drawing.Bitmap(16, 12)
            b.Save(small, Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim tiff As New MemoryStream
        Dim w As New BinaryWriter(tiff)
        ' The TIFF header is little-endian with its first directory at offset 8; that directory
        ' has no entries and points to the next at 14 (8 + 2 + 4).
        w.Write(New Byte() {&H49, &H49, &H2A, 0}) : w.Write(8)
        w.Write(CShort(0)) : w.Write(14)
        w.Write(CShort(2))
        ' The second directory at 14 holds a 2-byte count and two 12-byte entries, then a 4-byte
        ' next offset, so the thumbnail starts at 14 + 2 + 24 + 4 = 44. Tags 0x201 and 0x202 give
        ' its offset and length.
        w.Write(CShort(&H201)) : w.Write(CShort(4)) : w.Write(1) : w.Write(44)
        w.Write(CShort(&H202)) : w.Write(CShort(4)) : w.Write(1) : w.Write(CInt(small.Length))
        w.Write(0) : w.Write(small.ToArray())
        Dim jpeg() As Byte = big.ToArray()
        Using o As New BinaryWriter(System.IO.File.Create(file))
            ' The first two bytes of the saved JPEG are kept so the APP1 segment comes straight
            ' after the start marker.
            o.Write(jpeg, 0, 2)
            ' The big-endian length counts its own 2 bytes plus "Exif" and two zero bytes (6),
            ' hence tiff.Length + 8: a 600-byte block gives 608, written as 2 and 96.
            o.Write(New Byte() {&HFF, &HE1, CByte((tiff.Length + 8) \ 256), CByte((tiff.Length + 8) Mod 256)})
            o.Write(Text.Encoding.ASCII.GetBytes("Exif")) : o.Write(CShort(0))
            o.Write(tiff.ToArray())
            ' The rest of the encoded image follows the EXIF segment unchanged.
            o.Write(jpeg, 2, jpeg.Length - 2)
        End Using
    End Sub

    <Test>
    Public Sub StartWithoutSettingsShowsDefaultNamesAndStaysLocked()
        Dim f As Form1 = Start()
        Assert.AreEqual("My camera1", C(f, "Source1").Text)
        Assert.AreEqual("My video camera", C(f, "Source5").Text)
        Assert.IsFalse(C(f, "Source2").Enabled)
        Assert.IsFalse(File.Exists(settings))
        ' Settings that are not there read as empty lines.
        Assert.IsNull(New FileClass().ReadText()(28))
    End Sub

    <Test>
    Public Sub SetupSavesRowsAndTheMainWindowShowsThem()
        Dim pics As String = NewDir("pics")
        Dim f As Form1 = Setup(pics, pics)
        Dim lines() As String = File.ReadAllLines(settings)
        ' A first setup writes 28 lines; after a transfer there are 29, which
        ' TransferCopiesPhotosIntoTheDatedFolderAndOpensIt checks.
        Assert.AreEqual(28, lines.Length)
        Assert.AreEqual({"111111", "2", pics, "Nikon", pics, "Trip", "2"}, lines.Take(7).ToArray())
        Assert.AreEqual("#", lines(8))
        Assert.AreEqual("Cam2", lines(10))
        Assert.AreEqual("10", lines(27))
        Assert.AreEqual("Nikon", C(f, "Source1").Text)
        Assert.IsTrue(C(f, "Source1").Checked)
    End Sub

    <Test>
    Public Sub SetupLoadsSavedRowsLocksTheRestAndCancelKeepsTheFile()
        Dim pics As String = NewDir("pics")
        Setup(pics, pics, True)
        Dim before As String = File.ReadAllText(settings)
        Dim sf As Form = OpenSetup()
        Assert.AreEqual("Nikon", C(sf, "Name1").Text)
        Assert.IsTrue(C(sf, "Del1").Checked)
        Assert.IsFalse(C(sf, "Name2").Enabled)
        Assert.IsFalse(C(sf, "CheckBox2").Enabled)
        ' A cancelled browse keeps the folder, and rows two to five stay locked.
        C(sf, "SrcClick1").PerformClick()
        Assert.AreEqual(pics, C(sf, "Source1").Text)
        Assert.IsFalse(C(sf, "SrcClick2").Enabled)
        Assert.IsTrue(C(sf, "ButtonOK").Enabled)
        C(sf, "Name1").Text = "Changed"
        C(sf, "ButtonCancel").PerformClick()
        Assert.AreEqual(before, File.ReadAllText(settings))
        Assert.IsNotNull(Opened(Of Form1)())
    End Sub

    <Test>
    Public Sub ResetAllAfterConfirmationDeletesTheSettings()
        Setup(NewDir("pics"), NewDir("pics"))
        Dim sf As Form = OpenSetup()
        C(sf, "But_reset").PerformClick()
        StringAssert.Contains("delete all the data", messages.Single())
        Assert.IsFalse(File.Exists(settings))
        Assert.AreEqual("My camera1", C(Opened(Of Form1)(), "Source1").Text)
    End Sub

    <Test>
    Public Sub TransferCopiesPhotosIntoTheDatedFolderAndOpensIt()
        Dim camera As String = NewDir("camera"), album As String = NewDir("album")
        WritePhoto(Path.Combine(camera, "IMG1.JPG"))
        File.WriteAllText(Path.Combine(camera, "clip.avi"), "video")
        File.WriteAllText(Path.Combine(camera, "INDEX.DAT"), "index")
        Dim explorer As String = Record("Explorer.exe")
        Dim f As Form1 = Setup(camera, album, True)
        C(f, "CheckBox1").Checked = True
        C(f, "Button1").PerformClick()
        StringAssert.StartsWith("Evaluaion Version", messages.Single())
        Dim dated As String = Path.Combine(album, "Trip " & Now.ToString("yyyy-MM-dd"))
        ' Ordinal order puts "IMG1.JPG" before "clip.avi" because uppercase letters sort first;
        ' INDEX.DAT is expected not to be copied.
        Assert.AreEqual({"IMG1.JPG", "clip.avi"}, Directory.GetFiles(dated).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
        ' With delete chosen, the camera folder must end up empty, INDEX.DAT included.
        Assert.IsEmpty(Directory.GetFiles(camera))
        Assert.IsNotNull(CType(C(f, "PictureBox1"), PictureBox).Image)
        Dim lines() As String = File.ReadAllLines(settings)
        Assert.AreEqual(29, lines.Length)
        Assert.AreEqual("10", lines(28))
        Assert.IsTrue(C(f, "Button1").Enabled)
        Assert.IsFalse(C(f, "ProgressBar1").Visible)
        StringAssert.EndsWith("Trip " & Now.ToString("yyyy-MM-dd"), WaitFor(explorer, 1).Single())
    End Sub

    <Test>
    Public Sub TransferReportsWhatStopsIt()
        Dim f As Form1 = Start()
        C(f, "Button1").PerformClick()
        Assert.AreEqual("Please go to Setup and enter valid directories", messages.Last())
        Assert.IsTrue(C(f, "Button1").Enabled)

        ' Registering before any setup writes the rows but no chosen source.
        Dim rf As New RegistrationForm
        rf.Show()
        C(rf, "Reg1").Text = "12345"
        C(rf, "Button1").PerformClick()
        C(Opened(Of Form1)(), "Button1").PerformClick()
        Assert.AreEqual("Choose which camera you want to download from", messages.Last())

        ' This source is under root but is never created.
        f = Setup(Path.Combine(root, "unplugged"), NewDir("album"))
        C(f, "Button1").PerformClick()
        StringAssert.StartsWith("Either your camera is not connected", messages.Last())

        Dim empty As String = NewDir("empty")
        f = Setup(empty, NewDir("album"))
        C(f, "Button1").PerformClick()
        Assert.AreEqual("There are no photos in directory " & empty, messages.Last())
        Assert.IsTrue(C(f, "Button1").Enabled)
    End Sub

    <Test>
    Public Sub RegisterSavesAWrongCodeAndTheProgramStaysLocked()
        Dim pics As String = NewDir("pics")
        Setup(pics, pics)
        Dim rf As New RegistrationForm
        rf.Show()
        C(rf, "Reg1").Text = "12345"
        C(rf, "Button1").PerformClick()
        Dim lines() As String = File.ReadAllLines(settings)
        Assert.AreEqual("12345", lines(0))
        Assert.AreEqual("Nikon", lines(3))
        Dim f As Form1 = Opened(Of Form1)()
        Assert.IsFalse(C(f, "Source2").Enabled)
        Assert.IsTrue(CType(f.Menu.MenuItems(1).MenuItems(2), MenuItem).Visible)
        Dim sf As Form = OpenSetup()
        Assert.AreEqual("12345", C(sf, "TextBox4").Text)
        Assert.IsFalse(C(sf, "Name2").Enabled)
    End Sub

    <Test>
    Public Sub RegisterCancelKeepsTheSettings()
        Dim pics As String = NewDir("pics")
        Menu(Setup(pics, pics), "&Register")
        Dim rf As RegistrationForm = Opened(Of RegistrationForm)()
        C(rf, "Reg1").Text = "12345"
        C(rf, "Button2").PerformClick()
        Assert.AreEqual("111111", File.ReadAllLines(settings)(0))
        Assert.IsTrue(rf.IsDisposed)
        Assert.IsNotNull(Opened(Of Form1)())
    End Sub

    <Test>
    Public Sub WebLinksReachTheBrowser()
        Dim browser As String = Record("xdg-open")
        Dim f As Form1 = Start()
        Menu(f, "&Setup help (web)")
        WaitFor(browser, 1)
        Menu(f, "Buy")
        WaitFor(browser, 2)
        Menu(f, "&Register")
        Dim link As Object = C(Opened(Of RegistrationForm)(), "LinkLabel1")
        ' OnLinkClicked is protected, so it is invoked through reflection to click the link the
        ' way a user would.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Dim addresses() As String = WaitFor(browser, 3)
        StringAssert.Contains("www.photo-tool.example", addresses(0))
        StringAssert.StartsWith("https://www.paypal.com/cgi-bin/webscr", addresses(1))
        Assert.AreEqual("http://www.vendor-site.example/photo", addresses(2))
    End Sub

    <Test>
    Public Sub AboutOpensAndCloses()
        Menu(Start(), "&About Photo Download Tool")
        Dim about As AboutForm = Opened(Of AboutForm)()
        C(about, "Button1").PerformClick()
        Assert.IsTrue(about.IsDisposed)
    End Sub

    ' Exit ends the whole program, so it is clicked in the program started as the README does.
    <TestCase("button")>
    <TestCase("menu")>
    Public Sub ExitEndsTheProgram(ByVal way As String)
        Dim f As Form1 = Start()
        Dim exitButton As Control = CType(C(f, "FinishedButton"), Control)
        ' The button's centre is turned into an offset from the form's corner so that the same
        ' point can be clicked in the other process's window.
        Dim target As Drawing.Point = exitButton.PointToScreen(New Drawing.Point(exitButton.Width \ 2, exitButton.Height \ 2))
        target.Offset(-f.Location.X, -f.Location.Y)
        f.Dispose()
        Dim app As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "App.exe")
        ' Windows with this title that already exist are listed, so the new process's window can
        ' be told apart from them.
        Dim ours As String = Xdotool("search --name ""^Photo Download Tool$""")
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & app & """") With {.UseShellExecute = False})
            ' The program's window is the one that this test process did not make.
            Dim window As String = ""
            While window = "" And Not program.HasExited
                ' Polls every 200 ms until a new visible window appears, or gives up if the
                ' process has ended.
                window = Xdotool("search --onlyvisible --name ""^Photo Download Tool$""").Split(ChrW(10)).FirstOrDefault(Function(w) w <> "" And Not ours.Contains(w))
                Threading.Thread.Sleep(200)
            End While
            If way = "button" Then
                Xdotool("mousemove --window " & window & " " & target.X & " " & target.Y & " click 1")
            Else
                ' Alt+F opens the menu by its access key, and after a pause X picks the item.
                Xdotool("windowfocus --sync " & window & " key alt+f")
                Threading.Thread.Sleep(500)
                Xdotool("key x")
            End If
            Dim ended As Boolean = program.WaitForExit(15000)
            ' A program that did not end is killed, so no process outlives the test.
            If Not ended Then program.Kill()
            Assert.IsTrue(ended)
        End Using
    End Sub

    Private Shared Function Xdotool(ByVal arguments As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Output is read to the end before WaitForExit, so a full pipe cannot keep xdotool
            ' from exiting.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

End Class
End Namespace
