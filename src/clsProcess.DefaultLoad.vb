' Runs the startup sequence. It loads shop identity and settings into the shared CommonVariable
' state, checks or completes auto-provisioning against the remote server, stops a second instance
' already running on another machine, and starts the mail helper when email is enabled.
' DefaultLoad drives this flow and calls downloadsetting after a successful provisioning.
' downloadsetting fetches configuration and trigger JSON, stores them, and reloads the same cached
' settings tables DefaultLoad loads first. Shell_Call is a separate helper that quotes the
' executable part of a command line before launching it. State passes between these methods only
' through CommonVariable, so the order in which OrdNo, PassCode, CustId and RunMode are set
' matters to the calls that follow.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Friend Class clsProcess

    ''' <summary>
    ''' Only the first shop master row is used. RunMode ends as ACTIVE, ACTIVENEW or CHECK depending
    ''' on the path taken, and later steps branch on it. Exit Sub after an error reply still runs
    ''' the Finally block. End terminates the whole process at once, after an unrecognised failure
    ''' message or when another machine is found running.
    ''' </summary>
    Public Sub DefaultLoad()
        Dim dtserver As New DataTable
        Dim dt As New DataTable
        Dim serverstatus As String
        Dim message As String
        ' These queries run outside the Try blocks, so a failure here is not caught or logged by
        ' the handlers below.
        CommonVariable.DT_GetValues = CommonVariable.SQLCONN.GetDataTable("select * from Ta_settingslist ", Nothing)
        ' Active SMS settings are those with TAS_STATUS 'A', and active email alerts are those
        ' with TEA_Active_sts 'Y'.
        CommonVariable.DT_GetSMSActiveSts = CommonVariable.SQLCONN.GetDataTable("select TAS_ID  ,TAS_NAME  from Ta_settingslist where TAS_STATUS ='A'", Nothing)
        CommonVariable.DT_GetEMAILActiveSts = CommonVariable.SQLCONN.GetDataTable("select * from TA_EMail_Alerts where TEA_Active_sts='Y' ", Nothing)
        Try

            Try
                ' The state name comes from a correlated lookup and falls back to 'None' when the
                ' state code has no match. ORDERNO is MSM_RAD_LIC_NO with every dash removed, so
                ' 'AB-12-3' becomes 'AB123'.
                dt = CommonVariable.SQLCONN.GetDataTable("SELECT MSM_PROD_CODE,MSM_RAD_LIC_NO,REPLACE(MSM_RAD_LIC_NO,'-','') AS ORDERNO,MSM_SHOP_NAME,MSM_SHOP_ADDR1,MSM_SHOP_ADDR2,MSM_SHOP_ADDR3,isnull((select state_name from GSTStateMaster where state_code =  MSM_STATE_CODE),'None') as statename FROM MED_SHOP_MAST", Nothing)
                If dt.Rows.Count <> 0 Then
                    CommonVariable.OrdNo = dt.Rows(0)!orderNo
                    CommonVariable.shopname = fndecript(dt.Rows(0)!msm_shop_name, "YOUR_DECRYPTION_KEY")
                    ' identity joins the trimmed, dash-free order number with the trimmed
                    ' decrypted product code. eidentity is the MD5 digest of that text as a hex
                    ' string.
                    CommonVariable.identity = Trim(Replace(dt.Rows(0)!ORDERNO, "-", "")) & Trim(fndecript(dt.Rows(0)!msm_prod_code, "YOUR_DECRYPTION_KEY"))
                    CommonVariable.eidentity = CommonVariable.Md5Obj.DigestStrToHexStr(CommonVariable.identity)
                    CommonVariable.address1 = dt.Rows(0)!MSM_SHOP_ADDR1
                    CommonVariable.address2 = dt.Rows(0)!MSM_SHOP_ADDR2
                    CommonVariable.address3 = dt.Rows(0)!MSM_SHOP_ADDR3
                    CommonVariable.statename = dt.Rows(0)!statename
                    ' A RunMode set earlier is kept. Only an empty one becomes ACTIVE, and that
                    ' value is what lets the other-machine check below stop the process.
                    If CommonVariable.RunMode = "" Then
                        CommonVariable.RunMode = "ACTIVE"
                    End If
                Else
                    ' With no shop row, OrdNo and shopname keep whatever values they already had,
                    ' and those values are still sent in the status call below.
                    ErrorHandler.WriteErrorLog("Shop master record empty", True, "clsProcess", "DefaultLoad", True, "")
                End If


                ' A row flagged TAO_IS_AUTO='Y' marks a pending auto-provisioning request. Its
                ' email becomes the user id in the status call, and each query parameter is
                ' URL-encoded.
                If CommonVariable.SQLCONN.GetValueFromTbl("SELECT COUNT(TAO_IS_AUTO) FROM TA_ORDERNO WHERE TAO_IS_AUTO='Y' ", True, Nothing, 30) <> 0 Then
                    CommonVariable.mailid = CommonVariable.SQLCONN.GetValueFromTbl("SELECT TAO_EMAIL_ID FROM TA_ORDERNO WHERE TAO_IS_AUTO='Y' ", True, Nothing, 30)
                    serverstatus = CommonVariable.clsprs.PingTrueserver(CommonVariable.TAserverPath & "/rest/registration/outlet/status?orderno=" & Web.HttpUtility.UrlEncode(CommonVariable.OrdNo) & "&autoprovisioning=true&shopname=" & Web.HttpUtility.UrlEncode(CommonVariable.shopname) & "&userid=" & Web.HttpUtility.UrlEncode(CommonVariable.mailid) & "&outlettypename=" & Web.HttpUtility.UrlEncode(CommonVariable.PRODUCT_NAME), "GET")
                    ' A reply starting with 'error' ends DefaultLoad through Exit Sub, so neither
                    ' the instance check nor the mail service start happens. A credential-mismatch
                    ' reply deletes every TA_ORDERNO row, so the next start finds no rows and
                    ' shows the registration form.
                    If serverstatus.ToString.StartsWith("error") Then
                        CommonVariable.IsserverActive = False
                        If serverstatus.ToString.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                            CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                            If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                                Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus)
                            End If
                        Else
                            ErrorHandler.WriteErrorLog(serverstatus.ToString.ToLower, True, "frmRegister", "cmdRegister_Click", False, "")
                        End If

                        Exit Sub
                    ElseIf serverstatus.ToString.Contains("not active") Then
                        CommonVariable.IsserverActive = False
                        If serverstatus.ToString.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                            CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                            If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                                Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus)
                            End If

                        Else
                            CommonVariable.cmn_xd.LoadXml(serverstatus)
                            message = CommonVariable.clsprs.getXMLValue("message")

                            ErrorHandler.WriteErrorLog(message, True, "frmRegister", "cmdRegister_Click", False, "")
                            End
                        End If
                    Else
                        ' Any other reply counts as the server being active and is then read as
                        ' XML for its status field.
                        CommonVariable.IsserverActive = True
                    End If
                    ' The reply is loaded into the shared cmn_xd before the status, message,
                    ' serviceUserId and passcode lookups that follow.
                    CommonVariable.cmn_xd.LoadXml(serverstatus)
                    ' Three status values are handled: 'error', 'success' and 'initiated'. Any
                    ' other status leaves RunMode unchanged and goes on to the instance check.
                    If CommonVariable.clsprs.getXMLValue("status") = "error" Then
                        CommonVariable.IsserverActive = False
                        If serverstatus.ToString.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                            CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                            If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                                Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus)
                            End If

                        Else
                            message = CommonVariable.clsprs.getXMLValue("message")
                            ErrorHandler.WriteErrorLog(message, True, "frmRegister", "cmdRegister_Click", False, "")
                            End
                        End If
                    ElseIf CommonVariable.clsprs.getXMLValue("status") = "success" Then
                        ' The pending auto row is removed before the returned service user id and
                        ' passcode are stored, so the next start does not provision again.
                        CommonVariable.SQLCONN.ExecuteQry("DELETE FROM TA_ORDERNO WHERE TAO_IS_AUTO='Y'", True, Nothing, 30000)
                        Dim serviceUserId As Integer = CommonVariable.clsprs.getXMLValue("serviceUserId")
                        Dim passcode As String = CommonVariable.clsprs.getXMLValue("passcode")
                        CommonVariable.clsprs.StoreServiceUserID(serviceUserId, CommonVariable.mailid, passcode)
                        ' Called with issilent True and NewUpdate False, so downloadsetting asks
                        ' whether to upload masters. RunMode becomes ACTIVENEW only after that
                        ' call returns.
                        CommonVariable.clsprs.downloadsetting(CommonVariable.CustId, True, "B", False, Me, False)
                        CommonVariable.RunMode = "ACTIVENEW"

                        AddToStartUp()
                    ElseIf CommonVariable.clsprs.getXMLValue("status") = "initiated" Then
                        message = CommonVariable.clsprs.getXMLValue("message")
                        ' 'initiated' leaves provisioning unfinished. RunMode CHECK keeps the
                        ' block below from running, and the server's message is shown to the user.
                        CommonVariable.RunMode = "CHECK"
                        CommonVariable.checkmode = "EXISTING"
                        MsgBox(message, MsgBoxStyle.Information)

                        AddToStartUp()
                    End If
                Else
                    ' Without an auto row, the registration form is shown only when TA_ORDERNO has
                    ' no rows at all. ShowDialog is modal, so DefaultLoad waits until the form
                    ' closes.
                    If CommonVariable.SQLCONN.GetValueFromTbl("SELECT COUNT(TAO_ORDERNO) FROM TA_ORDERNO  ", True, Nothing, 30) = 0 Then
                        Dim Registeration As New frmRegister
                        Registeration.TopMost = True
                        Registeration.Focus()
                        Registeration.ShowDialog()
                        Registeration.Dispose()
                        Registeration = Nothing
                    End If

                End If

                If CommonVariable.RunMode = "ACTIVE" Or CommonVariable.RunMode = "ACTIVENEW" Then
                    ' Another machine counts as running when its row is active and DATEDIFF in
                    ' minutes from TAO_LAST_UPTIME is below 1. DATEDIFF counts minute boundaries
                    ' crossed, so 10:00:59 to 10:01:00 already gives 1. Quotes in this machine's
                    ' name are doubled before it goes into the SQL text.
                    Dim sysname As Object = CommonVariable.SQLCONN.GetValueFromTbl("select TAO_SYSTEMNAME from ta_orderno WHERE TAO_ACTIVE=1  AND DATEDIFF(minute,TAO_LAST_UPTIME,GETDATE())<1 AND TAO_SYSTEMNAME <> '" & Replace(CommonVariable.SG_sytemName, "'", "''") & "'", True, Nothing, 30)
                    ' Only ACTIVE stops on another running machine. ACTIVENEW, set just after
                    ' provisioning, continues even when one is found, and a Nothing result is
                    ' taken as no other machine.
                    If CommonVariable.RunMode = "ACTIVE" And Not sysname Is Nothing Then
                        If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                            ' The alert helper is used when present. The message box and log entry
                            ' are the fallback, and either way End then terminates the process.
                            Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""  TACC is already running in " & sysname.ToString & " machine! ""  "" EvveVo TACC ""  1 1", AppWinStyle.MinimizedFocus)
                        Else
                            MsgBox("TACC is already running in " & sysname.ToString & " machine! ")
                            ErrorHandler.WriteErrorLog("TACC is already running in " & sysname.ToString & " machine! ", False, "clsProcess", "DefaultLoad", False, "")
                        End If
                        End
                    Else
                        CommonVariable.SQLCONN.ExecuteQry("UPDATE ta_orderno SET TAO_ACTIVE =0", True, Nothing, 30000)
                        ' TAO_ACTIVE is cleared on every row first. CustId, SG_username and
                        ' PassCode for later server calls then come from the row whose
                        ' TAO_SYSTEMNAME matches this machine. Without such a row the registration
                        ' form is shown instead.
                        dtserver = CommonVariable.SQLCONN.GetDataTable("select TAO_ORDERNO,TAO_SG_USER_NAME,TAO_SG_PASSWORD from TA_ORDERNO with(nolock) where TAO_SYSTEMNAME='" & Replace(CommonVariable.SG_sytemName, "'", "''") & "'", Nothing)
                        If dtserver.Rows.Count >= 1 Then
                            CommonVariable.CustId = dtserver.Rows(0)!TAO_ORDERNO
                            CommonVariable.SG_username = dtserver.Rows(0)!TAO_SG_USER_NAME
                            CommonVariable.PassCode = dtserver.Rows(0)!TAO_SG_PASSWORD
                            Active_Status_Update(1)
                        Else

                            Dim Registeration As New frmRegister
                            Registeration.TopMost = True
                            Registeration.Focus()
                            Registeration.ShowDialog()
                            Registeration.Dispose()
                            Registeration = Nothing
                        End If
                        ' dtIdfr is a class-level table filled for the configured product code.
                        ' Its identifier and HQ tag columns are upper-cased in the query, and rows
                        ' are grouped to drop repeated field, identifier, tag and alert
                        ' combinations, ordered by alert id.
                        dtIdfr = CommonVariable.SQLCONN.GetDataTable("select AMF_ALERT_ID,AMI_FIELD_ID,upper(AMI_IDENTIFIER) AMI_IDENTIFIER,upper(AMI_HQ_TAG) AS AMI_HQ_TAG from ALERT_MESSAGE_IDENTIFIER inner join ALERT_MESSAGE_FIELDNAME on AMI_ALERT_ID =AMF_ALERT_ID where AMF_PRODUCT_ID=" & CommonVariable.PRODUCTCODE & " group by AMI_FIELD_ID,AMI_IDENTIFIER ,AMI_HQ_TAG,AMF_ALERT_ID order by AMF_ALERT_ID ", Nothing)

                        Dim dtStatus As New DataTable
                        ' isnull turns missing flags into 0 and missing texts into an empty
                        ' string, so the assignments below never receive DBNull.
                        dtStatus = CommonVariable.SQLCONN.GetDataTable("select   isnull(TAS_SMS_STS,0) as TAS_SMS_STS , " & _
                                                                               " isnull(TAS_EMAIL_STS,0) as TAS_EMAIL_STS , " & _
                                                                               "isnull(TAS_EMAIL_Sign,'') as TAS_EMAIL_Sign, isnull(TAS_REP_MAIL_CONTENT,'') as TAS_REP_MAIL_CONTENT  " & _
                                                                               " from TA_Active_Sts", Nothing)
                        For i As Integer = 0 To dtStatus.Rows.Count - 1 Step 1
                            CommonVariable.ISEmailEnabled = dtStatus.Rows(0).Item("TAS_EMAIL_STS")
                            CommonVariable.Signature = dtStatus.Rows(0).Item("TAS_EMAIL_Sign")
                            CommonVariable.Emailcontent = dtStatus.Rows(0).Item("TAS_REP_MAIL_CONTENT")
                            CommonVariable.ISSMSEnabled = dtStatus.Rows(0).Item("TAS_SMS_STS")
                        Next
                        ' When TA_Active_Sts is empty, a default row is inserted with email and
                        ' SMS off and a report mail template using the <<EMPLOYEE>> and <<REPORT>>
                        ' placeholders. This runs after the read above, so the flags already read
                        ' stay unchanged for this start.
                        If CommonVariable.SQLCONN.GetValueFromTbl("select count(*) from TA_Active_Sts ", True, Nothing, 30) = 0 Then
                            CommonVariable.SQLCONN.ExecuteQry("insert into TA_Active_Sts (TAS_EMAIL_STS,TAS_SMS_STS,TAS_REP_MAIL_CONTENT) values(0,0,'Dear <<EMPLOYEE>>," & vbCrLf & " Please find the <<REPORT>> report from the attachment')", True, Nothing, 30000)
                        End If


                        ' The mail service is launched only when the email flag is 1 and
                        ' TAMailService.exe exists in the application folder.
                        If CommonVariable.ISEmailEnabled = 1 Then

                            If File.Exists(CommonVariable.STR_MYAPP_PATH & "\TAMailService.exe") Then
                                Shell("""" & CommonVariable.STR_MYAPP_PATH & "\TAMailService.exe""", AppWinStyle.MinimizedFocus)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An exception whose message carries the credential-mismatch text gets the same
                ' handling as a mismatch reply: every order row is deleted and the alert is shown.
                ' Other exceptions are logged.
                If ex.Message.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                    CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                    If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                        Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus)
                    End If
                Else
                    ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "DefaultLoad", True, "")
                End If
            End Try
        Finally

            ' Releases the local tables. The CommonVariable values set above stay in place for the
            ' rest of the application.
            dt = Nothing
            dtserver = Nothing

            dt = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Dtype "B" stores both downloads, "C" only event configuration and "S" only scheduler
    ''' settings. Both requests are always sent whatever Dtype is. Success alerts appear only when
    ''' showSuccessPopup is True.
    ''' </summary>
    Public Function downloadsetting(ByVal cust_id As Integer, ByVal issilent As Boolean, Optional ByVal Dtype As String = "B", Optional ByVal NewUpdate As Boolean = False, Optional ByVal sender As Object = Nothing, Optional ByVal showSuccessPopup As Boolean = False) As Boolean
        Try

            ' Both replies are fetched before either is checked. PassCode and OrdNo are read from
            ' CommonVariable, so they must already be set when this runs.
            Dim str_jsonOutput As String = PingTrueserver(CommonVariable.TAserverPath & "/rest/trans/download/config?service_user_id=" & cust_id & "&passcode=" & CommonVariable.PassCode & "&orderno=" & CommonVariable.OrdNo, "GET")
            Dim str_JsonTrigeerfile As String = PingTrueserver(CommonVariable.TAserverPath & "/rest/trans/download/trigger?service_user_id=" & cust_id & "&passcode=" & CommonVariable.PassCode & "&orderno=" & CommonVariable.OrdNo, "GET")
            If Dtype = "B" Or Dtype = "C" Then
                ' The configuration is stored only when its reply has no ERROR_INFO in any letter
                ' case and does not begin with 'ERROR OCCURRED'. The trigger reply below is
                ' checked for ERROR_INFO alone. A failed part shows its raw reply in the alert and
                ' does not stop the other part.
                If InStr(UCase(str_jsonOutput), "ERROR_INFO") = 0 AndAlso Not str_jsonOutput.ToUpper.StartsWith("ERROR OCCURRED") Then
                    StoreSettings(str_jsonOutput)
                    If showSuccessPopup Then
                        ShowAlert("Event configurations downloaded successfully", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                    End If
                Else
                    ShowAlert("Download setting failed. please try again! " & str_jsonOutput, "EvveVo TACC service", True, False)
                End If
            End If
            If Dtype = "B" Or Dtype = "S" Then

                If InStr(UCase(str_JsonTrigeerfile), "ERROR_INFO") = 0 Then
                    StoreTriggerSettings(str_JsonTrigeerfile)
                    If showSuccessPopup Then
                        ShowAlert("Scheduler configurations downloaded successfully.", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                    End If
                Else
                    ShowAlert("Download setting failed. please try again! " & str_JsonTrigeerfile, "EvveVo TACC service", True, False)
                End If
            End If
            ' The cached settings tables are reloaded after storing, using the same queries
            ' DefaultLoad runs first, so later readers of CommonVariable see the new settings.
            CommonVariable.DT_GetValues = CommonVariable.SQLCONN.GetDataTable("select * from Ta_settingslist ", Nothing)
            CommonVariable.DT_GetSMSActiveSts = CommonVariable.SQLCONN.GetDataTable("select TAS_ID  ,TAS_NAME  from Ta_settingslist where TAS_STATUS ='A'", Nothing)
            CommonVariable.DT_GetEMAILActiveSts = CommonVariable.SQLCONN.GetDataTable("select * from TA_EMail_Alerts where TEA_Active_sts='Y' ", Nothing)
            ' The upload prompt appears when issilent is True and NewUpdate is False, as in the
            ' call from DefaultLoad after provisioning. DoEvents lets the waiting alert paint
            ' before the full upload starts.
            If issilent AndAlso NewUpdate = False Then
                Dim msg As String = "Do you want to upload masters to EvveVo Alert now? " & vbCrLf & "[It may take some time If you have huge customer data]"

                Dim result As MsgBoxResult = MsgBox(msg, MsgBoxStyle.OkCancel, CommonVariable.AppTitle)

                If result = MsgBoxResult.Ok Then
                    ShowAlert("Uploading Masters to EvveVo Alert" & vbCrLf & "Please wait....", "EvveVo TACC service", Infragistics.Win.DefaultableBoolean.Default, False)
                    Application.DoEvents()
                    UploadMasters("FULL", False)
                End If
            End If
        Catch ex As Exception
            ' As in DefaultLoad, a credential-mismatch message clears TA_ORDERNO and shows the
            ' alert. Anything else is logged under downloadsetting.
            If ex.Message.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                CommonVariable.SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                If File.Exists(CommonVariable.STR_MYAPP_PATH & "\showAlert.exe") Then
                    Shell("""" & CommonVariable.STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus)
                End If
            Else
                ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "downloadsetting", True, "")
            End If
        End Try
    End Function
    ''' <summary>
    ''' Quotes the part of FullPath up to the first .exe, or to the first .bat when there is no
    ''' .exe, so a path with spaces launches with its arguments kept. The result is the process id
    ''' from Shell; after an exception the error is logged and the result stays 0.
    ''' </summary>
    Public Function Shell_Call(ByVal FullPath As String, Optional ByVal what_focus As Integer = AppWinStyle.MinimizedFocus) As Double
        Try
            If InStr(1, FullPath, ".exe", CompareMethod.Text) > 0 Then

                ' For C:\My App\tool.exe /x, '.exe' is found at 15. The first section is C:\My
                ' App\tool. with its dot, the second starts at 19 as ' /x', and the result is
                ' "C:\My App\tool.exe" /x. The match ignores case, so '.EXE' is rewritten as
                ' lower-case 'exe'.
                Dim str_first_Section = Mid(FullPath, 1, InStr(1, FullPath, ".exe", CompareMethod.Text))
                Dim Str_sec_Section = Mid(FullPath, InStr(1, FullPath, ".exe", CompareMethod.Text) + 4)
                FullPath = "" & """" & str_first_Section & "exe""" & Str_sec_Section

            ElseIf InStr(1, FullPath, ".bat", CompareMethod.Text) > 0 Then

                ' .bat is treated the same way, and only when no .exe appears anywhere in the
                ' path.
                Dim str_first_Section = Mid(FullPath, 1, InStr(1, FullPath, ".bat", CompareMethod.Text))
                Dim Str_sec_Section = Mid(FullPath, InStr(1, FullPath, ".bat", CompareMethod.Text) + 4)
                FullPath = "" & """" & str_first_Section & "bat""" & Str_sec_Section

            End If
            ' Shell returns the new process id, which becomes the Double result. what_focus
            ' defaults to a minimized window that has focus.
            Shell_Call = Shell(FullPath, what_focus)
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "clsProcess", "Shell_Call", True, "")
        End Try
    End Function

End Class
