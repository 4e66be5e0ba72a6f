Partial Class frmMain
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

    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents lblLocation1 As System.Windows.Forms.Label
    Friend WithEvents lblLocation2 As System.Windows.Forms.Label
    Friend WithEvents grpFolders As System.Windows.Forms.GroupBox
    Friend WithEvents grpSynchronization As System.Windows.Forms.GroupBox
    Friend WithEvents chkConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteFromDir1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteFromDir2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCopyToDir1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCopyToDir2 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdExcludeTypes As System.Windows.Forms.Button
    Friend WithEvents cmdExcludeFolders As System.Windows.Forms.Button
    Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
    Friend WithEvents grpExclusions As System.Windows.Forms.GroupBox
    Friend WithEvents txtLocation1 As TextBoxWithButton
    Friend WithEvents mnuFileResetLibraries As System.Windows.Forms.MenuItem
    Friend WithEvents pnlToolbar As System.Windows.Forms.Panel
    Friend WithEvents mnuFileSep4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileViewLog As System.Windows.Forms.MenuItem
    Private WithEvents mnuRecent4 As MyMenuItem
    Private WithEvents mnuRecent3 As MyMenuItem
    Private WithEvents mnuRecent2 As MyMenuItem
    Friend WithEvents txtLocation2 As TextBoxWithButton
    Private WithEvents mnuRecent1 As MyMenuItem
    Friend WithEvents mnuFileSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpenLastOption As System.Windows.Forms.MenuItem
    Friend WithEvents lblInit As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpTopics As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents tmnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents tmnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents chkDetectFolderChanges As System.Windows.Forms.CheckBox
    Friend WithEvents chkDetectFolderDeletions As System.Windows.Forms.CheckBox
    Friend WithEvents lnkDetectFolderChangesInfo As System.Windows.Forms.LinkLabel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.lblLocation1 = New System.Windows.Forms.Label
        Me.lblLocation2 = New System.Windows.Forms.Label
        Me.grpFolders = New System.Windows.Forms.GroupBox
        Me.txtLocation2 = New FlashSync.TextBoxWithButton
        Me.txtLocation1 = New FlashSync.TextBoxWithButton
        Me.grpSynchronization = New System.Windows.Forms.GroupBox
        Me.chkDetectFolderDeletions = New System.Windows.Forms.CheckBox
        Me.chkConfirm = New System.Windows.Forms.CheckBox
        Me.chkDeleteFromDir1 = New System.Windows.Forms.CheckBox
        Me.chkDeleteFromDir2 = New System.Windows.Forms.CheckBox
        Me.chkCopyToDir1 = New System.Windows.Forms.CheckBox
        Me.chkCopyToDir2 = New System.Windows.Forms.CheckBox
        Me.chkDetectFolderChanges = New System.Windows.Forms.CheckBox
        Me.cmdExcludeTypes = New System.Windows.Forms.Button
        Me.cmdExcludeFolders = New System.Windows.Forms.Button
        Me.StatusBar = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.cmdStart = New System.Windows.Forms.Button
        Me.grpExclusions = New System.Windows.Forms.GroupBox
        Me.lnkDetectFolderChangesInfo = New System.Windows.Forms.LinkLabel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.tmnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileNew = New System.Windows.Forms.MenuItem
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem
        Me.mnuFileSave = New System.Windows.Forms.MenuItem
        Me.mnuFileSaveAs = New System.Windows.Forms.MenuItem
        Me.mnuFileSep1 = New System.Windows.Forms.MenuItem
        Me.mnuFileViewLog = New System.Windows.Forms.MenuItem
        Me.mnuFileResetLibraries = New System.Windows.Forms.MenuItem
        Me.mnuFileSep4 = New System.Windows.Forms.MenuItem
        Me.mnuFileOpenLastOption = New System.Windows.Forms.MenuItem
        Me.mnuFileSep2 = New System.Windows.Forms.MenuItem
        Me.mnuRecent1 = New FlashSync.frmMain.MyMenuItem
        Me.mnuRecent2 = New FlashSync.frmMain.MyMenuItem
        Me.mnuRecent3 = New FlashSync.frmMain.MyMenuItem
        Me.mnuRecent4 = New FlashSync.frmMain.MyMenuItem
        Me.mnuFileSep3 = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.tmnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpTopics = New System.Windows.Forms.MenuItem
        Me.mnuHelpSep1 = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.lblInit = New System.Windows.Forms.Label
        Me.pnlToolbar = New System.Windows.Forms.Panel
        Me.grpFolders.SuspendLayout()
        Me.grpSynchronization.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpExclusions.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnlToolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLocation1
        '
        Me.lblLocation1.Location = New System.Drawing.Point(8, 20)
        Me.lblLocation1.Name = "lblLocation1"
        Me.lblLocation1.Size = New System.Drawing.Size(132, 16)
        Me.lblLocation1.TabIndex = 0
        Me.lblLocation1.Text = "Location 1:"
        '
        'lblLocation2
        '
        Me.lblLocation2.Location = New System.Drawing.Point(8, 64)
        Me.lblLocation2.Name = "lblLocation2"
        Me.lblLocation2.Size = New System.Drawing.Size(132, 16)
        Me.lblLocation2.TabIndex = 2
        Me.lblLocation2.Text = "Location 2:"
        '
        'grpFolders
        '
        Me.grpFolders.Controls.Add(Me.txtLocation2)
        Me.grpFolders.Controls.Add(Me.txtLocation1)
        Me.grpFolders.Controls.Add(Me.lblLocation1)
        Me.grpFolders.Controls.Add(Me.lblLocation2)
        Me.grpFolders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFolders.Location = New System.Drawing.Point(8, 8)
        Me.grpFolders.Name = "grpFolders"
        Me.grpFolders.Size = New System.Drawing.Size(256, 116)
        Me.grpFolders.TabIndex = 0
        Me.grpFolders.TabStop = False
        Me.grpFolders.Text = "Folders:"
        '
        'txtLocation2
        '
        Me.txtLocation2.CommandEnabled = True
        Me.txtLocation2.CommandToolTip = ""
        Me.txtLocation2.Controls.Add(Me.txtLocation2.TextBox)
        Me.txtLocation2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.txtLocation2.Location = New System.Drawing.Point(8, 80)
        Me.txtLocation2.Name = "txtLocation2"
        Me.txtLocation2.Size = New System.Drawing.Size(236, 20)
        Me.txtLocation2.TabIndex = 3
        '
        'txtLocation2.TextBox
        '
        Me.txtLocation2.TextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtLocation2.TextBox.Location = New System.Drawing.Point(0, 0)
        Me.txtLocation2.TextBox.Name = "TextBox1"
        Me.txtLocation2.TextBox.Size = New System.Drawing.Size(212, 20)
        Me.txtLocation2.TextBox.TabIndex = 0
        '
        'txtLocation1
        '
        Me.txtLocation1.CommandEnabled = True
        Me.txtLocation1.CommandToolTip = ""
        Me.txtLocation1.Controls.Add(Me.txtLocation1.TextBox)
        Me.txtLocation1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.txtLocation1.Location = New System.Drawing.Point(8, 36)
        Me.txtLocation1.Name = "txtLocation1"
        Me.txtLocation1.Size = New System.Drawing.Size(236, 20)
        Me.txtLocation1.TabIndex = 1
        '
        'txtLocation1.TextBox
        '
        Me.txtLocation1.TextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtLocation1.TextBox.Location = New System.Drawing.Point(0, 0)
        Me.txtLocation1.TextBox.Name = "TextBox1"
        Me.txtLocation1.TextBox.Size = New System.Drawing.Size(212, 20)
        Me.txtLocation1.TextBox.TabIndex = 0
        '
        'grpSynchronization
        '
        Me.grpSynchronization.Controls.Add(Me.chkDetectFolderDeletions)
        Me.grpSynchronization.Controls.Add(Me.chkConfirm)
        Me.grpSynchronization.Controls.Add(Me.chkDeleteFromDir1)
        Me.grpSynchronization.Controls.Add(Me.chkDeleteFromDir2)
        Me.grpSynchronization.Controls.Add(Me.chkCopyToDir1)
        Me.grpSynchronization.Controls.Add(Me.chkCopyToDir2)
        Me.grpSynchronization.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpSynchronization.Location = New System.Drawing.Point(268, 8)
        Me.grpSynchronization.Name = "grpSynchronization"
        Me.grpSynchronization.Size = New System.Drawing.Size(236, 220)
        Me.grpSynchronization.TabIndex = 2
        Me.grpSynchronization.TabStop = False
        Me.grpSynchronization.Text = "Synchronization:"
        '
        'chkDetectFolderDeletions
        '
        Me.chkDetectFolderDeletions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDetectFolderDeletions.Location = New System.Drawing.Point(8, 148)
        Me.chkDetectFolderDeletions.Name = "chkDetectFolderDeletions"
        Me.chkDetectFolderDeletions.Size = New System.Drawing.Size(220, 32)
        Me.chkDetectFolderDeletions.TabIndex = 6
        Me.chkDetectFolderDeletions.Text = "Synchronize deleted folders"
        '
        'chkConfirm
        '
        Me.chkConfirm.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkConfirm.Location = New System.Drawing.Point(8, 180)
        Me.chkConfirm.Name = "chkConfirm"
        Me.chkConfirm.Size = New System.Drawing.Size(220, 32)
        Me.chkConfirm.TabIndex = 4
        Me.chkConfirm.Text = "Confirm all synchronization actions first"
        '
        'chkDeleteFromDir1
        '
        Me.chkDeleteFromDir1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDeleteFromDir1.Location = New System.Drawing.Point(8, 116)
        Me.chkDeleteFromDir1.Name = "chkDeleteFromDir1"
        Me.chkDeleteFromDir1.Size = New System.Drawing.Size(220, 32)
        Me.chkDeleteFromDir1.TabIndex = 3
        Me.chkDeleteFromDir1.Text = "Delete files from Location 1 that have been deleted in Location 2"
        '
        'chkDeleteFromDir2
        '
        Me.chkDeleteFromDir2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDeleteFromDir2.Location = New System.Drawing.Point(8, 84)
        Me.chkDeleteFromDir2.Name = "chkDeleteFromDir2"
        Me.chkDeleteFromDir2.Size = New System.Drawing.Size(220, 32)
        Me.chkDeleteFromDir2.TabIndex = 2
        Me.chkDeleteFromDir2.Text = "Delete files from Location 2 that have been deleted in Location 1"
        '
        'chkCopyToDir1
        '
        Me.chkCopyToDir1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCopyToDir1.Location = New System.Drawing.Point(8, 52)
        Me.chkCopyToDir1.Name = "chkCopyToDir1"
        Me.chkCopyToDir1.Size = New System.Drawing.Size(220, 32)
        Me.chkCopyToDir1.TabIndex = 1
        Me.chkCopyToDir1.Text = "Copy files to Location 1 that have been added or modified in Location 2"
        '
        'chkCopyToDir2
        '
        Me.chkCopyToDir2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCopyToDir2.Location = New System.Drawing.Point(8, 20)
        Me.chkCopyToDir2.Name = "chkCopyToDir2"
        Me.chkCopyToDir2.Size = New System.Drawing.Size(220, 32)
        Me.chkCopyToDir2.TabIndex = 0
        Me.chkCopyToDir2.Text = "Copy files to Location 2 that have been added or modified in Location 1"
        '
        'chkDetectFolderChanges
        '
        Me.chkDetectFolderChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDetectFolderChanges.Location = New System.Drawing.Point(12, 84)
        Me.chkDetectFolderChanges.Name = "chkDetectFolderChanges"
        Me.chkDetectFolderChanges.Size = New System.Drawing.Size(164, 32)
        Me.chkDetectFolderChanges.TabIndex = 5
        Me.chkDetectFolderChanges.Text = "Detect renamed folders"
        Me.chkDetectFolderChanges.Visible = False
        '
        'cmdExcludeTypes
        '
        Me.cmdExcludeTypes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdExcludeTypes.Location = New System.Drawing.Point(16, 52)
        Me.cmdExcludeTypes.Name = "cmdExcludeTypes"
        Me.cmdExcludeTypes.Size = New System.Drawing.Size(124, 24)
        Me.cmdExcludeTypes.TabIndex = 1
        Me.cmdExcludeTypes.Text = "Exclude Filetypes..."
        '
        'cmdExcludeFolders
        '
        Me.cmdExcludeFolders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdExcludeFolders.Location = New System.Drawing.Point(16, 24)
        Me.cmdExcludeFolders.Name = "cmdExcludeFolders"
        Me.cmdExcludeFolders.Size = New System.Drawing.Size(124, 24)
        Me.cmdExcludeFolders.TabIndex = 0
        Me.cmdExcludeFolders.Text = "Exclude Folders..."
        '
        'StatusBar
        '
        Me.StatusBar.Location = New System.Drawing.Point(0, 275)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.StatusBar.ShowPanels = True
        Me.StatusBar.Size = New System.Drawing.Size(510, 20)
        Me.StatusBar.SizingGrip = False
        Me.StatusBar.TabIndex = 0
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Width = 360
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Width = 150
        '
        'cmdStart
        '
        Me.cmdStart.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdStart.Location = New System.Drawing.Point(4, 4)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(96, 28)
        Me.cmdStart.TabIndex = 3
        Me.cmdStart.Text = "&Start"
        '
        'grpExclusions
        '
        Me.grpExclusions.Controls.Add(Me.cmdExcludeFolders)
        Me.grpExclusions.Controls.Add(Me.cmdExcludeTypes)
        Me.grpExclusions.Controls.Add(Me.chkDetectFolderChanges)
        Me.grpExclusions.Controls.Add(Me.lnkDetectFolderChangesInfo)
        Me.grpExclusions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpExclusions.Location = New System.Drawing.Point(8, 128)
        Me.grpExclusions.Name = "grpExclusions"
        Me.grpExclusions.Size = New System.Drawing.Size(256, 100)
        Me.grpExclusions.TabIndex = 1
        Me.grpExclusions.TabStop = False
        Me.grpExclusions.Text = "Exclusions:"
        '
        'lnkDetectFolderChangesInfo
        '
        Me.lnkDetectFolderChangesInfo.Location = New System.Drawing.Point(176, 92)
        Me.lnkDetectFolderChangesInfo.Name = "lnkDetectFolderChangesInfo"
        Me.lnkDetectFolderChangesInfo.Size = New System.Drawing.Size(52, 16)
        Me.lnkDetectFolderChangesInfo.TabIndex = 7
        Me.lnkDetectFolderChangesInfo.TabStop = True
        Me.lnkDetectFolderChangesInfo.Text = "More Info"
        Me.lnkDetectFolderChangesInfo.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.tmnuFile, Me.tmnuHelp})
        '
        'tmnuFile
        '
        Me.tmnuFile.Index = 0
        Me.tmnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNew, Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileSaveAs, Me.mnuFileSep1, Me.mnuFileViewLog, Me.mnuFileResetLibraries, Me.mnuFileSep4, Me.mnuFileOpenLastOption, Me.mnuFileSep2, Me.mnuRecent1, Me.mnuRecent2, Me.mnuRecent3, Me.mnuRecent4, Me.mnuFileSep3, Me.mnuFileExit})
        Me.tmnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Index = 0
        Me.mnuFileNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuFileNew.Text = "&New..."
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Index = 1
        Me.mnuFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuFileOpen.Text = "&Open..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Index = 2
        Me.mnuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuFileSave.Text = "&Save"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Index = 3
        Me.mnuFileSaveAs.Text = "Save &As..."
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Index = 4
        Me.mnuFileSep1.Text = "-"
        '
        'mnuFileViewLog
        '
        Me.mnuFileViewLog.Index = 5
        Me.mnuFileViewLog.Text = "View &Log"
        '
        'mnuFileResetLibraries
        '
        Me.mnuFileResetLibraries.Index = 6
        Me.mnuFileResetLibraries.Text = "Reset L&ibraries"
        '
        'mnuFileSep4
        '
        Me.mnuFileSep4.Index = 7
        Me.mnuFileSep4.Text = "-"
        '
        'mnuFileOpenLastOption
        '
        Me.mnuFileOpenLastOption.Index = 8
        Me.mnuFileOpenLastOption.Text = "Open Last File at Startup"
        '
        'mnuFileSep2
        '
        Me.mnuFileSep2.Index = 9
        Me.mnuFileSep2.Text = "-"
        '
        'mnuRecent1
        '
        Me.mnuRecent1.Index = 10
        Me.mnuRecent1.Text = "1"
        '
        'mnuRecent2
        '
        Me.mnuRecent2.Index = 11
        Me.mnuRecent2.Text = "2"
        '
        'mnuRecent3
        '
        Me.mnuRecent3.Index = 12
        Me.mnuRecent3.Text = "3"
        '
        'mnuRecent4
        '
        Me.mnuRecent4.Index = 13
        Me.mnuRecent4.Text = "4"
        '
        'mnuFileSep3
        '
        Me.mnuFileSep3.Index = 14
        Me.mnuFileSep3.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 15
        Me.mnuFileExit.Text = "E&xit"
        '
        'tmnuHelp
        '
        Me.tmnuHelp.Index = 1
        Me.tmnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpTopics, Me.mnuHelpSep1, Me.mnuHelpAbout})
        Me.tmnuHelp.Text = "&Help"
        '
        'mnuHelpTopics
        '
        Me.mnuHelpTopics.Index = 0
        Me.mnuHelpTopics.Text = "&Help Topics"
        '
        'mnuHelpSep1
        '
        Me.mnuHelpSep1.Index = 1
        Me.mnuHelpSep1.Text = "-"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 2
        Me.mnuHelpAbout.Text = "&About"
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(0, 32)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(568, 4)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(568, 4)
        Me.GroupBox5.TabIndex = 10
        Me.GroupBox5.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(368, 280)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(136, 12)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Visible = False
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.grpSynchronization)
        Me.pnlMain.Controls.Add(Me.grpFolders)
        Me.pnlMain.Controls.Add(Me.grpExclusions)
        Me.pnlMain.Location = New System.Drawing.Point(0, 36)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(512, 236)
        Me.pnlMain.TabIndex = 12
        Me.pnlMain.Visible = False
        '
        'lblInit
        '
        Me.lblInit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInit.Location = New System.Drawing.Point(105, 139)
        Me.lblInit.Name = "lblInit"
        Me.lblInit.Size = New System.Drawing.Size(300, 32)
        Me.lblInit.TabIndex = 13
        Me.lblInit.Text = " No sync configuration file loaded. Select 'New' or 'Open' from the File menu to " & _
            "begin."
        Me.lblInit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInit.Visible = False
        '
        'pnlToolbar
        '
        Me.pnlToolbar.Controls.Add(Me.cmdStart)
        Me.pnlToolbar.Controls.Add(Me.GroupBox4)
        Me.pnlToolbar.Controls.Add(Me.GroupBox5)
        Me.pnlToolbar.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolbar.Name = "pnlToolbar"
        Me.pnlToolbar.Size = New System.Drawing.Size(512, 36)
        Me.pnlToolbar.TabIndex = 14
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(510, 295)
        Me.Controls.Add(Me.pnlToolbar)
        Me.Controls.Add(Me.lblInit)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.StatusBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FlashSync"
        Me.grpFolders.ResumeLayout(False)
        Me.grpSynchronization.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpExclusions.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlToolbar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
