' Stand-in for the alert server, the service-login server and the store page: one HttpListener on
' loopback serving the calls the program makes, with its state in an XML data file that is read
' again on every request. Usage: mono AlertServer.exe <port> <datafile> [<recordsfolder>]
Option Strict On
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports System.Xml

Module AlertServer
    Const BadLogin As String = "Invalid orderno / userid / passcode"
    Const NotActive As String = "Alert service is not active for this outlet"
    Dim DataPath, RecordsDir As String
    Dim Doc As XmlDocument
    Dim Changed As Boolean
    ReadOnly Json As New JavaScriptSerializer

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: mono AlertServer.exe <port> <datafile> [<recordsfolder>]")
            Environment.Exit(2)
        End If
        DataPath = Path.GetFullPath(args(1))
        RecordsDir = If(args.Length > 2, args(2), Path.GetDirectoryName(DataPath))
        Directory.CreateDirectory(RecordsDir)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("AlertServer listening on http://127.0.0.1:" & args(0))
        Do
            Dim c As HttpListenerContext = listener.GetContext()
            Try
                Handle(c)
            Catch ex As Exception
                Console.WriteLine("  failed: " & ex.Message)
                Try
                    Send(c, 500, "text/plain", ex.Message)
                Catch ' the listener has answered already (e.g. 411 for a POST without length)
                End Try
            End Try
        Loop
    End Sub

    ' Routes one request. Errors the callers handle (bad credentials, inactive outlet, no balance)
    ' are answered with status 200 and a body the caller parses; only an unknown address gets 404.
    Sub Handle(c As HttpListenerContext)
        Dim rq As HttpListenerRequest = c.Request
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each k As String In rq.QueryString.AllKeys
            If k IsNot Nothing Then q(k.Trim()) = rq.QueryString(k)
        Next
        Dim body As String = New StreamReader(rq.InputStream, Encoding.UTF8).ReadToEnd()
        Dim p As String = Regex.Replace(Uri.UnescapeDataString(rq.Url.AbsolutePath), "/+", "/").TrimEnd("/"c).ToLowerInvariant()
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & rq.HttpMethod & " " & p)
        Doc = New XmlDocument
        Doc.Load(DataPath)
        Changed = False
        Dim xml As String = Nothing, js As String = Nothing, html As String = Nothing
        Select Case rq.HttpMethod & " " & p
            Case "POST /rest/registration/outlet" : xml = Register(q, "register")
            Case "GET /rest/registration/outlet/status" : xml = Register(q, If(Arg(q, "autoprovisioning") = "true", "auto", "status"))
            Case "GET /rest/registration/newsignup" : xml = Register(q, "signup")
            Case "POST /rest/registration/outlet/update" : js = OutletUpdate(q, body)
            Case "GET /rest/trans/get/userinfo" : xml = UserInfo(q)
            Case "GET /rest/trans/download/config" : xml = Download(q, "configlist")
            Case "GET /rest/trans/download/trigger" : xml = Download(q, "triggerDatas")
            Case "GET /rest/trans/check/configchange" : xml = ConfigChange(q)
            Case "POST /rest/trans/send/smsrequest" : xml = Sms(q, body)
            Case "POST /rest/trans/send/gst/smsrequest" : xml = GstSend(q, body)
            Case "GET /rest/trans/download/gst/info" : js = GstInfo(q)
            Case "POST /website/auth_service_login.php" : js = ServiceLogin(q)
            Case "GET /alert/register.php" : html = Store(q, rq.Url.Query)
            Case Else
                If rq.HttpMethod = "POST" AndAlso p.StartsWith("/rest/trans/upload/master/") Then
                    xml = Master(q, p.Substring(26), body)
                End If
        End Select
        If Changed Then Doc.Save(DataPath)
        If xml IsNot Nothing Then
            Send(c, 200, "application/xml", xml)
        ElseIf js IsNot Nothing Then
            Send(c, 200, "application/json", js)
        ElseIf html IsNot Nothing Then
            Send(c, 200, "text/html", html)
        Else
            Send(c, 404, "text/plain", "No such address: " & rq.HttpMethod & " " & p)
        End If
    End Sub

    Sub Send(c As HttpListenerContext, code As Integer, type As String, text As String)
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        c.Response.StatusCode = code
        c.Response.ContentType = type & "; charset=utf-8"
        c.Response.ContentLength64 = data.Length
        c.Response.OutputStream.Write(data, 0, data.Length)
        c.Response.Close()
    End Sub

