Namespace FensaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btn_Connect = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btn_Raise = New System.Windows.Forms.Button()
        Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkSkipUnpark = New System.Windows.Forms.CheckBox()
        Me.txtCounterClose = New System.Windows.Forms.TextBox()
        Me.txtCounterOpen = New System.Windows.Forms.TextBox()
        Me.btnShutdown = New System.Windows.Forms.Button()
        Me.btnStartup = New System.Windows.Forms.Button()
        Me.lblPark = New System.Windows.Forms.Label()
        Me.btnPark = New System.Windows.Forms.Button()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.lblScope = New System.Windows.Forms.Label()
        Me.btnChoose = New System.Windows.Forms.Button()
        Me.chk_mount = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btn_alarm = New System.Windows.Forms.Button()
        Me.lS4 = New System.Windows.Forms.Label()
        Me.lS3 = New System.Windows.Forms.Label()
        Me.lS2 = New System.Windows.Forms.Label()
        Me.btnSet = New System.Windows.Forms.Button()
        Me.chkSafe4 = New System.Windows.Forms.CheckBox()
        Me.lS1 = New System.Windows.Forms.Label()
        Me.chkSafe3 = New System.Windows.Forms.CheckBox()
        Me.chkSafe2 = New System.Windows.Forms.CheckBox()
        Me.chkSafe1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblOpen = New System.Windows.Forms.Label()
        Me.lblClose = New System.Windows.Forms.Label()
        Me.lblState = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.lblWeather = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkShutdown = New System.Windows.Forms.CheckBox()
        Me.chkWeather = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.btnLower = New System.Windows.Forms.Button()
        Me.btnRaise = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPierdown = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPier = New System.Windows.Forms.TextBox()
        Me.chkPier = New System.Windows.Forms.CheckBox()
        Me.tmralarm = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPier = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPierDown = New System.Windows.Forms.Timer(Me.components)
        Me.lbl12v = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.chkRelay5 = New System.Windows.Forms.CheckBox()
        Me.btn12v = New System.Windows.Forms.Button()
        Me.tmrPark = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_Connect
        '
        Me.btn_Connect.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Connect.Location = New System.Drawing.Point(589, 389)
        Me.btn_Connect.Name = "btn_Connect"
        Me.btn_Connect.Size = New System.Drawing.Size(101, 23)
        Me.btn_Connect.TabIndex = 2
        Me.btn_Connect.Text = "Connect Scope"
        Me.btn_Connect.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(589, 418)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(101, 23)
        Me.btnExit.TabIndex = 3
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Black
        Me.GroupBox3.Controls.Add(Me.btn_Raise)
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(316, 152)
        Me.GroupBox3.TabIndex = 60
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Roof Control"
        '
        'btn_Raise
        '
        Me.btn_Raise.ForeColor = System.Drawing.Color.Black
        Me.btn_Raise.Location = New System.Drawing.Point(29, 24)
        Me.btn_Raise.Name = "btn_Raise"
        Me.btn_Raise.Size = New System.Drawing.Size(261, 112)
        Me.btn_Raise.TabIndex = 3
        Me.btn_Raise.Text = "Open"
        Me.btn_Raise.UseVisualStyleBackColor = True
        '
        'tmrPoll
        '
        Me.tmrPoll.Interval = 500
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Black
        Me.GroupBox1.Controls.Add(Me.chkSkipUnpark)
        Me.GroupBox1.Controls.Add(Me.txtCounterClose)
        Me.GroupBox1.Controls.Add(Me.txtCounterOpen)
        Me.GroupBox1.Controls.Add(Me.btnShutdown)
        Me.GroupBox1.Controls.Add(Me.btnStartup)
        Me.GroupBox1.Controls.Add(Me.lblPark)
        Me.GroupBox1.Controls.Add(Me.btnPark)
        Me.GroupBox1.Controls.Add(Me.btnConnect)
        Me.GroupBox1.Controls.Add(Me.lblScope)
        Me.GroupBox1.Controls.Add(Me.btnChoose)
        Me.GroupBox1.Controls.Add(Me.chk_mount)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(343, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(347, 162)
        Me.GroupBox1.TabIndex = 61
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Observatory Control"
        '
        'chkSkipUnpark
        '
        Me.chkSkipUnpark.AutoSize = True
        Me.chkSkipUnpark.Checked = My.MySettings.Default.skipunpark
        Me.chkSkipUnpark.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "skipunpark", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkSkipUnpark.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSkipUnpark.Location = New System.Drawing.Point(18, 134)
        Me.chkSkipUnpark.Name = "chkSkipUnpark"
        Me.chkSkipUnpark.Size = New System.Drawing.Size(85, 17)
        Me.chkSkipUnpark.TabIndex = 131
        Me.chkSkipUnpark.Text = "Skip Unpark"
        Me.chkSkipUnpark.UseVisualStyleBackColor = True
        '
        'txtCounterClose
        '
        Me.txtCounterClose.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "counterclose", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCounterClose.Location = New System.Drawing.Point(219, 22)
        Me.txtCounterClose.Name = "txtCounterClose"
        Me.txtCounterClose.Size = New System.Drawing.Size(55, 25)
        Me.txtCounterClose.TabIndex = 130
        Me.txtCounterClose.Text = My.MySettings.Default.counterclose
        '
        'txtCounterOpen
        '
        Me.txtCounterOpen.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "counteropen", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCounterOpen.Location = New System.Drawing.Point(158, 22)
        Me.txtCounterOpen.Name = "txtCounterOpen"
        Me.txtCounterOpen.Size = New System.Drawing.Size(55, 25)
        Me.txtCounterOpen.TabIndex = 129
        Me.txtCounterOpen.Text = My.MySettings.Default.counteropen
        '
        'btnShutdown
        '
        Me.btnShutdown.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnShutdown.ForeColor = System.Drawing.Color.Black
        Me.btnShutdown.Location = New System.Drawing.Point(167, 103)
        Me.btnShutdown.Name = "btnShutdown"
        Me.btnShutdown.Size = New System.Drawing.Size(130, 22)
        Me.btnShutdown.TabIndex = 128
        Me.btnShutdown.Text = "Shutdown Obs"
        Me.btnShutdown.UseVisualStyleBackColor = True
        '
        'btnStartup
        '
        Me.btnStartup.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnStartup.ForeColor = System.Drawing.Color.Black
        Me.btnStartup.Location = New System.Drawing.Point(18, 103)
        Me.btnStartup.Name = "btnStartup"
        Me.btnStartup.Size = New System.Drawing.Size(134, 22)
        Me.btnStartup.TabIndex = 127
        Me.btnStartup.Text = "Startup Obs"
        Me.btnStartup.UseVisualStyleBackColor = True
        '
        'lblPark
        '
        Me.lblPark.AutoSize = True
        Me.lblPark.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPark.Location = New System.Drawing.Point(164, 139)
        Me.lblPark.Name = "lblPark"
        Me.lblPark.Size = New System.Drawing.Size(66, 13)
        Me.lblPark.TabIndex = 126
        Me.lblPark.Text = "Scope State"
        '
        'btnPark
        '
        Me.btnPark.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnPark.ForeColor = System.Drawing.Color.Black
        Me.btnPark.Location = New System.Drawing.Point(167, 75)
        Me.btnPark.Name = "btnPark"
        Me.btnPark.Size = New System.Drawing.Size(130, 22)
        Me.btnPark.TabIndex = 123
        Me.btnPark.Text = "Park Scope"
        Me.btnPark.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnConnect.ForeColor = System.Drawing.Color.Black
        Me.btnConnect.Location = New System.Drawing.Point(18, 75)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(134, 22)
        Me.btnConnect.TabIndex = 122
        Me.btnConnect.Text = "Connect Scope"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'lblScope
        '
        Me.lblScope.AutoSize = True
        Me.lblScope.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "scopechoice", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblScope.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScope.Location = New System.Drawing.Point(143, 52)
        Me.lblScope.Name = "lblScope"
        Me.lblScope.Size = New System.Drawing.Size(66, 13)
        Me.lblScope.TabIndex = 121
        Me.lblScope.Text = My.MySettings.Default.scopechoice
        '
        'btnChoose
        '
        Me.btnChoose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnChoose.ForeColor = System.Drawing.Color.Black
        Me.btnChoose.Location = New System.Drawing.Point(18, 47)
        Me.btnChoose.Name = "btnChoose"
        Me.btnChoose.Size = New System.Drawing.Size(119, 22)
        Me.btnChoose.TabIndex = 105
        Me.btnChoose.Text = "Choose Mount"
        Me.btnChoose.UseVisualStyleBackColor = True
        '
        'chk_mount
        '
        Me.chk_mount.AutoSize = True
        Me.chk_mount.Checked = My.MySettings.Default.mnt_checked
        Me.chk_mount.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "mnt_control", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_mount.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "mnt_checked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_mount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chk_mount.Location = New System.Drawing.Point(18, 24)
        Me.chk_mount.Name = "chk_mount"
        Me.chk_mount.Size = New System.Drawing.Size(134, 17)
        Me.chk_mount.TabIndex = 103
        Me.chk_mount.Text = My.MySettings.Default.mnt_control
        Me.chk_mount.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Black
        Me.GroupBox2.Controls.Add(Me.btn_alarm)
        Me.GroupBox2.Controls.Add(Me.lS4)
        Me.GroupBox2.Controls.Add(Me.lS3)
        Me.GroupBox2.Controls.Add(Me.lS2)
        Me.GroupBox2.Controls.Add(Me.btnSet)
        Me.GroupBox2.Controls.Add(Me.chkSafe4)
        Me.GroupBox2.Controls.Add(Me.lS1)
        Me.GroupBox2.Controls.Add(Me.chkSafe3)
        Me.GroupBox2.Controls.Add(Me.chkSafe2)
        Me.GroupBox2.Controls.Add(Me.chkSafe1)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(343, 180)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(347, 99)
        Me.GroupBox2.TabIndex = 130
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Safety Switch/Alarm Checks"
        '
        'btn_alarm
        '
        Me.btn_alarm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_alarm.ForeColor = System.Drawing.Color.Black
        Me.btn_alarm.Location = New System.Drawing.Point(133, 70)
        Me.btn_alarm.Name = "btn_alarm"
        Me.btn_alarm.Size = New System.Drawing.Size(97, 23)
        Me.btn_alarm.TabIndex = 136
        Me.btn_alarm.Text = "Set Alarm"
        Me.btn_alarm.UseVisualStyleBackColor = True
        '
        'lS4
        '
        Me.lS4.AutoSize = True
        Me.lS4.BackColor = System.Drawing.Color.DarkRed
        Me.lS4.Location = New System.Drawing.Point(130, 45)
        Me.lS4.Name = "lS4"
        Me.lS4.Size = New System.Drawing.Size(16, 18)
        Me.lS4.TabIndex = 135
        Me.lS4.Text = "  "
        '
        'lS3
        '
        Me.lS3.AutoSize = True
        Me.lS3.BackColor = System.Drawing.Color.DarkRed
        Me.lS3.Location = New System.Drawing.Point(130, 21)
        Me.lS3.Name = "lS3"
        Me.lS3.Size = New System.Drawing.Size(16, 18)
        Me.lS3.TabIndex = 134
        Me.lS3.Text = "  "
        '
        'lS2
        '
        Me.lS2.AutoSize = True
        Me.lS2.BackColor = System.Drawing.Color.DarkRed
        Me.lS2.Location = New System.Drawing.Point(15, 46)
        Me.lS2.Name = "lS2"
        Me.lS2.Size = New System.Drawing.Size(16, 18)
        Me.lS2.TabIndex = 133
        Me.lS2.Text = "  "
        '
        'btnSet
        '
        Me.btnSet.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSet.ForeColor = System.Drawing.Color.Black
        Me.btnSet.Location = New System.Drawing.Point(10, 70)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(39, 23)
        Me.btnSet.TabIndex = 131
        Me.btnSet.Text = "Set Switches"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'chkSafe4
        '
        Me.chkSafe4.AutoSize = True
        Me.chkSafe4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSafe4.Location = New System.Drawing.Point(152, 47)
        Me.chkSafe4.Name = "chkSafe4"
        Me.chkSafe4.Size = New System.Drawing.Size(61, 17)
        Me.chkSafe4.TabIndex = 129
        Me.chkSafe4.Text = "Alarm 2"
        Me.chkSafe4.UseVisualStyleBackColor = True
        '
        'lS1
        '
        Me.lS1.AutoSize = True
        Me.lS1.BackColor = System.Drawing.Color.DarkRed
        Me.lS1.Location = New System.Drawing.Point(15, 22)
        Me.lS1.Name = "lS1"
        Me.lS1.Size = New System.Drawing.Size(16, 18)
        Me.lS1.TabIndex = 132
        Me.lS1.Text = "  "
        '
        'chkSafe3
        '
        Me.chkSafe3.AutoSize = True
        Me.chkSafe3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSafe3.Location = New System.Drawing.Point(152, 23)
        Me.chkSafe3.Name = "chkSafe3"
        Me.chkSafe3.Size = New System.Drawing.Size(61, 17)
        Me.chkSafe3.TabIndex = 128
        Me.chkSafe3.Text = "Alarm 1"
        Me.chkSafe3.UseVisualStyleBackColor = True
        '
        'chkSafe2
        '
        Me.chkSafe2.AutoSize = True
        Me.chkSafe2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSafe2.Location = New System.Drawing.Point(37, 47)
        Me.chkSafe2.Name = "chkSafe2"
        Me.chkSafe2.Size = New System.Drawing.Size(65, 17)
        Me.chkSafe2.TabIndex = 127
        Me.chkSafe2.Text = "Mount 2"
        Me.chkSafe2.UseVisualStyleBackColor = True
        '
        'chkSafe1
        '
        Me.chkSafe1.AutoSize = True
        Me.chkSafe1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSafe1.Location = New System.Drawing.Point(37, 24)
        Me.chkSafe1.Name = "chkSafe1"
        Me.chkSafe1.Size = New System.Drawing.Size(65, 17)
        Me.chkSafe1.TabIndex = 104
        Me.chkSafe1.Text = "Mount 1"
        Me.chkSafe1.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Black
        Me.GroupBox4.Controls.Add(Me.lblOpen)
        Me.GroupBox4.Controls.Add(Me.lblClose)
        Me.GroupBox4.Controls.Add(Me.lblState)
        Me.GroupBox4.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox4.Location = New System.Drawing.Point(12, 180)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(316, 99)
        Me.GroupBox4.TabIndex = 61
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Roof Position"
        '
        'lblOpen
        '
        Me.lblOpen.BackColor = System.Drawing.Color.DarkRed
        Me.lblOpen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOpen.Location = New System.Drawing.Point(270, 39)
        Me.lblOpen.Name = "lblOpen"
        Me.lblOpen.Size = New System.Drawing.Size(25, 25)
        Me.lblOpen.TabIndex = 137
        Me.lblOpen.Text = "  "
        '
        'lblClose
        '
        Me.lblClose.BackColor = System.Drawing.Color.DarkRed
        Me.lblClose.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblClose.Location = New System.Drawing.Point(14, 39)
        Me.lblClose.Name = "lblClose"
        Me.lblClose.Size = New System.Drawing.Size(25, 25)
        Me.lblClose.TabIndex = 136
        Me.lblClose.Text = "  "
        '
        'lblState
        '
        Me.lblState.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.ForeColor = System.Drawing.Color.DarkRed
        Me.lblState.Location = New System.Drawing.Point(56, 31)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(195, 40)
        Me.lblState.TabIndex = 135
        Me.lblState.Text = "State"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.Black
        Me.GroupBox5.Controls.Add(Me.lblWeather)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.chkShutdown)
        Me.GroupBox5.Controls.Add(Me.chkWeather)
        Me.GroupBox5.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox5.Location = New System.Drawing.Point(12, 357)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(402, 80)
        Me.GroupBox5.TabIndex = 149
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "ValdaniaWeather Integration"
        '
        'lblWeather
        '
        Me.lblWeather.AutoSize = True
        Me.lblWeather.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeather.Location = New System.Drawing.Point(286, 44)
        Me.lblWeather.Name = "lblWeather"
        Me.lblWeather.Size = New System.Drawing.Size(45, 24)
        Me.lblWeather.TabIndex = 140
        Me.lblWeather.Text = "N/A"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(13, 44)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(255, 24)
        Me.Label15.TabIndex = 139
        Me.Label15.Text = "Current Weather Status:"
        '
        'chkShutdown
        '
        Me.chkShutdown.AutoSize = True
        Me.chkShutdown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkShutdown.Location = New System.Drawing.Point(189, 24)
        Me.chkShutdown.Name = "chkShutdown"
        Me.chkShutdown.Size = New System.Drawing.Size(206, 17)
        Me.chkShutdown.TabIndex = 138
        Me.chkShutdown.Text = "Shutdown Observatory When Unsafe."
        Me.chkShutdown.UseVisualStyleBackColor = True
        '
        'chkWeather
        '
        Me.chkWeather.AutoSize = True
        Me.chkWeather.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkWeather.Location = New System.Drawing.Point(17, 24)
        Me.chkWeather.Name = "chkWeather"
        Me.chkWeather.Size = New System.Drawing.Size(166, 17)
        Me.chkWeather.TabIndex = 137
        Me.chkWeather.Text = "Monitor ValdaniaWeather Deluxe"
        Me.chkWeather.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.Color.Black
        Me.GroupBox6.Controls.Add(Me.btnLower)
        Me.GroupBox6.Controls.Add(Me.btnRaise)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.txtPierdown)
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Controls.Add(Me.Label2)
        Me.GroupBox6.Controls.Add(Me.Label1)
        Me.GroupBox6.Controls.Add(Me.txtPier)
        Me.GroupBox6.Controls.Add(Me.chkPier)
        Me.GroupBox6.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox6.Location = New System.Drawing.Point(12, 285)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(678, 71)
        Me.GroupBox6.TabIndex = 138
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "ValdaniaPier Integration"
        '
        'btnLower
        '
        Me.btnLower.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLower.ForeColor = System.Drawing.Color.Black
        Me.btnLower.Location = New System.Drawing.Point(489, 18)
        Me.btnLower.Name = "btnLower"
        Me.btnLower.Size = New System.Drawing.Size(97, 42)
        Me.btnLower.TabIndex = 138
        Me.btnLower.Text = "Lower"
        Me.btnLower.UseVisualStyleBackColor = True
        '
        'btnRaise
        '
        Me.btnRaise.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRaise.ForeColor = System.Drawing.Color.Black
        Me.btnRaise.Location = New System.Drawing.Point(386, 18)
        Me.btnRaise.Name = "btnRaise"
        Me.btnRaise.Size = New System.Drawing.Size(97, 42)
        Me.btnRaise.TabIndex = 137
        Me.btnRaise.Text = "Raise"
        Me.btnRaise.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(322, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 136
        Me.Label4.Text = "seconds"
        '
        'txtPierdown
        '
        Me.txtPierdown.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "pierlower", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtPierdown.Location = New System.Drawing.Point(282, 41)
        Me.txtPierdown.Name = "txtPierdown"
        Me.txtPierdown.Size = New System.Drawing.Size(34, 25)
        Me.txtPierdown.TabIndex = 135
        Me.txtPierdown.Text = My.MySettings.Default.pierlower
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(142, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(133, 13)
        Me.Label3.TabIndex = 134
        Me.Label3.Text = "On shutdown lower pier for"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(322, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 133
        Me.Label2.Text = "seconds"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(142, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 132
        Me.Label1.Text = "On Startup raise pier for"
        '
        'txtPier
        '
        Me.txtPier.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "pierstart", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtPier.Location = New System.Drawing.Point(282, 16)
        Me.txtPier.Name = "txtPier"
        Me.txtPier.Size = New System.Drawing.Size(34, 25)
        Me.txtPier.TabIndex = 131
        Me.txtPier.Text = My.MySettings.Default.pierstart
        '
        'chkPier
        '
        Me.chkPier.AutoSize = True
        Me.chkPier.Checked = My.MySettings.Default.reflect
        Me.chkPier.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "reflect", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkPier.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkPier.Location = New System.Drawing.Point(29, 24)
        Me.chkPier.Name = "chkPier"
        Me.chkPier.Size = New System.Drawing.Size(107, 17)
        Me.chkPier.TabIndex = 130
        Me.chkPier.Text = "ValdaniaPier present"
        Me.chkPier.UseVisualStyleBackColor = True
        '
        'tmralarm
        '
        Me.tmralarm.Interval = 15000
        '
        'tmrPier
        '
        Me.tmrPier.Interval = 1000
        '
        'tmrPierDown
        '
        Me.tmrPierDown.Interval = 1000
        '
        'lbl12v
        '
        Me.lbl12v.BackColor = System.Drawing.Color.DarkRed
        Me.lbl12v.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl12v.Location = New System.Drawing.Point(127, 47)
        Me.lbl12v.Name = "lbl12v"
        Me.lbl12v.Size = New System.Drawing.Size(25, 25)
        Me.lbl12v.TabIndex = 138
        Me.lbl12v.Text = "  "
        '
        'GroupBox7
        '
        Me.GroupBox7.BackColor = System.Drawing.Color.Black
        Me.GroupBox7.Controls.Add(Me.chkRelay5)
        Me.GroupBox7.Controls.Add(Me.lbl12v)
        Me.GroupBox7.Controls.Add(Me.btn12v)
        Me.GroupBox7.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox7.Location = New System.Drawing.Point(421, 356)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(162, 81)
        Me.GroupBox7.TabIndex = 139
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "12v Relay"
        '
        'chkRelay5
        '
        Me.chkRelay5.AutoSize = True
        Me.chkRelay5.Checked = My.MySettings.Default.relay5
        Me.chkRelay5.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "relay5", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkRelay5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkRelay5.Location = New System.Drawing.Point(7, 24)
        Me.chkRelay5.Name = "chkRelay5"
        Me.chkRelay5.Size = New System.Drawing.Size(145, 17)
        Me.chkRelay5.TabIndex = 137
        Me.chkRelay5.Text = "Open 12v on open/close"
        Me.chkRelay5.UseVisualStyleBackColor = True
        '
        'btn12v
        '
        Me.btn12v.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn12v.ForeColor = System.Drawing.Color.Black
        Me.btn12v.Location = New System.Drawing.Point(32, 47)
        Me.btn12v.Name = "btn12v"
        Me.btn12v.Size = New System.Drawing.Size(89, 25)
        Me.btn12v.TabIndex = 139
        Me.btn12v.Text = "Toggle 12v"
        Me.btn12v.UseVisualStyleBackColor = True
        '
        'tmrPark
        '
        Me.tmrPark.Interval = 2000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(702, 449)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btn_Connect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "FensaNix v1.43"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_Connect As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btn_Raise As System.Windows.Forms.Button
    Friend WithEvents tmrPoll As System.Windows.Forms.Timer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnChoose As System.Windows.Forms.Button
    Friend WithEvents chk_mount As System.Windows.Forms.CheckBox
    Friend WithEvents lblScope As System.Windows.Forms.Label
    Friend WithEvents btnPark As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents lblPark As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSafe4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSafe3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSafe2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSafe1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents lS4 As System.Windows.Forms.Label
    Friend WithEvents lS3 As System.Windows.Forms.Label
    Friend WithEvents lS2 As System.Windows.Forms.Label
    Friend WithEvents lS1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblOpen As System.Windows.Forms.Label
    Friend WithEvents lblClose As System.Windows.Forms.Label
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents btnShutdown As System.Windows.Forms.Button
    Friend WithEvents btnStartup As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents lblWeather As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents chkShutdown As System.Windows.Forms.CheckBox
    Friend WithEvents chkWeather As System.Windows.Forms.CheckBox
    Friend WithEvents txtCounterClose As System.Windows.Forms.TextBox
    Friend WithEvents txtCounterOpen As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPier As System.Windows.Forms.TextBox
    Friend WithEvents chkPier As System.Windows.Forms.CheckBox
    Friend WithEvents btn_alarm As System.Windows.Forms.Button
    Friend WithEvents tmralarm As System.Windows.Forms.Timer
    Friend WithEvents tmrPier As System.Windows.Forms.Timer
    Friend WithEvents tmrPierDown As System.Windows.Forms.Timer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPierdown As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl12v As System.Windows.Forms.Label
    Friend WithEvents chkRelay5 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents btn12v As System.Windows.Forms.Button
    Friend WithEvents btnLower As System.Windows.Forms.Button
    Friend WithEvents btnRaise As System.Windows.Forms.Button
    Friend WithEvents tmrPark As System.Windows.Forms.Timer
    Friend WithEvents chkSkipUnpark As System.Windows.Forms.CheckBox

End Class
End Namespace
