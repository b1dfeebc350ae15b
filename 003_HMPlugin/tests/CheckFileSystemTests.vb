Imports System.IO
Imports HM_Plugin

''' <summary>
''' Each test watches a new temporary folder.
''' </summary>
Public Class CheckFileSystemTests
  Inherits CheckTest

  ''' <summary>
  ''' The GUID in "N" format gives each test instance its own folder name, so files left by one test
  ''' are never watched by another.
  ''' </summary>
  Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "CheckFileSystem" & Guid.NewGuid().ToString("N"))

  ''' <summary>
  ''' The base constructor deletes the check's registry key first, so the Folders setting written
  ''' last survives. The "sub" folder exists before any watcher starts, and only changes inside it
  ''' are seen.
  ''' </summary>
  Public Sub New()
    MyBase.New("CheckFileSystem")
    Directory.CreateDirectory(Path.Combine(Folder, "sub"))
    Setting("Folders", Folder)
  End Sub

  Public Overrides Sub Dispose()
    ' The watchers stop first, so that removing the folder is not seen by the next test.
    MyBase.Dispose()
    ' Recursive delete removes "sub" and every file the test wrote.
    Directory.Delete(Folder, True)
  End Sub

  ' Starts the watchers as the host's start does, makes the changes, and runs the check once the
  ' watchers have had time to report them.
  Private Sub CheckAfter(ByVal Changes As Action, Optional ByVal interactive As Boolean = True)
    ' The watchers must exist before Changes runs. Anything written earlier, such as files a test
    ' creates before calling this, is not reported.
    Plugin.TimerStart()
    Changes()
    ' One second is the margin given for the watcher events to arrive before RunCheck reads them.
    Threading.Thread.Sleep(1000)
    Plugin.RunCheck(interactive)
  End Sub

  ''' <summary>
  ''' Builds the full path that the check prints in its details, so assertions can match it exactly.
  ''' </summary>
  Private Function InFolder(ByVal Name As String) As String
    Return Path.Combine(Folder, Name)
  End Function

  <Fact>
  Public Sub CreatedChangedAndRenamedFilesAreReportedOnce()
    ' These writes happen before the watchers start, so they are not counted; only the later
    ' append shows up as Changed.
    File.WriteAllText(InFolder("changed.txt"), "before")
    File.WriteAllText(InFolder("old.txt"), "")
    CheckAfter(
      Sub()
        ' Mono's File.Move links and unlinks; mv renames.
        Process.Start("mv", InFolder("old.txt") & " " & InFolder("renamed.txt")).WaitForExit()
        File.WriteAllText(InFolder("created.txt"), "new")
        File.AppendAllText(InFolder("changed.txt"), "after")
      End Sub)
    Dim Details As String = Plugin.GetLastStatusDetails()
    ' A status of 2 means changes were found.
    Assert.Equal(2, Plugin.GetLastStatus())
    Assert.Contains("Created: " & InFolder("created.txt"), Details)
    Assert.Contains("Changed: " & InFolder("changed.txt"), Details)
    Assert.Contains("Renamed: " & InFolder("old.txt") & " to " & InFolder("renamed.txt"), Details)
    ' A second check with no new changes returns 0, so each change is reported only once and then
    ' dropped.
    Plugin.RunCheck(True)
    Assert.Equal(0, Plugin.GetLastStatus())
    Assert.Equal("No changes found in the checked folders", Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub APatternSeesOnlyTheFilesItMatches()
    ' With "*.txt" as the only pattern, b.log is written but must not appear in the details.
    Setting("FilePatterns", "*.txt")
    CheckAfter(
      Sub()
        File.WriteAllText(InFolder("a.txt"), "")
        File.WriteAllText(InFolder("b.log"), "")
      End Sub)
    Assert.Contains(InFolder("a.txt"), Plugin.GetLastStatusDetails())
    Assert.DoesNotContain(InFolder("b.log"), Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub AChangeInASubfolderIsSeenOnlyWithIncludeSubdirectories()
    Dim InSub As String = Path.Combine(Folder, "sub", "a.txt")
    CheckAfter(Sub() File.WriteAllText(InSub, ""))
    ' IncludeSubdirectories is off by default, so the write inside "sub" leaves the status at 0.
    Assert.Equal(0, Plugin.GetLastStatus())
    Setting("FileCheckIncludeSubdirectories", "True")
    ' The second CheckAfter starts the watchers again, which is what lets the new setting apply.
    CheckAfter(Sub() File.WriteAllText(InSub, "again"))
    Assert.Equal(2, Plugin.GetLastStatus())
    Assert.Contains(InSub, Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub AChangeOfATypeNotTickedIsNotReported()
    File.WriteAllText(InFolder("a.txt"), "before")
    ' With last-write watching off, an append to an existing file raises nothing the check
    ' reports.
    Setting("FileCheckLastWrite", "False")
    CheckAfter(Sub() File.AppendAllText(InFolder("a.txt"), "after"))
    Assert.Equal(0, Plugin.GetLastStatus())
  End Sub

  <Fact>
  Public Sub RunNotifiesTheHostAndLogsOnlyWhenLoggingEnabled()
    ' Passing False runs the check the way the timer does, which hands the result to the host's
    ' ProcessNotificationEngine.
    CheckAfter(Sub() File.WriteAllText(InFolder("a.txt"), ""), False)
    Assert.Contains("ProcessNotificationEngine: " & Environment.MachineName & " CheckFileSystem result 2", HostOutput.ToString())
    Assert.DoesNotContain("Log2DB", HostOutput.ToString())
    Setting("LoggingEnabled", "True")
    CheckAfter(Sub() File.WriteAllText(InFolder("b.txt"), ""), False)
    ' Log2DB prints " fields" followed by one space-led cell per field. No cells appear here, so
    ' "fields" runs straight into the newline and the message.
    Assert.Contains("Log2DB: " & Environment.MachineName & " CheckFileSystem result 2 fields" & vbNewLine & "Changes found", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub WriteValuesThenReadValuesGivesBackEverySettingWithTheFoldersSorted()
    ' Loading first fills every setting, including the CheckSeconds this test never sets, from the
    ' freshly cleared key.
    Module1.ReadValues()
    Module1.CheckEnabled = False
    Module1.LoggingEnabled = True
    Module1.Hostname = "files01"
    Module1.FoldersArray = New String() {"/var", "/home", "/tmp"}
    Module1.FilePatternsArray = New String() {"*.txt", "*.log"}
    Module1.FileCheckAttributes = True
    Module1.FileCheckCreationTime = True
    Module1.FileCheckDirectoryName = False
    Module1.FileCheckFileName = False
    Module1.FileCheckLastAccess = True
    Module1.FileCheckLastWrite = False
    Module1.FileCheckSecurity = True
    Module1.FileCheckSize = True
    Module1.FileCheckIncludeSubdirectories = True
    Module1.WriteValues()
    ' Emptying the array proves that the folders asserted below come back from storage, not from
    ' memory.
    Module1.FoldersArray = New String() {}
    Module1.ReadValues()
    ' 600 is whatever the first ReadValues loaded and WriteValues stored again.
    Assert.Equal(600, Module1.CheckSeconds)
    Assert.False(Module1.CheckEnabled)
    Assert.True(Module1.LoggingEnabled)
    Assert.Equal("files01", Module1.Hostname)
    ' The folders were written as /var, /home, /tmp and come back in sorted order.
    Assert.Equal(New String() {"/home", "/tmp", "/var"}, Module1.FoldersArray)
    Assert.Equal(New String() {"*.txt", "*.log"}, Module1.FilePatternsArray)
    ' The expected booleans follow the order of the properties listed on the right.
    Assert.Equal({True, True, False, False, True, False, True, True, True}, {Module1.FileCheckAttributes, Module1.FileCheckCreationTime, Module1.FileCheckDirectoryName, Module1.FileCheckFileName, Module1.FileCheckLastAccess, Module1.FileCheckLastWrite, Module1.FileCheckSecurity, Module1.FileCheckSize, Module1.FileCheckIncludeSubdirectories})
  End Sub

  <Fact>
  Public Sub WindowTicksTheSavedFoldersListsThePatternsAndCollectsThem()
    ' The tree's paths are TreeNode.FullPath strings: a drive's folder is the drive, "\" and its name.
    Dim Root As String = Environment.GetLogicalDrives()(0)
    Setting("Folders", Root & "\tmp")
    Setting("FilePatterns", "*.txt;*.log")
    Using Window As New FrmConfigure
      Window.Show()
      Dim Drive As TreeNode = Window.TreeViewFileSystem.Nodes(0)
      Assert.Equal(Root, Drive.Text)
      ' The drive itself stays unticked even though one of its folders is ticked.
      Assert.False(Drive.Checked)
      Assert.True(Drive.Nodes.Cast(Of TreeNode)().Single(Function(Node) Node.Text = "tmp").Checked)
      Assert.Equal(New Object() {"*.txt", "*.log"}, Window.ListBoxFilePattern.Items.Cast(Of Object)().ToArray())

      Drive.Nodes.Cast(Of TreeNode)().Single(Function(Node) Node.Text = "etc").Checked = True
      Window.ListBoxFilePattern.Items.Add("*.cfg")
      Window.chkSize.Checked = True
      Assert.True(RetrieveValues(Window))
      ' The newly ticked etc comes before tmp in the sorted result.
      Assert.Equal(New String() {Root & "\etc", Root & "\tmp"}, Module1.FoldersArray)
      Assert.Equal(New String() {"*.txt", "*.log", "*.cfg"}, Module1.FilePatternsArray)
      Assert.True(Module1.FileCheckSize)
    End Using
  End Sub

  <Fact>
  Public Sub WindowKeepsTheTicksUnderAFolderOpenedAgainAndSavesNoFolderWhenNoneIsTicked()
    Using Window As New FrmConfigure
      Window.Show()
      Dim Drive As TreeNode = Window.TreeViewFileSystem.Nodes(0)
      ' Expanding loads the drive's folders so that etc can be ticked.
      Drive.Expand()
      Drive.Nodes.Cast(Of TreeNode)().Single(Function(Node) Node.Text = "etc").Checked = True
      Drive.Collapse()
      ' Collapsing and expanding again must not reload the children and lose the tick.
      Drive.Expand()
      Dim Etc As TreeNode = Drive.Nodes.Cast(Of TreeNode)().Single(Function(Node) Node.Text = "etc")
      Assert.True(Etc.Checked)

      Etc.Checked = False
      Assert.True(RetrieveValues(Window))
      ' With no folder ticked, RetrieveValues still succeeds and saves an empty list.
      Assert.Empty(Module1.FoldersArray)
    End Using
  End Sub

  <Fact>
  Public Sub RemoveAndRemoveAllLieInFrontOfTheirGroupAndTakeThePatternsOff()
    Setting("FilePatterns", "*.txt;*.log")
    Using Window As New FrmConfigure
      Window.Show()
      ' In Windows Forms a lower child index is nearer the front. Both buttons must have an index
      ' below the group box, or it would cover them.
      Dim GroupIndex As Integer = Window.Controls.GetChildIndex(Window.grpFilePatterns)
      Assert.InRange(Window.Controls.GetChildIndex(Window.ButtonRemoveFilePattern), 0, GroupIndex - 1)
      Assert.InRange(Window.Controls.GetChildIndex(Window.ButtonRemoveAllFilePattern), 0, GroupIndex - 1)

      ' Only the selected pattern is removed; *.txt stays.
      Window.ListBoxFilePattern.SelectedItem = "*.log"
      Window.ButtonRemoveFilePattern.PerformClick()
      Assert.True(RetrieveValues(Window))
      Assert.Equal(New String() {"*.txt"}, Module1.FilePatternsArray)

      Window.ButtonRemoveAllFilePattern.PerformClick()
      Assert.Empty(Window.ListBoxFilePattern.Items)
      Assert.True(RetrieveValues(Window))
      Assert.Empty(Module1.FilePatternsArray)
    End Using
  End Sub

End Class
