Imports System.IO
Imports System.Globalization
''' <summary>
''' Holds all the state of the file-system check as module fields, shared by HMPlugin, the timer's
''' thread and the watchers' threads. Settings live in the registry under the check's name, and
''' ReadValues loads them into these fields.
''' </summary>
Module Module1
  ''' <summary>
  ''' The timer is created stopped by HMPlugin's constructor. TimerStart and TimerStop change its
  ''' period.
  ''' </summary>
  Friend CheckTimer As System.Threading.Timer
  ''' <summary>
  ''' This is the namespace of the host's entry assembly. Notify, Log2DB and Log use it to find the
  ''' host's ProcessNotification and Logging types by name.
  ''' </summary>
  Friend CallerNamespace As String
  ''' <summary>
  ''' LastTime and LastResult describe the previous run. Notify passes them to the host before
  ''' RunCheck replaces them.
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
  ''' This format is used both to write GetLastCheckTime and to parse it back, so the two agree.
  ''' </summary>
  Friend myDTFI As DateTimeFormatInfo
  ''' <summary>
  ''' HMPlugin sets this check name, and every registry path and log prefix is built from it.
  ''' </summary>
  Friend _Name As String
  Dim IconName As String = "HM_Plugin.FileSystem.ico"
  ' Folders to watch, kept sorted for FrmConfigure.CheckNode, and the file patterns to watch in
  ' each of them; no pattern watches every file.
  Friend FoldersArray() As String = New String() {}
  Friend FilePatternsArray() As String = New String() {}
  ' The kinds of change to watch for, one NotifyFilters flag each.
  Friend FileCheckAttributes As Boolean
  Friend FileCheckCreationTime As Boolean
  Friend FileCheckDirectoryName As Boolean
  Friend FileCheckFileName As Boolean
  Friend FileCheckLastAccess As Boolean
  Friend FileCheckLastWrite As Boolean
  Friend FileCheckSecurity As Boolean
  Friend FileCheckSize As Boolean
  Friend FileCheckIncludeSubdirectories As Boolean
  ' The watchers set going by TimerStart, and the changes they saw since the last RunCheck. The
  ' watchers raise their events on other threads, so ChangesSeen is used under SyncLock.
  Dim Watchers As New List(Of FileSystemWatcher)
  Dim ChangesSeen As String = ""
  Dim ChangesLock As New Object

  ''' <summary>
  ''' On any failure, such as a missing resource, the error is logged and Nothing is returned.
  ''' </summary>
  Function CheckIcon() As Image
    Try
      Dim IconBitmap As Bitmap
      Dim IconStream As System.IO.Stream = System.Reflection.Assembly.GetCallingAssembly().GetManifestResourceStream(IconName)
      IconBitmap = New Bitmap(IconStream)
      Return IconBitmap
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Function
  ''' <summary>
  ''' Reads the stored status of the last run. With no value yet the result is 0, and the stored
  ''' text is converted to Integer on return.
  ''' </summary>
  Function GetLastStatus() As Integer
    Try
      Dim strResult As String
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

  ''' <summary>
  ''' With no stored time, the current time is returned.
  ''' </summary>
  Function GetLastCheckTime() As DateTime
    Try
      Dim strResult As String
      If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", strResult) = False Then Return Now
      Return DateTime.Parse(strResult, myDTFI)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Finds ProcessNotificationEngine as a public static method of the host's ProcessNotification
  ''' type and calls it. The arguments are host, check name, new result, previous result, previous
  ''' time, details and False. Any failure, including a missing type, is logged and not raised.
  ''' </summary>
  Function Notify(ByVal Result As Integer, ByVal MessageString As String)
    Try
      Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
      Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".ProcessNotification")
      Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("ProcessNotificationEngine", flags)
      ' The argument order must match the host method's parameters, because Invoke passes them by
      ' position.
      Dim Args As Object() = New Object() {Hostname, _Name, Result, LastResult, LastTime, MessageString, False}
      objMethod.Invoke(Nothing, Args)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Calls the host's public static Logging.Log2DB through reflection, so a database row is written
  ''' only where the host provides that method.
  ''' </summary>
  Function Log2DB(ByVal Result As Integer, ByVal MessageString As String)
    Try
      Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
      Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
      Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("Log2DB", flags)
      ' The fifth argument, the trend field list, stays Nothing: this check has no extra fields.
      Dim Args As Object() = New Object() {Hostname, _Name, Result, MessageString, Nothing}
      objMethod.Invoke(Nothing, Args)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Unlike Notify and Log2DB, this has no handler of its own, so a failed lookup or invoke reaches
  ''' the caller.
  ''' </summary>
  Function Log(ByVal messagestring As String)
    Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public
    Dim objType As Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
    Dim objMethod As System.Reflection.MethodInfo = objType.GetMethod("TextFileLogging", flags)
    ' Every line is prefixed with the check name in brackets, for example "[CheckFileSystem] Run
    ' Check".
    objMethod.Invoke(Nothing, New Object() {"[" & _Name & "] " & messagestring})
  End Function

  Sub TimerStart()
    Try
      ' Settings are read on each start, so a start picks up any saved change. The old watchers
      ' are stopped before new ones start, so no folder is watched twice.
      ReadValues()
      StopWatchers()
      ' A disabled check watches nothing and leaves the timer as it was.
      If CheckEnabled = True Then
        StartWatchers()
        ' Both the due time and the period are CheckSeconds in milliseconds. For example, 600
        ' gives a first check after 600000 ms and another every 600000 ms after that.
        CheckTimer.Change(CheckSeconds * 1000, CheckSeconds * 1000)
      End If
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Sub

  Sub TimerStop()
    ' -1 for both the due time and the period disables the timer. The watchers are stopped too, so
    ' no changes pile up while the check is off.
    CheckTimer.Change(-1, -1)
    StopWatchers()
  End Sub

  Sub TimerFire(ByVal udtObject As Object)
    ' This runs on a timer thread and always calls RunCheck with interactive False, so timed
    ' checks notify and may log.
    If _VerboseLogging = True Then Log("Run Check")
    RunCheck()
  End Sub

  ''' <summary>
  ''' One watcher per folder and file pattern, watching the ticked kinds of change. A folder that
  ''' cannot be watched is logged and the others still start.
  ''' </summary>
  Sub StartWatchers()
    ' The filter starts empty and gains one NotifyFilters flag for each ticked kind of change.
    ' With none ticked it stays 0.
    Dim Filter As NotifyFilters = 0
    If FileCheckAttributes Then Filter = Filter Or NotifyFilters.Attributes
    If FileCheckCreationTime Then Filter = Filter Or NotifyFilters.CreationTime
    If FileCheckDirectoryName Then Filter = Filter Or NotifyFilters.DirectoryName
    If FileCheckFileName Then Filter = Filter Or NotifyFilters.FileName
    If FileCheckLastAccess Then Filter = Filter Or NotifyFilters.LastAccess
    If FileCheckLastWrite Then Filter = Filter Or NotifyFilters.LastWrite
    If FileCheckSecurity Then Filter = Filter Or NotifyFilters.Security
    If FileCheckSize Then Filter = Filter Or NotifyFilters.Size

    Dim Patterns() As String = FilePatternsArray
    ' An empty pattern list becomes a single "*.*" watcher per folder.
    If Patterns.Length = 0 Then Patterns = New String() {"*.*"}
    ' One watcher is made for every pair of folder and pattern. For example, two folders and three
    ' patterns start six watchers.
    For Each Folder As String In FoldersArray
      For Each Pattern As String In Patterns
        Try
          Dim Watcher As New FileSystemWatcher(Folder, Pattern)
          Watcher.NotifyFilter = Filter
          Watcher.IncludeSubdirectories = FileCheckIncludeSubdirectories
          ' Changed, Created and Deleted share one handler. Renamed needs its own because its
          ' arguments carry the old path.
          AddHandler Watcher.Changed, AddressOf FileChanged
          AddHandler Watcher.Created, AddressOf FileChanged
          AddHandler Watcher.Deleted, AddressOf FileChanged
          AddHandler Watcher.Renamed, AddressOf FileRenamed
          ' Events are switched on only after the filter and handlers are set, so no event arrives
          ' at a half-set watcher.
          Watcher.EnableRaisingEvents = True
          ' Only watchers that started without error are kept, so StopWatchers disposes just
          ' those.
          Watchers.Add(Watcher)
        Catch ex As Exception
          Log("Failed to watch " & Folder & " for " & Pattern & vbCrLf & ex.ToString)
        End Try
      Next
    Next
  End Sub

  Sub StopWatchers()
    For Each Watcher As FileSystemWatcher In Watchers
      Watcher.Dispose()
    Next
    ' Clearing after the disposals lets the next TimerStart fill the list afresh.
    Watchers.Clear()
  End Sub

  Sub FileChanged(ByVal sender As Object, ByVal e As FileSystemEventArgs)
    SyncLock ChangesLock
      ' Each change adds a line such as "Created: C:\dir\file.txt". ChangeType gives the names
      ' Changed, Created and Deleted.
      ChangesSeen = ChangesSeen & e.ChangeType.ToString & ": " & e.FullPath & vbNewLine
    End SyncLock
  End Sub

  Sub FileRenamed(ByVal sender As Object, ByVal e As RenamedEventArgs)
    SyncLock ChangesLock
      ChangesSeen = ChangesSeen & "Renamed: " & e.OldFullPath & " to " & e.FullPath & vbNewLine
    End SyncLock
  End Sub

  ''' <summary>
  ''' Reads through the Windows Script Host shell object, whose RegRead takes the full
  ''' "HKLM\...\Name" path. Callers also pass Integer and Boolean fields: VB converts the text into
  ''' them on return, so "600" becomes 600 and "True" becomes True. Each failed read is logged.
  ''' </summary>
  Function ReadValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
    ' False on any failure, including a missing key.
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
    ' Every value is written as REG_SZ text, so numbers and Booleans are stored in their string
    ' form, such as "600" or "True". The result is False, with a log line, only when RegWrite
    ' throws.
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

  Sub ReadValues()
    Try
      ' This flag turns False as soon as any single value is missing, and then decides whether
      ' everything is written back at the end.
      Dim FullyLoadedParams As Boolean = True
      Dim KeyPath As String = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\"
      Dim Folders As String = ""
      Dim FilePatterns As String = ""

      If _VerboseLogging = True Then Log("Reading Values")

      ' Each value is read straight into its field. A failed read puts the field's default in its
      ' place.
      If ReadValue(KeyPath & "CheckSeconds", CheckSeconds) = False Then
        CheckSeconds = 600
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "CheckEnabled", CheckEnabled) = False Then
        CheckEnabled = True
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "LoggingEnabled", LoggingEnabled) = False Then
        LoggingEnabled = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "Hostname", Hostname) = False Then
        Hostname = System.Environment.MachineName
        FullyLoadedParams = False
      End If
      ' Each list is stored joined with ";"; an empty text is an empty list.
      If ReadValue(KeyPath & "Folders", Folders) = False Then FullyLoadedParams = False
      ' RemoveEmptyEntries drops gaps, so "C:\a;;C:\b;" gives two folders and a missing or empty
      ' value gives none.
      FoldersArray = Folders.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
      ' Array.Sort puts the folders in order before anything uses them.
      Array.Sort(FoldersArray)
      If ReadValue(KeyPath & "FilePatterns", FilePatterns) = False Then FullyLoadedParams = False
      FilePatternsArray = FilePatterns.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

      ' The defaults are the kinds of change a FileSystemWatcher watches when none are set.
      If ReadValue(KeyPath & "FileCheckAttributes", FileCheckAttributes) = False Then
        FileCheckAttributes = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckCreationTime", FileCheckCreationTime) = False Then
        FileCheckCreationTime = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckDirectoryName", FileCheckDirectoryName) = False Then
        FileCheckDirectoryName = True
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckFileName", FileCheckFileName) = False Then
        FileCheckFileName = True
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckLastAccess", FileCheckLastAccess) = False Then
        FileCheckLastAccess = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckLastWrite", FileCheckLastWrite) = False Then
        FileCheckLastWrite = True
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckSecurity", FileCheckSecurity) = False Then
        FileCheckSecurity = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckSize", FileCheckSize) = False Then
        FileCheckSize = False
        FullyLoadedParams = False
      End If
      If ReadValue(KeyPath & "FileCheckIncludeSubdirectories", FileCheckIncludeSubdirectories) = False Then
        FileCheckIncludeSubdirectories = False
        FullyLoadedParams = False
      End If

      ' Any missing value rewrites them all, so the first run creates every key with its defaults.
      If FullyLoadedParams = False Then
        If _VerboseLogging = True Then Log("Some parameters weren't readed correctly, I set it to the default values and saved")
        WriteValues()
      End If

      ' This is set even when defaults were used, since every field then holds a usable value.
      LoadedParameters = True
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Sub

  Sub WriteValues()
    Try
      ' Every setting is written each time, with the lists joined by ";" just as ReadValues splits
      ' them. A failed single write is logged inside WriteStringValue, and the remaining writes
      ' still go ahead.
      Dim KeyPath As String = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\"
      If _VerboseLogging = True Then Log("Writing Values")
      WriteStringValue(KeyPath & "CheckSeconds", CheckSeconds)
      WriteStringValue(KeyPath & "CheckEnabled", CheckEnabled)
      WriteStringValue(KeyPath & "LoggingEnabled", LoggingEnabled)
      WriteStringValue(KeyPath & "Hostname", Hostname)
      WriteStringValue(KeyPath & "Folders", String.Join(";", FoldersArray))
      WriteStringValue(KeyPath & "FilePatterns", String.Join(";", FilePatternsArray))
      WriteStringValue(KeyPath & "FileCheckAttributes", FileCheckAttributes)
      WriteStringValue(KeyPath & "FileCheckCreationTime", FileCheckCreationTime)
      WriteStringValue(KeyPath & "FileCheckDirectoryName", FileCheckDirectoryName)
      WriteStringValue(KeyPath & "FileCheckFileName", FileCheckFileName)
      WriteStringValue(KeyPath & "FileCheckLastAccess", FileCheckLastAccess)
      WriteStringValue(KeyPath & "FileCheckLastWrite", FileCheckLastWrite)
      WriteStringValue(KeyPath & "FileCheckSecurity", FileCheckSecurity)
      WriteStringValue(KeyPath & "FileCheckSize", FileCheckSize)
      WriteStringValue(KeyPath & "FileCheckIncludeSubdirectories", FileCheckIncludeSubdirectories)
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Reports the changes seen since the last run and clears them: none gives 0, any gives 2.
  ''' </summary>
  Sub RunCheck(Optional ByVal interactive As Boolean = False)
    Dim ResultNumber As Integer
    Dim MessageString As String
    Try
      ' Taking and clearing the changes under one lock means a change raised meanwhile lands in
      ' this run or the next, never lost and never counted twice.
      SyncLock ChangesLock
        MessageString = ChangesSeen
        ChangesSeen = ""
      End SyncLock
      ' Any recorded change, even a single one, makes the result 2. The listed changes follow a
      ' header line in the details.
      If MessageString = "" Then
        ResultNumber = 0
        MessageString = "No changes found in the checked folders"
      Else
        ResultNumber = 2
        MessageString = "Changes found in the checked folders:" & vbNewLine & MessageString
      End If

      If interactive = False Then ' never notify or log if is started by GUI
        ' Notify passes the previous LastResult and LastTime, so it runs before they are updated.
        Notify(ResultNumber, MessageString)
        If LoggingEnabled = True Then
          Log2DB(ResultNumber, MessageString)
        End If
      End If

      ' Mark last Time and Result
      LastTime = Now
      ' The status, details and time stored below are what GetLastStatus, GetLastStatusDetails and
      ' GetLastCheckTime read back, so interactive runs update them too.
      LastResult = ResultNumber
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", ResultNumber)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", MessageString)
      WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", Now.ToString(myDTFI))
    Catch ex As Exception
      Log(ex.ToString)
    End Try
  End Sub

End Module
