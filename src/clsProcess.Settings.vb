Imports MSXML2
Imports System.IO
Partial Friend Class clsProcess
    ''' <summary>
    ''' Replaces the whole TA_SETTINGSLIST table with the config entries of a configlist XML
    ''' document, one row per config element. It then stamps every row with the document's
    ''' configDateTime when that element is present.
    ''' </summary>
    Public Sub StoreSettings(ByVal xml As String)
        Dim oDt As New DataTable
        Dim cnt, qCnt As Integer
        Dim rNode As IXMLDOMElement
        Dim node As IXMLDOMElement = Nothing
        Dim subNode As IXMLDOMElement
        Dim ID, name, Desc, status, CompCode As String
        Dim o As New DOMDocument
        ID = ""
        name = ""
        Desc = ""
        status = ""
        CompCode = ""
        Try
            cnt = 1
            ' resolveExternals is turned off before loadXML, so the parser does not fetch external
            ' DTDs or entities named in the document.
            o.resolveExternals = False
            If False = o.loadXML(xml) Then
                ErrorHandler.WriteErrorLog("Not a valid XML: " & Err.Description, False, "clsProcess", "StoreSettings", False, "")
                ' This exception is caught by the method's own Catch, so a bad document is logged
                ' twice and the caller sees a normal return with the table untouched.
                Throw New Exception("Not a valid XML:" & Err.Description)
            End If
            ' A reply whose first node is ERROR_INFO is shown in a message box, and nothing is
            ' deleted or written.
            If o.firstChild.nodeName = "ERROR_INFO" Then
                MsgBox(" Xml Error " & xml, 1000)
                Exit Sub
            End If

            rNode = o.selectSingleNode("configlist")
            ' The table is emptied before the loop. If configlist is missing, rNode is Nothing and
            ' the next line throws into the Catch, leaving the table empty. An insert failing
            ' midway leaves only the rows written so far.
            SQLCONN.ExecuteQry("delete from TA_SETTINGSLIST", True, Nothing, 30000)
            For Each node In rNode.childNodes
                ' Only the config element's name is trimmed and lower-cased. The child names
                ' matched below must already be exactly lower case.
                If Trim(LCase(node.baseName)) = "config" Then
                    ' qCnt moves through childNodes in step with subNode, so node.childNodes(qCnt)
                    ' is the same element as subNode.
                    qCnt = 0
                    ' ID, name, Desc, status and CompCode are not reset for each config. A config
                    ' without, say, a desc child is inserted with the previous config's
                    ' description.
                    For Each subNode In node.childNodes
                        Select Case node.childNodes(qCnt).baseName
                            Case "id"
                                ID = Replace(node.childNodes(qCnt).text, "'", "''")
                            Case "name"
                                name = Replace(node.childNodes(qCnt).text, "'", "''")
                            Case "desc"
                                Desc = Replace(node.childNodes(qCnt).text, "'", "''")
                            Case "status"
                                status = Replace(node.childNodes(qCnt).text, "'", "''")
                            Case "companycode"
                                CompCode = Replace(node.childNodes(qCnt).text, "'", "''")
                        End Select
                        qCnt = qCnt + 1
                    Next
                    SQLCONN.ExecuteQry("INSERT INTO TA_Settingslist (TAS_Id,TAS_name,TAS_Description,TAS_status,TAS_COMPANYCODE) VALUES('" & ID & "','" & name & "','" & Desc & "','" & status & "','" & CompCode & "')", True, Nothing, 30000)
                End If
            Next
            ' The date is applied by an UPDATE with no WHERE clause, so every row in the table
            ' gets the same value.
            rNode = o.selectSingleNode("configlist/configDateTime")
            If rNode IsNot Nothing Then
                SQLCONN.ExecuteQry("UPDATE TA_SETTINGSLIST SET TAS_CONFIG_DATE ='" & Replace(rNode.text, "'", "''") & "'", True, Nothing, 30000)
            End If
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "StoreSettings", False, "")
        Finally
            o = Nothing
            oDt = Nothing
            o = Nothing
            node = Nothing
            subNode = Nothing
            rNode = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds TA_SCHEDULER from a triggerDatas document. Every schedule is disabled first, then
    ''' each trigger's perform and time lists are expanded into one row per pair, which is either
    ''' inserted or re-enabled. Rows not named in the document stay disabled, and SchedulerTrigger
    ''' reads only enabled rows.
    ''' </summary>
    Public Sub StoreTriggerSettings(ByVal xml As String)
        Dim oDt As New DataTable
        Dim cnt As Integer
        Dim rNode As IXMLDOMElement
        Dim node As IXMLDOMElement
        Dim subNode As IXMLDOMElement
        Dim sendtingsID, sID As String
        Dim o As New DOMDocument
        Dim perform As String()
        Dim hdrID, perforval, id, type, triggerdate, ts, triggerTimes, tss As String
        sendtingsID = ""
        sID = ""
        ts = ""
        triggerdate = ""
        perform = Nothing
        perforval = ""
        type = ""
        triggerTimes = ""
        hdrID = ""
        id = ""
        tss = ""
        Try
            cnt = 1
            o.resolveExternals = False
            If False = o.loadXML(xml) Then
                ' Err.Raise carries the parser's code and reason into the Catch below. There it is
                ' logged, and the method returns without changing TA_SCHEDULER.
                Err.Raise(o.parseError.errorCode, , o.parseError.reason)
            End If
            If o.firstChild.nodeName = "ERROR_INFO" Then
                MsgBox(" Xml Error " & xml, 1000)
                Exit Sub
            End If
            rNode = o.selectSingleNode("triggerDatas")
            SQLCONN.ExecuteQry("update ta_scheduler set as_enabled = 0", True, Nothing, 30000)
            For Each node In rNode.childNodes
                If Trim(node.baseName).ToLower = "trigger" Then
                    ' perforval and tss start with a comma, so Split yields a leading empty item,
                    ' which the check below skips. A second perform or triggerTime element is
                    ' appended with no separator between the two texts.
                    perforval = ","
                    tss = ","
                    cnt = 0
                    For Each subNode In node.childNodes
                        ' As in StoreSettings, date, hdrid, id and type are not reset for each
                        ' trigger, so a missing child reuses the previous trigger's value.
                        Select Case node.childNodes(cnt).baseName
                            Case "date"
                                triggerdate = Replace(node.childNodes(cnt).text, "'", "''")
                            Case "hdrid"
                                hdrID = Replace(node.childNodes(cnt).text, "'", "''")
                            Case "id"
                                id = Replace(node.childNodes(cnt).text, "'", "''")
                            Case "perform"
                                perforval += Replace(node.childNodes(cnt).text, "'", "''")
                            Case "type"
                                type = Replace(node.childNodes(cnt).text, "'", "''")
                            Case "triggerTime"
                                tss += Replace(node.childNodes(cnt).text, "'", "''")
                        End Select
                        cnt = cnt + 1
                    Next
                End If
                ' This expansion sits outside the trigger check and runs for every child of
                ' triggerDatas. Before the first trigger, perforval is empty and nothing is
                ' written. After a trigger, a non-trigger child repeats that trigger's updates.
                Dim performList() As String = Split(perforval, ",")
                For i = 0 To performList.Length - 1
                    Dim timeList() As String = Split(tss, ",")
                    For j = 0 To timeList.Length - 1
                        ' Example: perform "1,3" with triggerTime "09.30,18.00" gives four pairs,
                        ' (1, 09:30), (1, 18:00), (3, 09:30) and (3, 18:00), and each pair becomes
                        ' one row.
                        If performList(i) <> "" And timeList(j) <> "" Then
                            ' Dots become colons, so "09.30" is stored as "09:30", the HH:mm form
                            ' that SchedulerTrigger splits at the colon.
                            timeList(j) = Replace(timeList(j), ".", ":")
                            ' A row is identified by type, perform, time and detail id together. A
                            ' new pair is inserted with AS_CMP_CODE 1. An existing one is
                            ' re-enabled, and its header id and date are refreshed.
                            If SQLCONN.GetValueFromTbl("select count(*) from TA_SCHEDULER where AS_TYPE = '" & type & "'and AS_PERFORM ='" & performList(i) & "' and AS_TIME ='" & timeList(j) & "' and  AS_ACD_ID = '" & id & "'", True, Nothing, 30) = 0 Then
                                SQLCONN.ExecuteQry("INSERT INTO TA_SCHEDULER (AS_ACH_ID,AS_ACD_ID,AS_TYPE,AS_PERFORM,AS_ENABLED,AS_DATE,AS_TIME,AS_CMP_CODE ) VALUES('" & hdrID & "','" & id & "','" & type & "','" & performList(i) & "',1,'" & triggerdate & "','" & timeList(j) & "',1)", True, Nothing, 30000)
                            Else
                                SQLCONN.ExecuteQry("update TA_SCHEDULER set AS_ACH_ID = '" & hdrID & "',AS_TYPE = '" & type & "',AS_PERFORM ='" & performList(i) & "',AS_ENABLED = 1,AS_DATE = '" & triggerdate & "',AS_TIME ='" & timeList(j) & "',AS_CMP_CODE =1 where AS_ACD_ID = '" & id & "' and AS_TYPE = '" & type & "'and AS_PERFORM ='" & performList(i) & "' and AS_TIME ='" & timeList(j) & "'", True, Nothing, 30000)
                            End If
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "StoreTriggerSettings", False, "")
        Finally
            o = Nothing
            oDt = Nothing
            o = Nothing
            node = Nothing
            subNode = Nothing
            rNode = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Sets the fixed look of the desktop alert. ShowAlert overrides AutoCloseDelay, AutoClose and
    ''' the caption colour and size on every call.
    ''' </summary>
    Public Sub Initialize_alert()
        Alerter.Style = Infragistics.Win.Misc.DesktopAlertStyle.Office2007
        Alerter.ImageSize = New Size(0, 0)
        Alerter.CaptionAreaImageSize = New Size(0, 0)
        Alerter.MultipleWindowDisplayStyle = Infragistics.Win.Misc.MultipleWindowDisplayStyle.Tiled
        ' The delay is in milliseconds, so 7000 is seven seconds, until the first ShowAlert call
        ' replaces it.
        Alerter.AutoCloseDelay = 7000
        Alerter.AnimationSpeed = Infragistics.Win.Misc.AnimationSpeed.Fast
        Alerter.AutoClose = Infragistics.Win.DefaultableBoolean.True
        Alerter.AllowMove = Infragistics.Win.DefaultableBoolean.False
        Alerter.AnimationScrollDirectionAutoClose = Infragistics.Win.Misc.AnimationScrollDirection.LeftToRight
        Alerter.AnimationScrollDirectionShow = Infragistics.Win.Misc.AnimationScrollDirection.LeftToRight
        Alerter.CaptionAreaAppearance.BackColor = Color.LightGreen
        Alerter.CaptionAppearance.FontData.SizeInPoints = 11
        Alerter.TextAppearance.FontData.SizeInPoints = 10
        Alerter.Opacity = 0.9
    End Sub
    Public Sub ShowAlert(ByVal msg As String, Optional ByVal Caption As String = "EvveVo TACC service", Optional ByVal Alrt_Auto_close As Infragistics.Win.DefaultableBoolean = Infragistics.Win.DefaultableBoolean.True, Optional ByVal cap_color_red As Boolean = False)
        showInfo.Caption = Caption
        showInfo.Text = msg

        ' The alert is shown only when the DEMOMODE sequence value is not 1. For product code 1,
        ' the sequence table is read through a database prefix.
        If SQLCONN.GetValueFromTbl("select msqm_tran_slno from " & IIf(PRODUCTCODE = 1, "raymedi..", "") & "med_seq_mast where msqm_tran_type = 'DEMOMODE'", True, Nothing, 30) <> 1 Then
            ' Passing Default sets a delay of 0, and any other value sets 2500 ms, replacing the
            ' 7000 from Initialize_alert.
            If Alrt_Auto_close = Infragistics.Win.DefaultableBoolean.Default Then
                Alerter.AutoCloseDelay = 0
            Else
                Alerter.AutoCloseDelay = 2500
            End If
            Alerter.AutoClose = Alrt_Auto_close
            ' The red caption is drawn at 15 points. The else branch restores green at 9 points,
            ' so a red alert does not carry over to the next call.
            If cap_color_red Then
                Alerter.CaptionAreaAppearance.BackColor = Color.Red
                Alerter.CaptionAreaAppearance.FontData.SizeInPoints = 15
            Else
                Alerter.CaptionAreaAppearance.BackColor = Color.LightGreen
                Alerter.CaptionAreaAppearance.FontData.SizeInPoints = 9
            End If
            ' DoEvents before and after Show lets pending window messages be processed around
            ' displaying the alert.
            Application.DoEvents()
            Alerter.Show(showInfo)
            Application.DoEvents()
        End If

    End Sub
    Public Sub AddToStartUp()
        Try
            ' A value under the current user's Run key makes Windows start the program at that
            ' user's logon. If the key cannot be opened, regKey is Nothing and the resulting
            ' exception is logged.
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                regKey.SetValue("RayMediTACC", STR_MYAPP_PATH & "\RayMediTACC.exe")
            End Using

        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "AddToStartUp", False, "")
        End Try
    End Sub
    Public Sub deactivate()
        Try
            Dim msgresult As MsgBoxResult = MsgBox("Do you really want to deactivate EvveVo Alert in this outlet?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, AppTitle)
            If msgresult = MsgBoxResult.Ok Then
                ' Passing False to DeleteValue means no exception when the value is already
                ' absent.
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True).DeleteValue("RayMediTACC", False)
                ' Every Ta_orderno row is removed, the same clearing that CreateTrigger does when
                ' the server rejects the credentials.
                SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                If IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                    ' showAlert.exe is started without waiting, and End then stops the whole
                    ' process at once. Choosing Cancel leaves the registry and table unchanged.
                    Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" ""TACC service successfully deactivated in this outlet"" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus, False, -1)
                End If
                End
            End If
        Catch ex As System.Exception
            ErrorHandler.WriteErrorLog(ex.Message, False, "clsProcess", "deactivate", False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Product codes 3 and 5 get both reminders, code 1 gets neither, and any other code gets only
    ''' the customer reminder.
    ''' </summary>
    Public Sub DailyAlertRemainder()
        If PRODUCTCODE = 3 Or PRODUCTCODE = 5 Then
            AMC_remaind()
        End If
        If PRODUCTCODE <> 1 Then
            CustomerRemainder()
        End If
    End Sub
    ''' <summary>
    ''' Sends one SMS request per asset whose AMC ends exactly one month from today. Nothing is
    ''' queried unless an AMCREM message type is configured.
    ''' </summary>
    Public Sub AMC_remaind()
        Dim dt As DataTable
        Try
            Dim I As Integer
            Dim payload As String
            Dim ValueString As String, response As String
            Dim url As String
            Dim exp As String
            If get_SMSTYPEID("AMCREM") = 0 Then Exit Sub
            ' Both dates are formatted as DD/MM/YYYY strings before comparing, so time of day is
            ' ignored. For example, a contract valid to 15 March matches on 15 February.
            dt = SQLCONN.GetDataTable("select mcm_cust_name,MCM_PHONE2,mih_item_name,mih_item_code,dbo.FormatDateTime(d.SAAD_asset_amc_validto,'YYYY-MM-DD') AS EXP_DATE from srv_asset_dtl a,med_customer_mast b,med_item_hdr c,SRV_Asset_AMC_Dtl d Where a.sad_customer_id = b.mcm_cust_code And a.sad_product_id = c.mih_item_code And a.SAD_asset_id = d.SAAD_asset_id and dbo.formatdatetime(d.SAAD_asset_amc_validto,'DD/MM/YYYY') = dbo.formatdatetime(DateAdd(Month,+ 1, getdate()),'DD/MM/YYYY')", Nothing)
            ' The shared XmlDocument gets no resolver, so loading a reply does not fetch external
            ' resources.
            cmn_xd.XmlResolver = Nothing
            For I = 0 To dt.Rows.Count - 1
                ' Without a customer id, passcode and order number, every row is skipped and
                ' nothing is sent.
                If CustId = 0 Or PassCode = "" Or OrdNo = "" Then
                    Continue For
                End If
                ValueString = ""
                ValueString += "<key>" & "CONTACT_NAME" & "</key>" & "<value>" & UCase(dt.Rows(I)("mcm_cust_name")) & "</value>"
                ValueString += "<key>" & "CONTACT_TEL" & "</key>" & "<value>" & UCase(dt.Rows(I)("MCM_PHONE2")) & "</value>"
                ValueString += "<key>" & "ITEM_NAME" & "</key>" & "<value>" & UCase(dt.Rows(I)("mih_item_name")) & "</value>"
                ValueString += "<key>" & "DATE" & "</key>" & "<value>" & dt.Rows(I)("EXP_DATE") & "</value>"
                ' All four key/value pairs go inside one entry element with type 51. Names and
                ' item text are upper-cased, but the date is not.
                payload = "<sms><type>51</type><attributeValue><entry>" & ValueString & "</entry></attributeValue></sms>"
                url = TAserverPath & "/rest/trans/send/smsrequest?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo
                response = WRequest(url, "POST", payload, "*/*")
                ' The "error" prefix comes from WRequest's Catch and means no server reply was
                ' received. The remaining rows are not tried.
                If response.ToString().StartsWith("error") Then
                    IsserverActive = False
                    ErrorHandler.WriteErrorLog(response.ToString().ToLower(), False, "clsProcess", "AMC_Remind", False, "")
                    Exit Sub
                ElseIf response.ToString().Contains("not active") Then
                    IsserverActive = False
                    cmn_xd.LoadXml(response)
                    exp = clsprs.getXMLValue("message")
                    ErrorHandler.WriteErrorLog(exp, False, "clsProcess", "AMC_Remind", False, "")
                    End
                Else
                    IsserverActive = True
                End If
                ' A reply that is neither error-prefixed nor XML makes LoadXml throw, which ends
                ' the loop through the Catch. A non-success status only logs the message and moves
                ' to the next row.
                cmn_xd.LoadXml(response)
                If getXMLValue("status") = "success" Then
                    Continue For
                Else
                    ErrorHandler.WriteErrorLog(getXMLValue("message"), True, "clsProcess", "AMC_Remind", False, "")
                    Continue For
                End If
            Next
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "AMC_Remind", False, "")
        Finally
            dt = Nothing
        End Try
    End Sub
End Class
