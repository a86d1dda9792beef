<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPassword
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
	Friend WithEvents tbPassword As System.Windows.Forms.TextBox
	Friend WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents btCancel As System.Windows.Forms.Button
	Friend WithEvents hpPassword As System.Windows.Forms.HelpProvider
	Friend WithEvents gbPassword As System.Windows.Forms.GroupBox

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.tbPassword = New System.Windows.Forms.TextBox
		Me.btOK = New System.Windows.Forms.Button
		Me.btCancel = New System.Windows.Forms.Button
		Me.hpPassword = New System.Windows.Forms.HelpProvider
		Me.gbPassword = New System.Windows.Forms.GroupBox
		Me.gbPassword.SuspendLayout()
		Me.SuspendLayout()
		'
		'tbPassword
		'
		Me.tbPassword.Location = New System.Drawing.Point(16, 24)
		Me.tbPassword.Name = "tbPassword"
		Me.tbPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(8226)
		Me.tbPassword.Size = New System.Drawing.Size(192, 20)
		Me.tbPassword.TabIndex = 1
		Me.tbPassword.Text = ""
		'
		'btOK
		'
		Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btOK.Location = New System.Drawing.Point(200, 88)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(40, 24)
		Me.btOK.TabIndex = 1
		Me.btOK.Text = "OK"
		'
		'btCancel
		'
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btCancel.Location = New System.Drawing.Point(144, 88)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(48, 24)
		Me.btCancel.TabIndex = 2
		Me.btCancel.Text = "Cancel"
		'
		'gbPassword
		'
		Me.gbPassword.Controls.Add(Me.tbPassword)
		Me.gbPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.gbPassword.Location = New System.Drawing.Point(16, 16)
		Me.gbPassword.Name = "gbPassword"
		Me.gbPassword.Size = New System.Drawing.Size(224, 64)
		Me.gbPassword.TabIndex = 0
		Me.gbPassword.TabStop = False
		Me.gbPassword.Text = "Enter password"
		'
		'FormPassword
		'
		Me.AcceptButton = Me.btOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(258, 128)
		Me.Controls.Add(Me.gbPassword)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormPassword"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Password"
		Me.gbPassword.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
