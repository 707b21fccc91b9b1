Imports WindowsApplication1

''' <summary>
''' Start and registration (J1-J4) and the service menu (J12-J16), through the main window as
''' Main starts it.
''' </summary>
Public Class StartTests
    Friend Const OrderNo As String = "RPOS7DEMO0000012345"
    Private Shared mainForm As RunTimeFrm

    Public Sub New()
        Harness.Start()
        Ui.Messages.Clear()
    End Sub

    ''' <summary>The alert server's record of the demo outlet, purchased or not.</summary>
    Friend Shared Function Outlet(ByVal purchased As Boolean, Optional ByVal more As String = "") As String
        Return "<outlet><orderno>" & OrderNo & "</orderno><userid>owner@sunrise.example</userid><serviceuserid>1001</serviceuserid>" &
            "<passcode>pc1001</passcode><purchased>" & If(purchased, "yes", "no") & "</purchased><active>yes</active>" &
            "<smsbalance>25</smsbalance><smsvalidity>" & Format(Now.AddDays(60), "yyyy-MM-dd") & "</smsvalidity><notification>0</notification>" &
            "<configlist><config><id>1</id><name>BILLSAVE</name><desc>Bill saved</desc><status>A</status><companycode>1</companycode></config></configlist>" &
            "<triggerDatas/>" & more & "</outlet>"
    End Function

    ''' <summary>A registered outlet: this machine's TA_ORDERNO row and the server's record of it.</summary>
    Friend Shared Sub Registered(Optional ByVal more As String = "")
        Exec("delete from TA_ORDERNO; delete from ALERT_PRODUCT_NOTIFY; delete from TA_ACTIVE_STS; " &
             "insert into TA_ACTIVE_STS (TAS_EMAIL_STS,TAS_SMS_STS,TAS_REP_MAIL_CONTENT) values (0,1,'')")
        Exec("insert into TA_ORDERNO (TAO_ORDERNO,TAO_SG_USER_NAME,TAO_SG_PASSWORD,TAO_SYSTEMNAME,TAO_ACTIVE) values (1001,'owner@sunrise.example','pc1001','" & Host & "',0)")
        WriteAlertServer(Outlet(True, more))
    End Sub

    ''' <summary>Opens the main window as Main does; its Load starts the service.</summary>
    Friend Shared Sub StartProgram()
        Ui.Run(Sub()
                   If mainForm IsNot Nothing Then mainForm.Close()
                   CommonVariable.RunMode = ""
                   mainForm = New RunTimeFrm
                   mainForm.Show()
               End Sub)
    End Sub

    <Fact>
    Public Sub J1_StartOnRegisteredOutletRunsTheService()
        Registered()
        IO.File.Delete(Work & "/product/localdata.ini")
        IO.File.Copy(Root & "/src/localdata.ini", Work & "/product/localdata.ini")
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
End Class
