' Configuration form that loads the shared monitoring settings into its controls, lets the user
' tick folders in a drive tree that is filled as it is expanded, and lets the user edit a list of
' file patterns. On load, ReadValues fills the shared settings and SetValues builds the tree and
' sets the controls. On save, or on a close the user confirms, RetrieveValues copies the controls
' back into those settings before WriteValues is called. Ticked folders travel as tree FullPath
' strings: ExtractSelectedFolders joins them with semicolons, RetrieveValues splits them into
' FoldersArray, and CheckNode ticks each new node whose path is in that array.
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class FrmConfigure
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#End Region
    Private Sub FrmConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ReadValues()
            SetValues()
        Catch ex As Exception
            ' A failure is only logged, so the form still opens with whatever controls were filled
            ' before the error.
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub FrmConfigure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim InputKey As Integer
        InputKey = MsgBox("Do you want to save parameters ?", MsgBoxStyle.YesNoCancel, "Healthmonitor")
        ' Only Yes saves. No and Cancel both let the close go ahead, because e.Cancel is never set
        ' here.
        Select Case InputKey
            Case vbYes
                If RetrieveValues() Then WriteValues()
        End Select

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Me.Close raises Closing, so the save prompt still appears after this save, and answering
        ' Yes saves a second time.
        RetrieveValues()
        WriteValues()
        Me.Close()
    End Sub

    Private Sub ButtonAddFilePattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddFilePattern.Click
        Dim FilePattern As String = ""
        ' InputBox returns an empty string when cancelled, so cancelling adds nothing. Duplicate
        ' patterns are accepted.
        FilePattern = InputBox("Insert a file pattern to check. You can use DOS wildcards * and ?", "New file pattern")
        If FilePattern <> "" Then ListBoxFilePattern.Items.Add(FilePattern)
    End Sub

    ''' <summary>
    ''' Reloading two levels deep gives each child its own children, so it shows an expand sign
    ''' before it is opened. A node is loaded on its first expand only, so that the ticks made
    ''' under it since are kept when it is expanded again. An IOException stops the reload with
    ''' whatever nodes were already added.
    ''' </summary>
    Private Sub TreeViewFileSystem_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewFileSystem.BeforeExpand
        Dim di As DirectoryInfo
        Try
            If e.Node.Tag Is Nothing Then
                di = New DirectoryInfo(e.Node.FullPath)
                ' The node already holds children from the earlier, shallower load. Clearing them
                ' first stops them from being listed twice, and CheckNode re-ticks the new nodes
                ' from FoldersArray.
                e.Node.Nodes.Clear()
                AddFolderNode(di, e.Node, 2)
                e.Node.Tag = "Loaded"
            End If
        Catch ex As IOException

        End Try
    End Sub

    Private Sub ButtonRemoveFilePattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveFilePattern.Click
        Dim i As Integer
        i = ListBoxFilePattern.SelectedIndex
        ' SelectedIndex is -1 when nothing is selected.
        If i <> -1 Then ListBoxFilePattern.Items.RemoveAt(i)
    End Sub

    Private Sub ButtonRemoveAllFilePattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveAllFilePattern.Click
        ListBoxFilePattern.Items.Clear()
    End Sub

    ''' <summary>
    ''' level is the number of folder levels still to load; 0 adds nothing. The excluded folder name
    ''' must match exactly, including case. A folder that may not be read shows no subfolders.
    ''' </summary>
    Public Sub AddFolderNode(ByVal f As DirectoryInfo, ByRef parent As TreeNode, ByVal level As Integer)
        Dim d As DirectoryInfo
        Dim t As TreeNode

        If level > 0 Then
            Dim subdirs() As DirectoryInfo
            Try
                subdirs = f.GetDirectories
            Catch ex As UnauthorizedAccessException
                Exit Sub
            End Try
            For Each d In subdirs
                If d.Name <> "System Volume Information" Then
                    t = New TreeNode
                    t.Text = d.Name
                    parent.Nodes.Add(t)
                    CheckNode(t)
                    ' Each call goes one level down. For example, level 2 adds the children and
                    ' grandchildren, and the grandchildren's calls get level 0 and add nothing.
                    AddFolderNode(d, t, level - 1)
                End If
            Next
        End If
    End Sub

    Private Sub CheckNode(ByRef node As TreeNode)
        If FoldersArray.Length > 0 Then
            ' Array.BinarySearch gives a correct answer only when FoldersArray is sorted in
            ' default string order. The entries must also be in the same FullPath form that the
            ' tree builds.
            If Array.BinarySearch(FoldersArray, node.FullPath) >= 0 Then node.Checked = True
        End If
    End Sub

    Private Function RetrieveValues() As Boolean
        Dim ConsideredFolders As String
        Dim FolderSeparator() As Char = {";"c}
        Dim PatternIndex As Integer
        Dim PatternCount As Integer

        Try
            Hostname = TextBox1.Text
            CheckEnabled = chkEnabled.Checked
            LoggingEnabled = chkLoggingEnabled.Checked
            ConsideredFolders = ""
            PatternIndex = 0
            PatternCount = 0

            ConsideredFolders = ExtractSelectedFolders(TreeViewFileSystem.Nodes)
            If ConsideredFolders <> "" Then
                ' The joined string ends with a semicolon, which is removed before splitting. For
                ' example, "C:\;D:\;" becomes "C:\;D:\" and then {"C:\", "D:\"}.
                ConsideredFolders = ConsideredFolders.Remove(ConsideredFolders.Length - 1, 1)
                FoldersArray = ConsideredFolders.Split(FolderSeparator)
            Else
                ' No ticked folder saves no folders, so that unticking them all is kept.
                FoldersArray = New String() {}
            End If

            PatternCount = ListBoxFilePattern.Items.Count
            If PatternCount <> 0 Then
                ReDim FilePatternsArray(PatternCount - 1)
                For PatternIndex = 0 To PatternCount - 1
                    ' Items are Objects and are converted to String as they are assigned.
                    FilePatternsArray(PatternIndex) = ListBoxFilePattern.Items.Item(PatternIndex)
                Next
            Else
                ' An emptied list saves no patterns, so that Remove All is kept.
                FilePatternsArray = New String() {}
            End If

            FileCheckAttributes = chkAttributes.Checked
            FileCheckCreationTime = chkCreationTime.Checked
            FileCheckDirectoryName = chkFolderName.Checked
            FileCheckFileName = chkFileName.Checked
            FileCheckLastAccess = chkLastAccess.Checked
            FileCheckLastWrite = chkLastWrite.Checked
            FileCheckSecurity = chkSecuritySettings.Checked
            FileCheckSize = chkSize.Checked
            FileCheckIncludeSubdirectories = chkIncludeSubFolders.Checked
            Return True
        Catch ex As Exception
            ' Any exception returns False. Settings assigned before the failure stay changed.
            Return False
        End Try
    End Function

    Private Sub SetValues()
        Dim DriveName As String
        Dim DriveNames As Object
        Dim DriveTree As TreeNode
        Dim Drive As DirectoryInfo

        Try
            DriveNames = Environment.GetLogicalDrives
            For Each DriveName In DriveNames
                Try
                    ' The A:\ drive is never listed. GoTo jumps straight to the next drive.
                    If DriveName = "A:\" Then GoTo NextDrive
                    Drive = New DirectoryInfo(DriveName)
                    DriveTree = New TreeNode
                    DriveTree.Text = DriveName
                    TreeViewFileSystem.Nodes.Add(DriveTree)
                    CheckNode(DriveTree)
                    ' Level 1 lists only each drive's top folders. Deeper folders come from
                    ' BeforeExpand.
                    AddFolderNode(Drive, DriveTree, 1)
                Catch ex As IOException
                End Try
