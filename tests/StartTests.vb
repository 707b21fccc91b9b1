Imports WindowsApplication1

''' <summary>
''' Start and registration and the service menu, through the main window as
''' Main starts it.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' The server's order number, which the start test expects in OrdNo. CustId is expected to be
    ''' 1001, the serviceuserid.
    ''' </summary>
    Friend Const OrderNo As String = "RPOS7DEMO0000012345"
    ''' <summary>
    ''' Kept across tests so StartProgram can close the previous main window, and so tests can reach
    ''' the window that is open now.
    ''' </summary>
    Private Shared mainForm As RunTimeFrm

    Public Sub New()
        Harness.Start()
        ' Messages left from an earlier test would otherwise satisfy this test's message
        ' assertions.
        Ui.Messages.Clear()
    End Sub

    ''' <summary>The alert server's record of the demo outlet, purchased or not.</summary>
    Friend Shared Function Outlet(ByVal purchased As Boolean, Optional ByVal more As String = "") As String
        ' The validity date is 60 days ahead, and the SMS package test replaces it by matching the
        ' same formatted text. `more` goes after the empty triggerDatas element, which Serve
        ' fills.
        Return "<outlet><orderno>" & OrderNo & "</orderno><userid>owner@sunrise.example</userid><serviceuserid>1001</serviceuserid>" &
            "<passcode>pc1001</passcode><purchased>" & If(purchased, "yes", "no") & "</purchased><active>yes</active>" &
            "<smsbalance>25</smsbalance><smsvalidity>" & Format(Now.AddDays(60), "yyyy-MM-dd") & "</smsvalidity><notification>0</notification>" &
            "<configlist><config><id>1</id><name>BILLSAVE</name><desc>Bill saved</desc><status>A</status><companycode>1</companycode></config></configlist>" &
            "<triggerDatas/>" & more & "</outlet>"
    End Function

    ''' <summary>A registered outlet: this machine's TA_ORDERNO row and the server's record of it.</summary>
    Friend Shared Sub Registered(Optional ByVal more As String = "")
        ' The status row turns SMS on and mail off, with empty report mail content, which service
        ' tests then update.
        Exec("delete from TA_ORDERNO; delete from ALERT_PRODUCT_NOTIFY; delete from TA_ACTIVE_STS; " &
             "insert into TA_ACTIVE_STS (TAS_EMAIL_STS,TAS_SMS_STS,TAS_REP_MAIL_CONTENT) values (0,1,'')")
        ' The order number, user name and password match Outlet's serviceuserid, userid and
        ' passcode. TAO_ACTIVE starts at 0 so the start test can see it become 1.
        Exec("insert into TA_ORDERNO (TAO_ORDERNO,TAO_SG_USER_NAME,TAO_SG_PASSWORD,TAO_SYSTEMNAME,TAO_ACTIVE) values (1001,'owner@sunrise.example','pc1001','" & Host & "',0)")
        WriteAlertServer(Outlet(True, more))
    End Sub

    ''' <summary>Opens the main window as Main does; its Load starts the service.</summary>
    Friend Shared Sub StartProgram()
        Ui.Run(Sub()
                   If mainForm IsNot Nothing Then mainForm.Close()
                   ' RunMode is cleared first so the mode the tests read is the one this start
                   ' sets.
                   CommonVariable.RunMode = ""
                   mainForm = New RunTimeFrm
                   mainForm.Show()
               End Sub)
    End Sub

    <Fact>
    Public Sub StartOnRegisteredOutletRunsTheService()
        Registered()
        ' File.Delete does not throw when the file is absent. Copy without overwrite throws if the
        ' file exists, so it is deleted first, and the flag from an earlier run does not carry
        ' over.
        IO.File.Delete(Work & "/product/localdata.ini")
        IO.File.Copy(Root & "/src/localdata.ini", Work & "/product/localdata.ini")
        ' Counted before the start, so the upload of outlet details shows as exactly one more
        ' record.
        Dim sent As Integer = Records("outlets").Length
        StartProgram()
        Assert.Equal("ACTIVE", CommonVariable.RunMode)
        Assert.Equal(1001, CommonVariable.CustId)
        Assert.Equal(OrderNo, CommonVariable.OrdNo)
        Assert.Equal(1, CInt(Value("select TAO_ACTIVE from TA_ORDERNO")))
        Assert.True(mainForm.tmrService.Enabled)
        ' The outlet details go to the server once, and the ini remembers it.
        Assert.Equal(sent + 1, Records("outlets").Length)
        Assert.Contains("alertUserDetailsUpdateStatus=yes", IO.File.ReadAllText(Work & "/product/localdata.ini"))
    End Sub

    ''' <summary>The texts of the desktop alerts and other windows open now.</summary>
    Friend Shared Function Screen() As String
        Dim texts As New List(Of String)
        Ui.Run(Sub()
                   For Each f As Form In Application.OpenForms
                       ' Only the forms' direct child controls are read, not controls nested
                       ' inside them.
                       For Each c As Control In f.Controls
                           texts.Add(c.Text)
                       Next
                   Next
               End Sub)
        Return String.Join(vbLf, texts)
    End Function

    ''' <summary>Answers the registration dialog: existing customer with this e-mail, or buy now.</summary>
    Private Shared Sub AnswerRegistration(ByVal email As String)
        Ui.Answer(Function(f)
                      Dim reg As frmRegister = TryCast(f, frmRegister)
                      ' Windows other than the registration form are declined with False.
                      If reg Is Nothing Then Return False
                      ' A Nothing e-mail selects buy now; any other value selects existing
                      ' customer with that e-mail.
                      If email Is Nothing Then
                          reg.Rb_buynow.Checked = True
                      Else
                          reg.Rb_ExistingCust.Checked = True
                          reg.txtUserName.Text = email
                      End If
                      reg.cmdRegister.PerformClick()
                      Return True
                  End Function)
    End Sub

    Private Shared Function RunKey() As Object
        ' OpenSubKey returns Nothing when the Run key is missing, and GetValue then throws. A
        ' missing value gives Nothing, and CStr turns it into an empty string.
        Return Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run").GetValue("RayMediTACC")
    End Function

    <Fact>
    Public Sub RegisterExistingCustomerStoresTheCredentials()
        Exec("delete from TA_ORDERNO; delete from TA_SETTINGSLIST")
        WriteAlertServer(Outlet(True))
        AnswerRegistration("owner@sunrise.example")
        ' This is the reply for the upload-masters question that registration raises and that the
        ' message assertion checks.
        Ui.AnswerMessage("Cancel")
        StartProgram()
        Assert.Equal("ACTIVENEW", CommonVariable.RunMode)
        ' The menu answers once the dialog has gone.
        Assert.True(mainForm.Enabled)
        Dim row As DataRow = Table("select * from TA_ORDERNO").Rows(0)
        ' Order number, user name and password come from the server record's serviceuserid, userid
        ' and passcode.
        Assert.Equal(1001, CInt(row!TAO_ORDERNO))
        Assert.Equal("owner@sunrise.example", row!TAO_SG_USER_NAME)
        Assert.Equal("pc1001", row!TAO_SG_PASSWORD)
        Assert.Equal("BILLSAVE", Value("select TAS_NAME from TA_SETTINGSLIST"))
        Assert.Contains("Do you want to upload masters", String.Join("", Ui.Messages))
        Assert.EndsWith("RayMediTACC.exe", CStr(RunKey()))
    End Sub

    <Fact>
    Public Sub RegistrationRules()
        ' Not purchased: the server answers initiated and the client waits in CHECK mode.
        Exec("delete from TA_ORDERNO")
        WriteAlertServer(Outlet(False))
        AnswerRegistration("owner@sunrise.example")
        ' OK answers the message raised when the server reports the purchase as initiated.
        Ui.AnswerMessage("OK")
        StartProgram()
        Assert.Equal("CHECK", CommonVariable.RunMode)
        Assert.Equal("EXISTING", CommonVariable.checkmode)
        Assert.True(mainForm.Enabled, "after initiated")
        Assert.Equal(0, CInt(Value("select count(*) from TA_ORDERNO")))
        ' An empty e-mail shows the form again.
        Ui.Run(Sub()
                   Dim reg As New frmRegister
                   reg.Show()
                   reg.Rb_ExistingCust.Checked = True
                   reg.txtUserName.Text = ""
                   reg.cmdRegister.PerformClick()
                   Assert.True(reg.Visible)
                   ' The form is closed so it does not stay among the open forms that Screen reads
                   ' in later tests.
                   reg.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub BuyNowOpensTheStoreAndWaitsForThePurchase()
        Exec("delete from TA_ORDERNO")
        WriteAlertServer(Outlet(False))
        AnswerRegistration(Nothing)
        StartProgram()
        Assert.Equal("CHECK", CommonVariable.RunMode)
        Assert.True(mainForm.Enabled, "after buy now")
        ' The browser stand-in runs on its own; give it a moment to write.
        For i As Integer = 1 To 50
            If IO.File.Exists(Work & "/browser.log") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim url As String = IO.File.ReadAllLines(Work & "/browser.log").Last()
        ' The logged address must carry the identity, its hex digest from Md5Obj, and the fixed
        ' product parameters. The surrounding quotes are trimmed first.
        Assert.Equal("http://127.0.0.1:18080/alert/register.php?idendity=" & CommonVariable.identity & "&eidendity=" &
                     CommonVariable.Md5Obj.DigestStrToHexStr(CommonVariable.identity) & "&pfamily_code=604-05.0&buyproduct=alert", url.Trim(""""c))
        ' The timer asks until the server reports the purchase.
        Ui.Run(Sub() Assert.True(CommonVariable.clsprs.CheckVerification()))
        Assert.Equal("CHECK", CommonVariable.RunMode)
        WriteAlertServer(Outlet(True))
        Ui.AnswerMessage("Cancel")
        ' The record now says purchased, so this check registers the outlet and writes TA_ORDERNO.
        Ui.Run(Sub() CommonVariable.clsprs.CheckVerification())
        Assert.Equal("ACTIVENEW", CommonVariable.RunMode)
        Assert.Equal(1001, CInt(Value("select TAO_ORDERNO from TA_ORDERNO")))
    End Sub

    <Fact>
    Public Sub AutoProvisioningRegistersTheOutlet()
        ' The auto row has only the flag and an e-mail. The server userid is changed to the same
        ' address by replacing "owner@", which appears only in userid.
        Exec("delete from TA_ORDERNO; insert into TA_ORDERNO (TAO_IS_AUTO,TAO_EMAIL_ID) values ('Y','owner+alerts@sunrise.example')")
        WriteAlertServer(Outlet(True).Replace("owner@", "owner+alerts@"))
        Ui.AnswerMessage("Cancel")
        StartProgram()
        Assert.Equal("ACTIVENEW", CommonVariable.RunMode)
        ' The menu answers once the dialog has gone.
        Assert.True(mainForm.Enabled)
        Dim rows As DataTable = Table("select TAO_ORDERNO, TAO_IS_AUTO from TA_ORDERNO")
        ' One row shows that registration reuses the auto row rather than adding one beside it;
        ' its flag is cleared to null.
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal(1001, CInt(rows.Rows(0)!TAO_ORDERNO))
        Assert.True(IsDBNull(rows.Rows(0)!TAO_IS_AUTO))
    End Sub

    <Fact>
    Public Sub SmsPackageWarnsAtStartAndShowsTheBalanceFromTheMenu()
        Registered()
        Dim near As String = Format(Now.AddDays(5), "yyyy-MM-dd")
        ' This overrides the record Registered wrote, so the validity falls five days ahead.
        WriteAlertServer(Outlet(True).Replace(Format(Now.AddDays(60), "yyyy-MM-dd"), near))
        StartProgram()
        ' The start warning shows the date as dd/MMM/yyyy, while the menu shows yyyy-MM-dd.
        Assert.Contains("Your validity period expires On " & Format(Now.AddDays(5), "dd/MMM/yyyy"), Screen())
        Ui.Run(Sub() mainForm.mnuValidity.PerformClick())
        ' The balance is what the server has left: the start's reminders may have spent some.
        Dim shown As String = Screen()
        Assert.True(shown.Contains("Balance SMS count : ") AndAlso shown.Contains("Valid upto : " & near), shown)
    End Sub

    <Fact>
    Public Sub PurgeAtStartMarksPendingAlertsDeleted()
        Registered()
        ' The cross join of four copies gives k^4 rows for k items; 3 items would give 81.
        Exec("insert into ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) select 'x','P' from MED_ITEM_HDR a, MED_ITEM_HDR b, MED_ITEM_HDR c, MED_ITEM_HDR d")
        Dim pending As Integer = CInt(Value("select count(*) from ALERT_PRODUCT_NOTIFY"))
        Assert.True(pending >= 50)
        Ui.AnswerMessage("Yes")
        StartProgram()
        Assert.Contains("You have (" & pending & ") pending SMSes", String.Join("", Ui.Messages))
        ' Registered emptied the table first, so every pending row is one inserted here, and each
        ' is marked F.
        Assert.Equal(pending, CInt(Value("select count(*) from ALERT_PRODUCT_NOTIFY where APN_STATUS='F' and APN_DELIVERY_DESC='deleted by user'")))
    End Sub

    <Fact>
    Public Sub StopAndStartServiceFromTheMenu()
        Registered()
        StartProgram()
        Ui.Run(Sub() mainForm.mnuStop.PerformClick())
        ' Stop disables the service timer and Start enables it again.
        Assert.False(mainForm.tmrService.Enabled)
        Ui.Run(Sub() mainForm.mnuStart.PerformClick())
        Assert.True(mainForm.tmrService.Enabled)
    End Sub
End Class
