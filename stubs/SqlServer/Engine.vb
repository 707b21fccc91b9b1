' Stand-in for SQL Server's engine: keeps each catalog as a SQLite file, runs the program's T-SQL
' batches on it (rewritten by TSql.vb) with typed results, and runs the POS procedures the program
' calls (sp_my_gstinupdate, crosstab_view) as small real implementations, and parameterized
' statements (sp_executesql).
Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class SqlParam
    Public Name As String        ' e.g. "@RESULT", as sent in the RPC
    Public Value As Object       ' input value (DBNull.Value for NULL); for an output parameter the engine sets it
    Public IsOutput As Boolean
End Class

Public Class SqlResult
    Public Table As DataTable    ' the rows, with typed columns; Nothing for a statement that returns no rows
    Public RowsAffected As Integer = -1
End Class

Public Class SqlFault
    Inherits Exception
    Public Number As Integer
    ''' <summary>
    ''' SQL Server gives 50000 to a RAISERROR raised with message text. Here 50000 is the number of
    ''' every fault that is not mapped to one of SQL Server's own error numbers, so code testing
    ''' Number sees 50000 where SQL Server would report a specific error.
    ''' </summary>
    Public Sub New(message As String, Optional number As Integer = 50000)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

' A result column's .NET type, with the decimal scale and string length of its SQL type.
Friend Class ColType
    Public Type As Type, Scale As Integer, Size As Integer, Name As String
End Class

Partial Public Class Engine
    Private ReadOnly folder, schemaFile As String
    Private Shared ReadOnly NoCase As StringComparer = StringComparer.OrdinalIgnoreCase
    Private ReadOnly conns As New Dictionary(Of String, SqliteConnection)(NoCase)
    Private ReadOnly attached As New Dictionary(Of String, HashSet(Of String))(NoCase)
    Private ReadOnly colTypes As New Dictionary(Of String, Dictionary(Of String, String))(NoCase)
    Private cur As String = "master"         ' the catalog of the statement being run

    Public Sub New(dataFolder As String, schemaFile As String)
        folder = dataFolder : Me.schemaFile = schemaFile
        Directory.CreateDirectory(folder)
        SqliteFunction.RegisterFunction(GetType(TsqlFunction))
        SqliteFunction.RegisterFunction(GetType(DateCollation))
    End Sub

    ' Runs one T-SQL batch with `catalog` as the current database.
    Public Function Batch(catalog As String, sql As String) As List(Of SqlResult)
        Return Run(catalog, Function()
                                Dim res As New List(Of SqlResult)
                                For Each s In Statements(Tokenize(sql)) : Exec(s, res) : Next
                                Return res
                            End Function)
    End Function

    ' Runs a stored procedure called by RPC; sets Value of the output parameters.
    Public Function Rpc(catalog As String, proc As String, params As List(Of SqlParam)) As List(Of SqlResult)
        Return Run(catalog, Function() CallProc(proc, params))
    End Function

    Private Function Run(catalog As String, work As Func(Of List(Of SqlResult))) As List(Of SqlResult)
        Dim saved = cur
        cur = If(String.IsNullOrEmpty(catalog), "master", catalog)
        Try
            Open(cur)
            Return work()
        Catch ex As SqlFault
            Throw
        Catch ex As SqliteException
            Throw Fault(ex.Message)
        Catch ex As Exception
            Throw New SqlFault(ex.Message)
        Finally
            ' cur is restored after every call, so a USE inside a batch lasts only until that
            ' batch ends. In SQL Server, USE changes the connection's database for later batches
            ' as well.
            cur = saved
        End Try
    End Function

    Private Shared Function Fault(message As String) As SqlFault
        Dim m = message.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim()
        Dim g = Regex.Match(m, "^no such table: (?:\w+\.)?(.+)$")
        If g.Success Then Return New SqlFault("Invalid object name '" & g.Groups(1).Value & "'.", 208)
        g = Regex.Match(m, "^no such column: (.+)$")
        If g.Success Then Return New SqlFault("Invalid column name '" & g.Groups(1).Value & "'.", 207)
        g = Regex.Match(m, "near ""(.*)"": syntax error")
        If g.Success Then Return New SqlFault("Incorrect syntax near '" & g.Groups(1).Value & "'.", 102)
        ' Any SQLite UNIQUE failure becomes 2627 with PRIMARY KEY wording and SQLite's own text
        ' appended. SQL Server reports a duplicate in a unique index as 2601 and names the
        ' violated constraint or index.
        If m.Contains("UNIQUE constraint") Then Return New SqlFault("Violation of PRIMARY KEY constraint. Cannot insert duplicate key. (" & m & ")", 2627)
        Return New SqlFault(m)
    End Function

    ' ---- catalogs ----
    Private Function FileOf(catalog As String) As String
        Return Path.Combine(folder, catalog.ToLowerInvariant() & ".db")
    End Function

    ' Opens a catalog; a new one gets the timestamp counter and the schema.
    Private Sub Open(catalog As String)
        If conns.ContainsKey(catalog) Then Return
        ' Any catalog name opens here, and a name not seen before gets a new file with the whole
        ' schema. SQL Server instead fails to open, or to USE, a database that does not exist.
        Dim isNew = Not File.Exists(FileOf(catalog))
        Dim c As New SqliteConnection("Data Source=" & FileOf(catalog))
        c.Open()
        conns(catalog) = c : attached(catalog) = New HashSet(Of String)(NoCase)
        If Not isNew Then Return
        Dim saved = cur
        cur = catalog
        Try
            NonQuery("BEGIN")
            NonQuery("CREATE TABLE __dbts (v integer)")      ' @@dbts: the last rowversion given out
            NonQuery("INSERT INTO __dbts VALUES (2000)")
            For Each b In Regex.Split(File.ReadAllText(schemaFile), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                For Each s In Statements(Tokenize(b)) : Exec(s, New List(Of SqlResult)) : Next
            Next
            NonQuery("COMMIT")
        Catch
            c.Dispose() : conns.Remove(catalog) : File.Delete(FileOf(catalog))
            Throw
        Finally
            cur = saved
        End Try
    End Sub

    Private Function Conn() As SqliteConnection
        Return conns(cur)
    End Function

    ' Makes another catalog visible to the current one's statements as "name".table.
    Private Function Attach(db As String) As String
        Dim q = """" & db & """"
        If attached(cur).Contains(db) Then Return q
        Open(db)
        NonQuery("ATTACH DATABASE " & Lit(FileOf(db)) & " AS " & q)
        attached(cur).Add(db)
        Return q
    End Function

    Private Function NonQuery(sql As String, ParamArray values As Object()) As Integer
        Using cmd As New SqliteCommand(sql, Conn())
            For k = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & k, values(k)) : Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ' ---- statements ----
    ' Splits a batch into statements at ";" and where a new statement keyword starts.
    Private Shared Function Statements(tk As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok)), s As New List(Of Tok), d = 0
        For Each t In tk
            If t.IsO("(") Then d += 1
            If t.IsO(")") Then d -= 1
            If d = 0 AndAlso t.IsO(";") Then
                If s.Count > 0 Then res.Add(s)
                s = New List(Of Tok) : Continue For
            End If
            If d = 0 AndAlso s.Count > 0 AndAlso t.IsW("select", "insert", "update", "delete", "create", "drop", "exec", "execute",
                    "set", "begin", "commit", "rollback", "use") AndAlso Not (t.IsW("select") AndAlso (s(0).IsW("insert", "create") OrElse s.Last().IsW("union", "all", "except", "intersect"))) AndAlso
                    Not (t.IsW("set") AndAlso s(0).IsW("update")) Then
                res.Add(s) : s = New List(Of Tok)
            End If
            s.Add(t)
        Next
        If s.Count > 0 Then res.Add(s)
        Return res
    End Function

    Private Sub Exec(tk As List(Of Tok), res As List(Of SqlResult))
        Select Case tk(0).Text.ToLowerInvariant()
            Case "select"
                Dim into = FindTop(tk, 0, tk.Count - 1, "into")
                If into > 0 Then
                    res.Add(SelectInto(tk(into + 1), tk.Take(into).Concat(tk.Skip(into + 2)).ToList()))
                Else
                    res.Add(New SqlResult With {.Table = Query(tk)})
                End If
            Case "insert", "update", "delete"
                res.Add(New SqlResult With {.RowsAffected = NonQuery(Rewrite(tk))})
            Case "create", "drop"
                If tk(0).IsW("create") AndAlso tk(1).IsW("table") Then CreateTable(tk) Else NonQuery(Rewrite(tk))
                colTypes.Remove(cur)
            Case "exec", "execute"
                res.AddRange(CallProc(tk(1).Text, ExecArgs(tk)))
            Case "begin", "commit", "rollback"
                ' SQLite refuses a BEGIN while a transaction is already open, so a nested BEGIN
                ' TRAN faults here. SQL Server nests it and counts it in @@TRANCOUNT.
                NonQuery(tk(0).Text.ToUpperInvariant())
            Case "use"                                       ' for the rest of this batch
                cur = tk(1).Text : Open(cur)
            ' SET statements are accepted and ignored. SET NOCOUNT ON still leaves RowsAffected
            ' filled, and options such as DATEFORMAT change nothing.
            Case "set"                                       ' session options
            Case Else
                Throw New SqlFault("Incorrect syntax near '" & tk(0).Text & "'.", 102)
        End Select
    End Sub

    ' CREATE TABLE with SQL Server types: the declared type is kept (SQLite reports it back), with
    ' the affinity that holds SQL Server's values; identity columns count in sqlite_sequence, and
    ' rowversion columns are filled by triggers from the catalog's counter.
    Private Sub CreateTable(tk As List(Of Tok))
        Dim open = 3, close = Match(tk, 3), cols As New List(Of String), stamp As String = Nothing
        For Each d In SplitTop(tk, open + 1, close - 1)
            Dim a = d(0), b = d(1)
            ' Table-level CONSTRAINT, PRIMARY KEY, UNIQUE, FOREIGN KEY, CHECK and INDEX entries
            ' are dropped, so unlike in SQL Server they are not enforced. A column's own PRIMARY
            ' KEY is skipped by the loop below, which leaves identity columns as the only keys.
            If tk(a).IsW("constraint", "primary", "unique", "foreign", "check", "index") Then Continue For
            Dim p = a + 2, typ = tk(a + 1).Text.ToLowerInvariant(), args = "", isIdentity = False, rest As New List(Of Tok)
            If p <= b AndAlso tk(p).IsO("(") Then
                Dim e = Match(tk, p)
                If Not tk(p + 1).IsW("max") Then args = Span(tk, p, e)
                p = e + 1
            End If
            While p <= b
                If tk(p).IsW("identity") Then
                    isIdentity = True
                    ' IDENTITY(seed, increment) is skipped, so every identity column counts 1, 2,
                    ' 3 and so on from SQLite's AUTOINCREMENT, whatever seed and step SQL Server
                    ' was given.
                    If p < b AndAlso tk(p + 1).IsO("(") Then p = Match(tk, p + 1)
                ElseIf tk(p).IsW("primary") Then
                    p += 1
                ElseIf Not tk(p).IsW("clustered", "nonclustered") Then
                    rest.Add(tk(p))
                End If
                p += 1
            End While
            Dim lite As String
            Select Case typ
                ' Exact decimal and money values are held as SQLite REAL, a double, and are only
                ' rounded to their scale when read. Values beyond about 15 significant digits
                ' therefore lose precision that SQL Server keeps.
                Case "decimal", "numeric", "money", "smallmoney", "float", "real" : lite = "sql real " & typ & args
                Case "datetime", "date", "smalldatetime", "datetime2" : lite = "sql text " & typ & args & " COLLATE DT"
                Case Else : lite = "sql " & typ & args & If(typ.Contains("char") OrElse typ.Contains("text"), " COLLATE NOCASE", "")
            End Select
            If isIdentity Then lite = "INTEGER PRIMARY KEY AUTOINCREMENT"
            If typ = "timestamp" OrElse typ = "rowversion" Then stamp = Ident(tk(a))
            cols.Add(Ident(tk(a)) & " " & lite & " " & If(rest.Count > 0, Rewrite(rest), ""))
        Next
        Dim table = NameSql(tk(2))
        NonQuery("CREATE TABLE " & table & " (" & String.Join(", ", cols) & ")")
        If stamp Is Nothing Then Return
        Dim bump = " BEGIN UPDATE __dbts SET v = v + 1; UPDATE " & table & " SET " & stamp & " = (SELECT v FROM __dbts) WHERE rowid = NEW.rowid; END"
        NonQuery("CREATE TRIGGER """ & tk(2).Text & "_ts_ins"" AFTER INSERT ON " & table & bump)
        NonQuery("CREATE TRIGGER """ & tk(2).Text & "_ts_upd"" AFTER UPDATE ON " & table & " WHEN NEW." & stamp & " IS OLD." & stamp & bump)
    End Sub

    ' SELECT ... INTO target: a new table with the result's types, then the rows.
    Private Function SelectInto(target As Tok, sel As List(Of Tok)) As SqlResult
        Dim defs = Query(sel).Columns.Cast(Of DataColumn)().Select(Function(c) "[" & c.ColumnName & "] " & SqlTypeOf(c))
        CreateTable(Tokenize("CREATE TABLE " & Span(New List(Of Tok) From {target}, 0, 0) & " (" & String.Join(", ", defs) & ")"))
        colTypes.Remove(cur)
        Return New SqlResult With {.RowsAffected = NonQuery("INSERT INTO " & NameSql(target) & " " & Rewrite(sel))}
    End Function

    Private Shared Function SqlTypeOf(c As DataColumn) As String
        Select Case Type.GetTypeCode(c.DataType)
            Case TypeCode.Int32 : Return "int"
            Case TypeCode.Int64 : Return "bigint"
            Case TypeCode.Int16 : Return "smallint"
            Case TypeCode.Byte : Return "tinyint"
            Case TypeCode.Boolean : Return "bit"
            ' SELECT INTO gives every decimal column precision 38 and every string column
            ' nvarchar. SQL Server copies each source column's own type, precision and choice of
            ' varchar or nvarchar.
            Case TypeCode.Decimal : Return "decimal(38," & CInt(If(c.ExtendedProperties("Scale"), 0)) & ")"
            Case TypeCode.Double : Return "float"
            Case TypeCode.DateTime : Return "datetime"
            Case TypeCode.String : Return "nvarchar(" & If(c.MaxLength > 0, c.MaxLength, 4000) & ")"
            Case Else : Return "varbinary(8000)"
        End Select
    End Function

    ' ---- results ----
    Private Function Query(tk As List(Of Tok)) As DataTable
        Dim dt As New DataTable, rows As New List(Of Object()), hints = SelectHints(tk)
        Using cmd As New SqliteCommand(Rewrite(tk), Conn()), r = cmd.ExecuteReader()
            Dim n = r.FieldCount, types(n - 1) As ColType
            While r.Read()
                Dim v(n - 1) As Object
                r.GetValues(v) : rows.Add(v)
            End While
            For k = 0 To n - 1
                Dim h = If(hints IsNot Nothing AndAlso hints.Count = n, hints(k), New ColType)
                types(k) = If(FromDecl(r.GetDataTypeName(k)), If(h.Type IsNot Nothing, h, Infer(rows, k)))
                Dim name = If(h.Name, r.GetName(k)), j = 0
                While dt.Columns.Contains(If(j = 0, name, name & j)) : j += 1 : End While
                Dim c = dt.Columns.Add(If(j = 0, name, name & j), types(k).Type)
                If types(k).Type Is GetType(String) AndAlso types(k).Size > 0 Then c.MaxLength = types(k).Size
                If types(k).Type Is GetType(Decimal) Then c.ExtendedProperties("Scale") = types(k).Scale
            Next
            For Each v In rows
                For k = 0 To n - 1 : v(k) = ToNet(v(k), types(k)) : Next
                dt.Rows.Add(v)
            Next
        End Using
        Return dt
    End Function

    ' The SQL type of a declared column ("sql real decimal(18,2)") or of a T-SQL type name ("varchar(8)").
    Friend Shared Function FromDecl(decl As String) As ColType
        Dim m = Regex.Match(If(decl, "").ToLowerInvariant(), "(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?\s*(?:collate \w+)?$")
        If Not m.Success Then Return Nothing
        Dim c As New ColType, a1 = m.Groups(2).Value
        Select Case m.Groups(1).Value
            Case "int", "integer" : c.Type = GetType(Int32)
            Case "bigint" : c.Type = GetType(Int64)
            Case "smallint" : c.Type = GetType(Int16)
            Case "tinyint" : c.Type = GetType(Byte)
            Case "bit" : c.Type = GetType(Boolean)
            Case "decimal", "numeric" : c.Type = GetType(Decimal) : c.Scale = If(m.Groups(3).Success, CInt(m.Groups(3).Value), 0)
            Case "money", "smallmoney" : c.Type = GetType(Decimal) : c.Scale = 4
            Case "float", "real", "double" : c.Type = GetType(Double)
            Case "datetime", "date", "smalldatetime", "datetime2" : c.Type = GetType(DateTime)
            Case "timestamp", "rowversion", "binary", "varbinary", "image", "blob" : c.Type = GetType(Byte())
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext"
                c.Type = GetType(String) : c.Size = If(a1 = "max" OrElse a1 = "", -1, CInt(Val(a1)))
            Case Else : Return Nothing
        End Select
        Return c
    End Function

    Private Shared Function Infer(rows As List(Of Object()), k As Integer) As ColType
        Dim kind = 0, big = False
        For Each r In rows
            Dim v = r(k)
            If TypeOf v Is Long Then
                kind = Math.Max(kind, 1) : big = big OrElse CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue
            ElseIf TypeOf v Is Double Then
                kind = Math.Max(kind, 2)
            ElseIf TypeOf v Is Byte() Then
                kind = 4
            ElseIf TypeOf v Is String Then
                kind = Math.Max(kind, 3)
            End If
        Next
        Return New ColType With {.Type = If(kind = 1, If(big, GetType(Int64), GetType(Int32)), If(kind = 2, GetType(Double), If(kind = 4, GetType(Byte()), GetType(String))))}
    End Function

    Private Shared Function ToNet(v As Object, c As ColType) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Dim t = c.Type, d As DateTime
        If t Is GetType(String) Then Return Convert.ToString(v, Inv)
        If t Is GetType(Byte()) Then Return If(TypeOf v Is Byte(), v, BitConverter.GetBytes(Convert.ToInt64(v)).Reverse().ToArray())
        If t Is GetType(DateTime) Then
            If TryDate(v, d) Then Return d
            Throw New SqlFault("Conversion failed when converting date and/or time from character string.", 241)
        End If
        If TypeOf v Is String Then           ' text kept in a numeric column: SQL Server would have converted it
            Dim num As Decimal
            ' An empty or blank string becomes 0 for every numeric type here. SQL Server converts
            ' '' to 0 for int or float but fails when converting it to decimal.
            If Not Decimal.TryParse(CStr(v).Trim(), Globalization.NumberStyles.Float, Inv, num) AndAlso CStr(v).Trim() <> "" Then
                ' The message names the .NET type, such as Int32, where SQL Server names the SQL
                ' type, such as int. SQL Server also uses 245 only for conversions to integer
                ' types and reports numeric conversions as 8114.
                Throw New SqlFault("Conversion failed when converting the varchar value '" & CStr(v) & "' to data type " & t.Name & ".", 245)
            End If
            v = num
        End If
        If t Is GetType(Boolean) Then Return Convert.ToDouble(v) <> 0
        If t Is GetType(Decimal) Then Return Math.Round(Convert.ToDecimal(v, Inv), c.Scale, MidpointRounding.AwayFromZero) + New Decimal(0, 0, 0, False, CByte(c.Scale))
        Return Convert.ChangeType(v, t, Inv)
    End Function

    ' Types for the outer select list's expressions (CONVERT, CAST, COUNT, aggregates of a column ...);
    ' an expression without an alias gets no name, as in SQL Server.
    Private Function SelectHints(tk As List(Of Tok)) As List(Of ColType)
        Dim items = SelectItems(tk)
        If items Is Nothing OrElse items.Any(Function(x) tk(x(1)).IsO("*")) Then Return Nothing
        Return items.Select(Function(x)
                                Dim a = x(0), b = x(1), c = If(Hint(tk, a, b), New ColType)
                                Dim named = (tk(b).Kind = "w"c OrElse tk(b).Kind = "q"c) AndAlso (a = b OrElse tk(b - 1).Kind <> "o"c OrElse tk(b - 1).IsO(")"))
                                If Not named Then c.Name = ""
                                Return c
                            End Function).ToList()
    End Function

    Friend Shared Function SelectItems(tk As List(Of Tok)) As List(Of Integer())
        If Not tk(0).IsW("select") Then Return Nothing
        Dim a = 1
        If tk(a).IsW("distinct") Then a += 1
        If tk(a).IsW("top") Then a += If(tk(a + 1).IsO("("), 4, 2)
        Dim e = FindTop(tk, a, tk.Count - 1, "from", "into", "where", "group", "order", "union")
        Return SplitTop(tk, a, If(e < 0, tk.Count, e) - 1)
    End Function

    Private Function Hint(tk As List(Of Tok), a As Integer, b As Integer) As ColType
        If a = b AndAlso (tk(a).Kind = "w"c OrElse tk(a).Kind = "q"c) Then Return ColTypeOf(tk(a).Text)
        If b <= a OrElse tk(a).Kind <> "w"c OrElse Not tk(a + 1).IsO("(") Then Return Nothing
        Dim close = Match(tk, a + 1)
        Select Case tk(a).Text.ToLowerInvariant()
            Case "count" : Return New ColType With {.Type = GetType(Int32)}
            Case "ident_current", "scope_identity" : Return New ColType With {.Type = GetType(Decimal)}
            Case "getdate", "dateadd" : Return New ColType With {.Type = GetType(DateTime)}
            Case "convert" : Return FromDecl(Span(tk, a + 2, FindTop(tk, a + 2, close, ",") - 1))
            Case "cast" : Return FromDecl(Span(tk, FindTop(tk, a + 2, close, "as") + 1, close - 1))
            Case "sum", "min", "max", "avg", "isnull"
                Dim s = a + 2, e = FindTop(tk, s, close - 1, ",")
                e = If(e < 0, close, e) - 1
                If tk(s).IsW("case") Then s = FindTop(tk, s + 1, close, "then") + 1 : e = s
                Return Hint(tk, s, e)
        End Select
        Return Nothing
    End Function

    ' The declared type of a column name in the current catalog's tables.
    Private Function ColTypeOf(name As String) As ColType
        Dim map As Dictionary(Of String, String) = Nothing
        If Not colTypes.TryGetValue(cur, map) Then
            map = New Dictionary(Of String, String)(NoCase)
            Dim tables As New List(Of String)
            Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table'", Conn()), r = cmd.ExecuteReader()
                While r.Read() : tables.Add(r.GetString(0)) : End While
            End Using
            For Each t In tables
                Using cmd As New SqliteCommand("PRAGMA table_info(""" & t & """)", Conn()), r = cmd.ExecuteReader()
                    While r.Read()
                        If Not map.ContainsKey(r.GetString(1)) Then map(r.GetString(1)) = r.GetString(2)
                    End While
                End Using
            Next
            colTypes(cur) = map
        End If
        Dim decl As String = Nothing
        Return If(map.TryGetValue(name, decl), FromDecl(decl), Nothing)
    End Function

    ' ---- procedures ----
    ' EXEC name value, @name = value ...
    Private Shared Function ExecArgs(tk As List(Of Tok)) As List(Of SqlParam)
        Dim ps As New List(Of SqlParam)
        For Each d In SplitTop(tk, 2, tk.Count - 1)
            Dim p As New SqlParam, k = d(0), neg = False
            If tk(k).Kind = "v"c AndAlso k < d(1) AndAlso tk(k + 1).IsO("=") Then p.Name = tk(k).Text : k += 2
            If tk(k).IsO("-") Then neg = True : k += 1
            Dim t = tk(k)
            If t.Kind = "s"c Then
                p.Value = t.Text
            ElseIf t.Kind = "n"c Then
                p.Value = If(neg, -1, 1) * Decimal.Parse(t.Text, Inv)
            ElseIf t.IsW("null") Then
                p.Value = DBNull.Value
            Else
                Throw New SqlFault("Incorrect syntax near '" & t.Text & "'.", 102)
            End If
            ps.Add(p)
        Next
        Return ps
    End Function

    ' A procedure argument by name, else the pos-th one given without a name.
    Private Shared Function Arg(ps As List(Of SqlParam), pos As Integer, name As String) As Object
        Dim p = ps.FirstOrDefault(Function(x) x.Name IsNot Nothing AndAlso x.Name.TrimStart("@"c).Equals(name, StringComparison.OrdinalIgnoreCase))
        If p Is Nothing Then p = ps.Where(Function(x) String.IsNullOrEmpty(x.Name)).ElementAtOrDefault(pos)
        Return If(p Is Nothing OrElse p.IsOutput, Nothing, p.Value)
    End Function

    Private Function CallProc(name As String, ps As List(Of SqlParam)) As List(Of SqlResult)
        Select Case name.Split("."c).Last().Trim("["c, "]"c).ToLowerInvariant()
            Case "sp_my_gstinupdate" : Return GstinUpdate(ps)
            Case "crosstab_view" : Return Crosstab(ps)
            Case "sp_executesql" : Return ExecuteSql(ps)
        End Select
        Throw New SqlFault("Could not find stored procedure '" & name & "'.", 2812)
    End Function

    ' sp_my_gstinupdate @code, @type, @gstno, @statecode [, @COMPANYCODE], @RESULT bit OUTPUT:
    ' stores a party's GSTIN and state code (type S... a supplier, else a customer; with a company
    ' code the distribution product's party master acmas). @RESULT tells whether the party exists.
    Private Function GstinUpdate(ps As List(Of SqlParam)) As List(Of SqlResult)
        Dim code = Arg(ps, 0, "code"), typ = Convert.ToString(Arg(ps, 1, "type")), gst = Convert.ToString(Arg(ps, 2, "gstno"))
        Dim state = Arg(ps, 3, "statecode"), comp = Arg(ps, 4, "companycode"), sql As String
        If comp IsNot Nothing AndAlso Not TypeOf comp Is DBNull Then
            sql = "UPDATE acmas SET gstin = @p0, statecode = @p1 WHERE code = @p2"
        ElseIf typ.StartsWith("S", StringComparison.OrdinalIgnoreCase) Then
            sql = "UPDATE med_supplier_mast SET msup_gstin = @p0, msup_state_code = @p1 WHERE msup_supp_code = @p2"
        Else
            sql = "UPDATE med_customer_mast SET mcm_gstin = @p0, mcm_state_code = @p1 WHERE mcm_cust_code = @p2"
        End If
        Dim n = NonQuery(sql, gst, If(state, DBNull.Value), If(code, DBNull.Value))
        For Each p In ps.Where(Function(x) x.IsOutput) : p.Value = n > 0 : Next
        Return New List(Of SqlResult) From {New SqlResult With {.RowsAffected = n}}
    End Function

    ' sp_executesql @stmt, @params, @name = value ...: runs the statement with each parameter's
    ' value standing where the statement names it.
    Private Function ExecuteSql(ps As List(Of SqlParam)) As List(Of SqlResult)
        Dim res As New List(Of SqlResult)
        ' The @params declarations in the second argument are never read. Each value's literal
        ' form comes from its .NET type, and OUTPUT parameters of the statement get no value back,
        ' unlike in SQL Server's sp_executesql.
        For Each s In Statements(Tokenize(CStr(ps(0).Value)))
            For k = 0 To s.Count - 1
                Dim t = s(k), p = ps.Skip(2).FirstOrDefault(Function(x) t.Kind = "v"c AndAlso x.Name.Equals(t.Text, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then Continue For
                If TypeOf p.Value Is DBNull Then
                    s(k) = New Tok With {.Kind = "w"c, .Text = "null"}
                ElseIf TypeOf p.Value Is String Then
                    s(k) = New Tok With {.Kind = "s"c, .Text = CStr(p.Value)}
                Else
                    s(k) = New Tok With {.Kind = "n"c, .Text = Convert.ToString(p.Value, Inv)}
                End If
            Next
            Exec(s, res)
        Next
        Return res
    End Function

    ' crosstab_view @select, @sumfunc, @pivot, @table, @target: keeps the query's first column and
    ' adds one column per value of @pivot in @table, the aggregate taken over that value's rows;
    ' the result replaces table @target.
    Private Function Crosstab(ps As List(Of SqlParam)) As List(Of SqlResult)
        Dim sel = CStr(Arg(ps, 0, "select")), agg = CStr(Arg(ps, 1, "sumfunc")), pivot = CStr(Arg(ps, 2, "pivot"))
        Dim table = CStr(Arg(ps, 3, "table")), target = CStr(Arg(ps, 4, "target"))
        Dim values = Query(Tokenize("SELECT DISTINCT " & pivot & " FROM " & table & " WHERE " & pivot & " IS NOT NULL ORDER BY 1"))
        Dim qt = Tokenize(sel), items = SelectItems(qt), o = agg.IndexOf("("c), c = agg.LastIndexOf(")"c)
        Dim cols = values.Rows.Cast(Of DataRow)().Select(Function(r) ", " & agg.Substring(0, o + 1) & "CASE WHEN " & pivot & " = " & Lit(r(0).ToString()) &
            " THEN " & agg.Substring(o + 1, c - o - 1) & " END" & agg.Substring(c) & " AS [" & r(0).ToString() & "]")
        Dim from = FindTop(qt, 0, qt.Count - 1, "from")
        NonQuery("DROP TABLE IF EXISTS " & NameSql(Tokenize(target)(0)))
        colTypes.Remove(cur)
        Dim res As New List(Of SqlResult)
        Exec(Tokenize("SELECT " & Span(qt, items(0)(0), items(0)(1)) & String.Concat(cols) & " INTO " & target & " " & sel.Substring(qt(from).Start)), res)
        Return res
    End Function
End Class
