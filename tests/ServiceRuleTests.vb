Imports WindowsApplication1
Imports Tests.ServiceTests

''' <summary>
''' The rules the running service rests on: alert status codes, e-mail recipients, due rules of the
''' SMS and report schedules, the financial-year database name, the item-code list, XML encoding,
''' the master batches and the timestamp promotion.
''' </summary>
Public Class ServiceRuleTests
    Public Sub New()
        Harness.Start()
    End Sub

    ''' <summary>
    ''' Builds one VALUES tuple for ALERT_PRODUCT_NOTIFY, an alert pending as 'P'; for example
    ''' Alert("STOCK","MAXSTOCK",103) gives
    ''' ('&lt;ALERTS&gt;&lt;STOCK&gt;&lt;MAXSTOCK&gt;103&lt;/MAXSTOCK&gt;&lt;/STOCK&gt;&lt;/ALERTS&gt;','P').
    ''' </summary>
    Private Shared Function Alert(ByVal group As String, ByVal tag As String, ByVal value As Object) As String
        Return "('<ALERTS><" & group & "><" & tag & ">" & value & "</" & tag & "></" & group & "></ALERTS>','P')"
    End Function

    <Fact>
    Public Sub AlertsAreMarkedDeliveredFailedOrBlocked()
        StartService()
        ' With a balance of one, only the first BILLSAVE alert is expected to go out; the second
        ' meets the refusal.
        Serve(balance:=1)
        ' The assertions pick rows from min(AID) to min(AID)+3, so these four inserts must be the
        ' first rows of the table at this point.
        Exec("insert into ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) values " & Alert("SALESALERTS", "BILLSAVE", 1001) & "," &
             Alert("SALESALERTS", "BILLSAVE", 1002) & "," & Alert("OTHERS", "NOSUCH", 1) & "," & Alert("STOCK", "MAXSTOCK", 103))
        Notify()
        ' Sent; the server refuses (its balance is spent); no message configured; SMS for that alert off.
        Assert.Equal("C:Success,F:SMS balance is 0,F:Query returned empty record set,F:Disabled option",
                     Rows("select APN_STATUS, APN_DELIVERY_DESC from ALERT_PRODUCT_NOTIFY where AID <= (select min(AID)+3 from ALERT_PRODUCT_NOTIFY) order by AID"))
        ' SMS switched off, as the SMS tab's check box does it: every pending alert is blocked.
        Exec("update TA_ACTIVE_STS set TAS_SMS_STS=0")
        ' The in-memory flag is changed on the UI thread, where the program's code runs, as well
        ' as the table row.
        Ui.Run(Sub() CommonVariable.ISSMSEnabled = 0)
        Notify()
        Assert.Equal("B,B,B", Rows("select APN_STATUS from ALERT_PRODUCT_NOTIFY where AID > (select min(AID)+3 from ALERT_PRODUCT_NOTIFY) order by AID"))
        ' Only the start of the description is fixed, so text after "SMS blocked" may vary.
        Assert.StartsWith("SMS blocked", CStr(Value("select max(APN_DELIVERY_DESC) from ALERT_PRODUCT_NOTIFY where APN_STATUS='B'")))
    End Sub

    <Fact>
    Public Sub AlertMailsGoToSubscribedEmployeesOrTheCustomer()
        ' Employee 9 is inactive ('I') yet subscribed to alert 3; the expected rows hold no
        ' address of theirs. Deleting first lets the inserts run again without duplicates.
        StartService(sql:="update TA_ACTIVE_STS set TAS_EMAIL_STS=1; delete from RSM_EMPLOYEE_MASTER where REM_EMP_ID=9; delete from TA_EMP_EMAILALERT where TEE_EMP_ID=9; " &
                   "insert into RSM_EMPLOYEE_MASTER (REM_EMP_ID,REM_EMP_USERID,REM_EMAIL,REM_ACTIVE) values (9,'Former','former@sunrise-pharmacy.example','I'); insert into TA_EMP_EMAILALERT values (3,9)")
        ' Type E: the active employees subscribed to it. Type C: the customer's address among the
        ' alert's values, none when the customer has none (bill 1003, a walk-in customer).
        Exec("insert into ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) values " & Alert("STOCK", "MINSTOCK", 102) & "," &
             Alert("SALESALERTS", "BILLSAVE", 1002) & "," & Alert("SALESALERTS", "BILLSAVE", 1003))
        Notify()
        ' Two mails are expected: the manager for MINSTOCK and Ravi for bill 1002; bill 1003 adds
        ' none. Each content ends with four CRLFs.
        Assert.Equal("manager@sunrise-pharmacy.example:Dear Manager, the stock of Cough Syrup 100ml is 5, below its minimum level." & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                     ",ravi@demo-customer.example:Dear Ravi Kumar, thank you for shopping with us. Your bill amount is 75." & vbCrLf & vbCrLf & vbCrLf & vbCrLf,
                     Rows("select TMCS_TOEMAILID, TMCS_CONTENT from TA_MAIL_CONTENT_STS order by TMCS_HIS_ID"))
        ' One history row per mail sent, both with the same source.
        Assert.Equal("TACC Event Alert,TACC Event Alert", Rows("select TMSH_SOURCE from TA_MAIL_SENT_HISTORY"))
    End Sub

    <Fact>
    Public Sub ScheduledSmsRunOnTheirDaysOnceAndKeepTheFailure()
        StartService()
        Serve(balance:=0)
        ' today runs 0 to 6 from Sunday; other, Day Mod 28 + 1, never equals today's date: day 28
        ' gives 1, day 31 gives 4, any day below 28 gives the next one.
        Dim today As Integer = CInt(Now.DayOfWeek), other As Integer = Now.Day Mod 28 + 1
        ' 901 daily, 902 today's weekday, 903 tomorrow's ((6+1) Mod 7 is 0), 904 today's date, 905
        ' another date, 906 end of month, 907 disabled.
        Exec("insert into TA_SCHEDULER (AS_ACH_ID,AS_ACD_ID,AS_TYPE,AS_PERFORM,AS_ENABLED,AS_DATE,AS_TIME,AS_CMP_CODE) values " &
             "(3,901,'DAILY','1',1,'','00:00',1), (3,902,'DAY','" & today & "',1,'','00:00',1), (3,903,'DAY','" & (today + 1) Mod 7 & "',1,'','00:00',1), " &
             "(3,904,'MONTHLY','" & Now.Day & "',1,'','00:00',1), (3,905,'MONTHLY','" & other & "',1,'','00:00',1), (3,906,'EOM','1',1,'','00:00',1), " &
             "(3,907,'DAILY','1',0,'','00:00',1)")
        ' Two triggers in a row check that a due schedule is logged once, not once per call.
        Ui.Run(Sub()
                   CommonVariable.clsprs.SchedulerTrigger()
                   CommonVariable.clsprs.SchedulerTrigger()
               End Sub)
        Dim failed As String = ":P:SMS balance is 0"
        ' 906 is due only when tomorrow is the 1st; every run fails on the spent balance and keeps
        ' status P.
        Assert.Equal("901" & failed & ",902" & failed & ",904" & failed & If(Now.AddDays(1).Day = 1, ",906" & failed, ""),
                     Rows("select AS_ACD_ID, ASL_STATUS, ASL_DETAIL from TA_SCHEDULER_LOG inner join TA_SCHEDULER on AS_ID=ASL_AS_ID order by ASL_ID"))
    End Sub

    <Fact>
    Public Sub ReportMailsRunOnTheirDaysOnce()
        ' A daily, B on Sunday and today's weekday, C on tomorrow's, D on today's date, E on
        ' another date; each wrapped as (1001,1,…,'00:00',1,1).
        Dim plans As String = String.Join(",", {"'A','DAILY',''", "'B','DAYS','Sunday," & Now.DayOfWeek.ToString() & "'", "'C','DAYS','" & Now.AddDays(1).DayOfWeek.ToString() & "'",
                                               "'D','MONTHLY','" & Now.Day & "'", "'E','MONTHLY','" & Now.Day Mod 28 + 1 & "'"}.Select(Function(r) "(1001,1," & r & ",'00:00',1,1)"))
        ' Every scheduler row also gets a 00:00 time in TA_REP_SCH_TIME.
        StartService(sql:="insert into TA_REP_SCHEDULER (TRS_REPID,TRS_EMPID,TRS_REPORTNAME,TRS_TYPE,TRS_DATE,TRS_TIME,TRS_STATUS,TRS_COMPID) values " & plans &
                   "; insert into TA_REP_SCH_TIME select TRS_ID,'00:00' from TA_REP_SCHEDULER")
        Ui.Run(Sub()
                   CommonVariable.clsprs.ScheduledReport()
                   CommonVariable.clsprs.ScheduledReport()
               End Sub)
        Assert.Equal("A,B,D", Rows("select s.TRS_REPORTNAME from TA_REP_SCHEDULER_LOG l inner join TA_REP_SCHEDULER s on s.TRS_ID=l.TRS_AS_ID order by s.TRS_ID"))
    End Sub

    <Fact>
    Public Sub FinancialYearDatabaseRunsFromApril()
        ' The financial year starts in April: January to March belong to the year before, so y is
        ' the year the current financial year began.
        Dim y As Integer = If(Now.Month > 3, Now.Year, Now.Year - 1)
        Assert.Equal("Alrelin12_" & y & "_" & (y + 1), CommonVariable.clsprs.getFetchDBname("C12"))
    End Sub

    <Fact>
    Public Sub ProductSalesTakeNumericAndQuotedItemCodes()
        StartService()
        Dim n As Integer = Records("sms").Length
        ' The list mixes spaces, quotes and a stray X'Y; only 101 and 102 reach the record. Since
        ' gives the records written after the n already there.
        Ui.Run(Sub() CommonVariable.clsprs.ProductWiseSales(Today, " 101 :'102': X'Y"))
        Assert.Equal({"101", "success", "<sms><type>101</type><attributeValue><entry><key>VALUE</key><value> 101~30.00~3.00 ::  102~160.00~2.00 </value></entry></attributeValue></sms>"},
                     Since("sms", n)(0))
    End Sub

    <Fact>
    Public Sub MasterBatchesSplitAt301And300WithValuesEncoded()
        ' Customers from 10000 up are cleared so the count gives the base that tops the total up
        ' to 601.
        StartService(sql:="delete from MED_CUSTOMER_MAST where MCM_CUST_CODE >= 10000")
        ' 601 customers: 301, 300 and the closing batch, empty.
        Exec(Customers(10000, 600 - CInt(Value("select count(*) from MED_CUSTOMER_MAST"))) & ", (19999, 'Tom & Jerry''s <Shop> ""1""', '')")
        Dim n As Integer = Records("masters").Length
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadFull.PerformClick())
        ' Batches of 301 and 300, then the empty closing batch.
        Assert.Equal({301, 300, 0}, Batches("customer", n))
        ' Ampersand, apostrophe, angle brackets and quotes each come out as their XML entity.
        Assert.Contains(Since("masters", n), Function(r) r(2).Contains("<mcm_cust_name>Tom &amp; Jerry&apos;s &lt;Shop&gt; &quot;1&quot;</mcm_cust_name>"))
    End Sub

    <Fact>
    Public Sub TimestampMovesOnOnlyWhenEveryMasterIsUploaded()
        StartService(sql:="delete from MED_CUSTOMER_MAST where MCM_CUST_CODE >= 10000")
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadFull.PerformClick())
        Dim full As Long() = Stamps()
        Exec(Customers(20000, 1))
        ' The changed passcode makes the periodic upload fail: the first stamp stays, the second
        ' moves on.
        WriteAlertServer(StartTests.Outlet(True).Replace("<passcode>pc1001<", "<passcode>changed<"))
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadPeriodic.PerformClick())
        Dim failed As Long() = Stamps()
        Assert.Equal(full(0), failed(0))
        Assert.True(failed(1) > full(1))
        ' The next run sends the customer again and moves the timestamp on.
        Serve()
        Dim n As Integer = Records("masters").Length
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadPeriodic.PerformClick())
        Assert.Equal({1}, Batches("customer", n))
        ' After a successful run both stamps agree, at or past the failed run's second stamp.
        Assert.Equal(Stamps()(1), Stamps()(0))
        Assert.True(Stamps()(0) >= failed(1))
        ' A customer added before a FULL run that fails goes up with the next periodic run.
        Exec(Customers(20001, 1))
        WriteAlertServer(StartTests.Outlet(True).Replace("<passcode>pc1001<", "<passcode>changed<"))
        ' A FULL run that fails must not move the stamp past customer 20001, or the periodic run
        ' below would send no batch of one.
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadFull.PerformClick())
        Serve()
        n = Records("masters").Length
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadPeriodic.PerformClick())
        Assert.Equal({1}, Batches("customer", n))
    End Sub
End Class
