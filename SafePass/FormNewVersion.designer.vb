Partial Class FormNewVersion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents llSafePass As System.Windows.Forms.LinkLabel
    Friend WithEvents tbNewVersion As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btOK = New System.Windows.Forms.Button
        Me.llSafePass = New System.Windows.Forms.LinkLabel
        Me.tbNewVersion = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btOK
        '
        Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOK.Location = New System.Drawing.Point(272, 72)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(40, 24)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "OK"
        '
        'llSafePass
        '
        Me.llSafePass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.llSafePass.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llSafePass.Location = New System.Drawing.Point(8, 48)
        Me.llSafePass.Name = "llSafePass"
        Me.llSafePass.Size = New System.Drawing.Size(304, 16)
        Me.llSafePass.TabIndex = 3
        Me.llSafePass.TabStop = True
        Me.llSafePass.Text = "https://www.vendor.example/safepass"
        Me.llSafePass.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbNewVersion
        '
        Me.tbNewVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbNewVersion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbNewVersion.Location = New System.Drawing.Point(8, 16)
        Me.tbNewVersion.Multiline = True
        Me.tbNewVersion.Name = "tbNewVersion"
        Me.tbNewVersion.ReadOnly = True
        Me.tbNewVersion.Size = New System.Drawing.Size(304, 24)
        Me.tbNewVersion.TabIndex = 7
        Me.tbNewVersion.Text = "SafePass X.X.X is now available. Download it here:"
        '
        'FormNewVersion
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(322, 104)
        Me.Controls.Add(Me.tbNewVersion)
        Me.Controls.Add(Me.llSafePass)
        Me.Controls.Add(Me.btOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNewVersion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New version"
        Me.ResumeLayout(False)

    End Sub

End Class
