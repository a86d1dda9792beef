Imports System.Reflection

Public Class FormAbout
    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub llSafePass_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSafePass.LinkClicked

        FormMain.OpenURL(Me.llSafePass.Text, "", "")

    End Sub

    Private Sub FormAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Program version
        Me.lSafePass.Text = Application.ProductName & " " & Application.ProductVersion.Substring(0, Application.ProductVersion.LastIndexOf("."))
        Dim bmp As Bitmap = New Bitmap(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SafePass.SafePass.bmp"))
        bmp.MakeTransparent(Color.White)
        Me.pbLogo.Image = bmp
        Me.tbInfo.Text = "SafePass stores and encrypts all your passwords using the 256-bit AES encryption algoritm (Rijndael)."
        ' Make links clickable
        ' Swaps the default link for one spanning the whole label text, with the address as its
        ' link data.
        Me.llSafePass.Links.Remove(llSafePass.Links(0))
        Me.llSafePass.Links.Add(0, Me.llSafePass.Text.Length, "https://www.safepass.example/safepass")
        ' Create CheckVersion Class passing process for callback & callback function to call
        cv = New CheckVersion(lblLatestVersion, New CheckVersion.UpdateDelegate(AddressOf CheckVersionResponseHandler))
    End Sub

    Private cv As CheckVersion
    Private blnFirstActivated As Boolean = False


    ''' <summary>
    ''' Activated fires every time the box regains focus, so the flag makes sure only one version
    ''' request is sent.
    ''' </summary>
    Private Sub FormAbout_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Check for new version when window is first activated
        If blnFirstActivated = False Then
            ' cv was created in Load, which runs before the first Activated.
            ' Query web server for new version
            cv.Start()
            lblLatestVersion.Text = "Receiving..."
        End If
        blnFirstActivated = True
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Control.Invoke, so the label can be set directly. Errors and
    ''' timeouts are shown the same way.
    ''' </summary>
    Private Sub CheckVersionResponseHandler(ByVal strVersion As String, ByVal blnError As Boolean, ByVal blnTimeout As Boolean)
        ' Web Response handle
        If blnError = True Or blnTimeout = True Then
            lblLatestVersion.Text = "Query failed"
        Else
            lblLatestVersion.Text = strVersion
        End If
    End Sub

End Class
