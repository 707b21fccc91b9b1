' Builds alert payloads, posts them as XML to a remote SMS service, and records the outcome,
' together with the HTTP helpers they use. CreateTrigger works out one amount for a detail code,
' wraps it in an sms XML element and posts it. SendBillAck parses an alert message through
' generatealert into CommonVariable.alertsxmlstr, posts it, writes a status to
' alert_product_notify and may also send mail. Both load the reply into the shared
' CommonVariable.cmn_xd before reading its status, set CommonVariable.IsserverActive from the
' reply, and send nothing unless CustId, PassCode and OrdNo are all set. WRequest and
' PingTrueserver append each exchange to WEBREQ.txt, with the passcode masked by MaskPasscode.
Imports System.Data.Odbc
Imports System.Net
Imports System.IO
Imports System.Threading
Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports MSXML2

Partial Friend Class clsProcess
    ''' <summary>
    ''' Computes one amount for dtlCode, posts it and returns True only when the reply's status is
    ''' "success". Codes 30, 31 and 5001 to 5003 use the accounts object, 5004 hands off entirely,
    ''' and any other code runs a query configured in ALERT_QRY_EXEC. An exception inside Try leaves
    ''' the result at its default, False. SH_ID is the TA_scheduler_lOG row that gets the failure
    ''' message.
    ''' </summary>
    Private Function CreateTrigger(ByVal SH_ID As Integer, ByVal hdrCode As Integer, ByVal dtlCode As Integer, Optional ByVal schedulerID As Integer = 0) As Boolean
        Dim SREQ As String
        Dim paramTable As New DataTable
        Dim paramName, fromTab, whereCond, audDB As String
        Dim resamt As Double
        Dim SXMLOUT As String
        Dim large As Boolean
        fromTab = "" : whereCond = "" : audDB = "" : SREQ = "" : large = True : Dim amountCaption As String = ""
        CommonVariable.alertsxmlstr = ""
        Try
            If dtlCode = 30 Then
                CreateAccObject()
                resamt = CommonVariable.AccountsDLL.GetRecdPaidAmount(1, Now.Date, "R", "", "", 0)
                amountCaption = "AMOUNT"

            ElseIf dtlCode = 31 Then
                CreateAccObject()
                resamt = CommonVariable.AccountsDLL.GetRecdPaidAmount(1, Now.Date, "P", "", "", 0)
                amountCaption = "AMOUNT"
            ElseIf dtlCode = 5001 Then
                CreateAccObject()
                ' The balance is passed through Val and its sign flipped, so a returned -2500 is
                ' sent as 2500 and 2500 is sent as -2500.
                resamt = Val(CommonVariable.AccountsDLL.GetGroupBalance(13, Now.Date)) * -1
                amountCaption = "AMOUNT"
            ElseIf dtlCode = 5002 Then
                CreateAccObject()
                resamt = Val(CommonVariable.AccountsDLL.GetGroupBalance(12, Now.Date)) * -1
                amountCaption = "AMOUNT"
            ElseIf dtlCode = 5003 Then
                CreateAccObject()
                resamt = CommonVariable.AccountsDLL.GetRecdPaidAmount(1, Now.Date, "E", "", "", 0)
                amountCaption = "AMOUNT"
            ElseIf dtlCode = 5004 Then
                ' This code returns sendAllPartyOutstndOverview's result directly and skips the
                ' XML post below.
                Return sendAllPartyOutstndOverview(SH_ID, schedulerID)
            Else
                ' Only the first matching row is used. With no row, resamt stays 0 and
                ' amountCaption stays empty, so the posted key is empty.
                paramTable = CommonVariable.SQLCONN.GetDataTable("Select * from ALERT_QRY_EXEC where AQE_ACD_ID=" & Val("" & dtlCode & "") & " and   AQE_PRODUCT_ID = " & CommonVariable.PRODUCTCODE)
                If paramTable.Rows.Count > 0 Then
                    paramName = Trim(paramTable.Rows(0).Item("AQE_COLUMN_NAME"))
                    amountCaption = Trim(paramTable.Rows(0).Item("AQE_COLUMN_CAPTION"))
                    fromTab = Trim(paramTable.Rows(0).Item("AQE_FROM_TAB"))
                    whereCond = Trim(paramTable.Rows(0).Item("AQE_WHERE_COND"))
                    ' A NULL AQE_AUD_DB counts as empty, which leaves the table name unqualified.
                    audDB = Trim(IIf(IsDBNull(paramTable.Rows(0).Item("AQE_AUD_DB")), "", paramTable.Rows(0).Item("AQE_AUD_DB")))
                    If paramName <> "" Then SREQ = " Select " & paramName & " "
                    If audDB <> "" Then
                        ' With an audit database name, the table is qualified as
                        ' audDB.dbo.fromTab. For example, AUD and SALES give " from AUD.dbo.SALES
                        ' ".
                        If large = True Then
                            'Get SREQ  If large is true
                            If audDB <> "" And fromTab <> "" Then SREQ = SREQ & " from " & audDB & ".dbo." & fromTab & " "
                        Else
                            If audDB <> "" And fromTab <> "" Then SREQ = SREQ & " from " & CommonVariable.AuditDBName & fromTab & " "
                        End If
                    Else
                        If large = True Then
                            If fromTab <> "" Then SREQ = SREQ & " from " & fromTab & " "
                        Else
                            If fromTab <> "" Then SREQ = SREQ & " from " & CommonVariable.dbname & "." & fromTab & " "
                        End If
                    End If
                    ' The configured condition is appended as stored, with nothing escaped or
                    ' checked.
                    If whereCond <> "" Then SREQ = SREQ & " where " & whereCond
                    ' SREQ is empty only when the column, table and condition are all empty. In
                    ' that case no query runs and the amount is 0.
                    If SREQ = "" Then
                        resamt = 0
                    Else
                        If CommonVariable.PRODUCTCODE = 1 Then
                            ' The whole query is upper-cased before the STRCONDB placeholder is
                            ' swapped for the fetch database name plus a dot, so string literals
                            ' in the condition are upper-cased as well.
                            SREQ = Replace(UCase(SREQ), "STRCONDB", CommonVariable.fetchDBName + ".")
                        End If
                        ' An empty or null query result comes out as 0 (Val of ""), and a
                        ' negative amount keeps its sign. Val stops at the first character that
                        ' is not numeric.
                        resamt = Val("" & CommonVariable.SQLCONN.GetValueFromTbl(SREQ, True, Nothing, 30))
                    End If
                End If

            End If

            If IsNumeric(resamt) = True Then
                ' Whole amounts lose their fraction and others round to two places, so 1500.0 is
                ' sent as 1500 and 1234.567 as 1234.57.
                If (resamt = Int(resamt)) Then
                    resamt = Int(resamt)
                Else
                    resamt = Math.Round(resamt, 2)
                End If
            End If

            ' The caption is upper-cased to form the key, and the amount is concatenated as text
            ' inside the value element.
            Dim GXML As String = "<sms><type>" & dtlCode & "</type>" & "<attributeValue><entry><key>" & UCase(amountCaption) & "</key><value>" & resamt & "</value></entry></attributeValue></sms>"
            Dim path As String
            ' Without the three credentials, no request is made and the function returns False.
            If CommonVariable.CustId <> 0 And CommonVariable.PassCode <> "" And CommonVariable.OrdNo <> "" Then
                path = CommonVariable.TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CommonVariable.CustId & "&passcode=" & CommonVariable.PassCode & "&orderno=" & CommonVariable.OrdNo

                SXMLOUT = WRequest(path, "POST", GXML)
                ' WRequest returns text starting "error occurred:" when its request throws, so
                ' this branch catches transport failures before any XML parse.
                If SXMLOUT.ToString.StartsWith("error") Then
                    CommonVariable.IsserverActive = False
                    ErrorHandler.WriteErrorLog(SXMLOUT.ToString.ToLower, False, "clsProcess", "CreateTrigger")
                    Return False
                ElseIf SXMLOUT.ToString.Contains("not active") Then
                    ' The server is marked inactive and the reply is logged, but control still
                    ' falls through to the status checks below.
                    CommonVariable.IsserverActive = False
                    CommonVariable.cmn_xd.LoadXml(SXMLOUT)
                    Dim strErrMsg As String
                    strErrMsg = CommonVariable.clsprs.getXMLValue("message")
                    ErrorHandler.WriteErrorLog(SXMLOUT.ToString.ToLower, True, "clsProcess", "CreateTrigger", True)
                Else
                    CommonVariable.IsserverActive = True
                End If

                ' An empty reply, which WRequest returns for a non-200 success code, makes LoadXml
                ' throw, and that lands in the Catch.
                CommonVariable.cmn_xd.LoadXml(SXMLOUT)
                If getXMLValue("status") = "success" Then
                    CreateTrigger = True
                    Return True
                ElseIf getXMLValue("status") = "failed" Then
                    ' Single quotes in the message are doubled so it fits inside the SQL string
                    ' literal.
                    CommonVariable.SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_DETAIL = '" & Replace(CStr(getXMLValue("message")), "'", "''") & "' WHERE ASL_ID = " & SH_ID)
                    CreateTrigger = False
                    Return False
                Else
                    ErrorHandler.WriteErrorLog(getXMLValue("message").ToString, False, "clsProcess", "CreateTrigger")
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ' This one message clears every row of Ta_orderno and, if showAlert.exe exists in the
            ' application folder, launches it with a quoted message, a quoted title and two
            ' trailing 1 arguments. Any other exception is only logged.
            If ex.Message.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno")
                If System.IO.File.Exists(CommonVariable.STR_MYAPP_PATH + "\showAlert.exe") = True Then
                    Call Shell(Chr(34) & CommonVariable.STR_MYAPP_PATH + "\showAlert.exe" & Chr(34) & Chr(32) & Chr(34) + "The username and passcode did not match so please configure TACC service again." & Chr(34) + Chr(32) + Chr(34) + " EvveVo TACC " + Chr(34) + Chr(32) + "1" & Chr(32) & "1")
                End If
            Else
                ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "CreateTrigger")
            End If
        Finally
            paramTable = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sends the alert built from apnmessage and records the result on the alert_product_notify row
    ''' aid through con. The function value is set to True first and nothing lowers it, so callers
    ''' get True on every path. The real outcome is stored in apn_status: C with "Success", F for an
    ''' empty alert, a disabled SMS option or a failed reply, and B when SMS is blocked.
    ''' </summary>
    Private Function SendBillAck(ByVal apnmessage As String, ByVal Id As Integer, ByVal apntranyear As String, ByVal aid As Long, ByVal con As classConnection) As Boolean
        Dim Strurl As String
        Dim sParam As String
        Dim SXMLOUT As String
        Dim msgcode As String
        Try
            SendBillAck = True
            CommonVariable.alertsxmlstr = ""
            ' The message is parsed only when it contains a closing ALERTS tag. Otherwise
            ' alertsxmlstr stays as cleared above, and the empty-alert check records F.
            If InStr(apnmessage, "</ALERTS>") <> 0 Then
                generatealert(apnmessage)
            End If

            If CommonVariable.alertsxmlstr = "" Then
                con.ExecuteQry("update alert_product_notify set apn_status='F',apn_complete_time=getdate(),APN_ALERT_ID=" & CommonVariable.PalertId & ",APN_DELIVERY_DESC='Query returned empty record set' where aid=" & aid & "")
                Exit Function
            End If

            ' When any credential is missing, nothing is sent and the row is left untouched.
            If CommonVariable.CustId <> 0 And CommonVariable.PassCode <> "" And CommonVariable.OrdNo <> "" Then
                Strurl = CommonVariable.TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CommonVariable.CustId & "&passcode=" & CommonVariable.PassCode & "&orderno=" & CommonVariable.OrdNo
                sParam = "<sms>" & CommonVariable.alertsxmlstr & "</sms>"
                msgcode = ""
                If CommonVariable.ISSMSEnabled = 1 Then
                    ' The per-alert SMS switch, looked up by CommonVariable.PalertId, is checked
                    ' only after the global ISSMSEnabled flag.
                    If get_SMSactiveSts(CommonVariable.PalertId) <> 0 Then
                        SXMLOUT = WRequest(Strurl, "POST", sParam)

                        If SXMLOUT.ToString.StartsWith("error") Then
                            CommonVariable.IsserverActive = False
                            ' Exit Function here also skips the email step below.
                            ErrorHandler.WriteErrorLog(SXMLOUT.ToString.ToLower, False, "clsProcess", "SendBillAck")
                            Exit Function
                        ElseIf SXMLOUT.ToString.Contains("not active") Then
                            ' This branch finishes with an End statement, which stops the whole
                            ' application instead of returning.
                            CommonVariable.IsserverActive = False
                            CommonVariable.cmn_xd.LoadXml(SXMLOUT)
                            Dim strErrMsg As String
                            strErrMsg = CommonVariable.clsprs.getXMLValue("message")
                            ErrorHandler.WriteErrorLog(strErrMsg, False, "clsProcess", "SendBillAck")
                            End
                        Else
                            CommonVariable.IsserverActive = True
                        End If

                        CommonVariable.cmn_xd.LoadXml(SXMLOUT)
                        If getXMLValue("status") = "success" Then
                            con.ExecuteQry("update alert_product_notify set apn_status='C',apn_complete_time=getdate(),APN_ALERT_ID=" & CommonVariable.PalertId & ",APN_DELIVERY_DESC='Success' where aid=" & aid & "")
                        ElseIf getXMLValue("status") = "failed" Or getXMLValue("status") = "error" Then
                            ' Both "failed" and "error" replies are stored as F with the server's
                            ' message, its quotes doubled for SQL. Any other status is only
                            ' logged, and the row keeps its status.
                            con.ExecuteQry("update alert_product_notify set apn_status='F',apn_complete_time=getdate(),APN_ALERT_ID=" & CommonVariable.PalertId & ",APN_DELIVERY_DESC='" & Replace(CStr(getXMLValue("message")), "'", "''") & "' where aid=" & aid & "")
                        Else
                            ErrorHandler.WriteErrorLog(getXMLValue("message").ToString, False, "clsProcess", "SendBillAck")
                        End If
                    Else
                        ''IF SMS ALERTS NOT ACTIVE MAKE APN_STATUS AS F
                        con.ExecuteQry("update alert_product_notify set apn_status='F',apn_complete_time=getdate(),APN_ALERT_ID=" & CommonVariable.PalertId & ",APN_DELIVERY_DESC='Disabled option' where aid=" & aid & "")
                    End If

                    ' Mail is tried after the SMS step whatever its reply was, as long as the
                    ' per-alert email switch and ISEmailEnabled are both on. The same alert XML is
                    ' wrapped in an A element.
                    If get_EMAILactiveSts(CommonVariable.PalertId) <> 0 And CommonVariable.ISEmailEnabled = 1 Then
                        Send_Mail(CommonVariable.PalertId, "<A>" & CommonVariable.alertsxmlstr & "</A>")
                    End If
                Else
                    con.ExecuteQry("update alert_product_notify set apn_status='B',apn_complete_time=getdate(),APN_ALERT_ID=" & CommonVariable.PalertId & ",APN_DELIVERY_DESC='SMS blocked as the user diasbled SMS Configuration. ' where aid=" & aid & "")
                End If

            End If
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "SendBillAck")
        Finally
            CommonVariable.cmn_nod = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Feeds data to an MSXML SAX reader, with a clsCommonparser instance as the content handler.
    ''' The handler is late-bound through Object and gets a back-reference to the reader through
    ''' ReaderCtrl before parsing starts. Parse errors are logged and not rethrown. The roi and
    ''' tranyear parameters are not read.
    ''' </summary>
    Private Sub generatealert(ByVal data As String, Optional ByVal roi As Integer = 0, Optional ByVal tranyear As String = "")
        Dim handler As Object
        Dim reader As New SAXXMLReader30
        Try
            handler = New clsCommonparser
            With reader
                .contentHandler = handler
                handler.ReaderCtrl = reader
                .parse(data)
            End With
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "generatealert")
        Finally
            reader = Nothing : handler = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Sends a bodyless request to the URL in msg (GET by default, with ContentLength 0) and
    ''' returns the response text. On any exception it returns "error occurred: " followed by the
    ''' message, the same prefix WRequest uses.
    ''' </summary>
    Public Function PingTrueserver(ByVal msg As String, Optional ByVal webreqtype As String = "GET") As String

        Dim request As System.Net.HttpWebRequest = Nothing
        Dim sr As IO.StreamWriter
        Dim responseStream As IO.StreamWriter = Nothing
        Dim response As System.Net.HttpWebResponse
        Dim responseString As String = Nothing
        Dim textvalues As New ArrayList()
        Dim strFilePath As String = String.Empty
        Dim tempString As String = "something"
        Try
            request = TryCast(System.Net.WebRequest.Create(msg), System.Net.HttpWebRequest)

            request.Method = webreqtype
            request.ServicePoint.Expect100Continue = False
            request.ContentType = "application/xml"
            request.ContentLength = 0
            request.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.9.2.6) Gecko/20100625 Firefox/3.6.6 GTB7.1 ( .NET CLR 3.5.30729; .NET4.0E)"

            request.KeepAlive = True
            If request Is Nothing Then
                Throw New System.NullReferenceException("request is not a http request")
            End If

            request.ServicePoint.Expect100Continue = False
            'Return the response
            response = CType(request.GetResponse(), System.Net.HttpWebResponse)


            ' The reader closes the stream when its Using block ends, so the full body is already
            ' read by the time the response is closed.
            Using stream As IO.Stream = response.GetResponseStream()
                Using reader As StreamReader = New StreamReader(stream)
                    responseString = reader.ReadToEnd()
                End Using
                stream.Dispose()
            End Using
            PingTrueserver = responseString

            ' The log is opened in append mode, and the request URL is written with its passcode
            ' masked.
            sr = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\WEBREQ.txt", True)
            sr.WriteLine("Req = " & MaskPasscode(msg) & "  == Res=" & responseString)

            sr.Close()

            response.Close()
            PingTrueserver = responseString
            request = Nothing
        Catch ex As Exception
            sr = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\WEBREQ.txt", True)
            responseString = "error occurred: " & ex.Message
            PingTrueserver = responseString
            sr.Close()
        Finally
            response = Nothing
            request = Nothing
            responseStream = Nothing
            sr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends URL with method and returns the body of a 200 reply, or an empty string for any other
    ''' status GetResponse does not throw on. POSTdata is encoded as ASCII, so non-ASCII characters
    ''' go out as '?'. The Timeout of 6000000 ms is 100 minutes.
    ''' </summary>
    Public Function WRequest(ByVal URL As String, ByVal method As String, ByVal POSTdata As String, Optional ByVal accepttype As String = "*/*") As String
        Dim responseText As String = ""
        Dim encoding As New System.Text.ASCIIEncoding
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim reader As StreamReader
        Dim data As Byte()
        Dim requestWriter As Stream
        Dim sw As StreamWriter
        Try
            ' Create the web request  
            request = DirectCast(HttpWebRequest.Create(URL), HttpWebRequest)
            request.Accept = accepttype
            request.AllowAutoRedirect = True
            request.UserAgent = "http_requester/0.1"

            request.Timeout = 6000000
            request.Method = method
            request.ServicePoint.Expect100Continue = False
            If request.Method = "POST" Then
                ' With the default accepttype, the body is labelled application/xml. Otherwise the
                ' accept type also becomes the content type.
                request.ContentType = IIf(accepttype = "*/*", "application/xml", accepttype)

                data = encoding.GetBytes(POSTdata)
                ' ContentLength must be set before GetRequestStream, because the header cannot
                ' change once the stream is open.
                request.ContentLength = data.Length
                requestWriter = request.GetRequestStream()
                requestWriter.Write(data, 0, data.Length)
                requestWriter.Close()

            End If
            response = DirectCast(request.GetResponse(), HttpWebResponse)


            If response.StatusCode = HttpStatusCode.OK Then
                reader = New StreamReader(response.GetResponseStream())
                responseText = reader.ReadToEnd()
            End If
            sw = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\WEBREQ.txt", True)
            sw.WriteLine("URL = " & MaskPasscode(URL) & "  :: POST DATA = " & POSTdata & "  :: Res=" & responseText)

            sw.Close()

            response.Close()
            WRequest = responseText
        Catch ex As Exception
            ' Callers test for this prefix with StartsWith("error") to tell transport failures
            ' from service replies.
            responseText = "error occurred: " & ex.Message
            sw = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\WEBREQ.txt", True)
            sw.WriteLine("URL = " & MaskPasscode(URL) & "  :: POST DATA = " & POSTdata & "  :: Error Res=" & responseText)
            WRequest = responseText
            sw.Close()
        Finally
            ' Closing the response also closes its reader, and frees the connection after an error.
            If response IsNot Nothing Then response.Close()
            request = Nothing
            response = Nothing
            responseText = Nothing
            sw = Nothing
            encoding = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Replaces whatever follows "passcode=" up to the next &amp; or the end, ignoring case. For
    ''' example, "?service_user_id=5&amp;passcode=xyz&amp;orderno=9" becomes
    ''' "?service_user_id=5&amp;passcode=***&amp;orderno=9". Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function MaskPasscode(ByVal text As String) As String
        If text Is Nothing Then Return text
        Return Regex.Replace(text, "(passcode=)[^&]*", "$1***", RegexOptions.IgnoreCase)
    End Function


End Class
