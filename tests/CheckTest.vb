Imports HM_Plugin

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Compiled into each part's tests: each test starts from clean settings of the check and a new
''' start class, and what the host's side (example/Logging.vb) prints is kept in HostOutput.
''' </summary>
Public MustInherit Class CheckTest
  Implements IDisposable

  Protected ReadOnly HostOutput As New IO.StringWriter
  Protected ReadOnly Plugin As New HMPlugin("HMPluginTests", False)
  Private ReadOnly KeyPath As String
  Private ReadOnly CheckName As String

  Protected Sub New(ByVal CheckName As String)
    Me.CheckName = CheckName
    Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\HealthMonitor\Check\" & CheckName, False)
    KeyPath = "HKLM\SOFTWARE\HealthMonitor\Check\" & CheckName & "\"
    Console.SetOut(HostOutput)
  End Sub

  Public Overridable Sub Dispose() Implements IDisposable.Dispose
    Plugin.TimerStop()
    Console.SetOut(New IO.StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
  End Sub

  Protected Sub Setting(ByVal Name As String, ByVal Value As String)
    Module1.WriteStringValue(KeyPath & Name, Value)
  End Sub

  Protected Function Stored(ByVal Name As String) As String
    Dim Value As String = Nothing
    Module1.ReadValue(KeyPath & Name, Value)
    Return Value
  End Function

  ' The settings window's own RetrieveValues, which its Save and the closing prompt's Yes run
  ' before WriteValues.
  Protected Function RetrieveValues(ByVal Window As Object) As Boolean
    Return Window.GetType().GetMethod("RetrieveValues", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window, Nothing)
  End Function

  ' A settings file holding the check's element with these elements, under another root.
  Protected Function SettingsFile(ByVal FileName As String, ByVal Elements As String) As String
    FileName = IO.Path.Combine(IO.Path.GetTempPath(), FileName)
    IO.File.WriteAllText(FileName, "<Checks><" & CheckName & ">" & Elements & "</" & CheckName & "></Checks>")
    Return FileName
  End Function

End Class
