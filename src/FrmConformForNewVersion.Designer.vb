<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConformForNewVersion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConformForNewVersion))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.btnclose = New System.Windows.Forms.Button()
        Me.btnmin = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnAllow = New System.Windows.Forms.Button()
        Me.btnDiscard = New System.Windows.Forms.Button()
        Me.labnversion = New System.Windows.Forms.Label()
        Me.laboversion = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SourceLink = New System.Windows.Forms.LinkLabel()
        Me.txtpwd = New System.Windows.Forms.TextBox()
        Me.lblUpdateSummary = New System.Windows.Forms.Label()
        Me.TopheaderTheam1 = New PmsUpdater.TopheaderTheam()
        Me.LogoThemejk1 = New PmsUpdater.LogoThemejk()
        Me.ToolStripMenuItem0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSelfCheck = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Location = New System.Drawing.Point(90, 144)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(330, 38)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "New version is available for your software" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and is ready " & _
    "to install."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.OrangeRed
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label1.Location = New System.Drawing.Point(185, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(145, 21)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = " Software Update"
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'btnclose
        '
        Me.btnclose.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnclose.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.circlose_03_03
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
        Me.btnclose.TabIndex = 3
        Me.btnclose.UseVisualStyleBackColor = False
        '
        'btnmin
        '
        Me.btnmin.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnmin.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.form2_06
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
        Me.btnmin.TabIndex = 2
        Me.btnmin.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.pms
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox1.Location = New System.Drawing.Point(208, 185)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(96, 85)
        Me.PictureBox1.TabIndex = 41
        Me.PictureBox1.TabStop = False
        '
        'btnAllow
        '
        Me.btnAllow.BackColor = System.Drawing.Color.Transparent
        Me.btnAllow.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.install_button
        Me.btnAllow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnAllow.CausesValidation = False
        Me.btnAllow.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAllow.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAllow.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnAllow.FlatAppearance.BorderSize = 0
        Me.btnAllow.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnAllow.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnAllow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAllow.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAllow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnAllow.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnAllow.Location = New System.Drawing.Point(93, 310)
        Me.btnAllow.Name = "btnAllow"
        Me.btnAllow.Size = New System.Drawing.Size(137, 49)
        Me.btnAllow.TabIndex = 0
        Me.btnAllow.UseVisualStyleBackColor = False
        '
        'btnDiscard
        '
        Me.btnDiscard.BackColor = System.Drawing.Color.Transparent
        Me.btnDiscard.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.later_button
        Me.btnDiscard.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDiscard.CausesValidation = False
        Me.btnDiscard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDiscard.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDiscard.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnDiscard.FlatAppearance.BorderSize = 0
        Me.btnDiscard.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnDiscard.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnDiscard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDiscard.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDiscard.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnDiscard.Location = New System.Drawing.Point(283, 310)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(137, 49)
        Me.btnDiscard.TabIndex = 1
        Me.btnDiscard.UseVisualStyleBackColor = False
        '
        'labnversion
        '
        Me.labnversion.BackColor = System.Drawing.Color.Transparent
        Me.labnversion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.labnversion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labnversion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labnversion.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.labnversion.Location = New System.Drawing.Point(312, 232)
        Me.labnversion.Name = "labnversion"
        Me.labnversion.Size = New System.Drawing.Size(155, 21)
        Me.labnversion.TabIndex = 9
        Me.labnversion.Text = "Server Version: 11.50.00"
        Me.labnversion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'laboversion
        '
        Me.laboversion.BackColor = System.Drawing.Color.Transparent
        Me.laboversion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.laboversion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.laboversion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.laboversion.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.laboversion.Location = New System.Drawing.Point(39, 232)
        Me.laboversion.Name = "laboversion"
        Me.laboversion.Size = New System.Drawing.Size(155, 21)
        Me.laboversion.TabIndex = 8
        Me.laboversion.Text = "Local Version: 10.53.00"
        Me.laboversion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = Global.PmsUpdater.My.Resources.Resources.logo_header_bg
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(0, 394)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(506, 30)
        Me.Panel1.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label3.Font = New System.Drawing.Font("Arial", 11.25!)
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(506, 30)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Four steps will complete during updating."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SourceLink
        '
        Me.SourceLink.ActiveLinkColor = System.Drawing.Color.OrangeRed
        Me.SourceLink.BackColor = System.Drawing.Color.White
        Me.SourceLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SourceLink.Font = New System.Drawing.Font("Arial", 11.25!)
        Me.SourceLink.Image = Global.PmsUpdater.My.Resources.Resources.ad_scroll_forward
        Me.SourceLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SourceLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.SourceLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.SourceLink.Location = New System.Drawing.Point(375, 100)
        Me.SourceLink.Name = "SourceLink"
        Me.SourceLink.Padding = New System.Windows.Forms.Padding(15, 0, 0, 0)
        Me.SourceLink.Size = New System.Drawing.Size(131, 17)
        Me.SourceLink.TabIndex = 42
        Me.SourceLink.TabStop = True
        Me.SourceLink.Text = "Server2"
        Me.SourceLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtpwd
        '
        Me.txtpwd.Location = New System.Drawing.Point(427, 98)
        Me.txtpwd.Name = "txtpwd"
        Me.txtpwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtpwd.Size = New System.Drawing.Size(79, 20)
        Me.txtpwd.TabIndex = 43
        Me.txtpwd.UseSystemPasswordChar = True
        Me.txtpwd.Visible = False
        '
        'lblUpdateSummary
        '
        Me.lblUpdateSummary.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdateSummary.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblUpdateSummary.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateSummary.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblUpdateSummary.Location = New System.Drawing.Point(35, 276)
        Me.lblUpdateSummary.Name = "lblUpdateSummary"
        Me.lblUpdateSummary.Size = New System.Drawing.Size(436, 28)
        Me.lblUpdateSummary.TabIndex = 97
        Me.lblUpdateSummary.Text = ""
        Me.lblUpdateSummary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TopheaderTheam1
        '
        Me.TopheaderTheam1.BackColor = System.Drawing.Color.Transparent
        Me.TopheaderTheam1.BackgroundImage = CType(resources.GetObject("TopheaderTheam1.BackgroundImage"), System.Drawing.Image)
        Me.TopheaderTheam1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.TopheaderTheam1.Location = New System.Drawing.Point(0, 0)
        Me.TopheaderTheam1.Name = "TopheaderTheam1"
        Me.TopheaderTheam1.Size = New System.Drawing.Size(507, 31)
        Me.TopheaderTheam1.TabIndex = 4
        Me.TopheaderTheam1.TabStop = False
        '
        'LogoThemejk1
        '
        Me.LogoThemejk1.BackColor = System.Drawing.Color.Transparent
        Me.LogoThemejk1.BackgroundImage = CType(resources.GetObject("LogoThemejk1.BackgroundImage"), System.Drawing.Image)
        Me.LogoThemejk1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.LogoThemejk1.Location = New System.Drawing.Point(-2, 31)
        Me.LogoThemejk1.Name = "LogoThemejk1"
        Me.LogoThemejk1.Size = New System.Drawing.Size(509, 70)
        Me.LogoThemejk1.TabIndex = 5
        Me.LogoThemejk1.TabStop = False
        '
        'ToolStripMenuItem0
        '
        Me.ToolStripMenuItem0.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItemSelfCheck})
        Me.ToolStripMenuItem0.Image = Global.PmsUpdater.My.Resources.Resources.qa_icon
        Me.ToolStripMenuItem0.Name = "ToolStripMenuItem0"
        Me.ToolStripMenuItem0.Size = New System.Drawing.Size(28, 20)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripMenuItem1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ToolStripMenuItem1.Image = Global.PmsUpdater.My.Resources.Resources.icon18_wrench_allbkg
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(197, 22)
        Me.ToolStripMenuItem1.Text = "&Refresh Auto Update"
        '
        'ToolStripMenuItemSelfCheck
        '
        Me.ToolStripMenuItemSelfCheck.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripMenuItemSelfCheck.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ToolStripMenuItemSelfCheck.Image = Global.PmsUpdater.My.Resources.Resources.icon18_wrench_allbkg
        Me.ToolStripMenuItemSelfCheck.Name = "ToolStripMenuItemSelfCheck"
        Me.ToolStripMenuItemSelfCheck.Size = New System.Drawing.Size(197, 22)
        Me.ToolStripMenuItemSelfCheck.Text = "&Self Check"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.Transparent
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem0})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(-4, 99)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(36, 24)
        Me.MenuStrip1.TabIndex = 96
        Me.MenuStrip1.Text = "Menu"
        '
        'FrmConformForNewVersion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(506, 430)
        Me.Controls.Add(Me.txtpwd)
        Me.Controls.Add(Me.lblUpdateSummary)
        Me.Controls.Add(Me.SourceLink)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.laboversion)
        Me.Controls.Add(Me.labnversion)
        Me.Controls.Add(Me.btnclose)
        Me.Controls.Add(Me.btnmin)
        Me.Controls.Add(Me.TopheaderTheam1)
        Me.Controls.Add(Me.LogoThemejk1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnAllow)
        Me.Controls.Add(Me.btnDiscard)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConformForNewVersion"
        Me.Opacity = 0.98R
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "ActiveCaptionText"
        Me.Text = "Form2"
        Me.TopMost = False
        Me.TransparencyKey = System.Drawing.Color.Cyan
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAllow As System.Windows.Forms.Button
    Friend WithEvents btnDiscard As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LogoThemejk1 As PmsUpdater.LogoThemejk
    Friend WithEvents TopheaderTheam1 As PmsUpdater.TopheaderTheam
    Friend WithEvents btnmin As System.Windows.Forms.Button
    Friend WithEvents btnclose As System.Windows.Forms.Button
    Friend WithEvents labnversion As System.Windows.Forms.Label
    Friend WithEvents laboversion As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SourceLink As System.Windows.Forms.LinkLabel
    Friend WithEvents txtpwd As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateSummary As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItem0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSelfCheck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
End Class
