Partial Class Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Wizard))
        Me.WizTBL = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SubtitleLbl = New System.Windows.Forms.Label()
        Me.TitleLbl = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FinishCMD = New System.Windows.Forms.Button()
        Me.CancelCMD = New System.Windows.Forms.Button()
        Me.NextCMD = New System.Windows.Forms.Button()
        Me.PreviousCMD = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PagesTC = New LanraLor.Forms.Controls.TabControl()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.WelcomePNL = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.InstallIP6Msg = New System.Windows.Forms.Label()
        Me.WelcomeLbl = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.WelcomeUninstallLbl = New System.Windows.Forms.Label()
        Me.WelcomeInstallLbl = New System.Windows.Forms.Label()
        Me.Panel20 = New System.Windows.Forms.Panel()
        Me.LanguageCB = New System.Windows.Forms.ComboBox()
        Me.SelectLanguageLbl = New System.Windows.Forms.Label()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.SwLicenseLbl = New System.Windows.Forms.Label()
        Me.AgreementCB = New System.Windows.Forms.CheckBox()
        Me.AgreementRTB = New System.Windows.Forms.RichTextBox()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PasswordTB = New System.Windows.Forms.TextBox()
        Me.UserNameTB = New System.Windows.Forms.TextBox()
        Me.DomainNameTB = New System.Windows.Forms.TextBox()
        Me.AccountIns2 = New System.Windows.Forms.Label()
        Me.AccountIns1 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.UserNameLbl = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.PasswordLbl = New System.Windows.Forms.Label()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ComputerNameLbl = New System.Windows.Forms.Label()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.VerifyAccountCmd = New System.Windows.Forms.Button()
        Me.LogonStatusLbl = New System.Windows.Forms.Label()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.TimeZoneName = New System.Windows.Forms.Label()
        Me.TimeZone2 = New System.Windows.Forms.Label()
        Me.TimeZoneLbl = New System.Windows.Forms.Label()
        Me.TimeZone1 = New System.Windows.Forms.Label()
        Me.TimeLbl = New System.Windows.Forms.Label()
        Me.TimeZoneDateAndTime = New System.Windows.Forms.Label()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.IISInstallPB = New System.Windows.Forms.ProgressBar()
        Me.IISInstallStatusLbl = New System.Windows.Forms.Label()
        Me.IISInstallLbl = New System.Windows.Forms.Label()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.DownloadProgressLbl = New System.Windows.Forms.Label()
        Me.DownloadFileNameLbl = New System.Windows.Forms.Label()
        Me.DownloadProgressTitleLbl = New System.Windows.Forms.Label()
        Me.DownloadFileNameTitleLbl = New System.Windows.Forms.Label()
        Me.InstallProgressPB = New System.Windows.Forms.ProgressBar()
        Me.InstallStepLbl = New System.Windows.Forms.Label()
        Me.TabPage19 = New System.Windows.Forms.TabPage()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.ViewLogFileLbl = New System.Windows.Forms.Label()
        Me.ViewLogCmd = New System.Windows.Forms.Button()
        Me.CompleteStatusLbl = New System.Windows.Forms.Label()
        Me.TabPage20 = New System.Windows.Forms.TabPage()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.MissingComponentsRTB = New System.Windows.Forms.RichTextBox()
        Me.TabPage21 = New System.Windows.Forms.TabPage()
        Me.InstallNet2 = New System.Windows.Forms.Label()
        Me.InstallNet1 = New System.Windows.Forms.Label()
        Me.WizTBL.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PagesTC.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.WelcomePNL.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.TabPage19.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.TabPage20.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.TabPage21.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizTBL
        '
        Me.WizTBL.AutoSize = True
        Me.WizTBL.BackColor = System.Drawing.Color.Transparent
        Me.WizTBL.BackgroundImage = My.Resources.Resources.wiz_back
        Me.WizTBL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.WizTBL.ColumnCount = 1
        Me.WizTBL.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.WizTBL.Controls.Add(Me.Panel1, 0, 0)
        Me.WizTBL.Controls.Add(Me.Panel2, 0, 2)
        Me.WizTBL.Controls.Add(Me.Panel3, 0, 1)
        Me.WizTBL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizTBL.Location = New System.Drawing.Point(0, 0)
        Me.WizTBL.Margin = New System.Windows.Forms.Padding(2)
        Me.WizTBL.Name = "WizTBL"
        Me.WizTBL.RowCount = 3
        Me.WizTBL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.WizTBL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.WizTBL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.WizTBL.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.WizTBL.Size = New System.Drawing.Size(784, 562)
        Me.WizTBL.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = My.Resources.Resources.hdrbar_back
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.SubtitleLbl)
        Me.Panel1.Controls.Add(Me.TitleLbl)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 65)
        Me.Panel1.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.startup_logo
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox1.Location = New System.Drawing.Point(488, 2)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(294, 61)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'SubtitleLbl
        '
        Me.SubtitleLbl.AutoSize = True
        Me.SubtitleLbl.BackColor = System.Drawing.Color.Transparent
        Me.SubtitleLbl.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubtitleLbl.ForeColor = System.Drawing.Color.Silver
        Me.SubtitleLbl.Location = New System.Drawing.Point(8, 36)
        Me.SubtitleLbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SubtitleLbl.Name = "SubtitleLbl"
        Me.SubtitleLbl.Size = New System.Drawing.Size(55, 16)
        Me.SubtitleLbl.TabIndex = 1
        Me.SubtitleLbl.Text = "Subtitle"
        '
        'TitleLbl
        '
        Me.TitleLbl.AutoSize = True
        Me.TitleLbl.BackColor = System.Drawing.Color.Transparent
        Me.TitleLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLbl.ForeColor = System.Drawing.Color.White
        Me.TitleLbl.Location = New System.Drawing.Point(8, 15)
        Me.TitleLbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TitleLbl.Name = "TitleLbl"
        Me.TitleLbl.Size = New System.Drawing.Size(36, 18)
        Me.TitleLbl.TabIndex = 0
        Me.TitleLbl.Text = "Title"
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.BackgroundImage = My.Resources.Resources.navbar_back
        Me.Panel2.Controls.Add(Me.FlowLayoutPanel1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 521)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(784, 41)
        Me.Panel2.TabIndex = 1
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanel1.Controls.Add(Me.FinishCMD)
        Me.FlowLayoutPanel1.Controls.Add(Me.CancelCMD)
        Me.FlowLayoutPanel1.Controls.Add(Me.NextCMD)
        Me.FlowLayoutPanel1.Controls.Add(Me.PreviousCMD)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(784, 41)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'FinishCMD
        '
        Me.FinishCMD.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FinishCMD.Location = New System.Drawing.Point(690, 2)
        Me.FinishCMD.Margin = New System.Windows.Forms.Padding(0, 2, 11, 2)
        Me.FinishCMD.Name = "FinishCMD"
        Me.FinishCMD.Size = New System.Drawing.Size(83, 36)
        Me.FinishCMD.TabIndex = 0
        Me.FinishCMD.Tag = "2"
        Me.FinishCMD.Text = "Finish"
        Me.FinishCMD.UseVisualStyleBackColor = True
        '
        'CancelCMD
        '
        Me.CancelCMD.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelCMD.Location = New System.Drawing.Point(596, 2)
        Me.CancelCMD.Margin = New System.Windows.Forms.Padding(0, 2, 11, 2)
        Me.CancelCMD.Name = "CancelCMD"
        Me.CancelCMD.Size = New System.Drawing.Size(83, 36)
        Me.CancelCMD.TabIndex = 1
        Me.CancelCMD.Tag = "1"
        Me.CancelCMD.Text = "Cancel"
        Me.CancelCMD.UseVisualStyleBackColor = True
        '
        'NextCMD
        '
        Me.NextCMD.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NextCMD.Location = New System.Drawing.Point(502, 2)
        Me.NextCMD.Margin = New System.Windows.Forms.Padding(0, 2, 11, 2)
        Me.NextCMD.Name = "NextCMD"
        Me.NextCMD.Size = New System.Drawing.Size(83, 36)
        Me.NextCMD.TabIndex = 2
        Me.NextCMD.Tag = "4"
        Me.NextCMD.Text = "Next"
        Me.NextCMD.UseVisualStyleBackColor = True
        '
        'PreviousCMD
        '
        Me.PreviousCMD.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PreviousCMD.Location = New System.Drawing.Point(408, 2)
        Me.PreviousCMD.Margin = New System.Windows.Forms.Padding(0, 2, 11, 2)
        Me.PreviousCMD.Name = "PreviousCMD"
        Me.PreviousCMD.Size = New System.Drawing.Size(83, 36)
        Me.PreviousCMD.TabIndex = 3
        Me.PreviousCMD.Tag = "8"
        Me.PreviousCMD.Text = "Back"
        Me.PreviousCMD.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.AutoSize = True
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.PagesTC)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 68)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(778, 450)
        Me.Panel3.TabIndex = 2
        '
        'PagesTC
        '
        Me.PagesTC.Controls.Add(Me.TabPage11)
        Me.PagesTC.Controls.Add(Me.TabPage12)
        Me.PagesTC.Controls.Add(Me.TabPage14)
        Me.PagesTC.Controls.Add(Me.TabPage16)
        Me.PagesTC.Controls.Add(Me.TabPage17)
        Me.PagesTC.Controls.Add(Me.TabPage18)
        Me.PagesTC.Controls.Add(Me.TabPage19)
        Me.PagesTC.Controls.Add(Me.TabPage20)
        Me.PagesTC.Controls.Add(Me.TabPage21)
        Me.PagesTC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PagesTC.HideTabs = True
        Me.PagesTC.Location = New System.Drawing.Point(0, 0)
        Me.PagesTC.Margin = New System.Windows.Forms.Padding(0)
        Me.PagesTC.Multiline = True
        Me.PagesTC.Name = "PagesTC"
        Me.PagesTC.SelectedIndex = 0
        Me.PagesTC.Size = New System.Drawing.Size(778, 450)
        Me.PagesTC.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.PagesTC.TabIndex = 2
        '
        'TabPage11
        '
        Me.TabPage11.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage11.Controls.Add(Me.WelcomePNL)
        Me.TabPage11.Location = New System.Drawing.Point(4, 23)
        Me.TabPage11.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Size = New System.Drawing.Size(770, 423)
        Me.TabPage11.TabIndex = 0
        Me.TabPage11.Text = "TabPage11"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'WelcomePNL
        '
        Me.WelcomePNL.AutoSize = True
        Me.WelcomePNL.BackgroundImage = My.Resources.Resources.wiz_back
        Me.WelcomePNL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.WelcomePNL.Controls.Add(Me.TableLayoutPanel1)
        Me.WelcomePNL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WelcomePNL.Location = New System.Drawing.Point(0, 0)
        Me.WelcomePNL.Margin = New System.Windows.Forms.Padding(0)
        Me.WelcomePNL.Name = "WelcomePNL"
        Me.WelcomePNL.Size = New System.Drawing.Size(770, 423)
        Me.WelcomePNL.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.InstallIP6Msg, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.WelcomeLbl, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel4, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel20, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(770, 423)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'InstallIP6Msg
        '
        Me.InstallIP6Msg.BackColor = System.Drawing.Color.Transparent
        Me.InstallIP6Msg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InstallIP6Msg.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstallIP6Msg.ForeColor = System.Drawing.Color.Black
        Me.InstallIP6Msg.Location = New System.Drawing.Point(20, 273)
        Me.InstallIP6Msg.Margin = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.InstallIP6Msg.Name = "InstallIP6Msg"
        Me.InstallIP6Msg.Size = New System.Drawing.Size(730, 150)
        Me.InstallIP6Msg.TabIndex = 16
        Me.InstallIP6Msg.Text = resources.GetString("InstallIP6Msg.Text")
        Me.InstallIP6Msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InstallIP6Msg.Visible = False
        '
        'WelcomeLbl
        '
        Me.WelcomeLbl.AutoSize = True
        Me.WelcomeLbl.BackColor = System.Drawing.Color.Transparent
        Me.WelcomeLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WelcomeLbl.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeLbl.ForeColor = System.Drawing.Color.Black
        Me.WelcomeLbl.Location = New System.Drawing.Point(3, 0)
        Me.WelcomeLbl.Name = "WelcomeLbl"
        Me.WelcomeLbl.Size = New System.Drawing.Size(764, 74)
        Me.WelcomeLbl.TabIndex = 13
        Me.WelcomeLbl.Text = "Welcome to LanraLor Install"
        Me.WelcomeLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.WelcomeUninstallLbl)
        Me.Panel4.Controls.Add(Me.WelcomeInstallLbl)
        Me.Panel4.Location = New System.Drawing.Point(3, 127)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(764, 143)
        Me.Panel4.TabIndex = 18
        '
        'WelcomeUninstallLbl
        '
        Me.WelcomeUninstallLbl.BackColor = System.Drawing.Color.Transparent
        Me.WelcomeUninstallLbl.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeUninstallLbl.ForeColor = System.Drawing.Color.Black
        Me.WelcomeUninstallLbl.Location = New System.Drawing.Point(2, 2)
        Me.WelcomeUninstallLbl.Name = "WelcomeUninstallLbl"
        Me.WelcomeUninstallLbl.Size = New System.Drawing.Size(772, 219)
        Me.WelcomeUninstallLbl.TabIndex = 19
        Me.WelcomeUninstallLbl.Text = "Uninstall Welcome Text"
        Me.WelcomeUninstallLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WelcomeUninstallLbl.Visible = False
        '
        'WelcomeInstallLbl
        '
        Me.WelcomeInstallLbl.BackColor = System.Drawing.Color.Transparent
        Me.WelcomeInstallLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeInstallLbl.ForeColor = System.Drawing.Color.Black
        Me.WelcomeInstallLbl.Location = New System.Drawing.Point(2, 0)
        Me.WelcomeInstallLbl.Name = "WelcomeInstallLbl"
        Me.WelcomeInstallLbl.Size = New System.Drawing.Size(772, 219)
        Me.WelcomeInstallLbl.TabIndex = 18
        Me.WelcomeInstallLbl.Text = "Install Welcome Text"
        Me.WelcomeInstallLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WelcomeInstallLbl.Visible = False
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.LanguageCB)
        Me.Panel20.Controls.Add(Me.SelectLanguageLbl)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel20.Location = New System.Drawing.Point(3, 77)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(764, 44)
        Me.Panel20.TabIndex = 19
        '
        'LanguageCB
        '
        Me.LanguageCB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LanguageCB.FormattingEnabled = True
        Me.LanguageCB.Location = New System.Drawing.Point(185, 8)
        Me.LanguageCB.Name = "LanguageCB"
        Me.LanguageCB.Size = New System.Drawing.Size(300, 26)
        Me.LanguageCB.TabIndex = 1
        '
        'SelectLanguageLbl
        '
        Me.SelectLanguageLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectLanguageLbl.Location = New System.Drawing.Point(20, 9)
        Me.SelectLanguageLbl.Name = "SelectLanguageLbl"
        Me.SelectLanguageLbl.Size = New System.Drawing.Size(159, 23)
        Me.SelectLanguageLbl.TabIndex = 0
        Me.SelectLanguageLbl.Text = "Select Language:"
        Me.SelectLanguageLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage12
        '
        Me.TabPage12.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage12.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage12.Controls.Add(Me.Panel5)
        Me.TabPage12.Location = New System.Drawing.Point(4, 23)
        Me.TabPage12.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Size = New System.Drawing.Size(770, 423)
        Me.TabPage12.TabIndex = 1
        Me.TabPage12.Text = "TabPage12"
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.AutoSize = True
        Me.Panel5.Controls.Add(Me.SwLicenseLbl)
        Me.Panel5.Controls.Add(Me.AgreementCB)
        Me.Panel5.Controls.Add(Me.AgreementRTB)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(770, 423)
        Me.Panel5.TabIndex = 1
        '
        'SwLicenseLbl
        '
        Me.SwLicenseLbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwLicenseLbl.Location = New System.Drawing.Point(30, 23)
        Me.SwLicenseLbl.Name = "SwLicenseLbl"
        Me.SwLicenseLbl.Size = New System.Drawing.Size(705, 31)
        Me.SwLicenseLbl.TabIndex = 4
        Me.SwLicenseLbl.Text = "Software License Agreement"
        '
        'AgreementCB
        '
        Me.AgreementCB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AgreementCB.BackColor = System.Drawing.Color.Transparent
        Me.AgreementCB.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AgreementCB.Location = New System.Drawing.Point(36, 377)
        Me.AgreementCB.Name = "AgreementCB"
        Me.AgreementCB.Size = New System.Drawing.Size(699, 24)
        Me.AgreementCB.TabIndex = 3
        Me.AgreementCB.Text = "Yes, I agree to the terms of the license agreement"
        Me.AgreementCB.UseVisualStyleBackColor = False
        '
        'AgreementRTB
        '
        Me.AgreementRTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.AgreementRTB.BackColor = System.Drawing.Color.White
        Me.AgreementRTB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AgreementRTB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AgreementRTB.Location = New System.Drawing.Point(36, 57)
        Me.AgreementRTB.Name = "AgreementRTB"
        Me.AgreementRTB.Size = New System.Drawing.Size(691, 304)
        Me.AgreementRTB.TabIndex = 2
        Me.AgreementRTB.Text = resources.GetString("AgreementRTB.Text")
        '
        'TabPage14
        '
        Me.TabPage14.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage14.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage14.Controls.Add(Me.Panel11)
        Me.TabPage14.Location = New System.Drawing.Point(4, 23)
        Me.TabPage14.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.Size = New System.Drawing.Size(770, 423)
        Me.TabPage14.TabIndex = 3
        Me.TabPage14.Text = "TabPage14"
        Me.TabPage14.UseVisualStyleBackColor = True
        '
        'Panel11
        '
        Me.Panel11.AutoSize = True
        Me.Panel11.Controls.Add(Me.TableLayoutPanel3)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(770, 423)
        Me.Panel11.TabIndex = 1
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PasswordTB, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.UserNameTB, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.DomainNameTB, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.AccountIns2, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.AccountIns1, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel9, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel10, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel18, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel6, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel19, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.LogonStatusLbl, 1, 6)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Padding = New System.Windows.Forms.Padding(10)
        Me.TableLayoutPanel3.RowCount = 7
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(778, 450)
        Me.TableLayoutPanel3.TabIndex = 21
        '
        'PasswordTB
        '
        Me.PasswordTB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordTB.Location = New System.Drawing.Point(392, 222)
        Me.PasswordTB.Name = "PasswordTB"
        Me.PasswordTB.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTB.Size = New System.Drawing.Size(202, 26)
        Me.PasswordTB.TabIndex = 16
        '
        'UserNameTB
        '
        Me.UserNameTB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameTB.Location = New System.Drawing.Point(392, 192)
        Me.UserNameTB.Name = "UserNameTB"
        Me.UserNameTB.Size = New System.Drawing.Size(202, 26)
        Me.UserNameTB.TabIndex = 15
        '
        'DomainNameTB
        '
        Me.DomainNameTB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainNameTB.Location = New System.Drawing.Point(392, 162)
        Me.DomainNameTB.Name = "DomainNameTB"
        Me.DomainNameTB.Size = New System.Drawing.Size(202, 26)
        Me.DomainNameTB.TabIndex = 14
        '
        'AccountIns2
        '
        Me.AccountIns2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AccountIns2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel3.SetColumnSpan(Me.AccountIns2, 2)
        Me.AccountIns2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountIns2.Location = New System.Drawing.Point(13, 89)
        Me.AccountIns2.Name = "AccountIns2"
        Me.AccountIns2.Padding = New System.Windows.Forms.Padding(10)
        Me.AccountIns2.Size = New System.Drawing.Size(752, 70)
        Me.AccountIns2.TabIndex = 20
        Me.AccountIns2.Text = "Enter the same log on account information you use when you start your computer. " & _
            " In most cases you should only have to enter your password below, and only if yo" & _
            "ur password is not blank."
        Me.AccountIns2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AccountIns1
        '
        Me.AccountIns1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AccountIns1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel3.SetColumnSpan(Me.AccountIns1, 2)
        Me.AccountIns1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountIns1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AccountIns1.Location = New System.Drawing.Point(13, 10)
        Me.AccountIns1.Name = "AccountIns1"
        Me.AccountIns1.Padding = New System.Windows.Forms.Padding(10)
        Me.AccountIns1.Size = New System.Drawing.Size(752, 79)
        Me.AccountIns1.TabIndex = 19
        Me.AccountIns1.Text = resources.GetString("AccountIns1.Text")
        Me.AccountIns1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel9
        '
        Me.Panel9.AutoSize = True
        Me.Panel9.Controls.Add(Me.UserNameLbl)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(13, 192)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(373, 24)
        Me.Panel9.TabIndex = 22
        '
        'UserNameLbl
        '
        Me.UserNameLbl.BackColor = System.Drawing.Color.Transparent
        Me.UserNameLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserNameLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameLbl.Location = New System.Drawing.Point(0, 0)
        Me.UserNameLbl.Name = "UserNameLbl"
        Me.UserNameLbl.Size = New System.Drawing.Size(373, 24)
        Me.UserNameLbl.TabIndex = 12
        Me.UserNameLbl.Text = "User Name:"
        Me.UserNameLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel10
        '
        Me.Panel10.AutoSize = True
        Me.Panel10.Controls.Add(Me.PasswordLbl)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(13, 222)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(373, 24)
        Me.Panel10.TabIndex = 23
        '
        'PasswordLbl
        '
        Me.PasswordLbl.BackColor = System.Drawing.Color.Transparent
        Me.PasswordLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PasswordLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordLbl.Location = New System.Drawing.Point(0, 0)
        Me.PasswordLbl.Name = "PasswordLbl"
        Me.PasswordLbl.Size = New System.Drawing.Size(373, 24)
        Me.PasswordLbl.TabIndex = 14
        Me.PasswordLbl.Text = "Password:"
        Me.PasswordLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel18
        '
        Me.Panel18.AutoSize = True
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel18.Location = New System.Drawing.Point(13, 252)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(373, 34)
        Me.Panel18.TabIndex = 24
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ComputerNameLbl)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(13, 162)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(373, 24)
        Me.Panel6.TabIndex = 25
        '
        'ComputerNameLbl
        '
        Me.ComputerNameLbl.BackColor = System.Drawing.Color.Transparent
        Me.ComputerNameLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComputerNameLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComputerNameLbl.Location = New System.Drawing.Point(0, 0)
        Me.ComputerNameLbl.Name = "ComputerNameLbl"
        Me.ComputerNameLbl.Size = New System.Drawing.Size(373, 24)
        Me.ComputerNameLbl.TabIndex = 12
        Me.ComputerNameLbl.Text = "Computer (Domain) Name:"
        Me.ComputerNameLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.VerifyAccountCmd)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel19.Location = New System.Drawing.Point(392, 252)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(373, 34)
        Me.Panel19.TabIndex = 26
        '
        'VerifyAccountCmd
        '
        Me.VerifyAccountCmd.AutoSize = True
        Me.VerifyAccountCmd.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VerifyAccountCmd.Location = New System.Drawing.Point(0, 3)
        Me.VerifyAccountCmd.Name = "VerifyAccountCmd"
        Me.VerifyAccountCmd.Size = New System.Drawing.Size(136, 28)
        Me.VerifyAccountCmd.TabIndex = 17
        Me.VerifyAccountCmd.Text = "Verify Logon"
        Me.VerifyAccountCmd.UseVisualStyleBackColor = True
        '
        'LogonStatusLbl
        '
        Me.LogonStatusLbl.BackColor = System.Drawing.Color.Transparent
        Me.LogonStatusLbl.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LogonStatusLbl.ForeColor = System.Drawing.Color.SteelBlue
        Me.LogonStatusLbl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LogonStatusLbl.Location = New System.Drawing.Point(392, 289)
        Me.LogonStatusLbl.Name = "LogonStatusLbl"
        Me.LogonStatusLbl.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.LogonStatusLbl.Size = New System.Drawing.Size(373, 48)
        Me.LogonStatusLbl.TabIndex = 21
        Me.LogonStatusLbl.Text = "Account is valid"
        '
        'TabPage16
        '
        Me.TabPage16.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage16.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage16.Controls.Add(Me.Panel13)
        Me.TabPage16.Location = New System.Drawing.Point(4, 23)
        Me.TabPage16.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.Size = New System.Drawing.Size(770, 423)
        Me.TabPage16.TabIndex = 5
        Me.TabPage16.Text = "TabPage16"
        Me.TabPage16.UseVisualStyleBackColor = True
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.TableLayoutPanel4)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(0, 0)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(770, 423)
        Me.Panel13.TabIndex = 1
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.TimeZoneName, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.TimeZone2, 0, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.TimeZoneLbl, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.TimeZone1, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.TimeLbl, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.TimeZoneDateAndTime, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.TableLayoutPanel4.RowCount = 6
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(770, 423)
        Me.TableLayoutPanel4.TabIndex = 13
        '
        'TimeZoneName
        '
        Me.TimeZoneName.BackColor = System.Drawing.Color.Transparent
        Me.TimeZoneName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeZoneName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeZoneName.Location = New System.Drawing.Point(23, 190)
        Me.TimeZoneName.Name = "TimeZoneName"
        Me.TimeZoneName.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TimeZoneName.Size = New System.Drawing.Size(359, 40)
        Me.TimeZoneName.TabIndex = 9
        Me.TimeZoneName.Text = "Time Zone:"
        Me.TimeZoneName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TimeZone2
        '
        Me.TimeZone2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel4.SetColumnSpan(Me.TimeZone2, 2)
        Me.TimeZone2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeZone2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeZone2.Location = New System.Drawing.Point(23, 230)
        Me.TimeZone2.Name = "TimeZone2"
        Me.TimeZone2.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TimeZone2.Size = New System.Drawing.Size(724, 100)
        Me.TimeZone2.TabIndex = 10
        Me.TimeZone2.Text = resources.GetString("TimeZone2.Text")
        '
        'TimeZoneLbl
        '
        Me.TimeZoneLbl.BackColor = System.Drawing.Color.Transparent
        Me.TimeZoneLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeZoneLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeZoneLbl.Location = New System.Drawing.Point(388, 190)
        Me.TimeZoneLbl.Name = "TimeZoneLbl"
        Me.TimeZoneLbl.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TimeZoneLbl.Size = New System.Drawing.Size(359, 40)
        Me.TimeZoneLbl.TabIndex = 12
        Me.TimeZoneLbl.Text = "Label12"
        Me.TimeZoneLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TimeZone1
        '
        Me.TimeZone1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel4.SetColumnSpan(Me.TimeZone1, 2)
        Me.TimeZone1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeZone1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TimeZone1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeZone1.Location = New System.Drawing.Point(23, 50)
        Me.TimeZone1.Name = "TimeZone1"
        Me.TimeZone1.Size = New System.Drawing.Size(724, 100)
        Me.TimeZone1.TabIndex = 7
        Me.TimeZone1.Text = "We have detected that either the time of day, your time zone, or your daylight sa" & _
            "vings time settings have not been setup correctly"
        Me.TimeZone1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TimeLbl
        '
        Me.TimeLbl.BackColor = System.Drawing.Color.Transparent
        Me.TimeLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeLbl.Location = New System.Drawing.Point(388, 150)
        Me.TimeLbl.Name = "TimeLbl"
        Me.TimeLbl.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TimeLbl.Size = New System.Drawing.Size(359, 40)
        Me.TimeLbl.TabIndex = 11
        Me.TimeLbl.Text = "Label11"
        Me.TimeLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TimeZoneDateAndTime
        '
        Me.TimeZoneDateAndTime.BackColor = System.Drawing.Color.Transparent
        Me.TimeZoneDateAndTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeZoneDateAndTime.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimeZoneDateAndTime.Location = New System.Drawing.Point(23, 150)
        Me.TimeZoneDateAndTime.Name = "TimeZoneDateAndTime"
        Me.TimeZoneDateAndTime.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TimeZoneDateAndTime.Size = New System.Drawing.Size(359, 40)
        Me.TimeZoneDateAndTime.TabIndex = 8
        Me.TimeZoneDateAndTime.Text = "Date and Time:"
        Me.TimeZoneDateAndTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage17
        '
        Me.TabPage17.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage17.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage17.Controls.Add(Me.Panel14)
        Me.TabPage17.Location = New System.Drawing.Point(4, 23)
        Me.TabPage17.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.Size = New System.Drawing.Size(770, 423)
        Me.TabPage17.TabIndex = 6
        Me.TabPage17.Text = "TabPage17"
        Me.TabPage17.UseVisualStyleBackColor = True
        '
        'Panel14
        '
        Me.Panel14.AutoSize = True
        Me.Panel14.Controls.Add(Me.IISInstallPB)
        Me.Panel14.Controls.Add(Me.IISInstallStatusLbl)
        Me.Panel14.Controls.Add(Me.IISInstallLbl)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel14.Location = New System.Drawing.Point(0, 0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(770, 423)
        Me.Panel14.TabIndex = 1
        '
        'IISInstallPB
        '
        Me.IISInstallPB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IISInstallPB.Location = New System.Drawing.Point(70, 190)
        Me.IISInstallPB.Maximum = 1000
        Me.IISInstallPB.Name = "IISInstallPB"
        Me.IISInstallPB.Size = New System.Drawing.Size(630, 23)
        Me.IISInstallPB.Step = 1
        Me.IISInstallPB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.IISInstallPB.TabIndex = 7
        Me.IISInstallPB.Visible = False
        '
        'IISInstallStatusLbl
        '
        Me.IISInstallStatusLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IISInstallStatusLbl.BackColor = System.Drawing.Color.Transparent
        Me.IISInstallStatusLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IISInstallStatusLbl.Location = New System.Drawing.Point(70, 121)
        Me.IISInstallStatusLbl.Name = "IISInstallStatusLbl"
        Me.IISInstallStatusLbl.Size = New System.Drawing.Size(630, 67)
        Me.IISInstallStatusLbl.TabIndex = 6
        Me.IISInstallStatusLbl.Text = "This operation may take several minutes to complete ..."
        Me.IISInstallStatusLbl.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'IISInstallLbl
        '
        Me.IISInstallLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IISInstallLbl.BackColor = System.Drawing.Color.Transparent
        Me.IISInstallLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IISInstallLbl.Location = New System.Drawing.Point(9, 50)
        Me.IISInstallLbl.Name = "IISInstallLbl"
        Me.IISInstallLbl.Size = New System.Drawing.Size(753, 71)
        Me.IISInstallLbl.TabIndex = 5
        Me.IISInstallLbl.Text = "Please wait while we install or modify Microsoft Internet Information Services (I" & _
            "IS)"
        Me.IISInstallLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage18
        '
        Me.TabPage18.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage18.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage18.Controls.Add(Me.Panel15)
        Me.TabPage18.Location = New System.Drawing.Point(4, 23)
        Me.TabPage18.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.Size = New System.Drawing.Size(770, 423)
        Me.TabPage18.TabIndex = 7
        Me.TabPage18.Text = "TabPage18"
        Me.TabPage18.UseVisualStyleBackColor = True
        '
        'Panel15
        '
        Me.Panel15.AutoSize = True
        Me.Panel15.Controls.Add(Me.DownloadProgressLbl)
        Me.Panel15.Controls.Add(Me.DownloadFileNameLbl)
        Me.Panel15.Controls.Add(Me.DownloadProgressTitleLbl)
        Me.Panel15.Controls.Add(Me.DownloadFileNameTitleLbl)
        Me.Panel15.Controls.Add(Me.InstallProgressPB)
        Me.Panel15.Controls.Add(Me.InstallStepLbl)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel15.Location = New System.Drawing.Point(0, 0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(770, 423)
        Me.Panel15.TabIndex = 1
        '
        'DownloadProgressLbl
        '
        Me.DownloadProgressLbl.BackColor = System.Drawing.Color.Transparent
        Me.DownloadProgressLbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadProgressLbl.Location = New System.Drawing.Point(246, 233)
        Me.DownloadProgressLbl.Name = "DownloadProgressLbl"
        Me.DownloadProgressLbl.Size = New System.Drawing.Size(462, 16)
        Me.DownloadProgressLbl.TabIndex = 14
        Me.DownloadProgressLbl.Visible = False
        '
        'DownloadFileNameLbl
        '
        Me.DownloadFileNameLbl.BackColor = System.Drawing.Color.Transparent
        Me.DownloadFileNameLbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadFileNameLbl.Location = New System.Drawing.Point(246, 216)
        Me.DownloadFileNameLbl.Name = "DownloadFileNameLbl"
        Me.DownloadFileNameLbl.Size = New System.Drawing.Size(462, 16)
        Me.DownloadFileNameLbl.TabIndex = 13
        Me.DownloadFileNameLbl.Visible = False
        '
        'DownloadProgressTitleLbl
        '
        Me.DownloadProgressTitleLbl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadProgressTitleLbl.BackColor = System.Drawing.Color.Transparent
        Me.DownloadProgressTitleLbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadProgressTitleLbl.Location = New System.Drawing.Point(57, 233)
        Me.DownloadProgressTitleLbl.Name = "DownloadProgressTitleLbl"
        Me.DownloadProgressTitleLbl.Size = New System.Drawing.Size(171, 16)
        Me.DownloadProgressTitleLbl.TabIndex = 12
        Me.DownloadProgressTitleLbl.Text = "Progress:"
        Me.DownloadProgressTitleLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DownloadProgressTitleLbl.Visible = False
        '
        'DownloadFileNameTitleLbl
        '
        Me.DownloadFileNameTitleLbl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadFileNameTitleLbl.BackColor = System.Drawing.Color.Transparent
        Me.DownloadFileNameTitleLbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DownloadFileNameTitleLbl.Location = New System.Drawing.Point(54, 216)
        Me.DownloadFileNameTitleLbl.Name = "DownloadFileNameTitleLbl"
        Me.DownloadFileNameTitleLbl.Size = New System.Drawing.Size(174, 16)
        Me.DownloadFileNameTitleLbl.TabIndex = 11
        Me.DownloadFileNameTitleLbl.Text = "Downloading:"
        Me.DownloadFileNameTitleLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DownloadFileNameTitleLbl.Visible = False
        '
        'InstallProgressPB
        '
        Me.InstallProgressPB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InstallProgressPB.Location = New System.Drawing.Point(62, 171)
        Me.InstallProgressPB.Name = "InstallProgressPB"
        Me.InstallProgressPB.Size = New System.Drawing.Size(642, 23)
        Me.InstallProgressPB.TabIndex = 10
        '
        'InstallStepLbl
        '
        Me.InstallStepLbl.BackColor = System.Drawing.Color.Transparent
        Me.InstallStepLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstallStepLbl.Location = New System.Drawing.Point(62, 127)
        Me.InstallStepLbl.Name = "InstallStepLbl"
        Me.InstallStepLbl.Size = New System.Drawing.Size(646, 40)
        Me.InstallStepLbl.TabIndex = 9
        Me.InstallStepLbl.Text = "Installation in progress...please wait"
        Me.InstallStepLbl.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TabPage19
        '
        Me.TabPage19.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage19.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage19.Controls.Add(Me.Panel16)
        Me.TabPage19.Location = New System.Drawing.Point(4, 23)
        Me.TabPage19.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage19.Name = "TabPage19"
        Me.TabPage19.Size = New System.Drawing.Size(770, 423)
        Me.TabPage19.TabIndex = 8
        Me.TabPage19.Text = "TabPage19"
        Me.TabPage19.UseVisualStyleBackColor = True
        '
        'Panel16
        '
        Me.Panel16.AutoSize = True
        Me.Panel16.Controls.Add(Me.ViewLogFileLbl)
        Me.Panel16.Controls.Add(Me.ViewLogCmd)
        Me.Panel16.Controls.Add(Me.CompleteStatusLbl)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel16.Location = New System.Drawing.Point(0, 0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(770, 423)
        Me.Panel16.TabIndex = 1
        '
        'ViewLogFileLbl
        '
        Me.ViewLogFileLbl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ViewLogFileLbl.BackColor = System.Drawing.Color.Transparent
        Me.ViewLogFileLbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ViewLogFileLbl.Location = New System.Drawing.Point(7, 186)
        Me.ViewLogFileLbl.Name = "ViewLogFileLbl"
        Me.ViewLogFileLbl.Size = New System.Drawing.Size(547, 58)
        Me.ViewLogFileLbl.TabIndex = 11
        Me.ViewLogFileLbl.Text = "View installation details"
        Me.ViewLogFileLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ViewLogCmd
        '
        Me.ViewLogCmd.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ViewLogCmd.Location = New System.Drawing.Point(568, 197)
        Me.ViewLogCmd.Name = "ViewLogCmd"
        Me.ViewLogCmd.Size = New System.Drawing.Size(104, 37)
        Me.ViewLogCmd.TabIndex = 9
        Me.ViewLogCmd.Text = "View Log"
        Me.ViewLogCmd.UseVisualStyleBackColor = True
        '
        'CompleteStatusLbl
        '
        Me.CompleteStatusLbl.BackColor = System.Drawing.Color.Transparent
        Me.CompleteStatusLbl.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompleteStatusLbl.ForeColor = System.Drawing.Color.Black
        Me.CompleteStatusLbl.Location = New System.Drawing.Point(9, 54)
        Me.CompleteStatusLbl.Name = "CompleteStatusLbl"
        Me.CompleteStatusLbl.Size = New System.Drawing.Size(760, 73)
        Me.CompleteStatusLbl.TabIndex = 8
        Me.CompleteStatusLbl.Text = "Installation Completed Successfully"
        Me.CompleteStatusLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage20
        '
        Me.TabPage20.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage20.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage20.Controls.Add(Me.Panel17)
        Me.TabPage20.Location = New System.Drawing.Point(4, 23)
        Me.TabPage20.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage20.Name = "TabPage20"
        Me.TabPage20.Size = New System.Drawing.Size(770, 423)
        Me.TabPage20.TabIndex = 9
        Me.TabPage20.Text = "TabPage20"
        Me.TabPage20.UseVisualStyleBackColor = True
        '
        'Panel17
        '
        Me.Panel17.AutoSize = True
        Me.Panel17.Controls.Add(Me.MissingComponentsRTB)
        Me.Panel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel17.Location = New System.Drawing.Point(0, 0)
        Me.Panel17.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(770, 423)
        Me.Panel17.TabIndex = 2
        '
        'MissingComponentsRTB
        '
        Me.MissingComponentsRTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MissingComponentsRTB.BackColor = System.Drawing.Color.White
        Me.MissingComponentsRTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MissingComponentsRTB.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MissingComponentsRTB.Location = New System.Drawing.Point(33, 31)
        Me.MissingComponentsRTB.Margin = New System.Windows.Forms.Padding(0)
        Me.MissingComponentsRTB.Name = "MissingComponentsRTB"
        Me.MissingComponentsRTB.Size = New System.Drawing.Size(696, 352)
        Me.MissingComponentsRTB.TabIndex = 1
        Me.MissingComponentsRTB.Text = ""
        '
        'TabPage21
        '
        Me.TabPage21.BackgroundImage = My.Resources.Resources.wiz_back
        Me.TabPage21.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage21.Controls.Add(Me.InstallNet2)
        Me.TabPage21.Controls.Add(Me.InstallNet1)
        Me.TabPage21.Location = New System.Drawing.Point(0, 0)
        Me.TabPage21.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage21.Name = "TabPage21"
        Me.TabPage21.Size = New System.Drawing.Size(778, 450)
        Me.TabPage21.TabIndex = 10
        Me.TabPage21.Text = "TabPage21"
        Me.TabPage21.UseVisualStyleBackColor = True
        '
        'InstallNet2
        '
        Me.InstallNet2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstallNet2.Location = New System.Drawing.Point(34, 137)
        Me.InstallNet2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.InstallNet2.Name = "InstallNet2"
        Me.InstallNet2.Size = New System.Drawing.Size(684, 151)
        Me.InstallNet2.TabIndex = 2
        Me.InstallNet2.Text = resources.GetString("InstallNet2.Text")
        '
        'InstallNet1
        '
        Me.InstallNet1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstallNet1.Location = New System.Drawing.Point(34, 41)
        Me.InstallNet1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.InstallNet1.Name = "InstallNet1"
        Me.InstallNet1.Size = New System.Drawing.Size(684, 72)
        Me.InstallNet1.TabIndex = 0
        Me.InstallNet1.Text = "LanraLor must install the Microsoft.Net Framework version 4."
        Me.InstallNet1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Wizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.ControlBox = False
        Me.Controls.Add(Me.WizTBL)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Wizard"
        Me.Text = "LanraLor Install v5.0"
        Me.WizTBL.ResumeLayout(False)
        Me.WizTBL.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PagesTC.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.WelcomePNL.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel20.ResumeLayout(False)
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage12.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel19.PerformLayout()
        Me.TabPage16.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TabPage17.ResumeLayout(False)
        Me.TabPage17.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.TabPage18.ResumeLayout(False)
        Me.TabPage18.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.TabPage19.ResumeLayout(False)
        Me.TabPage19.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.TabPage20.ResumeLayout(False)
        Me.TabPage20.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        Me.TabPage21.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
