<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInputCdKey
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblHeader As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtCDKey As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInputCdKey))
        Me.txtCDKey = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnRegister = New System.Windows.Forms.Button
        Me.dlgFile = New System.Windows.Forms.OpenFileDialog
        Me.grpProxy = New System.Windows.Forms.GroupBox
        Me.lblDomain = New System.Windows.Forms.Label
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtpassword = New System.Windows.Forms.TextBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.txtUser = New System.Windows.Forms.TextBox
        Me.chkUseDefault = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtHost = New System.Windows.Forms.TextBox
        Me.chkProxy = New System.Windows.Forms.CheckBox
        Me.lblHeader = New System.Windows.Forms.LinkLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.grpProxy.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtCDKey
        '
        Me.txtCDKey.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCDKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCDKey.Location = New System.Drawing.Point(12, 92)
        Me.txtCDKey.MaxLength = 39
        Me.txtCDKey.Name = "txtCDKey"
        Me.txtCDKey.Size = New System.Drawing.Size(440, 20)
        Me.txtCDKey.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 332)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 5)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(372, 343)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'btnRegister
        '
        Me.btnRegister.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRegister.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnRegister.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegister.Location = New System.Drawing.Point(286, 343)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(80, 24)
        Me.btnRegister.TabIndex = 8
        Me.btnRegister.Text = "Register"
        '
        'grpProxy
        '
        Me.grpProxy.Controls.Add(Me.lblDomain)
        Me.grpProxy.Controls.Add(Me.txtDomain)
        Me.grpProxy.Controls.Add(Me.lblPassword)
        Me.grpProxy.Controls.Add(Me.txtpassword)
        Me.grpProxy.Controls.Add(Me.lblUser)
        Me.grpProxy.Controls.Add(Me.txtUser)
        Me.grpProxy.Controls.Add(Me.chkUseDefault)
        Me.grpProxy.Controls.Add(Me.Label2)
        Me.grpProxy.Controls.Add(Me.txtPort)
        Me.grpProxy.Controls.Add(Me.Label1)
        Me.grpProxy.Controls.Add(Me.txtHost)
        Me.grpProxy.Enabled = False
        Me.grpProxy.Location = New System.Drawing.Point(12, 140)
        Me.grpProxy.Name = "grpProxy"
        Me.grpProxy.Size = New System.Drawing.Size(440, 184)
        Me.grpProxy.TabIndex = 22
        Me.grpProxy.TabStop = False
        '
        'lblDomain
        '
        Me.lblDomain.Enabled = False
        Me.lblDomain.Location = New System.Drawing.Point(64, 152)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(80, 24)
        Me.lblDomain.TabIndex = 22
        Me.lblDomain.Text = "Domain"
        '
        'txtDomain
        '
        Me.txtDomain.Enabled = False
        Me.txtDomain.Location = New System.Drawing.Point(144, 152)
        Me.txtDomain.Name = "txtDomain"
        Me.txtDomain.Size = New System.Drawing.Size(280, 20)
        Me.txtDomain.TabIndex = 21
        '
        'lblPassword
        '
        Me.lblPassword.Enabled = False
        Me.lblPassword.Location = New System.Drawing.Point(64, 128)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(80, 24)
        Me.lblPassword.TabIndex = 20
        Me.lblPassword.Text = "Password"
        '
        'txtpassword
        '
        Me.txtpassword.Enabled = False
        Me.txtpassword.Location = New System.Drawing.Point(144, 128)
        Me.txtpassword.Name = "txtpassword"
        Me.txtpassword.Size = New System.Drawing.Size(280, 20)
        Me.txtpassword.TabIndex = 19
        '
        'lblUser
        '
        Me.lblUser.Enabled = False
        Me.lblUser.Location = New System.Drawing.Point(64, 104)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(80, 24)
        Me.lblUser.TabIndex = 18
        Me.lblUser.Text = "User Name"
        '
        'txtUser
        '
        Me.txtUser.Enabled = False
        Me.txtUser.Location = New System.Drawing.Point(144, 104)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(280, 20)
        Me.txtUser.TabIndex = 17
        '
        'chkUseDefault
        '
        Me.chkUseDefault.Checked = True
        Me.chkUseDefault.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseDefault.Location = New System.Drawing.Point(16, 72)
        Me.chkUseDefault.Name = "chkUseDefault"
        Me.chkUseDefault.Size = New System.Drawing.Size(168, 24)
        Me.chkUseDefault.TabIndex = 16
        Me.chkUseDefault.Text = "Use default credentials"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 24)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Proxy Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(200, 48)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(224, 20)
        Me.txtPort.TabIndex = 14
        Me.txtPort.Text = "8080"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(176, 24)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Proxy Server IP Address/Name"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(200, 24)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(224, 20)
        Me.txtHost.TabIndex = 12
        '
        'chkProxy
        '
        Me.chkProxy.Location = New System.Drawing.Point(12, 118)
        Me.chkProxy.Name = "chkProxy"
        Me.chkProxy.Size = New System.Drawing.Size(432, 16)
        Me.chkProxy.TabIndex = 23
        Me.chkProxy.Text = "I am behind a firewall and need to specify proxy settings to connect to the Inter" & _
            "net"
        '
        'lblHeader
        '
        Me.lblHeader.LinkArea = New System.Windows.Forms.LinkArea(149, 40)
        Me.lblHeader.Location = New System.Drawing.Point(100, 13)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(348, 73)
        Me.lblHeader.TabIndex = 24
        Me.lblHeader.TabStop = True
        Me.lblHeader.Text = resources.GetString("lblHeader.Text")
        Me.lblHeader.UseCompatibleTextRendering = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.logo
        Me.PictureBox1.Location = New System.Drawing.Point(13, 13)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(73, 73)
        Me.PictureBox1.TabIndex = 25
        Me.PictureBox1.TabStop = False
        '
        'frmInputCdKey
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(461, 373)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.chkProxy)
        Me.Controls.Add(Me.grpProxy)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtCDKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInputCdKey"
        Me.ShowIcon = False
        Me.Text = ".NET txtReader for Text Files Registration"
        Me.TopMost = True
        Me.grpProxy.ResumeLayout(False)
        Me.grpProxy.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dlgFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents grpProxy As System.Windows.Forms.GroupBox
    Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtpassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents chkUseDefault As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
End Class
