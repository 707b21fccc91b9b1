' Sends scheduled customer and sales notifications for clsProcess, with PRODUCTCODE choosing which
' queries run and rows in TA_scheduler_lOG stopping some sends from repeating. CustomerRemainder
' queues alert rows in alert_product_notify, while TenderwiseSummary, ProductWiseSales and AppRem
' build an <sms> XML document and POST it through WRequest to the smsrequest REST path under
' TAserverPath. Those three senders share one pattern: build key/value pairs, send only when
' CustId, PassCode and OrdNo are all set, then load the reply into cmn_xd and branch on its status
' value. get_SMSTYPEID and BuildItemCodeList double single quotes in values before these are
' placed in SQL text.
Option Strict Off
Option Explicit On
Imports System.Web

Partial Friend Class clsProcess


    ''' <summary>
    ''' Turns a colon-separated list into the body of a SQL IN clause: plain integers or decimals,
    ''' optionally negative, go in bare, and every other part is quoted with its quotes doubled. For
    ''' example "12: 3.5 :O'Brien: 'AB'" becomes 12,3.5,'O''Brien','AB'. Nothing gives an empty
    ''' string, while an empty string gives '' because its single empty part is quoted.
    ''' </summary>
    Private Function BuildItemCodeList(ByVal item As String) As String
        If item Is Nothing Then Return ""
        Dim codes As New System.Collections.Generic.List(Of String)
        For Each part As String In item.Split(":"c)
            Dim code As String = part.Trim()
            ' The pattern needs digits before any dot, so "1." or ".5" count as text and are
            ' quoted.
            If System.Text.RegularExpressions.Regex.IsMatch(code, "^-?[0-9]+(\.[0-9]+)?$") Then
                codes.Add(code)
            Else
                ' A part already wrapped in single quotes is unwrapped first so it is not quoted
                ' twice; a lone "'" has length 1, so it is kept and ends up as ''''.
                If code.Length >= 2 AndAlso code.StartsWith("'") AndAlso code.EndsWith("'") Then
                    code = code.Substring(1, code.Length - 2)
                End If
                codes.Add("'" & Replace(code, "'", "''") & "'")
            End If
        Next
        Return String.Join(",", codes.ToArray())
    End Function

    ''' <summary>
    ''' Looks up the TAS_ID of an active TA_SETTINGSLIST entry by name, with quotes in the name
    ''' doubled. Callers treat 0 as the setting being off, and AppRem also sends the value as the
    ''' &lt;type&gt; of its SMS.
    ''' </summary>
    Private Function get_SMSTYPEID(ByVal Stype As String) As Integer
        Return SQLCONN.GetValueFromTbl("select TAS_ID from TA_SETTINGSLIST where TAS_NAME='" & Replace(Stype, "'", "''") & "' and TAS_STATUS='A'", True, Nothing, 30)
    End Function
    ''' <summary>
    ''' Queues BDAY and WDAY alerts for customers whose mcm_bdate or mcm_mar_date falls on today's
    ''' month and day. Each half runs only when its setting is active and no TA_scheduler_lOG row
    ''' with its id, 82 or 83, is dated today.
    ''' </summary>
    Public Sub CustomerRemainder()
        Dim strquery As String = ""

        Dim dtcustrem As DataTable
        Dim strMessage As String

        Dim i, j As Integer
        Try
            If get_SMSTYPEID("BDAY") <> 0 Then

                ' A log row with id 82 dated today means the BDAY alerts already went out today.
                strquery = "select ASL_AS_ID,ASL_DATE from TA_scheduler_lOG where  ASL_AS_ID=82 and month(ASL_DATE) = month(getdate()) and day(ASL_DATE) = day(getdate()) and year(ASL_DATE) = year(getdate()) and year(ASL_DATE)<>'1900'"
                dtcustrem = SQLCONN.GetDataTable(strquery, Nothing)
                ' The log row is written only inside the per-customer loop, so a day with no
                ' matching customers leaves no row and the lookup runs again on the next call.
                If dtcustrem.Rows.Count = 0 Then
                    If (PRODUCTCODE = 5 Or PRODUCTCODE = 3) Then
                        ' Only month and day are compared, so a customer born in any year matches;
                        ' dates with year 1900 are left out.
                        strquery = "select mcm_cust_code as CUST_CODE from med_customer_mast where month(mcm_bdate)= month(getdate()) and day(mcm_bdate)=day(getdate()) and year(mcm_bdate)<>'1900'"
                    ElseIf PRODUCTCODE = 1 Then
                    End If
                    dtcustrem = SQLCONN.GetDataTable(strquery, Nothing)
                    For i = 0 To dtcustrem.Rows.Count - 1
                        ' Rows whose first cell compares equal to 0 are skipped; with Option
                        ' Strict Off the comparison is late-bound on the cell value.
                        If (dtcustrem.Rows(i).Item(0) <> 0) Then
                            strMessage = "<ALERTS><OTHERS><BDAY>" & dtcustrem.Rows(i).Item(0) & "</BDAY></OTHERS></ALERTS>"
                            ' Queued with status 'P' and the server's current time; the code goes
                            ' into the XML and the SQL literal as it is.
                            SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status) values('" & strMessage & "',getdate(),'P')", True, Nothing, 30000)
                            ' One log row is written per alert, each with id 82 and status 'C';
                            ' any one of them stops a second run on the same day.
                            SQLCONN.ExecuteQry("insert into TA_scheduler_lOG(ASL_AS_ID,ASL_DATE,ASL_TIME,ASL_STATUS,ASL_DETAIL) values(82,getdate(),'" & Format(Now, "HH:mm") & "','C','')", True, Nothing, 30000)
                        End If
                    Next
                End If
                dtcustrem = Nothing
            End If

            If get_SMSTYPEID("WDAY") <> 0 Then

                ' Same once-per-day guard as the BDAY block, using log id 83.
                strquery = "select ASL_AS_ID,ASL_DATE from TA_scheduler_lOG where  ASL_AS_ID=83 and month(ASL_DATE) = month(getdate()) and day(ASL_DATE) = day(getdate()) and year(ASL_DATE) = year(getdate()) and year(ASL_DATE)<>'1900'"
                dtcustrem = SQLCONN.GetDataTable(strquery, Nothing)
                If dtcustrem.Rows.Count = 0 Then
                    If (PRODUCTCODE = 5 Or PRODUCTCODE = 3) Then
                        strquery = "select mcm_cust_code from med_customer_mast where month(mcm_mar_date)= month(getdate()) and day(mcm_mar_date)=day(getdate()) and year(mcm_mar_date)<>'1900'"
                    ElseIf PRODUCTCODE = 1 Then
                    End If
                    dtcustrem = Nothing
                    dtcustrem = SQLCONN.GetDataTable(strquery, Nothing)
                    For j = 0 To dtcustrem.Rows.Count - 1
                        ' As in the BDAY loop, a code equal to 0 is skipped and each alert writes
                        ' its own log row.
                        If (dtcustrem.Rows(j).Item(0) <> 0) Then
                            strMessage = "<ALERTS><OTHERS><WDAY>" & dtcustrem.Rows(j).Item(0) & "</WDAY></OTHERS></ALERTS>"
                            SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status) values('" & strMessage & "',getdate(),'P')", True, Nothing, 30000)
                            SQLCONN.ExecuteQry("insert into TA_scheduler_lOG(ASL_AS_ID,ASL_DATE,ASL_TIME,ASL_STATUS,ASL_DETAIL) values(83,getdate(),'" & Format(Now, "HH:mm") & "','C','')", True, Nothing, 30000)
                        End If
                    Next
                End If
                dtcustrem = Nothing
            End If

        Catch ex As Exception
            ' Both blocks share one Try, so an exception in the BDAY block also skips the WDAY
            ' block.
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "CustomerReminder", False, "")
        Finally
            dtcustrem = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Builds a one-line summary of today's sales totals and sends it as SMS type 62. For
    ''' PRODUCTCODE 5 the totals come per tender column from Tendrwise_alert; for PRODUCTCODE 1 they
    ''' come as Credit, Cash and Discount rows from Outstand.
    ''' </summary>
    Public Function TenderwiseSummary()
        Dim strquery As String = ""
        Dim strpos As String
        Dim tenderTotal As String
        Dim tenderName As String
        Dim dttenderall As New DataTable
        Dim Dttendnewall As DataTable
        Dim strmsg As String = ""
        Dim urlpath As String
        Dim smstypeid As String
        Try
            Dim i, j, index As Integer
            strpos = ""
            strmsg = ""
            urlpath = ""
            If PRODUCTCODE = 5 Then
                ' The whole SELECT goes to crosstab_view as one quoted argument, so its own 'SA'
                ' literal is written with doubled quotes; Tendrwise_alert, the last argument, is
                ' the table read next.
                SQLCONN.ExecuteQry("EXECUTE crosstab_view '" & "select mbh_bill_date as Date,sum(mtd_total) as Total FROM Med_Tender_Dtl INNER JOIN Med_Tender ON TID_PK=MTD_TENDERTYPE inner join MED_TENDER_HDR ON MTH_TENDERTYPE=TENDERTYPE Inner join med_bill_hdr on mtd_billno=mbh_bill_no where HIDE_TENDER <>1 and mtd_tran_type=''SA'' group by mbh_bill_date" & "','" & "SUM(MTD_total)" & "','" & "description" & "','" & "Med_Tender" & "','" & "Tendrwise_alert" & "'", True, Nothing, 30000)
                ' Style 112 gives yyyyMMdd text, so only rows dated today are kept, whatever their
                ' time of day.
                strquery = "select * from Tendrwise_alert where convert(varchar(8),date,112)=convert(varchar(8),getdate(),112)"
                dttenderall = SQLCONN.GetDataTable(strquery, Nothing)
                For i = 0 To dttenderall.Rows.Count - 1
                    ' Column 0 is skipped; each other column name is taken as a tender and its
                    ' cell as the total, with DBNull shown as 0. Tenders CASH 100 and CARD 50 give
                    ' "CASH : 100 :: CARD : 50 :: ".
                    For index = 1 To dttenderall.Rows(i).Table.Columns.Count - 1
                        tenderName = dttenderall.Rows(i).Table.Columns(index).ColumnName
                        tenderTotal = IIf(IsDBNull(dttenderall.Rows(i).Item(tenderName)), "0", dttenderall.Rows(i).Item(tenderName))
                        strpos = strpos & tenderName & " : " & tenderTotal & " :" & ": "
                    Next
                Next
            ElseIf PRODUCTCODE = 1 Then
                ' The strcndb prefix is replaced with fetchDBName, so the query reads that
                ' database. In a UNION ALL the column names come from the first SELECT, so all
                ' three rows expose SalesValue and SalesType.
                strquery = Replace("Select sum(O.Amt) SalesValue,'Credit' as  SalesType from strcndb..Outstand as O where O.Itype='S' and isnull(o.bill_type,0)=0 and convert(varchar(8),o.idate,112)=convert(varchar(8),getdate(),112) " & _
                            " union  all select sum(O.Amt) as SalesValue,'Cash' as CreditSales from strcndb..Outstand as O where O.Itype='S' and isnull(o.bill_type,0)=1 and convert(varchar(8),o.idate,112)=convert(varchar(8),getdate(),112) union all select " & _
                             "sum(O.Amt) as SalesValue, 'Discount' as  DiscountSales from strcndb..Outstand as O where O.Itype='S' and isnull(o.bill_type,0)=2 and convert(varchar(8),o.idate,112)=convert(varchar(8),getdate(),112)", "strcndb", fetchDBName)
                dttenderall = SQLCONN.GetDataTable(strquery, Nothing)
                For j = 0 To dttenderall.Rows.Count - 1
                    ' Gives text such as "Credit:500 :: Cash:200 :: ", one entry each for
                    ' bill_type 0, 1 and 2.
                    strpos = strpos & dttenderall.Rows(j).Item("SalesType") & ":" & dttenderall.Rows(j).Item("SalesValue") & " :: "
                Next
                dttenderall = Nothing
            End If

            ' Every path that reaches here returns an empty string; the summary is sent, not
            ' returned.
            TenderwiseSummary = ""
            ' No totals for today means nothing is sent.
            If strpos = "" Then
                Exit Function
            End If

            strmsg = ""
            strmsg = strmsg & "<key>VALUES</key><value>" & strpos & "</value>"
            ' The whole summary goes in one VALUES entry of an <sms> document whose type is fixed
            ' at 62.
            Dim xmldoc As String = "<sms>" & "<type>" & "62" & "</type>" & "<attributeValue><entry>" & strmsg & "</entry></attributeValue></sms>"
            urlpath = TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" + CType(CustId, String) + "&passcode=" + PassCode + "&orderno=" + OrdNo

            ' The POST is skipped, with nothing logged, when CustId is 0 or PassCode or OrdNo is
            ' empty.
            If Not ((CustId = 0) Or (PassCode = "") Or (OrdNo = "")) Then
                Dim statuss As String
                statuss = WRequest(urlpath, "POST", xmldoc, "*/*")
                ' A reply starting with "error" marks the server inactive and returns at once,
                ' before any XML is loaded.
                If statuss.ToString.StartsWith("error") Then
                    IsserverActive = False
                    Call ErrorHandler.WriteErrorLog(statuss.ToString.ToLower, True, "clsProcess", "TenderWiseSummary", False, "")
                    Exit Function
                Else
                    ' A "not active" reply is loaded for its message and logged, after which End
                    ' stops the whole application, not just this call.
                    If statuss.ToString.Contains("not active") Then
                        IsserverActive = False
                        Call cmn_xd.LoadXml(statuss)
                        Dim msg As String = clsprs.getXMLValue("message")
                        Call ErrorHandler.WriteErrorLog(msg, True, "clsProcess", "TenderWiseSummary", False, "")
                        End
                    Else
                        IsserverActive = True
                    End If
                End If
                ' Success and failed need no action here; any other status is logged with the
                ' reply's message.
                Call cmn_xd.LoadXml(statuss)
                If (getXMLValue("status") = "success") Then
                ElseIf (getXMLValue("status") = "failed") Then
                Else
                    Call ErrorHandler.WriteErrorLog(CType(getXMLValue("message"), String), True, "clsProcess", "TenderWiseSummary", False, "")
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the caller gets whatever return value was
            ' set before the failure.
            Call ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "TenderWiseSummary", False, "")
        Finally
            dttenderall = Nothing
            Dttendnewall = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends per-item sales value and quantity from st_date through today as SMS type 101, for the
    ''' colon-separated codes in item. The query text is built only for PRODUCTCODE 5.
    ''' </summary>
    Public Function ProductWiseSales(ByVal st_date As Date, ByVal item As String)
        Dim strquery As String = ""
        Dim prodcodes As String
        Dim Dtall As DataTable
        Dim strpos As String
        Dim msg As String
        Dim fdate As String
        Dim urlpath As String
        Dim xmldoc As String
        Dim strmsg As String = ""
        Dim tdate As String
        Dim i As Integer
        Try
            strpos = ""
            prodcodes = ""
            fdate = ""
            ' The range ends at today's date with no time part, and BETWEEN includes both ends.
            tdate = Date.Now.Date.ToString("yyyy-MM-dd")
            If PRODUCTCODE = 5 Then
                strpos = " select mih_item_code as code, "
                ' Both sums divide quantity by mbd_item_unit, and each result is rounded to two
                ' decimals, with an empty sum turned into 0.
                strpos += " convert(decimal(10,2),isnull(sum(mbd_item_rate*mbd_item_qty/mbd_item_unit),0)) as prodvalue,"
                strpos += " convert(decimal(10, 2), IsNull(Sum(mbd_item_qty / mbd_item_unit), 0)) As prodqty"
                strpos += " From med_item_hdr, med_bill_dtl, med_bill_hdr "
                strpos += " Where mih_item_code = mbd_item_code And mbd_bill_no = mbh_bill_no "
                strpos += " and mbh_bill_status <> 'C' and mbh_bill_date "
                strpos += " between '" & st_date.ToString("yyyy-MM-dd") & "' and  '" & tdate & "'"
                ' BuildItemCodeList quotes and escapes the codes; an item of Nothing leaves the IN
                ' list empty.
                strpos += " and mih_item_code in( " & BuildItemCodeList(item) & ")"
                strpos += " group by  mih_item_code"

            End If
            Dtall = SQLCONN.GetDataTable(strpos, Nothing)
            For i = 0 To Dtall.Rows.Count - 1
                ' Each row adds " code~value~qty :: ", so a row 10, 25.00, 2.00 gives "
                ' 10~25.00~2.00 :: ".
                prodcodes = prodcodes & " " & Dtall.Rows(i).Item("code") & "~" & Dtall.Rows(i).Item("prodvalue") & "~" & Dtall.Rows(i).Item("prodqty") & " :: "
            Next
            If Trim(prodcodes) = "" Then
                Exit Function
            End If
            ' Cuts the last three characters, ":: ", so the example ends as " 10~25.00~2.00 " with
            ' its trailing space.
            prodcodes = Mid(prodcodes, 1, Len(prodcodes) - 3)
            msg = ""
            msg = msg & "<key>VALUE</key><value>" & prodcodes & "</value>"
            xmldoc = "<sms>" & "<type>" & "101" & "</type>" & "<attributeValue><entry>" & msg & "</entry></attributeValue></sms>"
            urlpath = TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CType(CustId, String) & "&passcode=" + PassCode + "&orderno=" + OrdNo
            ' Here the reply is not checked for "error" or "not active" and IsserverActive is not
            ' touched; it goes straight to the status check.
            If Not ((CustId = 0) Or (PassCode = "") Or (OrdNo = "")) Then
                Dim statuss As String
                statuss = WRequest(urlpath, "POST", xmldoc, "*/*")
                Call cmn_xd.LoadXml(statuss)
                If (getXMLValue("status") = "success") Then
                ElseIf (getXMLValue("status") = "failed") Then
                Else
                    Call ErrorHandler.WriteErrorLog(CType(getXMLValue("message"), String), True, "clsProcess", "ProductWiseSales", False, "")
                End If

            End If

        Catch ex As Exception
            Call ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "ProductWiseSales", False, "")
        Finally
            Dtall = Nothing
        End Try



    End Function
    ''' <summary>
    ''' Sends appointment reminders for appointments beginning in exactly one hour or thirty
    ''' minutes, at most once per clock minute. Nothing happens for PRODUCTCODE 1 or when CUSTAPPREM
    ''' has no active setting.
    ''' </summary>
    Public Sub AppRem()
        Dim strquery As String = ""
        Dim dtAppRem As DataTable
        Dim strPaused As String
        Dim GetTime As Date
        Dim GetValue As Object
        Dim GetDate As Date
        Dim GetCustomerName As String
        Dim GetDuration As String
        Dim GetMobileNo As String
        Dim GetRmks As String

        Dim strtoemail As String
        Dim Erowcnt As Long
        Dim GetAppId As Long
        Dim xmldoc As String
        Dim tempcount As Integer
        Dim chkAppId As Long
        Dim dtAppId As DataTable
        Dim strAppPk As String
        Dim strmessage As String
        Dim i As Integer
        Dim strChk As String
        Dim strGtTime As String
        Dim Escl_ID As Long
        Dim sCustCode, sCustName, sCustmobile, sCustbal As Object
        Dim dCustcontact As String
        dCustcontact = ""
        Dim earn_finyr As String
        Dim openbal As Object
        Dim closebal As Object
        Dim EMPCODE As String = ""
        Dim SMSemailstarttime As String
        GetMobileNo = ""
        GetRmks = ""
        strGtTime = ""
        tempcount = 0

        strtoemail = ""
        If PRODUCTCODE = 1 Then
        Else
            Try
                Dim strpos As String
                Dim msg As String
                Dim urlpath As String

                ' The current minute as HH:mm is the key of the once-per-minute guard below.
                strChk = Format(Now, "HH:mm")
                If Not get_SMSTYPEID("CUSTAPPREM") <> 0 Then
                    Exit Sub
                End If
                ' A log row with id 78 for today and this minute means an earlier call in the same
                ' minute already ran, so nothing is sent again.
                If SQLCONN.GetValueFromTbl("select Count(*) from ta_scheduler_log WHERE ASL_DATE= '" & Format(Now.Date, "yyyy-MM-dd") & "' AND ASL_TIME='" & strChk & "' and ASL_AS_ID='78'", True, Nothing, 30) = 0 Then
                    SQLCONN.ExecuteQry("INSERT INTO TA_scheduler_lOG(ASL_AS_ID,ASL_TIME,ASL_DATE,ASL_STATUS,ASL_DETAIL) VALUES(78,'" & strChk & "', '" & Format(Now.Date, "yyyy-MM-dd") & "' ,'P','' )", True, Nothing, 30000)
                    ' Takes the highest ASL_ID in the log as the id of the row just written; that
                    ' row later gets status 'C' or a failure detail.
                    Escl_ID = SQLCONN.GetValueFromTbl("select max(ASL_ID) from TA_scheduler_lOG", True, Nothing, 30)
                    ' Style 113 text cut to 17 characters ends at the minute, so times are
                    ' compared to the minute. An appointment beginning at 10:30 is picked when the
                    ' current minute is 09:30 or 10:00, and SMSEmailTime shows which of the two
                    ' matched.
                    strAppPk = "select a.tath_ticket_pk,a.tath_customer_code,a.tath_customer_name,a.tath_customer_phone,b.tatd_id,b.tatd_app_begintime,b.tatd_app_duration,b.tatd_amount," & _
                                "case when (convert(varchar(17),DATEADD(hour, -1, b.tatd_app_begintime),113)=convert(varchar(17),getdate(),113)) then convert(varchar(17),DATEADD(hour, -1, b.tatd_app_begintime),113) else " & _
                                "case when (convert(varchar(17),DATEADD(minute, -30, b.tatd_app_begintime),113)=convert(varchar(17),getdate(),113)) then convert(varchar(17),DATEADD(minute, -30, b.tatd_app_begintime),113) " & _
                                "else null end end as SMSEmailTime,c.mih_item_name " & _
                                "from tbl_app_ticket_hdr as a inner join tbl_app_ticket_dtl b on b.tatd_ticketfk=a.tath_ticket_pk inner join med_item_hdr c on c.mih_item_code=b.tatd_item_code  " & _
                                " where (convert(varchar(17),DATEADD(hour, -1, b.tatd_app_begintime),113)=convert(varchar(17),getdate(),113)) or " & _
                                "(convert(varchar(17),DATEADD(minute, -30, b.tatd_app_begintime),113)=convert(varchar(17),getdate(),113))"
                    dtAppId = SQLCONN.GetDataTable(strAppPk, Nothing)
                    For index As Integer = 0 To dtAppId.Rows.Count - 1
                        Dim ticketKey As String
                        GetCustomerName = Trim(dtAppId.Rows(index).Item("tath_customer_name") & "")
                        ' The ticket key, not a customer code, is sent as CONTACT_NAME.
                        ticketKey = Val(dtAppId.Rows(index).Item("tath_ticket_pk") & "")
                        ' Val reads leading digits and gives 0 when there are none, so an empty
                        ' ticket key or tatd_id becomes 0 and the key is sent as text such as "0".
                        GetAppId = Val(dtAppId.Rows(index).Item("tatd_id") & "")
                        GetDuration = Trim(dtAppId.Rows(index).Item("tatd_app_duration") & "")
                        ' Date and time are read back into Date variables from formatted text;
                        ' only the day of GetDate and the HH:mm of GetTime reach the message.
                        GetDate = Format(dtAppId.Rows(index).Item("tatd_app_begintime"), "dd-MMM-yyyy")
                        GetValue = dtAppId.Rows(index).Item("tatd_amount")
                        GetMobileNo = Trim(dtAppId.Rows(index).Item("tath_customer_phone") & "")
                        SMSemailstarttime = Trim(dtAppId.Rows(index).Item("SMSEmailTime") & "")
                        chkAppId = 0
                        GetTime = Format(dtAppId.Rows(index).Item("tatd_app_begintime"), "HH:mm")
                        Dim Dtsinglerow As DataTable

                        Dtsinglerow = Nothing
                        If chkAppId = 0 Then
                            dCustcontact = ""
                            ' Six key/value pairs make up the entry, with the date sent as
                            ' yyyy-MM-dd and the start time as HH:mm.
                            dCustcontact = dCustcontact & "<key>CONTACT_NAME</key><value>" & ticketKey & "</value>"
                            dCustcontact = dCustcontact & "<key>CONTACT_TEL</key><value>" & GetMobileNo & "</value>"
                            dCustcontact = dCustcontact & "<key>STARTTIME</key><value>" & GetTime.ToString("HH:mm") & "</value>"
                            dCustcontact = dCustcontact & "<key>DURATION</key><value>" & GetDuration & "</value>"

                            dCustcontact = dCustcontact & "<key>AMOUNT</key><value>" & GetValue & "</value>"
                            dCustcontact = dCustcontact & "<key>DATE</key><value>" & GetDate.ToString("yyyy-MM-dd") & "</value>"

                            ' The <type> is the CUSTAPPREM setting id, looked up again for each
                            ' appointment.
                            xmldoc = "<sms>" & "<type>" & CType(get_SMSTYPEID("CUSTAPPREM"), String) & "</type>" & "<attributeValue><entry>" & dCustcontact & "</entry></attributeValue></sms>"
                            urlpath = TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CType(CustId, String) & "&passcode=" + PassCode + "&orderno=" + OrdNo
                            If Not ((CustId = 0) Or (PassCode = "") Or (OrdNo = "")) Then
                                Dim statuss As String
                                statuss = WRequest(urlpath, "POST", xmldoc, "*/*")
                                ' An "error" reply leaves the log row at status 'P' and ends the
                                ' whole run, so the remaining appointments of this minute are not
                                ' sent.
                                If statuss.ToString.StartsWith("error") Then
                                    IsserverActive = False
                                    Call ErrorHandler.WriteErrorLog(statuss.ToString.ToLower, True, "clsProcess", "AppRem", False, "")
                                    Exit Sub
                                Else
                                    ' A "not active" reply is logged, and the code still goes on
                                    ' to the status check and the next appointment.
                                    If statuss.ToString.Contains("not active") Then
                                        IsserverActive = False
                                        Call cmn_xd.LoadXml(statuss)
                                        msg = clsprs.getXMLValue("message")
                                        Call ErrorHandler.WriteErrorLog(msg, True, "clsProcess", "AppRem", True, "")
                                    Else
                                        IsserverActive = True
                                    End If
                                End If
                                Call cmn_xd.LoadXml(statuss)
                                If (getXMLValue("status") = "success") Then
                                    ' All appointments of this minute share one log row, so any
                                    ' one success marks it 'C'.
                                    SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_STATUS = 'C' WHERE ASL_ID = " + CType(Escl_ID, String), True, Nothing, 30000)
                                ElseIf (getXMLValue("status") = "failed") Then
                                    ' A failed status stores the reply's message in ASL_DETAIL
                                    ' with quotes doubled; a later success in the same run still
                                    ' sets the status to 'C'.
                                    SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_DETAIL = '" & Replace(CType(getXMLValue("message"), String), "'", "''") & "' WHERE ASL_ID = " & CType(Escl_ID, String), True, Nothing, 30000)
                                Else
                                    Call ErrorHandler.WriteErrorLog(CType(getXMLValue("message"), String), True, "clsProcess", "AppRem", False, "")
                                End If
                            End If
                        End If

                    Next

                End If

            Catch ex As Exception
                ' An exception is logged and ends the loop, so appointments after the failing one
                ' are not sent.
                Call ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "AppRem", False, "")
            Finally
                dtAppId = Nothing
            End Try
        End If
    End Sub

End Class
