Partial Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUpdationStart))
        Me.pbrDownload = New System.Windows.Forms.ProgressBar()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lbinstallstatusImg = New System.Windows.Forms.Label()
        Me.lbbackupstatusImg = New System.Windows.Forms.Label()
        Me.lbdwstatusImg = New System.Windows.Forms.Label()
        Me.lbinstallingtime = New System.Windows.Forms.Label()
        Me.lbBackuptime = New System.Windows.Forms.Label()
        Me.lbdwtime = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbxStatus = New System.Windows.Forms.Label()
        Me.btnDiscard = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnclose = New System.Windows.Forms.Button()
        Me.btnmin = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lbvstatus = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lbtotalvFiles = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lbtotalFiles = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lbtotalfile = New System.Windows.Forms.Label()
        Me.lbdownloaded = New System.Windows.Forms.Label()
        Me.labdwnstatus = New System.Windows.Forms.Label()
        Me.lbremain = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lbstep = New System.Windows.Forms.Label()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.lbpercent = New System.Windows.Forms.Label()
        Me.TopheaderTheam1 = New PmsUpdater.TopheaderTheam()
        Me.LogoThemejk1 = New PmsUpdater.LogoThemejk()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'pbrDownload
        Me.pbrDownload.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pbrDownload.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.pbrDownload.ForeColor = System.Drawing.Color.LimeGreen
        Me.pbrDownload.Location = New System.Drawing.Point(34, 360)
        Me.pbrDownload.Name = "pbrDownload"
        Me.pbrDownload.Size = New System.Drawing.Size(443, 12)
        Me.pbrDownload.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbrDownload.TabIndex = 29
        'Label1
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label1.Location = New System.Drawing.Point(34, 145)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(360, 24)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Three process will  complete during updating."
        'PictureBox1
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = My.Resources.Resources.doted
        Me.PictureBox1.ImageLocation = ""
        Me.PictureBox1.Location = New System.Drawing.Point(442, 378)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 10)
        Me.PictureBox1.TabIndex = 37
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        'lbinstallstatusImg
        Me.lbinstallstatusImg.BackColor = System.Drawing.Color.White
        Me.lbinstallstatusImg.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbinstallstatusImg.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbinstallstatusImg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbinstallstatusImg.Image = My.Resources.Resources.i5
        Me.lbinstallstatusImg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lbinstallstatusImg.Location = New System.Drawing.Point(355, 10)
        Me.lbinstallstatusImg.Name = "lbinstallstatusImg"
        Me.lbinstallstatusImg.Size = New System.Drawing.Size(33, 22)
        Me.lbinstallstatusImg.TabIndex = 28
        'lbbackupstatusImg
        Me.lbbackupstatusImg.BackColor = System.Drawing.Color.White
        Me.lbbackupstatusImg.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbbackupstatusImg.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbbackupstatusImg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbbackupstatusImg.Image = My.Resources.Resources.i5
        Me.lbbackupstatusImg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lbbackupstatusImg.Location = New System.Drawing.Point(355, 10)
        Me.lbbackupstatusImg.Name = "lbbackupstatusImg"
        Me.lbbackupstatusImg.Size = New System.Drawing.Size(33, 22)
        Me.lbbackupstatusImg.TabIndex = 27
        'lbdwstatusImg
        Me.lbdwstatusImg.BackColor = System.Drawing.Color.White
        Me.lbdwstatusImg.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbdwstatusImg.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbdwstatusImg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbdwstatusImg.Image = My.Resources.Resources.i5
        Me.lbdwstatusImg.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lbdwstatusImg.Location = New System.Drawing.Point(355, 10)
        Me.lbdwstatusImg.Name = "lbdwstatusImg"
        Me.lbdwstatusImg.Size = New System.Drawing.Size(33, 22)
        Me.lbdwstatusImg.TabIndex = 26
        'lbinstallingtime
        Me.lbinstallingtime.BackColor = System.Drawing.Color.White
        Me.lbinstallingtime.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbinstallingtime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbinstallingtime.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbinstallingtime.Image = My.Resources.Resources.mainmenulastlogindatettime
        Me.lbinstallingtime.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbinstallingtime.Location = New System.Drawing.Point(229, 10)
        Me.lbinstallingtime.Name = "lbinstallingtime"
        Me.lbinstallingtime.Size = New System.Drawing.Size(76, 22)
        Me.lbinstallingtime.TabIndex = 25
        Me.lbinstallingtime.Text = "00:00:00"
        'lbBackuptime
        Me.lbBackuptime.BackColor = System.Drawing.Color.White
        Me.lbBackuptime.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbBackuptime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbBackuptime.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbBackuptime.Image = My.Resources.Resources.mainmenulastlogindatettime
        Me.lbBackuptime.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbBackuptime.Location = New System.Drawing.Point(229, 10)
        Me.lbBackuptime.Name = "lbBackuptime"
        Me.lbBackuptime.Size = New System.Drawing.Size(76, 22)
        Me.lbBackuptime.TabIndex = 24
        Me.lbBackuptime.Text = "00:00:00"
        'lbdwtime
        Me.lbdwtime.BackColor = System.Drawing.Color.White
        Me.lbdwtime.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbdwtime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbdwtime.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbdwtime.Image = My.Resources.Resources.mainmenulastlogindatettime
        Me.lbdwtime.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbdwtime.Location = New System.Drawing.Point(229, 10)
        Me.lbdwtime.Name = "lbdwtime"
        Me.lbdwtime.Size = New System.Drawing.Size(76, 22)
        Me.lbdwtime.TabIndex = 23
        Me.lbdwtime.Text = "00:00:00"
        'Label5
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Image = My.Resources.Resources.watch
        Me.Label5.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label5.Location = New System.Drawing.Point(31, 307)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(446, 30)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "          These processes will finish almost in 0 Hour 30 Minute."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label4
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Image = My.Resources.Resources.i3
        Me.Label4.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label4.Location = New System.Drawing.Point(6, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label4.Size = New System.Drawing.Size(189, 22)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "       Installing New Version."
        'Label3
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Image = My.Resources.Resources.i3
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label3.Location = New System.Drawing.Point(6, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label3.Size = New System.Drawing.Size(189, 22)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "      Backup The Current Version."
        'Label2
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.Image = My.Resources.Resources.i3
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label2.Location = New System.Drawing.Point(6, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label2.Size = New System.Drawing.Size(189, 22)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "       Downloading New Version."
        'lbxStatus
        Me.lbxStatus.BackColor = System.Drawing.Color.White
        Me.lbxStatus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbxStatus.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbxStatus.ForeColor = System.Drawing.Color.OrangeRed
        Me.lbxStatus.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lbxStatus.Location = New System.Drawing.Point(30, 120)
        Me.lbxStatus.Name = "lbxStatus"
        Me.lbxStatus.Size = New System.Drawing.Size(338, 19)
        Me.lbxStatus.TabIndex = 18
        Me.lbxStatus.Text = "Updating Will Start In Few Seconds."
        'btnDiscard
        Me.btnDiscard.BackColor = System.Drawing.Color.White
        Me.btnDiscard.BackgroundImage = My.Resources.Resources.cancel
        Me.btnDiscard.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDiscard.CausesValidation = False
        Me.btnDiscard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDiscard.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnDiscard.FlatAppearance.BorderSize = 0
        Me.btnDiscard.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnDiscard.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnDiscard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDiscard.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDiscard.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnDiscard.Location = New System.Drawing.Point(339, 404)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(138, 50)
        Me.btnDiscard.TabIndex = 2
        Me.btnDiscard.UseVisualStyleBackColor = False
        'Label6
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label6.Location = New System.Drawing.Point(34, 404)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(282, 57)
        Me.Label6.TabIndex = 38
        Me.Label6.Text = "If  you want to cancel  the current process then do not worry. It will resume you" & _
    "r last process next time."
        'Panel1
        Me.Panel1.BackgroundImage = My.Resources.Resources.update_box
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lbdwtime)
        Me.Panel1.Controls.Add(Me.lbdwstatusImg)
        Me.Panel1.Location = New System.Drawing.Point(37, 178)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 35)
        Me.Panel1.TabIndex = 48
        'Panel2
        Me.Panel2.BackgroundImage = My.Resources.Resources.update_box
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.lbbackupstatusImg)
        Me.Panel2.Controls.Add(Me.lbBackuptime)
        Me.Panel2.Location = New System.Drawing.Point(37, 220)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(440, 35)
        Me.Panel2.TabIndex = 49
        'Panel3
        Me.Panel3.BackgroundImage = My.Resources.Resources.update_box
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.lbinstallstatusImg)
        Me.Panel3.Controls.Add(Me.lbinstallingtime)
        Me.Panel3.Location = New System.Drawing.Point(37, 262)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(440, 35)
        Me.Panel3.TabIndex = 50
        'btnclose
        Me.btnclose.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnclose.BackgroundImage = My.Resources.Resources.circlose_03_03
        Me.btnclose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnclose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnclose.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.btnclose.FlatAppearance.BorderSize = 0
        Me.btnclose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnclose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnclose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnclose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnclose.Location = New System.Drawing.Point(472, 4)
        Me.btnclose.Name = "btnclose"
        Me.btnclose.Size = New System.Drawing.Size(24, 24)
        Me.btnclose.TabIndex = 1
        Me.btnclose.UseVisualStyleBackColor = False
        'btnmin
        Me.btnmin.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnmin.BackgroundImage = My.Resources.Resources.form2_06
        Me.btnmin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnmin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnmin.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.btnmin.FlatAppearance.BorderSize = 0
        Me.btnmin.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnmin.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnmin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnmin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnmin.Location = New System.Drawing.Point(440, 4)
        Me.btnmin.Name = "btnmin"
        Me.btnmin.Size = New System.Drawing.Size(24, 24)
        Me.btnmin.TabIndex = 0
        Me.btnmin.UseVisualStyleBackColor = False
        'Panel4
        Me.Panel4.Controls.Add(Me.lbvstatus)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Controls.Add(Me.PictureBox2)
        Me.Panel4.Controls.Add(Me.ProgressBar1)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.Label7)
        Me.Panel4.Location = New System.Drawing.Point(483, 100)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(24, 301)
        Me.Panel4.TabIndex = 53
        Me.Panel4.Visible = False
        'lbvstatus
        Me.lbvstatus.BackColor = System.Drawing.Color.White
        Me.lbvstatus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbvstatus.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbvstatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbvstatus.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lbvstatus.Location = New System.Drawing.Point(31, 236)
        Me.lbvstatus.Name = "lbvstatus"
        Me.lbvstatus.Size = New System.Drawing.Size(217, 24)
        Me.lbvstatus.TabIndex = 54
        Me.lbvstatus.Text = "Verifying ..."
        'Panel5
        Me.Panel5.BackgroundImage = My.Resources.Resources.update_box
        Me.Panel5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel5.Controls.Add(Me.Label9)
        Me.Panel5.Controls.Add(Me.lbtotalvFiles)
        Me.Panel5.Location = New System.Drawing.Point(35, 123)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(440, 35)
        Me.Panel5.TabIndex = 53
        'Label9
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label9.Image = My.Resources.Resources.i3
        Me.Label9.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label9.Location = New System.Drawing.Point(6, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label9.Size = New System.Drawing.Size(189, 22)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "      Total Verified files"
        'lbtotalvFiles
        Me.lbtotalvFiles.BackColor = System.Drawing.Color.White
        Me.lbtotalvFiles.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbtotalvFiles.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbtotalvFiles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbtotalvFiles.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbtotalvFiles.Location = New System.Drawing.Point(229, 10)
        Me.lbtotalvFiles.Name = "lbtotalvFiles"
        Me.lbtotalvFiles.Size = New System.Drawing.Size(120, 22)
        Me.lbtotalvFiles.TabIndex = 24
        'Panel6
        Me.Panel6.BackgroundImage = My.Resources.Resources.update_box
        Me.Panel6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Controls.Add(Me.lbtotalFiles)
        Me.Panel6.Location = New System.Drawing.Point(35, 81)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(440, 35)
        Me.Panel6.TabIndex = 52
        'Label12
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label12.Image = My.Resources.Resources.i3
        Me.Label12.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label12.Location = New System.Drawing.Point(6, 10)
        Me.Label12.Name = "Label12"
        Me.Label12.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.Label12.Size = New System.Drawing.Size(189, 22)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "       Total Files To Be Verified."
        'lbtotalFiles
        Me.lbtotalFiles.BackColor = System.Drawing.Color.White
        Me.lbtotalFiles.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbtotalFiles.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbtotalFiles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbtotalFiles.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbtotalFiles.Location = New System.Drawing.Point(229, 10)
        Me.lbtotalFiles.Name = "lbtotalFiles"
        Me.lbtotalFiles.Size = New System.Drawing.Size(120, 22)
        Me.lbtotalFiles.TabIndex = 23
        'PictureBox2
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.Image = My.Resources.Resources.doted
        Me.PictureBox2.ImageLocation = ""
        Me.PictureBox2.Location = New System.Drawing.Point(440, 281)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(35, 10)
        Me.PictureBox2.TabIndex = 51
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        'ProgressBar1
        Me.ProgressBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ProgressBar1.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.ProgressBar1.ForeColor = System.Drawing.Color.LimeGreen
        Me.ProgressBar1.Location = New System.Drawing.Point(32, 263)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(443, 12)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 50
        'Label8
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label8.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label8.Location = New System.Drawing.Point(34, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(360, 24)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "This Process Needs SomeTime."
        'Label7
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label7.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.OrangeRed
        Me.Label7.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label7.Location = New System.Drawing.Point(30, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(338, 19)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Verifying Your Software"
        'Label10
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label10.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label10.Location = New System.Drawing.Point(34, 377)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(63, 16)
        Me.Label10.TabIndex = 54
        Me.Label10.Text = "Total File : "
        'lbtotalfile
        Me.lbtotalfile.BackColor = System.Drawing.Color.White
        Me.lbtotalfile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbtotalfile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbtotalfile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbtotalfile.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbtotalfile.Location = New System.Drawing.Point(95, 377)
        Me.lbtotalfile.Name = "lbtotalfile"
        Me.lbtotalfile.Size = New System.Drawing.Size(38, 16)
        Me.lbtotalfile.TabIndex = 55
        Me.lbtotalfile.Text = "120"
        'lbdownloaded
        Me.lbdownloaded.BackColor = System.Drawing.Color.White
        Me.lbdownloaded.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbdownloaded.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbdownloaded.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbdownloaded.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbdownloaded.Location = New System.Drawing.Point(221, 377)
        Me.lbdownloaded.Name = "lbdownloaded"
        Me.lbdownloaded.Size = New System.Drawing.Size(38, 16)
        Me.lbdownloaded.TabIndex = 57
        Me.lbdownloaded.Text = "120"
        'labdwnstatus
        Me.labdwnstatus.BackColor = System.Drawing.Color.White
        Me.labdwnstatus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.labdwnstatus.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labdwnstatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labdwnstatus.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.labdwnstatus.Location = New System.Drawing.Point(139, 377)
        Me.labdwnstatus.Name = "labdwnstatus"
        Me.labdwnstatus.Size = New System.Drawing.Size(84, 16)
        Me.labdwnstatus.TabIndex = 56
        Me.labdwnstatus.Text = "Downloaded : "
        'lbremain
        Me.lbremain.BackColor = System.Drawing.Color.White
        Me.lbremain.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbremain.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbremain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbremain.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbremain.Location = New System.Drawing.Point(339, 377)
        Me.lbremain.Name = "lbremain"
        Me.lbremain.Size = New System.Drawing.Size(38, 16)
        Me.lbremain.TabIndex = 59
        Me.lbremain.Text = "120"
        'Label14
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label14.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label14.Location = New System.Drawing.Point(266, 377)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(75, 16)
        Me.Label14.TabIndex = 58
        Me.Label14.Text = "Remaining : "
        'Label11
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Gray
        Me.Label11.Location = New System.Drawing.Point(374, 107)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(103, 16)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Step"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        'lbstep
        Me.lbstep.BackColor = System.Drawing.Color.White
        Me.lbstep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbstep.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbstep.ForeColor = System.Drawing.Color.Gray
        Me.lbstep.Location = New System.Drawing.Point(374, 123)
        Me.lbstep.Name = "lbstep"
        Me.lbstep.Size = New System.Drawing.Size(103, 48)
        Me.lbstep.TabIndex = 1
        Me.lbstep.Text = "1/4"
        Me.lbstep.TextAlign = System.Drawing.ContentAlignment.TopCenter
        'ProgressBar2
        Me.ProgressBar2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ProgressBar2.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.ProgressBar2.ForeColor = System.Drawing.Color.LimeGreen
        Me.ProgressBar2.Location = New System.Drawing.Point(34, 347)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(443, 8)
        Me.ProgressBar2.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar2.TabIndex = 60
        Me.ProgressBar2.Visible = False
        'lbpercent
        Me.lbpercent.BackColor = System.Drawing.Color.White
        Me.lbpercent.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lbpercent.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbpercent.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbpercent.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbpercent.Location = New System.Drawing.Point(234, 332)
        Me.lbpercent.Name = "lbpercent"
        Me.lbpercent.Size = New System.Drawing.Size(41, 13)
        Me.lbpercent.TabIndex = 61
        Me.lbpercent.Text = "0 %"
        Me.lbpercent.Visible = False
        'TopheaderTheam1
        Me.TopheaderTheam1.BackColor = System.Drawing.Color.Transparent
        Me.TopheaderTheam1.BackgroundImage = CType(resources.GetObject("TopheaderTheam1.BackgroundImage"), System.Drawing.Image)
        Me.TopheaderTheam1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.TopheaderTheam1.Location = New System.Drawing.Point(0, 0)
        Me.TopheaderTheam1.Name = "TopheaderTheam1"
        Me.TopheaderTheam1.Size = New System.Drawing.Size(507, 31)
        Me.TopheaderTheam1.TabIndex = 47
        Me.TopheaderTheam1.TabStop = False
        'LogoThemejk1
        Me.LogoThemejk1.BackColor = System.Drawing.Color.Transparent
        Me.LogoThemejk1.BackgroundImage = CType(resources.GetObject("LogoThemejk1.BackgroundImage"), System.Drawing.Image)
        Me.LogoThemejk1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.LogoThemejk1.Location = New System.Drawing.Point(-2, 31)
        Me.LogoThemejk1.Name = "LogoThemejk1"
        Me.LogoThemejk1.Size = New System.Drawing.Size(509, 70)
        Me.LogoThemejk1.TabIndex = 46
        Me.LogoThemejk1.TabStop = False
        'FrmUpdationStart
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(506, 470)
        Me.Controls.Add(Me.lbpercent)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.lbstep)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.lbremain)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lbdownloaded)
        Me.Controls.Add(Me.labdwnstatus)
        Me.Controls.Add(Me.lbtotalfile)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.btnclose)
        Me.Controls.Add(Me.btnmin)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TopheaderTheam1)
        Me.Controls.Add(Me.LogoThemejk1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbrDownload)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lbxStatus)
        Me.Controls.Add(Me.btnDiscard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmUpdationStart"
        Me.Opacity = 0.98R
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form2"
        Me.TopMost = False
        Me.TransparencyKey = System.Drawing.SystemColors.ActiveCaptionText
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
