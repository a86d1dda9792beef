<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOptions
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

    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents cbHidePassword As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpenLast As System.Windows.Forms.CheckBox
    Friend WithEvents cbMinimizeToSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents cbPromptForPassword As System.Windows.Forms.CheckBox
    Friend WithEvents tvOptions As System.Windows.Forms.TreeView
    Friend WithEvents cbEnableHotkey As System.Windows.Forms.CheckBox
    Friend WithEvents gbGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents gbHotkey As System.Windows.Forms.GroupBox
    Friend WithEvents tbHotKey1 As System.Windows.Forms.TextBox
    Friend WithEvents lblHotKey1 As System.Windows.Forms.Label
    Friend WithEvents tbHotKeyHelp As System.Windows.Forms.TextBox
    Friend WithEvents cbRecentFileList As System.Windows.Forms.CheckBox
    Friend WithEvents btRecentFileListClear As System.Windows.Forms.Button
    Friend WithEvents gbPrivacy As System.Windows.Forms.GroupBox
    Friend WithEvents cbDefaultBrowser As System.Windows.Forms.CheckBox
    Friend WithEvents gbUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents tbUpdate As System.Windows.Forms.TextBox
    Friend WithEvents cbCheckUpdate As System.Windows.Forms.CheckBox

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.btOK = New System.Windows.Forms.Button()
    Me.btCancel = New System.Windows.Forms.Button()
    Me.cbHidePassword = New System.Windows.Forms.CheckBox()
    Me.gbGeneral = New System.Windows.Forms.GroupBox()
    Me.cbDefaultBrowser = New System.Windows.Forms.CheckBox()
    Me.cbPromptForPassword = New System.Windows.Forms.CheckBox()
    Me.cbMinimizeToSysTray = New System.Windows.Forms.CheckBox()
    Me.cbOpenLast = New System.Windows.Forms.CheckBox()
    Me.btRecentFileListClear = New System.Windows.Forms.Button()
    Me.tvOptions = New System.Windows.Forms.TreeView()
    Me.gbHotkey = New System.Windows.Forms.GroupBox()
    Me.tbHotKeyHelp = New System.Windows.Forms.TextBox()
    Me.lblHotKey1 = New System.Windows.Forms.Label()
    Me.tbHotKey1 = New System.Windows.Forms.TextBox()
    Me.cbEnableHotkey = New System.Windows.Forms.CheckBox()
    Me.cbRecentFileList = New System.Windows.Forms.CheckBox()
    Me.gbPrivacy = New System.Windows.Forms.GroupBox()
    Me.gbUpdate = New System.Windows.Forms.GroupBox()
    Me.tbUpdate = New System.Windows.Forms.TextBox()
    Me.cbCheckUpdate = New System.Windows.Forms.CheckBox()
    Me.gbGeneral.SuspendLayout()
    Me.gbHotkey.SuspendLayout()
    Me.gbPrivacy.SuspendLayout()
    Me.gbUpdate.SuspendLayout()
    Me.SuspendLayout()
    '
    'btOK
    '
    Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btOK.Location = New System.Drawing.Point(320, 256)
    Me.btOK.Name = "btOK"
    Me.btOK.Size = New System.Drawing.Size(56, 24)
    Me.btOK.TabIndex = 7
    Me.btOK.Text = "OK"
    '
    'btCancel
    '
    Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btCancel.Location = New System.Drawing.Point(256, 256)
    Me.btCancel.Name = "btCancel"
    Me.btCancel.Size = New System.Drawing.Size(56, 24)
    Me.btCancel.TabIndex = 8
    Me.btCancel.Text = "Cancel"
    '
    'cbHidePassword
    '
    Me.cbHidePassword.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbHidePassword.Location = New System.Drawing.Point(16, 32)
    Me.cbHidePassword.Name = "cbHidePassword"
    Me.cbHidePassword.Size = New System.Drawing.Size(200, 24)
    Me.cbHidePassword.TabIndex = 3
    Me.cbHidePassword.Tag = "Hide Password"
    Me.cbHidePassword.Text = "Hide passwords in grid"
    '
    'gbGeneral
    '
    Me.gbGeneral.Controls.Add(Me.cbDefaultBrowser)
    Me.gbGeneral.Controls.Add(Me.cbPromptForPassword)
    Me.gbGeneral.Controls.Add(Me.cbMinimizeToSysTray)
    Me.gbGeneral.Controls.Add(Me.cbOpenLast)
    Me.gbGeneral.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.gbGeneral.Location = New System.Drawing.Point(136, 16)
    Me.gbGeneral.Name = "gbGeneral"
    Me.gbGeneral.Size = New System.Drawing.Size(240, 208)
    Me.gbGeneral.TabIndex = 3
    Me.gbGeneral.TabStop = False
    Me.gbGeneral.Text = "General"
    '
    'cbDefaultBrowser
    '
    Me.cbDefaultBrowser.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbDefaultBrowser.Location = New System.Drawing.Point(16, 128)
    Me.cbDefaultBrowser.Name = "cbDefaultBrowser"
    Me.cbDefaultBrowser.Size = New System.Drawing.Size(200, 24)
    Me.cbDefaultBrowser.TabIndex = 7
    Me.cbDefaultBrowser.Tag = "Use Default Browser"
    Me.cbDefaultBrowser.Text = "Open URLs with default browser"
    '
    'cbPromptForPassword
    '
    Me.cbPromptForPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbPromptForPassword.Location = New System.Drawing.Point(32, 96)
    Me.cbPromptForPassword.Name = "cbPromptForPassword"
    Me.cbPromptForPassword.Size = New System.Drawing.Size(192, 24)
    Me.cbPromptForPassword.TabIndex = 6
    Me.cbPromptForPassword.Tag = "Prompt For Password"
    Me.cbPromptForPassword.Text = "Prompt for password on restore"
    '
    'cbMinimizeToSysTray
    '
    Me.cbMinimizeToSysTray.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbMinimizeToSysTray.Location = New System.Drawing.Point(16, 64)
    Me.cbMinimizeToSysTray.Name = "cbMinimizeToSysTray"
    Me.cbMinimizeToSysTray.Size = New System.Drawing.Size(200, 24)
    Me.cbMinimizeToSysTray.TabIndex = 5
    Me.cbMinimizeToSysTray.Tag = "Minimize to System Tray"
    Me.cbMinimizeToSysTray.Text = "Minimize to system tray"
    '
    'cbOpenLast
    '
    Me.cbOpenLast.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbOpenLast.Location = New System.Drawing.Point(16, 32)
    Me.cbOpenLast.Name = "cbOpenLast"
    Me.cbOpenLast.Size = New System.Drawing.Size(200, 24)
    Me.cbOpenLast.TabIndex = 4
    Me.cbOpenLast.Tag = "Open Last"
    Me.cbOpenLast.Text = "Open last file automatically"
    '
    'btRecentFileListClear
    '
    Me.btRecentFileListClear.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btRecentFileListClear.Location = New System.Drawing.Point(136, 64)
    Me.btRecentFileListClear.Name = "btRecentFileListClear"
    Me.btRecentFileListClear.Size = New System.Drawing.Size(72, 24)
    Me.btRecentFileListClear.TabIndex = 9
    Me.btRecentFileListClear.Text = "Clear list"
    '
    'tvOptions
    '
    Me.tvOptions.ImageIndex = -1
    Me.tvOptions.Location = New System.Drawing.Point(16, 16)
    Me.tvOptions.Name = "tvOptions"
    Me.tvOptions.SelectedImageIndex = -1
    Me.tvOptions.Size = New System.Drawing.Size(112, 208)
    Me.tvOptions.TabIndex = 2
    '
    'gbHotkey
    '
    Me.gbHotkey.Controls.Add(Me.tbHotKeyHelp)
    Me.gbHotkey.Controls.Add(Me.lblHotKey1)
    Me.gbHotkey.Controls.Add(Me.tbHotKey1)
    Me.gbHotkey.Controls.Add(Me.cbEnableHotkey)
    Me.gbHotkey.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.gbHotkey.Location = New System.Drawing.Point(136, 16)
    Me.gbHotkey.Name = "gbHotkey"
    Me.gbHotkey.Size = New System.Drawing.Size(240, 208)
    Me.gbHotkey.TabIndex = 5
    Me.gbHotkey.TabStop = False
    Me.gbHotkey.Text = "Global Hotkey"
    '
    'tbHotKeyHelp
    '
    Me.tbHotKeyHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.tbHotKeyHelp.Location = New System.Drawing.Point(16, 152)
    Me.tbHotKeyHelp.Multiline = True
    Me.tbHotKeyHelp.Name = "tbHotKeyHelp"
    Me.tbHotKeyHelp.ReadOnly = True
    Me.tbHotKeyHelp.Size = New System.Drawing.Size(208, 48)
    Me.tbHotKeyHelp.TabIndex = 5
    Me.tbHotKeyHelp.Text = "Global hotkeys are are keyboard shortcuts that can be used from any running appli" &
    "cation."
    '
    'lblHotKey1
    '
    Me.lblHotKey1.Location = New System.Drawing.Point(16, 64)
    Me.lblHotKey1.Name = "lblHotKey1"
    Me.lblHotKey1.Size = New System.Drawing.Size(208, 16)
    Me.lblHotKey1.TabIndex = 4
    Me.lblHotKey1.Text = "Restore and minimize window"
    '
    'tbHotKey1
    '
    Me.tbHotKey1.Location = New System.Drawing.Point(16, 80)
    Me.tbHotKey1.Name = "tbHotKey1"
    Me.tbHotKey1.Size = New System.Drawing.Size(208, 20)
    Me.tbHotKey1.TabIndex = 1
    Me.tbHotKey1.Text = ""
    '
    'cbEnableHotkey
    '
    Me.cbEnableHotkey.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbEnableHotkey.Location = New System.Drawing.Point(16, 24)
    Me.cbEnableHotkey.Name = "cbEnableHotkey"
    Me.cbEnableHotkey.Size = New System.Drawing.Size(216, 24)
    Me.cbEnableHotkey.TabIndex = 3
    Me.cbEnableHotkey.Tag = "Enable Global Hotkey"
    Me.cbEnableHotkey.Text = "Enable"
    '
    'cbRecentFileList
    '
    Me.cbRecentFileList.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbRecentFileList.Location = New System.Drawing.Point(16, 64)
    Me.cbRecentFileList.Name = "cbRecentFileList"
    Me.cbRecentFileList.Size = New System.Drawing.Size(120, 24)
    Me.cbRecentFileList.TabIndex = 7
    Me.cbRecentFileList.Tag = "Show Recent File List"
    Me.cbRecentFileList.Text = "Show recent file list"
    '
    'gbPrivacy
    '
    Me.gbPrivacy.Controls.Add(Me.cbHidePassword)
    Me.gbPrivacy.Controls.Add(Me.cbRecentFileList)
    Me.gbPrivacy.Controls.Add(Me.btRecentFileListClear)
    Me.gbPrivacy.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.gbPrivacy.Location = New System.Drawing.Point(136, 16)
    Me.gbPrivacy.Name = "gbPrivacy"
    Me.gbPrivacy.Size = New System.Drawing.Size(240, 208)
    Me.gbPrivacy.TabIndex = 6
    Me.gbPrivacy.TabStop = False
    Me.gbPrivacy.Text = "Privacy"
    '
    'gbUpdate
    '
    Me.gbUpdate.Controls.Add(Me.tbUpdate)
    Me.gbUpdate.Controls.Add(Me.cbCheckUpdate)
    Me.gbUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.gbUpdate.Location = New System.Drawing.Point(136, 16)
    Me.gbUpdate.Name = "gbUpdate"
    Me.gbUpdate.Size = New System.Drawing.Size(240, 208)
    Me.gbUpdate.TabIndex = 9
    Me.gbUpdate.TabStop = False
    Me.gbUpdate.Text = "Update"
    '
    'tbUpdate
    '
    Me.tbUpdate.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.tbUpdate.Location = New System.Drawing.Point(16, 144)
    Me.tbUpdate.Multiline = True
    Me.tbUpdate.Name = "tbUpdate"
    Me.tbUpdate.ReadOnly = True
    Me.tbUpdate.Size = New System.Drawing.Size(208, 56)
    Me.tbUpdate.TabIndex = 6
    Me.tbUpdate.Text = "With your safety in mind absolutely no personal information is sent from your com" &
    "puter when checking for a new version."
    '
    'cbCheckUpdate
    '
    Me.cbCheckUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cbCheckUpdate.Location = New System.Drawing.Point(20, 32)
    Me.cbCheckUpdate.Name = "cbCheckUpdate"
    Me.cbCheckUpdate.Size = New System.Drawing.Size(200, 24)
    Me.cbCheckUpdate.TabIndex = 5
    Me.cbCheckUpdate.Tag = "Check Version"
    Me.cbCheckUpdate.Text = "Check for new version on startup"
    '
    'FormOptions
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.btCancel
    Me.ClientSize = New System.Drawing.Size(394, 296)
    Me.Controls.Add(Me.tvOptions)
    Me.Controls.Add(Me.btCancel)
    Me.Controls.Add(Me.btOK)
    Me.Controls.Add(Me.gbUpdate)
    Me.Controls.Add(Me.gbGeneral)
    Me.Controls.Add(Me.gbHotkey)
    Me.Controls.Add(Me.gbPrivacy)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormOptions"
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Options"
    Me.gbGeneral.ResumeLayout(False)
    Me.gbHotkey.ResumeLayout(False)
    Me.gbPrivacy.ResumeLayout(False)
    Me.gbUpdate.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
End Class
