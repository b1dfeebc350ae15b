' An example host: loads one plug-in, creates its start class and runs one command on it.
' Usage: HealthMonitor.exe PLUGIN.dll COMMAND [ARGUMENT]
Module Program

  Sub Main(ByVal Arguments() As String)
    If Arguments.Length < 2 Then
      Console.WriteLine("Usage: HealthMonitor.exe PLUGIN.dll check|run|start N|status|icon|configure|export FILE|import FILE|simulate FILE|fields")
      Environment.Exit(1)
    End If
    ' The plug-in is found by the fixed type name "HM_Plugin.HMPlugin", so every plug-in assembly
    ' must declare that class.
    Dim PluginType As Type = System.Reflection.Assembly.LoadFrom(Arguments(0)).GetType("HM_Plugin.HMPlugin")
    ' Plugin is typed Object, so every call below is late-bound and resolved at run time. The two
    ' constructor arguments match those the tests pass.
    Dim Plugin As Object = Activator.CreateInstance(PluginType, New Object() {"HealthMonitor", False})
    Dim Argument As String = ""
    ' The third argument is optional and stays "" when absent.
    If Arguments.Length > 2 Then Argument = Arguments(2)
    Console.WriteLine(Plugin.Name & ": " & Arguments(1) & " " & Argument)
    ' As the host does when it loads a plug-in: its settings are read and its timer started.
    Plugin.TimerStart()

    Select Case Arguments(1)
      Case "check"
        Plugin.RunCheck(True)
        PrintStatus(Plugin)
      Case "run"
        Plugin.RunCheck(False)
        PrintStatus(Plugin)
      Case "start"
        ' "start 5" waits 5000 ms so the timer started above can run checks, then prints what it
        ' left.
        System.Threading.Thread.Sleep(CInt(Argument) * 1000)
        PrintStatus(Plugin)
      Case "status"
        PrintStatus(Plugin)
      Case "icon"
        Dim Icon As System.Drawing.Image = Plugin.CheckIcon()
        Console.WriteLine("Icon: " & Icon.Width & "x" & Icon.Height)
      Case "configure"
        Plugin.Configure()
      Case "export"
        Dim Doc As New System.Xml.XmlDocument
        ' Export's node belongs to another document. ImportNode copies it deeply into Doc, which
        ' AppendChild requires.
        Doc.AppendChild(Doc.ImportNode(Plugin.Export(), True))
        Doc.Save(Argument)
        Console.WriteLine("Exported to " & Argument)
      Case "import"
        Console.WriteLine("Import: " & Plugin.Import(Argument))
      Case "simulate"
        ' Passing True to Import is the simulate form; its result is printed like a real import.
        Console.WriteLine("Simulate: " & Plugin.Import(Argument, True))
      Case "fields"
        Dim Fields As String(,) = Plugin.GetFieldsList()
        ' Each row of the field list holds two cells, and only columns 0 and 1 are printed.
        For Row As Integer = 0 To Fields.GetUpperBound(0)
          Console.WriteLine("Field: " & Fields(Row, 0) & " " & Fields(Row, 1))
        Next
      Case Else
        Console.WriteLine("Unknown command: " & Arguments(1))
        Environment.Exit(1)
    End Select
    ' The timer is stopped after every command that returns normally; the Environment.Exit paths
    ' end the process before this.
    Plugin.TimerStop()
  End Sub

  ''' <summary>
  ''' Prints the last status and time, then the details text from the last check.
  ''' </summary>
  Sub PrintStatus(ByVal Plugin As Object)
    Console.WriteLine("Last status: " & Plugin.GetLastStatus() & " at " & Plugin.GetLastCheckTime())
    Console.WriteLine(Plugin.GetLastStatusDetails())
  End Sub

End Module
