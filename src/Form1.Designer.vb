Namespace Photo
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Source1 As System.Windows.Forms.RadioButton
    Friend WithEvents Source2 As System.Windows.Forms.RadioButton
    Friend WithEvents Source3 As System.Windows.Forms.RadioButton
    Friend WithEvents Source4 As System.Windows.Forms.RadioButton
    Friend WithEvents Source5 As System.Windows.Forms.RadioButton
    Friend WithEvents FinishedButton As System.Windows.Forms.Button
    Friend WithEvents btn_buy As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.btn_buy = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.Source1 = New System.Windows.Forms.RadioButton()
        Me.Source2 = New System.Windows.Forms.RadioButton()
        Me.Source3 = New System.Windows.Forms.RadioButton()
        Me.Source4 = New System.Windows.Forms.RadioButton()
        Me.Source5 = New System.Windows.Forms.RadioButton()
        Me.FinishedButton = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(24, 152)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 32)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Transfer Photos"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem3, Me.MenuItem5})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
        Me.MenuItem1.Text = "&File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "E&xit"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem7, Me.btn_buy})
        Me.MenuItem3.Text = "&Setup"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "Set &Directories"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.Text = "&Register"
        '
        'btn_buy
        '
        Me.btn_buy.Index = 2
        Me.btn_buy.Text = "Buy"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.MenuItem8})
        Me.MenuItem5.Text = "&Help"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 0
        Me.MenuItem6.Text = "&Setup help (web)"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 1
        Me.MenuItem8.Text = "&About Photo Download Tool"
        '
        'TabControl1
        '
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(424, 8)
        Me.TabControl1.TabIndex = 17
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(8, 112)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(144, 32)
        Me.CheckBox1.TabIndex = 22
        Me.CheckBox1.Text = "Show Thumbnail"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(16, 264)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(136, 96)
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 192)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Progress"
        Me.Label1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Enabled = False
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 208)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(160, 16)
        Me.ProgressBar1.TabIndex = 25
        Me.ProgressBar1.Visible = False
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 225)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(200, 16)
        Me.StatusBar1.TabIndex = 28
        '
        'Source1
        '
        Me.Source1.Location = New System.Drawing.Point(16, 24)
        Me.Source1.Name = "Source1"
        Me.Source1.Size = New System.Drawing.Size(176, 16)
        Me.Source1.TabIndex = 29
        Me.Source1.Text = "RadioButton1"
        '
        'Source2
        '
        Me.Source2.Enabled = False
        Me.Source2.Location = New System.Drawing.Point(16, 40)
        Me.Source2.Name = "Source2"
        Me.Source2.Size = New System.Drawing.Size(176, 16)
        Me.Source2.TabIndex = 30
        Me.Source2.Text = "RadioButton1"
        '
        'Source3
        '
        Me.Source3.Enabled = False
        Me.Source3.Location = New System.Drawing.Point(16, 56)
        Me.Source3.Name = "Source3"
        Me.Source3.Size = New System.Drawing.Size(176, 16)
        Me.Source3.TabIndex = 31
        Me.Source3.Text = "RadioButton1"
        '
        'Source4
        '
        Me.Source4.Enabled = False
        Me.Source4.Location = New System.Drawing.Point(16, 72)
        Me.Source4.Name = "Source4"
        Me.Source4.Size = New System.Drawing.Size(176, 16)
        Me.Source4.TabIndex = 32
        Me.Source4.Text = "RadioButton1"
        '
        'Source5
        '
        Me.Source5.Enabled = False
        Me.Source5.Location = New System.Drawing.Point(16, 88)
        Me.Source5.Name = "Source5"
        Me.Source5.Size = New System.Drawing.Size(176, 16)
        Me.Source5.TabIndex = 33
        Me.Source5.Text = "RadioButton1"
        '
        'FinishedButton
        '
        Me.FinishedButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FinishedButton.Location = New System.Drawing.Point(128, 152)
        Me.FinishedButton.Name = "FinishedButton"
        Me.FinishedButton.Size = New System.Drawing.Size(48, 32)
        Me.FinishedButton.TabIndex = 34
        Me.FinishedButton.Text = "Exit"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(200, 241)
        Me.ControlBox = False
        Me.Controls.Add(Me.FinishedButton)
        Me.Controls.Add(Me.Source5)
        Me.Controls.Add(Me.Source4)
        Me.Controls.Add(Me.Source3)
        Me.Controls.Add(Me.Source2)
        Me.Controls.Add(Me.Source1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "Photo Download Tool"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
