Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Web
Imports Newtonsoft.Json

''' <summary>
''' Sends a service login request built from the constructor's values and reports whether the server
''' accepted it.
''' </summary>
Public Class ServiceLogin


    Enum ProductNames
        RPOS7 = 1
        RPOS6 = 2
        DE = 3
    End Enum
    Public Const serviceLoginAPI As String = "/website/auth_service_login.php"

    Dim samServerBasePath As String
    Dim username As String
    Dim password As String
    Dim productCode As Integer
    Dim orderNumber As String
    Dim fulfilmentNumber As String

    ''' <summary>
    ''' SAMServerPAth should hold only the server base, because serviceLoginAPI, which already
    ''' starts with a slash, is appended to it directly.
    ''' </summary>
    Public Sub New(ByVal SAMServerPAth As String, ByVal username As String, ByVal password As String, ByVal productCode As Integer, ByVal orderNumber As String, ByVal fulfilmentNumber As String)
        samServerBasePath = SAMServerPAth

        Me.username = username
        Me.password = password
        Me.productCode = productCode
        Me.orderNumber = orderNumber
        Me.fulfilmentNumber = fulfilmentNumber

    End Sub

    ''' <summary>
    ''' Returns True only when the response's status field, lowercased, equals "sucess". Any other
    ''' status shows error_message in a message box. Any exception is logged and yields False,
    ''' including a missing status field, a non-JSON-object reply or a network failure.
    ''' </summary>
    Public Function getServiceLogin() As Boolean
        Try
            Dim strRespjson As String
            Dim jsonResp As JObject
            Dim sbPostData As StringBuilder
            Dim listPostData As List(Of KeyValuePair(Of String, String))
            Dim objMD5 As MD5
            Dim strPwd As String = ""

            objMD5 = New MD5
            sbPostData = New StringBuilder

            listPostData = New List(Of KeyValuePair(Of String, String))

            listPostData.Add(New KeyValuePair(Of String, String)("username", Me.username))
            listPostData.Add(New KeyValuePair(Of String, String)("password", objMD5.DigestStrToHexStr(Me.password)))
            listPostData.Add(New KeyValuePair(Of String, String)("order_no", Me.orderNumber))
            ' A product code of 3 (DE) sends "200"; every other value, including RPOS7 and RPOS6,
            ' sends "500".
            If (Me.productCode = ServiceLogin.ProductNames.DE) Then
                listPostData.Add(New KeyValuePair(Of String, String)("product_code", "200"))
            Else
                listPostData.Add(New KeyValuePair(Of String, String)("product_code", "500"))

            End If
            listPostData.Add(New KeyValuePair(Of String, String)("fullfillment_no", Me.fulfilmentNumber))
            listPostData.Add(New KeyValuePair(Of String, String)("version", ""))

            ' Builds the JSON object by hand in list order, e.g. {"username" : "u","password" :
            ' "...",...,"version" : ""}; values are inserted as they are.
            sbPostData.Append("{")

            For Each _item As KeyValuePair(Of String, String) In listPostData
                sbPostData.Append("""")
                sbPostData.Append(_item.Key)
                sbPostData.Append("""")
                sbPostData.Append(" : ")
                sbPostData.Append("""")
                sbPostData.Append(_item.Value)
                sbPostData.Append("""")
                ' IndexOf compares pairs by value, so only the final of the six pairs is left
                ' without a trailing comma.
                If (listPostData.IndexOf(_item) <> listPostData.Count - 1) Then
                    sbPostData.Append(",")
                End If
            Next
            sbPostData.Append("}")

            strRespjson = requestServiceLogin(sbPostData.ToString)
            jsonResp = DirectCast(JsonConvert.DeserializeObject(strRespjson), JObject)
            If (jsonResp.Item("status").ToString.ToLower = "sucess") Then
                Return True
            Else
                MsgBox(jsonResp.Item("error_message").ToString)
                Return False
            End If
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "ServiceLogin", "getServiceLogin", False, "")
            Return False
        End Try

    End Function

    Private Function requestServiceLogin(ByVal jsonParams As String) As String
        Try
            ' The JSON text travels as the auth query parameter, while the POST body itself is
            ' empty.
            Dim _url As String = samServerBasePath & ServiceLogin.serviceLoginAPI & "?auth=" & jsonParams
            Dim _byteResponse As Byte()
            Dim _strResponse As String

            Using _webClient As New WebClient
                _webClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                ' The response string is converted to bytes and back with the system default code
                ' page before being returned.
                _byteResponse = Encoding.Default.GetBytes(_webClient.UploadString(_url, "POST", ""))
                _strResponse = Encoding.Default.GetString(_byteResponse)
            End Using

            Return _strResponse
        Catch ex As Exception
            ' Rethrown to getServiceLogin, whose handler logs the message and returns False.
            Throw ex
        End Try

    End Function

End Class
