Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpFAQ = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.tbcMain = New System.Windows.Forms.TabControl
        Me.tbpAdmin = New System.Windows.Forms.TabPage
        Me.btnEdit = New System.Windows.Forms.Button
        Me.chkStartup = New System.Windows.Forms.CheckBox
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.lvwTabs = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.lblLine = New System.Windows.Forms.Label
        Me.colTabNames = New System.Windows.Forms.ColumnHeader
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbcMain.SuspendLayout()
        Me.tbpAdmin.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 0
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpFAQ, Me.MenuItem5, Me.mnuHelpAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpFAQ
        '
        Me.mnuHelpFAQ.Index = 0
        Me.mnuHelpFAQ.Text = "&FAQ"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 2
        Me.mnuHelpAbout.Text = "&About Melberen-BookMark"
        '
        'tbcMain
        '
        Me.tbcMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.tbpAdmin})
        Me.tbcMain.Location = New System.Drawing.Point(11, 9)
        Me.tbcMain.Name = "tbcMain"
        Me.tbcMain.SelectedIndex = 0
        Me.tbcMain.Size = New System.Drawing.Size(457, 384)
        Me.tbcMain.TabIndex = 1
        '
        'tbpAdmin
        '
        Me.tbpAdmin.BackColor = System.Drawing.SystemColors.Control
        Me.tbpAdmin.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnEdit, Me.chkStartup, Me.btnReset, Me.btnApply, Me.btnRemove, Me.btnAdd, Me.btnDown, Me.btnUp, Me.lvwTabs, Me.lblLine})
        Me.tbpAdmin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbpAdmin.Location = New System.Drawing.Point(4, 22)
        Me.tbpAdmin.Name = "tbpAdmin"
        Me.tbpAdmin.Size = New System.Drawing.Size(449, 358)
        Me.tbpAdmin.TabIndex = 0
        Me.tbpAdmin.Text = "Customise"
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(164, 273)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(71, 28)
        Me.btnEdit.TabIndex = 26
        Me.btnEdit.Text = "Re&name"
        '
        'chkStartup
        '
        Me.chkStartup.Location = New System.Drawing.Point(9, 321)
        Me.chkStartup.Name = "chkStartup"
        Me.chkStartup.Size = New System.Drawing.Size(153, 17)
        Me.chkStartup.TabIndex = 25
        Me.chkStartup.Text = "Start on Windows start up"
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(305, 319)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(64, 28)
        Me.btnReset.TabIndex = 24
        Me.btnReset.Text = "&Undo"
        '
        'btnApply
        '
        Me.btnApply.Enabled = False
        Me.btnApply.Location = New System.Drawing.Point(373, 319)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(64, 28)
        Me.btnApply.TabIndex = 23
        Me.btnApply.Text = "A&pply"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(249, 273)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(71, 28)
        Me.btnRemove.TabIndex = 22
        Me.btnRemove.Text = "&Remove"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(78, 273)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(71, 28)
        Me.btnAdd.TabIndex = 21
        Me.btnAdd.Text = "A&dd"
        '
        'btnDown
        '
        Me.btnDown.Image = CType(resources.GetObject("btnDown.Image"), System.Drawing.Bitmap)
        Me.btnDown.Location = New System.Drawing.Point(416, 62)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(23, 27)
        Me.btnDown.TabIndex = 20
        '
        'btnUp
        '
        Me.btnUp.Image = CType(resources.GetObject("btnUp.Image"), System.Drawing.Bitmap)
        Me.btnUp.Location = New System.Drawing.Point(416, 31)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(23, 27)
        Me.btnUp.TabIndex = 19
        '
        'lvwTabs
        '
        Me.lvwTabs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwTabs.FullRowSelect = True
        Me.lvwTabs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwTabs.HideSelection = False
        Me.lvwTabs.Location = New System.Drawing.Point(9, 12)
        Me.lvwTabs.MultiSelect = False
        Me.lvwTabs.Name = "lvwTabs"
        Me.lvwTabs.Size = New System.Drawing.Size(400, 250)
        Me.lvwTabs.TabIndex = 18
        Me.lvwTabs.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Tab Names"
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblLine.Location = New System.Drawing.Point(9, 309)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(428, 1)
        Me.lblLine.TabIndex = 17
        '
        'colTabNames
        '
        Me.colTabNames.Text = "Tab Names"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(476, 406)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tbcMain})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Melberen-BookMark"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.tbcMain.ResumeLayout(False)
        Me.tbpAdmin.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpFAQ As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents tbpAdmin As System.Windows.Forms.TabPage
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwTabs As System.Windows.Forms.ListView
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents tbcMain As System.Windows.Forms.TabControl
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents colTabNames As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents chkStartup As System.Windows.Forms.CheckBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button

End Class
