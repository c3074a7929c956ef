<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Hauptform
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Hauptform))
        Me.SP1 = New DH8Twin.MonoSerialPort(Me.components)
        Me.Infotext = New System.Windows.Forms.TextBox()
        Me.Filename = New System.Windows.Forms.TextBox()
        Me.Openfilebut = New System.Windows.Forms.Button()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Updatebut = New System.Windows.Forms.Button()
        Me.bar = New System.Windows.Forms.ProgressBar()
        Me.comportbox = New System.Windows.Forms.ComboBox()
        Me.exitbut = New System.Windows.Forms.Button()
        Me.Cancelbut = New System.Windows.Forms.Button()
        Me.lightbulbrx = New System.Windows.Forms.PictureBox()
        Me.lightbulbtx = New System.Windows.Forms.PictureBox()
        Me.connectlabel = New System.Windows.Forms.Label()
        Me.Versionlabel = New System.Windows.Forms.Label()
        Me.sendlabel = New System.Windows.Forms.Label()
        Me.Restartinglabal = New System.Windows.Forms.Label()
        Me.updatelabel = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.autoupdate = New System.Windows.Forms.Button()
        Me.autoupdatelabel = New System.Windows.Forms.Label()
        Me.debugbut = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Savetofile = New System.Windows.Forms.Button()
        Me.Internetupdate = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.slot1 = New System.Windows.Forms.CheckBox()
        Me.slot2 = New System.Windows.Forms.CheckBox()
        Me.slot3 = New System.Windows.Forms.CheckBox()
        Me.slot4 = New System.Windows.Forms.CheckBox()
        Me.slot5 = New System.Windows.Forms.CheckBox()
        Me.slot6 = New System.Windows.Forms.CheckBox()
        Me.slot7 = New System.Windows.Forms.CheckBox()
        Me.slot8 = New System.Windows.Forms.CheckBox()
        Me.SetSlots = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.slot8blabel = New System.Windows.Forms.Label()
        Me.slot8alabel = New System.Windows.Forms.Label()
        Me.slot7blabel = New System.Windows.Forms.Label()
        Me.slot7alabel = New System.Windows.Forms.Label()
        Me.slot6blabel = New System.Windows.Forms.Label()
        Me.slot6alabel = New System.Windows.Forms.Label()
        Me.slot5blabel = New System.Windows.Forms.Label()
        Me.slot8b = New System.Windows.Forms.CheckBox()
        Me.slot5alabel = New System.Windows.Forms.Label()
        Me.slot7b = New System.Windows.Forms.CheckBox()
        Me.slot6b = New System.Windows.Forms.CheckBox()
        Me.slot5b = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.slot4blabel = New System.Windows.Forms.Label()
        Me.slot4alabel = New System.Windows.Forms.Label()
        Me.slot3blabel = New System.Windows.Forms.Label()
        Me.slot3alabel = New System.Windows.Forms.Label()
        Me.slot2blabel = New System.Windows.Forms.Label()
        Me.slot2alabel = New System.Windows.Forms.Label()
        Me.slot1blabel = New System.Windows.Forms.Label()
        Me.slot1alabel = New System.Windows.Forms.Label()
        Me.slot4b = New System.Windows.Forms.CheckBox()
        Me.slot3b = New System.Windows.Forms.CheckBox()
        Me.slot2b = New System.Windows.Forms.CheckBox()
        Me.slot1b = New System.Windows.Forms.CheckBox()
        Me.ShowVersion = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.showversions2 = New System.Windows.Forms.Button()
        Me.SetDefault = New System.Windows.Forms.Button()
        Me.BasisSoft13 = New System.Windows.Forms.CheckBox()
        Me.ShowVersionQuickBut = New System.Windows.Forms.CheckBox()
        Me.Helpbut = New System.Windows.Forms.Button()
        CType(Me.lightbulbrx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lightbulbtx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'SP1
        '
        Me.SP1.BaudRate = 115200
        Me.SP1.ReadTimeout = 1000
        Me.SP1.WriteTimeout = 500
        '
        'Infotext
        '
        Me.Infotext.BackColor = System.Drawing.Color.White
        Me.Infotext.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Infotext.Location = New System.Drawing.Point(642, 36)
        Me.Infotext.Multiline = True
        Me.Infotext.Name = "Infotext"
        Me.Infotext.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Infotext.Size = New System.Drawing.Size(255, 217)
        Me.Infotext.TabIndex = 1
        Me.Infotext.TabStop = False
        '
        'Filename
        '
        Me.Filename.BackColor = System.Drawing.Color.LightGray
        Me.Filename.Location = New System.Drawing.Point(89, 200)
        Me.Filename.Name = "Filename"
        Me.Filename.ReadOnly = True
        Me.Filename.Size = New System.Drawing.Size(155, 20)
        Me.Filename.TabIndex = 3
        Me.Filename.TabStop = False
        '
        'Openfilebut
        '
        Me.Openfilebut.BackColor = System.Drawing.Color.Silver
        Me.Openfilebut.Location = New System.Drawing.Point(249, 200)
        Me.Openfilebut.Name = "Openfilebut"
        Me.Openfilebut.Size = New System.Drawing.Size(83, 20)
        Me.Openfilebut.TabIndex = 4
        Me.Openfilebut.Text = "Load firmware"
        Me.Openfilebut.UseVisualStyleBackColor = False
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "*.img"
        Me.OpenFileDialog.Filter = "IMG Dateien | *.img | Alle Dateien | *.*"
        '
        'Updatebut
        '
        Me.Updatebut.BackColor = System.Drawing.Color.Silver
        Me.Updatebut.Location = New System.Drawing.Point(526, 12)
        Me.Updatebut.Name = "Updatebut"
        Me.Updatebut.Size = New System.Drawing.Size(94, 24)
        Me.Updatebut.TabIndex = 5
        Me.Updatebut.Text = "Einzel Update"
        Me.Updatebut.UseVisualStyleBackColor = False
        '
        'bar
        '
        Me.bar.ForeColor = System.Drawing.Color.Red
        Me.bar.Location = New System.Drawing.Point(194, 61)
        Me.bar.Name = "bar"
        Me.bar.Size = New System.Drawing.Size(105, 17)
        Me.bar.TabIndex = 6
        Me.bar.Value = 50
        Me.bar.Visible = False
        '
        'comportbox
        '
        Me.comportbox.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.comportbox.FormattingEnabled = True
        Me.comportbox.Items.AddRange(New Object() {"Com1", "Com2", "Com3", "Com4"})
        Me.comportbox.Location = New System.Drawing.Point(103, 248)
        Me.comportbox.Name = "comportbox"
        Me.comportbox.Size = New System.Drawing.Size(55, 21)
        Me.comportbox.TabIndex = 7
        Me.comportbox.TabStop = False
        Me.comportbox.Text = "Com1"
        '
        'exitbut
        '
        Me.exitbut.BackColor = System.Drawing.Color.Silver
        Me.exitbut.Location = New System.Drawing.Point(565, 241)
        Me.exitbut.Name = "exitbut"
        Me.exitbut.Size = New System.Drawing.Size(56, 32)
        Me.exitbut.TabIndex = 8
        Me.exitbut.Text = "Close"
        Me.exitbut.UseVisualStyleBackColor = False
        '
        'Cancelbut
        '
        Me.Cancelbut.BackColor = System.Drawing.Color.Silver
        Me.Cancelbut.Location = New System.Drawing.Point(280, 104)
        Me.Cancelbut.Name = "Cancelbut"
        Me.Cancelbut.Size = New System.Drawing.Size(55, 22)
        Me.Cancelbut.TabIndex = 10
        Me.Cancelbut.Text = "Cancel"
        Me.Cancelbut.UseVisualStyleBackColor = False
        Me.Cancelbut.Visible = False
        '
        'lightbulbrx
        '
        Me.lightbulbrx.BackColor = System.Drawing.Color.Transparent
        Me.lightbulbrx.BackgroundImage = CType(resources.GetObject("lightbulbrx.BackgroundImage"), System.Drawing.Image)
        Me.lightbulbrx.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.lightbulbrx.InitialImage = Nothing
        Me.lightbulbrx.Location = New System.Drawing.Point(8, 261)
        Me.lightbulbrx.Name = "lightbulbrx"
        Me.lightbulbrx.Size = New System.Drawing.Size(17, 19)
        Me.lightbulbrx.TabIndex = 11
        Me.lightbulbrx.TabStop = False
        '
        'lightbulbtx
        '
        Me.lightbulbtx.BackColor = System.Drawing.Color.Transparent
        Me.lightbulbtx.BackgroundImage = CType(resources.GetObject("lightbulbtx.BackgroundImage"), System.Drawing.Image)
        Me.lightbulbtx.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.lightbulbtx.InitialImage = Nothing
        Me.lightbulbtx.Location = New System.Drawing.Point(8, 245)
        Me.lightbulbtx.Name = "lightbulbtx"
        Me.lightbulbtx.Size = New System.Drawing.Size(17, 19)
        Me.lightbulbtx.TabIndex = 12
        Me.lightbulbtx.TabStop = False
        '
        'connectlabel
        '
        Me.connectlabel.AutoSize = True
        Me.connectlabel.BackColor = System.Drawing.Color.Transparent
        Me.connectlabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.connectlabel.ForeColor = System.Drawing.Color.DarkGray
        Me.connectlabel.Location = New System.Drawing.Point(89, 16)
        Me.connectlabel.Name = "connectlabel"
        Me.connectlabel.Size = New System.Drawing.Size(69, 20)
        Me.connectlabel.TabIndex = 13
        Me.connectlabel.Text = "Connect"
        '
        'Versionlabel
        '
        Me.Versionlabel.AutoSize = True
        Me.Versionlabel.BackColor = System.Drawing.Color.Transparent
        Me.Versionlabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Versionlabel.ForeColor = System.Drawing.Color.DarkGray
        Me.Versionlabel.Location = New System.Drawing.Point(89, 38)
        Me.Versionlabel.Name = "Versionlabel"
        Me.Versionlabel.Size = New System.Drawing.Size(63, 20)
        Me.Versionlabel.TabIndex = 14
        Me.Versionlabel.Text = "Version"
        '
        'sendlabel
        '
        Me.sendlabel.AutoSize = True
        Me.sendlabel.BackColor = System.Drawing.Color.Transparent
        Me.sendlabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sendlabel.ForeColor = System.Drawing.Color.DarkGray
        Me.sendlabel.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.sendlabel.Location = New System.Drawing.Point(89, 61)
        Me.sendlabel.Name = "sendlabel"
        Me.sendlabel.Size = New System.Drawing.Size(68, 20)
        Me.sendlabel.TabIndex = 15
        Me.sendlabel.Text = "Sending"
        '
        'Restartinglabal
        '
        Me.Restartinglabal.AutoSize = True
        Me.Restartinglabal.BackColor = System.Drawing.Color.Transparent
        Me.Restartinglabal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Restartinglabal.ForeColor = System.Drawing.Color.DarkGray
        Me.Restartinglabal.Location = New System.Drawing.Point(88, 84)
        Me.Restartinglabal.Name = "Restartinglabal"
        Me.Restartinglabal.Size = New System.Drawing.Size(83, 20)
        Me.Restartinglabal.TabIndex = 16
        Me.Restartinglabal.Text = "Restarting"
        '
        'updatelabel
        '
        Me.updatelabel.AutoSize = True
        Me.updatelabel.BackColor = System.Drawing.Color.Transparent
        Me.updatelabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.updatelabel.Location = New System.Drawing.Point(86, 223)
        Me.updatelabel.Name = "updatelabel"
        Me.updatelabel.Size = New System.Drawing.Size(106, 16)
        Me.updatelabel.TabIndex = 19
        Me.updatelabel.Text = "Update Status"
        Me.updatelabel.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Location = New System.Drawing.Point(34, -5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(26, 412)
        Me.Panel1.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(71, 251)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Port"
        '
        'autoupdate
        '
        Me.autoupdate.Location = New System.Drawing.Point(280, 9)
        Me.autoupdate.Name = "autoupdate"
        Me.autoupdate.Size = New System.Drawing.Size(55, 37)
        Me.autoupdate.TabIndex = 22
        Me.autoupdate.Text = "Auto Update"
        Me.autoupdate.UseVisualStyleBackColor = True
        '
        'autoupdatelabel
        '
        Me.autoupdatelabel.BackColor = System.Drawing.Color.Transparent
        Me.autoupdatelabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.autoupdatelabel.ForeColor = System.Drawing.Color.RoyalBlue
        Me.autoupdatelabel.Location = New System.Drawing.Point(86, 181)
        Me.autoupdatelabel.Name = "autoupdatelabel"
        Me.autoupdatelabel.Size = New System.Drawing.Size(246, 16)
        Me.autoupdatelabel.TabIndex = 23
        Me.autoupdatelabel.Text = "Auto Update Status"
        Me.autoupdatelabel.Visible = False
        '
        'debugbut
        '
        Me.debugbut.BackColor = System.Drawing.Color.Silver
        Me.debugbut.Location = New System.Drawing.Point(820, 225)
        Me.debugbut.Name = "debugbut"
        Me.debugbut.Size = New System.Drawing.Size(72, 26)
        Me.debugbut.TabIndex = 24
        Me.debugbut.Text = "Connect"
        Me.debugbut.UseVisualStyleBackColor = False
        Me.debugbut.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(638, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 20)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Debug"
        '
        'Savetofile
        '
        Me.Savetofile.BackColor = System.Drawing.Color.Silver
        Me.Savetofile.Location = New System.Drawing.Point(706, 227)
        Me.Savetofile.Name = "Savetofile"
        Me.Savetofile.Size = New System.Drawing.Size(72, 26)
        Me.Savetofile.TabIndex = 26
        Me.Savetofile.Text = "Save to File"
        Me.Savetofile.UseVisualStyleBackColor = False
        Me.Savetofile.Visible = False
        '
        'Internetupdate
        '
        Me.Internetupdate.BackColor = System.Drawing.Color.Silver
        Me.Internetupdate.Location = New System.Drawing.Point(259, 237)
        Me.Internetupdate.Name = "Internetupdate"
        Me.Internetupdate.Size = New System.Drawing.Size(73, 32)
        Me.Internetupdate.TabIndex = 27
        Me.Internetupdate.Text = "Download firmware"
        Me.Internetupdate.UseCompatibleTextRendering = True
        Me.Internetupdate.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AllowDrop = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(66, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'slot1
        '
        Me.slot1.AutoSize = True
        Me.slot1.BackColor = System.Drawing.Color.Transparent
        Me.slot1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot1.Location = New System.Drawing.Point(8, 13)
        Me.slot1.Name = "slot1"
        Me.slot1.Size = New System.Drawing.Size(12, 11)
        Me.slot1.TabIndex = 29
        Me.slot1.TabStop = False
        Me.slot1.UseVisualStyleBackColor = False
        '
        'slot2
        '
        Me.slot2.AutoSize = True
        Me.slot2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot2.Location = New System.Drawing.Point(8, 30)
        Me.slot2.Name = "slot2"
        Me.slot2.Size = New System.Drawing.Size(12, 11)
        Me.slot2.TabIndex = 30
        Me.slot2.UseVisualStyleBackColor = True
        '
        'slot3
        '
        Me.slot3.AutoSize = True
        Me.slot3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot3.Location = New System.Drawing.Point(8, 47)
        Me.slot3.Name = "slot3"
        Me.slot3.Size = New System.Drawing.Size(12, 11)
        Me.slot3.TabIndex = 31
        Me.slot3.UseVisualStyleBackColor = True
        '
        'slot4
        '
        Me.slot4.AutoSize = True
        Me.slot4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot4.Location = New System.Drawing.Point(8, 62)
        Me.slot4.Name = "slot4"
        Me.slot4.Size = New System.Drawing.Size(12, 11)
        Me.slot4.TabIndex = 32
        Me.slot4.UseVisualStyleBackColor = True
        '
        'slot5
        '
        Me.slot5.AutoSize = True
        Me.slot5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot5.Location = New System.Drawing.Point(8, 13)
        Me.slot5.Name = "slot5"
        Me.slot5.Size = New System.Drawing.Size(12, 11)
        Me.slot5.TabIndex = 33
        Me.slot5.UseVisualStyleBackColor = True
        '
        'slot6
        '
        Me.slot6.AutoSize = True
        Me.slot6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot6.Location = New System.Drawing.Point(8, 30)
        Me.slot6.Name = "slot6"
        Me.slot6.Size = New System.Drawing.Size(12, 11)
        Me.slot6.TabIndex = 34
        Me.slot6.UseVisualStyleBackColor = True
        '
        'slot7
        '
        Me.slot7.AutoSize = True
        Me.slot7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot7.Location = New System.Drawing.Point(8, 47)
        Me.slot7.Name = "slot7"
        Me.slot7.Size = New System.Drawing.Size(12, 11)
        Me.slot7.TabIndex = 35
        Me.slot7.UseVisualStyleBackColor = True
        '
        'slot8
        '
        Me.slot8.AutoSize = True
        Me.slot8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot8.Location = New System.Drawing.Point(8, 64)
        Me.slot8.Name = "slot8"
        Me.slot8.Size = New System.Drawing.Size(12, 11)
        Me.slot8.TabIndex = 36
        Me.slot8.UseVisualStyleBackColor = True
        '
        'SetSlots
        '
        Me.SetSlots.BackColor = System.Drawing.Color.Silver
        Me.SetSlots.Location = New System.Drawing.Point(364, 227)
        Me.SetSlots.Name = "SetSlots"
        Me.SetSlots.Size = New System.Drawing.Size(60, 22)
        Me.SetSlots.TabIndex = 38
        Me.SetSlots.Text = "Set Slots"
        Me.SetSlots.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.GroupBox2.Controls.Add(Me.slot8blabel)
        Me.GroupBox2.Controls.Add(Me.slot8alabel)
        Me.GroupBox2.Controls.Add(Me.slot7blabel)
        Me.GroupBox2.Controls.Add(Me.slot7alabel)
        Me.GroupBox2.Controls.Add(Me.slot6blabel)
        Me.GroupBox2.Controls.Add(Me.slot6alabel)
        Me.GroupBox2.Controls.Add(Me.slot5blabel)
        Me.GroupBox2.Controls.Add(Me.slot8b)
        Me.GroupBox2.Controls.Add(Me.slot5alabel)
        Me.GroupBox2.Controls.Add(Me.slot7b)
        Me.GroupBox2.Controls.Add(Me.slot6b)
        Me.GroupBox2.Controls.Add(Me.slot5b)
        Me.GroupBox2.Controls.Add(Me.slot8)
        Me.GroupBox2.Controls.Add(Me.slot7)
        Me.GroupBox2.Controls.Add(Me.slot6)
        Me.GroupBox2.Controls.Add(Me.slot5)
        Me.GroupBox2.Location = New System.Drawing.Point(364, 141)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(207, 79)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Slot 5-8"
        '
        'slot8blabel
        '
        Me.slot8blabel.Location = New System.Drawing.Point(120, 62)
        Me.slot8blabel.Name = "slot8blabel"
        Me.slot8blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot8blabel.TabIndex = 52
        Me.slot8blabel.Text = "TDB xx.23"
        '
        'slot8alabel
        '
        Me.slot8alabel.Location = New System.Drawing.Point(44, 62)
        Me.slot8alabel.Name = "slot8alabel"
        Me.slot8alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot8alabel.TabIndex = 51
        Me.slot8alabel.Text = "TDB xx.23"
        '
        'slot7blabel
        '
        Me.slot7blabel.Location = New System.Drawing.Point(120, 45)
        Me.slot7blabel.Name = "slot7blabel"
        Me.slot7blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot7blabel.TabIndex = 50
        Me.slot7blabel.Text = "TDB xx.23"
        '
        'slot7alabel
        '
        Me.slot7alabel.Location = New System.Drawing.Point(44, 45)
        Me.slot7alabel.Name = "slot7alabel"
        Me.slot7alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot7alabel.TabIndex = 49
        Me.slot7alabel.Text = "TDB xx.23"
        '
        'slot6blabel
        '
        Me.slot6blabel.Location = New System.Drawing.Point(120, 28)
        Me.slot6blabel.Name = "slot6blabel"
        Me.slot6blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot6blabel.TabIndex = 48
        Me.slot6blabel.Text = "TDB xx.23"
        '
        'slot6alabel
        '
        Me.slot6alabel.Location = New System.Drawing.Point(44, 28)
        Me.slot6alabel.Name = "slot6alabel"
        Me.slot6alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot6alabel.TabIndex = 47
        Me.slot6alabel.Text = "TDB xx.23"
        '
        'slot5blabel
        '
        Me.slot5blabel.Location = New System.Drawing.Point(120, 12)
        Me.slot5blabel.Name = "slot5blabel"
        Me.slot5blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot5blabel.TabIndex = 46
        Me.slot5blabel.Text = "TDB xx.23"
        '
        'slot8b
        '
        Me.slot8b.AutoSize = True
        Me.slot8b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot8b.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot8b.Location = New System.Drawing.Point(26, 64)
        Me.slot8b.Name = "slot8b"
        Me.slot8b.Size = New System.Drawing.Size(12, 11)
        Me.slot8b.TabIndex = 40
        Me.slot8b.UseVisualStyleBackColor = True
        '
        'slot5alabel
        '
        Me.slot5alabel.Location = New System.Drawing.Point(44, 12)
        Me.slot5alabel.Name = "slot5alabel"
        Me.slot5alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot5alabel.TabIndex = 45
        Me.slot5alabel.Text = "TDB xx.23"
        '
        'slot7b
        '
        Me.slot7b.AutoSize = True
        Me.slot7b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot7b.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot7b.Location = New System.Drawing.Point(26, 47)
        Me.slot7b.Name = "slot7b"
        Me.slot7b.Size = New System.Drawing.Size(12, 11)
        Me.slot7b.TabIndex = 39
        Me.slot7b.UseVisualStyleBackColor = True
        '
        'slot6b
        '
        Me.slot6b.AutoSize = True
        Me.slot6b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot6b.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot6b.Location = New System.Drawing.Point(26, 30)
        Me.slot6b.Name = "slot6b"
        Me.slot6b.Size = New System.Drawing.Size(12, 11)
        Me.slot6b.TabIndex = 38
        Me.slot6b.UseVisualStyleBackColor = True
        '
        'slot5b
        '
        Me.slot5b.AutoSize = True
        Me.slot5b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot5b.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot5b.Location = New System.Drawing.Point(26, 13)
        Me.slot5b.Name = "slot5b"
        Me.slot5b.Size = New System.Drawing.Size(12, 11)
        Me.slot5b.TabIndex = 37
        Me.slot5b.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.slot4blabel)
        Me.GroupBox3.Controls.Add(Me.slot4alabel)
        Me.GroupBox3.Controls.Add(Me.slot3blabel)
        Me.GroupBox3.Controls.Add(Me.slot3alabel)
        Me.GroupBox3.Controls.Add(Me.slot2blabel)
        Me.GroupBox3.Controls.Add(Me.slot2alabel)
        Me.GroupBox3.Controls.Add(Me.slot1blabel)
        Me.GroupBox3.Controls.Add(Me.slot1alabel)
        Me.GroupBox3.Controls.Add(Me.slot4b)
        Me.GroupBox3.Controls.Add(Me.slot3b)
        Me.GroupBox3.Controls.Add(Me.slot2b)
        Me.GroupBox3.Controls.Add(Me.slot1b)
        Me.GroupBox3.Controls.Add(Me.slot4)
        Me.GroupBox3.Controls.Add(Me.slot3)
        Me.GroupBox3.Controls.Add(Me.slot2)
        Me.GroupBox3.Controls.Add(Me.slot1)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox3.Location = New System.Drawing.Point(364, 61)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(207, 78)
        Me.GroupBox3.TabIndex = 38
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Slot 1-4"
        '
        'slot4blabel
        '
        Me.slot4blabel.Location = New System.Drawing.Point(120, 62)
        Me.slot4blabel.Name = "slot4blabel"
        Me.slot4blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot4blabel.TabIndex = 44
        Me.slot4blabel.Text = "TDB xx.23"
        '
        'slot4alabel
        '
        Me.slot4alabel.Location = New System.Drawing.Point(44, 62)
        Me.slot4alabel.Name = "slot4alabel"
        Me.slot4alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot4alabel.TabIndex = 43
        Me.slot4alabel.Text = "TDB xx.23"
        '
        'slot3blabel
        '
        Me.slot3blabel.Location = New System.Drawing.Point(120, 47)
        Me.slot3blabel.Name = "slot3blabel"
        Me.slot3blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot3blabel.TabIndex = 42
        Me.slot3blabel.Text = "TDB xx.23"
        '
        'slot3alabel
        '
        Me.slot3alabel.Location = New System.Drawing.Point(44, 47)
        Me.slot3alabel.Name = "slot3alabel"
        Me.slot3alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot3alabel.TabIndex = 41
        Me.slot3alabel.Text = "TDB xx.23"
        '
        'slot2blabel
        '
        Me.slot2blabel.Location = New System.Drawing.Point(120, 30)
        Me.slot2blabel.Name = "slot2blabel"
        Me.slot2blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot2blabel.TabIndex = 40
        Me.slot2blabel.Text = "TDB xx.23"
        '
        'slot2alabel
        '
        Me.slot2alabel.Location = New System.Drawing.Point(44, 30)
        Me.slot2alabel.Name = "slot2alabel"
        Me.slot2alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot2alabel.TabIndex = 39
        Me.slot2alabel.Text = "TDB xx.23"
        '
        'slot1blabel
        '
        Me.slot1blabel.Location = New System.Drawing.Point(120, 13)
        Me.slot1blabel.Name = "slot1blabel"
        Me.slot1blabel.Size = New System.Drawing.Size(70, 13)
        Me.slot1blabel.TabIndex = 38
        Me.slot1blabel.Text = "TDB xx.23"
        '
        'slot1alabel
        '
        Me.slot1alabel.Location = New System.Drawing.Point(44, 13)
        Me.slot1alabel.Name = "slot1alabel"
        Me.slot1alabel.Size = New System.Drawing.Size(70, 13)
        Me.slot1alabel.TabIndex = 37
        Me.slot1alabel.Text = "TDB xx.23"
        '
        'slot4b
        '
        Me.slot4b.AutoSize = True
        Me.slot4b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot4b.Location = New System.Drawing.Point(26, 62)
        Me.slot4b.Name = "slot4b"
        Me.slot4b.Size = New System.Drawing.Size(12, 11)
        Me.slot4b.TabIndex = 36
        Me.slot4b.UseVisualStyleBackColor = True
        '
        'slot3b
        '
        Me.slot3b.AutoSize = True
        Me.slot3b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot3b.Location = New System.Drawing.Point(26, 47)
        Me.slot3b.Name = "slot3b"
        Me.slot3b.Size = New System.Drawing.Size(12, 11)
        Me.slot3b.TabIndex = 35
        Me.slot3b.UseVisualStyleBackColor = True
        '
        'slot2b
        '
        Me.slot2b.AutoSize = True
        Me.slot2b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot2b.Location = New System.Drawing.Point(26, 30)
        Me.slot2b.Name = "slot2b"
        Me.slot2b.Size = New System.Drawing.Size(12, 11)
        Me.slot2b.TabIndex = 34
        Me.slot2b.UseVisualStyleBackColor = True
        '
        'slot1b
        '
        Me.slot1b.AutoSize = True
        Me.slot1b.BackColor = System.Drawing.Color.Transparent
        Me.slot1b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.slot1b.ForeColor = System.Drawing.SystemColors.ControlText
        Me.slot1b.Location = New System.Drawing.Point(26, 13)
        Me.slot1b.Name = "slot1b"
        Me.slot1b.Size = New System.Drawing.Size(12, 11)
        Me.slot1b.TabIndex = 33
        Me.slot1b.TabStop = False
        Me.slot1b.UseVisualStyleBackColor = False
        '
        'ShowVersion
        '
        Me.ShowVersion.BackColor = System.Drawing.Color.Silver
        Me.ShowVersion.Location = New System.Drawing.Point(363, 251)
        Me.ShowVersion.Name = "ShowVersion"
        Me.ShowVersion.Size = New System.Drawing.Size(93, 22)
        Me.ShowVersion.TabIndex = 39
        Me.ShowVersion.Text = "Show version"
        Me.ShowVersion.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(642, 227)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 24)
        Me.Button1.TabIndex = 40
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'showversions2
        '
        Me.showversions2.BackColor = System.Drawing.Color.Silver
        Me.showversions2.Location = New System.Drawing.Point(640, 188)
        Me.showversions2.Name = "showversions2"
        Me.showversions2.Size = New System.Drawing.Size(93, 22)
        Me.showversions2.TabIndex = 41
        Me.showversions2.Text = "Show version 2"
        Me.showversions2.UseVisualStyleBackColor = False
        Me.showversions2.Visible = False
        '
        'SetDefault
        '
        Me.SetDefault.BackColor = System.Drawing.Color.Silver
        Me.SetDefault.Location = New System.Drawing.Point(469, 251)
        Me.SetDefault.Name = "SetDefault"
        Me.SetDefault.Size = New System.Drawing.Size(85, 22)
        Me.SetDefault.TabIndex = 42
        Me.SetDefault.Text = "Set default"
        Me.SetDefault.UseVisualStyleBackColor = False
        Me.SetDefault.Visible = False
        '
        'BasisSoft13
        '
        Me.BasisSoft13.AutoSize = True
        Me.BasisSoft13.Location = New System.Drawing.Point(795, 255)
        Me.BasisSoft13.Name = "BasisSoft13"
        Me.BasisSoft13.Size = New System.Drawing.Size(97, 17)
        Me.BasisSoft13.TabIndex = 43
        Me.BasisSoft13.Text = "Basis Soft>=13"
        Me.BasisSoft13.UseVisualStyleBackColor = True
        '
        'ShowVersionQuickBut
        '
        Me.ShowVersionQuickBut.AutoSize = True
        Me.ShowVersionQuickBut.Checked = True
        Me.ShowVersionQuickBut.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowVersionQuickBut.Location = New System.Drawing.Point(642, 255)
        Me.ShowVersionQuickBut.Name = "ShowVersionQuickBut"
        Me.ShowVersionQuickBut.Size = New System.Drawing.Size(122, 17)
        Me.ShowVersionQuickBut.TabIndex = 44
        Me.ShowVersionQuickBut.Text = "Show Version Quick"
        Me.ShowVersionQuickBut.UseVisualStyleBackColor = True
        '
        'Helpbut
        '
        Me.Helpbut.Location = New System.Drawing.Point(839, 9)
        Me.Helpbut.Name = "Helpbut"
        Me.Helpbut.Size = New System.Drawing.Size(58, 24)
        Me.Helpbut.TabIndex = 45
        Me.Helpbut.Text = "help"
        Me.Helpbut.UseVisualStyleBackColor = True
        '
        'Hauptform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(907, 280)
        Me.ControlBox = False
        Me.Controls.Add(Me.Helpbut)
        Me.Controls.Add(Me.ShowVersionQuickBut)
        Me.Controls.Add(Me.BasisSoft13)
        Me.Controls.Add(Me.SetDefault)
        Me.Controls.Add(Me.showversions2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ShowVersion)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.SetSlots)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Internetupdate)
        Me.Controls.Add(Me.Savetofile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.debugbut)
        Me.Controls.Add(Me.autoupdatelabel)
        Me.Controls.Add(Me.autoupdate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.updatelabel)
        Me.Controls.Add(Me.Restartinglabal)
        Me.Controls.Add(Me.sendlabel)
        Me.Controls.Add(Me.Versionlabel)
        Me.Controls.Add(Me.connectlabel)
        Me.Controls.Add(Me.lightbulbtx)
        Me.Controls.Add(Me.lightbulbrx)
        Me.Controls.Add(Me.Cancelbut)
        Me.Controls.Add(Me.exitbut)
        Me.Controls.Add(Me.comportbox)
        Me.Controls.Add(Me.bar)
        Me.Controls.Add(Me.Updatebut)
        Me.Controls.Add(Me.Openfilebut)
        Me.Controls.Add(Me.Filename)
        Me.Controls.Add(Me.Infotext)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(200, 200)
        Me.MinimizeBox = False
        Me.Name = "Hauptform"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "DH8Twin updater"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        CType(Me.lightbulbrx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lightbulbtx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SP1 As DH8Twin.MonoSerialPort
    Friend WithEvents Infotext As System.Windows.Forms.TextBox
    Friend WithEvents Filename As System.Windows.Forms.TextBox
    Friend WithEvents Openfilebut As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Updatebut As System.Windows.Forms.Button
    Friend WithEvents bar As System.Windows.Forms.ProgressBar
    Friend WithEvents comportbox As System.Windows.Forms.ComboBox
    Friend WithEvents exitbut As System.Windows.Forms.Button
    Friend WithEvents Cancelbut As System.Windows.Forms.Button
    Public WithEvents lightbulbrx As System.Windows.Forms.PictureBox
    Public WithEvents lightbulbtx As System.Windows.Forms.PictureBox
    Friend WithEvents connectlabel As System.Windows.Forms.Label
    Friend WithEvents Versionlabel As System.Windows.Forms.Label
    Friend WithEvents sendlabel As System.Windows.Forms.Label
    Friend WithEvents Restartinglabal As System.Windows.Forms.Label
    Friend WithEvents updatelabel As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents autoupdate As System.Windows.Forms.Button
    Friend WithEvents autoupdatelabel As System.Windows.Forms.Label
    Friend WithEvents debugbut As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Savetofile As System.Windows.Forms.Button
    Friend WithEvents Internetupdate As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents slot1 As System.Windows.Forms.CheckBox
    Friend WithEvents slot2 As System.Windows.Forms.CheckBox
    Friend WithEvents slot3 As System.Windows.Forms.CheckBox
    Friend WithEvents slot4 As System.Windows.Forms.CheckBox
    Friend WithEvents slot5 As System.Windows.Forms.CheckBox
    Friend WithEvents slot6 As System.Windows.Forms.CheckBox
    Friend WithEvents slot7 As System.Windows.Forms.CheckBox
    Friend WithEvents slot8 As System.Windows.Forms.CheckBox
    Friend WithEvents SetSlots As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ShowVersion As System.Windows.Forms.Button
    Friend WithEvents slot8b As System.Windows.Forms.CheckBox
    Friend WithEvents slot7b As System.Windows.Forms.CheckBox
    Friend WithEvents slot6b As System.Windows.Forms.CheckBox
    Friend WithEvents slot5b As System.Windows.Forms.CheckBox
    Friend WithEvents slot4b As System.Windows.Forms.CheckBox
    Friend WithEvents slot3b As System.Windows.Forms.CheckBox
    Friend WithEvents slot2b As System.Windows.Forms.CheckBox
    Friend WithEvents slot1b As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents showversions2 As System.Windows.Forms.Button
    Friend WithEvents slot1blabel As System.Windows.Forms.Label
    Friend WithEvents slot1alabel As System.Windows.Forms.Label
    Friend WithEvents slot8blabel As System.Windows.Forms.Label
    Friend WithEvents slot8alabel As System.Windows.Forms.Label
    Friend WithEvents slot7blabel As System.Windows.Forms.Label
    Friend WithEvents slot7alabel As System.Windows.Forms.Label
    Friend WithEvents slot6blabel As System.Windows.Forms.Label
    Friend WithEvents slot6alabel As System.Windows.Forms.Label
    Friend WithEvents slot5blabel As System.Windows.Forms.Label
    Friend WithEvents slot5alabel As System.Windows.Forms.Label
    Friend WithEvents slot4blabel As System.Windows.Forms.Label
    Friend WithEvents slot4alabel As System.Windows.Forms.Label
    Friend WithEvents slot3blabel As System.Windows.Forms.Label
    Friend WithEvents slot3alabel As System.Windows.Forms.Label
    Friend WithEvents slot2blabel As System.Windows.Forms.Label
    Friend WithEvents slot2alabel As System.Windows.Forms.Label
    Friend WithEvents SetDefault As System.Windows.Forms.Button
    Friend WithEvents BasisSoft13 As System.Windows.Forms.CheckBox
    Friend WithEvents ShowVersionQuickBut As System.Windows.Forms.CheckBox
    Friend WithEvents Helpbut As System.Windows.Forms.Button

End Class
