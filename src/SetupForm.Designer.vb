Namespace Photo
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetupForm))
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Prefix1 = New System.Windows.Forms.TextBox
        Me.Del1 = New System.Windows.Forms.CheckBox
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Source1 = New System.Windows.Forms.TextBox
        Me.Dest1 = New System.Windows.Forms.TextBox
        Me.SrcClick1 = New System.Windows.Forms.Button
        Me.DestClick1 = New System.Windows.Forms.Button
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Name1 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Name2 = New System.Windows.Forms.TextBox
        Me.SrcClick2 = New System.Windows.Forms.Button
        Me.Source2 = New System.Windows.Forms.TextBox
        Me.Name3 = New System.Windows.Forms.TextBox
        Me.SrcClick3 = New System.Windows.Forms.Button
        Me.Source3 = New System.Windows.Forms.TextBox
        Me.Name4 = New System.Windows.Forms.TextBox
        Me.SrcClick4 = New System.Windows.Forms.Button
        Me.Source4 = New System.Windows.Forms.TextBox
        Me.Name5 = New System.Windows.Forms.TextBox
        Me.SrcClick5 = New System.Windows.Forms.Button
        Me.Source5 = New System.Windows.Forms.TextBox
        Me.DestClick2 = New System.Windows.Forms.Button
        Me.Dest2 = New System.Windows.Forms.TextBox
        Me.Prefix2 = New System.Windows.Forms.TextBox
        Me.DestClick3 = New System.Windows.Forms.Button
        Me.Dest3 = New System.Windows.Forms.TextBox
        Me.Prefix3 = New System.Windows.Forms.TextBox
        Me.DestClick4 = New System.Windows.Forms.Button
        Me.Dest4 = New System.Windows.Forms.TextBox
        Me.Prefix4 = New System.Windows.Forms.TextBox
        Me.DestClick5 = New System.Windows.Forms.Button
        Me.Dest5 = New System.Windows.Forms.TextBox
        Me.Prefix5 = New System.Windows.Forms.TextBox
        Me.Del2 = New System.Windows.Forms.CheckBox
        Me.Del3 = New System.Windows.Forms.CheckBox
        Me.Del4 = New System.Windows.Forms.CheckBox
        Me.Del5 = New System.Windows.Forms.CheckBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.But_reset = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(120, 224)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(72, 24)
        Me.ButtonOK.TabIndex = 19
        Me.ButtonOK.Text = "OK"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(176, 16)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Set Source (camera) directories"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(384, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(194, 16)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Keep or change destination directories"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(632, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Dest. Directory Prefix"
        '
        'Prefix1
        '
        Me.Prefix1.Location = New System.Drawing.Point(632, 64)
        Me.Prefix1.Name = "Prefix1"
        Me.Prefix1.Size = New System.Drawing.Size(80, 20)
        Me.Prefix1.TabIndex = 25
        '
        'Del1
        '
        Me.Del1.Location = New System.Drawing.Point(720, 64)
        Me.Del1.Name = "Del1"
        Me.Del1.Size = New System.Drawing.Size(96, 16)
        Me.Del1.TabIndex = 26
        Me.Del1.Text = "Reset source"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(200, 224)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 27
        Me.ButtonCancel.Text = "Cancel"
        '
        'Source1
        '
        Me.Source1.Location = New System.Drawing.Point(16, 64)
        Me.Source1.Name = "Source1"
        Me.Source1.ReadOnly = True
        Me.Source1.Size = New System.Drawing.Size(208, 20)
        Me.Source1.TabIndex = 30
        '
        'Dest1
        '
        Me.Dest1.Location = New System.Drawing.Point(384, 64)
        Me.Dest1.Name = "Dest1"
        Me.Dest1.ReadOnly = True
        Me.Dest1.Size = New System.Drawing.Size(208, 20)
        Me.Dest1.TabIndex = 31
        '
        'SrcClick1
        '
        Me.SrcClick1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SrcClick1.Location = New System.Drawing.Point(232, 64)
        Me.SrcClick1.Name = "SrcClick1"
        Me.SrcClick1.Size = New System.Drawing.Size(24, 16)
        Me.SrcClick1.TabIndex = 32
        Me.SrcClick1.Text = "..."
        '
        'DestClick1
        '
        Me.DestClick1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestClick1.Location = New System.Drawing.Point(600, 64)
        Me.DestClick1.Name = "DestClick1"
        Me.DestClick1.Size = New System.Drawing.Size(24, 16)
        Me.DestClick1.TabIndex = 33
        Me.DestClick1.Text = "..."
        '
        'CheckBox2
        '
        Me.CheckBox2.Enabled = False
        Me.CheckBox2.Location = New System.Drawing.Point(16, 192)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(112, 32)
        Me.CheckBox2.TabIndex = 35
        Me.CheckBox2.Text = "Create backup"
        '
        'Name1
        '
        Me.Name1.Location = New System.Drawing.Point(264, 64)
        Me.Name1.Name = "Name1"
        Me.Name1.Size = New System.Drawing.Size(112, 20)
        Me.Name1.TabIndex = 40
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(264, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Name"
        '
        'Name2
        '
        Me.Name2.Enabled = False
        Me.Name2.Location = New System.Drawing.Point(264, 88)
        Me.Name2.Name = "Name2"
        Me.Name2.Size = New System.Drawing.Size(112, 20)
        Me.Name2.TabIndex = 43
        '
        'SrcClick2
        '
        Me.SrcClick2.Enabled = False
        Me.SrcClick2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SrcClick2.Location = New System.Drawing.Point(232, 88)
        Me.SrcClick2.Name = "SrcClick2"
        Me.SrcClick2.Size = New System.Drawing.Size(24, 16)
        Me.SrcClick2.TabIndex = 42
        Me.SrcClick2.Text = "..."
        '
        'Source2
        '
        Me.Source2.Location = New System.Drawing.Point(16, 88)
        Me.Source2.Name = "Source2"
        Me.Source2.ReadOnly = True
        Me.Source2.Size = New System.Drawing.Size(208, 20)
        Me.Source2.TabIndex = 41
        '
        'Name3
        '
        Me.Name3.Enabled = False
        Me.Name3.Location = New System.Drawing.Point(264, 112)
        Me.Name3.Name = "Name3"
        Me.Name3.Size = New System.Drawing.Size(112, 20)
        Me.Name3.TabIndex = 46
        '
        'SrcClick3
        '
        Me.SrcClick3.Enabled = False
        Me.SrcClick3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SrcClick3.Location = New System.Drawing.Point(232, 112)
        Me.SrcClick3.Name = "SrcClick3"
        Me.SrcClick3.Size = New System.Drawing.Size(24, 16)
        Me.SrcClick3.TabIndex = 45
        Me.SrcClick3.Text = "..."
        '
        'Source3
        '
        Me.Source3.Location = New System.Drawing.Point(16, 112)
        Me.Source3.Name = "Source3"
        Me.Source3.ReadOnly = True
        Me.Source3.Size = New System.Drawing.Size(208, 20)
        Me.Source3.TabIndex = 44
        '
        'Name4
        '
        Me.Name4.Enabled = False
        Me.Name4.Location = New System.Drawing.Point(264, 136)
        Me.Name4.Name = "Name4"
        Me.Name4.Size = New System.Drawing.Size(112, 20)
        Me.Name4.TabIndex = 49
        '
        'SrcClick4
        '
        Me.SrcClick4.Enabled = False
        Me.SrcClick4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SrcClick4.Location = New System.Drawing.Point(232, 136)
        Me.SrcClick4.Name = "SrcClick4"
        Me.SrcClick4.Size = New System.Drawing.Size(24, 16)
        Me.SrcClick4.TabIndex = 48
        Me.SrcClick4.Text = "..."
        '
        'Source4
        '
        Me.Source4.Location = New System.Drawing.Point(16, 136)
        Me.Source4.Name = "Source4"
        Me.Source4.ReadOnly = True
        Me.Source4.Size = New System.Drawing.Size(208, 20)
        Me.Source4.TabIndex = 47
        '
        'Name5
        '
        Me.Name5.Enabled = False
        Me.Name5.Location = New System.Drawing.Point(264, 160)
        Me.Name5.Name = "Name5"
        Me.Name5.Size = New System.Drawing.Size(112, 20)
        Me.Name5.TabIndex = 52
        '
        'SrcClick5
        '
        Me.SrcClick5.Enabled = False
        Me.SrcClick5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SrcClick5.Location = New System.Drawing.Point(232, 160)
        Me.SrcClick5.Name = "SrcClick5"
        Me.SrcClick5.Size = New System.Drawing.Size(24, 16)
        Me.SrcClick5.TabIndex = 51
        Me.SrcClick5.Text = "..."
        '
        'Source5
        '
        Me.Source5.Location = New System.Drawing.Point(16, 160)
        Me.Source5.Name = "Source5"
        Me.Source5.ReadOnly = True
        Me.Source5.Size = New System.Drawing.Size(208, 20)
        Me.Source5.TabIndex = 50
        '
        'DestClick2
        '
        Me.DestClick2.Enabled = False
        Me.DestClick2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestClick2.Location = New System.Drawing.Point(600, 88)
        Me.DestClick2.Name = "DestClick2"
        Me.DestClick2.Size = New System.Drawing.Size(24, 16)
        Me.DestClick2.TabIndex = 55
        Me.DestClick2.Text = "..."
        '
        'Dest2
        '
        Me.Dest2.Location = New System.Drawing.Point(384, 88)
        Me.Dest2.Name = "Dest2"
        Me.Dest2.ReadOnly = True
        Me.Dest2.Size = New System.Drawing.Size(208, 20)
        Me.Dest2.TabIndex = 54
        '
        'Prefix2
        '
        Me.Prefix2.Enabled = False
        Me.Prefix2.Location = New System.Drawing.Point(632, 88)
        Me.Prefix2.Name = "Prefix2"
        Me.Prefix2.Size = New System.Drawing.Size(80, 20)
        Me.Prefix2.TabIndex = 53
        '
        'DestClick3
        '
        Me.DestClick3.Enabled = False
        Me.DestClick3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestClick3.Location = New System.Drawing.Point(600, 112)
        Me.DestClick3.Name = "DestClick3"
        Me.DestClick3.Size = New System.Drawing.Size(24, 16)
        Me.DestClick3.TabIndex = 58
        Me.DestClick3.Text = "..."
        '
        'Dest3
        '
        Me.Dest3.Location = New System.Drawing.Point(384, 112)
        Me.Dest3.Name = "Dest3"
        Me.Dest3.ReadOnly = True
        Me.Dest3.Size = New System.Drawing.Size(208, 20)
        Me.Dest3.TabIndex = 57
        '
        'Prefix3
        '
        Me.Prefix3.Enabled = False
        Me.Prefix3.Location = New System.Drawing.Point(632, 112)
        Me.Prefix3.Name = "Prefix3"
        Me.Prefix3.Size = New System.Drawing.Size(80, 20)
        Me.Prefix3.TabIndex = 56
        '
        'DestClick4
        '
        Me.DestClick4.Enabled = False
        Me.DestClick4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestClick4.Location = New System.Drawing.Point(600, 136)
        Me.DestClick4.Name = "DestClick4"
        Me.DestClick4.Size = New System.Drawing.Size(24, 16)
        Me.DestClick4.TabIndex = 61
        Me.DestClick4.Text = "..."
        '
        'Dest4
        '
        Me.Dest4.Location = New System.Drawing.Point(384, 136)
        Me.Dest4.Name = "Dest4"
        Me.Dest4.ReadOnly = True
        Me.Dest4.Size = New System.Drawing.Size(208, 20)
        Me.Dest4.TabIndex = 60
        '
        'Prefix4
        '
        Me.Prefix4.Enabled = False
        Me.Prefix4.Location = New System.Drawing.Point(632, 136)
        Me.Prefix4.Name = "Prefix4"
        Me.Prefix4.Size = New System.Drawing.Size(80, 20)
        Me.Prefix4.TabIndex = 59
        '
        'DestClick5
        '
        Me.DestClick5.Enabled = False
        Me.DestClick5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DestClick5.Location = New System.Drawing.Point(600, 160)
        Me.DestClick5.Name = "DestClick5"
        Me.DestClick5.Size = New System.Drawing.Size(24, 16)
        Me.DestClick5.TabIndex = 64
        Me.DestClick5.Text = "..."
        '
        'Dest5
        '
        Me.Dest5.Location = New System.Drawing.Point(384, 160)
        Me.Dest5.Name = "Dest5"
        Me.Dest5.ReadOnly = True
        Me.Dest5.Size = New System.Drawing.Size(208, 20)
        Me.Dest5.TabIndex = 63
        '
        'Prefix5
        '
        Me.Prefix5.Enabled = False
        Me.Prefix5.Location = New System.Drawing.Point(632, 160)
        Me.Prefix5.Name = "Prefix5"
        Me.Prefix5.Size = New System.Drawing.Size(80, 20)
        Me.Prefix5.TabIndex = 62
        '
        'Del2
        '
        Me.Del2.Enabled = False
        Me.Del2.Location = New System.Drawing.Point(720, 88)
        Me.Del2.Name = "Del2"
        Me.Del2.Size = New System.Drawing.Size(96, 16)
        Me.Del2.TabIndex = 65
        Me.Del2.Text = "Reset source"
        '
        'Del3
        '
        Me.Del3.Enabled = False
        Me.Del3.Location = New System.Drawing.Point(720, 112)
        Me.Del3.Name = "Del3"
        Me.Del3.Size = New System.Drawing.Size(96, 16)
        Me.Del3.TabIndex = 66
        Me.Del3.Text = "Reset source"
        '
        'Del4
        '
        Me.Del4.Enabled = False
        Me.Del4.Location = New System.Drawing.Point(720, 136)
        Me.Del4.Name = "Del4"
        Me.Del4.Size = New System.Drawing.Size(96, 16)
        Me.Del4.TabIndex = 67
        Me.Del4.Text = "Reset source"
        '
        'Del5
        '
        Me.Del5.Enabled = False
        Me.Del5.Location = New System.Drawing.Point(720, 160)
        Me.Del5.Name = "Del5"
        Me.Del5.Size = New System.Drawing.Size(96, 16)
        Me.Del5.TabIndex = 68
        Me.Del5.Text = "Reset source"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(13, 224)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(75, 20)
        Me.TextBox4.TabIndex = 69
        Me.TextBox4.Visible = False
        '
        'But_reset
        '
        Me.But_reset.Location = New System.Drawing.Point(636, 224)
        Me.But_reset.Name = "But_reset"
        Me.But_reset.Size = New System.Drawing.Size(75, 23)
        Me.But_reset.TabIndex = 70
        Me.But_reset.Text = "Reset all"
        Me.But_reset.UseVisualStyleBackColor = True
        '
        'SetupForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(840, 261)
        Me.ControlBox = False
        Me.Controls.Add(Me.But_reset)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Del5)
        Me.Controls.Add(Me.Del4)
        Me.Controls.Add(Me.Del3)
        Me.Controls.Add(Me.Del2)
        Me.Controls.Add(Me.DestClick5)
        Me.Controls.Add(Me.Dest5)
        Me.Controls.Add(Me.Prefix5)
        Me.Controls.Add(Me.Dest4)
        Me.Controls.Add(Me.Prefix4)
        Me.Controls.Add(Me.Dest3)
        Me.Controls.Add(Me.Prefix3)
        Me.Controls.Add(Me.Dest2)
        Me.Controls.Add(Me.Prefix2)
        Me.Controls.Add(Me.Name5)
        Me.Controls.Add(Me.Source5)
        Me.Controls.Add(Me.Name4)
        Me.Controls.Add(Me.Source4)
        Me.Controls.Add(Me.Name3)
        Me.Controls.Add(Me.Source3)
        Me.Controls.Add(Me.Name2)
        Me.Controls.Add(Me.Source2)
        Me.Controls.Add(Me.Name1)
        Me.Controls.Add(Me.Dest1)
        Me.Controls.Add(Me.Source1)
        Me.Controls.Add(Me.Prefix1)
        Me.Controls.Add(Me.DestClick4)
        Me.Controls.Add(Me.DestClick3)
        Me.Controls.Add(Me.DestClick2)
        Me.Controls.Add(Me.SrcClick5)
        Me.Controls.Add(Me.SrcClick4)
        Me.Controls.Add(Me.SrcClick3)
        Me.Controls.Add(Me.SrcClick2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.DestClick1)
        Me.Controls.Add(Me.SrcClick1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.Del1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SetupForm"
        Me.Text = " Photo Download Tool Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Source1 As System.Windows.Forms.TextBox
    Friend WithEvents Name1 As System.Windows.Forms.TextBox
    Friend WithEvents SrcClick1 As System.Windows.Forms.Button
    Friend WithEvents Name2 As System.Windows.Forms.TextBox
    Friend WithEvents SrcClick2 As System.Windows.Forms.Button
    Friend WithEvents Source2 As System.Windows.Forms.TextBox
    Friend WithEvents Name3 As System.Windows.Forms.TextBox
    Friend WithEvents SrcClick3 As System.Windows.Forms.Button
    Friend WithEvents Source3 As System.Windows.Forms.TextBox
    Friend WithEvents Name4 As System.Windows.Forms.TextBox
    Friend WithEvents SrcClick4 As System.Windows.Forms.Button
    Friend WithEvents Source4 As System.Windows.Forms.TextBox
    Friend WithEvents Name5 As System.Windows.Forms.TextBox
    Friend WithEvents SrcClick5 As System.Windows.Forms.Button
    Friend WithEvents Source5 As System.Windows.Forms.TextBox
    Friend WithEvents Dest1 As System.Windows.Forms.TextBox
    Friend WithEvents DestClick1 As System.Windows.Forms.Button
    Friend WithEvents Prefix1 As System.Windows.Forms.TextBox
    Friend WithEvents DestClick2 As System.Windows.Forms.Button
    Friend WithEvents Dest2 As System.Windows.Forms.TextBox
    Friend WithEvents Prefix2 As System.Windows.Forms.TextBox
    Friend WithEvents DestClick3 As System.Windows.Forms.Button
    Friend WithEvents Dest3 As System.Windows.Forms.TextBox
    Friend WithEvents Prefix3 As System.Windows.Forms.TextBox
    Friend WithEvents DestClick4 As System.Windows.Forms.Button
    Friend WithEvents Dest4 As System.Windows.Forms.TextBox
    Friend WithEvents Prefix4 As System.Windows.Forms.TextBox
    Friend WithEvents DestClick5 As System.Windows.Forms.Button
    Friend WithEvents Dest5 As System.Windows.Forms.TextBox
    Friend WithEvents Prefix5 As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Del1 As System.Windows.Forms.CheckBox
    Friend WithEvents Del2 As System.Windows.Forms.CheckBox
    Friend WithEvents Del3 As System.Windows.Forms.CheckBox
    Friend WithEvents Del4 As System.Windows.Forms.CheckBox
    Friend WithEvents Del5 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents But_reset As System.Windows.Forms.Button
End Class
End Namespace
