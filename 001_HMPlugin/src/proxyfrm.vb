Imports Microsoft.Win32

''' <summary>
''' Edits the proxy settings kept in the registry under SOFTWARE\HealthMonitor\Check\ for the check
''' named by _Name. Loading reads the Proxy value and ticks the radio button whose caption matches
''' it, filling in address, port and credentials only for manual mode. Saving first removes all six
''' proxy values, then writes back only the ones the chosen mode needs. The radio-button captions
''' are also the stored values, so changing their Text changes what is saved and recognised.
''' </summary>
Public Class proxyfrm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub chkbox_auth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkbox_auth.CheckedChanged
        ' Credentials can be edited only while authentication is ticked; setting Checked during
        ' load also runs this handler.
        GB_Credentials.Enabled = chkbox_auth.Checked
    End Sub

    Private Sub RB_Manually_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Manually.CheckedChanged
        ' The address and port group is enabled only while Manually is selected.
        GB_Manually.Enabled = RB_Manually.Checked
    End Sub

    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        If MsgBox("Do you want to save parameters ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                ' Clearing every proxy value first means that switching to None or browser
                ' settings leaves no old address, port or credentials behind.
                Using reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\HealthMonitor\Check\" & _Name, True)
                    reg.DeleteValue("Proxy", False)
                    reg.DeleteValue("ProxyAddress", False)
                    reg.DeleteValue("ProxyPort", False)
                    reg.DeleteValue("ProxyUser", False)
                    reg.DeleteValue("ProxyPassword", False)
                    reg.DeleteValue("ProxyAuthenticated", False)
                End Using

                If RB_None.Checked = True Then
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Proxy", RB_None.Text)
                End If
                If RB_BrowserSettings.Checked = True Then
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Proxy", RB_BrowserSettings.Text)
                End If
                If RB_Manually.Checked = True Then
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Proxy", RB_Manually.Text)

                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyAddress", Address.Text)
                    WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyPort", Port.Text)
                    ' User, password and the authenticated flag are written only together, so load
                    ' takes a readable ProxyAuthenticated as the sign that credentials were saved.
                    If chkbox_auth.Checked = True Then
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyUser", Username.Text)
                        WritePasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyPassword", Password.Text)
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyAuthenticated", CStr(chkbox_auth.Checked))
                    End If
                End If
            Catch ex As Exception
                ' Values written before a failure stay in the registry.
                MsgBox(ex.Message)
            End Try

        End If
        ' The form closes whatever the answer and even after an error, so answering No discards
        ' the edits.
        Me.Close()
    End Sub

    Private Sub proxyfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim valuestring As String
        Dim reg As Boolean

        reg = ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Proxy", valuestring)
        If Not reg Then
            ' A missing Proxy value falls back to the None mode, which matches only if that
            ' button's caption is "None".
            valuestring = "None"
        End If
        ' Each button is compared on its own, so a stored value that matches no caption leaves all
        ' three unchecked.
        If valuestring = RB_None.Text Then
            RB_None.Checked = True
        Else
            RB_None.Checked = False
        End If
        If valuestring = RB_BrowserSettings.Text Then
            RB_BrowserSettings.Checked = True
        Else
            RB_BrowserSettings.Checked = False
        End If
        If valuestring = RB_Manually.Text Then
            RB_Manually.Checked = True

            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyAddress", Address.Text) Then
                Address.Text = ""
            End If
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyPort", Port.Text) Then
                Port.Text = ""
            End If
            ' If the flag cannot be read, the user and password fields are not read at all.
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyAuthenticated", chkbox_auth.Checked) Then
                chkbox_auth.Checked = False
            Else
                If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyUser", Username.Text) Then
                    Username.Text = ""
                End If
                If Not ReadPasswordValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ProxyPassword", Password.Text) Then
                    Password.Text = ""
                End If
            End If

        Else
            RB_Manually.Checked = False
        End If

    End Sub

End Class
