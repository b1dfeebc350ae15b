' Checks on a timer whether a list of up to 16 web addresses answers, and reports the outcome to
' the host program that loads this module. Settings live as strings under
' HKLM\SOFTWARE\HealthMonitor\Check\ followed by the check name. ReadValues and WriteValues move
' them between the registry and the module fields, and Import and Export move them to and from
' XML. Logging, notification and database logging reach the host only by reflection, through
' public static methods of types in the entry assembly named CallerNamespace plus ".Logging" or
' ".ProcessNotification". CallerNamespace therefore has to be set before any of them, including
' Log, which every error handler calls. TimerStart reloads the settings and arms CheckTimer, whose
' callback TimerFire runs RunCheck; RunCheck keeps its result in LastResult and LastTime and in
' registry values that the GetLast methods read back.
Imports System.Reflection
Imports System.Xml

Module Module1
    ' Monitor-Variables
    Friend CheckTimer As Threading.Timer
    ''' <summary>
    ''' Namespace in the entry assembly that holds the host's Logging and ProcessNotification types;
    ''' every reflection call joins it with the type name, and a wrong value leaves the type lookup
    ''' with Nothing.
    ''' </summary>
    Friend CallerNamespace As String
    ''' <summary>
    ''' Time and code of the previous RunCheck. Notify and Log2DB read them before RunCheck
    ''' overwrites them, so during a run they still describe the run before.
    ''' </summary>
    Friend LastTime As Date
    ''' <summary>
    ''' Codes: 0 all enabled URLs answered or none is enabled, 1 some failed, 2 all failed or the
    ''' check itself raised an error; Log2DB also uses 3 for a success that follows a failure.
    ''' </summary>
    Friend LastResult As Integer

    ' Preferences Variables
    Friend Hostname As String
    ''' <summary>
    ''' Gates only the extra diagnostic Log calls; ReadValues does not load it.
    ''' </summary>
    Friend _VerboseLogging As Boolean
    ''' <summary>
    ''' Set only after ReadValues gets through every setting without an exception.
    ''' </summary>
    Friend LoadedParameters As Boolean
    ''' <summary>
    ''' Interval in seconds; TimerStart multiplies it by 1000 for the timer, so the default 600
    ''' gives 600000 ms.
    ''' </summary>
    Friend CheckSeconds As Integer
    Friend CheckEnabled As Boolean
    Friend LoggingEnabled As Boolean
    Friend NotifyEnabled As Boolean
    Friend SMSNotifyEnable As Boolean
    ''' <summary>
    ''' Format provider used both to write the last check time and to parse it back, so
    ''' GetLastCheckTime reads the same pattern RunCheck wrote.
    ''' </summary>
    Friend myDTFI As System.Globalization.DateTimeFormatInfo

    'SetParameteres Variables
    ' Private variables
    Private IconName As String = "HM_Plugin.w3c.ico"
    ' Public variables
    Public _Name = "CheckHttp"

    ' Specific variables
    Dim webserver As String = ""
    ''' <summary>
    ''' Sixteen slots, indices 0 to 15; only the first counturl are meaningful, and an index of 16
    ''' or more throws.
    ''' </summary>
    Public myurls(15) As Url2check
    ''' <summary>
    ''' Number of slots in myurls that ReadValues or Import filled.
    ''' </summary>
    Public counturl As Integer

    ''' <summary>
    ''' Looks up the resource named IconName in the assembly of the code that called this function.
    ''' A missing resource gives a null stream and the Bitmap constructor throws; that is logged and
    ''' the function returns Nothing.
    ''' </summary>
    Public Function CheckIcon() As Drawing.Image
        Try
            Dim ImageStream As System.IO.Stream 'Reading from assembly resource
            ImageStream = System.Reflection.Assembly.GetCallingAssembly().GetManifestResourceStream(IconName)
            Dim bmp As New Drawing.Bitmap(ImageStream)
            Return bmp
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Reads the code that RunCheck stores as text. Nothing returned from an Integer function
    ''' becomes 0, so a missing value reads the same as a successful check.
    ''' </summary>
    Public Function GetLastStatus() As Integer
        Try
            Dim TempString As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastStatus", TempString) = False Then
                Return Nothing
            Else
                Return TempString
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returns the message text of the last RunCheck, or a fixed note when it has never been
    ''' stored.
    ''' </summary>
    Public Function GetLastStatusDetails() As String
        Try
            Dim TempString As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastStatusDetails", TempString) = False Then
                Return "The result details is null, maybe the check has never been started..."
            Else
                Return TempString
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' A missing value gives the current time. Text that does not parse with myDTFI is logged, and
    ''' the function then returns the default Date value.
    ''' </summary>
    Public Function GetLastCheckTime() As Date
        Try
            Dim TempString As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastCheckTime", TempString) = False Then
                Return Now()
            Else
                Return DateTime.Parse(TempString, myDTFI)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Fallback for the per-check Hostname setting, used by ReadValues when that value is missing.
    ''' </summary>
    Public Sub GetHostname()
        Try
            Hostname = System.Environment.MachineName
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the shared HealthMonitor\HostName value rather than the per-check one, and falls back
    ''' to the machine name.
    ''' </summary>
    Public Function GetHostnameAlias()
        Dim s As String
        s = ""
        If ReadValue("HKLM\SOFTWARE\HealthMonitor\HostName", s) = False Then s = System.Environment.MachineName
        Return s
    End Function

    ''' <summary>
    ''' SMSNotify chooses between the two host methods. Both receive the same seven arguments in
    ''' this order, and a host method with another parameter count makes Invoke throw, which is
    ''' logged.
    ''' </summary>
    Public Function Notify(ByVal Result As Integer, ByVal MessageString As String, Optional ByVal SMSNotify As Boolean = False)
        Dim myInstanceFlags As BindingFlags
        Dim myMethodInfo As MethodInfo
        Dim myParameters As Object
        Dim myObject As Object
        Dim HostType As Type
        Try
            myInstanceFlags = BindingFlags.InvokeMethod Or BindingFlags.Static Or BindingFlags.Public
            HostType = Assembly.GetEntryAssembly.GetType(CallerNamespace & ".ProcessNotification")
            If SMSNotify = True Then
                myMethodInfo = HostType.GetMethod("ProcessNotificationEngineSMS", myInstanceFlags)
            Else
                myMethodInfo = HostType.GetMethod("ProcessNotificationEngine", myInstanceFlags)
            End If
            myObject = Nothing
            ' ReDim to upper bound 6 gives the seven arguments. Items 3 and 4 carry the previous
            ' run's result and time, because RunCheck updates them only after notifying.
            ReDim myParameters(6)
            myParameters(0) = Hostname
            myParameters(1) = _Name
            myParameters(2) = Result
            myParameters(3) = LastResult
            myParameters(4) = LastTime
            myParameters(5) = MessageString
            myParameters(6) = False
            myMethodInfo.Invoke(myObject, myParameters)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Sends one event row to the host's Logging.Log2DB together with an extra column that holds
    ''' the URL in webserver. Consecutive successes are not logged.
    ''' </summary>
    Public Function Log2DB(ByVal Result As Integer, ByVal MessageString As String)
        Dim myInstanceFlags As BindingFlags, myMethodInfo As MethodInfo
        Dim myFieldList(0, 2) As String 'String(bound) To bound column on trend table, String(bound) for event
        Dim myParameters As Object
        Dim myObject As Object
        Dim HostType As Type
        Try
            ' Example: LastResult 0 or 3 and Result 0 means nothing changed, so no row is written.
            If Result = 0 And (LastResult = 0 Or LastResult = 3) Then Exit Function
            ' Example: LastResult 2 and Result 0 is stored as 3 to mark recovery. The webserver
            ' column then still holds the last failed URL that RunCheck assigned, because only the
            ' failure path changes it.
            If Result = 0 And (LastResult = 1 Or LastResult = 2) Then Result = 3
            myInstanceFlags = BindingFlags.InvokeMethod Or BindingFlags.Static Or BindingFlags.Public
            HostType = Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
            myMethodInfo = HostType.GetMethod("Log2DB", myInstanceFlags)
            myObject = Nothing
            ' A single row of name, column type and value, passed whole as the fifth argument.
            myFieldList(0, 0) = "WebServer" 'Do not count this column into myParameters
            myFieldList(0, 1) = "String255"
            myFieldList(0, 2) = webserver
            ReDim myParameters(4)
            myParameters(0) = Hostname
            myParameters(1) = _Name
            myParameters(2) = Result
            myParameters(3) = MessageString
            myParameters(4) = myFieldList
            myMethodInfo.Invoke(myObject, myParameters)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Tells the host's Logging.LogRunCheckDateTime that a run finished, with its result and the
    ''' current time formatted with myDTFI.
    ''' </summary>
    Public Function LogRunCheckDateTime(ByVal Result As Integer)
        Dim myInstanceFlags As BindingFlags
        Dim myMethodInfo As MethodInfo
        Dim myParameters As Object
        Dim myObject As Object
        Dim HostType As Type
        Try
            myInstanceFlags = BindingFlags.InvokeMethod Or BindingFlags.Static Or BindingFlags.Public
            HostType = Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
            myMethodInfo = HostType.GetMethod("LogRunCheckDateTime", myInstanceFlags)
            myObject = Nothing
            ReDim myParameters(3)
            myParameters(0) = Hostname
            myParameters(1) = _Name
            myParameters(2) = Result
            myParameters(3) = Now().ToString(myDTFI)
            myMethodInfo.Invoke(myObject, myParameters)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Writes one line to the host's text log with the check name in brackets in front. It has no
    ''' handler of its own, so a failure to find or call the host method reaches the caller, even
    ''' from inside another method's Catch block.
    ''' </summary>
    Public Function Log(ByVal messagestring As String)
        Dim myInstanceFlags As BindingFlags
        myInstanceFlags = BindingFlags.InvokeMethod Or BindingFlags.Static Or BindingFlags.Public
        Dim HostType As Type
        HostType = Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
        Dim myMethodInfo As MethodInfo
        myMethodInfo = HostType.GetMethod("TextFileLogging", myInstanceFlags)
        Dim myObject As Object
        Dim myParameters As Object
        myObject = Nothing
        ReDim myParameters(0)
        myParameters(0) = "[" & _Name & "] " & messagestring
        myMethodInfo.Invoke(myObject, myParameters)

    End Function
    ''' <summary>
    ''' Settings are reloaded first so the interval and enabled flag match the registry. The due
    ''' time equals the period, so the first check comes one full interval after the start, not at
    ''' once.
    ''' </summary>
    Public Sub TimerStart()
        Try
            ReadValues()
            If CheckEnabled = True Then

                ' CheckSeconds above 2147483 overflows Integer when multiplied by 1000; the
                ' exception is logged and the timer is left unchanged. When the check is disabled,
                ' a timer that is already running is also left as it is.
                CheckTimer.Change(CheckSeconds * 1000, CheckSeconds * 1000)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub
    Public Sub TimerStop()
        ' -1 for both due time and period is Timeout.Infinite, which stops further callbacks.
        CheckTimer.Change(-1, -1)
    End Sub

    ''' <summary>
    ''' Timer callback; the state object is ignored. It always runs a non-interactive check, so
    ''' notifications and database logging follow the settings.
    ''' </summary>
    Public Sub TimerFire(ByVal udtObject As Object)
        If _VerboseLogging = True Then Log("Run Check")
        RunCheck()
    End Sub


    ''' <summary>
    ''' Reads through the WScript.Shell COM object by late binding, with a full path such as
    ''' HKLM\...\CheckSeconds. Any error gives False and leaves KeyValue as the caller passed it in,
    ''' which is why callers set defaults themselves.
    ''' </summary>
    Public Function ReadValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
        Dim objRegistry
        Dim Returnvalue As Boolean = False
        Try


            objRegistry = CreateObject("Wscript.Shell")
            KeyValue = objRegistry.RegRead(KeyName)
            Returnvalue = True
        Catch
        End Try

        Return Returnvalue
    End Function


    ''' <summary>
    ''' Every value is stored as REG_SZ. Integers and Booleans passed here become text such as "600"
    ''' or "True", and ReadValues converts that text back. A failure is logged and gives False.
    ''' </summary>
    Public Function WriteStringValue(ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        Dim objRegistry
        Dim Returnvalue As Boolean = True
        Try
            objRegistry = CreateObject("Wscript.Shell")
            objRegistry.RegWrite(KeyName, KeyValue, "REG_SZ")
        Catch
            Returnvalue = False
            Log("Failed to Write registry value: " & KeyName)

        End Try
        Return Returnvalue
    End Function

    ' The proxy password is kept encrypted for the current user (DPAPI), as text in Base64, and
    ' ReadPasswordValue gives it back in plain text; a value saved in plain text before does not
    ' decrypt and is given back as it is.
    Public Function WritePasswordValue(ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        ' With CurrentUser scope, only the same Windows account can decrypt; under another account
        ' ReadPasswordValue gives back the Base64 text.
        Return WriteStringValue(KeyName, Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(KeyValue), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))
    End Function

    ''' <summary>
    ''' The result only reports whether the value exists. A failed decryption still returns True,
    ''' with the stored text unchanged.
    ''' </summary>
    Public Function ReadPasswordValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
        Dim Returnvalue As Boolean = ReadValue(KeyName, KeyValue)
        Try
            If Returnvalue Then KeyValue = Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(KeyValue), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch
        End Try
        Return Returnvalue
    End Function

    ''' <summary>
    ''' XPath such as //CheckHttp/Url0 takes the first match under any element named after _Name. A
    ''' missing node gives Nothing, whose InnerText throws, and that becomes the "**Error**"
    ''' sentinel the callers test for. A real value of that exact text cannot be told apart from a
    ''' missing one.
    ''' </summary>
    Private Function SearchParameter(ByVal Doc As XmlDocument, ByVal ParameterName As String) As String
        Try
            Dim NodoTrovato As XmlNode = Doc.SelectSingleNode("//" & CStr(_Name) & "/" & ParameterName)
            SearchParameter = NodoTrovato.InnerText
        Catch ex As Exception
            If _VerboseLogging = True Then Log("Error importing parameter:" & ParameterName)
            SearchParameter = "**Error**"
        End Try
    End Function

    ''' <summary>
    ''' Joins the text of every match with ";" and splits it again, so a text containing ";" yields
    ''' extra items. Example: nodes "a" and "b;c" give {"a","b","c"}, and one empty node gives {""}.
    ''' No match gives an empty array; an exception gives Nothing.
    ''' </summary>
    Private Function SearchParameterArray(ByVal Doc As XmlDocument, ByVal ParameterName As String) As String()
        Try
            Dim NodiTrovati As XmlNodeList, ElementoTrovato As XmlNode, stringone As String
            stringone = ""
            NodiTrovati = Doc.SelectNodes("//" & CStr(_Name) & "/" & ParameterName)
            For Each ElementoTrovato In NodiTrovati
                stringone = stringone & ElementoTrovato.InnerText & ";"
            Next
            If stringone <> "" Then
                stringone = stringone.Remove(stringone.Length - 1, 1)
                Return stringone.Split(";"c)
            Else
                Return CType(Array.CreateInstance(GetType(String), 0), String())
            End If

        Catch ex As Exception
            If _VerboseLogging = True Then Log("Error importing parameter:" & ParameterName)
        End Try
    End Function

    ''' <summary>
    ''' The element is created in the parent's own document, because XML nodes cannot be appended
    ''' across documents. innerText Nothing leaves the element empty.
    ''' </summary>
    Public Function CreateAppendElement(ByVal parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal innerText As String = Nothing) As System.Xml.XmlElement
        Dim elem As System.Xml.XmlElement = parentNode.OwnerDocument.CreateElement(name)
        If Not innerText Is Nothing Then elem.InnerText = innerText
        parentNode.AppendChild(elem)
        Return elem
    End Function


    ''' <summary>
    ''' Missing settings get defaults (600 seconds, all flags False, the machine name) and trigger a
    ''' write-back. Text that does not convert, such as "abc" for CheckSeconds, throws into the
    ''' outer handler, which skips the remaining settings and leaves LoadedParameters unchanged.
    ''' </summary>
    Public Sub ReadValues()
        ' Read all preferences keys, if a key is missing then write it with the reference values
        Try
            ' FullyLoadedParams becomes False when any setting was missing; that is what triggers
            ' the write-back below.
            Dim FullyLoadedParams As Boolean = True, TempString As String
            If _VerboseLogging = True Then Log("Reading Values")
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CheckSeconds", TempString) = False Then
                CheckSeconds = 600
                FullyLoadedParams = False
            Else
                CheckSeconds = TempString
            End If
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CheckEnabled", TempString) = False Then
                CheckEnabled = False
                FullyLoadedParams = False
            Else
                CheckEnabled = TempString
            End If
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\LoggingEnabled", TempString) = False Then
                LoggingEnabled = False
                FullyLoadedParams = False
            Else
                LoggingEnabled = TempString
            End If
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\NotifyEnabled", TempString) = False Then
                NotifyEnabled = False
                FullyLoadedParams = False
            Else
                NotifyEnabled = TempString
            End If
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\SMSNotifyEnable", TempString) = False Then
                SMSNotifyEnable = False
                FullyLoadedParams = False
            Else
                SMSNotifyEnable = TempString
            End If
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Hostname", Hostname) = False Then
                GetHostname()
                FullyLoadedParams = False
            End If

            ' A missing count only gives 0 and does not force a write-back, unlike the settings
            ' above.
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CountUrl", TempString) = False Then
                counturl = 0
            Else
                counturl = TempString
                Dim i As Integer
                ' Each slot gets a fresh object, and missing Url or StatusUrl values keep that
                ' object's defaults. A count above 16 throws at index 16 into the outer handler;
                ' slots past the count keep whatever they held.
                For i = 0 To counturl - 1
                    myurls(i) = New Url2check
                    ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Url" & CStr(i), myurls(i).Url)
                    ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\StatusUrl" & CStr(i), myurls(i).StatusUrl)
                Next
            End If

            ' Runs after the URL list is loaded, so the write-back keeps the list as it was read.
            If FullyLoadedParams = False Then
                If _VerboseLogging = True Then Log("Some parameters weren't readed correctly, I set it to the default values and saved")
                WriteValues()
            End If


            LoadedParameters = True
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    ' -------------------------------------------------------------------------
    ' [Method] WriteValues
    ' -------------------------------------------------------------------------
    Public Sub WriteValues()
        ' Write all preferences keys, without reading before.
        Try
            ' Writes the settings, then deletes the Url/StatusUrl names of the count stored
            ' before, then writes the new count and list. The deletion matters when the list
            ' shrinks: with an old count of 5 and a new one of 3, Url3 and Url4 would otherwise
            ' remain.
            If _VerboseLogging = True Then Log("Writing Values")
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CheckSeconds", CheckSeconds)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CheckEnabled", CheckEnabled)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\LoggingEnabled", LoggingEnabled)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\NotifyEnabled", NotifyEnabled)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\SMSNotifyEnable", SMSNotifyEnable)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Hostname", Hostname)

            Dim OldCountUrl As Integer
            ' The Integer goes through the ByRef String parameter by conversion. When the value is
            ' missing it stays 0, so no names are deleted.
            ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CountUrl", OldCountUrl)


            Dim TempRegistryKey As Microsoft.Win32.RegistryKey
            Dim t As Integer
            For t = 0 To OldCountUrl - 1
                ' Opened writable on each pass and closed after deleting that pair.
                TempRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\HealthMonitor\Check\" & CStr(_Name), True)
                ' The names are deleted in the case they are written in. DeleteValue throws when a
                ' value is absent, and the outer handler then skips all remaining writes, CountUrl
                ' included.
                TempRegistryKey.DeleteValue("Url" & t)
                TempRegistryKey.DeleteValue("StatusUrl" & t)
                TempRegistryKey.Close()
            Next
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\CountUrl", counturl)

            ' Each pair has its own handler, so a slot that was never created is logged and the
            ' remaining entries are still written.
            For t = 0 To counturl - 1
                Try
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Url" & CStr(t), myurls(t).Url)
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\StatusUrl" & CStr(t), myurls(t).StatusUrl)
                Catch ex As Exception
                    Log(ex.ToString)
                End Try
            Next

        Catch ex As Exception
            Log(ex.ToString)
        End Try


    End Sub


    ''' <summary>
    ''' interactive True skips notifications and database logging, but the run still updates
    ''' LastResult, LastTime and the stored status, which later timer runs compare against.
    ''' </summary>
    Public Sub RunCheck(Optional ByVal interactive As Boolean = False)
        Dim urlconn As Net.WebRequest
        Dim proxyreq As Net.WebRequest
        Dim ProxyUri As Uri
        Dim userauth As Net.NetworkCredential
        Dim Result As Integer
        Dim fail As String
        Dim ok As String
        Dim i As Integer
        Dim enabledcount As Integer
        Dim failurl As Integer
        Dim ProxySetting As String

        Dim ProxyAddress As String
        Dim ProxyPort As String
        Dim UserName As String
        Dim UserPassword As String
        Dim TempString As String
        ' Each run has its own response, so that a timer run and a check from the window at the
        ' same time close only their own.
        Dim respcheckURL As Net.WebResponse

        Try

            ' This request is never sent; it only supplies the Proxy object, with its credentials,
            ' for the per-URL requests below.
            proxyreq = Net.WebRequest.Create("http://www.io.it")

            'read null proxy
            ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Proxy", ProxySetting)

            ' "None" means a direct connection. "Browser Settings", a missing value or any other
            ' text keeps the default proxy that WebRequest.Create gave the request.
            If ProxySetting = "None" Then proxyreq.Proxy = Net.GlobalProxySelection.GetEmptyWebProxy


            If ProxySetting = "Browser Settings" Then
                'Caso il default all'cazzo
            End If
            If ProxySetting = "Manually" Then ' read parameters for Manual Proxy
                ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAddress", ProxyAddress)
                ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPort", ProxyPort)
                ProxyUri = New Uri("http://" & ProxyAddress & ":" & ProxyPort)
                proxyreq.Proxy = New Net.WebProxy(ProxyUri)
                ' Only the existence of ProxyAuthenticated is tested, not its text, so any stored
                ' value turns credentials on.
                If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAuthenticated", TempString) Then
                    ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyUser", UserName)
                    ReadPasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPassword", UserPassword)
                    userauth = New Net.NetworkCredential(UserName, UserPassword)
                    ' The credentials go on the shared proxy object, which every URL request below
                    ' reuses.
                    proxyreq.Proxy.Credentials = userauth
                End If
            End If


            For i = 0 To counturl - 1
                ' Disabled entries are skipped and counted neither as enabled nor as failed.
                If myurls(i).StatusUrl = True Then
                    Try


                        ' With 3 enabled URLs of which 1 fails, enabledcount is 3 and failurl is
                        ' 1, which gives Result 1 below.
                        enabledcount = enabledcount + 1
                        ' The address without spaces is stored back into the slot, so the change
                        ' lasts in memory and is saved by a later WriteValues.
                        myurls(i).Url = myurls(i).Url.Replace(" ", "")
                        urlconn = Net.WebRequest.Create(myurls(i).Url)
                        urlconn.Proxy = proxyreq.Proxy
                        ' 10000 ms per URL, so a run can take up to ten seconds for each enabled
                        ' address.
                        urlconn.Timeout = 10000
                        ' GetResponse throws for connection errors and, with HTTP, also for error
                        ' statuses, so those count as failures too.
                        respcheckURL = urlconn.GetResponse
                        ok = ok & myurls(i).Url & " --> OK " & vbCrLf
                        respcheckURL.Close()

                    Catch ex As Exception

                        ' Fail and fail are the same variable, because VB names ignore case. Each
                        ' failure adds a line and, on timer runs with logging on, one database row
                        ' naming that URL.
                        Fail = Fail & "Connection fail to: " & myurls(i).Url & vbCrLf
                        failurl = failurl + 1
                        If interactive = False And LoggingEnabled = True Then
                            webserver = myurls(i).Url
                            Log2DB(2, ex.ToString)
                        End If
                    End Try
                End If
                ' Cleared so the next pass cannot see a request or response from an earlier
                ' address.
                respcheckURL = Nothing
                urlconn = Nothing

            Next
            ' Result has not been set yet in this block, so TempString starts as the list of OK
            ' URLs, and the tests below replace it on failure.
            If Result = 0 Then TempString = ok
            ' Example: two enabled URLs and two failures fail this test (2 = 2) and pass the next
            ' one, giving Result 2 with the failure list.
            If failurl <> enabledcount And failurl <> 0 Then
                Result = 1
                TempString = Fail
            End If

            If enabledcount = failurl And enabledcount <> 0 Then
                Result = 2
                TempString = Fail
            End If

            ' With nothing enabled, Result stays 0 and only the message changes.
            If enabledcount = 0 Then
                TempString = "All url to check are disabled"
            End If

        Catch ex As Exception
            ' An error, such as a proxy address that is no host name, is reported below as a
            ' failed check.
            Result = 2
            ' This replaces any partial lists gathered before the error.
            TempString = "Error performing check"
            Log(ex.ToString)

        End Try

        ' SMS and normal notification are independent, so both fire when both flags are on.
        If interactive = False Then
            If SMSNotifyEnable = True Then
                Notify(Result, TempString, True)
            End If

            If NotifyEnabled = True Then
                Notify(Result, TempString)
            End If

            ' Only a recovery goes to the database here, because failures were already logged URL
            ' by URL in the loop; Log2DB stores it as 3.
            If LoggingEnabled = True And Result = 0 And (LastResult = 1 Or LastResult = 2) Then
                Log2DB(Result, TempString)
            End If
            If LoggingEnabled = True Then
                LogRunCheckDateTime(Result)
            End If
        End If
        ' Updated only after notifying and logging, so those calls still received the previous
        ' run's values.
        LastTime = Now()
        LastResult = Result
        ' These three values are what GetLastStatus, GetLastStatusDetails and GetLastCheckTime
        ' read back.
        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastStatus", CStr(Result))
        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastStatusDetails", TempString)
        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\GetLastCheckTime", Now().ToString(myDTFI))
    End Sub

    ''' <summary>
    ''' A validation pass first tests that every required element exists, and only then, when
    ''' Simulate is False and nothing failed, applies the values. Simulate shows errors in a message
    ''' box and changes nothing. An unreadable file or bad XML ends in the outer handler, and the
    ''' function returns False.
    ''' </summary>
    Public Function Import(ByVal FileName As String, Optional ByVal Simulate As Boolean = False) As Boolean
        Try
            If _VerboseLogging = True Then Log("Starting Import")
            Dim doc As New XmlDocument
            ' With no resolver, loading does not fetch external DTDs or entities the file refers
            ' to.
            doc.XmlResolver = Nothing
            doc.Load(FileName)
            Dim ParError As Boolean = False, i As Integer, s As String, tempuser As String
            ' Only presence is checked here; conversion happens in the apply pass.
            s = SearchParameter(doc, "CheckSeconds") : If s = "**Error**" Then ParError = True
            s = SearchParameter(doc, "CheckEnabled") : If s = "**Error**" Then ParError = True
            s = SearchParameter(doc, "LoggingEnabled") : If s = "**Error**" Then ParError = True
            s = SearchParameter(doc, "NotifyEnabled") : If s = "**Error**" Then ParError = True
            s = SearchParameter(doc, "SMSNotifyEnable") : If s = "**Error**" Then ParError = True
            s = SearchParameter(doc, "Hostname") : If s = "**Error**" Then ParError = True

            s = SearchParameter(doc, "CountUrl")
            If s = "**Error**" Then
                ParError = True
            Else
                Try
                    ' myurls holds 16 URLs: a larger count is an error, as a count that is no
                    ' number is.
                    If CInt(s) > myurls.Length Then ParError = True
                    ' CountUrl is read again and its text minus 1 is converted to a number, so "3"
                    ' checks Url0 to Url2 and "0" checks none.
                    For i = 0 To CDbl(SearchParameter(doc, "CountUrl") - 1)
                        s = SearchParameter(doc, "Url" & CStr(i)) : If s = "**Error**" Then ParError = True
                        s = SearchParameter(doc, "StatusUrl" & CStr(i)) : If s = "**Error**" Then ParError = True
                    Next
                Catch ex As Exception
                    ParError = True
                    If Simulate = False Then
                        Log(ex.ToString)
                    Else
                        MsgBox(ex.ToString)
                    End If

                End Try
            End If

            ' Proxy is always required. Address and port are required only for "Manually", and
            ' user and password only when Authenticated is exactly "True"; a missing Authenticated
            ' is not an error.
            s = SearchParameter(doc, "Proxy")
            If s = "**Error**" Then
                ParError = True
            Else
                Try
                    If s = "Manually" Then
                        s = SearchParameter(doc, "ProxyAddress")
                        If s = "**Error**" Then
                            ParError = True
                        Else
                            s = SearchParameter(doc, "ProxyPort") : If s = "**Error**" Then ParError = True
                        End If
                        tempuser = SearchParameter(doc, "Authenticated")
                        If tempuser = "True" Then
                            s = SearchParameter(doc, "ProxyUser")
                            If s = "**Error**" Then
                                ParError = True
                            Else
                                s = SearchParameter(doc, "ProxyPassword") : If s = "**Error**" Then ParError = True
                            End If
                        End If

                    End If
                Catch ex As Exception
                    If Simulate = False Then
                        Log(ex.ToString)
                    Else
                        MsgBox(ex.ToString)
                    End If

                End Try
            End If

            ' Each value converts implicitly as it is assigned. Text such as "maybe" for
            ' CheckEnabled throws after CheckSeconds is already set, and the outer handler then
            ' makes Import return False.
            If Simulate = False And ParError = False Then
                CheckSeconds = SearchParameter(doc, "CheckSeconds")
                CheckEnabled = SearchParameter(doc, "CheckEnabled")
                LoggingEnabled = SearchParameter(doc, "LoggingEnabled")
                NotifyEnabled = SearchParameter(doc, "NotifyEnabled")
                SMSNotifyEnable = SearchParameter(doc, "SMSNotifyEnable")
                Hostname = SearchParameter(doc, "Hostname")

                ' These settings stay in the module fields and reach the registry only through
                ' WriteValues.
                counturl = SearchParameter(doc, "CountUrl")
                For i = 0 To counturl - 1
                    myurls(i) = New Url2check
                    myurls(i).Url = SearchParameter(doc, "Url" & CStr(i))
                    myurls(i).StatusUrl = SearchParameter(doc, "StatusUrl" & CStr(i))
                Next

                Try

                    ' Proxy settings go straight to the registry, because RunCheck reads them
                    ' there on each run rather than from fields; the password is stored encrypted.
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Proxy", SearchParameter(doc, "Proxy"))
                    If SearchParameter(doc, "Proxy") = "Manually" Then
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAddress", SearchParameter(doc, "ProxyAddress"))
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPort", SearchParameter(doc, "ProxyPort"))
                        If SearchParameter(doc, "Authenticated") = "True" Then
                            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAuthenticated", SearchParameter(doc, "Authenticated"))
                            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyUser", SearchParameter(doc, "ProxyUser"))
                            WritePasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPassword", SearchParameter(doc, "ProxyPassword"))
                        End If

                    End If

                Catch ex As Exception
                    If Simulate = False Then
                        Log(ex.ToString)
                    Else
                        MsgBox(ex.ToString)
                    End If
                End Try
            End If

            ' True only when every required element was found.
            Return Not ParError

        Catch ex As Exception
            ' Simulate decides whether errors go to the log or to a message box.
            If Simulate = False Then
                Log(ex.ToString)
            Else
                MsgBox(ex.ToString)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds an element named after _Name with the same child names Import looks for. A registry
    ''' without a Proxy value yields no Proxy element, and Import then rejects the XML. The element
    ''' belongs to a new document but is never appended to it.
    ''' </summary>
    Public Function Export() As System.Xml.XmlElement
        Try

            If _VerboseLogging = True Then Log("Starting Export")

            Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
            Dim root As System.Xml.XmlElement = doc.CreateElement(CStr(_Name))
            CreateAppendElement(root, "CheckSeconds", CStr(CheckSeconds))
            CreateAppendElement(root, "CheckEnabled", CStr(CheckEnabled))
            CreateAppendElement(root, "LoggingEnabled", CStr(LoggingEnabled))
            CreateAppendElement(root, "NotifyEnabled", CStr(NotifyEnabled))
            CreateAppendElement(root, "SMSNotifyEnable", CStr(SMSNotifyEnable))
            CreateAppendElement(root, "Hostname", Hostname)

            Dim i As Integer
            ' The six settings above come from the fields as they were. Only the URL list, written
            ' after this reload, reflects the registry, and the reload may itself write defaults
            ' back.
            ReadValues()

            CreateAppendElement(root, "CountUrl", CStr(counturl))
            For i = 0 To counturl - 1
                CreateAppendElement(root, "Url" & CStr(i), myurls(i).Url)
                ' StatusUrl is written as "True" or "False", the text Import converts back.
                CreateAppendElement(root, "StatusUrl" & CStr(i), CStr(myurls(i).StatusUrl))
            Next

            Dim TempString As String, ProxySetting As String, TempString3 As String, TempString4 As String

            'read null proxy
            ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\Proxy", ProxySetting)
            If ProxySetting = "None" Then CreateAppendElement(root, "Proxy", "None")



            If ProxySetting = "Browser Settings" Then
                'Caso il default all'cazzo
                CreateAppendElement(root, "Proxy", "Browser Settings")
            End If
            If ProxySetting = "Manually" Then ' read parameters for Manual Proxy
                CreateAppendElement(root, "Proxy", "Manually")
                If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAddress", TempString) Then CreateAppendElement(root, "ProxyAddress", TempString)
                If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPort", TempString3) Then CreateAppendElement(root, "ProxyPort", TempString3)
                If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyAuthenticated", TempString4) Then
                    CreateAppendElement(root, "Authenticated", TempString4)
                    If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyUser", TempString3) Then CreateAppendElement(root, "ProxyUser", TempString3)
                    ' The password is written in decrypted form, and Import encrypts it again when
                    ' saving.
                    If ReadPasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\" & CStr(_Name) & "\ProxyPassword", TempString) Then CreateAppendElement(root, "ProxyPassword", TempString)
                End If
            End If


            Return root
        Catch ex As Exception
            ' Errors go to a message box and the function returns Nothing.
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Describes the extra database column as one row with the type first and the column name
    ''' second, while Log2DB sends name, type and value in that order.
    ''' </summary>
    Public Function GetFieldsList() As String(,)
        Try
            Dim myFieldList(0, 1) As String 'String(bound) To bound column on trend table, String(bound) for event
            myFieldList(0, 0) = "String255"
            myFieldList(0, 1) = "WebServer"
            Return myFieldList
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
End Module
