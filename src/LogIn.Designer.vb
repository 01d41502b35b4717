<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogIn
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLoadEvents = New System.Windows.Forms.Label
        Me.btnLogin = New System.Windows.Forms.Button
        Me.lnkChangePassword = New System.Windows.Forms.LinkLabel
        Me.cmbProjects = New System.Windows.Forms.ComboBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.lblUserID = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblProjects = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblLoadEvents
        '
        Me.lblLoadEvents.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblLoadEvents.Font = New System.Drawing.Font("Arial", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadEvents.ForeColor = System.Drawing.Color.DarkGray
        Me.lblLoadEvents.Location = New System.Drawing.Point(12, 340)
        Me.lblLoadEvents.Name = "lblLoadEvents"
        Me.lblLoadEvents.Size = New System.Drawing.Size(269, 17)
        Me.lblLoadEvents.TabIndex = 21
        Me.lblLoadEvents.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnLogin
        '
        Me.btnLogin.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnLogin.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnLogin.Location = New System.Drawing.Point(343, 288)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(55, 22)
        Me.btnLogin.TabIndex = 16
        Me.btnLogin.Text = "&Login"
        '
        'lnkChangePassword
        '
        Me.lnkChangePassword.BackColor = System.Drawing.Color.Transparent
        Me.lnkChangePassword.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkChangePassword.Location = New System.Drawing.Point(127, 313)
        Me.lnkChangePassword.Name = "lnkChangePassword"
        Me.lnkChangePassword.Size = New System.Drawing.Size(98, 12)
        Me.lnkChangePassword.TabIndex = 17
        Me.lnkChangePassword.TabStop = True
        Me.lnkChangePassword.Text = "Change Password"
        Me.lnkChangePassword.Visible = False
        '
        'cmbProjects
        '
        Me.cmbProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProjects.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.cmbProjects.ItemHeight = 13
        Me.cmbProjects.Location = New System.Drawing.Point(316, 256)
        Me.cmbProjects.Name = "cmbProjects"
        Me.cmbProjects.Size = New System.Drawing.Size(127, 21)
        Me.cmbProjects.Sorted = True
        Me.cmbProjects.TabIndex = 15
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtPassword.Location = New System.Drawing.Point(100, 289)
        Me.txtPassword.MaxLength = 20
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(125, 21)
        Me.txtPassword.TabIndex = 14
        '
        'txtUserID
        '
        Me.txtUserID.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.txtUserID.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtUserID.Location = New System.Drawing.Point(100, 256)
        Me.txtUserID.MaxLength = 0
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(125, 21)
        Me.txtUserID.TabIndex = 13
        '
        'lblUserID
        '
        Me.lblUserID.BackColor = System.Drawing.Color.Transparent
        Me.lblUserID.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.lblUserID.ForeColor = System.Drawing.Color.Black
        Me.lblUserID.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUserID.Location = New System.Drawing.Point(30, 256)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(55, 16)
        Me.lblUserID.TabIndex = 18
        Me.lblUserID.Text = "User ID:"
        Me.lblUserID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.lblPassword.ForeColor = System.Drawing.Color.Black
        Me.lblPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPassword.Location = New System.Drawing.Point(22, 292)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(63, 16)
        Me.lblPassword.TabIndex = 19
        Me.lblPassword.Text = "Password:"
        '
        'lblProjects
        '
        Me.lblProjects.BackColor = System.Drawing.Color.Transparent
        Me.lblProjects.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.lblProjects.ForeColor = System.Drawing.Color.Black
        Me.lblProjects.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblProjects.Location = New System.Drawing.Point(255, 259)
        Me.lblProjects.Name = "lblProjects"
        Me.lblProjects.Size = New System.Drawing.Size(55, 20)
        Me.lblProjects.TabIndex = 20
        Me.lblProjects.Text = "Projects:"
        '
        'LogIn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.splash_catalyst_4_0
        Me.ClientSize = New System.Drawing.Size(529, 379)
        Me.Controls.Add(Me.lblLoadEvents)
        Me.Controls.Add(Me.btnLogin)
        Me.Controls.Add(Me.lnkChangePassword)
        Me.Controls.Add(Me.cmbProjects)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblProjects)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "LogIn"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LogIn"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLoadEvents As System.Windows.Forms.Label
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents lnkChangePassword As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbProjects As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblProjects As System.Windows.Forms.Label
End Class
