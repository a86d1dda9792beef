<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAddEdit
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents tbTitle As System.Windows.Forms.TextBox
	Friend WithEvents lblUserName As System.Windows.Forms.Label
	Friend WithEvents tbUserName As System.Windows.Forms.TextBox
	Friend WithEvents lblPassword As System.Windows.Forms.Label
	Friend WithEvents tbPassword As System.Windows.Forms.TextBox
	Friend WithEvents lblUrl As System.Windows.Forms.Label
	Friend WithEvents tbUrl As System.Windows.Forms.TextBox
	Friend WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents btCancel As System.Windows.Forms.Button

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.lblTitle = New System.Windows.Forms.Label
		Me.tbTitle = New System.Windows.Forms.TextBox
		Me.lblUserName = New System.Windows.Forms.Label
		Me.tbUserName = New System.Windows.Forms.TextBox
		Me.lblPassword = New System.Windows.Forms.Label
		Me.tbPassword = New System.Windows.Forms.TextBox
		Me.lblUrl = New System.Windows.Forms.Label
		Me.tbUrl = New System.Windows.Forms.TextBox
		Me.btOK = New System.Windows.Forms.Button
		Me.btCancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'lblTitle
		'
		Me.lblTitle.Location = New System.Drawing.Point(16, 19)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(64, 16)
		Me.lblTitle.TabIndex = 0
		Me.lblTitle.Text = "Title"
		'
		'tbTitle
		'
		Me.tbTitle.Location = New System.Drawing.Point(88, 16)
		Me.tbTitle.Name = "tbTitle"
		Me.tbTitle.Size = New System.Drawing.Size(240, 20)
		Me.tbTitle.TabIndex = 1
		'
		'lblUserName
		'
		Me.lblUserName.Location = New System.Drawing.Point(16, 51)
		Me.lblUserName.Name = "lblUserName"
		Me.lblUserName.Size = New System.Drawing.Size(64, 16)
		Me.lblUserName.TabIndex = 2
		Me.lblUserName.Text = "Username"
		'
		'tbUserName
		'
		Me.tbUserName.Location = New System.Drawing.Point(88, 48)
		Me.tbUserName.Name = "tbUserName"
		Me.tbUserName.Size = New System.Drawing.Size(240, 20)
		Me.tbUserName.TabIndex = 3
		'
		'lblPassword
		'
		Me.lblPassword.Location = New System.Drawing.Point(16, 83)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.Size = New System.Drawing.Size(64, 16)
		Me.lblPassword.TabIndex = 4
		Me.lblPassword.Text = "Password"
		'
		'tbPassword
		'
		Me.tbPassword.Location = New System.Drawing.Point(88, 80)
		Me.tbPassword.Name = "tbPassword"
		Me.tbPassword.Size = New System.Drawing.Size(240, 20)
		Me.tbPassword.TabIndex = 5
		'
		'lblUrl
		'
		Me.lblUrl.Location = New System.Drawing.Point(16, 115)
		Me.lblUrl.Name = "lblUrl"
		Me.lblUrl.Size = New System.Drawing.Size(64, 16)
		Me.lblUrl.TabIndex = 6
		Me.lblUrl.Text = "URL"
		'
		'tbUrl
		'
		Me.tbUrl.Location = New System.Drawing.Point(88, 112)
		Me.tbUrl.Name = "tbUrl"
		Me.tbUrl.Size = New System.Drawing.Size(240, 20)
		Me.tbUrl.TabIndex = 7
		'
		'btOK
		'
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btOK.Location = New System.Drawing.Point(288, 152)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(40, 24)
		Me.btOK.TabIndex = 8
		Me.btOK.Text = "OK"
		'
		'btCancel
		'
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btCancel.Location = New System.Drawing.Point(232, 152)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(48, 24)
		Me.btCancel.TabIndex = 9
		Me.btCancel.Text = "Cancel"
		'
		'FormAddEdit
		'
		Me.AcceptButton = Me.btOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(346, 192)
		Me.Controls.Add(Me.lblTitle)
		Me.Controls.Add(Me.tbTitle)
		Me.Controls.Add(Me.lblUserName)
		Me.Controls.Add(Me.tbUserName)
		Me.Controls.Add(Me.lblPassword)
		Me.Controls.Add(Me.tbPassword)
		Me.Controls.Add(Me.lblUrl)
		Me.Controls.Add(Me.tbUrl)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormAddEdit"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Add"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
