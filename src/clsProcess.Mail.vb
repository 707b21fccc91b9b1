' Alert mail and SMS handling: account settings are read into shared fields, alert text is built
' by filling placeholders from XML entry values, and mails are queued by inserting rows into a
' sent-history table and a linked content table. Send_Mail builds each message and hands it to
' mailHistory, which records whether a matching mail process is running and stores the target
' database name with the content row. Small helpers cover shared lookups: filtering cached tables,
' reading tags from the shared XML document cmn_xd, seeding the status row, and registering the
' service user. Outstanding overdue balances are posted as SMS requests to a REST endpoint, and
' the response is parsed through cmn_xd.
Imports Microsoft.VisualBasic.FileIO
Imports System.Web
Imports System.Xml
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Xml.XPath
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid


Partial Friend Class clsProcess

#Region "Mail process"
    ''' <summary>
    ''' Copies the active mail account and its domain's server, port and SSL settings into shared
    ''' Tmp* fields for later sending code; the stored password is decrypted before it is kept.
    ''' </summary>
    Sub getMailDetails()
        Dim dtSet As DataTable = New DataTable
        Dim i As Integer

        Try
            ' The inner join on the domain id means an account whose domain row is missing is not
            ' returned, and TA_isactive=1 limits the rows to active accounts.
            dtSet = SQLCONN.GetDataTable("select TA_ACCNAME,TA_USERNAME,TA_PASSWD,TA_MAILADDR,TMDS_SMTPSER,TMDS_POP3SER,TMDS_PORT,TMDS_SMTPPort, TMDS_POP3_SSL,TMDS_SMTP_SSL,TMDS_POP3Port from TA_MAIL_SETTINGS inner join TA_MAIL_Domain_SETTINGS  on TA_domain_id = TMDS_id where TA_isactive=1", Nothing)

            For i = 0 To dtSet.Rows.Count - 1

                TmpACCNAME = dtSet.Rows(0).Item("TA_ACCNAME")
                TmpSMTPSER = dtSet.Rows(0).Item("TMDS_SMTPSER")
                TmpPOP3SER = dtSet.Rows(0).Item("TMDS_POP3SER")
                TmpDOMAIN = dtSet.Rows(0).Item("TA_MAILADDR")
                TmpUserName = dtSet.Rows(0).Item("TA_USERNAME")
                TmpPASSWD = fndecript(dtSet.Rows(0).Item("TA_PASSWD"), "labment")
                TmpMAILADDR = dtSet.Rows(0).Item("TA_MAILADDR")
                TmpSMTPSSL = dtSet.Rows(0).Item("TMDS_SMTP_SSL")
                tmpPOP3PORT = dtSet.Rows(0).Item("TMDS_POP3Port")
                tmpPOP3SSL = dtSet.Rows(0).Item("TMDS_POP3_SSL")
                tmpSMTPPORT = dtSet.Rows(0).Item("TMDS_SMTPPort")

            Next

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "getMailDetails", True, "")
        End Try


    End Sub

    ''' <summary>
    ''' Expects ValueXML shaped as /A/attributeValue/entry, where each entry has a key child and
    ''' then a value child. Alert type E or A sends one mail per active employee subscribed to the
    ''' alert. Any other type sends a single mail, and its recipient comes from an entry whose key
    ''' is "emailid".
    ''' </summary>
    Function Send_Mail(ByVal alertid As Integer, ByVal ValueXML As String) As Boolean
        Dim mailTo, cntId As String
        Dim objXML As New Xml.XmlDocument
        Dim objXMLNode As XmlNodeList
        Dim dtSet, EmailSet As New DataTable
        Dim AttributeSet As String
        Dim alerttype, key1, value1, value2 As String
        Dim tmpEmpId As String = ""
        Dim AlertContent As String = ""
        Dim tmpContent As String
        mailTo = ""
        key1 = ""
        value1 = ""
        Try
            objXML.LoadXml(ValueXML)
            ' The TEA_Content template holds placeholders written as <<IDENTIFIER>>, and the loops
            ' below replace them.
            dtSet = SQLCONN.GetDataTable("select * from TA_EMail_Alerts where tea_alert_id='" & alertid & "'", Nothing)
            If dtSet.Rows.Count <> 0 Then
                AlertContent = dtSet.Rows(0).Item("TEA_Content")
                alerttype = dtSet.Rows(0).Item("TEA_Type")
            End If
            Dim nodeName, identifier As String
            nodeName = ""
            identifier = ""
            ' Selected once and reused for every recipient, so each employee's copy is filled in
            ' from the same entry values.
            objXMLNode = objXML.SelectNodes("/A/attributeValue/entry")

            If alerttype = "E" Or alerttype = "A" Then

                Dim dttoEmail As DataTable = New DataTable
                mailTo = ""
                dttoEmail = SQLCONN.GetDataTable("select * from rsm_employee_master inner join TA_Emp_EMailAlert on rem_emp_id=Tee_emp_id where TEE_Alert_id='" & alertid & "' AND REM_ACTIVE='A'", Nothing)
                Dim rCnt As Integer
                For rCnt = 0 To dttoEmail.Rows.Count - 1
                    ' Each recipient starts from a fresh copy of the template; otherwise
                    ' placeholders already replaced for the previous employee would stay replaced.
                    tmpContent = AlertContent
                    mailTo = dttoEmail.Rows(rCnt).Item("REM_EMAIL")
                    tmpEmpId = dttoEmail.Rows(rCnt).Item("REM_EMP_USERID")
                    ''for attribute value 1 and 2 , attribute node can be 1 or 2
                    Dim i As Integer
                    For i = 0 To objXMLNode.Count - 1

                        If objXMLNode.Item(i).ChildNodes.Count <> 0 Then
                            If objXMLNode.Item(i).ChildNodes(0).Name = "key" Then
                                ' dtIdfr maps an alert id plus an upper-cased key tag to a
                                ' placeholder identifier. For example, alert 7 with key "amount"
                                ' gives the filter "AMF_ALERT_ID =7 and AMI_HQ_TAG ='AMOUNT'", and
                                ' if that row's AMI_IDENTIFIER is "amt", <<AMT>> is replaced by
                                ' the entry's value.
                                AttributeSet = "AMF_ALERT_ID =" & alertid & " and AMI_HQ_TAG ='" & UCase(objXMLNode.Item(i).ChildNodes(0).InnerText) & "'"
                            End If

                            If objXMLNode.Item(i).ChildNodes(1).Name = "value" Then

                                value1 = objXMLNode.Item(i).ChildNodes(1).InnerText
                            End If

                            Dim rowTmp() As DataRow = dtIdfr.Select(AttributeSet)
                            If rowTmp.GetLength(0) <> 0 Then
                                nodeName = UCase(rowTmp(0)("AMI_IDENTIFIER"))

                            End If

                            If InStr(tmpContent, "<<" & nodeName & ">>") Then
                                tmpContent = Replace(tmpContent, "<<" & nodeName & ">>", value1)
                            End If
                        End If
                    Next
                    nodeName = ""
                    ' <<EMPLOYEENAME>> is filled with the employee's user id column, not a name
                    ' column.
                    If InStr(tmpContent, "<<EMPLOYEENAME>>") Then
                        tmpContent = Replace(tmpContent, "<<EMPLOYEENAME>>", tmpEmpId)
                    End If
                    tmpContent = tmpContent & vbNewLine & vbNewLine & vbNewLine & vbNewLine & Signature
                    ' A recipient with an empty REM_EMAIL is skipped; nothing is queued for that
                    ' employee.
                    If mailTo <> "" Then mailHistory("Email Alert", tmpContent, mailTo, "TACC Event Alert", 0, "", "1")
                Next

            Else
                tmpContent = AlertContent

                Dim i As Integer
                For i = 0 To objXMLNode.Count - 1

                    If objXMLNode.Item(i).ChildNodes.Count <> 0 Then
                        If objXMLNode.Item(i).ChildNodes(0).Name = "key" Then
                            ' The key match is case-insensitive. The emailid entry supplies the
                            ' recipient and is not used for placeholder substitution, so Continue
                            ' For skips the lookup below.
                            If objXMLNode.Item(i).ChildNodes(0).InnerText.ToLower = "emailid" Then
                                mailTo = objXMLNode.Item(i).ChildNodes(1).InnerText
                                Continue For
                            Else
                                AttributeSet = "AMF_ALERT_ID =" & alertid & " and AMI_HQ_TAG ='" & UCase(objXMLNode.Item(i).ChildNodes(0).InnerText) & "'"
                            End If
                        End If

                        If objXMLNode.Item(i).ChildNodes(1).Name = "value" Then

                            value2 = objXMLNode.Item(i).ChildNodes(1).InnerText
                        End If

                        Dim rowTmp() As DataRow = dtIdfr.Select(AttributeSet)
                        If rowTmp.GetLength(0) <> 0 Then
                            nodeName = UCase(rowTmp(0)("AMI_IDENTIFIER"))

                        End If

                        If InStr(tmpContent, "<<" & nodeName & ">>") Then
                            tmpContent = Replace(tmpContent, "<<" & nodeName & ">>", value2)
                        End If

                    End If
                Next
                nodeName = ""
                tmpContent = tmpContent & vbNewLine & vbNewLine & vbNewLine & vbNewLine & Signature
                ' If no emailid entry was present, mailTo stays empty and no mail is queued.
                If mailTo <> "" Then mailHistory("Email Alert", tmpContent, mailTo, "TACC Event Alert", 0, "", "1")
            End If


        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "Send_Mail", True, "")
        Finally
            EmailSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the new history row id, or 0 when email is disabled (ISEmailEnabled = 0) or an
    ''' insert fails. The content row points back to the history row through TMCS_HIS_ID.
    ''' </summary>
    Function mailHistory(ByVal Alertdesc As String, ByVal MContent As String, ByVal Emailid As String, ByVal source As String, Optional ByVal Isattach As Integer = 0, Optional ByVal reportID As String = "", Optional ByVal companyID As String = "1") As Integer
        Dim tmpHisid As Integer
        Dim processList As Process() = Nothing
        Dim proc As Process
        Dim MailServerState As String
        Dim tmpDBName As String
        Dim CompYear As Object

        Try
            If ISEmailEnabled <> 0 Then
                MailServerState = ""
                processList = Process.GetProcesses()
                ' MailServerState ends up empty only if some process name starts with the service
                ' prefix. Otherwise the "not running" text is written to TMSH_error_desc.
                For Each proc In processList
                    If Not proc.ProcessName.StartsWith("TAMailService") Then
                        MailServerState = "Mail service is not running"
                    Else
                        MailServerState = ""
                        Exit For
                    End If
                Next

                ' For these product names the current connection's database name is used as it
                ' stands.
                If PRODUCT_NAME = "RPOS7" Or PRODUCT_NAME = "RPOS6" Or PRODUCT_NAME = "RPOS6.5" Then
                    tmpDBName = dbname
                Else
                    ' For other products the database name is "ALRELIN", then the company id, then
                    ' "_" and that company's Tran_Year. For example, company id "2" looks up
                    ' CMPCODE 'C2'.
                    tmpDBName = "ALRELIN" & companyID & "_" & SQLCONN.GetValueFromTbl("SELECT Tran_Year FROM COMPANYMAST WHERE CMPCODE = 'C" & Replace(companyID, "'", "''") & "'", True, Nothing, 30)
                End If

                SQLCONN.ExecuteQry("insert into TA_Mail_Sent_History (TMSH_date,TMSH_Alert_desc,TMSH_content,TMSH_to_emailid,TMSH_source,TMSH_error_desc)  values (getdate(),'" & Replace(Alertdesc, "'", "''") & "','" & Replace(MContent, "'", "''") & "','" & Replace(Emailid, "'", "''") & "','" & Replace(source, "'", "''") & "','" & MailServerState & "')", True, Nothing, 30000)
                ' The new row's id is read back as the largest TMSH_id. The isnull makes an empty
                ' table give 0 rather than NULL.
                tmpHisid = SQLCONN.GetValueFromTbl("select isnull(max(TMSH_id),0) from TA_Mail_Sent_History", True, Nothing, 30)
                SQLCONN.ExecuteQry("insert into TA_Mail_Content_sts (TMCS_Subject,TMCS_Content,TMCS_ToEmailID,TMCS_HIS_ID,TMCS_is_attach,TMCS_ReportId,tmcs_databasename) values('" & Replace(Alertdesc, "'", "''") & "','" & Replace(MContent, "'", "''") & "','" & Replace(Emailid, "'", "''") & "'," & tmpHisid & ",'" & Isattach & "','" & Replace(reportID, "'", "''") & "','" & tmpDBName & "')", True, Nothing, 30000)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "mailHistory", True, "")
        Finally
            If processList IsNot Nothing Then processList = Nothing
        End Try
        Return tmpHisid
    End Function
