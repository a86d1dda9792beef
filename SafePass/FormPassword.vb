''' <summary>
''' Password prompt dialog that will not close with OK while the box is empty. The second
''' constructor sets the caption and a flag that the Load handler reads later to attach a help text
''' to the password box and show the title-bar help button.
''' </summary>
Public Class FormPassword
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Private blnHelpEnabled As Boolean = False

#End Region

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Public Sub New(ByVal blnShowHelp As Boolean, Optional ByVal strTitle As String = "Password")
		Me.New()
		Me.Text = strTitle
		Me.blnHelpEnabled = blnShowHelp
	End Sub

	Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
		' An empty box keeps the dialog open and selects the box so the user can retype straight
		' away.
		If tbPassword.Text.Length = 0 Then
			MessageBox.Show("Enter a password.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			tbPassword.Focus()
			tbPassword.SelectAll()
		Else
			Me.DialogResult = DialogResult.OK
			Me.Close()
		End If
	End Sub

	Private Sub FormPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim strHelp As String = "The file will be encrypted and its content cannot be restored if you lose this password. For increased safety, enter a alphanumerical password with at least 8 characters."
		If Me.blnHelpEnabled Then
			Me.hpPassword.SetHelpString(Me.tbPassword, strHelp)
			Me.HelpButton = True
		End If
		Me.TopMost = True
	End Sub
End Class
