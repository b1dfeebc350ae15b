Partial Class AddURL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btn_saveURL As System.Windows.Forms.Button
    Friend WithEvents CBStatus As System.Windows.Forms.CheckBox
    Friend WithEvents PortNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents Labelhttp As System.Windows.Forms.Label
    Friend WithEvents URLTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AddURL))
        Me.PortNumber = New System.Windows.Forms.NumericUpDown
        Me.CBStatus = New System.Windows.Forms.CheckBox
        Me.btn_saveURL = New System.Windows.Forms.Button
        Me.Labelhttp = New System.Windows.Forms.Label
        Me.URLTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        CType(Me.PortNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PortNumber
        '
        Me.PortNumber.Location = New System.Drawing.Point(288, 24)
        Me.PortNumber.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.PortNumber.Name = "PortNumber"
        Me.PortNumber.Size = New System.Drawing.Size(48, 20)
        Me.PortNumber.TabIndex = 1
        Me.PortNumber.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'CBStatus
        '
        Me.CBStatus.Checked = True
        Me.CBStatus.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CBStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CBStatus.Location = New System.Drawing.Point(16, 64)
        Me.CBStatus.Name = "CBStatus"
        Me.CBStatus.TabIndex = 2
        Me.CBStatus.Text = "Enable"
        '
        'btn_saveURL
        '
        Me.btn_saveURL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_saveURL.Location = New System.Drawing.Point(368, 8)
        Me.btn_saveURL.Name = "btn_saveURL"
        Me.btn_saveURL.Size = New System.Drawing.Size(96, 96)
        Me.btn_saveURL.TabIndex = 3
        Me.btn_saveURL.Text = "Insert"
        '
        'Labelhttp
        '
        Me.Labelhttp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Labelhttp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Labelhttp.Location = New System.Drawing.Point(16, 24)
        Me.Labelhttp.Name = "Labelhttp"
        Me.Labelhttp.Size = New System.Drawing.Size(56, 16)
        Me.Labelhttp.TabIndex = 4
        Me.Labelhttp.Text = "http://"
        '
        'URLTextBox
        '
        Me.URLTextBox.Location = New System.Drawing.Point(72, 24)
        Me.URLTextBox.Name = "URLTextBox"
        Me.URLTextBox.Size = New System.Drawing.Size(200, 20)
        Me.URLTextBox.TabIndex = 5
        Me.URLTextBox.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Labelhttp)
        Me.GroupBox1.Controls.Add(Me.URLTextBox)
        Me.GroupBox1.Controls.Add(Me.PortNumber)
        Me.GroupBox1.Controls.Add(Me.CBStatus)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(344, 96)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Url"
        '
        'AddURL
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(480, 118)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btn_saveURL)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AddURL"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AddURL"
        CType(Me.PortNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