#Region "Data file and replies"
    Function Arg(q As Dictionary(Of String, String), key As String) As String
        Dim v As String = Nothing
        Return If(q.TryGetValue(key, v) AndAlso v IsNot Nothing, v.Trim(), "")
    End Function

    ' Text of a child element of the data file, "" when missing.
    Function V(e As XmlNode, name As String) As String
        Dim n As XmlNode = e.SelectSingleNode(name)
        Return If(n Is Nothing, "", n.InnerText.Trim())
    End Function

    Sub SetV(e As XmlNode, name As String, value As String)
        Dim n As XmlNode = e.SelectSingleNode(name)
        If n Is Nothing Then n = e.AppendChild(Doc.CreateElement(name))
        If n.InnerText <> value Then n.InnerText = value : Changed = True
    End Sub

    Function Num(e As XmlNode, name As String) As Integer
        Dim n As Integer
        Integer.TryParse(V(e, name), n)
        Return n
    End Function

    ' True when the date element is set and today is not past it.
    Function InDate(e As XmlNode, name As String) As Boolean
        Dim d As Date
        Return Date.TryParse(V(e, name), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) AndAlso d.Date >= Today
    End Function

    Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    Function FindOutlet(orderno As String) As XmlNode
        For Each o As XmlNode In Doc.DocumentElement.SelectNodes("outlet")
            If orderno <> "" AndAlso Same(V(o, "orderno"), orderno) Then Return o
        Next
        Return Nothing
    End Function

    ' Checks the credentials of a transaction call; returns "" and the outlet, or the error text.
    Function Auth(q As Dictionary(Of String, String), idKey As String, ByRef o As XmlNode) As String
        o = FindOutlet(Arg(q, "orderno"))
        If o Is Nothing OrElse V(o, "serviceuserid") = "" OrElse V(o, "serviceuserid") <> Arg(q, idKey) _
            OrElse V(o, "passcode") <> Arg(q, "passcode") Then Return BadLogin
        If Not Same(V(o, "active"), "no") Then Return ""
        Return NotActive
    End Function

    ' <root><name>value</name>...</root>, from name/value pairs.
    Function X(root As String, ParamArray pairs As String()) As String
        Dim sb As New StringBuilder("<" & root & ">")
        For i As Integer = 0 To pairs.Length - 2 Step 2
            sb.Append("<" & pairs(i) & ">" & SecurityElement.Escape(pairs(i + 1)) & "</" & pairs(i) & ">")
        Next
        Return sb.Append("</" & root & ">").ToString()
    End Function

    ' Error replies carry ERROR_INFO, which downloadsetting looks for, and an error element, which
    ' the userinfo callers show.
    Function Fail(msg As String) As String
        Return X("ERROR_INFO", "status", "error", "message", msg, "error", msg)
    End Function

    Function JsonStatus(status As String, msg As String) As String
        Return Json.Serialize(New Dictionary(Of String, String) From {{"status", status}, {"message", msg}})
    End Function

    Function Md5Hex(s As String) As String
        Using md As Cryptography.MD5 = Cryptography.MD5.Create()
            Return BitConverter.ToString(md.ComputeHash(Encoding.UTF8.GetBytes(s))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ' One line per request in <recordsfolder>/<kind>.txt: time, order number, name, outcome, body
    ' (tab-separated; line breaks in the body written as \n).
    Sub Record(kind As String, orderno As String, name As String, outcome As String, body As String)
        Dim line As String = String.Join(vbTab, Now.ToString("yyyy-MM-dd HH:mm:ss"), orderno, name, outcome,
                                         body.Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n"))
        File.AppendAllText(Path.Combine(RecordsDir, kind & ".txt"), line & vbLf)
    End Sub
#End Region

#Region "Registration"
    ' mode: register (existing customer), auto (auto-provisioning), status (pending check) or
    ' signup (buy now). Success needs the data file to mark the order number as purchased.
    Function Register(q As Dictionary(Of String, String), mode As String) As String
        Dim ord As String = Arg(q, "orderno"), user As String = Arg(q, "userid")
        Dim o As XmlNode = FindOutlet(ord)
        If o Is Nothing Then
            If mode = "status" OrElse ord = "" Then Return Fail(BadLogin)
            o = Doc.DocumentElement.AppendChild(Doc.CreateElement("outlet"))
            SetV(o, "orderno", ord)
            SetV(o, "purchased", "no")
        ElseIf user <> "" AndAlso V(o, "userid") <> "" AndAlso Not Same(V(o, "userid"), user) Then
            Return Fail(BadLogin)
        End If
        If Same(V(o, "active"), "no") Then Return Fail(NotActive)
        If V(o, "userid") = "" AndAlso user <> "" Then SetV(o, "userid", user)
        If V(o, "shopname") = "" AndAlso Arg(q, "shopname") <> "" Then SetV(o, "shopname", Arg(q, "shopname"))
        If Not Same(V(o, "purchased"), "yes") Then
            If V(o, "state") = "" Then SetV(o, "state", "initiated")
            If mode = "status" OrElse mode = "signup" Then
                Return X("response", "status", "inprogress", "message", "Registration of order number " & ord & " waits for the purchase.")
            End If
            Return X("response", "status", "initiated", "message", "Registration of order number " & ord & " initiated. It completes once the purchase is confirmed.")
        End If
        If V(o, "serviceuserid") = "" Then
            Dim top As Integer = 1000
            For Each e As XmlNode In Doc.DocumentElement.SelectNodes("outlet")
                top = Math.Max(top, Num(e, "serviceuserid"))
            Next
            SetV(o, "serviceuserid", CStr(top + 1))
        End If
        If V(o, "passcode") = "" Then SetV(o, "passcode", Guid.NewGuid().ToString("N").Substring(0, 10))
        SetV(o, "state", "registered")
        Return X("response", "status", "success", "message", "Registration completed.", "serviceUserId", V(o, "serviceuserid"),
                 "passcode", V(o, "passcode"), "username", V(o, "userid"))
    End Function

    Function OutletUpdate(q As Dictionary(Of String, String), body As String) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o)
        If err = "" Then
            Try
                Dim d = CType(Json.DeserializeObject(body), Dictionary(Of String, Object))
                Dim first = CType(CType(d("outletDetails"), Object())(0), Dictionary(Of String, Object))
                If first.ContainsKey("outletName") Then SetV(o, "shopname", CStr(first("outletName")))
            Catch ex As Exception
                err = "No outlet details in the request"
            End Try
        End If
        Record("outlets", Arg(q, "orderno"), Arg(q, "outlettypename"), If(err = "", "success", "error"), body)
        Return If(err = "", JsonStatus("success", "Outlet details updated."), JsonStatus("error", err))
    End Function
#End Region

#Region "Transactions"
    Function UserInfo(q As Dictionary(Of String, String)) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o)
        If err <> "" Then Return Fail(err)
        Return X("userinfo", "businessname", If(V(o, "shopname") <> "", V(o, "shopname"), V(o, "orderno")),
                 "smsavailable", CStr(Num(o, "smsbalance")), "validity", V(o, "smsvalidity"),
                 "notification", If(V(o, "notification") = "1", "1", "0"),
                 "notificationValid", If(V(o, "notification") = "1" AndAlso InDate(o, "psvalidity"), "true", "false"),
                 "psavailable", CStr(Num(o, "psbalance")), "validityperiodps", V(o, "psvalidity"))
    End Function

    ' What configchange compares: the outlet's configuration and triggers as the file holds them.
    Function ConfigHash(o As XmlNode) As String
        Dim c As XmlNode = o.SelectSingleNode("configlist"), t As XmlNode = o.SelectSingleNode("triggerDatas")
        Return Md5Hex(If(c Is Nothing, "", c.OuterXml) & "|" & If(t Is Nothing, "", t.OuterXml))
    End Function

    ' configlist: the config elements, then configDateTime. triggerDatas: the trigger elements.
    ' Either download marks the configuration as fetched.
    Function Download(q As Dictionary(Of String, String), root As String) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o)
        If err <> "" Then Return Fail(err)
        Dim item As String = If(root = "configlist", "config", "trigger")
        Dim sb As New StringBuilder("<" & root & ">")
        For Each e As XmlNode In o.SelectNodes(root & "/" & item)
            sb.Append(e.OuterXml)
        Next
        If root = "configlist" Then
            Dim stamp As String = V(o, "configlist/configDateTime")
            If stamp = "" Then stamp = Now.ToString("yyyy-MM-dd HH:mm:ss")
            sb.Append("<configDateTime>" & SecurityElement.Escape(stamp) & "</configDateTime>")
        End If
        SetV(o, "downloaded", ConfigHash(o))
        Return sb.Append("</" & root & ">").ToString()
    End Function

    Function ConfigChange(q As Dictionary(Of String, String)) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o)
        If err <> "" Then Return Fail(err)
        Return X("configchange", "status", If(V(o, "downloaded") = ConfigHash(o), "no", "yes"))
    End Function

    ' Each SMS request spends one unit; none is sent when the balance is 0 or the validity has passed,
    ' or when the request is not one an SMS can be made from (see SmsFault).
    Function Sms(q As Dictionary(Of String, String), body As String) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o)
        Dim type As String = "", status As String = "error", msg As String = err
        If err = "" Then
            status = "failed"
            msg = SmsFault(body, type)
            If msg <> "" Then            ' refused as it is
            ElseIf Num(o, "smsbalance") <= 0 Then
                msg = "SMS balance is 0"
            ElseIf Not InDate(o, "smsvalidity") Then
                msg = "SMS validity expired on " & V(o, "smsvalidity")
            Else
                SetV(o, "smsbalance", CStr(Num(o, "smsbalance") - 1))
                status = "success" : msg = "SMS request accepted"
            End If
        End If
        Record("sms", Arg(q, "orderno"), type, status, body)
        Return If(status = "error", Fail(err), X("response", "status", status, "message", msg))
    End Function

    ' The SMS is made from the request's type and the key/value pairs of its entries
    ' (<sms><type/><attributeValue><entry><key/><value/>...</entry>...</attributeValue></sms>):
    ' "" when they can be read, else why not.
    Function SmsFault(body As String, ByRef type As String) As String
        Dim x As New XmlDocument
        Try
            x.LoadXml(body)
        Catch ex As XmlException
            Return "Not valid XML: " & ex.Message
        End Try
        type = V(x, "sms/type")
        If type = "" OrElse x.SelectNodes("sms/attributeValue/entry/key[following-sibling::*[1][self::value]]").Count = 0 Then Return "No SMS type or values in the request"
        Return ""
    End Function

    Function Master(q As Dictionary(Of String, String), name As String, body As String) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "service_user_id", o), rows As Integer
        If err = "" Then
            Try
                Dim x As New XmlDocument
                x.LoadXml(body)
                rows = x.DocumentElement.SelectNodes("*").Count
            Catch ex As XmlException
                err = "Not valid XML: " & ex.Message
            End Try
        End If
        Record("masters", Arg(q, "orderno"), name, If(err = "", "success", "error"), body)
        If err <> "" Then Return Fail(err)
        Return X("response", "status", "success", "message", rows & " " & name & " rows received")
    End Function

    Function GstSend(q As Dictionary(Of String, String), body As String) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "sid", o)
        Record("gst", Arg(q, "orderno"), "send", If(err = "", "success", "error"), body)
        If err <> "" Then Return Fail(err)
        Return X("response", "status", "success", "message", "GST information received")
    End Function

    ' The outlet's gst records as a JSON array of objects.
    Function GstInfo(q As Dictionary(Of String, String)) As String
        Dim o As XmlNode = Nothing, err As String = Auth(q, "sid", o), reply As String
        If err <> "" Then
            reply = JsonStatus("error", err)
        Else
            Dim list As New List(Of Dictionary(Of String, String))
            For Each g As XmlNode In o.SelectNodes("gst")
                Dim d As New Dictionary(Of String, String)
                For Each f As String In {"code", "type", "tin", "gstin", "gststatecode", "ccode"}
                    d(f) = V(g, f)
                Next
                list.Add(d)
            Next
            reply = Json.Serialize(list)
        End If
        Record("gst", Arg(q, "orderno"), "download", If(err = "", "success", "error"), reply)
        Return reply
    End Function
