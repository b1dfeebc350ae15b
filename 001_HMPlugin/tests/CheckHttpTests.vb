Imports HM_Plugin

''' <summary>
''' The URLs are served by listeners on 127.0.0.1 that the tests start.
''' </summary>
Public Class CheckHttpTests
  Inherits CheckTest

  ''' <summary>
  ''' Every listener that Serve starts is kept here so that Dispose can stop it. Stopping a listener
  ''' makes its blocked AcceptTcpClient throw, and the serving thread's Catch then ends that thread.
  ''' </summary>
  Private ReadOnly Listeners As New List(Of Net.Sockets.TcpListener)

  ''' <summary>
  ''' Each test starts from LastResult 0 and no proxy, so a result or proxy setting left by an
  ''' earlier test in the same process does not carry over.
  ''' </summary>
  Public Sub New()
    MyBase.New("CheckHttp")
    Module1.LastResult = 0
    Setting("Proxy", "None")
  End Sub

  Public Overrides Sub Dispose()
    For Each Listener As Net.Sockets.TcpListener In Listeners
      Listener.Stop()
    Next
    MyBase.Dispose()
  End Sub

  ' Saves the URL list, each "url" or "url|False" for a disabled one, and reads the settings as
  ' the host's start does.
  Private Sub LoadSettings(ByVal ParamArray Urls() As String)
    ' CountUrl tells how many UrlN and StatusUrlN pairs follow. With no arguments it is 0, the
    ' same as a check that has no URLs.
    Setting("CountUrl", CStr(Urls.Length))
    For i As Integer = 0 To Urls.Length - 1
      Setting("Url" & i, Urls(i).Split("|"c)(0))
      Setting("StatusUrl" & i, CStr(Not Urls(i).EndsWith("|False")))
    Next
    ' Stopping right after the start keeps the timer from running checks of its own, so each
    ' RunCheck a test makes is the only check.
    Plugin.TimerStart()
    Plugin.TimerStop()
  End Sub

  ''' <summary>
  ''' Answers each request with 200, or with 407 to a request that lacks the credentials asked for,
  ''' and records each request's head.
  ''' </summary>
  Private Function Serve(Optional ByVal Heads As List(Of String) = Nothing, Optional ByVal Credentials As String = Nothing) As String
    ' Port 0 lets the system pick a free port. The port is read back from LocalEndpoint to build
    ' the URL, so tests never clash over a fixed port.
    Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Listener.Start()
    Listeners.Add(Listener)
    ' The thread answers one connection at a time until the listener is stopped. Because it is a
    ' background thread, it cannot keep the test process alive.
    Dim Serving As New Threading.Thread(
      Sub()
        Try
          Do
            Using Client As Net.Sockets.TcpClient = Listener.AcceptTcpClient(), Stream As IO.Stream = Client.GetStream()
              Dim Reader As New IO.StreamReader(Stream)
              ' The head is read line by line up to the blank line that ends it. Any request body
              ' is left unread.
              Dim Head As String = "", Line As String = Reader.ReadLine()
              Do While Not String.IsNullOrEmpty(Line)
                Head = Head & Line & vbLf
                Line = Reader.ReadLine()
              Loop
              ' The lock is needed because the serving thread adds heads while the test thread may
              ' be reading the list.
              If Heads IsNot Nothing Then SyncLock Heads : Heads.Add(Head) : End SyncLock
              Dim Answer As String = "HTTP/1.1 200 OK" & vbCrLf
              ' With Credentials "user:pw", the expected header is "Proxy-Authorization: Basic "
              ' followed by the Base64 of those ASCII bytes. A request without exactly that header
              ' gets 407 and a Basic challenge, as an authenticating proxy answers.
              If Credentials IsNot Nothing AndAlso Not Head.Contains("Proxy-Authorization: Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(Credentials))) Then
                Answer = "HTTP/1.1 407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy""" & vbCrLf
              End If
              ' The body "OK" is two bytes, which matches Content-Length 2. Connection: close
              ' tells the client not to reuse the socket, which the Using block closes after each
              ' answer.
              Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Answer & "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "OK")
              Stream.Write(Bytes, 0, Bytes.Length)
            End Using
          Loop
        Catch ex As Exception
          ' The listener was stopped.
        End Try
      End Sub)
    Serving.IsBackground = True
    Serving.Start()
    Return "http://127.0.0.1:" & CType(Listener.LocalEndpoint, Net.IPEndPoint).Port & "/"
  End Function

  ' A URL on a port that nothing listens on.
  Private Function Refusing() As String
    ' Binding to port 0 and stopping at once gives a port that was free a moment ago and now has
    ' no listener, so connections to it are refused.
    Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Listener.Start()
    Dim Url As String = "http://127.0.0.1:" & CType(Listener.LocalEndpoint, Net.IPEndPoint).Port & "/"
    Listener.Stop()
    Return Url
  End Function

  <Fact>
  Public Sub CheckOfOneAnsweringAndOneFailingUrlGives1()
    ' Only the refused URL shows in the details, on one "Connection fail to: " line ending in
    ' vbCrLf. One failure among two URLs gives status 1.
    Dim Answering As String = Serve(), Failing As String = Refusing()
    LoadSettings(Answering, Failing)
    Plugin.RunCheck(True)
    Assert.Equal(1, Plugin.GetLastStatus())
    Assert.Equal("Connection fail to: " & Failing & vbCrLf, Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub CheckWithEveryUrlFailingGives2()
    ' With no enabled URL answering, the status is 2.
    LoadSettings(Refusing(), Refusing())
    Plugin.RunCheck(True)
    Assert.Equal(2, Plugin.GetLastStatus())
  End Sub

  <Fact>
  Public Sub CheckWithOnlyDisabledUrlsGives0()
    ' When every URL is disabled the result is 0 with its own message, so the refusing port does
    ' not make this run a failure.
    LoadSettings(Refusing() & "|False")
    Plugin.RunCheck(True)
    Assert.Equal(0, Plugin.GetLastStatus())
    Assert.Equal("All url to check are disabled", Plugin.GetLastStatusDetails())
  End Sub

  <Fact>
  Public Sub RunNotifiesOnlyWhenEnabled()
    ' HostOutput is searched for the lines the host's notification methods write. While
    ' NotifyEnabled is unset, a non-interactive run leaves no such line.
    LoadSettings(Serve())
    Plugin.RunCheck(False)
    Assert.DoesNotContain("ProcessNotificationEngine", HostOutput.ToString())
    ' After each setting change, LoadSettings has to run again, with a fresh Serve, before
    ' RunCheck sees the change.
    Setting("NotifyEnabled", "True")
    LoadSettings(Serve())
    Plugin.RunCheck(False)
    Assert.Contains("ProcessNotificationEngine: " & Environment.MachineName & " CheckHttp result 0", HostOutput.ToString())
    Assert.DoesNotContain("ProcessNotificationEngineSMS", HostOutput.ToString())
    ' SMS notification has a switch of its own: it stayed silent while only NotifyEnabled was on.
    Setting("SMSNotifyEnable", "True")
    LoadSettings(Serve())
    Plugin.RunCheck(False)
    Assert.Contains("ProcessNotificationEngineSMS: " & Environment.MachineName & " CheckHttp result 0", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub RunLogsTheFailingUrlAndTheRecoveryOnlyWhenLoggingEnabled()
    Dim Failing As String = Refusing()
    LoadSettings(Failing)
    Plugin.RunCheck(False)
    Assert.DoesNotContain("Log2DB", HostOutput.ToString())
    Assert.DoesNotContain("LogRunCheckDateTime", HostOutput.ToString())

    ' Logging needs both LoggingEnabled and a non-interactive run. The logged row carries the
    ' WebServer field, of type String255, with the failing URL as its value.
    Setting("LoggingEnabled", "True")
    LoadSettings(Failing)
    Plugin.RunCheck(False)
    Assert.Contains("Log2DB: " & Environment.MachineName & " CheckHttp result 2 fields WebServer String255 " & Failing, HostOutput.ToString())
    Assert.Contains("LogRunCheckDateTime: " & Environment.MachineName & " CheckHttp result 2", HostOutput.ToString())
    ' On the next run the URL answers, and the run after a failure logs result 3, not 0.
    LoadSettings(Serve())
    Plugin.RunCheck(False)
    Assert.Contains("Log2DB: " & Environment.MachineName & " CheckHttp result 3", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub CheckWithAManualProxySendsTheRequestsThroughItWithItsCredentials()
    ' This listener plays the proxy. It records every request head and asks for Basic credentials
    ' made from the user and password set below.
    Dim Heads As New List(Of String)
    Dim Proxy As New Uri(Serve(Heads, "monitor:secret"))
    Setting("Proxy", "Manually")
    Setting("ProxyAddress", "127.0.0.1")
    Setting("ProxyPort", CStr(Proxy.Port))
    Setting("ProxyAuthenticated", "True")
    Setting("ProxyUser", "monitor")
    ' The password is written through WritePasswordValue rather than Setting, so it is stored in
    ' the form the check reads back.
    Module1.WritePasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\CheckHttp\ProxyPassword", "secret")
    ' The .test host is reached only by way of the proxy. A request through a proxy names the
    ' whole URL in its request line, and the last recorded head shows that line.
    LoadSettings("http://healthmonitor.test/")
    Plugin.RunCheck(True)
    ' Status 0 means the 407 challenge was met by sending the credentials.
    Assert.Equal(0, Plugin.GetLastStatus())
    Assert.StartsWith("GET http://healthmonitor.test/ HTTP/1.1", Heads(Heads.Count - 1))
  End Sub

  <Fact>
  Public Sub RunWithAProxyAddressThatIsNoHostNameReportsAndNotifiesAFailedCheck()
    ' "no host" cannot be a host name, so setting up the proxy fails. The whole check then reports
    ' 2 with "Error performing check", and that failure is still notified.
    Setting("Proxy", "Manually")
    Setting("ProxyAddress", "no host")
    Setting("ProxyPort", "3128")
    Setting("NotifyEnabled", "True")
    LoadSettings(Serve())
    Plugin.RunCheck(False)
    Assert.Equal(2, Plugin.GetLastStatus())
    Assert.Equal("Error performing check", Plugin.GetLastStatusDetails())
    Assert.Contains("ProcessNotificationEngine: " & Environment.MachineName & " CheckHttp result 2", HostOutput.ToString())
  End Sub

  <Fact>
  Public Sub SavingAShorterListLeavesExactlyTheRemainingUrls()
    ' Three URLs are written first so that Url1, Url2 and their status values exist before the
    ' list shrinks to one.
    LoadSettings("http://a.test/", "http://b.test/|False", "http://c.test/")
    Module1.WriteValues()
    ' Changing counturl and myurls directly does what an edit in the window would do before
    ' saving.
    Module1.counturl = 1
    Module1.myurls(0).Url = "http://d.test/"
    Module1.WriteValues()
    Dim Names() As String = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\HealthMonitor\Check\CheckHttp").GetValueNames()
    Assert.Equal("1", Stored("CountUrl"))
    Assert.Equal("http://d.test/", Stored("Url0"))
    Assert.Equal("True", Stored("StatusUrl0"))
    ' Exactly two names, Url0 and StatusUrl0, show that the entries for indexes 1 and 2 were
    ' deleted rather than left behind.
    Assert.Equal(2, Names.Count(Function(Name) Name.StartsWith("Url") Or Name.StartsWith("StatusUrl")))
  End Sub

  ''' <summary>
  ''' Every setting is listed in the order Export writes them, so the round trip below can compare
  ''' the whole XML text.
  ''' </summary>
  Private Const FullSettings As String = "<CheckSeconds>300</CheckSeconds><CheckEnabled>False</CheckEnabled><LoggingEnabled>True</LoggingEnabled><NotifyEnabled>True</NotifyEnabled><SMSNotifyEnable>False</SMSNotifyEnable><Hostname>web01</Hostname><CountUrl>2</CountUrl><Url0>http://a.test/</Url0><StatusUrl0>True</StatusUrl0><Url1>http://b.test:8080</Url1><StatusUrl1>False</StatusUrl1><Proxy>Manually</Proxy><ProxyAddress>127.0.0.1</ProxyAddress><ProxyPort>3128</ProxyPort><Authenticated>True</Authenticated><ProxyUser>monitor</ProxyUser><ProxyPassword>secret</ProxyPassword>"

  <Fact>
  Public Sub ImportOfAFullFileAppliesItAndExportGivesItBack()
    Assert.True(Plugin.Import(SettingsFile("CheckHttpFull.xml", FullSettings)))
    Assert.Equal("web01", Module1.Hostname)
    Assert.Equal("Manually", Stored("Proxy"))
    ' The imported password is not stored as the plain text from the file.
    Assert.NotEqual("secret", Stored("ProxyPassword"))
    ' The host saves what was imported before it exports.
    Module1.WriteValues()
    ' Export writes the password back in the file's plain form, so the exported text equals the
    ' imported text.
    Assert.Equal("<CheckHttp>" & FullSettings & "</CheckHttp>", Plugin.Export().OuterXml)
  End Sub

  <Fact>
  Public Sub ImportOfAFileLackingAUrlChangesNothing()
    LoadSettings("http://a.test/")
    ' This file's CountUrl promises two URLs but holds only one, so it is refused as a whole. The
    ' URL list, the host name and the stored proxy all stay as they were.
    Assert.False(Plugin.Import(SettingsFile("CheckHttpIncomplete.xml", FullSettings.Replace("<Url1>http://b.test:8080</Url1>", ""))))
    Assert.Equal(1, Module1.counturl)
    Assert.Equal("http://a.test/", Module1.myurls(0).Url)
    Assert.Equal(Environment.MachineName, Module1.Hostname)
    Assert.Equal("None", Stored("Proxy"))
  End Sub

  <Fact>
  Public Sub GetFieldsListNamesTheWebServerField()
    Dim Fields As String(,) = Plugin.GetFieldsList()
    ' GetFieldsList gives one row per logged field, with the type in column 0 and the name in
    ' column 1.
    Assert.Equal("String255", Fields(0, 0))
    Assert.Equal("WebServer", Fields(0, 1))
  End Sub

  Private Function Entries(ByVal Window As FrmConfigure) As String
    Dim Text As String = ""
    ' Entries are read through late binding. Each has an item carrying Url and a Color, which is
    ' Blue for an enabled URL and Red for a disabled one.
    For Each Entry As Object In Window.ListBoxUrls.InternalListBox.Items
      Text = Text & Entry.item.Url & " " & Entry.Color.Name & ";"
    Next
    Return Text
  End Function

  Private Sub Save(ByVal Window As FrmConfigure)
    ' As the window's Closing does when the answer is Yes, without its MsgBox.
    If RetrieveValues(Window) Then Module1.WriteValues()
  End Sub

  <Fact>
  Public Sub WindowShowsTheSavedSettingsAndSavesTheListAfterEachButton()
    ' 1800 seconds is 30 minutes, so the window ticks its 30-minute choice. With NotifyEnabled on,
    ' CheckBox3 is ticked while CheckBox2 stays clear.
    Setting("CheckSeconds", "1800")
    Setting("NotifyEnabled", "True")
    LoadSettings("http://a.test/", "http://b.test/|False")
    Using Window As New FrmConfigure
      Window.Show()
      Assert.True(Window.Radio30minutes.Checked)
      Assert.Equal("1800", Window.CheckTime.Text)
      Assert.True(Window.CheckBox3.Checked)
      Assert.False(Window.CheckBox2.Checked)
      Assert.Equal("http://a.test/ Blue;http://b.test/ Red;", Entries(Window))

      ' Each button changes only the list in the window. Nothing is stored until Save runs.
      Window.btnEnableAll.PerformClick()
      Assert.Equal("http://a.test/ Blue;http://b.test/ Blue;", Entries(Window))
      Save(Window)
      Assert.Equal("True", Stored("StatusUrl1"))
      Window.btnDisableAll.PerformClick()
      Save(Window)
      Assert.Equal("False", Stored("StatusUrl0"))
      Window.btnRemoveAll.PerformClick()
      Save(Window)
      Assert.Equal("0", Stored("CountUrl"))
      ' Removing every URL also deletes Url0, so Stored gives Nothing for it.
      Assert.Null(Stored("Url0"))
    End Using
  End Sub

  <Fact>
  Public Sub WindowShowsACustomIntervalUnderCustom()
    ' 90 seconds matches none of the fixed choices, so the window picks Custom and shows the
    ' number.
    Setting("CheckSeconds", "90")
    LoadSettings()
    Using Window As New FrmConfigure
      Window.Show()
      Assert.True(Window.RadioCustomSeconds.Checked)
      Assert.Equal("90", Window.CheckTime.Text)
    End Using
  End Sub

  <Fact>
  Public Sub AddUrlAddsThePortOnlyWhenNot80AndEditSplitsItOff()
    Using Window As New AddURL
      ' The space is removed, and port 80, the HTTP default, is left out of the URL. Any other
      ' port is added after a colon, as in "host.test:8080".
      Assert.Equal("host.test/page", Window.ValidateAddURL("host.test/ page", "80"))
      Assert.Equal("host.test:8080", Window.ValidateAddURL("host.test", "8080"))
      ' Editing splits the URL apart again: the scheme and port are dropped from the text, and the
      ' port moves to PortNumber.
      Assert.Equal("host.test", Window.ValidateEditURL("http://host.test:8080"))
      Assert.Equal(8080, Window.PortNumber.Value)
      Assert.Equal("host.test/page", Window.ValidateEditURL("http://host.test/page"))
    End Using
  End Sub

End Class
