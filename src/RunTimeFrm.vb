''' <summary>
''' The main window: it starts the service on load and runs it on the timer. The Alerts menu
''' starts and stops the service and opens the other actions.
''' </summary>
Public Class RunTimeFrm

    Private Sub RunTimeFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CommonVariable.runfrm = Me
        CommonVariable.STR_MYAPP_PATH = My.Application.Info.DirectoryPath
        Me.Text = CommonVariable.AppTitle
        ' The server path from serverpath.txt replaces the one in the config file.
        clsprs.LoadFromXML()
        clsprs.LoadServerPath()
        clsprs.createconnection()
        clsprs.Initialize_alert()
        clsprs.DefaultLoad()
        ' In CHECK mode registration is still pending, and the timer settles it.
        If CommonVariable.RunMode <> "CHECK" Then
            alertEpiry()
            clsprs.PurgeNotificationTable()
            DailyReminder()
            clsprs.Update_existing_customer_details()
        End If
        tmrService.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops the service timer of the running main window, whichever instance it is called on.
    ''' </summary>
    Public Sub disableTimer()
        CommonVariable.runfrm.tmrService.Enabled = False
    End Sub

    Private Sub tmrService_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrService.Tick
        ' A tick that takes longer than the interval must not start another one.
        tmrService.Enabled = False
        Try
            If CommonVariable.RunMode = "CHECK" Then
                clsprs.CheckVerification()
            Else
                ' The heartbeat that other machines read in DefaultLoad.
                clsprs.Active_Status_Update(1)
                clsprs.notify(CommonVariable.SQLCONN)
                If CommonVariable.IsDETracPresent Then clsprs.notify(CommonVariable.TRAN_SQLCONN)
                clsprs.SchedulerTrigger()
                clsprs.ScheduledReport()
                clsprs.hardcoded_schdules()
                clsprs.CheckNewupadte()
            End If
        Finally
            tmrService.Enabled = True
        End Try
    End Sub

    Private Sub mnuStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        tmrService.Enabled = True
    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        OtherMethods.disableTimer()
    End Sub

    Private Sub mnuDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDownload.Click
        download()
    End Sub

    Private Sub mnuUploadFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUploadFull.Click
        Masterupload("FULL")
    End Sub

    Private Sub mnuUploadPeriodic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUploadPeriodic.Click
        Masterupload("PERIODIC")
    End Sub

    Private Sub mnuValidity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuValidity.Click
        SMSValidity()
    End Sub

    Private Sub mnuConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfig.Click
        Dim login As New frmLogin
        login.ShowDialog()
    End Sub

    Private Sub mnuDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeactivate.Click
        OtherMethods.deactivate()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ExitApplication()
    End Sub
End Class
