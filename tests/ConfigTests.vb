Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports WindowsApplication1

''' <summary>
''' The configuration screens: Alerts -> Configuration on the started main window opens
''' frmLogin with ShowDialog, the login opens frmEmail; the tests fill in and click their controls
''' as a user does and answer the message boxes.
''' </summary>
Public Class ConfigTests
    ''' <summary>
    ''' XML added to the outlet's alert-server data by the service-login test; the third login of
    ''' that test uses its username and password.
    ''' </summary>
    Private Const ServiceUser As String = "<serviceuser><username>service</username><password>svc123</password>" &
        "<orderno>RPOS7DEMO000001</orderno><fulfilmentno>2345</fulfilmentno></serviceuser>"

    ''' <summary>
    ''' Every test builds its own setup. The message log is emptied and registration is done first,
    ''' then the database is reset, and the program is started last, so it runs against the reset
    ''' data.
    ''' </summary>
    Public Sub New()
        Harness.Start()
        Ui.Messages.Clear()
        StartTests.Registered()
        ' The reset data: mail settings active, employee 3 with the bare address 'cashier', no
        ' report schedules or schedule times, no alert mapped to employee 3, and every e-mail
        ' alert active except alert 6.
        Exec("update TA_MAIL_SETTINGS set TA_ISACTIVE=1; update RSM_EMPLOYEE_MASTER set REM_EMAIL='cashier' where REM_EMP_ID=3; " &
             "delete from TA_REP_SCHEDULER; delete from TA_REP_SCH_TIME; delete from TA_EMP_EMAILALERT where TEE_EMP_ID=3; " &
             "update TA_EMAIL_ALERTS set TEA_ACTIVE_STS='Y'; update TA_EMAIL_ALERTS set TEA_ACTIVE_STS='N' where TEA_ALERT_ID=6")
        StartTests.StartProgram()
    End Sub

    ''' <summary>Queues a login: with setup applied, the password typed and Login clicked.</summary>
    Private Shared Sub Login(ByVal pass As String, Optional ByVal setup As Action(Of frmLogin) = Nothing)
        ' The answer is handed a form and returns True only when it takes it, so any form other
        ' than frmLogin is declined. The click goes through BeginInvoke, which posts it to the
        ' form's message queue, so it runs after this handler has returned.
        Ui.Answer(Function(f)
                      Dim l = TryCast(f, frmLogin)
                      If l Is Nothing Then Return False
                      ' setup runs before the password is typed, so it can first change the user
                      ' name or the company, or switch to service login.
                      If setup IsNot Nothing Then setup(l)
                      l.PasswordTextBox.Text = pass
                      l.BeginInvoke(New Action(Sub() l.OK.PerformClick()))
                      Return True
                  End Function)
    End Sub

    ''' <summary>Runs work on frmEmail once it is open, then closes it.</summary>
    Private Shared Sub OnEmailForm(ByVal work As Action(Of frmEmail), ByVal failure As Exception())
        ' failure is a one-element array, so the posted lambda can hand an exception back to
        ' Configure. The exception is caught there, and the form is closed whether work passed or
        ' failed, so a failed check still ends the dialog and reaches the test afterwards.
        Ui.Answer(Function(f)
                      Dim em = TryCast(f, frmEmail)
                      If em Is Nothing Then Return False
                      em.BeginInvoke(New Action(Sub()
                                                    Try
                                                        work(em)
                                                    Catch ex As Exception
                                                        failure(0) = ex
                                                    End Try
                                                    em.Close()
                                                End Sub))
                      Return True
                  End Function)
    End Sub

    ''' <summary>Alerts -> Configuration, as Admin unless other answers are queued before.</summary>
    Private Shared Sub Configure(ByVal work As Action(Of frmEmail), Optional ByVal loginFirst As Boolean = True)
        ' Both answers are queued before the menu is clicked. The click opens the login with
        ' ShowDialog, and these queued answers are what fill in and close the forms it opens. With
        ' loginFirst False, answers the caller queued earlier do the login instead.
        Dim failure(0) As Exception
        If loginFirst Then Login("admin")
        OnEmailForm(work, failure)
        Ui.Run(Sub() CommonVariable.runfrm.mnuConfig.PerformClick())
        ' The original exception is kept as the inner exception, and its message becomes the
        ' test's failure message.
        If failure(0) IsNot Nothing Then Throw New Exception(failure(0).Message, failure(0))
        ' Once the modal dialogs have closed, the main window must be enabled again.
        Assert.True(CommonVariable.runfrm.Enabled)
    End Sub

    ''' <summary>Raises a control's protected event method, as a click or key on it does.</summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        ' Reflection reaches the protected On... method, so the control's own handlers run as they
        ' do for real input. A wrong method name gives Nothing from GetMethod, and Invoke on it
        ' then throws NullReferenceException.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Function View(ByVal g As UltraGrid) As DataGridView
        ' The grid's cells are reached through the first DataGridView among its direct child
        ' controls; First throws InvalidOperationException when there is none.
        Return g.Controls.OfType(Of DataGridView)().First()
    End Function

    Private Shared Sub ClickCell(ByVal g As UltraGrid, ByVal row As Integer, ByVal col As Integer)
        ' DataGridViewCellEventArgs takes the column first, then the row.
        Raise(View(g), "OnCellClick", New DataGridViewCellEventArgs(col, row))
    End Sub

    ''' <summary>A user's edit of a cell: a check box ticked or a text typed.</summary>
    Private Shared Sub Edit(ByVal g As UltraGrid, ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
        ' The DataGridView indexer also takes the column first. Setting Value raises no click.
        View(g)(col, row).Value = value
    End Sub

    Private Shared Sub OK(ByVal button As Button)
        ' The answer is queued before the click, because the message box the click shows would
        ' otherwise wait with no answer.
        Ui.AnswerMessage("OK")
        button.PerformClick()
    End Sub

    ''' <summary>The text of a desktop alert now open.</summary>
    Private Shared Function Alerted(ByVal text As String) As Boolean
        ' Only the direct Label children of each open form are searched, so an alert counts only
        ' while its form is open and its label is not nested in a container.
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Controls.OfType(Of Label)().Any(Function(l) l.Text.Contains(text)))
    End Function

    Private Shared Function Active(ByVal g As UltraGrid) As String
        ' Reads the Active cell of each row, joined with commas; two rows with only the first
        ' ticked give "True,False".
        Return String.Join(",", g.Rows.Select(Function(r) CBool(r.Cells("Active").Value)))
    End Function

    <Fact>
    Public Sub EmployeeLoginOpensTheConfiguration()
        Dim user As String = Nothing
        ' The label is read inside the form and checked after it has closed. No message box may
        ' appear between the login and the close.
        Configure(Sub(em) user = em.lblactiveusername.Text)
        Assert.Equal("owner@sunrise.example", user.Trim())
        Assert.Empty(Ui.Messages)
    End Sub

    <Fact>
    Public Sub SmsTabRunsItsFiveRowsAndStoresTheSmsSwitch()
        ' The settings list is emptied, so the name read afterwards can only have been written by
        ' this run.
        Exec("delete from TA_SETTINGSLIST")
        ' Count taken before the run, so the check afterwards can ask for at least four new
        ' masters records from the clicks.
        Dim masters = Records("masters").Length
        Dim seen As New List(Of Boolean)
        Configure(Sub(em)
                      ' The expected alert text for each of the five rows in order. Rows 2 and 3
                      ' both upload masters, and row 4 shows the SMS balance taken from the
                      ' alert-server data.
                      Dim texts = {"Event configurations downloaded", "Scheduler configurations downloaded", "Masters uploaded", "Masters uploaded", "Balance SMS count : " & AlertServerData().<outlet>.<smsbalance>.Value}
                      For r = 0 To 4
                          ClickCell(em.UGSMS, r, 1)
                          seen.Add(Alerted(texts(r)))
                      Next
                      ' Unticking the SMS switch is expected to store 0 in TA_ACTIVE_STS and in
                      ' CommonVariable.ISSMSEnabled.
                      em.chkSMS.Checked = False
                  End Sub)
        Assert.Equal({True, True, True, True, True}, seen.ToArray())
        Assert.Equal("BILLSAVE", Value("select TAS_NAME from TA_SETTINGSLIST"))
        Assert.True(Records("masters").Length >= masters + 4)
        Assert.Equal(0, CInt(Value("select TAS_SMS_STS from TA_ACTIVE_STS")))
        Assert.Equal(0, CommonVariable.ISSMSEnabled)
    End Sub

    <Fact>
    Public Sub EmailTabSenderEventsAndTemplates()
        ' Earlier test-mail rows for this address are removed, so the subject checked afterwards
        ' comes from this run's test mail.
        Exec("delete from TA_MAIL_CONTENT_STS where TMCS_TOEMAILID='test@sunrise-pharmacy.example'")
        ' SSL is stored as '1'. The test expects cell 6 of the properties grid to show 1 and cell
        ' 7 to show 0, joined as "1:0".
        Exec("update TA_MAIL_DOMAIN_SETTINGS set TMDS_SMTP_SSL='1'")
        Dim domain As String = "", ssl As String = "", template As String = ""
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(1)
                      ' Sender details: the account's domain, e-mail on, a test mail, Add.
                      ClickCell(em.UGMain1, 0, 1)
                      domain = CStr(em.UGproperties1.Rows(0).Cells(1).Value)
                      ssl = em.UGproperties1.Rows(0).Cells(6).Value & ":" & em.UGproperties1.Rows(0).Cells(7).Value
                      em.chkEnable.Checked = True
                      ' The test-mail dialog is recognised by its caption. The address goes into
                      ' its first text box, and its OK button is found by text with the
                      ' accelerator ampersand removed.
                      Ui.Answer(Function(f)
                                    If f.Text <> "Test mail" Then Return False
                                    f.Controls.OfType(Of TextBox)().First().Text = "test@sunrise-pharmacy.example"
                                    f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                                    Return True
                                End Function)
                      em.cmdTestMail.PerformClick()
                      OK(em.cmdAdd)
                      ' Customer events: the birthday alert enabled.
                      em.Email.SelectedTab = em.Email.Tabs(1)
                      ' The tick at row 1, column 3 is expected to turn alert 6, which the
                      ' constructor set to N, into Y.
                      Edit(em.ugEnableAlert, 1, 3, True)
                      OK(em.cmdEventSave)
                      ' Employee events: the cashier's address, then the alert mapped to the cashier.
                      em.Email.SelectedTab = em.Email.Tabs(2)
                      ' The cell is clicked, the new address is typed, and Enter is pressed with
                      ' its message answered. The employee master then holds the new address, and
                      ' clicking the cell again must leave the alert grid enabled.
                      ClickCell(em.ugEmp, 2, 2)
                      Edit(em.ugEmp, 2, 2, "cashier@sunrise-pharmacy.example")
                      Ui.AnswerMessage("OK")
                      Raise(em.ugEmp, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                      ClickCell(em.ugEmp, 2, 2)
                      Assert.True(em.ugAlert.Enabled)
                      ClickCell(em.ugEmp, 2, 1)
                      ' Saved unticked for the cashier, the alert stays on for the manager.
                      OK(em.cmdEmpMap)
                      Assert.Equal("Y", Value("select TEA_ACTIVE_STS from TA_EMAIL_ALERTS where TEA_ALERT_ID=3"))
                      Edit(em.ugAlert, 0, 3, True)
                      OK(em.cmdEmpMap)
                      ' Templates: a tag at the caret, the signature.
                      em.Email.SelectedTab = em.Email.Tabs(3)
                      ' The alert is chosen by its value, 6, not by its position in the list.
                      ' FindIndex gives -1 when it is missing, and that clears the selection.
                      em.cmbEmailAlert.SelectedIndex = em.cmbEmailAlert.Items.Cast(Of ValueDescriptionPair)().ToList().FindIndex(Function(p) CInt(p.Value) = 6)
                      em.RTbox.Text = "Dear , thanks."
                      ' The caret at 5 sits just after "Dear ". The expected text has two spaces,
                      ' "Dear " + " <<CUSTOMERNAME>>" + ", thanks.", so the inserted tag is
                      ' expected to start with a space.
                      em.RTbox.SelectionStart = 5
                      ' The tag row is found by the text in its cell 1, so the test does not
                      ' depend on the row order.
                      ClickCell(em.UGDATATAG, em.UGDATATAG.Rows.Select(Function(r) r.Cells(1).Text).ToList().IndexOf("CUSTOMERNAME"), 1)
                      template = em.RTbox.Text
                      em.RTsign.Text = "Regards, Sunrise"
                      OK(em.cmdTemplate)
                  End Sub)
        Assert.Equal("sunrise-pharmacy.example", domain)
        Assert.Equal("1:0", ssl)
        Assert.Equal(1, CInt(Value("select TAS_EMAIL_STS from TA_ACTIVE_STS")))
        Assert.Equal("TestMail", Value("select TMCS_SUBJECT from TA_MAIL_CONTENT_STS where TMCS_TOEMAILID='test@sunrise-pharmacy.example'"))
        Assert.StartsWith("Mail Configuration is now moved to POS!", Ui.Messages(0))
        Assert.Equal("Y", Value("select TEA_ACTIVE_STS from TA_EMAIL_ALERTS where TEA_ALERT_ID=6"))
        Assert.Equal("cashier@sunrise-pharmacy.example", Value("select REM_EMAIL from RSM_EMPLOYEE_MASTER where REM_EMP_ID=3"))
        Assert.Equal(3, CInt(Value("select TEE_ALERT_ID from TA_EMP_EMAILALERT where TEE_EMP_ID=3")))
        Assert.Equal("Dear  <<CUSTOMERNAME>>, thanks.", template)
        Assert.Equal(template, Value("select TEA_CONTENT from TA_EMAIL_ALERTS where TEA_ALERT_ID=6"))
        Assert.Equal("Regards, Sunrise", Value("select TAS_EMAIL_SIGN from TA_ACTIVE_STS"))
    End Sub

    ''' <summary>Fills the scheduler entry: report, employee, type (and days), 09:30.</summary>
    Private Shared Sub Entry(ByVal em As frmEmail, ByVal report As Integer, ByVal employee As Integer, ByVal type As String, ParamArray days As Integer())
        ' days are indexes into the checked list: Entry(em, 0, 1, "Days", 1, 3) ticks items 1 and
        ' 3, and the scheduler test expects them stored as Monday,Wednesday.
        em.cmbReportName.SelectedIndex = report
        em.cmbEmpName.SelectedIndex = employee
        em.cmbType.SelectedItem = type
        For Each d In days
            em.cmbDays.SetItemChecked(d, True)
        Next
        ' Today.AddHours(9.5) is 09:30 of the current day, the time the tests read back as
        ' "09:30".
        em.Timepicker.Value = Today.AddHours(9.5)
    End Sub

    <Fact>
    Public Sub ReportSchedulerAddToggleDeleteAndMailContent()
        Dim shown As Integer
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(2)
                      ' The first click of the add button starts a new entry. The second click,
                      ' after the fields are filled, saves the entry and has its message answered
                      ' OK.
                      em.cmdaddsch.PerformClick()
                      Entry(em, 0, 1, "Days", 1, 3)
                      OK(em.cmdaddsch)
                      shown = em.UgScheduler.Rows.Count
                      Assert.Equal("Monday,Wednesday|09:30|1|Sales Report", String.Join("|", Table("select TRS_DATE,TRS_TIME,TRS_STATUS,TRS_REPORTNAME from TA_REP_SCHEDULER").Rows(0).ItemArray))
                      ' Unticking cell 6 of the first row and saving again is expected to store
                      ' status 0.
                      Edit(em.UgScheduler, 0, 6, False)
                      OK(em.cmdaddsch)
                      Assert.Equal(0, CInt(Value("select TRS_STATUS from TA_REP_SCHEDULER")))
                      ' The answer is queued before clicking column 7, which asks before deleting.
                      ' The count of 0 checked afterwards shows the schedule row is gone.
                      Ui.AnswerMessage("OK")
                      ClickCell(em.UgScheduler, 0, 7)
                      ' The link is clicked twice: once before and once after the text is set. The
                      ' text is then expected in TA_ACTIVE_STS and in CommonVariable.Emailcontent.
                      Raise(em.lblMailContent, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(em.lblMailContent.Links(0)))
                      em.RTMail.Text = "Please find the report attached."
                      Raise(em.lblMailContent, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(em.lblMailContent.Links(0)))
                  End Sub)
        Assert.Equal(1, shown)
        Assert.Equal("09:30", Value("select TRST_TIME from TA_REP_SCH_TIME"))
        Assert.Equal(0, CInt(Value("select count(*) from TA_REP_SCHEDULER")))
        Assert.Equal("Please find the report attached.", Value("select TAS_REP_MAIL_CONTENT from TA_ACTIVE_STS"))
        Assert.Equal("Please find the report attached.", CommonVariable.Emailcontent)
    End Sub

    <Fact>
    Public Sub LoginRejectsWrongPasswordsAndTakesServiceUsers()
        WriteAlertServer(StartTests.Outlet(True) & ServiceUser)
        Dim cleared As String = Nothing
        ' Three logins are queued and used in order. The first two use the wrong password and have
        ' their messages answered OK. The third uses the service credentials, which is why
        ' Configure is called without its own admin login.
        Login("wrong")
        Ui.AnswerMessage("OK")
        Login("wrong", Sub(l)
                           ' The service-login label is clicked first. The user name it leaves
                           ' behind is recorded and expected to be empty.
                           Raise(l.lblIsServiceLogin, "OnClick", EventArgs.Empty)
                           cleared = l.UsernameTextBox.Text
                           l.UsernameTextBox.Text = "service"
                       End Sub)
        Ui.AnswerMessage("OK")
        Login("svc123")
        Configure(Sub(em)
                  End Sub, False)
        Assert.Equal("", cleared)
        Assert.Equal({"Username and password do not match!", "Invalid service login details"}, Ui.Messages.ToArray())
    End Sub

    <Fact>
    Public Sub EmailAddressesAreCheckedBeforeUse()
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(1)
                      em.Email.SelectedTab = em.Email.Tabs(2)
                      Ui.AnswerMessage("OK")
                      ' Row 2 still holds the bare 'cashier' address, so clicking it shows a
                      ' message and keeps the alert grid disabled.
                      ClickCell(em.ugEmp, 2, 1)
                      Assert.False(em.ugAlert.Enabled)
                      ' A malformed address and an empty one are each rejected on Enter with their
                      ' own message, and the stored address stays 'cashier'.
                      For Each address In {"9cashier@sunrise.example", ""}
                          Edit(em.ugEmp, 2, 2, address)
                          Ui.AnswerMessage("OK")
                          Raise(em.ugEmp, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                      Next
                      em.TabC.SelectedTab = em.TabC.Tabs(2)
                      em.cmdaddsch.PerformClick()
                      Ui.AnswerMessage("OK")
                      ' Choosing this employee in the scheduler is refused with a message, and the
                      ' selection goes back to -1.
                      em.cmbEmpName.SelectedIndex = 2
                      Assert.Equal(-1, em.cmbEmpName.SelectedIndex)
                  End Sub)
        Assert.Equal({"Invalid Employee Email Id!, Please correct the Email id first and update the status", "Invalid Email id for : Cashier!",
                      "Invalid Email Id in Row: Cashier!", "This employee does not have a valid email id."}, Ui.Messages.ToArray())
        Assert.Equal("cashier", Value("select REM_EMAIL from RSM_EMPLOYEE_MASTER where REM_EMP_ID=3"))
    End Sub

    <Fact>
    Public Sub SchedulerEntryNeedsReportEmployeeTypeAndDays()
        ' A schedule was added and deleted before: the database does not give its ID again.
        Exec("insert into TA_REP_SCHEDULER (TRS_STATUS) values (1); delete from TA_REP_SCHEDULER")
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(2)
                      em.cmdaddsch.PerformClick()
                      ' Each save with a field still missing shows one message, in the order
                      ' report, employee, type, days. The Monthly entry with date 15 is then
                      ' saved.
                      OK(em.cmdaddsch)
                      em.cmbReportName.SelectedIndex = 1
                      OK(em.cmdaddsch)
                      em.cmbEmpName.SelectedIndex = 0
                      OK(em.cmdaddsch)
                      em.cmbType.SelectedItem = "Days"
                      OK(em.cmdaddsch)
                      em.cmbType.SelectedItem = "Monthly"
                      em.cmbDates.SelectedItem = "15"
                      OK(em.cmdaddsch)
                      em.cmdaddsch.PerformClick()
                      ' The second entry is Daily with no days ticked, and it saves without asking
                      ' for days.
                      Entry(em, 1, 0, "Daily")
                      OK(em.cmdaddsch)
                  End Sub)
        Assert.Equal({"Please select Report from list!", "Please select Employee from the list!", "Please select scheduler type in the list!",
                      "Please select the days!", "Report scheduler saved successfully!", "Report scheduler saved successfully!"}, Ui.Messages.ToArray())
        Assert.Equal({"Monthly 15 Stock Report", "Daily  Stock Report"},
                     Table("select TRS_TYPE,TRS_DATE,TRS_REPORTNAME from TA_REP_SCHEDULER order by TRS_ID").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        ' Each schedule's time row is keyed by the ID the database gave it.
        Assert.Equal(2, CInt(Value("select count(*) from TA_REP_SCHEDULER inner join TA_REP_SCH_TIME on TRST_SCH_ID=TRS_ID and TRST_TIME=TRS_TIME")))
    End Sub

    <Fact>
    Public Sub TabsAfterTheFirstNeedASenderAccount()
        ' With the sender account inactive, leaving the first inner tab is refused and so is
        ' moving to outer tab 2. The recorded indexes are therefore 0 and 1, each refusal with its
        ' own message.
        Exec("update TA_MAIL_SETTINGS set TA_ISACTIVE=0")
        Dim tabs As New List(Of Integer)
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(1)
                      Ui.AnswerMessage("OK")
                      em.Email.SelectedTab = em.Email.Tabs(1)
                      tabs.Add(em.Email.SelectedTab.Index)
                      Ui.AnswerMessage("OK")
                      em.TabC.SelectedTab = em.TabC.Tabs(2)
                      tabs.Add(em.TabC.SelectedTab.Index)
                  End Sub)
        Assert.Equal({0, 1}, tabs.ToArray())
        Assert.Equal(2, Ui.Messages.Count)
        Assert.All(Ui.Messages, Sub(m) Assert.StartsWith("Please Register sender email account details", m))
    End Sub

    <Fact>
    Public Sub SelectAllBoxesSetEveryRowAndFollowTheSave()
        Dim states As New List(Of String)
        Configure(Sub(em)
                      em.TabC.SelectedTab = em.TabC.Tabs(1)
                      em.Email.SelectedTab = em.Email.Tabs(1)
                      ' Ticking the select-all box ticks both event rows, "True,True".
                      em.chkEventSel.Checked = True
                      states.Add(Active(em.ugEnableAlert))
                      Edit(em.ugEnableAlert, 1, 3, False)
                      ' After one row is unticked and saved, the box reads False and the rows keep
                      ' "True,False"; alert 6 stays stored as N.
                      OK(em.cmdEventSave)
                      ' The save unticks the box, and the rows stay as they were.
                      states.Add(em.chkEventSel.Checked.ToString())
                      states.Add(Active(em.ugEnableAlert))
                      em.Email.SelectedTab = em.Email.Tabs(2)
                      ' On the employee tab the box sets the grid's single row to True and then
                      ' back to False.
                      em.chkEmpSel.Checked = True
                      states.Add(Active(em.ugAlert))
                      em.chkEmpSel.Checked = False
                      states.Add(Active(em.ugAlert))
                  End Sub)
        Assert.Equal({"True,True", "False", "True,False", "True", "False"}, states.ToArray())
        Assert.Equal("N", Value("select TEA_ACTIVE_STS from TA_EMAIL_ALERTS where TEA_ALERT_ID=6"))
    End Sub

    <Fact>
    Public Sub DeCompanyListsFilterTheLoginAndTheSchedulerEmployees()
        ' Two companies, and employee 2 moved to outlet 2, so the lists and the employee count
        ' depend on the chosen company.
        Exec("delete from COMPANYMAST; insert into COMPANYMAST (CMPCODE,CNAME) values ('C1','North outlet'),('C2','South outlet'); " &
             "update RSM_EMPLOYEE_MASTER set RETAIL_OUTLET_ID=2 where REM_EMP_ID=2")
        CommonVariable.runfrm.tmrService.Enabled = False
        ' PRODUCT_NAME and the company data are shared state. The Finally puts them back, so later
        ' tests start as the constructor expects.
        CommonVariable.PRODUCT_NAME = "DE"
        Dim companies As New List(Of String), employees As New List(Of Integer)
        Try
            For Each company In {0, 1}
                ' The company list is recorded at each of two Manager logins. Company index 0
                ' fails with the password message, which is answered OK, and index 1 opens the
                ' configuration.
                Login("manager", Sub(l)
                                     companies.Add(String.Join(",", l.cmbcompany.Items.Cast(Of DataRowView)().Select(Function(r) r("cname"))))
                                     l.UsernameTextBox.Text = "Manager"
                                     l.cmbcompany.SelectedIndex = company
                                 End Sub)
                If company = 0 Then Ui.AnswerMessage("OK")
            Next
            Configure(Sub(em)
                          em.TabC.SelectedTab = em.TabC.Tabs(2)
                          companies.Add(String.Join(",", em.cmbCompName.Items.Cast(Of Object)()))
                          ' The scheduler employee list is counted before and after company 1 is
                          ' chosen; the test expects 0 and then 1.
                          employees.Add(em.cmbEmpName.Items.Count)
                          em.cmbCompName.SelectedIndex = 1
                          employees.Add(em.cmbEmpName.Items.Count)
                      End Sub, False)
        Finally
            CommonVariable.PRODUCT_NAME = "RPOS7"
            Exec("delete from COMPANYMAST; update RSM_EMPLOYEE_MASTER set RETAIL_OUTLET_ID=0 where REM_EMP_ID=2")
        End Try
        Assert.Equal({"North outlet,South outlet", "North outlet,South outlet", "North outlet,South outlet"}, companies.ToArray())
        Assert.Equal({"Username and password do not match!"}, Ui.Messages.ToArray())
        Assert.Equal({0, 1}, employees.ToArray())
    End Sub
End Class
