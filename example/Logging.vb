' The host program's side of the plug-in contract: the plug-ins find these classes by name in the
' entry assembly and call their Shared methods. This example prints each call.
Public Class Logging

  ''' <summary>
  ''' Writes the message with a prefix so tests can find it in the captured output.
  ''' </summary>
  Public Shared Sub TextFileLogging(ByVal Message As String)
    Console.WriteLine("TextFileLogging: " & Message)
  End Sub

  ''' <summary>
  ''' Fields is read row by row, each cell preceded by a space. For example, {{"a","b"},{"c","d"}}
  ''' prints " fields a b c d". A Nothing array prints just " fields".
  ''' </summary>
  Public Shared Sub Log2DB(ByVal Hostname As String, ByVal CheckName As String, ByVal Result As Integer, ByVal Message As String, ByVal Fields As String(,))
    Dim FieldText As String = ""
    If Fields IsNot Nothing Then
      For Row As Integer = 0 To Fields.GetUpperBound(0)
        For Column As Integer = 0 To Fields.GetUpperBound(1)
          FieldText = FieldText & " " & Fields(Row, Column)
        Next
      Next
    End If
    Console.WriteLine("Log2DB: " & Hostname & " " & CheckName & " result " & Result & " fields" & FieldText & vbNewLine & Message)
  End Sub

  ''' <summary>
  ''' CheckTime is printed as it was passed, as text.
  ''' </summary>
  Public Shared Sub LogRunCheckDateTime(ByVal Hostname As String, ByVal CheckName As String, ByVal Result As Integer, ByVal CheckTime As String)
    Console.WriteLine("LogRunCheckDateTime: " & Hostname & " " & CheckName & " result " & Result & " at " & CheckTime)
  End Sub

End Class

''' <summary>
''' The second half of the host contract: the notification calls a check makes with its result.
''' </summary>
Public Class ProcessNotification

  ''' <summary>
  ''' The run's result is printed next to the last result and time. Flag is accepted but not
  ''' printed.
  ''' </summary>
  Public Shared Sub ProcessNotificationEngine(ByVal Hostname As String, ByVal CheckName As String, ByVal Result As Integer, ByVal LastResult As Integer, ByVal LastTime As Date, ByVal Message As String, ByVal Flag As Boolean)
    Console.WriteLine("ProcessNotificationEngine: " & Hostname & " " & CheckName & " result " & Result & " (last " & LastResult & " at " & LastTime & ")" & vbNewLine & Message)
  End Sub

  ''' <summary>
  ''' Takes the same arguments as ProcessNotificationEngine and prints them under its own prefix.
  ''' </summary>
  Public Shared Sub ProcessNotificationEngineSMS(ByVal Hostname As String, ByVal CheckName As String, ByVal Result As Integer, ByVal LastResult As Integer, ByVal LastTime As Date, ByVal Message As String, ByVal Flag As Boolean)
    Console.WriteLine("ProcessNotificationEngineSMS: " & Hostname & " " & CheckName & " result " & Result & " (last " & LastResult & " at " & LastTime & ")" & vbNewLine & Message)
  End Sub

End Class
