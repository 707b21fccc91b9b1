' Registers this outlet with a remote service, polls it for configuration changes and uploads
' master-table rows to it as XML. CheckVerification and CheckNewupadte each send a GET, detect
' failure strings, parse the reply into the shared cmn_xd document and read fields through
' getXMLValue; on success they download settings. UploadMasters reads TA_MASTERS_LIST, selects
' each master's rows by database timestamp and serial number, and passes XML batches to sendXML.
' sendXML posts each batch and returns True only on a "success" status. IsserverActive records the
' server's reachability, and Active_Status_Update refreshes the row that CheckVerification's
' one-minute test reads.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Friend Class clsProcess

    ''' <summary>
    ''' Returns True only when the server reports "inprogress" and False when a recent active row
    ''' exists. Every other path, including a successful registration that leaves through Exit Try,
    ''' ends with the Boolean default of False.
    ''' </summary>
    Public Function CheckVerification() As Boolean
        Try

            Try
                ' SQL Server's DATEDIFF counts minute boundaries crossed, so "<1" matches only
                ' rows updated in the current clock minute. For example, a row updated at 10:00:59
                ' and checked at 10:01:00 gives 1 and is not counted.
                If SQLCONN.GetValueFromTbl("select COUNT(*) from ta_orderno WHERE TAO_ACTIVE=1 AND DATEDIFF(minute,TAO_LAST_UPTIME,GETDATE())<1", True, Nothing, 30) = 0 Then

                    ' End terminates the whole process at once, so an order number of all zeros
                    ' stops the application after logging.
                    If OrdNo = "0000000000000000000" Then
                        ErrorHandler.WriteErrorLog("Please purchase RayMedi POS first", True, "", "Registration warning", False, "")
                        End
                    End If

                    Dim result As String = ""
                    Dim pingurl As String = ""

                    ' The two modes call different endpoints. Each value is URL-encoded so that
                    ' spaces or ampersands in the shop name or address stay inside their own query
                    ' parameter.
                    If checkmode = "NEW" Then
                        pingurl = TAserverPath + "/rest/registration/newsignup?orderno=" + Web.HttpUtility.UrlEncode(OrdNo) + "&shopname=" + Web.HttpUtility.UrlEncode(shopname) + "&outlettypename=" + Web.HttpUtility.UrlEncode(PRODUCT_NAME) + "&adressLine1=" + Web.HttpUtility.UrlEncode(address1) + "&adressLine2=" + Web.HttpUtility.UrlEncode(address2) + "&outletCity=" + Web.HttpUtility.UrlEncode(address3) + "&state=" + Web.HttpUtility.UrlEncode(statename)
                    ElseIf checkmode = "EXISTING" Then
                        pingurl = TAserverPath + "/rest/registration/outlet/status?orderno=" + Web.HttpUtility.UrlEncode(OrdNo) + "&shopname=" + Web.HttpUtility.UrlEncode(shopname) + "&userid=" + Web.HttpUtility.UrlEncode(mailid) + "&outlettypename=" + Web.HttpUtility.UrlEncode(PRODUCT_NAME)
                    End If

                    result = PingTrueserver(pingurl, "GET")

                    ' PingTrueserver reports failure as text starting with lowercase "error". The
                    ' server is marked inactive and the function returns False without parsing the
                    ' reply.
                    If result.ToString.StartsWith("error") Then
                        IsserverActive = False
                        ErrorHandler.WriteErrorLog(result.ToString.ToLower(), False, "clsProcess", "CheckVerification", False, "")
                        Exit Function
                    Else
                        ' A "not active" reply is still XML, so its message can be read and logged
                        ' before End stops the process.
                        If result.ToString.Contains("not active") Then
                            IsserverActive = False
                            cmn_xd.LoadXml(result)
                            Dim message As String = clsprs.getXMLValue("message")
                            ErrorHandler.WriteErrorLog(message, False, "clsProcess", "CheckVerification", False, "")
                            End
                        Else IsserverActive = True
                        End If
                    End If

                    ' The reply is loaded here so that the getXMLValue calls below read this
                    ' response rather than an earlier one.
                    cmn_xd.LoadXml(result)

                    If getXMLValue("status") = "success" Then

                        ' The value is converted implicitly to Long, so non-numeric text throws
                        ' and is handled by the Catch below.
                        Dim serviceuserid As Long = getXMLValue("serviceUserId")
                        Dim uniqueid As String = getXMLValue("username")
                        Dim passcode As String = getXMLValue("passcode")
                        ' The credentials are stored before the settings download, because
                        ' downloadsetting is passed CustId, which the stored credentials may set.
                        StoreServiceUserID(serviceuserid, uniqueid, passcode)
                        downloadsetting(CustId, True, "B", False, Nothing, False)
                        RunMode = "ACTIVENEW"
                        ShowAlert("Registration process completed.", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                        AddToStartUp()
                        Exit Try
                    ElseIf getXMLValue("status") = "inprogress" Then
                        Return True
                    Else
                        ErrorHandler.WriteErrorLog(getXMLValue("message").ToString, True, "clsProcess", "CheckVerification", True, "")
                    End If

                Else
                    Return False
                End If

            Catch ex As Exception
                ' The upper-cased comparison makes the match case-insensitive. Deleting every
                ' TA_ORDERNO row discards the stored registration, so the service has to be
                ' configured again.
                If ex.Message.ToUpper().Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                    SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                    If (System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe")) Then
                        ' Chr(34) wraps the path, the message and the title in quotes so that
                        ' their spaces stay inside single arguments for the helper program.
                        Shell(Chr(34) & STR_MYAPP_PATH & "\showAlert.exe" & Chr(34) & " " & Chr(34) & "The username and passcode did not match so please configure TACC service again." + Chr(34) + " " + Chr(34) + " EvveVo TACC " + Chr(34) + " " + "1 1", AppWinStyle.MinimizedFocus)
                    End If
                Else
                    ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "CheckVerification", True, "")
                End If
            End Try

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Polls the server for a configuration change and triggers a settings download when one is
    ''' reported. No path assigns a return value, so callers always receive False; the useful effect
    ''' is the download itself.
    ''' </summary>
    Public Function CheckNewupadte() As Boolean
        Try


            Dim getvalue_xmlcontent As String
            Try
                ' When the customer id, passcode or order number is missing, nothing is requested.
                If (Not (CustId = 0) And Not (PassCode = "") And Not (OrdNo = "")) Then

                    getvalue_xmlcontent = PingTrueserver(TAserverPath + "/rest/trans/check/configchange?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "GET")
                    If getvalue_xmlcontent.ToString.StartsWith("error") Then
                        IsserverActive = False
                        ErrorHandler.WriteErrorLog(getvalue_xmlcontent.ToString.ToLower(), False, "clsProcess", "CheckNewupadte", False, "")
                        Exit Function
                    Else
                        If getvalue_xmlcontent.ToString.Contains("not active") Then
                            IsserverActive = False
                            cmn_xd.LoadXml(getvalue_xmlcontent)
                            Dim message As String = clsprs.getXMLValue("message")
                            ErrorHandler.WriteErrorLog(message, False, "clsProcess", "CheckNewupadte", False, "")
                            End
                        Else IsserverActive = True
                        End If
                    End If

                    cmn_xd.LoadXml(getvalue_xmlcontent)

                    ' The status is lowercased first, so "YES" or "Yes" also triggers the
                    ' download. This call passes True as its fourth argument, whereas
                    ' CheckVerification passes False.
                    If getXMLValue("status").ToString.ToLower = "yes" Then
                        downloadsetting(CustId, True, "B", True, Nothing, False)
                    End If

                End If
            Catch ex As Exception
                ' Credential failures are handled as in CheckVerification: the stored order rows
                ' are deleted and the helper prompt is launched.
                If ex.Message.ToUpper().Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                    SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                    If (System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe")) Then
                        Shell(Chr(34) & STR_MYAPP_PATH & "\showAlert.exe" & Chr(34) & " " & Chr(34) & "The username and passcode did not match so please configure TACC service again." + Chr(34) + " " + Chr(34) + " EvveVo TACC " + Chr(34) + " " + "1 1", AppWinStyle.MinimizedFocus)
                    End If
                Else
                    ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "CheckNewupadte", True, "")
                End If

            End Try

        Finally

        End Try
    End Function

    ''' <summary>
    ''' FULL sends every row up to the current database timestamp. PERIODIC sends rows whose
    ''' timestamp is above the last recorded one, narrowed further by the edit-date and serial
    ''' filters. TTH_LAST_TIMESTAMP advances only after every master has been sent without error.
    ''' </summary>
    Public Sub UploadMasters(ByVal up_type As String, Optional ByVal showSuccessPopup As Boolean = False)
        Dim LastTimeStamp As Double
        Dim split_col() As String

        Dim dt As New DataTable
        Dim qy_cols As String = ""
        Dim slno_cond As String = ""
        Dim and_cond As String = ""
        Dim q_select As String
        Dim isSent As Boolean
        Dim mastername As String
        Dim newdt As New DataTable
        Dim wholerow As String
        Try


            If up_type = "FULL" Then
                ' FULL resets the header to a single row whose new timestamp is the current
                ' database timestamp; only rows at or below it are uploaded. The last timestamp
                ' is 0 until every master is uploaded, so after a failed FULL run the next
                ' periodic run sends every row again.
                SQLCONN.ExecuteQry("delete from TA_TIMPSTAMP_HDR", True, Nothing, 30000)
                ' @@dbts is the database's current rowversion value; adding 0 turns it into a
                ' number that can be held in a Double and compared in SQL text.
                LastTimeStamp = SQLCONN.GetValueFromTbl("select @@dbts+0", True, Nothing, 30)
                SQLCONN.ExecuteQry("insert into TA_TIMPSTAMP_HDR(TTH_LAST_TIMESTAMP,TTH_NEW_TIMESTAMP) values(0,@@dbts+0)", True, Nothing, 30000)
            ElseIf up_type = "PERIODIC" Then
                ' The new mark is taken before any rows are read. The query has no upper bound, so
                ' a row changed during the run is sent now and again in the next run.
                LastTimeStamp = SQLCONN.GetValueFromTbl("select TTH_LAST_TIMESTAMP FROM TA_TIMPSTAMP_HDR ", True, Nothing, 30)
                SQLCONN.ExecuteQry("UPDATE TA_TIMPSTAMP_HDR SET TTH_NEW_TIMESTAMP=@@dbts+0  ", True, Nothing, 30000)
            End If
            ' With migration on, every master except TML_ID 105 is processed, migration ones
            ' included. Otherwise captions starting with MIGRATION are excluded.
            If Migration_sts = True Then
                q_select = "select * from TA_MASTERS_LIST where TML_ID <>105 order by TML_ID"
            Else
                q_select = "select * from TA_MASTERS_LIST where TML_CAPTION not like('MIGRATION%')"
            End If

            dt = SQLCONN.GetDataTable(q_select, Nothing)
            For i As Integer = 0 To dt.Rows.Count - 1
                and_cond = ""
                slno_cond = ""
                mastername = dt.Rows(i).Item("TML_CAPTION").ToString.ToLower
                ' TML_COLUMN_LIST holds column names separated by "~~". Each name is both the
                ' DataRow column read and the XML tag written.
                split_col = Split(dt.Rows(i)("TML_COLUMN_LIST"), "~~")
                q_select = dt.Rows(i)("TML_COLUMN_QUERY")
                If up_type = "PERIODIC" Then
                    ' This keeps only rows whose edit column is null or 1900-01-01.
                    If Not IsDBNull(dt.Rows(i)("TML_EDIT_COLNAME")) Then
                        If Not Trim(dt.Rows(i)("TML_EDIT_COLNAME")) = "" Then and_cond = " and  isnull(" & dt.Rows(i)("TML_EDIT_COLNAME") & ",'19000101')='19000101'"
                    End If
                    If Not IsDBNull(dt.Rows(i)("TML_SLNO_COLUMNNAME")) And Not IsDBNull(dt.Rows(i)("TML_MAX_SLNO")) Then
                        ' Val makes the stored maximum numeric. For example, a TML_MAX_SLNO of 250
                        ' on column slno gives " and slno>250".
                        slno_cond = " and " & dt.Rows(i)("TML_SLNO_COLUMNNAME") & ">" & Val(dt.Rows(i)("TML_MAX_SLNO")) & ""
                    End If
                End If


                ' InStr returns 0 when the text is absent, so this branch sends migration masters
                ' in FULL mode with their query unfiltered.
                If up_type = "FULL" And Not InStr(UCase(dt.Rows(i)("TML_CAPTION")), "MIGRATION") = 0 And Migration_sts = True Then

                    q_select = q_select
                Else
                    If up_type = "FULL" Then
                        ' The query already counts as having a WHERE when "where" appears anywhere
                        ' in its text, in any case. For example, "select * from item" with a mark
                        ' of 5000 becomes "select * from item  where item.timestamp < = 5000".
                        q_select = q_select & IIf(Not InStr(LCase(q_select), "where") = 0, " and ", "  where ") + dt.Rows(i)("TML_MASTER_NAME") + ".timestamp < = " & LastTimeStamp & and_cond & slno_cond
                    ElseIf up_type = "PERIODIC" Then
                        q_select = q_select & IIf(Not InStr(LCase(q_select), "where") = 0, " and ", "  where ") + dt.Rows(i)("TML_MASTER_NAME") + ".timestamp > " & LastTimeStamp & and_cond & slno_cond
                    End If

                End If

                ' isSent is not set anywhere else in this method, so the serial update below
                ' depends only on TML_ID.
                isSent = False

                newdt = SQLCONN.GetDataTable(q_select, Nothing)

                ' The batch is built as <names><name><col>value</col></name></names>. For example,
                ' mastername "item" gives "<items><item><code>1</code></item></items>": the tags
                ' are lowercase, the values are sent as they are.
                wholerow = "<" & Trim(mastername) & "s>"
                For j As Integer = 0 To newdt.Rows.Count - 1
                    wholerow += "<" & Trim(mastername) & ">"
                    For s As Integer = 0 To split_col.Length - 1

                        ' A null value still gets an empty element, so every row carries every
                        ' listed tag.
                        If Not IsDBNull(newdt.Rows(j)(split_col(s))) Then
                            wholerow += "<" & LCase(split_col(s)) & ">" & XMlEncode(newdt.Rows(j)(split_col(s))) & "</" & LCase(split_col(s)) & ">"
                        Else
                            wholerow += "<" & LCase(split_col(s)) & "></" & LCase(split_col(s)) & ">"
                        End If

                    Next

                    wholerow += "</" & Trim(mastername) & ">"

                    If j <> 0 Then
                        ' Each row is appended before this test, so the first batch holds rows 0
                        ' to 300 and later batches hold 300 rows each. For example, with 650 rows,
                        ' rows 0–300 are sent at j=300, rows 301–600 at j=600, and rows 601–649
                        ' after the loop.
                        If j Mod 300 = 0 Then

                            wholerow += "</" & Trim(mastername) & "s>"
                            If wholerow <> "" Then
                                If Not sendXML(wholerow, dt.Rows(i)("TML_ID"), up_type, "NEW", mastername) Then
                                    ShowAlert("Issue occured in master sync. Please verify the Error log", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                                    ' Leaving here skips the timestamp update, so the next
                                    ' PERIODIC run starts from the old mark and sends these rows
                                    ' again.
                                    Exit Sub
                                End If
                                wholerow = ""
                                wholerow = "<" & Trim(mastername) & "s>"
                            End If

                        End If
                    End If
                Next

                ' The root tag is always closed and sent, so a master with no selected rows still
                ' posts an empty list such as "<items></items>".
                wholerow += "</" & Trim(mastername) & "s>"

                If wholerow <> "" Then
                    If Not sendXML(wholerow, dt.Rows(i)("TML_ID"), up_type, "NEW", mastername) Then
                        ShowAlert("Issue occured in master sync. Please verify theError log", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                        Exit Sub
                    End If
                    wholerow = ""
                End If

                If Not IsDBNull(dt.Rows(i)("TML_SLNO_COLUMNNAME")) Then
                    If UCase(dt.Rows(i)("TML_ID")) <> 8 And isSent = False Then
                        ' The current maximum serial is stored for the next PERIODIC filter.
                        ' TML_ID 8 is excluded from this update.
                        SQLCONN.ExecuteQry("UPDATE TA_MASTERS_LIST set TML_MAX_SLNO = (select max(" & dt.Rows(i)("TML_SLNO_COLUMNNAME") & ") from " & dt.Rows(i)("TML_MASTER_NAME") & ") where TML_ID=" & dt.Rows(i)("TML_ID") & "", True, Nothing, 30000)
                    End If
                End If
            Next
            ''''################update timestamp###################
            SQLCONN.ExecuteQry("UPDATE TA_TIMPSTAMP_HDR SET TTH_LAST_TIMESTAMP = TTH_NEW_TIMESTAMP", True, Nothing, 30000)
            ' The success alert appears only when showSuccessPopup is True.
            If showSuccessPopup Then
                ShowAlert("Masters uploaded to EvveVo Alert successfully", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
            End If
        Catch ex As Exception
            ' An exception leaves TTH_LAST_TIMESTAMP unchanged, so the next PERIODIC run covers
            ' the same rows.
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "uploadmasters", False, "")
        Finally
            dt = Nothing
            newdt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Posts one XML batch to an endpoint named after the lowercased master caption. When
    ''' credentials are missing, it returns False without posting, which makes UploadMasters alert
    ''' and stop.
    ''' </summary>
    Public Function sendXML(ByVal xml As String, ByVal mstcode As Integer, ByVal up_type As String, ByVal [TYPE] As String, ByVal tableName As String) As Boolean
        Dim returnMSG As String
        Try


            Try
                If (Not (CustId = 0) And Not (PassCode = "") And Not (OrdNo = "")) Then

                    returnMSG = WRequest(TAserverPath + "/rest/trans/upload/master/" & tableName & "?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "POST", xml, "*/*")
                    ' WRequest failures are matched on "Error" with a capital E. Unlike the GET
                    ' checks, the method continues to LoadXml, which throws on non-XML text, so
                    ' the Catch logs it and False is returned.
                    If returnMSG.ToString.StartsWith("Error") Then
                        IsserverActive = False
                        ErrorHandler.WriteErrorLog(returnMSG.ToString.ToLower, False, "clsProcess", "sendXML", False, "")
                    Else
                        ' A "Not active" reply is logged here, but the process keeps running and
                        ' the status below decides the result.
                        If returnMSG.ToString.Contains("Not active") Then
                            IsserverActive = False
                            cmn_xd.LoadXml(returnMSG)
                            Dim message As String = clsprs.getXMLValue("message")
                            ErrorHandler.WriteErrorLog(message, False, "clsProcess", "sendXML", True, "")
                        Else IsserverActive = True
                        End If
                    End If
                    cmn_xd.LoadXml(returnMSG)

                    ' Only a "success" status returns True; any other status has its message
                    ' logged.
                    If getXMLValue("status") = "success" Then
                        Return True
                    Else
                        ErrorHandler.WriteErrorLog(getXMLValue("message").ToString, False, "clsProcess", "sendXML", False, "")
                    End If

                    Return False
                Else
                    Exit Function
                End If

            Catch ex As Exception
                ' Any exception while posting or parsing is logged, and the function falls through
                ' to return False.
                ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "sendXML", False, "")
            End Try
        Finally
            returnMSG = Nothing
        End Try
    End Function

    Public Shared Function StrToByteArray(ByVal str As String) As Byte()
        ' UTF8Encoding.GetBytes returns the encoded bytes without a byte-order mark.
        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetBytes(str)
    End Function

    Public Sub Active_Status_Update(ByVal sts As Integer)
        Try
            ' TAO_LAST_UPTIME is set to the database's current time, so calling this with 1 keeps
            ' CheckVerification returning False for the rest of that minute. Doubling single
            ' quotes keeps a system name containing an apostrophe inside the SQL string literal.
            SQLCONN.ExecuteQry("update TA_orderno Set TAO_ACTIVE =" & sts & ",TAO_LAST_UPTIME=getdate() where TAO_SYSTEMNAME='" & Replace(SG_sytemName, "'", "''") & "'", True, Nothing, 30000)

        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "Active_Status_Update", False, "")
        End Try
    End Sub

End Class
