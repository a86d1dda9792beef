Partial Class FormMain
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents sb As System.Windows.Forms.StatusBar
    Friend WithEvents sbp1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents dsSafePass As System.Data.DataSet
    Friend WithEvents btAdd As System.Windows.Forms.Button
    Friend WithEvents btEdit As System.Windows.Forms.Button
    Friend WithEvents btDelete As System.Windows.Forms.Button
    Friend WithEvents ofdMain As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfdMain As System.Windows.Forms.SaveFileDialog
    Friend WithEvents tbSearch As System.Windows.Forms.TextBox
    Friend WithEvents btClear As System.Windows.Forms.Button
    Friend WithEvents sbp2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents dgPassword As DataGridCustom.DataGridCustom
    Friend WithEvents sfdExport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ofdImport As System.Windows.Forms.OpenFileDialog
    Friend WithEvents hpMain As System.Windows.Forms.HelpProvider
    Friend WithEvents gbFilter As System.Windows.Forms.GroupBox
    Friend WithEvents gbPassword As System.Windows.Forms.GroupBox
    Friend WithEvents cbTitle As System.Windows.Forms.CheckBox
    Friend WithEvents cbUsername As System.Windows.Forms.CheckBox
    Friend WithEvents cbPassword As System.Windows.Forms.CheckBox
    Friend WithEvents cbUrl As System.Windows.Forms.CheckBox
    Friend WithEvents cmTray As System.Windows.Forms.ContextMenu
    Friend WithEvents miClose As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.sb = New System.Windows.Forms.StatusBar
        Me.sbp1 = New System.Windows.Forms.StatusBarPanel
        Me.sbp2 = New System.Windows.Forms.StatusBarPanel
        Me.dsSafePass = New System.Data.DataSet
        Me.btAdd = New System.Windows.Forms.Button
        Me.btEdit = New System.Windows.Forms.Button
        Me.btDelete = New System.Windows.Forms.Button
        Me.ofdMain = New System.Windows.Forms.OpenFileDialog
        Me.sfdMain = New System.Windows.Forms.SaveFileDialog
        Me.tbSearch = New System.Windows.Forms.TextBox
        Me.btClear = New System.Windows.Forms.Button
        Me.dgPassword = New DataGridCustom.DataGridCustom
        Me.sfdExport = New System.Windows.Forms.SaveFileDialog
        Me.ofdImport = New System.Windows.Forms.OpenFileDialog
        Me.hpMain = New System.Windows.Forms.HelpProvider
        Me.gbFilter = New System.Windows.Forms.GroupBox
        Me.cbTitle = New System.Windows.Forms.CheckBox
        Me.cbPassword = New System.Windows.Forms.CheckBox
        Me.cbUrl = New System.Windows.Forms.CheckBox
        Me.cbUsername = New System.Windows.Forms.CheckBox
        Me.gbPassword = New System.Windows.Forms.GroupBox
        Me.cmTray = New System.Windows.Forms.ContextMenu
        Me.miClose = New System.Windows.Forms.MenuItem
        CType(Me.sbp1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbp2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsSafePass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'sb
        '
        Me.sb.Location = New System.Drawing.Point(0, 512)
        Me.sb.Name = "sb"
        Me.sb.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbp1, Me.sbp2})
        Me.sb.ShowPanels = True
        Me.sb.Size = New System.Drawing.Size(808, 22)
        Me.sb.SizingGrip = False
        Me.sb.TabIndex = 6
        '
        'sbp1
        '
        Me.sbp1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbp1.Name = "sbp1"
        Me.sbp1.Width = 708
        '
        'sbp2
        '
        Me.sbp2.Name = "sbp2"
        '
        'dsSafePass
        '
        Me.dsSafePass.DataSetName = "dsSafePass"
        Me.dsSafePass.Locale = New System.Globalization.CultureInfo("sv-SE")
        '
        'btAdd
        '
        Me.btAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btAdd.Location = New System.Drawing.Point(728, 104)
        Me.btAdd.Name = "btAdd"
        Me.btAdd.Size = New System.Drawing.Size(56, 24)
        Me.btAdd.TabIndex = 1
        Me.btAdd.Text = "Add"
        '
        'btEdit
        '
        Me.btEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEdit.Enabled = False
        Me.btEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btEdit.Location = New System.Drawing.Point(728, 136)
        Me.btEdit.Name = "btEdit"
        Me.btEdit.Size = New System.Drawing.Size(56, 23)
        Me.btEdit.TabIndex = 2
        Me.btEdit.Text = "Edit"
        '
        'btDelete
        '
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.Enabled = False
        Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btDelete.Location = New System.Drawing.Point(728, 168)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.Size = New System.Drawing.Size(56, 23)
        Me.btDelete.TabIndex = 3
        Me.btDelete.Text = "Delete"
        '
        'ofdMain
        '
        Me.ofdMain.DefaultExt = "sap"
        Me.ofdMain.Filter = "SafePass File (*.sap)|*.sap"
        '
        'sfdMain
        '
        Me.sfdMain.Filter = "SafePass File (*.sap)|*.sap"
        '
        'tbSearch
        '
        Me.tbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSearch.Location = New System.Drawing.Point(16, 32)
        Me.tbSearch.Name = "tbSearch"
        Me.tbSearch.Size = New System.Drawing.Size(504, 20)
        Me.tbSearch.TabIndex = 0
        '
        'btClear
        '
        Me.btClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btClear.Location = New System.Drawing.Point(528, 32)
        Me.btClear.Name = "btClear"
        Me.btClear.Size = New System.Drawing.Size(56, 24)
        Me.btClear.TabIndex = 1
        Me.btClear.Text = "Clear"
        '
        'dgPassword
        '
        Me.dgPassword.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPassword.blnEditMode = False
        Me.dgPassword.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPassword.DataMember = ""
        Me.dgPassword.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPassword.Location = New System.Drawing.Point(32, 104)
        Me.dgPassword.Name = "dgPassword"
        Me.dgPassword.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.dgPassword, False)
        Me.dgPassword.Size = New System.Drawing.Size(688, 280)
        Me.dgPassword.TabIndex = 4
        '
        'sfdExport
        '
        Me.sfdExport.Filter = "Text (tab separated) (*.txt)|*.txt"
        '
        'ofdImport
        '
        Me.ofdImport.DefaultExt = "txt"
        Me.ofdImport.Filter = "Text (tab separated) (*.txt)|*.txt"
        '
        'gbFilter
        '
        Me.gbFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFilter.Controls.Add(Me.tbSearch)
        Me.gbFilter.Controls.Add(Me.btClear)
        Me.gbFilter.Controls.Add(Me.cbTitle)
        Me.gbFilter.Controls.Add(Me.cbPassword)
        Me.gbFilter.Controls.Add(Me.cbUrl)
        Me.gbFilter.Controls.Add(Me.cbUsername)
        Me.gbFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbFilter.Location = New System.Drawing.Point(16, 416)
        Me.gbFilter.Name = "gbFilter"
        Me.gbFilter.Size = New System.Drawing.Size(776, 80)
        Me.gbFilter.TabIndex = 0
        Me.gbFilter.TabStop = False
        Me.gbFilter.Text = "Filter"
        '
        'cbTitle
        '
        Me.cbTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbTitle.Location = New System.Drawing.Point(608, 16)
        Me.cbTitle.Name = "cbTitle"
        Me.cbTitle.Size = New System.Drawing.Size(56, 24)
        Me.cbTitle.TabIndex = 2
        Me.cbTitle.Tag = "Filter Title"
        Me.cbTitle.Text = "Title"
        '
        'cbPassword
        '
        Me.cbPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbPassword.Location = New System.Drawing.Point(696, 16)
        Me.cbPassword.Name = "cbPassword"
        Me.cbPassword.Size = New System.Drawing.Size(72, 24)
        Me.cbPassword.TabIndex = 4
        Me.cbPassword.Tag = "Filter Password"
        Me.cbPassword.Text = "Password"
        '
        'cbUrl
        '
        Me.cbUrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUrl.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbUrl.Location = New System.Drawing.Point(696, 48)
        Me.cbUrl.Name = "cbUrl"
        Me.cbUrl.Size = New System.Drawing.Size(56, 24)
        Me.cbUrl.TabIndex = 5
        Me.cbUrl.Tag = "Filter URL"
        Me.cbUrl.Text = "URL"
        '
        'cbUsername
        '
        Me.cbUsername.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUsername.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbUsername.Location = New System.Drawing.Point(608, 48)
        Me.cbUsername.Name = "cbUsername"
        Me.cbUsername.Size = New System.Drawing.Size(72, 24)
        Me.cbUsername.TabIndex = 3
        Me.cbUsername.Tag = "Filter Username"
        Me.cbUsername.Text = "Username"
        '
        'gbPassword
        '
        Me.gbPassword.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbPassword.Location = New System.Drawing.Point(16, 80)
        Me.gbPassword.Name = "gbPassword"
        Me.gbPassword.Size = New System.Drawing.Size(776, 320)
        Me.gbPassword.TabIndex = 5
        Me.gbPassword.TabStop = False
        Me.gbPassword.Text = "Passwords"
        '
        'cmTray
        '
        Me.cmTray.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miClose})
        '
        'miClose
        '
        Me.miClose.Index = 0
        Me.miClose.Text = "Close"
        '
        'FormMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 534)
        Me.Controls.Add(Me.dgPassword)
        Me.Controls.Add(Me.btDelete)
        Me.Controls.Add(Me.btEdit)
        Me.Controls.Add(Me.btAdd)
        Me.Controls.Add(Me.sb)
        Me.Controls.Add(Me.gbPassword)
        Me.Controls.Add(Me.gbFilter)
        Me.HelpButton = True
        Me.Name = "FormMain"
        Me.hpMain.SetShowHelp(Me, False)
        Me.Text = "SafePass"
        CType(Me.sbp1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbp2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsSafePass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFilter.ResumeLayout(False)
        Me.gbFilter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
