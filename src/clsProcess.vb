' Reads startup settings for the alert service from an XML file next to the executable, or a
' server path from a text file, and turns the configured product into a product code, executable
' name and database names before opening the shared database connections. Two routines call a
' remote user-info endpoint and turn its XML reply into desktop alerts about SMS and
' push-notification balance and validity. Another routine trims the local notification queue. The
' methods share module-level globals such as PRODUCT_NAME, TAserverPath, SQLCONN, TRAN_SQLCONN and
' IsDETracPresent instead of returning values. createconnection switches on PRODUCT_NAME, which
' LoadFromXML sets, and the other routines need the SQLCONN that createconnection builds.
Imports System.Data.SqlClient
Imports System.Xml
Imports Infragistics.Win
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions


Partial Friend Class clsProcess
    Dim showInfo As New Infragistics.Win.Misc.UltraDesktopAlertShowWindowInfo
    Dim dtIdfr As New DataTable 'To hold all identifiers with datatype

#Region "Common"

    ''' <summary>
    ''' Reads five single values from TACC_Config.XML. For each XPath only the first matching
    ''' element is used, and because the loop walks its child nodes, the global ends up holding the
    ''' inner text of the last child. If the file is missing, nothing happens and the globals keep
    ''' their values. If a node is missing, Item(0) yields Nothing and the ChildNodes access throws;
    ''' the exception is caught and logged, and the settings after it are never read.
    ''' </summary>
    Public Sub LoadFromXML()
        Dim Root As XmlNode
        Dim favNodeList As XmlNodeList
        Dim doc As New XmlDocument
        Try
            If FileIO.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\TACC_Config.XML") Then
                doc.Load(My.Application.Info.DirectoryPath + "\TACC_Config.XML")
                favNodeList = doc.SelectNodes("/TACC/Product/name")
                For Each Root In favNodeList.Item(0).ChildNodes
                    PRODUCT_NAME = Root.InnerText
                Next
                favNodeList = doc.SelectNodes("/TACC/Sever/ServerPath")
                For Each Root In favNodeList.Item(0).ChildNodes
                    TAserverPath = Root.InnerText
                Next
                favNodeList = doc.SelectNodes("/TACC/Sever/StorePath")
                For Each Root In favNodeList.Item(0).ChildNodes
                    StorePath = Root.InnerText

                Next
                favNodeList = doc.SelectNodes("/TACC/orderno/no")
                For Each Root In favNodeList.Item(0).ChildNodes
                    OrderNo = Root.InnerText
                Next
                favNodeList = doc.SelectNodes("/TACC/MasterCount/Count")
                For Each Root In favNodeList.Item(0).ChildNodes
                    ' uploadlimit is overwritten only by non-blank text, so an empty Count element
                    ' keeps the previous limit.
                    If Trim(Root.InnerText) <> "" Then uploadlimit = Root.InnerText
                Next
                ' Any product name other than these three leaves PRODUCTCODE and
                ' BaseProductExeName unchanged. For example, RPOS6 gives code 3 with the same
                ' executable name as RPOS7.
                If PRODUCT_NAME = "RPOS7" Then
                    PRODUCTCODE = 5
                    BaseProductExeName = "AlreLinRPOS"
                ElseIf PRODUCT_NAME = "RPOS6" Then
                    PRODUCTCODE = 3
                    BaseProductExeName = "AlreLinRPOS"
                ElseIf PRODUCT_NAME = "DE" Then
                    PRODUCTCODE = 1
                    BaseProductExeName = "AlreLinDE"

                End If
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "LoadFromXML", True, "")
        Finally
            doc = Nothing
            favNodeList = Nothing
            Root = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Picks the main, tracking and audit database names from PRODUCT_NAME; an unrecognised name
    ''' leaves all three as they were. It then prepares the application and builds the shared
    ''' connections.
    ''' </summary>
    Sub createconnection()
        If PRODUCT_NAME = "RPOS7" Then
            dbname = "RPOS7"
            TracDBName = "RPOS7TracDB"
            AuditDBName = "MedAudDBRPOS7"
        ElseIf PRODUCT_NAME = "RPOS6" Then
            dbname = "Medishopdb"
            TracDBName = "RPOSTracDB"
            AuditDBName = "rposauditdb"
        ElseIf PRODUCT_NAME = "DE" Then
            dbname = "AlreLin"
            TracDBName = "DETracDB"
            AuditDBName = "MedAudDBDE"
        End If

        InitApplicationPrep(PRODUCT_NAME) 'Must be called before creating connection
        ' A failed initialisation ends the whole process immediately, not just this method.
        If Not initializeConnectionObject(PRODUCT_NAME) Then       'from common_connection
            End
        End If
        SQLCONN = New classConnection(dbname)
        ' Only for DE is the tracking flag read from the database: a nonzero count of companymast
        ' rows with tracinstall set converts to True. For other products IsDETracPresent keeps its
        ' earlier value.
        If PRODUCT_NAME = "DE" Then
            IsDETracPresent = SQLCONN.GetValueFromTbl("select count(*) from Alrelin..companymast where isnull(tracinstall,0) = 1", True, Nothing, 30)
        End If
        ' PurgeNotificationTable uses this second connection to repeat its changes in the tracking
        ' database.
        If IsDETracPresent Then TRAN_SQLCONN = New classConnection(TracDBName)

    End Sub
    ''' <summary>
    ''' Does nothing unless CustId is nonzero and both PassCode and OrdNo are non-empty. It sends
    ''' the credentials as a GET query string and treats a reply starting with "error" as the server
    ''' being unavailable. Otherwise it shows one balance alert built from the XML reply.
    ''' </summary>
    Public Sub getSMSExpiry()
        Dim PingResult As String
        Try
            If CustId <> 0 And PassCode <> "" And OrdNo <> "" Then
                PingResult = PingTrueserver(TAserverPath & "/rest/trans/get/userinfo" & "?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "GET")
                If PingResult.StartsWith("error") Then
                    IsserverActive = False
                    WriteErrorLog(PingResult.ToString.ToLower, False, "clsProcess", "getSMSExpiry", False, "")
                Else
                    IsserverActive = True
                    ' getXMLValue reads from the shared cmn_xd document, so this load must come
                    ' before those calls. A reply that is not XML throws and is handled in Catch.
                    cmn_xd.LoadXml(PingResult)
                    Dim error_ As String = getXMLValue("error")
                    ' A server-reported error is shown and logged, but processing continues with
                    ' the same reply.
                    If error_ IsNot Nothing Then
                        ShowAlert("Server Response:" & error_, "EvveVo TACC service", DefaultableBoolean.True, True)
                        WriteErrorLog(error_, True, "clsProcess", "getSMSExpiry", False, "")
                    End If
                    If getXMLValue("businessname") <> "" Then
                        ' A notification value of 1 adds the push-notification balance and
                        ' validity to the alert text.
                        If getXMLValue("notification") = 1 Then
                            ShowAlert("Balance SMS count : " & getXMLValue("smsavailable") & vbCrLf & "Valid upto : " & getXMLValue("validity") & vbCrLf & "Balance Push Notification count : " & getXMLValue("psavailable") & vbCrLf & "Valid upto : " & getXMLValue("validityperiodps"), "EvveVo TACC service", CType(-1, DefaultableBoolean), False)
                        Else
                            ShowAlert("Balance SMS count : " & getXMLValue("smsavailable") & vbCrLf & "Valid upto : " & getXMLValue("validity"), "EvveVo TACC service", CType(-1, DefaultableBoolean), False)
                        End If
                    Else
                        WriteErrorLog(getXMLValue("error").ToString(), False, "clsProcess", "getSMSExpiry", False, "")
                    End If
                End If
            End If
        Catch ex As Exception
            ' A message containing this text, compared in upper case, means the server rejected
            ' the credentials. In that case the stored order numbers in Ta_orderno are deleted and
            ' showAlert.exe is launched without waiting for it. Every other exception is only
            ' logged.
            If ex.Message.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                If System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                    Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus, False, -1)
                End If
            Else
                WriteErrorLog(ex.Message, False, "clsProcess", "getSMSExpiry", True, "")
            End If
        Finally
            PingResult = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Sends the same request as getSMSExpiry, but instead of a plain balance alert it decides
    ''' which warnings apply from the SMS balance, the push-notification status and the validity
    ''' date.
    ''' </summary>
    Public Sub AlertSMSExpiry()
        Dim Prdnt As Object
        Dim PingResult As Object
        Try
            Dim ExpDate As Date
            Dim msg As String
            If CustId <> 0 And PassCode <> "" And OrdNo <> "" Then
                PingResult = PingTrueserver(TAserverPath & "/rest/trans/get/userinfo" & "?service_user_id=" & CustId & "&passcode=" & PassCode & "&orderno=" & OrdNo, "GET")
                If PingResult.ToString.StartsWith("error") Then
                    IsserverActive = False
                    WriteErrorLog(PingResult.ToString.ToLower, False, "clsProcess", "AlertSMSExpiry", False, "")
                Else
                    ' A reply containing "not active" logs the server's message and then ends the
                    ' application.
                    If PingResult.ToString.Contains("not active") Then
                        IsserverActive = False
                        cmn_xd.LoadXml(PingResult)
                        msg = clsprs.getXMLValue("message")
                        WriteErrorLog(msg, False, "clsProcess", "AlertSMSExpiry", False, "")
                        End
                    Else
                        IsserverActive = True
                    End If
                    cmn_xd.LoadXml(PingResult)
                    Dim error_ As String = getXMLValue("error")
                    If error_ IsNot Nothing Then
                        ShowAlert("Server Response:" & error_, "EvveVo TACC service", DefaultableBoolean.True, True)
                        WriteErrorLog(error_, True, "clsProcess", "AlertSMSExpiry", False, "")
                    End If
                    ' SMS_valid is reset to True on each call and becomes False only in the
                    ' zero-balance branches below.
                    SMS_valid = True
                    If getXMLValue("businessname") <> "" Then
                        Dim smsbal As Object = getXMLValue("smsavailable")
                        Prdnt = getXMLValue("notification")
                        ' The validity text is converted to a Date implicitly; a value that cannot
                        ' be parsed throws into Catch.
                        ExpDate = getXMLValue("validity")
                        If Prdnt = 1 Then
                            ' Notification_valid is refreshed only when notification is 1, which
                            ' is also the only case in which it is read below.
                            Notification_valid = getXMLValue("notificationValid")
                        End If
                        ' With a zero balance and a push package, the popup appears and SMS is
                        ' invalidated only when push has also expired. For example, balance 0,
                        ' notification 1 and notificationValid True produce no popup, and
                        ' SMS_valid stays True. With a zero balance and no push package, the popup
                        ' always appears and SMS is invalidated.
                        If smsbal = 0 Then
                            If Prdnt = 1 Then
                                If Notification_valid = False Then
                                    If System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                                        Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" ""Your SMS balance is zero and SMS validity expires on " & Format(ExpDate, "dd/MMM/yyyy") & "And Push Notification validity has expired. Recharge your package from our store And restart the TA service from Alerts ->Start service menu."" "" EvveVo TACC ""  1 1", AppWinStyle.MinimizedFocus, False, -1)
                                    End If
                                    SMS_valid = False
                                End If
                            Else
                                If System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                                    Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" "" Your SMS balance Is zero And your validity Is expired On " & Format(ExpDate, "dd/MMM/yyyy") & ". Recharge your package from our store And restart the TA service from Alerts ->Start service menu."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus, False, -1)
                                End If
                                SMS_valid = False
                            End If


                        ElseIf ((smsbal <> 0) And (Prdnt = 1)) Then
                            If Notification_valid = False Then
                                If System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                                    Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" ""Push Notification validity has expired. Recharge your package from our store And restart the TA service from Alerts ->Start service menu."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus, False, -1)
                                End If
                            End If

                        End If

                        ' DateDiff on the day-formatted strings counts whole calendar days and
                        ' ignores the time of day. For example, today 1 Mar with validity 5 Mar
                        ' gives 4, which falls in 1 to 9 and triggers the warning. A validity of
                        ' today gives 0 and matches neither date branch. A validity 10 or more
                        ' days ahead gives no date alert.
                        If DateDiff("d", Format(Now, "dd/MMM/yyyy"), Format(ExpDate, "dd/MMM/yyyy")) < 10 And DateDiff("d", Format(Now, "dd/MMM/yyyy"), Format(ExpDate, "dd/MMM/yyyy")) > 0 Then
                            ShowAlert("Your validity period expires On " + Format(ExpDate, "dd/MMM/yyyy") + ", kindly Recharge your gateway account To accumulate your balance SMS", "EvveVo TACC service", DefaultableBoolean.Default, True)
                        ElseIf DateDiff("d", Format(Now, "dd/MMM/yyyy"), Format(ExpDate, "dd/MMM/yyyy")) < 0 Then
                            ShowAlert("Your validity period got expired On " + Format(ExpDate, "dd/MMM/yyyy") + ", kindly Recharge your gateway account", "EvveVo TACC service", CType(-1, DefaultableBoolean), True)
                        ElseIf smsbal <> 0 And SMS_valid = False Then
                            ShowAlert("Your balance SMS count Is " & smsbal & " And your validity Is expired On " & Format(ExpDate, "dd/MMM/yyyy"), "EvveVo TACC service", DefaultableBoolean.Default, False)

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Handles rejected credentials the same way as getSMSExpiry.
            If ex.Message.ToUpper.Contains("INVALID ORDERNO / USERID / PASSCODE") Then
                SQLCONN.ExecuteQry("Delete from Ta_orderno", True, Nothing, 30000)
                If System.IO.File.Exists(STR_MYAPP_PATH & "\showAlert.exe") Then
                    Shell("""" & STR_MYAPP_PATH & "\showAlert.exe"" ""The username and passcode did not match so please configure TACC service again."" "" EvveVo TACC "" 1 1", AppWinStyle.MinimizedFocus, False, -1)
                End If
            Else
                WriteErrorLog(ex.Message, False, "clsProcess", "AlertSMSExpiry", True, "")
            End If
        Finally
            PingResult = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes non-pending rows (any status other than P) only when there are more than 1000 of
    ''' them; 1000 rows are kept and 1001 are all removed. The same delete runs on the tracking
    ''' connection, whose own count is not checked.
    ''' </summary>
    Public Sub PurgeNotificationTable()
        Dim notifyCount As Object
        Try
            notifyCount = SQLCONN.GetValueFromTbl("Select Count(apn_status) from alert_product_notify where apn_status<>'P'", True, Nothing, 30)
            If notifyCount > 1000 Then
                SQLCONN.ExecuteQry("delete from alert_product_notify where apn_status<>'P' ", True, Nothing, 30000)
                If IsDETracPresent Then
                    TRAN_SQLCONN.ExecuteQry("delete from alert_product_notify where apn_status<>'P' ", True, Nothing, 30000)
                End If

            End If
            notifyCount = SQLCONN.GetValueFromTbl("select Count(apn_status) from alert_product_notify where apn_status='P'", True, Nothing, 30)
            ' AndAlso means the question is asked only when at least 50 SMSes are pending. Yes
            ' marks every pending row as F with a description instead of deleting it; No leaves
            ' the rows pending.
            If notifyCount >= 50 AndAlso MsgBox(" You have (" & notifyCount & ") pending SMSes are there to be sent. Do you want to delete it or send now." & vbCrLf & " [Press ""Yes"" to delete & ""No"" to send]", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                SQLCONN.ExecuteQry("update alert_product_notify set apn_status='F',APN_DELIVERY_DESC='deleted by user' where apn_status='P' ", True, Nothing, 30000)
                If IsDETracPresent Then
                    TRAN_SQLCONN.ExecuteQry("update alert_product_notify set apn_status='F',APN_DELIVERY_DESC='deleted by user' where apn_status='P' ", True, Nothing, 30000)
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "PurgeNotificationTable", True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Joins every line of serverpath.txt with no separator and stores the result in TAserverPath,
    ''' so lines "abc" and "def" give "abcdef". An empty file sets the path to empty text, and a
    ''' missing file is logged with the path left unchanged. This value and the ServerPath read by
    ''' LoadFromXML overwrite each other, so whichever routine runs later wins.
    ''' </summary>
    Sub LoadServerPath()
        Dim ServerPathFilePath As String = My.Application.Info.DirectoryPath + "\serverpath.txt"
        Dim ServerPathFromfile As String = ""
        Try
            If System.IO.File.Exists(ServerPathFilePath) Then
                Dim reader As New System.IO.StreamReader(ServerPathFilePath)
                While (reader.Peek <> -1)
                    ServerPathFromfile = ServerPathFromfile + reader.ReadLine
                End While
                TAserverPath = ServerPathFromfile
                reader.Close()
            Else
                WriteErrorLog("File not exist", True, "clsProcess", "LoadServerPath", True, "")
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "LoadServerPath", True, "")
        End Try
    End Sub

#End Region

End Class
