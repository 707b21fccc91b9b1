Imports WindowsApplication1

''' <summary>
''' The running service on a registered outlet: the program started as Main starts it, its
''' timer stopped, and clsProcess driven on the UI thread as the timer's tick and the Alerts menu
''' drive it.
''' </summary>
Public Class ServiceTests
    ''' <summary>
    ''' Configuration entries that Serve appends to the outlet record, with MAXSTOCK the one set to
    ''' I. Together with the BILLSAVE entry in Outlet they make the eight settings that the download
    ''' test expects in TA_SETTINGSLIST.
    ''' </summary>
    Friend Const Configs As String = "<configlist><config><id>2</id><name>ZEROSTOCK</name><status>A</status></config>" &
        "<config><id>3</id><name>MINSTOCK</name><status>A</status></config><config><id>4</id><name>MAXSTOCK</name><status>I</status></config>" &
        "<config><id>6</id><name>BDAY</name><status>A</status></config><config><id>7</id><name>WDAY</name><status>A</status></config>" &
        "<config><id>51</id><name>AMCREM</name><status>A</status></config><config><id>70</id><name>CUSTAPPREM</name><status>A</status></config></configlist>"
    ''' <summary>
    ''' Two party records for company code 1: type C and type S. The GST test expects the C record's
    ''' GSTIN and state code on customer 1, and the S record's on supplier 1.
    ''' </summary>
    Friend Const Gst As String = "<gst><code>1</code><type>C</type><gstin>33ABCDE1234F1Z5</gstin><gststatecode>33</gststatecode></gst>" &
        "<gst><code>1</code><type>S</type><gstin>29SUPPL1234F1Z5</gstin><gststatecode>29</gststatecode></gst>"

    ''' <summary>
    ''' xUnit builds a new instance of the class for every Fact, so Harness.Start is called before
    ''' each test here.
    ''' </summary>
    Public Sub New()
        Harness.Start()
    End Sub

    ''' <summary>
    ''' A registered outlet whose alert tables hold only what sql adds, the program started, and
    ''' the settings downloaded as the first tick downloads them.
    ''' </summary>
    Friend Shared Sub StartService(Optional ByVal triggers As String = "", Optional ByVal sql As String = "")
        ' Each later assertion that reads one of these tables without a where clause depends on
        ' this clearing. One example is the single TRS_STATUS value read from
        ' TA_REP_SCHEDULER_LOG.
        Exec("delete from TA_SETTINGSLIST; delete from TA_SCHEDULER; delete from TA_SCHEDULER_LOG; delete from TA_REP_SCHEDULER; " &
             "delete from TA_REP_SCH_TIME; delete from TA_REP_SCHEDULER_LOG; delete from TA_MAIL_SENT_HISTORY; delete from TA_MAIL_CONTENT_STS")
        ' Registered deletes and refills TA_ORDERNO, ALERT_PRODUCT_NOTIFY and TA_ACTIVE_STS, and
        ' writes a plain outlet record. Serve then overwrites that record, so the order of these
        ' two calls matters.
        StartTests.Registered()
        Serve(triggers)
        ' sql runs after Registered. Its updates to TA_ACTIVE_STS and its pending alerts would
        ' otherwise be wiped by Registered's deletes.
        If sql <> "" Then Exec(sql)
        ' The program is started only once the test's data is in place.
        Restart()
        ' The timer is off after Restart, so the settings check is called by hand here before the
        ' test body runs.
        Ui.Run(Sub() CommonVariable.clsprs.CheckNewupadte())
    End Sub

    ''' <summary>
    ''' StartProgram closes any earlier main window and opens a new one, whose Load enables
    ''' tmrService.
    ''' </summary>
    Friend Shared Sub Restart()
        StartTests.StartProgram()
        ' Disabling the timer means no tick fires between a test's steps. Tests call the
        ' clsProcess methods themselves, in the order they need.
        Ui.Run(Sub() CommonVariable.runfrm.tmrService.Enabled = False)
    End Sub

    ''' <summary>The server's record of the outlet: its event configuration, triggers and parties' GSTINs.</summary>
    Friend Shared Sub Serve(Optional ByVal triggers As String = "", Optional ByVal balance As Integer = 25)
        ' Both Replace calls match Outlet's exact text, the empty triggerDatas element and the
        ' balance 25. If that text changes, the replacements silently do nothing.
        WriteAlertServer(StartTests.Outlet(True, Configs & Gst).Replace("<triggerDatas/>", "<triggerDatas>" & triggers & "</triggerDatas>") _
                         .Replace("<smsbalance>25<", "<smsbalance>" & balance & "<"))
    End Sub

    ''' <summary>
    ''' Trg(30, "DAILY", "1") gives triggerTime 00.00 with a dot, dated the first of the current
    ''' month. The download test expects it stored in AS_TIME as 00:00.
    ''' </summary>
    Friend Shared Function Trg(ByVal id As Integer, ByVal type As String, ByVal perform As String, Optional ByVal time As String = "00.00") As String
        Return "<trigger><date>" & Format(Today, "yyyy-MM-01") & "</date><hdrid>3</hdrid><id>" & id & "</id><perform>" & perform &
            "</perform><type>" & type & "</type><triggerTime>" & time & "</triggerTime></trigger>"
    End Function

    ''' <summary>A time of day that has passed today, as HH:mm: a minute ago (00:00 in the day's first minute).</summary>
    Friend Shared Function MinuteAgo() As String
        ' At 14:05 the result is 14:04. At exactly midnight, subtracting a minute would give
        ' 23:59, which reads as a time still to come today, so Today formats as 00:00 instead.
        Return Format(If(Now.Hour = 0 AndAlso Now.Minute = 0, Today, Now.AddMinutes(-1)), "HH:mm")
    End Function

    Friend Shared Function Customers(ByVal first As Integer, ByVal count As Integer) As String
        ' Customers(10000, 2) gives (10000,'Customer 10000','910000'),(10001,'Customer
        ' 10001','910001'). The phone is "9" followed by the code. SQL Server caps one VALUES list
        ' at 1000 rows, so count must stay within that.
        Return "insert into MED_CUSTOMER_MAST (MCM_CUST_CODE,MCM_CUST_NAME,MCM_PHONE2) values " &
            String.Join(",", Enumerable.Range(first, count).Select(Function(i) "(" & i & ",'Customer " & i & "','9" & i & "')"))
    End Function

    Friend Shared Sub Notify()
        ' Only the main connection is processed. The event alert test also calls notify on
        ' TRAN_SQLCONN for the second database.
        Ui.Run(Sub() CommonVariable.clsprs.notify(CommonVariable.SQLCONN))
    End Sub

    ''' <summary>A query's rows, columns joined by ":" and rows by ",".</summary>
    Friend Shared Function Rows(ByVal sql As String) As String
        ' A row with status C and description Success gives "C:Success". Convert.ToString turns a
        ' DBNull into an empty string, so a null column leaves nothing between its colons.
        Return String.Join(",", Table(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray.Select(Function(v) Convert.ToString(v)))))
    End Function

    ''' <summary>The alert server's records of a kind after the first skip ones: name, outcome, body.</summary>
    Friend Shared Function Since(ByVal kind As String, ByVal skip As Integer) As String()()
        ' Tests take Records(kind).Length before acting and pass it as skip, so only the records
        ' that action produced come back. The first two tab-separated fields of each record are
        ' dropped.
        Return Records(kind).Skip(skip).Select(Function(l) l.Split(ControlChars.Tab).Skip(2).ToArray()).ToArray()
    End Function

    ''' <summary>The rows in each batch of a master the server received after the first skip records.</summary>
    Friend Shared Function Batches(ByVal master As String, ByVal skip As Integer) As Integer()
        ' The literal opening tag is counted, one number per successful upload. If 700 customers
        ' go up in a full upload, the expected counts are 301, 300 and 99.
        Return Since("masters", skip).Where(Function(r) r(0) = master AndAlso r(1) = "success") _
            .Select(Function(r) Text.RegularExpressions.Regex.Matches(r(2), "<" & master & ">").Count).ToArray()
    End Function

    Friend Shared Function Stamps() As Long()
        ' This throws if TA_TIMPSTAMP_HDR has no row, and CLng throws on a null stamp.
        Dim r As DataRow = Table("select TTH_LAST_TIMESTAMP, TTH_NEW_TIMESTAMP from TA_TIMPSTAMP_HDR").Rows(0)
        Return {CLng(r(0)), CLng(r(1))}
    End Function

    <Fact>
    Public Sub EventAlertsAreSentMarkedAndMailed()
        ' Mail is switched on in the TA_ACTIVE_STS row that Registered inserted with 0. This is
        ' why the bill alerts also queue rows in TA_MAIL_CONTENT_STS.
        StartService(sql:="update TA_ACTIVE_STS set TAS_EMAIL_STS=1")
        ' A start that downloads nothing: the process knows only the settings in the database.
        Ui.Run(Sub() CommonVariable.DT_GetValues = New DataTable)
        Restart()
        ' Both copies of the table get exactly one pending BILLSAVE alert, each with its own bill
        ' number, so each connection's notify has one alert to send.
        Exec("delete from ALERT_PRODUCT_NOTIFY; delete from RPOS7TracDB..ALERT_PRODUCT_NOTIFY; " &
             "insert into ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) values ('<ALERTS><SALESALERTS><BILLSAVE>1001</BILLSAVE></SALESALERTS></ALERTS>','P'); " &
             "insert into RPOS7TracDB..ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) values ('<ALERTS><SALESALERTS><BILLSAVE>1002</BILLSAVE></SALESALERTS></ALERTS>','P')")
        ' n is counted before the two notify calls, so Since returns only the SMS records they
        ' send.
        Dim n As Integer = Records("sms").Length
        Ui.Run(Sub()
                   ' The two calls run in this order, and that is the order of the records the
                   ' assertions index as sent(0) and sent(1).
                   CommonVariable.clsprs.notify(CommonVariable.SQLCONN)
                   CommonVariable.clsprs.notify(CommonVariable.TRAN_SQLCONN)
               End Sub)
        ' The like filter leaves out the stock alerts this same pass adds to the table as pending.
        Assert.Equal("C:Success", Rows("select APN_STATUS, APN_DELIVERY_DESC from ALERT_PRODUCT_NOTIFY where APN_MESSAGE like '%BILLSAVE%'"))
        Assert.Equal("C:Success", Rows("select APN_STATUS, APN_DELIVERY_DESC from RPOS7TracDB..ALERT_PRODUCT_NOTIFY"))
        Dim sent As String()() = Since("sms", n)
        ' Field 0 is the event id, 1 for BILLSAVE, and field 1 is the server's outcome.
        Assert.Equal("1:success,1:success", String.Join(",", sent.Select(Function(r) r(0) & ":" & r(1))))
        Assert.Contains("<entry><key>CONTACT_NAME</key><value>Anita Sharma</value></entry><entry><key>CONTACT_TEL</key><value>9876500001</value></entry>" &
                        "<entry><key>AMOUNT</key><value>190</value></entry>", sent(0)(2))
        Assert.Contains("<value>Ravi Kumar</value>", sent(1)(2))
        ' Each customer's mail is queued from the alert's template; the bills' items past their
        ' stock levels wait as new alerts.
        Assert.Equal("anita@demo-customer.example:Dear Anita Sharma, thank you for shopping with us. Your bill amount is 190." & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                     ":RPOS7,ravi@demo-customer.example:Dear Ravi Kumar, thank you for shopping with us. Your bill amount is 75." & vbCrLf & vbCrLf & vbCrLf & vbCrLf & ":RPOS7",
                     Rows("select TMCS_TOEMAILID, TMCS_CONTENT, TMCS_DATABASENAME from TA_MAIL_CONTENT_STS order by TMCS_HIS_ID"))
        Assert.Equal("<ALERTS><STOCK><ZEROSTOCK>101</ZEROSTOCK></STOCK></ALERTS>,<ALERTS><STOCK><MINSTOCK>102</MINSTOCK></STOCK></ALERTS>,<ALERTS><STOCK><MAXSTOCK>103</MAXSTOCK></STOCK></ALERTS>",
                     Rows("select APN_MESSAGE from ALERT_PRODUCT_NOTIFY where APN_STATUS='P' order by AID"))
    End Sub

    <Fact>
    Public Sub GstInformationGoesOutAndComesIn()
        ' The GSTINs are blanked so the customer and supplier assertions can pass only if the
        ' receive alert writes them.
        StartService(sql:="update MED_CUSTOMER_MAST set MCM_GSTIN=NULL; update MED_SUPPLIER_MAST set MSUP_GSTIN=NULL; insert into ALERT_PRODUCT_NOTIFY (APN_MESSAGE,APN_STATUS) values " &
                   "('<ALERTS><SENDMYGST><COMPANYCODE>1</COMPANYCODE><GSTNO>33AAACD1234F1Z5</GSTNO><STATECODE>33</STATECODE></SENDMYGST></ALERTS>','P'), ('<ALERTS><RECEIVECUSTOMERGST/></ALERTS>','P')")
        Dim n As Integer = Records("gst").Length
        ' One notify pass handles both alerts, the upload of this outlet's GST details and the
        ' download of the parties' GSTINs, and closes both with C.
        Notify()
        Assert.Equal("C,C", Rows("select APN_STATUS from ALERT_PRODUCT_NOTIFY order by AID"))
        ' The GSTIN sent is the one in the alert, repeated as tin. The company name and address
        ' are not in the alert.
        Assert.Equal({"send", "success", "<gstinfo><ccode>1</ccode><companyName>Sunrise Pharmacy Pvt Ltd</companyName><companyAddress>No. 12 Market Road Anna Nagar Chennai</companyAddress>" &
                      "<tin>33AAACD1234F1Z5</tin><gstin>33AAACD1234F1Z5</gstin><gststatecode>33</gststatecode></gstinfo>"}, Since("gst", n)(0))
        ' The not-null filter shows that no customer other than 1 received a GSTIN.
        Assert.Equal("1:33ABCDE1234F1Z5:33", Rows("select MCM_CUST_CODE, MCM_GSTIN, MCM_STATE_CODE from MED_CUSTOMER_MAST where MCM_GSTIN is not null"))
        ' With no filter, this holds only while supplier 1 is the table's only row.
        Assert.Equal("1:29SUPPL1234F1Z5:29", Rows("select MSUP_SUPP_CODE, MSUP_GSTIN, MSUP_STATE_CODE from MED_SUPPLIER_MAST"))
    End Sub

    <Fact>
    Public Sub ScheduledSmsAreSentAndLogged()
        ' The two receipts dated today add up to 100 + 23.456 = 123.456, which the 30 alert
        ' reports as 123.46. P1 owes 150 and its SMS keeps the name escaped as &amp;. Only P1's
        ' 5004 SMS is expected; P2 has phone 0.
        IO.File.WriteAllText(Work & "/ledger.xml", "<ledger><entry date=""today"" kind=""R"" amount=""100""/><entry date=""today"" kind=""R"" amount=""23.456""/>" &
                             "<party code=""P1"" name=""Ann &amp; Co"" phone=""98765"" overdue=""150""/><party code=""P2"" name=""Ben"" phone=""0"" overdue=""75""/></ledger>")
        ' The variable is set on this test process and stays set for any later test in the same
        ' run.
        Environment.SetEnvironmentVariable("ACCOUNTS_LEDGER", Work & "/ledger.xml")
        ' 14:04 becomes 14.04, the dotted form that Trg writes.
        Dim at As String = MinuteAgo().Replace(":", ".")
        ' 61: a day's sales less a target of 500, below zero on the demo day.
        StartService(Trg(30, "DAILY", "1", at) & Trg(5004, "DAILY", "1", at) & Trg(60, "DAILY", "1", at) & Trg(61, "DAILY", "1", at) & Trg(62, "DAILY", "1", at) & Trg(101, "DAILY", "101:102", at),
                     "delete from ALERT_QRY_EXEC where AQE_ACD_ID=61; insert into ALERT_QRY_EXEC select 61, AQE_PRODUCT_ID, AQE_COLUMN_NAME + '-500', AQE_COLUMN_CAPTION, AQE_FROM_TAB, AQE_WHERE_COND, AQE_AUD_DB from ALERT_QRY_EXEC where AQE_ACD_ID=60")
        Dim n As Integer = Records("sms").Length
        ' Every trigger carries a time already passed today, so one call of SchedulerTrigger
        ' handles all six, in trigger order.
        Ui.Run(Sub() CommonVariable.clsprs.SchedulerTrigger())
        Dim sent As String() = Since("sms", n).Select(Function(r) r(1) & " " & r(2)).ToArray()
        Assert.Equal({"success <sms><type>30</type><attributeValue><entry><key>AMOUNT</key><value>123.46</value></entry></attributeValue></sms>",
                      "success <sms><type>5004</type><attributeValue><entry><key>CONTACT_NAME</key><value>Ann &amp; Co</value></entry><entry><key>AMOUNT</key><value>150</value></entry>" &
                      "<entry><key>CONTACT_TEL</key><value>98765</value></entry></attributeValue></sms>",
                      "success <sms><type>60</type><attributeValue><entry><key>AMOUNT</key><value>265</value></entry></attributeValue></sms>",
                      "success <sms><type>61</type><attributeValue><entry><key>AMOUNT</key><value>-235</value></entry></attributeValue></sms>",
                      "success <sms><type>62</type><attributeValue><entry><key>VALUES</key><value>Card : 40.00 :: Cash : 225.00 :: Credit Note : 0 :: </value></entry></attributeValue></sms>",
                      "success <sms><type>101</type><attributeValue><entry><key>VALUE</key><value> 101~30.00~3.00 ::  102~160.00~2.00 </value></entry></attributeValue></sms>"}, sent)
        ' The accounts and query jobs close their log rows; the summaries keep theirs at P.
        Assert.Equal("30:C,5004:C,60:C,61:C,62:P,101:P", Rows("select AS_ACD_ID, ASL_STATUS from TA_SCHEDULER_LOG inner join TA_SCHEDULER on AS_ID=ASL_AS_ID order by ASL_ID"))
    End Sub

    <Fact>
    Public Sub ReportMailIsQueuedForTheEmployee()
        ' The template's two placeholders are expected to be replaced by employee 2's name and the
        ' upper-cased report name. The schedule is daily, with an empty date and a time a minute
        ' ago.
        StartService(sql:="update TA_ACTIVE_STS set TAS_EMAIL_STS=1, TAS_REP_MAIL_CONTENT='Dear <<EMPLOYEE>>, the <<REPORT>> report is attached.'; " &
                   "insert into TA_REP_SCHEDULER (TRS_REPID,TRS_EMPID,TRS_TYPE,TRS_DATE,TRS_TIME,TRS_STATUS,TRS_REPORTNAME,TRS_COMPID) values (1001,2,'DAILY','','" & MinuteAgo() & "',1,'Sales Report',1); " &
                   "insert into TA_REP_SCH_TIME select TRS_ID,TRS_TIME from TA_REP_SCHEDULER")
        Ui.Run(Sub() CommonVariable.clsprs.ScheduledReport())
        ' StartService cleared the log, so the single row read here belongs to this run. It stays
        ' at P after the mail is queued.
        Assert.Equal("P", Value("select TRS_STATUS from TA_REP_SCHEDULER_LOG"))
        ' The subject is the database name, a dash and the upper-cased report name. The attach
        ' flag is 1 and the report id is 1001.
        Assert.Equal("RPOS7 - SALES REPORT:Dear Manager, the SALES REPORT report is attached.:manager@sunrise-pharmacy.example:1:1001:RPOS7",
                     Rows("select TMCS_SUBJECT, TMCS_CONTENT, TMCS_TOEMAILID, TMCS_IS_ATTACH, TMCS_REPORTID, TMCS_DATABASENAME from TA_MAIL_CONTENT_STS"))
        Assert.Equal("TACC Report Scheduler", Value("select TMSH_SOURCE from TA_MAIL_SENT_HISTORY"))
    End Sub

    <Fact>
    Public Sub RemindersGoOutOnceADay()
        StartService()
        Dim n As Integer = Records("sms").Length
        Ui.Run(Sub() CommonVariable.clsprs.DailyAlertRemainder())
        ' The appointment is an hour ahead, to the minute (the next one counts if the minute turns).
        Exec("delete from TBL_APP_TICKET_DTL; insert into TBL_APP_TICKET_DTL values (1,1,101,DATEADD(minute,60,CONVERT(varchar(16),GETDATE(),120)),30,250), " &
             "(2,1,101,DATEADD(minute,61,CONVERT(varchar(16),GETDATE(),120)),30,250)")
        ' Together with the earlier DailyAlertRemainder call, these produce the two SMS records
        ' read through Since from n.
        Ui.Run(Sub()
                   CommonVariable.clsprs.hardcoded_schdules()
                   CommonVariable.clsprs.CustomerRemainder()
               End Sub)
        Dim sent As String()() = Since("sms", n)
        Assert.Equal("51:success,70:success", String.Join(",", sent.Select(Function(r) r(0) & ":" & r(1))))
        Assert.Equal("<sms><type>51</type><attributeValue><entry><key>CONTACT_NAME</key><value>ANITA SHARMA</value><key>CONTACT_TEL</key><value>9876500001</value>" &
                     "<key>ITEM_NAME</key><value>VITAMIN C TABLETS</value><key>DATE</key><value>" & Format(Today.AddMonths(1), "yyyy-MM-dd") & "</value></entry></attributeValue></sms>", sent(0)(2))
        ' The duration 30 and amount 250 come from the inserted rows, with the amount formatted to
        ' two decimals.
        Assert.Contains("<key>DURATION</key><value>30</value><key>AMOUNT</key><value>250.00</value><key>DATE</key><value>" & Format(Today, "yyyy-MM-dd") & "</value></entry>", sent(1)(2))
        ' The birthday and wedding-day alerts are only queued as pending here, not sent.
        Assert.Equal("<ALERTS><OTHERS><BDAY>1</BDAY></OTHERS></ALERTS>:P,<ALERTS><OTHERS><WDAY>2</WDAY></OTHERS></ALERTS>:P", Rows("select APN_MESSAGE, APN_STATUS from ALERT_PRODUCT_NOTIFY order by AID"))
        ' Three scheduler log rows, in ASL_ID order, each closed with C.
        Assert.Equal("82:C,83:C,78:C", Rows("select ASL_AS_ID, ASL_STATUS from TA_SCHEDULER_LOG order by ASL_ID"))
    End Sub

    <Fact>
    Public Sub SettingsAreDownloadedWhenChangedAndFromTheMenu()
        StartService(Trg(30, "DAILY", "1"))
        Assert.Equal("1:BILLSAVE:A,2:ZEROSTOCK:A,3:MINSTOCK:A,4:MAXSTOCK:I,6:BDAY:A,7:WDAY:A,51:AMCREM:A,70:CUSTAPPREM:A",
                     Rows("select TAS_ID, TAS_NAME, TAS_STATUS from TA_SETTINGSLIST"))
        ' The trigger's 00.00 is stored as 00:00 and enabled.
        Assert.Equal("30:DAILY:1:00:00:1", Rows("select AS_ACD_ID, AS_TYPE, AS_PERFORM, AS_TIME, AS_ENABLED from TA_SCHEDULER"))
        ' Nothing changed on the server: the timer's check downloads nothing.
        Exec("delete from TA_SETTINGSLIST")
        Ui.Run(Sub() CommonVariable.clsprs.CheckNewupadte())
        ' An empty table shows that no download ran, since any download refills all eight rows.
        Assert.Equal(0, CInt(Value("select count(*) from TA_SETTINGSLIST")))
        ' The server's trigger now runs at 07.30.
        Serve(Trg(30, "DAILY", "1", "07.30"))
        Ui.Run(Sub() CommonVariable.clsprs.CheckNewupadte())
        ' The check keeps the old 00:00 row but disables it, and adds an enabled 07:30 row after
        ' it.
        Assert.Equal("00:00:0,07:30:1", Rows("select AS_TIME, AS_ENABLED from TA_SCHEDULER order by AS_ID"))
        Assert.Equal(8, CInt(Value("select count(*) from TA_SETTINGSLIST")))
        Exec("delete from TA_SETTINGSLIST")
        ' Nothing changed on the server since the last check, yet the menu still refills the eight
        ' settings.
        Ui.Run(Sub() CommonVariable.runfrm.mnuDownload.PerformClick())
        Assert.Equal(8, CInt(Value("select count(*) from TA_SETTINGSLIST")))
        ' The configuration's date is stored wherever the list holds it.
        Ui.Run(Sub() CommonVariable.clsprs.StoreSettings("<configlist><configDateTime>2026-12-15 09:30:00</configDateTime>" &
                                                         "<config><id>1</id><name>BILLSAVE</name><status>A</status></config></configlist>"))
        Assert.Equal("2026-12-15 09:30:00", Value("select TAS_CONFIG_DATE from TA_SETTINGSLIST"))
    End Sub

    <Fact>
    Public Sub MastersGoUpInBatchesFullThenPeriodic()
        ' The 650 new codes run from 10000 to 10649. 10649 is the highest customer code that
        ' TA_MASTERS_LIST then records.
        StartService(sql:="delete from MED_CUSTOMER_MAST where MCM_CUST_CODE >= 10000; " & Customers(10000, 650))
        ' This counts old and new customers together; the third batch holds whatever remains after
        ' 301 and 300.
        Dim total As Integer = CInt(Value("select count(*) from MED_CUSTOMER_MAST"))
        Dim n As Integer = Records("masters").Length
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadFull.PerformClick())
        Assert.Equal({301, 300, total - 601}, Batches("customer", n))
        Assert.Equal({3}, Batches("item", n))
        Dim full As Long() = Stamps()
        ' After a full upload, the last and new timestamps are equal.
        Assert.Equal(full(1), full(0))
        Assert.Equal("1:10649,2:103", Rows("select TML_ID, TML_MAX_SLNO from TA_MASTERS_LIST order by TML_ID"))
        ' Periodic: only what was added since, and the timestamp moves on.
        Exec(Customers(20000, 2))
        n = Records("masters").Length
        Ui.Run(Sub() CommonVariable.runfrm.mnuUploadPeriodic.PerformClick())
        Assert.Equal({2}, Batches("customer", n))
        ' The item upload still goes out and succeeds, with no item rows in it.
        Assert.Equal({0}, Batches("item", n))
        Dim periodic As Long() = Stamps()
        ' The last timestamp moves past the one the full upload set, and again ends equal to the
        ' new one.
        Assert.True(periodic(0) > full(0))
        Assert.Equal(periodic(1), periodic(0))
        Assert.Equal("1:20001,2:103", Rows("select TML_ID, TML_MAX_SLNO from TA_MASTERS_LIST order by TML_ID"))
    End Sub
End Class
