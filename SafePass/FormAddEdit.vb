''' <summary>
''' Dialog for one entry's Title, Username, Password and URL; OK and Cancel end it. The caller checks
''' the values.
''' </summary>
Public Class FormAddEdit
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
End Class
