''' <summary>
''' Pairs a URL string with a Boolean status flag; a new instance starts with an empty URL and
''' status True, and its text form is the URL alone.
''' </summary>
Public Class Url2check

    Private p_url As String
    Private p_StatusUrl As Boolean
    Public Sub New()
        p_url = ""
        p_StatusUrl = True
    End Sub
    Public Property Url() As String
        Get
            Return p_url
        End Get
        Set(ByVal Value As String)
            p_url = Value
        End Set
    End Property

    Public Property StatusUrl() As Boolean
        Get
            Return p_StatusUrl
        End Get
        Set(ByVal Value As Boolean)
            p_StatusUrl = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Anything that formats an instance as text shows only the URL, never the status flag.
        Return Url
    End Function

End Class
