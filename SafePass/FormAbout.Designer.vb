<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAbout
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

    Friend WithEvents gbAbout As System.Windows.Forms.GroupBox
    Friend WithEvents llSafePass As System.Windows.Forms.LinkLabel
    Friend WithEvents lSafePass As System.Windows.Forms.Label
    Friend WithEvents gbInfo As System.Windows.Forms.GroupBox
    Friend WithEvents tbInfo As System.Windows.Forms.TextBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents gbVersion As System.Windows.Forms.GroupBox
    Friend WithEvents lblLatestVersion As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbAbout = New System.Windows.Forms.GroupBox()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.lSafePass = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.llSafePass = New System.Windows.Forms.LinkLabel()
        Me.gbInfo = New System.Windows.Forms.GroupBox()
        Me.tbInfo = New System.Windows.Forms.TextBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.lblLatestVersion = New System.Windows.Forms.Label()
        Me.gbVersion = New System.Windows.Forms.GroupBox()
        Me.gbAbout.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbInfo.SuspendLayout()
        Me.gbVersion.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbAbout
        '
        Me.gbAbout.Controls.Add(Me.pbLogo)
        Me.gbAbout.Controls.Add(Me.lSafePass)
        Me.gbAbout.Controls.Add(Me.lblCopyright)
        Me.gbAbout.Controls.Add(Me.llSafePass)
        Me.gbAbout.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbAbout.Location = New System.Drawing.Point(16, 16)
        Me.gbAbout.Name = "gbAbout"
        Me.gbAbout.Size = New System.Drawing.Size(256, 112)
        Me.gbAbout.TabIndex = 1
        Me.gbAbout.TabStop = False
        '
        'pbLogo
        '
        Me.pbLogo.Location = New System.Drawing.Point(8, 24)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(70, 70)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbLogo.TabIndex = 3
        Me.pbLogo.TabStop = False
        '
        'lSafePass
        '
        Me.lSafePass.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSafePass.Location = New System.Drawing.Point(88, 32)
        Me.lSafePass.Name = "lSafePass"
        Me.lSafePass.Size = New System.Drawing.Size(160, 24)
        Me.lSafePass.TabIndex = 2
        Me.lSafePass.Text = "SafePass"
        Me.lSafePass.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.Location = New System.Drawing.Point(88, 56)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(160, 16)
        Me.lblCopyright.TabIndex = 4
        Me.lblCopyright.Text = "©2021 Alex Morgan"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'llSafePass
        '
        Me.llSafePass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.llSafePass.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llSafePass.Location = New System.Drawing.Point(88, 80)
        Me.llSafePass.Name = "llSafePass"
        Me.llSafePass.Size = New System.Drawing.Size(160, 16)
        Me.llSafePass.TabIndex = 2
        Me.llSafePass.TabStop = True
        Me.llSafePass.Text = "https://www.safepass.example/safepass"
        '
        'gbInfo
        '
        Me.gbInfo.Controls.Add(Me.tbInfo)
        Me.gbInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbInfo.Location = New System.Drawing.Point(16, 144)
        Me.gbInfo.Name = "gbInfo"
        Me.gbInfo.Size = New System.Drawing.Size(256, 88)
        Me.gbInfo.TabIndex = 2
        Me.gbInfo.TabStop = False
        '
        'tbInfo
        '
        Me.tbInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbInfo.Location = New System.Drawing.Point(8, 24)
        Me.tbInfo.Multiline = True
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.ReadOnly = True
        Me.tbInfo.Size = New System.Drawing.Size(240, 56)
        Me.tbInfo.TabIndex = 0
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOK.Location = New System.Drawing.Point(216, 256)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(56, 32)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "OK"
        '
        'lblLatestVersion
        '
        Me.lblLatestVersion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLatestVersion.Location = New System.Drawing.Point(8, 16)
        Me.lblLatestVersion.Name = "lblLatestVersion"
        Me.lblLatestVersion.Size = New System.Drawing.Size(72, 16)
        Me.lblLatestVersion.TabIndex = 3
        Me.lblLatestVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gbVersion
        '
        Me.gbVersion.Controls.Add(Me.lblLatestVersion)
        Me.gbVersion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbVersion.Location = New System.Drawing.Point(16, 248)
        Me.gbVersion.Name = "gbVersion"
        Me.gbVersion.Size = New System.Drawing.Size(88, 40)
        Me.gbVersion.TabIndex = 4
        Me.gbVersion.TabStop = False
        Me.gbVersion.Text = "Latest version"
        '
        'FormAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(290, 304)
        Me.Controls.Add(Me.gbVersion)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbInfo)
        Me.Controls.Add(Me.gbAbout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAbout"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        Me.gbAbout.ResumeLayout(False)
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInfo.ResumeLayout(False)
        Me.gbInfo.PerformLayout()
        Me.gbVersion.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