#End Region

#Region "Service login and store"
    ' auth is the JSON the login form sends; the password in it is the MD5 hex of the typed one.
    Function ServiceLogin(q As Dictionary(Of String, String)) As String
        Dim a As Dictionary(Of String, Object) = Nothing
        Try
            a = TryCast(Json.DeserializeObject(Arg(q, "auth")), Dictionary(Of String, Object))
        Catch ex As Exception
        End Try
        If a Is Nothing Then a = New Dictionary(Of String, Object)
        Dim f = Function(k As String) If(a.ContainsKey(k), CStr(a(k)), "")
        For Each u As XmlNode In Doc.DocumentElement.SelectNodes("serviceuser")
            If V(u, "username") <> "" AndAlso Same(V(u, "username"), f("username")) AndAlso Same(Md5Hex(V(u, "password")), f("password")) _
                AndAlso (V(u, "orderno") = "" OrElse V(u, "orderno") = f("order_no")) _
                AndAlso (V(u, "fulfilmentno") = "" OrElse V(u, "fulfilmentno") = f("fullfillment_no")) Then
                Return JsonStatus("sucess", "Login successful")
            End If
        Next
        Return Json.Serialize(New Dictionary(Of String, String) From {{"status", "failed"}, {"error_message", "Invalid service login details"}})
    End Function

    ' The purchase page: checks eidendity against the MD5 of idendity (order number followed by
    ' the product code) and tells the purchase state the data file holds.
    Function Store(q As Dictionary(Of String, String), query As String) As String
        Dim id As String = Arg(q, "idendity"), ok As Boolean = Same(Md5Hex(id), Arg(q, "eidendity"))
        Dim o As XmlNode = Nothing
        For Each e As XmlNode In Doc.DocumentElement.SelectNodes("outlet")
            If V(e, "orderno") <> "" AndAlso id.StartsWith(V(e, "orderno"), StringComparison.OrdinalIgnoreCase) AndAlso
                (o Is Nothing OrElse V(e, "orderno").Length > V(o, "orderno").Length) Then o = e
        Next
        Dim state As String = If(o Is Nothing, "order number not known yet", "order number " & V(o, "orderno") & ": " &
                                 If(Same(V(o, "purchased"), "yes"), "purchased", "not purchased yet"))
        Record("store", If(o Is Nothing, "", V(o, "orderno")), id, If(ok, "valid", "invalid"), query)
        Dim enc = Function(s As String) SecurityElement.Escape(s)
        Return "<html><head><title>Alert package store</title></head><body><h1>Alert package store</h1>" &
            "<p>Purchase of " & enc(Arg(q, "buyproduct")) & " (product family " & enc(Arg(q, "pfamily_code")) & ") for outlet identity " & enc(id) & ".</p>" &
            "<p>Identity check: " & If(ok, "passed", "failed") & ".</p><p>State: " & enc(state) & ".</p>" &
            "<p>The registration completes once the order number is marked as purchased.</p></body></html>"
    End Function
#End Region
End Module
