<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetection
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDetection))
        Me.gboxHome = New System.Windows.Forms.GroupBox
        Me.lblWebCamNameVal = New System.Windows.Forms.TextBox
        Me.pboxImageCapture = New System.Windows.Forms.PictureBox
        Me.lblStatusVal = New System.Windows.Forms.Label
        Me.lblWebCamIDVal = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblWebCamName = New System.Windows.Forms.Label
        Me.lblWebCamID = New System.Windows.Forms.Label
        Me.lblWelcome = New System.Windows.Forms.Label
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnStart = New System.Windows.Forms.Button
        Me.pboxConfiguredHomeInfo3 = New System.Windows.Forms.PictureBox
        Me.pboxConfiguredHomeInfo2 = New System.Windows.Forms.PictureBox
        Me.pboxConfiguredHomeInfo1 = New System.Windows.Forms.PictureBox
        Me.lblConfiguredHomeInfo3 = New System.Windows.Forms.Label
        Me.lblConfiguredHomeInfo2 = New System.Windows.Forms.Label
        Me.lblConfiguredHomeInfo1 = New System.Windows.Forms.Label
        Me.pboxConfiguredHome = New System.Windows.Forms.PictureBox
        Me.gboxConfiguration = New System.Windows.Forms.GroupBox
        Me.lblInfo3 = New System.Windows.Forms.Label
        Me.pboxPlaySound = New System.Windows.Forms.PictureBox
        Me.lblPlaySound = New System.Windows.Forms.Label
        Me.pboxChkLaunch = New System.Windows.Forms.PictureBox
        Me.lblLaunch = New System.Windows.Forms.Label
        Me.pboxCapture = New System.Windows.Forms.PictureBox
        Me.btnSelectCam = New System.Windows.Forms.Button
        Me.cmbCams = New System.Windows.Forms.ComboBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.pboxBullet = New System.Windows.Forms.PictureBox
        Me.lblInfo2 = New System.Windows.Forms.Label
        Me.lblInfo1 = New System.Windows.Forms.Label
        Me.pboxHome = New System.Windows.Forms.PictureBox
        Me.gboxSetup = New System.Windows.Forms.GroupBox
        Me.btnUnregistered = New System.Windows.Forms.Button
        Me.btnSubmit = New System.Windows.Forms.Button
        Me.txtAppID = New System.Windows.Forms.TextBox
        Me.txtConfirmPassword = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtCameraID = New System.Windows.Forms.TextBox
        Me.lblAppID = New System.Windows.Forms.Label
        Me.lbConfirmlPassword = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblCameraID = New System.Windows.Forms.Label
        Me.pboxSetupInfo2 = New System.Windows.Forms.PictureBox
        Me.pboxSetupInfo1 = New System.Windows.Forms.PictureBox
        Me.lblSetupInfo2 = New System.Windows.Forms.Label
        Me.lblSetupInfo1 = New System.Windows.Forms.Label
        Me.pboxSetup = New System.Windows.Forms.PictureBox
        Me.lblAssign = New System.Windows.Forms.Label
        Me.tmrCapture = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPing = New System.Windows.Forms.Timer(Me.components)
        Me.tmrProgress = New System.Windows.Forms.Timer(Me.components)
        Me.gboxHelp = New System.Windows.Forms.GroupBox
        Me.lblAboutText3 = New System.Windows.Forms.Label
        Me.linklblAboutText1 = New System.Windows.Forms.LinkLabel
        Me.lblAboutText2 = New System.Windows.Forms.Label
        Me.lblAboutText1 = New System.Windows.Forms.Label
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.linklblHelpText4 = New System.Windows.Forms.LinkLabel
        Me.linklblHelpText3 = New System.Windows.Forms.LinkLabel
        Me.linklblHelpText2 = New System.Windows.Forms.LinkLabel
        Me.linklblHelpText1 = New System.Windows.Forms.LinkLabel
        Me.lblHelpText4 = New System.Windows.Forms.Label
        Me.lblHelpText3 = New System.Windows.Forms.Label
        Me.lblHelpText2 = New System.Windows.Forms.Label
        Me.lblHelpText1 = New System.Windows.Forms.Label
        Me.nIco = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmnunIco = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuStart = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuStop = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.tmrConnect = New System.Windows.Forms.Timer(Me.components)
        Me.pboxAssign = New System.Windows.Forms.PictureBox
        Me.pboxProgress = New System.Windows.Forms.PictureBox
        Me.btnHelp = New System.Windows.Forms.Button
        Me.btnAccountSetup = New System.Windows.Forms.Button
        Me.btnConfiguration = New System.Windows.Forms.Button
        Me.btnHome = New System.Windows.Forms.Button
        Me.pbMenu = New System.Windows.Forms.PictureBox
        Me.pbTop = New System.Windows.Forms.PictureBox
        Me.pbBackground = New System.Windows.Forms.PictureBox
        Me.gboxHome.SuspendLayout()
        CType(Me.pboxImageCapture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxConfiguredHomeInfo3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxConfiguredHomeInfo2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxConfiguredHomeInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxConfiguredHome, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gboxConfiguration.SuspendLayout()
        CType(Me.pboxPlaySound, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxChkLaunch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxCapture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxBullet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxHome, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gboxSetup.SuspendLayout()
        CType(Me.pboxSetupInfo2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxSetupInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gboxHelp.SuspendLayout()
        Me.cmnunIco.SuspendLayout()
        CType(Me.pboxAssign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gboxHome
        '
        Me.gboxHome.Controls.Add(Me.lblWebCamNameVal)
        Me.gboxHome.Controls.Add(Me.pboxImageCapture)
        Me.gboxHome.Controls.Add(Me.lblStatusVal)
        Me.gboxHome.Controls.Add(Me.lblWebCamIDVal)
        Me.gboxHome.Controls.Add(Me.lblStatus)
        Me.gboxHome.Controls.Add(Me.lblWebCamName)
        Me.gboxHome.Controls.Add(Me.lblWebCamID)
        Me.gboxHome.Controls.Add(Me.lblWelcome)
        Me.gboxHome.Controls.Add(Me.btnStop)
        Me.gboxHome.Controls.Add(Me.btnStart)
        Me.gboxHome.Controls.Add(Me.pboxConfiguredHomeInfo3)
        Me.gboxHome.Controls.Add(Me.pboxConfiguredHomeInfo2)
        Me.gboxHome.Controls.Add(Me.pboxConfiguredHomeInfo1)
        Me.gboxHome.Controls.Add(Me.lblConfiguredHomeInfo3)
        Me.gboxHome.Controls.Add(Me.lblConfiguredHomeInfo2)
        Me.gboxHome.Controls.Add(Me.lblConfiguredHomeInfo1)
        Me.gboxHome.Controls.Add(Me.pboxConfiguredHome)
        resources.ApplyResources(Me.gboxHome, "gboxHome")
        Me.gboxHome.Name = "gboxHome"
        Me.gboxHome.TabStop = False
        '
        'lblWebCamNameVal
        '
        Me.lblWebCamNameVal.BackColor = System.Drawing.Color.White
        Me.lblWebCamNameVal.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.lblWebCamNameVal, "lblWebCamNameVal")
        Me.lblWebCamNameVal.Name = "lblWebCamNameVal"
        Me.lblWebCamNameVal.ReadOnly = True
        '
        'pboxImageCapture
        '
        resources.ApplyResources(Me.pboxImageCapture, "pboxImageCapture")
        Me.pboxImageCapture.Name = "pboxImageCapture"
        Me.pboxImageCapture.TabStop = False
        '
        'lblStatusVal
        '
        Me.lblStatusVal.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblStatusVal, "lblStatusVal")
        Me.lblStatusVal.Name = "lblStatusVal"
        '
        'lblWebCamIDVal
        '
        resources.ApplyResources(Me.lblWebCamIDVal, "lblWebCamIDVal")
        Me.lblWebCamIDVal.BackColor = System.Drawing.Color.White
        Me.lblWebCamIDVal.Name = "lblWebCamIDVal"
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.BackColor = System.Drawing.Color.White
        Me.lblStatus.Name = "lblStatus"
        '
        'lblWebCamName
        '
        resources.ApplyResources(Me.lblWebCamName, "lblWebCamName")
        Me.lblWebCamName.BackColor = System.Drawing.Color.White
        Me.lblWebCamName.Name = "lblWebCamName"
        '
        'lblWebCamID
        '
        resources.ApplyResources(Me.lblWebCamID, "lblWebCamID")
        Me.lblWebCamID.BackColor = System.Drawing.Color.White
        Me.lblWebCamID.Name = "lblWebCamID"
        '
        'lblWelcome
        '
        resources.ApplyResources(Me.lblWelcome, "lblWelcome")
        Me.lblWelcome.BackColor = System.Drawing.Color.White
        Me.lblWelcome.Name = "lblWelcome"
        '
        'btnStop
        '
        resources.ApplyResources(Me.btnStop, "btnStop")
        Me.btnStop.Name = "btnStop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        resources.ApplyResources(Me.btnStart, "btnStart")
        Me.btnStart.Name = "btnStart"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'pboxConfiguredHomeInfo3
        '
        resources.ApplyResources(Me.pboxConfiguredHomeInfo3, "pboxConfiguredHomeInfo3")
        Me.pboxConfiguredHomeInfo3.Name = "pboxConfiguredHomeInfo3"
        Me.pboxConfiguredHomeInfo3.TabStop = False
        '
        'pboxConfiguredHomeInfo2
        '
        resources.ApplyResources(Me.pboxConfiguredHomeInfo2, "pboxConfiguredHomeInfo2")
        Me.pboxConfiguredHomeInfo2.Name = "pboxConfiguredHomeInfo2"
        Me.pboxConfiguredHomeInfo2.TabStop = False
        '
        'pboxConfiguredHomeInfo1
        '
        resources.ApplyResources(Me.pboxConfiguredHomeInfo1, "pboxConfiguredHomeInfo1")
        Me.pboxConfiguredHomeInfo1.Name = "pboxConfiguredHomeInfo1"
        Me.pboxConfiguredHomeInfo1.TabStop = False
        '
        'lblConfiguredHomeInfo3
        '
        Me.lblConfiguredHomeInfo3.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblConfiguredHomeInfo3, "lblConfiguredHomeInfo3")
        Me.lblConfiguredHomeInfo3.Name = "lblConfiguredHomeInfo3"
        '
        'lblConfiguredHomeInfo2
        '
        Me.lblConfiguredHomeInfo2.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblConfiguredHomeInfo2, "lblConfiguredHomeInfo2")
        Me.lblConfiguredHomeInfo2.Name = "lblConfiguredHomeInfo2"
        '
        'lblConfiguredHomeInfo1
        '
        Me.lblConfiguredHomeInfo1.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblConfiguredHomeInfo1, "lblConfiguredHomeInfo1")
        Me.lblConfiguredHomeInfo1.Name = "lblConfiguredHomeInfo1"
        '
        'pboxConfiguredHome
        '
        resources.ApplyResources(Me.pboxConfiguredHome, "pboxConfiguredHome")
        Me.pboxConfiguredHome.Name = "pboxConfiguredHome"
        Me.pboxConfiguredHome.TabStop = False
        '
        'gboxConfiguration
        '
        Me.gboxConfiguration.BackColor = System.Drawing.Color.White
        Me.gboxConfiguration.Controls.Add(Me.lblInfo3)
        Me.gboxConfiguration.Controls.Add(Me.pboxPlaySound)
        Me.gboxConfiguration.Controls.Add(Me.lblPlaySound)
        Me.gboxConfiguration.Controls.Add(Me.pboxChkLaunch)
        Me.gboxConfiguration.Controls.Add(Me.lblLaunch)
        Me.gboxConfiguration.Controls.Add(Me.pboxCapture)
        Me.gboxConfiguration.Controls.Add(Me.btnSelectCam)
        Me.gboxConfiguration.Controls.Add(Me.cmbCams)
        Me.gboxConfiguration.Controls.Add(Me.PictureBox2)
        Me.gboxConfiguration.Controls.Add(Me.PictureBox1)
        Me.gboxConfiguration.Controls.Add(Me.pboxBullet)
        Me.gboxConfiguration.Controls.Add(Me.lblInfo2)
        Me.gboxConfiguration.Controls.Add(Me.lblInfo1)
        Me.gboxConfiguration.Controls.Add(Me.pboxHome)
        resources.ApplyResources(Me.gboxConfiguration, "gboxConfiguration")
        Me.gboxConfiguration.Name = "gboxConfiguration"
        Me.gboxConfiguration.TabStop = False
        '
        'lblInfo3
        '
        Me.lblInfo3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblInfo3, "lblInfo3")
        Me.lblInfo3.Name = "lblInfo3"
        '
        'pboxPlaySound
        '
        resources.ApplyResources(Me.pboxPlaySound, "pboxPlaySound")
        Me.pboxPlaySound.Name = "pboxPlaySound"
        Me.pboxPlaySound.TabStop = False
        '
        'lblPlaySound
        '
        Me.lblPlaySound.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblPlaySound, "lblPlaySound")
        Me.lblPlaySound.Name = "lblPlaySound"
        '
        'pboxChkLaunch
        '
        resources.ApplyResources(Me.pboxChkLaunch, "pboxChkLaunch")
        Me.pboxChkLaunch.Name = "pboxChkLaunch"
        Me.pboxChkLaunch.TabStop = False
        '
        'lblLaunch
        '
        Me.lblLaunch.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblLaunch, "lblLaunch")
        Me.lblLaunch.Name = "lblLaunch"
        '
        'pboxCapture
        '
        resources.ApplyResources(Me.pboxCapture, "pboxCapture")
        Me.pboxCapture.Name = "pboxCapture"
        Me.pboxCapture.TabStop = False
        '
        'btnSelectCam
        '
        resources.ApplyResources(Me.btnSelectCam, "btnSelectCam")
        Me.btnSelectCam.Name = "btnSelectCam"
        Me.btnSelectCam.UseVisualStyleBackColor = True
        '
        'cmbCams
        '
        Me.cmbCams.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCams.FormattingEnabled = True
        resources.ApplyResources(Me.cmbCams, "cmbCams")
        Me.cmbCams.Name = "cmbCams"
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'pboxBullet
        '
        resources.ApplyResources(Me.pboxBullet, "pboxBullet")
        Me.pboxBullet.Name = "pboxBullet"
        Me.pboxBullet.TabStop = False
        '
        'lblInfo2
        '
        Me.lblInfo2.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblInfo2, "lblInfo2")
        Me.lblInfo2.Name = "lblInfo2"
        '
        'lblInfo1
        '
        Me.lblInfo1.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblInfo1, "lblInfo1")
        Me.lblInfo1.Name = "lblInfo1"
        '
        'pboxHome
        '
        resources.ApplyResources(Me.pboxHome, "pboxHome")
        Me.pboxHome.Name = "pboxHome"
        Me.pboxHome.TabStop = False
        '
        'gboxSetup
        '
        Me.gboxSetup.BackColor = System.Drawing.Color.White
        Me.gboxSetup.Controls.Add(Me.btnUnregistered)
        Me.gboxSetup.Controls.Add(Me.btnSubmit)
        Me.gboxSetup.Controls.Add(Me.txtAppID)
        Me.gboxSetup.Controls.Add(Me.txtConfirmPassword)
        Me.gboxSetup.Controls.Add(Me.txtPassword)
        Me.gboxSetup.Controls.Add(Me.txtCameraID)
        Me.gboxSetup.Controls.Add(Me.lblAppID)
        Me.gboxSetup.Controls.Add(Me.lbConfirmlPassword)
        Me.gboxSetup.Controls.Add(Me.lblPassword)
        Me.gboxSetup.Controls.Add(Me.lblCameraID)
        Me.gboxSetup.Controls.Add(Me.pboxSetupInfo2)
        Me.gboxSetup.Controls.Add(Me.pboxSetupInfo1)
        Me.gboxSetup.Controls.Add(Me.lblSetupInfo2)
        Me.gboxSetup.Controls.Add(Me.lblSetupInfo1)
        Me.gboxSetup.Controls.Add(Me.pboxSetup)
        resources.ApplyResources(Me.gboxSetup, "gboxSetup")
        Me.gboxSetup.Name = "gboxSetup"
        Me.gboxSetup.TabStop = False
        '
        'btnUnregistered
        '
        resources.ApplyResources(Me.btnUnregistered, "btnUnregistered")
        Me.btnUnregistered.Name = "btnUnregistered"
        Me.btnUnregistered.UseVisualStyleBackColor = True
        '
        'btnSubmit
        '
        resources.ApplyResources(Me.btnSubmit, "btnSubmit")
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.UseVisualStyleBackColor = True
        '
        'txtAppID
        '
        resources.ApplyResources(Me.txtAppID, "txtAppID")
        Me.txtAppID.Name = "txtAppID"
        Me.txtAppID.ReadOnly = True
        Me.txtAppID.Visible = False
        '
        'txtConfirmPassword
        '
        resources.ApplyResources(Me.txtConfirmPassword, "txtConfirmPassword")
        Me.txtConfirmPassword.Name = "txtConfirmPassword"
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'txtCameraID
        '
        resources.ApplyResources(Me.txtCameraID, "txtCameraID")
        Me.txtCameraID.Name = "txtCameraID"
        '
        'lblAppID
        '
        resources.ApplyResources(Me.lblAppID, "lblAppID")
        Me.lblAppID.BackColor = System.Drawing.Color.White
        Me.lblAppID.Name = "lblAppID"
        '
        'lbConfirmlPassword
        '
        resources.ApplyResources(Me.lbConfirmlPassword, "lbConfirmlPassword")
        Me.lbConfirmlPassword.BackColor = System.Drawing.Color.White
        Me.lbConfirmlPassword.Name = "lbConfirmlPassword"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.BackColor = System.Drawing.Color.White
        Me.lblPassword.Name = "lblPassword"
        '
        'lblCameraID
        '
        resources.ApplyResources(Me.lblCameraID, "lblCameraID")
        Me.lblCameraID.BackColor = System.Drawing.Color.White
        Me.lblCameraID.Name = "lblCameraID"
        '
        'pboxSetupInfo2
        '
        resources.ApplyResources(Me.pboxSetupInfo2, "pboxSetupInfo2")
        Me.pboxSetupInfo2.Name = "pboxSetupInfo2"
        Me.pboxSetupInfo2.TabStop = False
        '
        'pboxSetupInfo1
        '
        resources.ApplyResources(Me.pboxSetupInfo1, "pboxSetupInfo1")
        Me.pboxSetupInfo1.Name = "pboxSetupInfo1"
        Me.pboxSetupInfo1.TabStop = False
        '
        'lblSetupInfo2
        '
        Me.lblSetupInfo2.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblSetupInfo2, "lblSetupInfo2")
        Me.lblSetupInfo2.Name = "lblSetupInfo2"
        '
        'lblSetupInfo1
        '
        Me.lblSetupInfo1.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblSetupInfo1, "lblSetupInfo1")
        Me.lblSetupInfo1.Name = "lblSetupInfo1"
        '
        'pboxSetup
        '
        resources.ApplyResources(Me.pboxSetup, "pboxSetup")
        Me.pboxSetup.Name = "pboxSetup"
        Me.pboxSetup.TabStop = False
        '
        'lblAssign
        '
        resources.ApplyResources(Me.lblAssign, "lblAssign")
        Me.lblAssign.BackColor = System.Drawing.Color.White
        Me.lblAssign.Name = "lblAssign"
        '
        'tmrCapture
        '
        '
        'tmrPing
        '
        Me.tmrPing.Interval = 1000
        '
        'tmrProgress
        '
        '
        'gboxHelp
        '
        Me.gboxHelp.BackColor = System.Drawing.Color.White
        Me.gboxHelp.Controls.Add(Me.lblAboutText3)
        Me.gboxHelp.Controls.Add(Me.linklblAboutText1)
        Me.gboxHelp.Controls.Add(Me.lblAboutText2)
        Me.gboxHelp.Controls.Add(Me.lblAboutText1)
        Me.gboxHelp.Controls.Add(Me.lblInstructions)
        Me.gboxHelp.Controls.Add(Me.linklblHelpText4)
        Me.gboxHelp.Controls.Add(Me.linklblHelpText3)
        Me.gboxHelp.Controls.Add(Me.linklblHelpText2)
        Me.gboxHelp.Controls.Add(Me.linklblHelpText1)
        Me.gboxHelp.Controls.Add(Me.lblHelpText4)
        Me.gboxHelp.Controls.Add(Me.lblHelpText3)
        Me.gboxHelp.Controls.Add(Me.lblHelpText2)
        Me.gboxHelp.Controls.Add(Me.lblHelpText1)
        resources.ApplyResources(Me.gboxHelp, "gboxHelp")
        Me.gboxHelp.Name = "gboxHelp"
        Me.gboxHelp.TabStop = False
        '
        'lblAboutText3
        '
        resources.ApplyResources(Me.lblAboutText3, "lblAboutText3")
        Me.lblAboutText3.Name = "lblAboutText3"
        '
        'linklblAboutText1
        '
        resources.ApplyResources(Me.linklblAboutText1, "linklblAboutText1")
        Me.linklblAboutText1.Name = "linklblAboutText1"
        Me.linklblAboutText1.TabStop = True
        '
        'lblAboutText2
        '
        resources.ApplyResources(Me.lblAboutText2, "lblAboutText2")
        Me.lblAboutText2.Name = "lblAboutText2"
        '
        'lblAboutText1
        '
        resources.ApplyResources(Me.lblAboutText1, "lblAboutText1")
        Me.lblAboutText1.Name = "lblAboutText1"
        '
        'lblInstructions
        '
        resources.ApplyResources(Me.lblInstructions, "lblInstructions")
        Me.lblInstructions.Name = "lblInstructions"
        '
        'linklblHelpText4
        '
        resources.ApplyResources(Me.linklblHelpText4, "linklblHelpText4")
        Me.linklblHelpText4.Name = "linklblHelpText4"
        Me.linklblHelpText4.TabStop = True
        '
        'linklblHelpText3
        '
        resources.ApplyResources(Me.linklblHelpText3, "linklblHelpText3")
        Me.linklblHelpText3.Name = "linklblHelpText3"
        Me.linklblHelpText3.TabStop = True
        '
        'linklblHelpText2
        '
        resources.ApplyResources(Me.linklblHelpText2, "linklblHelpText2")
        Me.linklblHelpText2.Name = "linklblHelpText2"
        Me.linklblHelpText2.TabStop = True
        '
        'linklblHelpText1
        '
        resources.ApplyResources(Me.linklblHelpText1, "linklblHelpText1")
        Me.linklblHelpText1.Name = "linklblHelpText1"
        Me.linklblHelpText1.TabStop = True
        '
        'lblHelpText4
        '
        resources.ApplyResources(Me.lblHelpText4, "lblHelpText4")
        Me.lblHelpText4.Name = "lblHelpText4"
        '
        'lblHelpText3
        '
        resources.ApplyResources(Me.lblHelpText3, "lblHelpText3")
        Me.lblHelpText3.Name = "lblHelpText3"
        '
        'lblHelpText2
        '
        resources.ApplyResources(Me.lblHelpText2, "lblHelpText2")
        Me.lblHelpText2.Name = "lblHelpText2"
        '
        'lblHelpText1
        '
        resources.ApplyResources(Me.lblHelpText1, "lblHelpText1")
        Me.lblHelpText1.Name = "lblHelpText1"
        '
        'nIco
        '
        Me.nIco.ContextMenuStrip = Me.cmnunIco
        resources.ApplyResources(Me.nIco, "nIco")
        '
        'cmnunIco
        '
        Me.cmnunIco.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.ToolStripSeparator1, Me.mnuStart, Me.mnuStop, Me.ToolStripSeparator2, Me.mnuHelp, Me.ToolStripSeparator3, Me.mnuExit})
        Me.cmnunIco.Name = "cmnunIco"
        resources.ApplyResources(Me.cmnunIco, "cmnunIco")
        '
        'mnuOpen
        '
        resources.ApplyResources(Me.mnuOpen, "mnuOpen")
        Me.mnuOpen.Name = "mnuOpen"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'mnuStart
        '
        Me.mnuStart.Name = "mnuStart"
        resources.ApplyResources(Me.mnuStart, "mnuStart")
        '
        'mnuStop
        '
        Me.mnuStop.Name = "mnuStop"
        resources.ApplyResources(Me.mnuStop, "mnuStop")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'tmrConnect
        '
        Me.tmrConnect.Interval = 2000
        '
        'pboxAssign
        '
        resources.ApplyResources(Me.pboxAssign, "pboxAssign")
        Me.pboxAssign.Name = "pboxAssign"
        Me.pboxAssign.TabStop = False
        '
        'pboxProgress
        '
        resources.ApplyResources(Me.pboxProgress, "pboxProgress")
        Me.pboxProgress.Name = "pboxProgress"
        Me.pboxProgress.TabStop = False
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnAccountSetup
        '
        resources.ApplyResources(Me.btnAccountSetup, "btnAccountSetup")
        Me.btnAccountSetup.Name = "btnAccountSetup"
        Me.btnAccountSetup.UseVisualStyleBackColor = True
        '
        'btnConfiguration
        '
        resources.ApplyResources(Me.btnConfiguration, "btnConfiguration")
        Me.btnConfiguration.Name = "btnConfiguration"
        Me.btnConfiguration.UseVisualStyleBackColor = True
        '
        'btnHome
        '
        resources.ApplyResources(Me.btnHome, "btnHome")
        Me.btnHome.Name = "btnHome"
        Me.btnHome.UseVisualStyleBackColor = True
        '
        'pbMenu
        '
        resources.ApplyResources(Me.pbMenu, "pbMenu")
        Me.pbMenu.Name = "pbMenu"
        Me.pbMenu.TabStop = False
        '
        'pbTop
        '
        resources.ApplyResources(Me.pbTop, "pbTop")
        Me.pbTop.Name = "pbTop"
        Me.pbTop.TabStop = False
        '
        'pbBackground
        '
        resources.ApplyResources(Me.pbBackground, "pbBackground")
        Me.pbBackground.Name = "pbBackground"
        Me.pbBackground.TabStop = False
        '
        'frmDetection
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pboxAssign)
        Me.Controls.Add(Me.lblAssign)
        Me.Controls.Add(Me.gboxHelp)
        Me.Controls.Add(Me.gboxHome)
        Me.Controls.Add(Me.gboxConfiguration)
        Me.Controls.Add(Me.pboxProgress)
        Me.Controls.Add(Me.gboxSetup)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnAccountSetup)
        Me.Controls.Add(Me.btnConfiguration)
        Me.Controls.Add(Me.btnHome)
        Me.Controls.Add(Me.pbMenu)
        Me.Controls.Add(Me.pbTop)
        Me.Controls.Add(Me.pbBackground)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmDetection"
        Me.gboxHome.ResumeLayout(False)
        Me.gboxHome.PerformLayout()
        CType(Me.pboxImageCapture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxConfiguredHomeInfo3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxConfiguredHomeInfo2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxConfiguredHomeInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxConfiguredHome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gboxConfiguration.ResumeLayout(False)
        CType(Me.pboxPlaySound, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxChkLaunch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxCapture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxBullet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxHome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gboxSetup.ResumeLayout(False)
        Me.gboxSetup.PerformLayout()
        CType(Me.pboxSetupInfo2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxSetupInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxSetup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gboxHelp.ResumeLayout(False)
        Me.gboxHelp.PerformLayout()
        Me.cmnunIco.ResumeLayout(False)
        CType(Me.pboxAssign, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxProgress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbBackground, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbBackground As System.Windows.Forms.PictureBox
    Friend WithEvents pbTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbMenu As System.Windows.Forms.PictureBox
    Friend WithEvents btnHome As System.Windows.Forms.Button
    Friend WithEvents btnConfiguration As System.Windows.Forms.Button
    Friend WithEvents btnAccountSetup As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents pboxProgress As System.Windows.Forms.PictureBox
    Friend WithEvents gboxHome As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatusVal As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblWebCamName As System.Windows.Forms.Label
    Friend WithEvents lblWebCamID As System.Windows.Forms.Label
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents pboxConfiguredHomeInfo3 As System.Windows.Forms.PictureBox
    Friend WithEvents pboxConfiguredHomeInfo2 As System.Windows.Forms.PictureBox
    Friend WithEvents pboxConfiguredHomeInfo1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblConfiguredHomeInfo3 As System.Windows.Forms.Label
    Friend WithEvents lblConfiguredHomeInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblConfiguredHomeInfo1 As System.Windows.Forms.Label
    Friend WithEvents pboxConfiguredHome As System.Windows.Forms.PictureBox
    Friend WithEvents gboxConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents pboxPlaySound As System.Windows.Forms.PictureBox
    Friend WithEvents lblPlaySound As System.Windows.Forms.Label
    Friend WithEvents pboxChkLaunch As System.Windows.Forms.PictureBox
    Friend WithEvents lblLaunch As System.Windows.Forms.Label
    Friend WithEvents pboxCapture As System.Windows.Forms.PictureBox
    Friend WithEvents btnSelectCam As System.Windows.Forms.Button
    Friend WithEvents cmbCams As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pboxBullet As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo3 As System.Windows.Forms.Label
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    Friend WithEvents pboxHome As System.Windows.Forms.PictureBox
    Friend WithEvents gboxSetup As System.Windows.Forms.GroupBox
    Friend WithEvents lblAssign As System.Windows.Forms.Label
    Friend WithEvents btnSubmit As System.Windows.Forms.Button
    Friend WithEvents txtAppID As System.Windows.Forms.TextBox
    Friend WithEvents txtConfirmPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtCameraID As System.Windows.Forms.TextBox
    Friend WithEvents lblAppID As System.Windows.Forms.Label
    Friend WithEvents lbConfirmlPassword As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblCameraID As System.Windows.Forms.Label
    Friend WithEvents pboxSetupInfo2 As System.Windows.Forms.PictureBox
    Friend WithEvents pboxSetupInfo1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSetupInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblSetupInfo1 As System.Windows.Forms.Label
    Friend WithEvents pboxSetup As System.Windows.Forms.PictureBox
    Friend WithEvents pboxImageCapture As System.Windows.Forms.PictureBox
    Friend WithEvents tmrCapture As System.Windows.Forms.Timer
    Friend WithEvents tmrPing As System.Windows.Forms.Timer
    Friend WithEvents tmrProgress As System.Windows.Forms.Timer
    Friend WithEvents gboxHelp As System.Windows.Forms.GroupBox
    Friend WithEvents lblHelpText1 As System.Windows.Forms.Label
    Friend WithEvents pboxAssign As System.Windows.Forms.PictureBox
    Friend WithEvents lblWebCamNameVal As System.Windows.Forms.TextBox
    Friend WithEvents lblWebCamIDVal As System.Windows.Forms.Label
    Friend WithEvents nIco As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmnunIco As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnUnregistered As System.Windows.Forms.Button
    Friend WithEvents linklblHelpText4 As System.Windows.Forms.LinkLabel
    Friend WithEvents linklblHelpText3 As System.Windows.Forms.LinkLabel
    Friend WithEvents linklblHelpText2 As System.Windows.Forms.LinkLabel
    Friend WithEvents linklblHelpText1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblHelpText4 As System.Windows.Forms.Label
    Friend WithEvents lblHelpText3 As System.Windows.Forms.Label
    Friend WithEvents lblHelpText2 As System.Windows.Forms.Label
    Friend WithEvents lblAboutText1 As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblAboutText2 As System.Windows.Forms.Label
    Friend WithEvents linklblAboutText1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAboutText3 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrConnect As System.Windows.Forms.Timer

End Class
