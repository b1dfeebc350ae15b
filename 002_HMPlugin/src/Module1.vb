' Runs a periodic free-space check over a machine's local fixed disks and reports the outcome to
' the host program. Settings live as registry values under a per-check key built from _Name.
' ReadValues loads them and writes defaults back for any that are missing, and TimerStart then
' arms CheckTimer so that TimerFire calls RunCheck. RunCheck queries WMI, builds a details text,
' hands it to the host through reflection and stores the last status in the registry, where the
' GetLast functions read it back. Import and Export move the same six settings to and from XML.
' _Name, CallerNamespace, myDTFI and CheckTimer are read but never assigned here, so they must be
' set before any of this runs.
Imports System.IO
Imports System.Globalization
Imports System.Xml
Module Module1
  ''' <summary>
  ''' TimerStart and TimerStop change its schedule, and TimerFire matches its callback signature of
  ''' one Object state argument.
  ''' </summary>
  Friend CheckTimer As System.Threading.Timer
  ''' <summary>
  ''' Namespace prefix in the entry assembly under which the host's ProcessNotification and Logging
  ''' types are looked up by name; every reflective call depends on it.
  ''' </summary>
  Friend CallerNamespace As String
  ''' <summary>
  ''' LastTime and LastResult hold the previous RunCheck in memory and are passed to the
  ''' notification engine next to the new result.
  ''' </summary>
  Friend LastTime As DateTime
  Friend LastResult As Integer
  Friend Hostname As String
  Friend _VerboseLogging As Boolean
  Friend LoadedParameters As Boolean
  Friend CheckSeconds As Integer
  Friend CheckEnabled As Boolean
  Friend LoggingEnabled As Boolean
  ''' <summary>
  ''' Used both to write GetLastCheckTime and to parse it back, so both sides use the same date
  ''' format.
  ''' </summary>
  Friend myDTFI As DateTimeFormatInfo
  Friend _Name As String
  Dim IconName As String = "HM_Plugin.Disk.ico"
  ''' <summary>
  ''' Any value other than "Percentage" makes RunCheck compare free megabytes instead of percent
  ''' used.
  ''' </summary>
  Public CheckType As String = "Percentage"
  ''' <summary>
  ''' With Percentage, 10 means a drive fails when more than 90 percent is used; otherwise a drive
  ''' fails when less than 10 MB is free.
  ''' </summary>
  Public CheckThreshold As Double = 10

  Function CheckIcon() As Image
    Try
      Dim IconBitmap As Bitmap
      ' If no resource has this exact name, the stream is Nothing, the Bitmap constructor throws,
      ' and the function logs the error and returns Nothing.
      Dim IconStream As System.IO.Stream = System.Reflection.Assembly.GetCallingAssembly().GetManifestResourceStream(IconName)
      IconBitmap = New Bitmap(IconStream)
      Return IconBitmap
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Function
  Function GetLastStatus() As Integer
    Try
      Dim strResult As String
      ' The status is stored as text by RunCheck (0 or 2) and converted implicitly to Integer; a
      ' missing value gives 0.
      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", strResult) = False Then Return 0
      Return strResult
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Function

  Function GetLastStatusDetails() As String
    Try
      Dim strResult As String
      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", strResult) = False Then Return "The result details is null, maybe the check has never been started..."
      Return strResult
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  Function GetLastCheckTime() As DateTime
    Try
      Dim strResult As String
      ' Before any check has stored a time, the current time is returned.
      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", strResult) = False Then Return Now
      Return DateTime.Parse(strResult, myDTFI)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  Sub GetHostname()
    Try
      Dim wmiObj As Object
      Dim objItems As Object
      Dim objItem As Object

      ' Queries the local machine; Win32_ComputerSystem normally has one instance, and the loop
      ' keeps the last name seen.
      wmiObj = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\cimv2")
      objItems = wmiObj.ExecQuery("Select * from Win32_ComputerSystem")

      For Each objItem In objItems
        Hostname = objItem.name
      Next
    Catch ex As Exception
      ' The fallback still gives RunCheck a machine name for its WMI path.
      Hostname = "Localhost"
      Log("Failed to retrieve hostname" & vbCrLf & ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Late-bound call to the host's public static ProcessNotificationEngine; the arguments are
  ''' positional, so their order must match its parameter list.
  ''' </summary>
  Function Notify(ByVal Result As Integer, ByVal MessageString As String)
    Try
      Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
      Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".ProcessNotification")
      Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("ProcessNotificationEngine", flags)
      Dim objInstance As Object = Nothing
      Dim Args As Object
      Args = New Object(6) {}
      Args(0) = Hostname
      Args(1) = _Name
      Args(2) = Result
      ' These still hold the previous run, because RunCheck updates them only after calling
      ' Notify.
      Args(3) = LastResult
      Args(4) = LastTime
      Args(5) = MessageString
      Args(6) = False

      objMethod.Invoke(objInstance, Args)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Same reflective pattern as Notify, sending host, check name, result and message to the host's
  ''' Logging.Log2DB.
  ''' </summary>
  Function Log2DB(ByVal Result As Integer, ByVal MessageString As String)
    Try
      Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
      Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
      Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("Log2DB", flags)
      Dim objInstance As Object = Nothing
      Dim Args As Object

      ' The fifth argument, the trend field list, stays Nothing: this check has no extra fields.
      Args = New Object(4) {}
      Args(0) = Hostname
      Args(1) = _Name
      Args(2) = Result
      Args(3) = MessageString

      objMethod.Invoke(objInstance, Args)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Log has no Try block, so if the host's Logging type or TextFileLogging method cannot be found
  ''' the exception propagates; because every Catch here calls Log, it then escapes from that Catch.
  ''' </summary>
  Function Log(ByVal messagestring As String)
    Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
    Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
    Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("TextFileLogging", flags)
    Dim objInstance As Object = Nothing
    Dim Args As Object
    Args = New Object(0) {}
    ' With _Name "DiskCheck", "Run Check" is logged as "[DiskCheck] Run Check".
    Args(0) = "[" & _Name & "] " & messagestring
    objMethod.Invoke(objInstance, Args)
  End Function

  Sub TimerStart()
    ' Init Timer
    Try
      ' Settings are reloaded on every start, so registry edits take effect at the next
      ' TimerStart.
      ReadValues()
      ' Due time and period are both CheckSeconds in milliseconds: 600 gives a first run after
      ' 600000 ms and then every 600000 ms. When disabled, the timer's schedule is left as it was.
      If CheckEnabled = True Then CheckTimer.Change(CheckSeconds * 1000, CheckSeconds * 1000)
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Sub

  Sub TimerStop()
    ' -1 for due time and period stops further callbacks without disposing the timer, so
    ' TimerStart can arm it again.
    CheckTimer.Change(-1, -1)
  End Sub

  ''' <summary>
  ''' Runs on a thread-pool thread and calls RunCheck with interactive False, so each timed run
  ''' notifies the host.
  ''' </summary>
  Sub TimerFire(ByVal udtObject As Object)
    If _VerboseLogging = True Then Log("Run Check")
    RunCheck()
  End Sub

  ''' <summary>
  ''' Uses Wscript.Shell RegRead with a path beginning with a root abbreviation such as HKLM. It
  ''' returns False and logs when the value is missing or unreadable, leaving KeyValue as passed.
  ''' </summary>
  Function ReadValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
    ReadValue = False
    Try
      Dim actShell
      actShell = CreateObject("Wscript.Shell")
      KeyValue = actShell.RegRead(KeyName)
      ReadValue = True
    Catch ex As Exception
      Log("Failed to Read registry value: " & KeyName)
    End Try
  End Function

  ' Write argument value to Key
  Function WriteStringValue(ByVal KeyName As String, ByVal KeyValue As String) As Boolean
    ' Starts True and becomes False only when RegWrite throws; REG_SZ stores every setting,
    ' numbers and Booleans included, as text.
    WriteStringValue = True
    Try
      Dim objShell
      objShell = CreateObject("Wscript.Shell")
      objShell.RegWrite(KeyName, KeyValue, "REG_SZ")
    Catch ex As Exception
      WriteStringValue = False
      Log("Failed to Write registry value: " & KeyName)
    End Try
  End Function

  Private Function SearchParameter(ByVal Doc As System.Xml.XmlDocument, ByVal ParameterName As String) As String
    Dim Node As System.Xml.XmlNode
    Try
      ' Finds the first element named ParameterName under any element named _Name. With no match
      ' Node is Nothing, InnerText throws, and the "**Error**" sentinel that Import tests for is
      ' returned.
      Node = Doc.SelectSingleNode("//" & _Name & "/" & ParameterName)
      Return Node.InnerText
    Catch ex As Exception
      If _VerboseLogging = True Then Log("Error importing parameter:" & ParameterName)
      Return "**Error**"
    End Try
  End Function

  ''' <summary>
  ''' Joins every match's text with ";", drops the last separator and splits again: texts C: and D:
  ''' give "C:;D:;", then "C:;D:", then {"C:","D:"}. No match gives an empty array, and a text
  ''' containing ";" becomes several entries.
  ''' </summary>
  Private Function SearchParameterArray(ByVal Doc As System.Xml.XmlDocument, ByVal ParameterName As String) As String()
    Dim Result() As String
    Try
      Dim Node As System.Xml.XmlNode
      Dim NodeList As System.Xml.XmlNodeList
      Dim ResultList As String
      ResultList = ""
      NodeList = Doc.SelectNodes("//" & _Name & "/" & ParameterName)
      For Each Node In NodeList
        ResultList = ResultList & Node.InnerText & ";"
      Next
      If ResultList <> "" Then
        ResultList = ResultList.Remove(ResultList.Length - 1, 1)
        Result = ResultList.Split(";"c)
        Return Result
      Else
        ReDim Result(-1)
        Return Result
      End If
    Catch ex As Exception
      If _VerboseLogging = True Then Log("Error importing parameter:" & ParameterName)
    End Try
  End Function

  Public Function CreateAppendElement(ByVal parentNode As System.Xml.XmlNode, _
                                      ByVal name As String, _
                                      Optional ByVal innerText As String = Nothing) _
                                  As System.Xml.XmlElement

    ' To create an element directly, you have to
    ' specify the owner document of the XmlDocument.
    Dim element As XmlElement = parentNode.OwnerDocument.CreateElement(name)
    ' A Nothing innerText leaves the element empty; Export passes non-string values, which convert
    ' implicitly to text.
    If Not (innerText Is Nothing) Then
      element.InnerText = innerText
    End If
    parentNode.AppendChild(element)

    Return element
  End Function

  Sub ReadValues()
    Try
      Dim FullyLoadedParams As Boolean
      ' Basic Checks
      FullyLoadedParams = True

      If _VerboseLogging = True Then Log("Reading Values")

      ' Callers pass Integer, Boolean and Double fields to ReadValue's ByRef String, so the text
      ' is converted when ReadValue returns. Text that cannot convert throws, which skips the
      ' remaining reads and LoadedParameters.
      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckSeconds", CheckSeconds) = False Then
        CheckSeconds = 600
        FullyLoadedParams = False
      End If

      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckEnabled", CheckEnabled) = False Then
        CheckEnabled = True
        FullyLoadedParams = False
      End If

      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\LoggingEnabled", LoggingEnabled) = False Then
        LoggingEnabled = False
        FullyLoadedParams = False
      End If

      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Hostname", Hostname) = False Then
        ' With no stored hostname, the name comes from WMI on the local machine.
        GetHostname()
        FullyLoadedParams = False
      End If

      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckType", CheckType) = False Then
        CheckType = "Percentage"
        FullyLoadedParams = False
      End If

      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckThreshold", CheckThreshold) = False Then
        CheckThreshold = 10
        FullyLoadedParams = False
      End If

      ' If any value was missing, all six are written back, defaults included, so the next read
      ' finds a complete set.
      If FullyLoadedParams = False Then
        If _VerboseLogging = True Then Log("Some parameters weren't readed correctly, I set it to the default values and saved")
        WriteValues()
      End If

      ' Set even when defaults were used; only an exception leaves it unchanged.
      LoadedParameters = True
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Sub

  Sub WriteValues()
    Try
      If _VerboseLogging = True Then Log("Writing Values")
      ' A failed write is logged inside WriteStringValue and does not stop the following writes;
      ' True is stored as "True".
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckSeconds", CheckSeconds)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckEnabled", CheckEnabled)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\LoggingEnabled", LoggingEnabled)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Hostname", Hostname)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckType", CheckType)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckThreshold", CheckThreshold)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Sub

  Sub RunCheck(Optional ByVal interactive As Boolean = False)
    Dim ResultNumber As Integer
    Dim MessageString As String
    Try
      Dim DetailsOutput As String
      Dim wmiObj As Object
      Dim objItems As Object
      Dim objitem As Object
      Dim DriveStatus As String
      Dim MBSize As Object
      Dim FreeSpace As Object
      Dim Used As Object
      Dim Percentage As Object
      Dim DriveQuery As String
      ' DriveType 3 restricts the query to local fixed disks.
      DriveQuery = "SELECT * FROM Win32_LogicalDisk WHERE DriveType = 3"
      DetailsOutput = "OK"
      If _VerboseLogging = True Then Log("Activating WMI")
      ' Connects to the machine named in Hostname and requests the Security and Backup privileges.
      wmiObj = GetObject("winmgmts:{impersonationLevel=impersonate,(Security,Backup)}!\\" & Hostname & "\root\cimv2")
      objItems = wmiObj.ExecQuery(DriveQuery)
      For Each objitem In objItems
        DriveStatus = "OK"
        ' Bytes to MB (1048576 bytes) rounded to two decimals. Size 107374182400 and FreeSpace
        ' 8589934592 give 102400 MB and 8192 MB, Used 94208 and Percentage 92.
        FreeSpace = Math.Round(objitem.FreeSpace / 1048576, 2)
        MBSize = Math.Round(objitem.Size / 1048576, 2)
        Used = Math.Round(MBSize - FreeSpace, 2)
        Percentage = Math.Round((Used / MBSize) * 100, 2)
        If CheckType = "Percentage" Then
          ' With threshold 10, 92 is greater than 90, so that drive is reported.
          If Percentage > (100 - CheckThreshold) Then
            DriveStatus = "Error"
            ' The first failing drive replaces the initial "OK"; each later one is preceded by a
            ' separator line.
            If DetailsOutput = "OK" Then
              DetailsOutput = ""
            Else
              DetailsOutput = DetailsOutput & "________________________________________________" & vbNewLine
            End If
            DetailsOutput = DetailsOutput & "DriveType: " & vbTab & "Local hard disk." & vbNewLine & "Drive " & objitem.DeviceID & vbNewLine & "File System: " & vbTab & objitem.FileSystem & vbNewLine & "Drive Size = " & Int(MBSize) & "Mb" & vbNewLine & "Current free space = " & Int(FreeSpace) & " Mb" & vbNewLine & "Volume Name = " & objitem.VolumeName & vbNewLine & "Percentage Used = " & Percentage & vbNewLine
          End If
        Else
          ' Here the threshold is free megabytes: 8192 is not below 10, so the same drive passes.
          If FreeSpace < CheckThreshold Then
            DriveStatus = "Error"
            If DetailsOutput = "OK" Then
              DetailsOutput = ""
            Else
              DetailsOutput = DetailsOutput & "________________________________________________" & vbNewLine
            End If
            DetailsOutput = DetailsOutput & "DriveType: " & vbTab & "Local hard disk." & vbNewLine & "Drive " & objitem.DeviceID & vbNewLine & "File System: " & vbTab & objitem.FileSystem & vbNewLine & "Drive Size = " & Int(MBSize) & "Mb" & vbNewLine & "Current free space = " & Int(FreeSpace) & " Mb" & vbNewLine & "Volume Name = " & objitem.VolumeName & vbNewLine & "Percentage Used = " & Percentage & vbNewLine
          End If
        End If
        ' DetailsOutput is never reset to "OK", so after one drive fails the result stays 2 for
        ' the rest of the loop. If no disks are returned, ResultNumber keeps its default of 0.
        If DetailsOutput = "OK" Then
          ResultNumber = 0
        Else
          ResultNumber = 2
        End If
      Next
      MessageString = DetailsOutput
      ' An interactive run skips notification and database logging but still updates the last-run
      ' values below.
      If interactive = False Then ' never notify or log if is started by GUI
        Notify(ResultNumber, MessageString)
        If LoggingEnabled = True Then
          Log2DB(ResultNumber, MessageString)
        End If
      End If

      ' Mark last Time and Result
      LastTime = Now
      LastResult = ResultNumber
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", ResultNumber)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", MessageString)
      ' Formatted with myDTFI so that GetLastCheckTime can parse it with the same format.
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", Now.ToString(myDTFI))

    Catch ex As Exception
      ' On failure the exception goes to the log, and the registry keeps the previous run's values
      ' because the writes above are skipped.
      ResultNumber = 2
      MessageString = "Error performing check"
      Log(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Checks all six parameters first and applies none unless every one is present, so an incomplete
  ''' file never mixes old and new settings. Simulate True only reports completeness, and nothing is
  ''' written to the registry here.
  ''' </summary>
  Public Function Import(ByVal FileName As String, Optional ByVal Simulate As Boolean = False) As Boolean
    Try
      If _VerboseLogging = True Then Log("Starting Import")

      ' load XML doc
      Dim Doc As New System.Xml.XmlDocument
      ' Without a resolver, Load does not fetch external DTDs or entities.
      Doc.XmlResolver = Nothing
      Doc.Load(FileName)

      ' Start reading values
      Dim Errors As Boolean = False
      Dim Result As String
      Result = SearchParameter(Doc, "CheckSeconds")
      If Result = "**Error**" Then
        Errors = True
      End If
      Result = SearchParameter(Doc, "CheckEnabled")
      If Result = "**Error**" Then
        Errors = True
      End If
      Result = SearchParameter(Doc, "LoggingEnabled")
      If Result = "**Error**" Then
        Errors = True
      End If
      Result = SearchParameter(Doc, "Hostname")
      If Result = "**Error**" Then
        Errors = True
      End If
      Result = SearchParameter(Doc, "CheckType")
      If Result = "**Error**" Then
        Errors = True
      End If
      Result = SearchParameter(Doc, "CheckThreshold")
      If Result = "**Error**" Then
        Errors = True
      End If

      If Simulate = False And Errors = False Then
        ' Each node is looked up a second time and its text converted implicitly; text that does
        ' not convert throws into the Catch below.
        CheckSeconds = SearchParameter(Doc, "CheckSeconds")
        CheckEnabled = SearchParameter(Doc, "CheckEnabled")
        LoggingEnabled = SearchParameter(Doc, "LoggingEnabled")
        Hostname = SearchParameter(Doc, "Hostname")
        CheckType = SearchParameter(Doc, "CheckType")
        CheckThreshold = SearchParameter(Doc, "CheckThreshold")
      End If

      Return Not Errors
    Catch ex As Exception
      ' After the message box the function returns False.
      MsgBox(ex.ToString)
    End Try
  End Function

  Function Export() As System.Xml.XmlElement
    Try
      If _VerboseLogging = True Then Log("Starting Export")

      ' create Xmldocument and Root Element
      Dim Doc As New System.Xml.XmlDocument
      Dim Root As XmlElement
      ' The root element is named _Name, so that SearchParameter's path finds these values again
      ' on Import. It belongs to this temporary document, so a caller must import it into its own
      ' document before appending it.
      Root = Doc.CreateElement(_Name)

      ' Start writing values
      CreateAppendElement(Root, "CheckSeconds", CheckSeconds)
      CreateAppendElement(Root, "CheckEnabled", CheckEnabled)
      CreateAppendElement(Root, "LoggingEnabled", LoggingEnabled)
      CreateAppendElement(Root, "Hostname", Hostname)
      CreateAppendElement(Root, "CheckType", CheckType)
      CreateAppendElement(Root, "CheckThreshold", CheckThreshold)

      Return Root
    Catch ex As Exception
      ' After the message box the function returns Nothing.
      MsgBox(ex.ToString)
    End Try
  End Function

End Module
