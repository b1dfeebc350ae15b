<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigure
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TreeViewFileSystem As System.Windows.Forms.TreeView
    Friend WithEvents ButtonAddFilePattern As System.Windows.Forms.Button
    Friend WithEvents ListBoxFilePattern As System.Windows.Forms.ListBox
    Friend WithEvents grpFoldersToCheck As System.Windows.Forms.GroupBox
    Friend WithEvents grpFilePatterns As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonRemoveFilePattern As System.Windows.Forms.Button
    Friend WithEvents chkIncludeSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents grpChangesToCheck As System.Windows.Forms.GroupBox
    Friend WithEvents chkSize As System.Windows.Forms.CheckBox
    Friend WithEvents chkSecuritySettings As System.Windows.Forms.CheckBox
    Friend WithEvents chkLastWrite As System.Windows.Forms.CheckBox
    Friend WithEvents chkLastAccess As System.Windows.Forms.CheckBox
    Friend WithEvents chkFileName As System.Windows.Forms.CheckBox
    Friend WithEvents chkFolderName As System.Windows.Forms.CheckBox
    Friend WithEvents chkCreationTime As System.Windows.Forms.CheckBox
    Friend WithEvents chkAttributes As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonRemoveAllFilePattern As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoggingEnabled As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmConfigure))
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLoggingEnabled = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TreeViewFileSystem = New System.Windows.Forms.TreeView()
        Me.ButtonAddFilePattern = New System.Windows.Forms.Button()
        Me.ListBoxFilePattern = New System.Windows.Forms.ListBox()
        Me.grpFoldersToCheck = New System.Windows.Forms.GroupBox()
        Me.grpFilePatterns = New System.Windows.Forms.GroupBox()
        Me.ButtonRemoveFilePattern = New System.Windows.Forms.Button()
        Me.chkIncludeSubFolders = New System.Windows.Forms.CheckBox()
        Me.grpChangesToCheck = New System.Windows.Forms.GroupBox()
        Me.chkSize = New System.Windows.Forms.CheckBox()
        Me.chkSecuritySettings = New System.Windows.Forms.CheckBox()
        Me.chkLastWrite = New System.Windows.Forms.CheckBox()
        Me.chkLastAccess = New System.Windows.Forms.CheckBox()
        Me.chkFileName = New System.Windows.Forms.CheckBox()
        Me.chkFolderName = New System.Windows.Forms.CheckBox()
        Me.chkCreationTime = New System.Windows.Forms.CheckBox()
        Me.chkAttributes = New System.Windows.Forms.CheckBox()
        Me.ButtonRemoveAllFilePattern = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.grpChangesToCheck.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkEnabled
        '
        Me.chkEnabled.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkEnabled.Location = New System.Drawing.Point(320, 296)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.TabIndex = 5
        Me.chkEnabled.Text = "Check Enabled"
        '
        'chkLoggingEnabled
        '
        Me.chkLoggingEnabled.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkLoggingEnabled.Location = New System.Drawing.Point(440, 296)
        Me.chkLoggingEnabled.Name = "chkLoggingEnabled"
        Me.chkLoggingEnabled.TabIndex = 6
        Me.chkLoggingEnabled.Text = "Logging Enabled"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(392, 328)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 7
        Me.btnSave.Text = "Save"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(40, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(232, 56)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Hostname"
        Me.GroupBox1.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(8, 24)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(216, 20)
        Me.TextBox1.TabIndex = 10
        Me.TextBox1.Text = "localhost"
        Me.TextBox1.Visible = False
        '
        'TreeViewFileSystem
        '
        Me.TreeViewFileSystem.CheckBoxes = True
        Me.TreeViewFileSystem.ImageIndex = -1
        Me.TreeViewFileSystem.Location = New System.Drawing.Point(32, 32)
        Me.TreeViewFileSystem.Name = "TreeViewFileSystem"
        Me.TreeViewFileSystem.SelectedImageIndex = -1
        Me.TreeViewFileSystem.Size = New System.Drawing.Size(216, 296)
        Me.TreeViewFileSystem.Sorted = True
        Me.TreeViewFileSystem.TabIndex = 10
        '
        'ButtonAddFilePattern
        '
        Me.ButtonAddFilePattern.Location = New System.Drawing.Point(472, 40)
        Me.ButtonAddFilePattern.Name = "ButtonAddFilePattern"
        Me.ButtonAddFilePattern.Size = New System.Drawing.Size(72, 23)
        Me.ButtonAddFilePattern.TabIndex = 12
        Me.ButtonAddFilePattern.Text = "Add"
        '
        'ListBoxFilePattern
        '
        Me.ListBoxFilePattern.Location = New System.Drawing.Point(288, 40)
        Me.ListBoxFilePattern.Name = "ListBoxFilePattern"
        Me.ListBoxFilePattern.Size = New System.Drawing.Size(176, 134)
        Me.ListBoxFilePattern.TabIndex = 11
        '
        'grpFoldersToCheck
        '
        Me.grpFoldersToCheck.Location = New System.Drawing.Point(24, 16)
        Me.grpFoldersToCheck.Name = "grpFoldersToCheck"
        Me.grpFoldersToCheck.Size = New System.Drawing.Size(232, 320)
        Me.grpFoldersToCheck.TabIndex = 15
        Me.grpFoldersToCheck.TabStop = False
        Me.grpFoldersToCheck.Text = "Folders to check"
        '
        'grpFilePatterns
        '
        Me.grpFilePatterns.Location = New System.Drawing.Point(280, 16)
        Me.grpFilePatterns.Name = "grpFilePatterns"
        Me.grpFilePatterns.Size = New System.Drawing.Size(280, 168)
        Me.grpFilePatterns.TabIndex = 16
        Me.grpFilePatterns.TabStop = False
        Me.grpFilePatterns.Text = "File Patterns"
        '
        'ButtonRemoveFilePattern
        '
        Me.ButtonRemoveFilePattern.Location = New System.Drawing.Point(472, 82)
        Me.ButtonRemoveFilePattern.Name = "ButtonRemoveFilePattern"
        Me.ButtonRemoveFilePattern.Size = New System.Drawing.Size(72, 23)
        Me.ButtonRemoveFilePattern.TabIndex = 13
        Me.ButtonRemoveFilePattern.Text = "Remove"
        '
        'chkIncludeSubFolders
        '
        Me.chkIncludeSubFolders.Location = New System.Drawing.Point(24, 336)
        Me.chkIncludeSubFolders.Name = "chkIncludeSubFolders"
        Me.chkIncludeSubFolders.Size = New System.Drawing.Size(120, 24)
        Me.chkIncludeSubFolders.TabIndex = 18
        Me.chkIncludeSubFolders.Text = "Include subfolders"
        '
        'grpChangesToCheck
        '
        Me.grpChangesToCheck.Controls.Add(Me.chkSize)
        Me.grpChangesToCheck.Controls.Add(Me.chkSecuritySettings)
        Me.grpChangesToCheck.Controls.Add(Me.chkLastWrite)
        Me.grpChangesToCheck.Controls.Add(Me.chkLastAccess)
        Me.grpChangesToCheck.Controls.Add(Me.chkFileName)
        Me.grpChangesToCheck.Controls.Add(Me.chkFolderName)
        Me.grpChangesToCheck.Controls.Add(Me.chkCreationTime)
        Me.grpChangesToCheck.Controls.Add(Me.chkAttributes)
        Me.grpChangesToCheck.Location = New System.Drawing.Point(280, 192)
        Me.grpChangesToCheck.Name = "grpChangesToCheck"
        Me.grpChangesToCheck.Size = New System.Drawing.Size(280, 96)
        Me.grpChangesToCheck.TabIndex = 17
        Me.grpChangesToCheck.TabStop = False
        Me.grpChangesToCheck.Text = "Changes to check"
        '
        'chkSize
        '
        Me.chkSize.Location = New System.Drawing.Point(152, 64)
        Me.chkSize.Name = "chkSize"
        Me.chkSize.Size = New System.Drawing.Size(72, 24)
        Me.chkSize.TabIndex = 7
        Me.chkSize.Text = "Size"
        '
        'chkSecuritySettings
        '
        Me.chkSecuritySettings.Location = New System.Drawing.Point(40, 64)
        Me.chkSecuritySettings.Name = "chkSecuritySettings"
        Me.chkSecuritySettings.Size = New System.Drawing.Size(112, 24)
        Me.chkSecuritySettings.TabIndex = 6
        Me.chkSecuritySettings.Text = "Security settings"
        '
        'chkLastWrite
        '
        Me.chkLastWrite.Location = New System.Drawing.Point(184, 40)
        Me.chkLastWrite.Name = "chkLastWrite"
        Me.chkLastWrite.Size = New System.Drawing.Size(72, 24)
        Me.chkLastWrite.TabIndex = 5
        Me.chkLastWrite.Text = "Last write"
        '
        'chkLastAccess
        '
        Me.chkLastAccess.Location = New System.Drawing.Point(88, 40)
        Me.chkLastAccess.Name = "chkLastAccess"
        Me.chkLastAccess.Size = New System.Drawing.Size(88, 24)
        Me.chkLastAccess.TabIndex = 4
        Me.chkLastAccess.Text = "Last access"
        '
        'chkFileName
        '
        Me.chkFileName.Location = New System.Drawing.Point(8, 40)
        Me.chkFileName.Name = "chkFileName"
        Me.chkFileName.Size = New System.Drawing.Size(80, 24)
        Me.chkFileName.TabIndex = 3
        Me.chkFileName.Text = "File name"
        '
        'chkFolderName
        '
        Me.chkFolderName.Location = New System.Drawing.Point(184, 16)
        Me.chkFolderName.Name = "chkFolderName"
        Me.chkFolderName.Size = New System.Drawing.Size(88, 24)
        Me.chkFolderName.TabIndex = 2
        Me.chkFolderName.Text = "Folder name"
        '
        'chkCreationTime
        '
        Me.chkCreationTime.Location = New System.Drawing.Point(88, 16)
        Me.chkCreationTime.Name = "chkCreationTime"
        Me.chkCreationTime.Size = New System.Drawing.Size(96, 24)
        Me.chkCreationTime.TabIndex = 1
        Me.chkCreationTime.Text = "Creation time"
        '
        'chkAttributes
        '
        Me.chkAttributes.Location = New System.Drawing.Point(8, 16)
        Me.chkAttributes.Name = "chkAttributes"
        Me.chkAttributes.Size = New System.Drawing.Size(72, 24)
        Me.chkAttributes.TabIndex = 0
        Me.chkAttributes.Text = "Attributes"
        '
        'ButtonRemoveAllFilePattern
        '
        Me.ButtonRemoveAllFilePattern.Location = New System.Drawing.Point(472, 122)
        Me.ButtonRemoveAllFilePattern.Name = "ButtonRemoveAllFilePattern"
        Me.ButtonRemoveAllFilePattern.Size = New System.Drawing.Size(72, 23)
        Me.ButtonRemoveAllFilePattern.TabIndex = 14
        Me.ButtonRemoveAllFilePattern.Text = "Remove All"
        '
        'FrmConfigure
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 365)
        Me.Controls.Add(Me.TreeViewFileSystem)
        Me.Controls.Add(Me.ButtonAddFilePattern)
        Me.Controls.Add(Me.ListBoxFilePattern)
        Me.Controls.Add(Me.grpFoldersToCheck)
        Me.Controls.Add(Me.ButtonRemoveFilePattern)
        Me.Controls.Add(Me.ButtonRemoveAllFilePattern)
        Me.Controls.Add(Me.grpFilePatterns)
        Me.Controls.Add(Me.chkIncludeSubFolders)
        Me.Controls.Add(Me.grpChangesToCheck)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.chkLoggingEnabled)
        Me.Controls.Add(Me.chkEnabled)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmConfigure"
        Me.Text = "Check File System Configuration"
        Me.GroupBox1.ResumeLayout(False)
        Me.grpChangesToCheck.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
