' Stand-in for WMI, which 002 reaches through GetObject("winmgmts:...") and which Mono lacks (it has
' no monikers). This Public Module in namespace HM_Plugin shadows the run-time's GetObject for the
' plug-in's code. It serves the local machine only and answers the two queries the plug-in makes,
' from System.Environment and System.IO.DriveInfo; any other PathName goes to the run-time's GetObject.
Namespace HM_Plugin

  Public Module WmiGetObject

    Public Function GetObject(ByVal PathName As String) As Object
      If Not PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName)
      End If
      ' "winmgmts:{...}!\\<host>\root\cimv2": the host is the part between "\\" and the next "\".
      Dim ObjectPath As String = PathName.Substring(PathName.IndexOf("!"c) + 1).TrimStart("\"c)
      Dim Host As String = ObjectPath.Split("\"c)(0)
      If Host = "." Or String.Compare(Host, "localhost", True) = 0 Or String.Compare(Host, Environment.MachineName, True) = 0 Then
        Return New WmiService
      End If
      Throw New Exception("The RPC server is unavailable: " & Host)
    End Function

  End Module

  Public Class WmiService

    Public Function ExecQuery(ByVal Query As String) As Object
      Dim Items As New List(Of Object)
      If Query.IndexOf("Win32_ComputerSystem", StringComparison.OrdinalIgnoreCase) >= 0 Then
        Items.Add(New WmiComputerSystem)
      ElseIf Query.IndexOf("Win32_LogicalDisk", StringComparison.OrdinalIgnoreCase) >= 0 And Query.Replace(" ", "").EndsWith("DriveType=3") Then
        For Each Drive As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
          If Drive.DriveType = System.IO.DriveType.Fixed AndAlso Drive.IsReady Then Items.Add(New WmiLogicalDisk(Drive))
        Next
      Else
        Throw New Exception("Invalid query: " & Query)
      End If
      Return Items
    End Function

  End Class

  Public Class WmiComputerSystem
    Public ReadOnly Property Name() As String
      Get
        Return Environment.MachineName
      End Get
    End Property
  End Class

  Public Class WmiLogicalDisk
    Public ReadOnly DeviceID As String
    Public ReadOnly FileSystem As String
    Public ReadOnly VolumeName As String
    Public ReadOnly Size As Long
    Public ReadOnly FreeSpace As Long

    Public Sub New(ByVal Drive As System.IO.DriveInfo)
      DeviceID = Drive.Name
      FileSystem = Drive.DriveFormat
      VolumeName = Drive.VolumeLabel
      Size = Drive.TotalSize
      FreeSpace = Drive.TotalFreeSpace
    End Sub
  End Class

End Namespace
