' Module-level wrappers that forward calls to one shared clsProcess instance. Callers reach its
' download, master upload, alert, reminder, expiry and deactivation routines without creating
' their own instance. It also opens web addresses in a browser.
Imports WindowsApplication1.clsProcess
Module OtherMethods
    Dim ds As New clsProcess
    Public Sub ExitApplication()
        Application.Exit()
        ' Application.Exit asks the message loops to end and then returns, so this status update
        ' still runs afterwards.
        ds.Active_Status_Update(0)
    End Sub
    Public Sub download()
        ds.downloadsetting(CommonVariable.CustId, False, "B", False, Nothing, False)
    End Sub
    Public Sub Masterupload(ByVal Type As String)
        ds.UploadMasters(Type, False)
    End Sub
    Public Sub showAlert(ByVal msg As String, Optional ByVal caption As String = "", Optional ByVal ALERTINFO As Boolean = False, Optional ByVal cap_color As Boolean = False)
        ds.ShowAlert(msg, caption, ALERTINFO, cap_color)
    End Sub

    Public Sub DailyReminder()
        ds.DailyAlertRemainder()
    End Sub

    Public Sub SMSValidity()
        ds.getSMSExpiry()
    End Sub

    Public Sub alertEpiry()
        ds.AlertSMSExpiry()
    End Sub

    Public Sub deactivate()
        ds.deactivate()
    End Sub
    Public Sub disableTimer()
        Dim run As New RunTimeFrm
        run.disableTimer()
    End Sub
    Public Sub NavigateWebURL(ByVal URL As String, Optional ByVal browser As String = "default")
        ' A named browser is tried first. If starting it throws, the address goes to the system's
        ' default handler instead.
        If browser <> "default" Then
            Try
                Process.Start(browser, URL)
            Catch ex As Exception
                Process.Start(URL)
            End Try
        Else
            Try
                Process.Start(URL)
            Catch ex As System.ComponentModel.Win32Exception
                ' Mono finds no handler for an address itself; xdg-open is the desktop's opener.
                Process.Start("xdg-open", """" & URL & """")
            End Try
        End If
    End Sub
End Module
