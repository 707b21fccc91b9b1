' Finds enabled scheduler entries whose time of day has passed and that have no log row for today,
' runs each one, and records the outcome in the scheduler log. Each run first inserts a log row
' with status P, reads back its identity, and marks it C only on success, so a row exists even
' when the job fails. Activities 62 and 101 call local report routines, while the rest are checked
' against their recurrence type and passed to CreateTrigger. CreateAccObject separately binds the
' accounts component for the current product code.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports System.Web
Imports System.Data.Sql
Imports Newtonsoft.Json

Partial Friend Class clsProcess

    Sub SchedulerTrigger()
        Dim SQLStr As String
        Dim DT As New DataTable
        Dim I As Integer
        Dim currentTime As Integer
        Dim IsDue As Boolean
        Dim LogID As Long
        Dim CurDate As String
        Dim result As String
        Dim hasError As Integer
        Try
            CurDate = Format(Now, "HH:mm")
            ' Minutes since midnight, e.g. 14:35 gives 14*60+35 = 875, compared with the same
            ' conversion of AS_TIME in SQL.
            currentTime = CInt(Format(Now, "HH")) * 60 + CInt(Format(Now, "mm"))
            ' An entry with AS_TIME "09:30" becomes 9*60+30 = 570, so it is due at 875; the
            ' subquery drops any entry already logged today, whatever its status, so each entry
            ' runs at most once per day.
            SQLStr = "select * from TA_scheduler where as_enabled <> 0 and cast(left(as_time,charindex(':',as_time)-1) as int) * 60 + cast(right(as_time,charindex(':',as_time)-1) as int) <= " & _
                currentTime & " and  AS_ID NOT IN(select ASL_AS_ID from ta_scheduler_log WHERE ASL_DATE= '" & Format(Now.Date, "yyyy-MM-dd") & "' AND cast(left(as_time,charindex(':',as_time)-1) as int) * 60 + cast(right(as_time,charindex(':',as_time)-1) as int)<=" & currentTime & ") "

            DT = SQLCONN.GetDataTable(SQLStr, Nothing)

            For I = 0 To DT.Rows.Count - 1
                If PRODUCTCODE = 1 Then
                    ' With product code 1 the target database name is switched per row from the
                    ' entry's company code before its job runs.
                    fetchDBName = getFetchDBname(DT.Rows(I)("AS_CMP_CODE"))
                End If
                ' These two activities skip the recurrence check and run as soon as their time has
                ' passed.
                If DT.Rows(I)("AS_ACD_ID") = 62 Or DT.Rows(I)("AS_ACD_ID") = 101 Then
                    SQLCONN.ExecuteQry("INSERT INTO TA_scheduler_lOG(ASL_AS_ID,ASL_TIME,ASL_DATE,ASL_STATUS,ASL_DETAIL) VALUES(" & _
                     DT.Rows(I)("AS_ID") & ",'" & Replace(DT.Rows(I)("as_time") & "", "'", "''") & "', '" & Format(Now.Date, "yyyy-MM-dd") & "' ,'P','' )", True, Nothing, 30000)
                    ' Reads back the new log row's identity so the status and detail updates below
                    ' target it.
                    LogID = SQLCONN.GetValueFromTbl("SELECT IDENT_CURRENT('TA_scheduler_lOG')", True, Nothing, 30)
                    If DT.Rows(I)("AS_ACD_ID") = 62 Then
                        result = TenderwiseSummary()
                    Else
                        result = ProductWiseSales(DT.Rows(I)("AS_DATE"), DT.Rows(I)("AS_PERFORM") & "")
                    End If
                    ' A result containing ERROR_INFO keeps status P and stores up to 500
                    ' characters as detail; only an explicit <STATUS>C</STATUS> marks completion.
                    If InStr(UCase(result), "ERROR_INFO") <> 0 Then
                        SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_DETAIL = '" & Replace(Trim(Mid(result, 1, 500)), "'", "''") & "' WHERE ASL_ID = " & LogID, True, Nothing, 30000)
                    ElseIf InStr(UCase(result), "<STATUS>C</STATUS>") <> 0 Then
                        SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_STATUS = 'C' WHERE ASL_ID = " & LogID, True, Nothing, 30000)
                    End If
                Else
                    IsDue = False
                    If UCase(DT.Rows(I)("AS_TYPE")) = "DAILY" Then
                        IsDue = True
                    ElseIf UCase(DT.Rows(I)("AS_TYPE")) = "DAY" And Not InStr(DT.Rows(I)("AS_PERFORM"), CStr(Now.DayOfWeek)) = 0 Then
                        IsDue = True
                    ElseIf UCase(DT.Rows(I)("AS_TYPE")) = "MONTHLY" And DT.Rows(I)("AS_PERFORM") = Now.Day.ToString Then
                        IsDue = True
                    ElseIf UCase(DT.Rows(I)("AS_TYPE")) = "EOM" And IsLastDay(Now) Then
                        IsDue = True
                    End If
                    ' Entries not due today get no log row, so they are read again on every call
                    ' that day.
                    If IsDue Then
                        SQLCONN.ExecuteQry("INSERT INTO TA_scheduler_lOG(ASL_AS_ID,ASL_TIME,ASL_DATE,ASL_STATUS,ASL_DETAIL) VALUES(" & _
                             DT.Rows(I)("AS_ID") & ",'" & Replace(DT.Rows(I)("AS_time") & "", "'", "''") & "', '" & Format(Now.Date, "yyyy-MM-dd") & "' ,'P','' )", True, Nothing, 30000)
                        hasError = 1
                        LogID = SQLCONN.GetValueFromTbl("SELECT IDENT_CURRENT('TA_scheduler_lOG')", True, Nothing, 30)
                        ' Status becomes C only when CreateTrigger returns True; otherwise the row
                        ' stays P and the entry is still skipped for the rest of the day.
                        If CreateTrigger(LogID, DT.Rows(I)("AS_ACH_ID") & "", Val(DT.Rows(I)("AS_ACD_ID") & ""), DT.Rows(I)("AS_ID")) Then
                            SQLCONN.ExecuteQry("UPDATE TA_scheduler_lOG SET ASL_STATUS = 'C' WHERE ASL_ID = " & LogID, True, Nothing, 30000)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop; entries not yet reached are picked up on a later call.
            WriteErrorLog(ex.Message, True, "clsProcess", "SchedulerTrigger", False, "")
        Finally
            DT = Nothing
        End Try
    End Sub

    Public Sub CreateAccObject()
        AccountsDLL = Nothing

        ' Each product code creates its own late-bound component and connects it with that
        ' product's key; any other code leaves AccountsDLL as Nothing.
        Select Case PRODUCTCODE

            Case 0
                AccountsDLL = CreateObject("RayAccounts.clsGFTAccounts")
                AccountsDLL.tracdbconnection("RE")
            Case 3
                AccountsDLL = CreateObject("AccountsFNBGFT.clsGFTAccounts")
                AccountsDLL.tracdbconnection("RPOS")
            Case 5
                AccountsDLL = CreateObject("AccountsRetailGFT.clsGFTAccounts")
                AccountsDLL.tracdbconnection("RPOS7")
            Case 1
                AccountsDLL = CreateObject("AccountsDistGFT.clsGFTAccounts")
                AccountsDLL.tracdbconnection("DE")
        End Select

    End Sub

End Class
