Imports System.Runtime.CompilerServices

''' <summary>
''' The class the host program creates: it sets the check up and hands each call on to Module1.
''' </summary>
Public Class HMPlugin

  Public Sub New(ByVal CallerNamespace As String, ByVal VerboseLogging As Boolean)
    Module1.CallerNamespace = CallerNamespace
    _VerboseLogging = VerboseLogging
    ' Created stopped: TimerStart sets its period.
    CheckTimer = New System.Threading.Timer(AddressOf TimerFire, Nothing, -1, -1)
  End Sub

  Public ReadOnly Property Name() As String
    Get
      Return CStr(_Name)
    End Get
  End Property

  ' Not inlined, so that Module1.CheckIcon finds its resource in this assembly.
  <MethodImpl(MethodImplOptions.NoInlining)> _
  Public Function CheckIcon() As Image
    Return Module1.CheckIcon()
  End Function

  Public Function GetLastStatus() As Integer
    Return Module1.GetLastStatus()
  End Function

  Public Function GetLastStatusDetails() As String
    Return Module1.GetLastStatusDetails()
  End Function

  Public Function GetLastCheckTime() As DateTime
    Return Module1.GetLastCheckTime()
  End Function

  Public Sub TimerStart()
    Module1.TimerStart()
  End Sub

  Public Sub TimerStop()
    Module1.TimerStop()
  End Sub

  Public Sub RunCheck(Optional ByVal interactive As Boolean = False)
    Module1.RunCheck(interactive)
  End Sub

  Public Function Import(ByVal FileName As String, Optional ByVal Simulate As Boolean = False) As Boolean
    Return Module1.Import(FileName, Simulate)
  End Function

  Public Function Export() As System.Xml.XmlElement
    Return Module1.Export()
  End Function

  Public Function GetFieldsList() As String(,)
    Return Module1.GetFieldsList()
  End Function

  Public Sub Configure()
    Dim frm As New FrmConfigure
    frm.ShowDialog()
  End Sub

End Class
