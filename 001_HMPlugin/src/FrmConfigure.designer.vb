Partial Class FrmConfigure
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CheckTime As System.Windows.Forms.TextBox
    Friend WithEvents RadioCustomSeconds As System.Windows.Forms.RadioButton
    Friend WithEvents Radio2hours As System.Windows.Forms.RadioButton
    Friend WithEvents Radio6hours As System.Windows.Forms.RadioButton
    Friend WithEvents Radio1day As System.Windows.Forms.RadioButton
    Friend WithEvents Radio1hour As System.Windows.Forms.RadioButton
    Friend WithEvents Radio30minutes As System.Windows.Forms.RadioButton
    Friend WithEvents Radio10minutes As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuItem_Browse As System.Windows.Forms.MenuItem
    Friend WithEvents chkSMSNotify As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem_Edit As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuItem_Disable As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Enable As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenuUrl As System.Windows.Forms.ContextMenu
    Friend WithEvents btnRemoveAll As System.Windows.Forms.Button
    Friend WithEvents MenuItem_Remove As System.Windows.Forms.MenuItem
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btn_proxy As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnDisableAll As System.Windows.Forms.Button
    Friend WithEvents btnEnableAll As System.Windows.Forms.Button
    Friend WithEvents ListBoxUrls As DotNetRemoting.DotNetListBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmConfigure))
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.CheckTime = New System.Windows.Forms.TextBox
        Me.RadioCustomSeconds = New System.Windows.Forms.RadioButton
        Me.Radio2hours = New System.Windows.Forms.RadioButton
        Me.Radio6hours = New System.Windows.Forms.RadioButton
        Me.Radio1day = New System.Windows.Forms.RadioButton
        Me.Radio1hour = New System.Windows.Forms.RadioButton
        Me.Radio30minutes = New System.Windows.Forms.RadioButton
        Me.Radio10minutes = New System.Windows.Forms.RadioButton
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.ContextMenuUrl = New System.Windows.Forms.ContextMenu
        Me.MenuItem_Enable = New System.Windows.Forms.MenuItem
        Me.MenuItem_Disable = New System.Windows.Forms.MenuItem
        Me.MenuItem_Edit = New System.Windows.Forms.MenuItem
        Me.MenuItem_Remove = New System.Windows.Forms.MenuItem
        Me.MenuItem_Browse = New System.Windows.Forms.MenuItem
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRemoveAll = New System.Windows.Forms.Button
        Me.btnDisableAll = New System.Windows.Forms.Button
        Me.btnEnableAll = New System.Windows.Forms.Button
        Me.ListBoxUrls = New DotNetRemoting.DotNetListBox
        Me.btn_proxy = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.chkSMSNotify = New System.Windows.Forms.CheckBox
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBox1
        '
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBox1.Location = New System.Drawing.Point(40, 216)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "Check Enabled"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label35)
        Me.GroupBox3.Controls.Add(Me.CheckTime)
        Me.GroupBox3.Controls.Add(Me.RadioCustomSeconds)
        Me.GroupBox3.Controls.Add(Me.Radio2hours)
        Me.GroupBox3.Controls.Add(Me.Radio6hours)
        Me.GroupBox3.Controls.Add(Me.Radio1day)
        Me.GroupBox3.Controls.Add(Me.Radio1hour)
        Me.GroupBox3.Controls.Add(Me.Radio30minutes)
        Me.GroupBox3.Controls.Add(Me.Radio10minutes)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(176, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(184, 256)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Frequency"
        '
        'Label35
        '
        Me.Label35.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label35.Location = New System.Drawing.Point(124, 214)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(48, 16)
        Me.Label35.TabIndex = 17
        Me.Label35.Text = "Seconds"
        '
        'CheckTime
        '
        Me.CheckTime.Location = New System.Drawing.Point(12, 214)
        Me.CheckTime.Name = "CheckTime"
        Me.CheckTime.Size = New System.Drawing.Size(104, 20)
        Me.CheckTime.TabIndex = 16
        Me.CheckTime.Text = "TextBox2"
        '
        'RadioCustomSeconds
        '
        Me.RadioCustomSeconds.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioCustomSeconds.Location = New System.Drawing.Point(12, 182)
        Me.RadioCustomSeconds.Name = "RadioCustomSeconds"
        Me.RadioCustomSeconds.Size = New System.Drawing.Size(88, 16)
        Me.RadioCustomSeconds.TabIndex = 15
        Me.RadioCustomSeconds.Text = "Custom"
        '
        'Radio2hours
        '
        Me.Radio2hours.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio2hours.Location = New System.Drawing.Point(12, 94)
        Me.Radio2hours.Name = "Radio2hours"
        Me.Radio2hours.Size = New System.Drawing.Size(104, 16)
        Me.Radio2hours.TabIndex = 14
        Me.Radio2hours.Text = "2 Hours"
        '
        'Radio6hours
        '
        Me.Radio6hours.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio6hours.Location = New System.Drawing.Point(12, 118)
        Me.Radio6hours.Name = "Radio6hours"
        Me.Radio6hours.Size = New System.Drawing.Size(104, 16)
        Me.Radio6hours.TabIndex = 13
        Me.Radio6hours.Text = "6 Hours"
        '
        'Radio1day
        '
        Me.Radio1day.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio1day.Location = New System.Drawing.Point(12, 142)
        Me.Radio1day.Name = "Radio1day"
        Me.Radio1day.Size = New System.Drawing.Size(104, 16)
        Me.Radio1day.TabIndex = 12
        Me.Radio1day.Text = "1 Day"
        '
        'Radio1hour
        '
        Me.Radio1hour.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio1hour.Location = New System.Drawing.Point(12, 70)
        Me.Radio1hour.Name = "Radio1hour"
        Me.Radio1hour.Size = New System.Drawing.Size(104, 16)
        Me.Radio1hour.TabIndex = 11
        Me.Radio1hour.Text = "1 Hour"
        '
        'Radio30minutes
        '
        Me.Radio30minutes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio30minutes.Location = New System.Drawing.Point(12, 46)
        Me.Radio30minutes.Name = "Radio30minutes"
        Me.Radio30minutes.Size = New System.Drawing.Size(104, 16)
        Me.Radio30minutes.TabIndex = 10
        Me.Radio30minutes.Text = "30 Minutes"
        '
        'Radio10minutes
        '
        Me.Radio10minutes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio10minutes.Location = New System.Drawing.Point(12, 22)
        Me.Radio10minutes.Name = "Radio10minutes"
        Me.Radio10minutes.Size = New System.Drawing.Size(104, 16)
        Me.Radio10minutes.TabIndex = 9
        Me.Radio10minutes.Text = "10 Minutes"
        '
        'CheckBox2
        '
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBox2.Location = New System.Drawing.Point(40, 240)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.TabIndex = 6
        Me.CheckBox2.Text = "Logging Enabled"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(568, 336)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(115, 25)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Save"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(24, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(136, 56)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Hostname"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Location = New System.Drawing.Point(8, 24)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(120, 20)
        Me.TextBox1.TabIndex = 10
        Me.TextBox1.Text = ""
        '
        'ContextMenuUrl
        '
        Me.ContextMenuUrl.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem_Enable, Me.MenuItem_Disable, Me.MenuItem_Edit, Me.MenuItem_Remove, Me.MenuItem_Browse})
        '
        'MenuItem_Enable
        '
        Me.MenuItem_Enable.Index = 0
        Me.MenuItem_Enable.Text = "Enable"
        '
        'MenuItem_Disable
        '
        Me.MenuItem_Disable.Index = 1
        Me.MenuItem_Disable.Text = "Disable"
        '
        'MenuItem_Edit
        '
        Me.MenuItem_Edit.Index = 2
        Me.MenuItem_Edit.Text = "Edit"
        '
        'MenuItem_Remove
        '
        Me.MenuItem_Remove.Index = 3
        Me.MenuItem_Remove.Text = "Remove"
        '
        'MenuItem_Browse
        '
        Me.MenuItem_Browse.Index = 4
        Me.MenuItem_Browse.Text = "Browse"
        '
        'btnAdd
        '
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAdd.Location = New System.Drawing.Point(16, 192)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(80, 25)
        Me.btnAdd.TabIndex = 11
        Me.btnAdd.Text = "Add"
        '
        'btnRemoveAll
        '
        Me.btnRemoveAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemoveAll.Location = New System.Drawing.Point(16, 232)
        Me.btnRemoveAll.Name = "btnRemoveAll"
        Me.btnRemoveAll.Size = New System.Drawing.Size(80, 25)
        Me.btnRemoveAll.TabIndex = 13
        Me.btnRemoveAll.Text = "Remove All"
        '
        'btnDisableAll
        '
        Me.btnDisableAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDisableAll.Location = New System.Drawing.Point(208, 232)
        Me.btnDisableAll.Name = "btnDisableAll"
        Me.btnDisableAll.Size = New System.Drawing.Size(80, 25)
        Me.btnDisableAll.TabIndex = 15
        Me.btnDisableAll.Text = "Disable All"
        '
        'btnEnableAll
        '
        Me.btnEnableAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEnableAll.Location = New System.Drawing.Point(208, 192)
        Me.btnEnableAll.Name = "btnEnableAll"
        Me.btnEnableAll.Size = New System.Drawing.Size(80, 25)
        Me.btnEnableAll.TabIndex = 16
        Me.btnEnableAll.Text = "Enable All"
        '
        'ListBoxUrls
        '
        Me.ListBoxUrls.ContextMenu = Me.ContextMenuUrl
        Me.ListBoxUrls.HighLightColor = System.Drawing.Color.FromArgb(CType(235, Byte), CType(237, Byte), CType(249, Byte))
        Me.ListBoxUrls.IconImageList = Nothing
        Me.ListBoxUrls.Location = New System.Drawing.Point(16, 24)
        Me.ListBoxUrls.Name = "ListBoxUrls"
        Me.ListBoxUrls.Size = New System.Drawing.Size(280, 160)
        Me.ListBoxUrls.TabIndex = 20
        '
        'btn_proxy
        '
        Me.btn_proxy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_proxy.Location = New System.Drawing.Point(392, 336)
        Me.btn_proxy.Name = "btn_proxy"
        Me.btn_proxy.Size = New System.Drawing.Size(115, 25)
        Me.btn_proxy.TabIndex = 21
        Me.btn_proxy.Text = "Proxy Settings"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ListBoxUrls)
        Me.GroupBox2.Controls.Add(Me.btnAdd)
        Me.GroupBox2.Controls.Add(Me.btnRemoveAll)
        Me.GroupBox2.Controls.Add(Me.btnDisableAll)
        Me.GroupBox2.Controls.Add(Me.btnEnableAll)
        Me.GroupBox2.Location = New System.Drawing.Point(376, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(312, 296)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Url to check"
        '
        'CheckBox3
        '
        Me.CheckBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBox3.Location = New System.Drawing.Point(40, 264)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.TabIndex = 24
        Me.CheckBox3.Text = "Notify Enabled"
        '
        'chkSMSNotify
        '
        Me.chkSMSNotify.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSMSNotify.Location = New System.Drawing.Point(40, 288)
        Me.chkSMSNotify.Name = "chkSMSNotify"
        Me.chkSMSNotify.Size = New System.Drawing.Size(128, 24)
        Me.chkSMSNotify.TabIndex = 25
        Me.chkSMSNotify.Text = "SMS Notify Enabled"
        '
        'FrmConfigure
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(712, 414)
        Me.Controls.Add(Me.chkSMSNotify)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btn_proxy)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmConfigure"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Check Http Configuration"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
