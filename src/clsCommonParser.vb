Imports MSXML2
Imports Newtonsoft.Json
Imports System.Web
Public Class clsCommonparser
    Implements MSXML2.IVBSAXContentHandler
    Public ReaderCtrl As MSXML2.IMXReaderControl
    Dim i, j As Integer
    Dim alerttype As Integer
    Dim strSendSMS, strSendEmail As String
    Dim aconf As Integer
    Dim Qry As String
    ''' <summary>
    ''' Configured message query after Getparm has rewritten it; endElement reads it straight after
    ''' calling Getparm.
    ''' </summary>
    Dim parmqvalue As String
    Dim parmValues As Dictionary(Of String, Object)
    ''' <summary>
    ''' parm1 to parm9 hold the "~~"-separated fields from the most recent characters call and keep
    ''' their values across elements; parm1 is also used as the bill sequence number for BILLSAVE
    ''' alerts.
    ''' </summary>
    Dim parm1 As String
    Dim parm2 As String
    Dim parm3 As String
    Dim parm4 As String
    Dim parm5 As String
    Dim parm6 As String
    Dim parm7 As String
    Dim parm8 As String
    Dim parm9 As String
    Dim finmsg As String

    Sub characters(ByRef strChars As String) Implements IVBSAXContentHandler.characters
        Dim arrdata
        Dim l As Integer = 1
        Try
            ' For example, "A~~B~~C" yields parm1 = "A", parm2 = "B" and parm3 = "C"; an input
            ' with no "~~" fills only parm1.
            arrdata = Split(strChars, "~~")
            ' Pieces after the ninth are ignored, and fields beyond the last piece keep whatever
            ' an earlier call left in them.
            For l = 0 To UBound(arrdata)
                If l = 0 Then
                    parm1 = arrdata(l)
                ElseIf l = 1 Then
                    parm2 = arrdata(l)
                ElseIf l = 2 Then
                    parm3 = arrdata(l)
                ElseIf l = 3 Then
                    parm4 = arrdata(l)
                ElseIf l = 4 Then
                    parm5 = arrdata(l)
                ElseIf l = 5 Then
                    parm6 = arrdata(l)
                ElseIf l = 6 Then
                    parm7 = arrdata(l)
                ElseIf l = 7 Then
                    parm8 = arrdata(l)
                ElseIf l = 8 Then
                    parm9 = arrdata(l)
                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "characters", True, "")
        End Try
    End Sub

    WriteOnly Property documentLocator() As MSXML2.IVBSAXLocator Implements IVBSAXContentHandler.documentLocator
        Set(ByVal Value As MSXML2.IVBSAXLocator)
            '* Set the document locator (not implementing)
        End Set
    End Property

    Sub endDocument() Implements IVBSAXContentHandler.endDocument
    End Sub

    Sub endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements IVBSAXContentHandler.endElement
        Dim ds1 As New DataTable
        Dim ds As New DataTable
        Dim strqry As String
        Try
            Dim msgcont As String
            ' Single quotes in the element name are doubled before it goes into the literal, and
            ' the inner select has to yield one acd_id for the equality to work.
            strqry = "select amc_msg_content,AMC_MSG_QRY,amc_alert_acd_fk from alert_message_config where  AMC_ALERT_ACD_FK =(select acd_id from alert_config_dtl where acd_tag='" & Replace(strQName, "'", "''") & "')AND AMC_PRODUCT_ID=" & PRODUCTCODE
            ds1 = SQLCONN.GetDataTable(strqry, Nothing)
            If ds1.Rows.Count > 0 Then
                ' Only the first configuration row is used; appending "" turns a DBNull query into
                ' an empty string.
                Getparm(ds1.Rows(0)!AMC_MSG_QRY & "")
                msgcont = parmqvalue
                ' msgcont holds the rewritten query here, not message text; generatermsg receives
                ' it as msgqry and starts with an empty message.
                If msgcont <> "" Then
                    generatermsg("", ds1.Rows(0)!amc_alert_acd_fk, msgcont, strQName)
                End If
            End If

            ' The BILLSAVE side alerts run whether or not a message configuration row was found.
            If strQName = "BILLSAVE" Then
                If PRODUCTCODE = 3 Or PRODUCTCODE = 5 Then
                    StockAlert(parm1)
                End If
                If PRODUCTCODE = 1 Then
                    LoyaltyAlert(parm1)
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "endElement", True, "")
        Finally
            ds1 = Nothing
            ds = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' This module is used to send the stock alert information
    ''' </summary>
    Public Sub StockAlert(seqno As String)
        Dim MsgContent As String
        Dim maxstock, minstock As Double
        Dim strSql As String = ""
        Dim Stock As Double
        Dim ds1 As DataTable
        Dim Dbname As String
        Dim itemCode1 As String
        Dim i As Integer

        Try
            If PRODUCTCODE = 5 Then
                ' Products 3 and 5 use the same item query; ISNULL turns a missing minimum or
                ' maximum into 0.
                strSql = "SELECT MIH_ITEM_CODE ,MIH_ITEM_TOT_STOCK,ISNULL(MIH_ITEM_MIN_QTY,0),ISNULL(MIH_ITEM_MAX_QTY,0) FROM MED_ITEM_HDR WHERE MIH_ITEM_CODE IN(select mbd_item_code from med_bill_dtl where mbd_bill_no in(@seqno) group by mbd_item_code) "
            ElseIf PRODUCTCODE = 3 Then
                strSql = "SELECT MIH_ITEM_CODE ,MIH_ITEM_TOT_STOCK,ISNULL(MIH_ITEM_MIN_QTY,0),ISNULL(MIH_ITEM_MAX_QTY,0) FROM MED_ITEM_HDR WHERE MIH_ITEM_CODE IN(select mbd_item_code from med_bill_dtl where mbd_bill_no in(@seqno) group by mbd_item_code) "
            ElseIf PRODUCTCODE = 1 Then
                ' The equality tests need the sales subqueries to yield a single pcode for the
                ' seqno, and stock here is the sum of Qty and Fqty.
                strSql = "select a.pcode,Sum(Qty+Fqty) as Stock,a.mqty MinQty,A.MaxQty MaxQty from " & fetchDBName & "..Product Product  with (nolock)," & fetchDBName & "..Promas  a with (nolock) where product.pcode =(Select pcode from " & fetchDBName & "..sales where itype='S' and Seqno=@seqno group by pcode) and a.pcode=(Select pcode from " & fetchDBName & "..sales where itype='S' and Seqno=@seqno group by pcode) group by a.pcode,a.mqty ,A.MaxQty"
            End If
            ' Each row's columns are read by position: 0 is the item code, 1 the stock, 2 the
            ' minimum and 3 the maximum.
            ds1 = SQLCONN.GetDataTable(strSql, Nothing, New Dictionary(Of String, Object) From {{"@seqno", seqno}})
            For i = 0 To ds1.Rows.Count - 1
                Stock = CDbl(ds1.Rows(i).Item(1))
                minstock = CDbl(ds1.Rows(i).Item(2))
                maxstock = CDbl(ds1.Rows(i).Item(3))
                Dbname = ""
                itemCode1 = ""
                ' For product 1, every notify row also carries the source database name in
                ' APN_DB_NAME.
                If PRODUCTCODE = 1 Then
                    Dbname = ",APN_DB_NAME"
                    itemCode1 = ",'" & fetchDBName & "'"
                End If
                ' A nonzero id from get_SMSTYPEID acts as the switch that enables each alert type.
                If Stock = 0 And get_SMSTYPEID("ZEROSTOCK") <> 0 Then
                    MsgContent = "<ALERTS><STOCK><ZEROSTOCK>" & ds1.Rows(i).Item(0) & "</ZEROSTOCK></STOCK></ALERTS>"
                    ' Each alert is queued as a row with status 'P' and the current server time;
                    ' quotes in the XML are doubled for the SQL literal.
                    SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status" & Dbname & ") values('" & Replace(MsgContent, "'", "''") & "',getdate(),'P'" & itemCode1 & ")", True, Nothing, 30000)
                End If

                ' The three checks are independent. Stock 5 with minimum 10 and maximum 0 queues
                ' both MINSTOCK and MAXSTOCK, while stock 0 queues only ZEROSTOCK.
                If Stock <> 0 And Stock < minstock And get_SMSTYPEID("MINSTOCK") <> 0 Then
                    MsgContent = "<ALERTS><STOCK><MINSTOCK>" & ds1.Rows(i).Item(0) & "</MINSTOCK></STOCK></ALERTS>"
                    SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status" & Dbname & ") values('" & Replace(MsgContent, "'", "''") & "',getdate(),'P'" & itemCode1 & ")", True, Nothing, 30000)
                End If


                If Stock > maxstock And get_SMSTYPEID("MAXSTOCK") <> 0 Then
                    MsgContent = "<ALERTS><STOCK><MAXSTOCK>" & ds1.Rows(i).Item(0) & "</MAXSTOCK></STOCK></ALERTS>"
                    SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status" & Dbname & ") values('" & Replace(MsgContent, "'", "''") & "',getdate(),'P'" & itemCode1 & ")", True, Nothing, 30000)
                End If
            Next

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "StockAlert", True, "")
        Finally
            ds1 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' This module is used to send the loyalty alert information
    ''' </summary>
    Public Sub LoyaltyAlert(seqno As String)
        Dim MsgContent As String
        Dim strSql As String = ""
        Dim ds1 As DataTable
        Dim i As Integer
        Try
            If PRODUCTCODE = 5 Then
                ' Products 5 and 3 differ only in the loyalty flag column; in both, only customers
                ' with that flag set to 1 are returned.
                strSql = "select mcm_cust_code from med_bill_hdr inner join med_customer_mast on mbh_Bill_cust_code=mcm_cust_code where mbh_bill_no in(@seqno) and MCM_ALLOW_LOYALTY=1"
            ElseIf PRODUCTCODE = 3 Then
                strSql = "select mcm_cust_code from med_bill_hdr inner join med_customer_mast on mbh_Bill_cust_code=mcm_cust_code where mbh_bill_no in(@seqno) and mcm_loyalty_allowed=1"
            ElseIf PRODUCTCODE = 1 Then
                strSql = "select ccode from outstand  inner join acmas on code=ccode  where seqno=@seqno"
            End If
            ds1 = SQLCONN.GetDataTable(strSql, Nothing, New Dictionary(Of String, Object) From {{"@seqno", seqno}})
            For i = 0 To ds1.Rows.Count - 1
                ' Customers whose code equals 0 are skipped, and each remaining row queues its own
                ' LOYALTY notify row.
                If ds1.Rows(i).Item(0) <> 0 And get_SMSTYPEID("LOYALTY") <> 0 Then
                    MsgContent = "<ALERTS><SALESALERTS><LOYALTY>" & ds1.Rows(i).Item(0) & "</LOYALTY></SALESALERTS></ALERTS>"
                    SQLCONN.ExecuteQry("insert into alert_product_notify(apn_message,apn_submit_time,apn_status) values('" & Replace(MsgContent, "'", "''") & "',getdate(),'P')", True, Nothing, 30000)
                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "LoyaltyAlert", True, "")
        Finally
            ds1 = Nothing
        End Try
    End Sub
    Sub endPrefixMapping(ByRef strPrefix As String) Implements IVBSAXContentHandler.endPrefixMapping
    End Sub

    Sub ignorableWhitespace(ByRef strChars As String) Implements IVBSAXContentHandler.ignorableWhitespace
    End Sub

    Sub processingInstruction(ByRef strTarget As String, ByRef strData As String) Implements IVBSAXContentHandler.processingInstruction
    End Sub

    Sub skippedEntity(ByRef strName As String) Implements IVBSAXContentHandler.skippedEntity
    End Sub

    Sub startDocument() Implements IVBSAXContentHandler.startDocument
    End Sub

    Sub startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal oAttributes As MSXML2.IVBSAXAttributes) Implements IVBSAXContentHandler.startElement
    End Sub

    Sub startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements IVBSAXContentHandler.startPrefixMapping
    End Sub
    ''' <summary>
    ''' Compares column captions, not column names, ignoring case and surrounding spaces; the loop
    ''' counter is the class-level field i.
    ''' </summary>
    Public Function checkCol(ByVal dt As DataTable, ByVal ColName As String) As Boolean
        For i = 0 To dt.Columns.Count - 1
            If UCase(Trim(dt.Columns(i).Caption)) = UCase(Trim(ColName)) Then
                Return True
            End If
        Next
        Return False
    End Function


    Private Sub generatermsg(msgcont As String, AlertId As Integer, ByVal msgqry As String, Stype As String)
        ' The alert id is published in PalertId before any query runs, so it is set even when no
        ' message is produced.
        PalertId = AlertId
        Dim cusattr As String
        Dim ds As New DataTable, ds1 As New DataTable
        ' The STRCONDB token in the configured query becomes a database prefix chosen by product;
        ' for other product codes the token is left as it is.
        If PRODUCTCODE = 5 Then
            msgqry = Replace(msgqry, "STRCONDB", "RPOS7.")
        ElseIf PRODUCTCODE = 3 Then
            msgqry = Replace(msgqry, "STRCONDB", "medishopdb.")
        ElseIf PRODUCTCODE = 1 Then
            msgqry = Replace(msgqry, "STRCONDB", fetchDBName & ".")
        End If
        Try
            Dim strqry As String
            Dim i As Integer
            ' The query runs with all nine @PARMn parameters from Getparm, and only the first
            ' result row feeds the message.
            ds1 = SQLCONN.GetDataTable(msgqry, Nothing, parmValues)
            If ds1.Rows.Count > 0 Then
                ' When the query returns no rows or the alert type id is 0, alertsxmlstr keeps its
                ' previous value.
                If get_SMSTYPEID(Stype) <> 0 Then
                    strqry = "SELECT ami_var_name,ami_identifier,amf_field_name,AMI_HQ_TAG FROM ALERT_MESSAGE_IDENTIFIER,ALERT_MESSAGE_FIELDNAME  Where AMI_FIELD_ID = AMF_ID And AMF_PRODUCT_ID = " & PRODUCTCODE & " AND ami_alert_id =" & AlertId
                    ds = SQLCONN.GetDataTable(strqry, Nothing)

                    ' The resulting shape is <type>id</type><attributeValue> followed by one
                    ' <entry><key>TAG</key><value>v</value></entry> per identifier row and a
                    ' closing </attributeValue>.
                    msgcont = msgcont & "<type>" & get_SMSTYPEID(Stype) & "</type>"
                    msgcont = msgcont + "<attributeValue>"

                    For i = 0 To ds.Rows.Count - 1
                        msgcont = msgcont & "<entry>"

                        cusattr = UCase(ds.Rows(i).Item("amf_field_name"))

                        ' Field names containing GFTENCRIPT are read directly from the first row,
                        ' passed through fndecript, and then HTML-encoded.
                        If InStr(1, cusattr, "GFTENCRIPT") > 0 Then
                            cusattr = Trim(ds1.Rows(0).Item(cusattr) & "")
                            cusattr = fndecript(cusattr, "DECRYPT_KEY_PLACEHOLDER")
                            msgcont = msgcont & "<key>" & UCase(ds.Rows(i).Item("AMI_HQ_TAG")) & "</key>"
                            msgcont = msgcont & "<value>" & HttpUtility.HtmlEncode(cusattr) & "</value>"
                        Else
                            ' When the result has no column with that caption, the entry is
                            ' written as an empty <entry></entry>.
                            If checkCol(ds1, cusattr) Then
                                msgcont = msgcont & "<key>" & UCase(ds.Rows(i).Item("AMI_HQ_TAG")) & "</key>"
                                ' CONTACT_TEL is kept as text so numeric formatting cannot alter
                                ' it; for example, "0123" would otherwise become 123.
                                If IsNumeric(ds1.Rows(0).Item(cusattr)) And UCase(ds.Rows(i).Item("AMI_HQ_TAG")) <> "CONTACT_TEL" Then

                                    ' Whole numbers are written without decimals, so 12.0 becomes
                                    ' 12; other numbers are rounded to two places, so 3.14159
                                    ' becomes 3.14.
                                    If ds1.Rows(0).Item(cusattr) = Int(ds1.Rows(0).Item(cusattr)) Then
                                        msgcont = msgcont & "<value>" & Int(ds1.Rows(0).Item(cusattr)) & "</value>"
                                    Else
                                        msgcont = msgcont & "<value>" & Math.Round(CDbl(ds1.Rows(0).Item(cusattr)), 2) & "</value>"
                                    End If
                                Else
                                    ' DBNull becomes an empty value, and text is HTML-encoded so
                                    ' it cannot break the surrounding XML.
                                    msgcont = msgcont & "<value>" & HttpUtility.HtmlEncode(IIf(IsDBNull(ds1.Rows(0).Item(cusattr)), "", ds1.Rows(0).Item(cusattr))) & "</value>"
                                End If
                            End If
                        End If
                        msgcont = msgcont & "</entry>"

                    Next
                    msgcont = msgcont + "</attributeValue>"
                    ' The finished fragment is handed back only through the shared alertsxmlstr.
                    alertsxmlstr = msgcont
                End If
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "generatormsg", True, "")
        Finally
            ds = Nothing
            ds1 = Nothing
        End Try
    End Sub
    Public Function get_SMSTYPEID(ByVal CONDITION As String) As Integer
        Try
            ' The function returns 0 both when no TAS_NAME matches and when the lookup throws,
            ' since the 0 is assigned before anything else runs.
            get_SMSTYPEID = 0
            ' The search is an in-memory filter on DT_GetValues, with quotes doubled inside the
            ' filter literal; only the first match's TAS_ID is used.
            TMPROW = DT_GetValues.Select("TAS_NAME='" & Replace(CONDITION, "'", "''") & "'")
            If TMPROW.GetLength(0) <> 0 Then
                get_SMSTYPEID = TMPROW(0)("TAS_ID")
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsCommonParrser", "get_SMSTYPEID", True, "")
        End Try
    End Function
    ''' <summary>
    ''' Each PARMn of the configured query, quoted or not, becomes the parameter @PARMn, whose
    ''' value is the message's n-th field (parmValues).
    ''' </summary>
    Public Sub Getparm(ByVal parmvalue As String)
        ' The values are copied into an array so that index n - 1 matches PARMn.
        Dim values() As String = {parm1, parm2, parm3, parm4, parm5, parm6, parm7, parm8, parm9}
        parmValues = New Dictionary(Of String, Object)
        ' The whole query is upper-cased first, so "where id='parm1'" becomes "WHERE ID=@PARM1",
        ' and literals inside the query are upper-cased as well.
        parmvalue = System.Text.RegularExpressions.Regex.Replace(UCase(parmvalue), "'?PARM([1-9])'?", "@PARM$1")
        For n As Integer = 1 To 9
            ' All nine keys are always added, and an unset field becomes an empty string, so a
            ' query that uses any PARMn always finds its parameter.
            parmValues("@PARM" & n) = values(n - 1) & ""
        Next
        parmqvalue = parmvalue
    End Sub
End Class