#End Region

    ''' <summary>
    ''' Returns the named column of the first row matching the filter expression. It returns Nothing
    ''' when no row matches or when the filter or column name is invalid, because the error is
    ''' logged and no value is assigned.
    ''' </summary>
    Function GETVAT_VALUES(ByVal DT As DataTable, ByVal CONDITION As String, ByVal Colname As String) As Object
        Dim rowTmp() As DataRow
        Try
            rowTmp = DT.Select(CONDITION)
            If rowTmp.GetLength(0) <> 0 Then
                GETVAT_VALUES = rowTmp(0).Item(Colname)

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "GETVAT_VALUES", True, "")
        Finally
            rowTmp = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Reads the first element with this tag from the shared cmn_xd document, so a response must be
    ''' loaded into cmn_xd before calling. When the tag is absent, objNodes(0) is Nothing, the
    ''' InnerText access throws, and the function returns Nothing.
    ''' </summary>
    Function getXMLValue(ByVal nodeName As String)
        Dim objNodes As XmlNodeList = cmn_xd.GetElementsByTagName(nodeName)
        Try
            getXMLValue = objNodes(0).InnerText

        Catch ex As Exception
            objNodes = Nothing
        Finally
            objNodes = Nothing
        End Try

    End Function

    Sub commonCode()
        Try

            ' Inserts the default status row only when the table is empty. The default has email
            ' and SMS turned off and a report mail template using <<EMPLOYEE>> and <<REPORT>>
            ' placeholders.
            If SQLCONN.GetValueFromTbl("select count(*) from TA_Active_Sts", True, Nothing, 30) = 0 Then
                SQLCONN.ExecuteQry("insert into TA_Active_Sts (TAS_EMAIL_STS,TAS_SMS_STS,TAS_REP_MAIL_CONTENT) values(0,0,'Dear <<EMPLOYEE>>," & vbNewLine & " Please find the <<REPORT>> report from the attachment')", True, Nothing, 30000)
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "commonCode", True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Kills only the first process whose name contains BaseProductExeName, then stops scanning.
    ''' </summary>
    Sub KillProcessRPOS()
        Dim p As Process
        For Each p In System.Diagnostics.Process.GetProcesses
            If p.ProcessName.Contains(BaseProductExeName) Then
                p.Kill()

                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' A SerID of 0 skips the registration writes. The completion message and the process kill
    ''' still run in that case, because they sit outside the If.
    ''' </summary>
    Sub StoreServiceUserID(ByVal SerID As Integer, ByVal tmpUsername As String, ByVal tmppasscode As String)
        Try
            If SerID <> 0 Then
                CustId = SerID
                PassCode = tmppasscode

                SQLCONN.ExecuteQry("insert into TA_ORDERNO(TAO_ORDERNO,TAO_SG_USER_NAME,TAO_SG_PASSWORD,TAO_SYSTEMNAME,TAO_ACTIVE,TAO_LAST_UPTIME) values('" & CustId & "','" & Replace(tmpUsername, "'", "''") & "','" & Replace(tmppasscode, "'", "''") & "','" & Replace(SG_sytemName, "'", "''") & "',1,GETDATE())", True, Nothing, 30000)
                ' The main connection's ALERTINST sequence is set to 3. The second connection,
                ' used only when IsDETracPresent, is set to 2.
                SQLCONN.ExecuteQry("update med_seq_mast set msqm_tran_slno='3' where msqm_tran_type='ALERTINST'", True, Nothing, 30000)
                If IsDETracPresent Then TRAN_SQLCONN.ExecuteQry("update med_seq_mast set msqm_tran_slno='2' where msqm_tran_type='ALERTINST'", True, Nothing, 30000)
                ' Turns SMS on both in the status table and in the in-memory ISSMSEnabled flag, so
                ' the current session sees it without re-reading the table.
                SQLCONN.ExecuteQry("update TA_ACTIVE_STS set TAS_SMS_STS= 1", True, Nothing, 30000)
                ISSMSEnabled = 1

            End If

            ShowAlert("EvveVo Alert registration completed successfully!. Please restart POS once to get recent changes.", "EvveVo TACC service", DefaultableBoolean.True, False)
            KillProcessRPOS()
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "StoreServiceUserID", True, "")
        End Try
    End Sub

#Region "Mobile status"
    ''' <summary>
    ''' Filters the cached DT_GetSMSActiveSts table by TAS_ID and returns the first column of the
    ''' first match. When nothing matches, the Integer result stays 0.
    ''' </summary>
    Public Function get_SMSactiveSts(ByVal CONDITION As Integer) As Integer
        Dim rowTmp() As DataRow
        Try
            rowTmp = DT_GetSMSActiveSts.Select("[TAS_ID] = '" & CONDITION & "'")
            If rowTmp.GetLength(0) <> 0 Then
                get_SMSactiveSts = rowTmp(0).Item(0)

            End If


        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "get_SMSactiveSts", True, "")
        End Try
    End Function

    ''' <summary>
    ''' Same lookup against DT_GetEMAILActiveSts keyed by TEA_Alert_ID; it also returns 0 when no
    ''' row matches.
    ''' </summary>
    Public Function get_EMAILactiveSts(ByVal CONDITION As Integer) As Integer
        Dim rowTmp() As DataRow
        Try
            rowTmp = DT_GetEMAILActiveSts.Select("TEA_Alert_ID ='" & CONDITION & "'")
            If rowTmp.GetLength(0) <> 0 Then
                get_EMAILactiveSts = rowTmp(0).Item(0)

            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "get_EMAILactiveSts", True, "")
        End Try

    End Function

#End Region

#Region "Wholesale Activities"

    ''' <summary>
    ''' Fetches every party's overdue outstanding as one delimited string and sends one SMS request
    ''' per party that has a phone number. Records are split on "^&amp;*()" and fields on "!@#$%".
    ''' Field 1 is the contact name, field 2 the amount and field 3 the phone; field 0 is not read
    ''' here.
    ''' </summary>
    Function sendAllPartyOutstndOverview(ByVal sh_id As Integer, Optional ByVal schedulerID As Integer = 0) As Boolean
        Dim tranSts As Boolean
        Dim valuexml As String
        Dim DataXml As String
        Dim OverDueDetails As String = ""
        Dim ContactMob As String
        Dim CombinedOverdue() As String
        Dim individualOverDue() As String
        Dim k As Integer
        Dim responsString As String
        Dim msgDescription As String

        Try
            CreateAccObject()
            OverDueDetails = AccountsDLL.GetOverDueOutstandingToAllParty(1)

            If OverDueDetails <> "" Then
                CombinedOverdue = Split(OverDueDetails, "^&*()")

                For k = 0 To UBound(CombinedOverdue)

                    individualOverDue = Split(CombinedOverdue(k), "!@#$%")
                    ' A record whose phone field is empty or "0" is skipped.
                    If individualOverDue(3) = "" Or individualOverDue(3) = "0" Then
                    Else
                        ' Only the name is HTML-encoded before it goes into the XML; the amount
                        ' and phone are inserted as they are.
                        valuexml = "<entry><key>CONTACT_NAME</key><value>" & System.Web.HttpUtility.HtmlEncode(individualOverDue(1)) & "</value></entry>"
                        valuexml = valuexml & "<entry><key>AMOUNT</key><value>" & individualOverDue(2) & "</value></entry>"
                        valuexml = valuexml & "<entry><key>CONTACT_TEL</key><value>" & individualOverDue(3) & "</value></entry>"

                        DataXml = "<sms><type>5004</type><attributeValue>" & valuexml & "</attributeValue></sms>"
                        ' Nothing is posted unless the customer id, passcode and order number are
                        ' all set. Those values come from registration (see StoreServiceUserID).
                        If CustId <> 0 And PassCode <> "" And OrdNo <> "" Then
                            responsString = WRequest(TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "POST", DataXml, "*/*")

                            ' A response starting with "error" marks the server inactive and
                            ' returns at once, so any remaining parties are not sent in this run.
                            If responsString.ToString.StartsWith("error") Then
                                IsserverActive = False
                                WriteErrorLog(responsString.ToString.ToLower, True, "clsProcess", "sendallpartyoutstandoverview", False, "")
                                Return tranSts
                            ElseIf responsString.ToString.Contains("not active") Then
                                IsserverActive = False
                                cmn_xd.LoadXml(responsString)
                                msgDescription = clsprs.getXMLValue("message")
                                WriteErrorLog(msgDescription, True, "clsProcess", "sendallpartyoutstandoverview", False, "")
                                End
                            Else
                                IsserverActive = True
                            End If
                            cmn_xd.LoadXml(responsString)

                            ' A per-party send counts as successful only if the response's status
                            ' element is "success"; otherwise the server's message element is
                            ' logged.
                            If getXMLValue("status") = "success" Then
                                tranSts = True
                            Else
                                WriteErrorLog(getXMLValue("message").ToString, True, "clsProcess", "sendAllPartyOutstndOverview", False, "")
                            End If
                        End If
                    End If


                Next

            End If
            ' After the loop finishes, the result is True even if some individual sends failed,
            ' since those are only logged. Only an early return or an exception yields another
            ' value.
            tranSts = True

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "sendAllPartyOutstndOverview", True, "")
            tranSts = False
        End Try
        Return tranSts
    End Function


    ''' <summary>
    ''' Escapes the five XML special characters. For example, a&lt;b &amp; "c" becomes a&amp;lt;b
    ''' &amp;amp; &amp;quot;c&amp;quot;. It returns an empty string if replacing fails.
    ''' </summary>
    Function XMlEncode(ByVal xmlStr As String) As String
        Try
            ' Ampersands must be escaped first; otherwise the "&" in the entities added by the
            ' later replacements would be escaped again, e.g. "<" would end up as "&amp;lt;".
            xmlStr = Replace(xmlStr, "&", "&amp;")
            xmlStr = Replace(xmlStr, ControlChars.Quote, "&quot;")
            xmlStr = Replace(xmlStr, "'", "&apos;")
            xmlStr = Replace(xmlStr, "<", "&lt;")
            xmlStr = Replace(xmlStr, ">", "&gt;")
            XMlEncode = xmlStr
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "sendAllPartyOutstndOverview", True, "")
            XMlEncode = ""
        End Try
    End Function


    ''' <summary>
    ''' True when the day equals the month's length. For example, April 30 gives DaysInMonth 30 and
    ''' so True, while April 29 gives False; leap years are handled by DaysInMonth.
    ''' </summary>
    Public Function IsLastDay(ByVal TdyDate As DateTime) As Boolean
        Return TdyDate.Day = DateTime.DaysInMonth(TdyDate.Year, TdyDate.Month)
    End Function


#End Region

End Class
