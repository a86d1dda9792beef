Public Class FormNewVersion


    ''' <summary>
    ''' This keeps the designer's placeholder "X.X.X" text; only the strVersion overload fills in a
    ''' version.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    '-----------------------------------------------------------------------------
    '  Function .....: Sub New(strVersion As String)
    '-----------------------------------------------------------------------------
    Public Sub New(strVersion As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        tbNewVersion.Text = "SafePass " + strVersion + " is now available. Download it here:"

    End Sub


    Private Sub llSafePass_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSafePass.LinkClicked

        ' The browser opens the label's visible text, so editing the link text also changes the
        ' target address.
        FormMain.OpenURL(llSafePass.Text, "", "")

    End Sub

    '-----------------------------------------------------------------------------
    '  Function .....: btOK_Click
    '-----------------------------------------------------------------------------
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click

        ' ShowDialog returns OK; Enter triggers this too, as btOK is AcceptButton.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub FormNewVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub



End Class
