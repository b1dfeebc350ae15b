Imports HM_Plugin

''' <summary>
''' The disk-space check, on this machine's own disks.
''' </summary>
Public Class CheckDiskTests
  Inherits CheckTest

  Public Sub New()
    MyBase.New("CheckDisk")
  End Sub

  ' Reads the settings as the host's start does, leaving the timer stopped.
  Private Sub LoadSettings()
    ' Starting and at once stopping loads the stored settings without leaving a timer that could
    ' run checks of its own during the test.
    Plugin.TimerStart()
    Plugin.TimerStop()
  End Sub

  <Fact>
  Public Sub CheckOfThisMachinesDiskPassesUnderAThresholdNoDriveCrosses()
    ' The default CheckType compares each drive's free percentage with the threshold. No drive can
    ' have less than 0 percent free, so every drive passes and the details are just "OK".
    Setting("CheckThreshold", "0")
    LoadSettings()
    Plugin.RunCheck(True)
    Assert.Equal(0, Plugin.GetLastStatus())
    Assert.Equal("OK", Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub CheckFailsWithTheDetailsOfEachFullDrive()
    ' Any drive in use has less than 100 percent free, so at least the root fails. Its details
    ' give the file system, size, free space and percentage used.
    Setting("CheckThreshold", "100")
    LoadSettings()
    Plugin.RunCheck(True)
    Dim Root As IO.DriveInfo = New IO.DriveInfo("/")
    Dim Details As String = Plugin.GetLastStatusDetails()
    Assert.Equal(2, Plugin.GetLastStatus())
    Assert.Contains("Drive " & Root.Name, Details)
    Assert.Contains("File System: " & vbTab & Root.DriveFormat, Details)
    ' The size is bytes divided by 1048576, rounded to two places, then cut to a whole number by
    ' Int. For example, 500107862016 bytes gives 476940.02 and then "476940Mb".
    Assert.Contains("Drive Size = " & Int(Math.Round(Root.TotalSize / 1048576, 2)) & "Mb", Details)
    Assert.Contains("Current free space = ", Details)
    Assert.Contains("Percentage Used = ", Details)
  End Sub

  <Fact>
  Public Sub MegabyteModeComparesFreeMegabytes()
    ' In Megabyte mode the threshold is free megabytes. 1 is below this machine's free space, so
    ' the run passes. Long.MaxValue is more than any drive holds, so the next run fails with 2.
    Setting("CheckType", "Megabyte")
    Setting("CheckThreshold", "1")
    LoadSettings()
    Plugin.RunCheck(True)
    Assert.Equal(0, Plugin.GetLastStatus())
    Setting("CheckThreshold", CStr(Long.MaxValue))
    LoadSettings()
    Plugin.RunCheck(True)
    Assert.Equal(2, Plugin.GetLastStatus())
  End Sub

  <Fact>
  Public Sub RunReachesTheHostsNotificationAndLogsOnlyWhenLoggingEnabled()
    LoadSettings()
    ' With only the defaults, a non-interactive run notifies the host but writes no Log2DB line,
    ' because LoggingEnabled defaults to False. The result, details and time are still stored.
    Plugin.RunCheck(False)
    Assert.Contains("ProcessNotificationEngine: " & Environment.MachineName & " CheckDisk result 0", HostOutput.ToString())
    Assert.DoesNotContain("Log2DB:", HostOutput.ToString())
    Assert.Equal(0, Module1.LastResult)
    Assert.Equal("OK", Stored("GetLastStatusDetails"))
    Assert.InRange(Plugin.GetLastCheckTime(), Now.AddMinutes(-1), Now.AddMinutes(1))

    Setting("LoggingEnabled", "True")
    LoadSettings()
    Plugin.RunCheck(False)
    ' No extra fields follow "fields", so the details come right after it on a new line.
    Assert.Contains("Log2DB: " & Environment.MachineName & " CheckDisk result 0 fields" & vbNewLine & "OK", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub InteractiveRunNeitherNotifiesNorLogs()
    ' Even with logging on, an interactive run stores its status but neither notifies nor logs.
    Setting("LoggingEnabled", "True")
    LoadSettings()
    Plugin.RunCheck(True)
    Assert.DoesNotContain("ProcessNotificationEngine", HostOutput.ToString())
    Assert.DoesNotContain("Log2DB", HostOutput.ToString())
    Assert.Equal("0", Stored("GetLastStatus"))
  End Sub

  <Fact>
  Public Sub ReadValuesWritesTheDefaultsWhenAValueIsMissing()
    ' Only CheckSeconds exists beforehand. ReadValues keeps it and writes the default of every
    ' other value, so a first start creates the whole set.
    Setting("CheckSeconds", "120")
    Module1.ReadValues()
    Assert.Equal("120", Stored("CheckSeconds"))
    Assert.Equal("True", Stored("CheckEnabled"))
    Assert.Equal("False", Stored("LoggingEnabled"))
    Assert.Equal(Environment.MachineName, Stored("Hostname"))
    Assert.Equal("Percentage", Stored("CheckType"))
    Assert.Equal("10", Stored("CheckThreshold"))
  End Sub

  ''' <summary>
  ''' All six values differ from the defaults, so each assertion shows an imported value rather than
  ''' a default.
  ''' </summary>
  Private Const GoodSettings As String = "<CheckSeconds>300</CheckSeconds><CheckEnabled>False</CheckEnabled><LoggingEnabled>True</LoggingEnabled><Hostname>localhost</Hostname><CheckType>Megabyte</CheckType><CheckThreshold>512</CheckThreshold>"

  <Fact>
  Public Sub ImportOfAGoodFileAppliesTheSixSettings()
    Assert.True(Plugin.Import(SettingsFile("CheckDiskGood.xml", GoodSettings)))
    AssertGoodSettingsApplied()
  End Sub

  ' The six values of GoodSettings.
  Private Sub AssertGoodSettingsApplied()
    Assert.Equal(300, Module1.CheckSeconds)
    Assert.False(Module1.CheckEnabled)
    Assert.True(Module1.LoggingEnabled)
    Assert.Equal("localhost", Module1.Hostname)
    Assert.Equal("Megabyte", Module1.CheckType)
    Assert.Equal(512.0, Module1.CheckThreshold)
  End Sub

  <Fact>
  Public Sub ImportOfAnIncompleteFileOrASimulationChangesNothing()
    LoadSettings()
    ' A file lacking any one value is refused. A simulated import of a good file succeeds but
    ' applies nothing, and 600 and Percentage are the defaults LoadSettings set up.
    Assert.False(Plugin.Import(SettingsFile("CheckDiskIncomplete.xml", GoodSettings.Replace("<CheckThreshold>512</CheckThreshold>", ""))))
    Assert.Equal(600, Module1.CheckSeconds)
    Assert.Equal("Percentage", Module1.CheckType)
    Assert.True(Plugin.Import(SettingsFile("CheckDiskGood.xml", GoodSettings), True))
    Assert.Equal(600, Module1.CheckSeconds)
    Assert.Equal(Environment.MachineName, Module1.Hostname)
  End Sub

  <Fact>
  Public Sub ExportThenImportGivesTheSameSettings()
    Assert.True(Plugin.Import(SettingsFile("CheckDiskGood.xml", GoodSettings)))
    Dim Doc As New Xml.XmlDocument
    ' Export gives a single element, and importing it into a new document makes it the root. The
    ' saved file therefore has the shape Import reads.
    Doc.AppendChild(Doc.ImportNode(Plugin.Export(), True))
    Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "CheckDiskExport.xml")
    Doc.Save(FileName)
    LoadSettings()
    Assert.True(Plugin.Import(FileName))
    AssertGoodSettingsApplied()
  End Sub

  <Fact>
  Public Sub TimerStartWithCheckEnabledFiresACheck()
    ' With a one-second period the first tick is due about a second after TimerStart. The loop
    ' polls every 100 ms and gives up after 10 seconds, so a check that never runs fails the
    ' assertion instead of hanging.
    Setting("CheckSeconds", "1")
    Plugin.TimerStart()
    Dim Deadline As Date = Now.AddSeconds(10)
    Do Until HostOutput.ToString().Contains("ProcessNotificationEngine") Or Now > Deadline
      Threading.Thread.Sleep(100)
    Loop
    Assert.Contains("ProcessNotificationEngine", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub CheckIconGivesTheImage()
    Assert.NotNull(Plugin.CheckIcon())
  End Sub

End Class
