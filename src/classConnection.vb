''' <summary>
''' Holds one database connection in SQLCONN and runs queries on it through either OLE DB or
''' SqlClient, chosen on every call by a decrypted local "sqltype" setting, where "localdb" means
''' OLE DB. Setting DB, which every constructor does last, hands the connection to getConnection, so
''' the offline flag and application name must already be in place. Each query method opens the
''' connection if it is closed. The scalar and DML methods close it afterward unless told not to,
''' while the fill and reader methods leave it open until closeConnection. For a transaction, call
''' BeginTransaction, pass the returned object with boolClosecon False to the query methods, then
''' call CommitTransaction or RollbackTransaction.
''' </summary>
Class classConnection
    ''' <summary>
    ''' Untyped so it can hold either an OLE DB or a SqlClient connection; every member reaches it
    ''' through late binding, so its provider must match the commands built from the sqltype
    ''' setting.
    ''' </summary>
    Dim SQLCONN
    Dim _dbName As String
    ''' <summary>
    ''' IsOffline and ApplicationName are read only when DB is set, where both go to getConnection,
    ''' so constructors assign them before DB.
    ''' </summary>
    Dim IsOffline As Boolean = False
    Dim ApplicationName As String = ""

    Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, _
ByVal lpExitCode As Long) As Long
    Const PROCESS_QUERY_INFORMATION = 1024
    'Open Connection to a DataBase
    Sub New(ByVal DBNAME As String)
        DB = DBNAME
    End Sub

    'constructor to create connection object for offline storage.

    Sub New(ByVal DBNAME As String, ByVal offline As Boolean)
        ' Set before DB, since the DB setter reads it to choose the getConnection mode.
        IsOffline = offline
        DB = DBNAME
    End Sub
    Sub New(ByVal DBNAME As String, ByVal offline As Boolean, ByVal AppName As String)
        IsOffline = offline
        ApplicationName = AppName
        DB = DBNAME
    End Sub

    'Get a single value from the database for a give query Ex. select hospid from setup.
    Friend Function GetValueFromTbl(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Integer = 30) As Object
        Dim objResult As Object = Nothing
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            Dim cmdQry
            ' Each call reads and decrypts the sqltype setting again; only the text "localdb", in
            ' any letter case, selects OLE DB, and anything else selects SqlClient.
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                cmdQry = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                cmdQry = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            If trans IsNot Nothing Then
                cmdQry.transaction = trans
            End If
            cmdQry.CommandTimeout = commandTimeout
            ' ExecuteScalar gives the first column of the first row; with no rows the result stays
            ' Nothing.
            objResult = cmdQry.ExecuteScalar
            ' Callers inside a transaction pass False, since closing the connection would end the
            ' transaction with it.
            If boolClosecon Then
                SQLCONN.Close()
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "ModCommon", "GetValueFromTbl", True)
            MsgBox(ex.Message)
            ' Outside a transaction the error is only shown and logged, and the caller gets
            ' Nothing, the same as an empty result.
            If trans IsNot Nothing Then
                Throw ex
            Else
                SQLCONN.Close()
            End If
        End Try
        Return objResult
    End Function

    'exxecuting a DML query ex update , delete or cerate a new object.
    Friend Sub ExecuteQry(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Integer = 30000)
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            Dim cmd As Object
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                cmd = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                cmd = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            ' CommandTimeout counts seconds, so the default of 30000 allows about 8.3 hours,
            ' against 30 seconds in GetValueFromTbl.
            cmd.CommandTimeout = commandTimeout
            If trans IsNot Nothing Then
                cmd.transaction = trans
            End If
            cmd.ExecuteNonQuery()
            If boolClosecon Then
                SQLCONN.Close()
            End If
        Catch ex As SqlClient.SqlException
            ' SQL errors are logged with the query text, while other errors below are logged with
            ' their message only.
            WriteErrorLog(ex.Message & vbCrLf & "Query : " & strQry, True, "ModCommon", "ExecuteQry", True)
            ' As in GetValueFromTbl: inside a transaction the error goes to the caller, who rolls
            ' back; otherwise the connection is closed.
            If trans IsNot Nothing Then Throw
            SQLCONN.Close()
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", True)
            If trans IsNot Nothing Then Throw
            ' Without a transaction a failure is only logged, and the caller sees no error.
            SQLCONN.Close()
        End Try
    End Sub
    Friend Sub ExecuteQryUHE(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True)
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            Dim cmd As Object
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                cmd = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                cmd = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            ' No timeout is set here, so the provider default of 30 seconds applies.
            cmd.ExecuteNonQuery()
            If boolClosecon Then
                SQLCONN.Close()
            End If
        Catch ex As Exception
            ' The connection is closed on any error, including one raised inside a caller's open
            ' work, and the error goes on to the caller.
            SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", True)
            Throw
        End Try
    End Sub
    'Returns the whole dataview as bound to the datagridview in the form.

    Friend Function GetDataView(ByVal strQry As String) As DataView
        Try
            ' The view is built over the table from GetDataTable, which has opened the connection
            ' and leaves it open.
            Return New DataView(GetDataTable(strQry))
        Catch ex As Exception
            MsgBox("GetDataTable : " & ex.Message)
            GetDataView = Nothing
            If SQLCONN.state = ConnectionState.Open Then SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "GetDataTable", True)

            Exit Function
        End Try

    End Function

    Friend Function GetDataSet(ByVal strQry As String) As DataSet
        Dim objResult As New DataSet
        Dim sdp As Object = Nothing
        Dim oDBCmd As Object
        Try
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                If SQLCONN.State = ConnectionState.Closed Then SQLCONN.open()
                oDBCmd = New OleDb.OleDbCommand(strQry, SQLCONN)
                sdp = New OleDb.OleDbDataAdapter
            Else
                If SQLCONN.State = ConnectionState.Closed Then SQLCONN.open()
                oDBCmd = New SqlClient.SqlCommand(strQry, SQLCONN)
                sdp = New SqlClient.SqlDataAdapter
            End If
            sdp.SelectCommand = oDBCmd
            ' Fill leaves an already open connection open, so the connection stays open after this
            ' call until something closes it.
            sdp.Fill(objResult)
            Return objResult
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsConnection", "GetDataSet")
            ' Unlike GetDataTable, a failure here reaches the caller after logging, and the
            ' connection is not closed.
            Throw ex
        End Try

    End Function

    'Get the whole datatable of the selected query.
    Friend Function GetDataTable(ByVal strQry As String, Optional ByVal trans As Object = Nothing, Optional ByVal params As Dictionary(Of String, Object) = Nothing) As DataTable
        Dim dtData As DataTable
        Dim da As Object = Nothing
        Dim oDBCmd As Object
        Try
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                If SQLCONN.State = ConnectionState.Closed Then SQLCONN.open()
                oDBCmd = New OleDb.OleDbCommand(strQry, SQLCONN)
                da = New OleDb.OleDbDataAdapter
            Else
                If SQLCONN.State = ConnectionState.Closed Then SQLCONN.open()
                oDBCmd = New SqlClient.SqlCommand(strQry, SQLCONN)
                ' Only SqlClient gets the timeout of 150000 seconds; the OLE DB command keeps the
                ' provider default.
                oDBCmd.CommandTimeout = 150000
                da = New SqlClient.SqlDataAdapter
            End If
            ' Assigned even when trans is Nothing, which leaves the command outside any
            ' transaction; a SqlClient command on a connection with an open transaction needs this
            ' set to run.
            oDBCmd.transaction = trans
            ' The values the query names as @name go in as parameters, never as SQL text.
            If params IsNot Nothing Then
                For Each p As KeyValuePair(Of String, Object) In params
                    ' With OLE DB, parameters bind by position rather than by name, so the markers
                    ' must follow the order in which the dictionary yields its pairs. Example:
                    ' {"@id": 5} with "select name from t where id = @id" runs on SqlClient with
                    ' id 5.
                    oDBCmd.Parameters.AddWithValue(p.Key, p.Value)
                Next
            End If
            dtData = New DataTable
            da.SelectCommand = oDBCmd
            da.Fill(dtData)
            GetDataTable = dtData
        Catch exp As Exception
            WriteErrorLog(exp.Message, True, "clsConnection", "GetDataTable Function", True)
            GetDataTable = Nothing
            ' The connection is closed on error even when trans was given, so the caller's
            ' transaction cannot go on.
            Me.SQLCONN.Close()
        End Try
    End Function
    ''' <summary>
    ''' Every input is sent as a string, and every output is read back as a string of up to 200
    ''' characters, written into the same dictionary the caller passed.
    ''' </summary>
    Friend Sub ExecuteStoredProcedure(ByVal Spname As String, ByVal param As Dictionary(Of String, String), ByRef output As Dictionary(Of String, String), Optional ByVal commandTimeout As Integer = 1000000)
        Dim outputDict As Dictionary(Of String, String) = Nothing
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            Dim cmdSp
            If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
                cmdSp = New OleDb.OleDbCommand(Spname, SQLCONN)
            Else
                cmdSp = New SqlClient.SqlCommand

                cmdSp.Connection = SQLCONN
            End If
            cmdSp.CommandType = CommandType.StoredProcedure
            cmdSp.CommandText = Spname
            cmdSp.CommandTimeout = commandTimeout
            outputDict = output
            For Each inparam As KeyValuePair(Of String, String) In param
                cmdSp.Parameters.AddWithValue(inparam.Key, inparam.Value)
            Next
            Dim output_param As Common.DbParameter

            ' The command makes its own parameters, so they fit OLE DB as well as SqlClient.
            For Each outparam As KeyValuePair(Of String, String) In output
                output_param = cmdSp.CreateParameter()
                output_param.ParameterName = outparam.Key
                output_param.DbType = DbType.String
                output_param.Size = 200
                output_param.Direction = ParameterDirection.Output
                cmdSp.Parameters.Add(output_param)
            Next
            cmdSp.ExecuteNonQuery()


            ' The keys are copied first because writing output(i) while enumerating the
            ' dictionary's own Keys would make the enumerator fail. Example: output {"@msg": ""}
            ' afterward holds the text the procedure set in @msg, and a database null becomes an
            ' empty string.
            Dim parametres As List(Of String) = New List(Of String)(outputDict.Keys)
            Dim i As String
            For Each i In parametres

                output(i) = cmdSp.Parameters.Item(i).Value.ToString
            Next
        Catch ex As SqlClient.SqlException
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteStoredProcedure")
            ' On any failure every output value becomes a message starting with "2##" and nothing
            ' is thrown, so callers must check the outputs; the connection stays open.
            Dim parame As List(Of String) = New List(Of String)(output.Keys)
            Dim j As String
            For Each j In parame
                output(j) = "2##Stored Procedure Execution Failed : " & Spname & ". Please check the datalayer error log."
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteStoredProcedure")
            Dim parame As List(Of String) = New List(Of String)(output.Keys)
            Dim j As String
            For Each j In parame
                output(j) = "2##Stored Procedure Execution Failed : " & Spname & ". Please check the datalayer error log."
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The command is OLE DB whatever the sqltype setting says, and the returned reader keeps the
    ''' connection busy until the caller closes it.
    ''' </summary>
    Friend Function GetDatareader(ByVal strQry As String, Optional ByVal trans As Object = Nothing) As OleDb.OleDbDataReader
        Dim da As Object = Nothing
        Try
            If SQLCONN.State = ConnectionState.Closed Then SQLCONN.open()
            Dim oDBCmd As Object = New OleDb.OleDbCommand(strQry, SQLCONN)
            GetDatareader = oDBCmd.ExecuteReader
        Catch exp As Exception
            WriteErrorLog(exp.Message, True, "clsConnection", "GetDataTable Function", True)
            GetDatareader = Nothing
            Me.SQLCONN.Close()
        End Try
    End Function

    Public Function StartHidden(ByVal ExeFullPath As String, Optional ByVal TimeOutValue As Long = 0) As Boolean
        Try

            ' Returns False without starting anything when the file is missing; otherwise it
            ' returns True as soon as the process starts, without waiting for it.
            If System.IO.File.Exists(ExeFullPath) Then
                Dim pInfo As New System.Diagnostics.ProcessStartInfo(ExeFullPath)
                pInfo.WindowStyle = ProcessWindowStyle.Hidden
                System.Diagnostics.Process.Start(pInfo)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function QryArrValues(ByVal Qry As String) As String
        Dim strArr As String = ""
        Dim dt As DataTable = GetDataTable(Qry)
        For kj As Integer = 0 To dt.Rows.Count - 1
            ' Each row's first column is followed by a comma, so rows 3 and 7 give "3,7," and no
            ' rows give an empty string.
            strArr += Convert.ToString(dt.Rows(kj)(0)) & ","
        Next
        Return strArr
    End Function

    ''' <summary>
    ''' Opens the connection if needed and returns the provider's transaction object, which callers
    ''' pass as trans to the query methods and finally to CommitTransaction or RollbackTransaction.
    ''' </summary>
    Friend Function BeginTransaction()
        If Me.SQLCONN.state = ConnectionState.Closed Then
            Me.SQLCONN.open()
        End If
        BeginTransaction = Me.SQLCONN.begintransaction
    End Function

    Public Function closeConnection()
        ' Only an open connection is closed, so a second call does nothing.
        If Me.SQLCONN.state = ConnectionState.Open Then
            Me.SQLCONN.close()
        End If
    End Function

    Friend Sub CommitTransaction(ByRef TransactionObj As Object)
        ' Late-bound, so it works with either provider's transaction object.
        TransactionObj.commit()
    End Sub


    Friend Sub RollbackTransaction(ByRef TransactionObj As Object)
        TransactionObj.rollback()
    End Sub

    ''' <summary>
    ''' Returns a command already bound to the shared connection but with no text, for callers that
    ''' set CommandText and parameters themselves.
    ''' </summary>
    Function getCommand()
        Dim objCmd
        If fndecript(getLocalData("sqltype", "LOCAL"), "<decryption-key>").ToString.ToLower = "localdb" Then
            objCmd = New OleDb.OleDbCommand
        Else
            objCmd = New SqlClient.SqlCommand
        End If
        objCmd.Connection = Me.SQLCONN
        getCommand = objCmd
    End Function

    Friend Property DB As String
        Get
            Return _dbName
        End Get
        Set(ByVal value As String)
            ' Setting the same name again returns early, so the existing connection is kept rather
            ' than rebuilt.
            If value = DB Then Exit Property
            _dbName = value
            ' getConnection receives the connection field along with the name, the offline flag
            ' and the application name.
            If Not IsOffline Then
                Call getConnection(DB, SQLCONN, False, ApplicationName)
            Else
                Call getConnection(DB, SQLCONN, True, ApplicationName)
            End If
        End Set
    End Property
End Class
