' A dialog for adding a URL to a DotNetListBox, or for editing one when built with the
' two-argument constructor. On load it takes the list from the form's Tag. On save it builds a
' Url2check from the http label, the text box and the port, then rejects blank text and
' case-insensitive duplicates. It adds the entry in red or blue by status.
Option Strict Off
Option Explicit On

Imports DotNetRemoting
Public Class AddURL

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal url As String, ByVal status As Boolean)
        Me.New()
        Me.Text = "EditURL"
        Me.btn_saveURL.Text = "Save"
        Me.URLTextBox.Text = ValidateEditURL(url)
        Me.CBStatus.Checked = status
    End Sub

    Private UrlList As DotNetRemoting.DotNetListBox
    Private Sub btn_saveURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_saveURL.Click
        If URLTextBox.Text.Trim() = "" Then
            MsgBox("Enter valid URL", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Health Monitor Interface")
            URLTextBox.Focus()
            Exit Sub
        End If

        Dim newurl As HM_Plugin.Url2check
        Dim i As Integer
        newurl = New HM_Plugin.Url2check

        Try

            newurl.Url = Labelhttp.Text + ValidateAddURL(URLTextBox.Text, PortNumber.Value)
            newurl.StatusUrl = CBStatus.CheckState
            For i = 0 To UrlList.InternalListBox.Items.Count - 1
                ' Items are read late-bound through item.url, and a case-insensitive match stops
                ' the save without adding.
                If StrComp(newurl.Url, UrlList.InternalListBox.Items.Item(i).item.url, CompareMethod.Text) = 0 Then
                    MsgBox("Url already exist", MsgBoxStyle.OKOnly)
                    Exit Sub
                End If

            Next
            If Not newurl.StatusUrl Then
                UrlList.AddItem(newurl, Color.Red)
            Else
                UrlList.AddItem(newurl, Color.Blue)

            End If

            ' Edit mode closes after saving, while add mode stays open with the text cleared for
            ' another entry.
            If Me.Text = "EditURL" Then
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        URLTextBox.Text = ""
        newurl = Nothing
        i = 0
    End Sub

    Private Sub AddURL_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The caller must put the target list in Tag before the form loads.
        UrlList = Me.Tag
    End Sub

    Function ValidateAddURL(ByVal url As String, ByVal port_number As String) As String
        url = url.Replace(" ", "")

        ' Spaces are removed and port 80 stays implicit, so "my host" with 8080 becomes
        ' "myhost:8080".
        If Not port_number = "80" Then
            url = url + ":" + port_number
        End If
        Return url
    End Function
    Function ValidateEditURL(ByVal url As String) As String

        Dim pt_str As String
        Dim pos As Integer
        url = url.Replace(" ", "")

        Try
            url = Mid(url, 8)
            pos = url.LastIndexOf(":")
            If Not pos = -1 Then
                pt_str = Mid(url, pos + 2)
                PortNumber.Value = CInt(pt_str)
                url = Mid(url, 1, pos)
            End If
        Catch ex As Exception
            MsgBox("Into Edit" + ex.Message)
        End Try
        pt_str = Nothing
        pos = Nothing
        Return url

    End Function

    Private Sub AddURL_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        UrlList = Nothing
    End Sub
End Class
