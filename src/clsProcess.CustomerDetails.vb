' Runs stored procedures with typed input parameters and bit outputs, and pushes the customer's
' outlet details to a remote server. ExecuteStoredProcedure_TACC uses the shared SQLCONN command.
' It binds each input from the list and adds one bit output parameter per dictionary key. After
' executing, it writes each output value back into the same dictionary.
' Update_existing_customer_details builds a JSON payload from the CommonVariable address fields
' and posts it to TAserverPath. It stores a local "yes" flag on success, so later calls skip the
' request. The first method logs and rethrows errors, while the second only logs them.
Imports Newtonsoft
Imports Newtonsoft.Json.Linq

Partial Friend Class clsProcess

    ''' <summary>
    ''' The output dictionary carries parameter names in, and its values are replaced with the
    ''' results. Input values are ignored.
    ''' </summary>
    Public Sub ExecuteStoredProcedure_TACC(ByVal Spname As String, ByVal param As List(Of GSTCustomerDetails), ByRef output As Dictionary(Of String, String), Optional ByVal commandTimeout As Integer = 30, Optional ByVal isstring As Boolean = False)
        Dim SQLCMD As SqlClient.SqlCommand
        Try
            ' The command is typed Object, so its members are resolved late-bound. It comes from
            ' the shared connection and is opened only if currently closed.
            Dim cmd As Object = CommonVariable.SQLCONN.getCommand()
            If cmd.Connection.State = ConnectionState.Closed Then cmd.Connection.Open()
            SQLCMD = New SqlClient.SqlCommand
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = Spname
            cmd.CommandTimeout = commandTimeout
            Dim gstcustomer As New GSTCustomerDetails
            Dim outPutParam As SqlClient.SqlParameter
            Dim outputdic As Dictionary(Of String, String) = output
            ' Only VarChar (size 200) and Int entries are bound, and entries of any other type are
            ' silently skipped. Int values go through Val, so "12abc" binds as 12 and "abc" as 0.
            For Each gstcustomer In param
                If gstcustomer.Type = SqlDbType.VarChar Then
                    cmd.Parameters.Add(gstcustomer.Key, gstcustomer.Type, 200).value = gstcustomer.Value
                ElseIf gstcustomer.Type = SqlDbType.Int Then
                    cmd.Parameters.Add(gstcustomer.Key, gstcustomer.Type).value = Val(gstcustomer.Value)
                End If

            Next
            ' Every key becomes a Bit output parameter, whatever the procedure declares.
            For Each itemKey As KeyValuePair(Of String, String) In output
                outPutParam = New SqlClient.SqlParameter(itemKey.Key, SqlDbType.Bit, 200)
                outPutParam.Direction = Data.ParameterDirection.Output
                cmd.Parameters.Add(outPutParam)
            Next

            cmd.ExecuteNonQuery()
            ' Keys are copied to a list first because assigning to the dictionary while
            ' enumerating its own Keys collection would throw. A bit result reads back as "True"
            ' or "False", and DBNull reads back as an empty string.
            Dim keyList As List(Of String) = New List(Of String)(outputdic.Keys)
            For Each keyval As String In keyList
                output(keyval) = cmd.Parameters.Item(keyval).value.ToString()
            Next

        Catch SQLex As SqlClient.SqlException
            ' Logged and then rethrown, so the caller still sees the failure.
            WriteErrorLog(SQLex.Message, True, "clsProcess", "ExecuteStoredProcedure_TACC", False, "")
            Throw SQLex
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsProcess", "ExecuteStoredProcedure_TACC", False, "")
            Throw ex
        End Try
    End Sub

    Public Sub Update_existing_customer_details()
        Try
            ' Sends nothing unless CustId is nonzero and both PassCode and OrdNo are non-empty. A
            ' Nothing string compares equal to "" here.
            If CommonVariable.CustId <> 0 And CommonVariable.PassCode <> "" And CommonVariable.OrdNo <> "" Then
                ' An empty flag means no update has succeeded yet. The "yes" branch does nothing,
                ' so at most one successful update is sent, and a failure leaves the flag empty
                ' for a retry on the next call.
                Dim status_update As String = getLocalData("alertUserDetailsUpdateStatus", "LOCAL")
                If status_update = "" Then
                    Dim outletList As New JArray()
                    Dim update_request As New JObject(
                New JProperty("outletName", CommonVariable.shopname),
                New JProperty("adressLine1", CommonVariable.address1),
                New JProperty("adressLine2", CommonVariable.address2),
                New JProperty("outletCity", CommonVariable.address3),
                New JProperty("state", CommonVariable.statename),
                New JProperty("outletTypeName", CommonVariable.PRODUCT_NAME),
                New JProperty("custId", CommonVariable.CustId))

                    outletList.Add(update_request)
                    ' The resulting shape is {"outletDetails":[{outletName, adressLine1, ...,
                    ' custId}]}, a one-element array.
                    Dim finalUpdateRequest As Object = New JObject(New JProperty("outletDetails", outletList))
                    WriteErrorLog(finalUpdateRequest.ToString(), False, "", "", False, "")
                    ' CustId is concatenated as a number, while the passcode, order number and
                    ' product name are URL-encoded into the query string.
                    Dim APIresponse As Object = WRequest(CommonVariable.TAserverPath & "/rest/registration/outlet/update?service_user_id=" & CommonVariable.CustId & "&passcode=" & Web.HttpUtility.UrlEncode(CommonVariable.PassCode) & "&orderno=" & Web.HttpUtility.UrlEncode(CommonVariable.OrdNo) & "&outlettypename=" & Web.HttpUtility.UrlEncode(CommonVariable.PRODUCT_NAME), "POST", finalUpdateRequest.ToString, "application/json")
                    Dim Value As JObject = Json.JsonConvert.DeserializeObject(APIresponse)
                    Dim messge As String
                    Dim status As String

                    If Not Value Is Nothing Then
                        ' A response missing "status" or "message" makes ToString fail, and the
                        ' outer Catch logs that failure.
                        status = Value("status").ToString()
                        messge = Value("message").ToString()
                    End If

                    ' A null response leaves status as Nothing, which falls through to the error
                    ' log.
                    If status = "success" Then
                        setLocalData("alertUserDetailsUpdateStatus", "yes", "LOCAL")
                        WriteErrorLog("Outlet details updated successfully", False, "", "", False, "")
                    Else
                        WriteErrorLog("Outlet details Updation error. Details : " & messge, True, "clsprocess", "Update_existing_customer_details", False, "")
                    End If

                ElseIf status_update = "yes" Then

                End If
            End If
        Catch ex As Exception
            ' Errors are logged but not rethrown, and the flag stays unset, so the next call tries
            ' again.
            WriteErrorLog(ex.Message, True, "clsprocess", "Update_existing_customer_details", True, "")
        End Try

    End Sub

End Class
