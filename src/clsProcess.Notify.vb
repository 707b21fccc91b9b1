' Sends pending notification rows from alert_product_notify and runs time-based report mails.
' notify reads every row with status 'P' and hands each to sendmygst, receivecustomergst or
' SendBillAck according to text in its message. The two GST methods call the TAserverPath REST
' service with CustId, PassCode and OrdNo, then mark the row 'C' or 'F' through the same
' connection. ScheduledReport matches due schedules against the current minute and logs each one
' it mails, so it runs once per day. getFetchDBname, DELETEFILE and IsProcessRunning are small
' helpers that share no state with the rest.
Partial Friend Class clsProcess

    Public Sub notify(ByVal CON As classConnection)
        Dim MSGNUM As Integer
        Dim fetchdbfield As String
        Dim dtable As System.Data.DataTable = New System.Data.DataTable

        fetchdbfield = ""

        ' APN_DB_NAME is fetched only for product 1 on a database whose name does not contain
        ' TRAC, case-insensitively. The same test is repeated per row, so the column is never read
        ' when it was not selected.
        If PRODUCTCODE = 1 And InStr(UCase(CON.DB), "TRAC") = 0 Then
            fetchdbfield = ",APN_DB_NAME"
        Else
            fetchdbfield = ""
        End If

        ' Each row has a Try of its own, so an exception on one row, such as a DBNull
        ' APN_DB_NAME, is logged and the remaining pending rows are still sent.
        Try
            dtable = CON.GetDataTable("Select aid, apn_message, apn_retail_outletid, apn_tran_year" + fetchdbfield + " from alert_product_notify where apn_status='P'", Nothing)
            Dim permsg As Boolean
            For i As Integer = 0 To dtable.Rows.Count - 1
                Try
                    MSGNUM = 1
                    permsg = False

                    If PRODUCTCODE = 1 And InStr(UCase(CON.DB), "TRAC") = 0 Then
                        ' The value goes into the class-level fetchDBName before the row is
                        ' dispatched, so the handler called next sees the database name for this
                        ' row.
                        fetchDBName = CStr(dtable.Rows(i)("APN_DB_NAME"))
                    End If

                    ' The checks run in this order, so a message containing both markers goes to
                    ' sendmygst. Matching is case-insensitive and anywhere in the text; every
                    ' other message goes to SendBillAck.
                    If dtable.Rows(i)("apn_message").ToString.ToUpper.Contains("SENDMYGST") Then
                        ' Appending "" turns a DBNull field into an empty string before CStr or
                        ' Val, so a null aid becomes 0.
                        sendmygst(CStr(dtable.Rows(i)("apn_message") & ""), CInt(Val(dtable.Rows(i)("aid") & "")), CStr(dtable.Rows(i)("apn_tran_year") & ""), CON)
                    ElseIf dtable.Rows(i)("apn_message").ToString.ToUpper.Contains("RECEIVECUSTOMERGST") Then
                        receivecustomergst(CStr(dtable.Rows(i)("apn_message") & ""), CInt(Val(dtable.Rows(i)("aid") & "")), CStr(dtable.Rows(i)("apn_tran_year") & ""), CON)
                    Else
                        permsg = SendBillAck(CStr(dtable.Rows(i)("apn_message") & ""), CInt(Val(dtable.Rows(i)("aid") & "")), CStr(dtable.Rows(i)("apn_tran_year") & ""), CLng(Val(dtable.Rows(i)("Aid"))), CON)
                    End If
                Catch ex As Exception
                    WriteErrorLog(ex.Message, True, "clsProcess", "notify", True, "")
                End Try

            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "notify", True, "")
        Finally
            dtable = Nothing
        End Try

    End Sub

    Public Function sendmygst(apn_message As String, aid As Integer, apn_tran_year As String, con As classConnection) As Boolean
        Dim Reply As String
        Try
            Dim companyName As String = ""
            Dim address As String = ""
            Dim Tinno As String = ""
            Dim body As String

            ' The message is parsed as XML into cmn_xd, and COMPANYCODE, GSTNO and STATECODE are
            ' read before the server reply is loaded into the same cmn_xd, so these reads must
            ' stay ahead of the reply.
            cmn_xd.LoadXml(apn_message)
            Dim dtCompany As New DataTable
            Dim cCode As String = CStr(getXMLValue("COMPANYCODE"))
            ' DE looks up the company master with a C prefix on the code, and RPOS7 or RPOS6 join
            ' shop and company tables. For any other product the table stays empty and blank name,
            ' address and TIN are sent. Single quotes in the code are doubled before it goes into
            ' the SQL.
            If PRODUCT_NAME = "DE" Then
                dtCompany = SQLCONN.GetDataTable("SELECT CNAME as companyName,ADDRESS as address,GIRNO as Tinno FROM ALRELIN..COMPANYMAST WHERE CMPCODE = 'C" & Replace(cCode, "'", "''") & "'", Nothing)
            ElseIf PRODUCT_NAME = "RPOS7" Or PRODUCT_NAME = "RPOS6" Then
                dtCompany = SQLCONN.GetDataTable("SELECT mc_name as companyName,(msm_SHOP_ADDR1+ ' ' + MSM_SHOP_ADDR2+ ' ' + MSM_SHOP_ADDR3)  as address,MSM_VAT_TIN as Tinno FROM med_shop_mast inner join med_company on MSM_COMP_ID = mc_id WHERE MSM_COMP_ID = '" & Replace(cCode, "'", "''") & "'", Nothing)
            End If
            If dtCompany.Rows.Count <> 0 Then
                companyName = dtCompany.Rows(0)("companyName").ToString
                address = dtCompany.Rows(0)("address").ToString
                Tinno = dtCompany.Rows(0)("Tinno").ToString
            End If
            body = "<gstinfo>" & _
            "<ccode>" & XMlEncode(cCode) & "</ccode>" & _
            "<companyName>" & XMlEncode(companyName) & "</companyName>" & _
            "<companyAddress>" & XMlEncode(address) & "</companyAddress>" & _
            "<tin>" & XMlEncode(Tinno) & "</tin>" & _
            "<gstin>" & XMlEncode(CStr(getXMLValue("GSTNO"))) & "</gstin>" & _
            "<gststatecode>" & XMlEncode(CStr(getXMLValue("STATECODE"))) & "</gststatecode>" & _
            "</gstinfo>"

            ' Without a customer id, passcode and order number nothing is sent and the row keeps
            ' status 'P', so the next notify call retries it.
            If CustId <> 0 And PassCode <> "" And OrdNo <> "" Then

                Reply = WRequest(TAserverPath & "/rest/trans/send/gst/smsrequest?sid=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "POST", body, "*/*")

                cmn_xd.LoadXml(Reply)

                ' Only "success" and "failed" or "error" change the row. Any other status is
                ' logged and the row stays 'P' for a later pass. On failure the server message is
                ' stored with its quotes doubled.
                If getXMLValue("status") = "success" Then
                    con.ExecuteQry("update alert_product_notify set apn_status='C',apn_complete_time=getdate(),APN_ALERT_ID=" & PalertId & ",APN_DELIVERY_DESC='Success' where aid=" & aid & "", True, Nothing, 30000)
                ElseIf (getXMLValue("status") = "failed") Or (getXMLValue("status") = "error") Then
                    con.ExecuteQry("update alert_product_notify set apn_status='F',apn_complete_time=getdate(),APN_ALERT_ID=" & PalertId & ",APN_DELIVERY_DESC='" & Replace(CStr(getXMLValue("message")), "'", "''") & "' where aid=" & aid & "", True, Nothing, 30000)
                Else
                    WriteErrorLog(getXMLValue("message").ToString, False, "clsProcess", "sendmygst", False, "")
                End If

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, False, "clsProcess", "sendmygst", False, "")
        Finally
            Reply = Nothing
        End Try

    End Function

    Public Function receivecustomergst(apn_message As String, aid As Integer, apn_tran_year As String, con As classConnection) As Boolean
        Dim Reply As String
        Try

            ' As in sendmygst, a missing id, passcode or order number leaves the row pending.
            If CustId <> 0 And PassCode <> "" And OrdNo <> "" Then

                Reply = WRequest(TAserverPath & "/rest/trans/download/gst/info?sid=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "GET", "", "application/json")
                Dim gst As Object
                Dim code, [type], gstno, tin, statecode, ccode As String

                Dim lstItems As List(Of GSTCustomerDetails)
                Dim params As GSTCustomerDetails
                Dim count As Integer = 0
                If Reply.ToString <> "" Then
                    ' The reply must be a JSON array. Each element is re-parsed as an object, and
                    ' fields it lacks come back as Nothing.
                    gst = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ArrayList)(Reply)
                    For Each entry As Object In gst
                        Dim jobj As Newtonsoft.Json.Linq.JToken = Newtonsoft.Json.Linq.JObject.Parse(entry.ToString)
                        code = jobj.SelectToken("code")
                        [type] = jobj.SelectToken("type")
                        tin = jobj.SelectToken("tin")
                        gstno = jobj.SelectToken("gstin")
                        statecode = jobj.SelectToken("gststatecode")
                        ccode = jobj.SelectToken("ccode")
                        ' A fresh parameter list is built for each entry, so values from one
                        ' supplier or customer never carry over to the next.
                        lstItems = New List(Of GSTCustomerDetails)
                        params = New GSTCustomerDetails
                        params.Key = "@code"
                        params.Value = code
                        params.Type = SqlDbType.Int
                        lstItems.Add(params)

                        params = New GSTCustomerDetails
                        params.Key = "@type"
                        params.Value = [type]
                        params.Type = SqlDbType.VarChar
                        lstItems.Add(params)

                        params = New GSTCustomerDetails
                        params.Key = "@gstno"
                        params.Value = gstno & ""
                        params.Type = SqlDbType.VarChar
                        lstItems.Add(params)

                        params = New GSTCustomerDetails
                        params.Key = "@statecode"
                        params.Value = statecode
                        params.Type = SqlDbType.Int
                        lstItems.Add(params)

                        ' Only DE passes the company code to the stored procedure.
                        If PRODUCT_NAME.ToUpper = "DE" Then
                            params = New GSTCustomerDetails
                            params.Key = "@COMPANYCODE"
                            params.Value = ccode
                            params.Type = SqlDbType.Int
                            lstItems.Add(params)
                        End If


                        ' @RESULT is an output parameter. A value of "false" is logged with the
                        ' entry's type and code, and any other value counts as success.
                        Dim outputParam As New Dictionary(Of String, String)
                        outputParam.Add("@RESULT", "")

                        ExecuteStoredProcedure_TACC("sp_my_gstinupdate", lstItems, outputParam, 30, True)
                        If outputParam("@RESULT") = "false" Then
                            WriteErrorLog("Stored Procedure not executed properly for " & [type] & " " & code, False, "clsProcess", "receivecustomergst", False, "")
                        Else
                            count = count + 1
                        End If

                    Next
                    ' The row is marked complete after all entries are processed, whatever the
                    ' outcome for individual entries. Only an empty reply marks it failed.
                    con.ExecuteQry("update alert_product_notify set apn_status='C',apn_complete_time=getdate(),APN_ALERT_ID=" & PalertId & ",APN_DELIVERY_DESC='Success' where aid=" & aid & "", True, Nothing, 30000)
                    ShowAlert("Registered suppliers and customers GSTIN information updated in respective masters.", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.True, False)
                Else
                    con.ExecuteQry("update alert_product_notify set apn_status='F',apn_complete_time=getdate(),APN_ALERT_ID=" & PalertId & ",APN_DELIVERY_DESC='Response String is empty' where aid=" & aid & "", True, Nothing, 30000)
                    ShowAlert("Suppliers and customers GSTIN information process failed. Due to server response is Empty.", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.True, False)
                End If

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, False, "clsProcess", "receivecustomergst", False, "")
        Finally
            Reply = Nothing
        End Try
    End Function


    Public Sub hardcoded_schdules()


        If PRODUCTCODE = 5 Then

            ' Only product 5 has this schedule, and it runs only when the CUSTAPPREM SMS type id
            ' is non-zero.
            If get_SMSTYPEID("CUSTAPPREM") <> 0 Then
                AppRem()
            End If

        End If
    End Sub

    Public Function getFetchDBname(cid As Object) As String

        Dim MYM_YEAR As Object
        Dim Month As Object = Format(Now, "MM")
        Dim currYear As Object = Format(Now, "yyyy")
        ' Years run April to March. Month is a two-digit string compared as a number, so months 01
        ' to 03 of year Y give (Y-1)_Y.
        If Month > 3 Then
            MYM_YEAR = currYear & "_" & currYear + 1
        Else
            MYM_YEAR = currYear - 1 & "_" & currYear
        End If

        ' Every C in cid is removed, not just a leading one. For example, "C12" in a year starting
        ' April of Y gives "Alrelin12_Y_Y+1".
        Return "Alrelin" & Replace(cid, "C", "") & "_" & MYM_YEAR

    End Function

    Public Sub ScheduledReport()
        Dim rmins As Integer
        Dim mailOption As Integer
        Dim willmail As Boolean
        Dim nowTime As String
        Dim dt As New DataTable
        Dim sql As String
        Dim ok As Boolean
        Dim empemail As String = ""
        Dim detail As String = ""
        Dim empName As String = ""
        Try

            nowTime = Format(Now, "HH:mm")
            ' The current time becomes minutes since midnight. For example, 14:05 gives 14*60+5 =
            ' 845.
            rmins = CInt(Format(Now, "HH")) * 60 + CInt(Format(Now, "mm"))

            ' A schedule time such as "09:30" is cut at its colon into 9*60+30 = 570. A row is due
            ' once that value is at or before rmins. It is skipped if today's log already holds
            ' the same schedule id.
            sql = "select * from TA_REP_SCHEDULER " & _
            "inner join TA_REP_SCH_TIME on TRS_ID=TRST_SCH_id " & _
            "where cast(left(TRST_Time,charindex(':',TRST_Time)-1) as int) * 60 + " & _
            "cast(right(TRST_Time,charindex(':',TRST_Time)-1) as int) <= " & rmins & _
            " and  TRS_ID NOT IN(select TRS_AS_ID from TA_REP_SCHEDULER_LOG WHERE TRS_DATE= '" & Format(Now.Date(), "yyyy-MM-dd") & "' AND cast(left(TRST_Time,charindex(':',TRST_Time)-1) as int) * 60 + " & _
            "cast(right(TRST_Time,charindex(':',TRST_Time)-1) as int) <=" & rmins & ")"


            dt = SQLCONN.GetDataTable(sql, Nothing)

            For i As Integer = 0 To dt.Rows.Count - 1

                willmail = False

                ' detail restarts from the Emailcontent template on each row, so placeholders are
                ' filled fresh per schedule.
                detail = Emailcontent
                ' DAILY always mails. DAYS mails when TRS_DATE contains today's weekday name as
                ' DayOfWeek prints it, such as "Monday". MONTHLY mails when TRS_DATE equals the
                ' day of the month without a leading zero, such as "5".
                If UCase(dt.Rows(i)("TRS_TYPE")) = "DAILY" Then
                    willmail = True
                ElseIf UCase(dt.Rows(i)("TRS_TYPE")) = "DAYS" And InStr(CStr(dt.Rows(i)("TRS_DATE")), Now.DayOfWeek.ToString) <> 0 Then
                    willmail = True
                ElseIf UCase(dt.Rows(i)("TRS_TYPE")) = "MONTHLY" And dt.Rows(i)("TRS_DATE") = Now.Day.ToString Then
                    willmail = True
                End If

                ' The employee's email and user id are looked up for every due row, even one that
                ' will not be mailed.
                empemail = CStr(SQLCONN.GetValueFromTbl("select REM_EMAIL  from rsm_employee_master where rem_emp_id=" & dt.Rows(i)("TRS_EMPID") & "", True, Nothing, 30))
                empName = CStr(SQLCONN.GetValueFromTbl("select REM_EMP_USERID from rsm_employee_master where rem_emp_id=" & dt.Rows(i)("TRS_EMPID") & "", True, Nothing, 30))
                detail = Replace(detail, "<<EMPLOYEE>>", empName)
                detail = Replace(detail, "<<REPORT>>", UCase(dt.Rows(i)("TRS_ReportName")))


                If willmail Then

                    ' The log row is written with status 'P' before the mail, so the NOT IN filter
                    ' drops this schedule from later runs today. It is written even when the
                    ' employee has no email.
                    SQLCONN.ExecuteQry("INSERT INTO TA_REP_scheduler_lOG(TRS_AS_ID,TRS_TIME,TRS_DATE,TRS_STATUS,TRS_DETAIL) VALUES(" & dt.Rows(i)("TRS_ID") & ",'" & nowTime & "', '" & Format(Now.Date(), "yyyy-MM-dd") & "' ,'P','' )", True, Nothing, 30000)

                    mailOption = 1
                    ok = False
                    If empemail <> "" Then
                        mailHistory(PRODUCT_NAME & " - " & UCase(dt.Rows(i)("TRS_ReportName")), detail, empemail, "TACC Report Scheduler", 1, CStr(dt.Rows(i)("TRS_REPID")), CStr(dt.Rows(i)("TRS_COMPID")))
                    End If

                End If

            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "ScheduledReport", False, "")
        Finally
            dt = Nothing
        End Try
    End Sub

    Public Sub DELETEFILE(ByVal ATTACH As String)
        ' Any failure to delete, such as a missing or locked file, is ignored without notice.
        On Error Resume Next
        System.IO.File.Delete(ATTACH)
    End Sub

    Public Function IsProcessRunning(ByVal name As String) As Boolean
        For Each proc As Process In Process.GetProcesses()
            ' A prefix match, so "note" also finds "notepad". It is case-sensitive, and it stops
            ' at the first match.
            If proc.ProcessName.StartsWith(name) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