NextDrive:
            Next

            ' The saved patterns are shown in their stored order.
            If FilePatternsArray.Length > 0 Then ListBoxFilePattern.Items.AddRange(FilePatternsArray)

            chkAttributes.Checked = FileCheckAttributes
            chkCreationTime.Checked = FileCheckCreationTime
            chkFolderName.Checked = FileCheckDirectoryName
            chkFileName.Checked = FileCheckFileName
            chkLastAccess.Checked = FileCheckLastAccess
            chkLastWrite.Checked = FileCheckLastWrite
            chkSecuritySettings.Checked = FileCheckSecurity
            chkSize.Checked = FileCheckSize
            chkIncludeSubFolders.Checked = FileCheckIncludeSubdirectories
            chkEnabled.Checked = CheckEnabled
            chkLoggingEnabled.Checked = LoggingEnabled
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Function ExtractSelectedFolders(ByVal Nodes As TreeNodeCollection) As Object
        Dim TreeNodeTarget As TreeNode
        Dim ret As String = ""
        Dim tmp As Object = ""

        For Each TreeNodeTarget In Nodes
            If TreeNodeTarget.Checked Then
                ' A ticked node adds its own path and then the ticked paths below it. For example,
                ' ticked P with ticked child Q gives "P;P\Q;". Each entry ends with ";".
                tmp = tmp & TreeNodeTarget.FullPath & ";" & ExtractSelectedFolders(TreeNodeTarget.Nodes)
            Else
                ' An unticked node adds nothing itself, but ticked folders below it are still
                ' collected.
                ret = ExtractSelectedFolders(TreeNodeTarget.Nodes)
                If ret <> "" Then
                    If tmp <> "" Then
                        tmp = tmp & ret
                    Else
                        tmp = ret
                    End If
                End If
            End If
        Next
        ' The paths come back in depth-first tree order, with a trailing semicolon, or as an empty
        ' string when nothing is ticked.
        Return tmp
    End Function
End Class
