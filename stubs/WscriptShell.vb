' Stand-in for the Windows Script Host shell object that the plug-ins create with
' CreateObject("Wscript.Shell") to read and write their settings. There is no COM here: the Visual
' Basic run-time makes this class through its ProgId. Only HKLM names are served, kept in
' Microsoft.Win32.Registry.LocalMachine (on Mono, files in its registry folder).
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace WscriptStub

  <ProgId("Wscript.Shell")> _
  Public Class Shell

    ' Splits "HKLM\SOFTWARE\...\Value" into the key path under HKLM and the value name.
    Private Shared Sub SplitName(ByVal Name As String, ByRef KeyPath As String, ByRef ValueName As String)
      Dim Root As String = Name.Substring(0, Name.IndexOf("\"c))
      If Root.ToUpperInvariant() <> "HKLM" Then
        Throw New ArgumentException("Only HKLM is served: " & Name)
      End If
      KeyPath = Name.Substring(Root.Length + 1, Name.LastIndexOf("\"c) - Root.Length - 1)
      ValueName = Name.Substring(Name.LastIndexOf("\"c) + 1)
    End Sub

    ''' <summary>
    ''' Throws when the key or the value is missing, as the shell object does.
    ''' </summary>
    Public Function RegRead(ByVal Name As String) As Object
      Dim KeyPath As String = Nothing, ValueName As String = Nothing
      SplitName(Name, KeyPath, ValueName)
      Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        If Key Is Nothing Then Throw New ArgumentException("Unable to open registry key for reading: " & Name)
        Dim Value As Object = Key.GetValue(ValueName)
        If Value Is Nothing Then Throw New ArgumentException("Unable to open registry value for reading: " & Name)
        Return Value
      End Using
    End Function

    ''' <summary>
    ''' Creates the key when missing. Every caller writes "REG_SZ", so the value is kept as text.
    ''' </summary>
    Public Sub RegWrite(ByVal Name As String, ByVal Value As Object, ByVal Type As String)
      Dim KeyPath As String = Nothing, ValueName As String = Nothing
      SplitName(Name, KeyPath, ValueName)
      Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyPath)
        Key.SetValue(ValueName, CStr(Value), RegistryValueKind.String)
      End Using
    End Sub

  End Class

End Namespace
