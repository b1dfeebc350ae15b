<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class proxyfrm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GB_Credentials As System.Windows.Forms.GroupBox
    Friend WithEvents Password As System.Windows.Forms.TextBox
    Friend WithEvents Username As System.Windows.Forms.TextBox
    Friend WithEvents lbl_username As System.Windows.Forms.Label
    Friend WithEvents lbl_password As System.Windows.Forms.Label
    Friend WithEvents chkbox_auth As System.Windows.Forms.CheckBox
    Friend WithEvents btn_save As System.Windows.Forms.Button
    Friend WithEvents Port As System.Windows.Forms.TextBox
    Friend WithEvents Address As System.Windows.Forms.TextBox
    Friend WithEvents lbl_proxyport As System.Windows.Forms.Label
    Friend WithEvents lbl_proxyaddress As System.Windows.Forms.Label
    Friend WithEvents GB_Manually As System.Windows.Forms.GroupBox
    Friend WithEvents GB_ProxyType As System.Windows.Forms.GroupBox
    Friend WithEvents RB_None As System.Windows.Forms.RadioButton
    Friend WithEvents RB_BrowserSettings As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Manually As System.Windows.Forms.RadioButton

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(proxyfrm))
        Me.GB_Credentials = New System.Windows.Forms.GroupBox
        Me.Password = New System.Windows.Forms.TextBox
        Me.Username = New System.Windows.Forms.TextBox
        Me.lbl_username = New System.Windows.Forms.Label
        Me.lbl_password = New System.Windows.Forms.Label
        Me.chkbox_auth = New System.Windows.Forms.CheckBox
        Me.btn_save = New System.Windows.Forms.Button
        Me.Port = New System.Windows.Forms.TextBox
        Me.Address = New System.Windows.Forms.TextBox
        Me.lbl_proxyport = New System.Windows.Forms.Label
        Me.lbl_proxyaddress = New System.Windows.Forms.Label
        Me.GB_Manually = New System.Windows.Forms.GroupBox
        Me.GB_ProxyType = New System.Windows.Forms.GroupBox
        Me.RB_Manually = New System.Windows.Forms.RadioButton
        Me.RB_BrowserSettings = New System.Windows.Forms.RadioButton
        Me.RB_None = New System.Windows.Forms.RadioButton
        Me.GB_Credentials.SuspendLayout()
        Me.GB_Manually.SuspendLayout()
        Me.GB_ProxyType.SuspendLayout()
        Me.SuspendLayout()
        '
        'GB_Credentials
        '
        Me.GB_Credentials.Controls.Add(Me.Password)
        Me.GB_Credentials.Controls.Add(Me.Username)
        Me.GB_Credentials.Controls.Add(Me.lbl_username)
        Me.GB_Credentials.Controls.Add(Me.lbl_password)
        Me.GB_Credentials.Enabled = False
        Me.GB_Credentials.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_Credentials.Location = New System.Drawing.Point(176, 176)
        Me.GB_Credentials.Name = "GB_Credentials"
        Me.GB_Credentials.Size = New System.Drawing.Size(312, 96)
        Me.GB_Credentials.TabIndex = 17
        Me.GB_Credentials.TabStop = False
        Me.GB_Credentials.Text = "Credentials"
        '
        'Password
        '
        Me.Password.Location = New System.Drawing.Point(136, 64)
        Me.Password.Name = "Password"
        Me.Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Password.Size = New System.Drawing.Size(160, 20)
        Me.Password.TabIndex = 5
        Me.Password.Text = ""
        '
        'Username
        '
        Me.Username.Location = New System.Drawing.Point(136, 32)
        Me.Username.Name = "Username"
        Me.Username.Size = New System.Drawing.Size(160, 20)
        Me.Username.TabIndex = 4
        Me.Username.Text = ""
        '
        'lbl_username
        '
        Me.lbl_username.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lbl_username.Location = New System.Drawing.Point(16, 32)
        Me.lbl_username.Name = "lbl_username"
        Me.lbl_username.Size = New System.Drawing.Size(96, 23)
        Me.lbl_username.TabIndex = 8
        Me.lbl_username.Text = "Username:"
        '
        'lbl_password
        '
        Me.lbl_password.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lbl_password.Location = New System.Drawing.Point(16, 64)
        Me.lbl_password.Name = "lbl_password"
        Me.lbl_password.Size = New System.Drawing.Size(64, 23)
        Me.lbl_password.TabIndex = 10
        Me.lbl_password.Text = "Password:"
        '
        'chkbox_auth
        '
        Me.chkbox_auth.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkbox_auth.Location = New System.Drawing.Point(104, 104)
        Me.chkbox_auth.Name = "chkbox_auth"
        Me.chkbox_auth.TabIndex = 15
        Me.chkbox_auth.Text = "Authenticated"
        '
        'btn_save
        '
        Me.btn_save.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_save.Location = New System.Drawing.Point(296, 312)
        Me.btn_save.Name = "btn_save"
        Me.btn_save.Size = New System.Drawing.Size(152, 23)
        Me.btn_save.TabIndex = 16
        Me.btn_save.Text = "Save"
        '
        'Port
        '
        Me.Port.Location = New System.Drawing.Point(136, 64)
        Me.Port.Name = "Port"
        Me.Port.Size = New System.Drawing.Size(160, 20)
        Me.Port.TabIndex = 14
        Me.Port.Text = ""
        '
        'Address
        '
        Me.Address.Location = New System.Drawing.Point(136, 32)
        Me.Address.Name = "Address"
        Me.Address.Size = New System.Drawing.Size(160, 20)
        Me.Address.TabIndex = 12
        Me.Address.Text = ""
        '
        'lbl_proxyport
        '
        Me.lbl_proxyport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lbl_proxyport.Location = New System.Drawing.Point(16, 64)
        Me.lbl_proxyport.Name = "lbl_proxyport"
        Me.lbl_proxyport.Size = New System.Drawing.Size(96, 23)
        Me.lbl_proxyport.TabIndex = 13
        Me.lbl_proxyport.Text = "Proxy Port:"
        '
        'lbl_proxyaddress
        '
        Me.lbl_proxyaddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lbl_proxyaddress.Location = New System.Drawing.Point(16, 32)
        Me.lbl_proxyaddress.Name = "lbl_proxyaddress"
        Me.lbl_proxyaddress.Size = New System.Drawing.Size(96, 23)
        Me.lbl_proxyaddress.TabIndex = 11
        Me.lbl_proxyaddress.Text = "Proxy Address:"
        '
        'GB_Manually
        '
        Me.GB_Manually.Controls.Add(Me.Address)
        Me.GB_Manually.Controls.Add(Me.lbl_proxyport)
        Me.GB_Manually.Controls.Add(Me.lbl_proxyaddress)
        Me.GB_Manually.Controls.Add(Me.Port)
        Me.GB_Manually.Controls.Add(Me.chkbox_auth)
        Me.GB_Manually.Enabled = False
        Me.GB_Manually.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_Manually.Location = New System.Drawing.Point(176, 16)
        Me.GB_Manually.Name = "GB_Manually"
        Me.GB_Manually.Size = New System.Drawing.Size(312, 144)
        Me.GB_Manually.TabIndex = 21
        Me.GB_Manually.TabStop = False
        Me.GB_Manually.Text = "Manually Settings"
        '
        'GB_ProxyType
        '
        Me.GB_ProxyType.Controls.Add(Me.RB_Manually)
        Me.GB_ProxyType.Controls.Add(Me.RB_BrowserSettings)
        Me.GB_ProxyType.Controls.Add(Me.RB_None)
        Me.GB_ProxyType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_ProxyType.Location = New System.Drawing.Point(16, 16)
        Me.GB_ProxyType.Name = "GB_ProxyType"
        Me.GB_ProxyType.Size = New System.Drawing.Size(144, 152)
        Me.GB_ProxyType.TabIndex = 22
        Me.GB_ProxyType.TabStop = False
        Me.GB_ProxyType.Text = "Proxy Settings"
        '
        'RB_Manually
        '
        Me.RB_Manually.Location = New System.Drawing.Point(16, 112)
        Me.RB_Manually.Name = "RB_Manually"
        Me.RB_Manually.Size = New System.Drawing.Size(110, 25)
        Me.RB_Manually.TabIndex = 2
        Me.RB_Manually.Text = "Manually"
        '
        'RB_BrowserSettings
        '
        Me.RB_BrowserSettings.Location = New System.Drawing.Point(16, 72)
        Me.RB_BrowserSettings.Name = "RB_BrowserSettings"
        Me.RB_BrowserSettings.Size = New System.Drawing.Size(110, 25)
        Me.RB_BrowserSettings.TabIndex = 1
        Me.RB_BrowserSettings.Text = "Browser Settings"
        '
        'RB_None
        '
        Me.RB_None.Location = New System.Drawing.Point(16, 32)
        Me.RB_None.Name = "RB_None"
        Me.RB_None.Size = New System.Drawing.Size(110, 25)
        Me.RB_None.TabIndex = 0
        Me.RB_None.Text = "None"
        '
        'proxyfrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 374)
        Me.Controls.Add(Me.GB_ProxyType)
        Me.Controls.Add(Me.GB_Manually)
        Me.Controls.Add(Me.btn_save)
        Me.Controls.Add(Me.GB_Credentials)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "proxyfrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Proxy Settings"
        Me.GB_Credentials.ResumeLayout(False)
        Me.GB_Manually.ResumeLayout(False)
        Me.GB_ProxyType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
