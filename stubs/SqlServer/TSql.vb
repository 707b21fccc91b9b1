' Stand-in for SQL Server's T-SQL dialect: turns the T-SQL the program sends into SQLite SQL
' (tokens, qualified names, functions, TOP, table hints, string +) and supplies the T-SQL
' functions and the datetime collation that SQLite lacks.
Imports System.Data
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Only these hints are removed, unlike SQL Server, which also accepts others such as xlock,
''' serializable or INDEX(...); those reach SQLite unchanged.
''' </summary>
Friend Class Tok
    Public Kind As Char                  ' w word or name, q [quoted] name, s string, n number, v @variable, o operator
    Public Text As String                ' a string literal's value; a dotted name's last part
    Public Parts As List(Of Tok)         ' the parts of db..table or table.column (Nothing marks an empty part)
    Public Src As String, Start, Finish As Integer
    Public Function IsW(ParamArray words As String()) As Boolean
        Return Kind = "w"c AndAlso Parts Is Nothing AndAlso words.Any(Function(x) x.Equals(Text, StringComparison.OrdinalIgnoreCase))
    End Function
    Public Function IsO(op As String) As Boolean
        Return Kind = "o"c AndAlso Text = op
    End Function
End Class

Partial Public Class Engine
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly Hints As String() = {"nolock", "readuncommitted", "rowlock", "updlock", "holdlock", "readpast", "tablock", "nowait"}
    Private Shared ReadOnly StrFuncs As String() = {"ltrim", "rtrim", "upper", "lower", "replace", "substring", "left", "right", "formatdatetime"}
    Private Shared ReadOnly Breaks As String() = {",", "=", "<", ">", "<=", ">=", "<>", "!=", "and", "or", "not", "as", "from", "where", "then",
        "else", "when", "end", "case", "select", "on", "like", "in", "between", "is", "set", "values", "by", "having", "union", "into", "join"}

    Friend Shared Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = sql.Length
        While i < n
            Dim c = sql(i), s = i
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2) : i = If(e < 0, n, e + 2) : Continue While
            End If
            Dim t As New Tok With {.Src = sql, .Start = s}
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 1 : c = "'"c
            If c = "'"c Then
                Dim sb As New StringBuilder : i += 1
                Do
                    If i >= n Then Throw New SqlFault("Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 105)
                    If sql(i) <> "'"c Then
                        sb.Append(sql(i)) : i += 1
                    ElseIf i + 1 < n AndAlso sql(i + 1) = "'"c Then
                        sb.Append("'"c) : i += 2
                    Else
                        i += 1 : Exit Do
                    End If
                Loop
                t.Kind = "s"c : t.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                ' The first closing bracket or quote ends the name, so an escaped ]] or doubled
                ' quote inside a name is not read as SQL Server reads it.
                Dim e = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If e < 0 Then Throw New SqlFault("Unclosed quotation mark before the character string '" & sql.Substring(i) & "'.", 105)
                t.Kind = "q"c : t.Text = sql.Substring(i + 1, e - i - 1) : i = e + 1
            ElseIf Char.IsLetter(c) OrElse "_#@".IndexOf(c) >= 0 Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_#@$".IndexOf(sql(i)) >= 0) : i += 1 : End While
                t.Kind = If(c = "@"c, "v"c, "w"c) : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                ' Only digits and dots are taken, so a float literal with an exponent such as 1E5
                ' splits into a number and a word here, unlike SQL Server.
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                t.Kind = "n"c : t.Text = sql.Substring(s, i - s)
            Else
                i += 1 : t.Kind = "o"c : t.Text = c
                If "<>!".IndexOf(c) >= 0 Then                ' T-SQL also reads "< =" with blanks between
                    Dim j = i
                    While j < n AndAlso sql(j) = " "c : j += 1 : End While
                    If j < n AndAlso (sql(j) = "="c OrElse (c = "<"c AndAlso sql(j) = ">"c)) Then t.Text &= sql(j) : i = j + 1
                End If
            End If
            t.Finish = i : r.Add(t)
        End While
        ' Dotted names become one token: a.b, db..t, db.dbo.t (but not t.*)
        Dim m As New List(Of Tok), k = 0
        While k < r.Count
            Dim t = r(k)
            If t.Kind = "w"c OrElse t.Kind = "q"c Then
                Dim parts As New List(Of Tok) From {t}
                While k + 2 < r.Count AndAlso r(k + 1).IsO(".")
                    Dim nx = r(k + 2)
                    If nx.Kind = "w"c OrElse nx.Kind = "q"c Then
                        parts.Add(nx) : k += 2
                    ElseIf nx.IsO(".") Then
                        parts.Add(Nothing) : k += 1
                    Else
                        Exit While
                    End If
                End While
                If parts.Count > 1 Then t = New Tok With {.Kind = "w"c, .Parts = parts, .Text = parts.Last().Text, .Src = sql, .Start = t.Start, .Finish = parts.Last().Finish}
            End If
            m.Add(t) : k += 1
        End While
        Return m
    End Function

    Friend Shared Function Match(tk As List(Of Tok), open As Integer) As Integer
        Dim d = 0
        For i = open To tk.Count - 1
            If tk(i).IsO("(") Then d += 1
            If tk(i).IsO(")") Then d -= 1 : If d = 0 Then Return i
        Next
        Throw New SqlFault("Incorrect syntax near '('.", 102)
    End Function

    ' Index of the first token in [a, b] at bracket depth 0 that is one of the words or operators, else -1.
    Friend Shared Function FindTop(tk As List(Of Tok), a As Integer, b As Integer, ParamArray words As String()) As Integer
        Dim d = 0
        For i = a To b
            If tk(i).IsO("(") Then d += 1
            If tk(i).IsO(")") Then d -= 1
            If d = 0 AndAlso (tk(i).IsW(words) OrElse (tk(i).Kind = "o"c AndAlso words.Contains(tk(i).Text))) Then Return i
        Next
        Return -1
    End Function

    ' The comma-separated pieces of [a, b] at depth 0, as index pairs.
    Friend Shared Function SplitTop(tk As List(Of Tok), a As Integer, b As Integer) As List(Of Integer())
        Dim r As New List(Of Integer())
        While a <= b
            Dim c = FindTop(tk, a, b, ",")
            If c < 0 Then c = b + 1
            r.Add({a, c - 1}) : a = c + 1
        End While
        Return r
    End Function

    Friend Shared Function Span(tk As List(Of Tok), a As Integer, b As Integer) As String
        Return tk(a).Src.Substring(tk(a).Start, tk(b).Finish - tk(a).Start)
    End Function

    Friend Shared Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Friend Shared Function Ident(t As Tok) As String
        If t.Kind = "w"c AndAlso Regex.IsMatch(t.Text, "^[A-Za-z_][A-Za-z0-9_]*$") Then Return t.Text
        Return """" & t.Text.Replace("""", """""") & """"
    End Function

    ' A name as SQLite sees it: dbo. dropped, another catalog attached (db..t, db.dbo.t).
    Private Function NameSql(t As Tok) As String
        If t.Parts Is Nothing Then Return Ident(t)
        Dim p As New List(Of Tok)(t.Parts)
        If p(0) IsNot Nothing AndAlso p(0).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then p.RemoveAt(0)
        Dim prefix = ""
        If p.Count >= 3 Then
            Dim db = p(0).Text
            p.RemoveRange(0, 2)
            If Not db.Equals(cur, StringComparison.OrdinalIgnoreCase) Then prefix = Attach(db) & "."
        End If
        Return prefix & String.Join(".", p.Select(Function(x) Ident(x)))
    End Function

    ' SQLite affinity keeping the value class SQL Server would have for a CAST or CONVERT.
    Private Shared Function Affinity(type As String) As String
        Dim c = FromDecl(type)
        If c Is Nothing Then Return "TEXT"
        If c.Type Is GetType(Decimal) OrElse c.Type Is GetType(Double) Then Return "REAL"
        If c.Type Is GetType(String) OrElse c.Type Is GetType(DateTime) Then Return "TEXT"
        Return "INTEGER"
    End Function

    Private Class Frame
        Public Limit As String, Suffix As String = "", SkipAt As Integer = -1, SkipTo As Integer
    End Class

    ' Rewrites one T-SQL statement into SQLite SQL.
    Private Function Rewrite(tk As List(Of Tok)) As String
        Dim sb As New StringBuilder, st As New Stack(Of Frame), concat = ConcatPluses(tk), i = 0
        st.Push(New Frame)
        While i < tk.Count
            Dim t = tk(i), f = st.Peek(), nx = If(i + 1 < tk.Count, tk(i + 1), Nothing)
            If i = f.SkipAt Then i = f.SkipTo : Continue While
            Dim lw = If(t.Kind = "w"c, t.Text.ToLowerInvariant(), "")
            If t.IsO("(") AndAlso nx IsNot Nothing AndAlso nx.IsW(Hints) Then i = Match(tk, i) + 1 : Continue While
            If lw = "with" AndAlso nx IsNot Nothing AndAlso nx.IsO("(") AndAlso i + 2 < tk.Count AndAlso tk(i + 2).IsW(Hints) Then
                i = Match(tk, i + 1) + 1 : Continue While
            End If
            If lw = "top" AndAlso i > 0 AndAlso tk(i - 1).IsW("select", "distinct") Then
                ' Only a plain count is taken; PERCENT and WITH TIES, which SQL Server accepts
                ' after TOP, are not understood and pass on as names.
                If nx.IsO("(") Then f.Limit = tk(i + 2).Text : i += 4 Else f.Limit = nx.Text : i += 2
                Continue While
            End If
            If t.Kind = "w"c AndAlso nx IsNot Nothing AndAlso nx.IsO("(") AndAlso Not tk(i + 2).IsW(Hints) Then   ' function call
                Dim close = Match(tk, i + 1), fr As New Frame, skip = 2
                Select Case lw
                    Case "isnull" : sb.Append("ifnull(")
                    Case "substring" : sb.Append("substr(")
                    Case "len" : sb.Append("length(rtrim(") : fr.Suffix = ")"
                    Case "getdate" : sb.Append("tsql('getdate') ") : i = close + 1 : Continue While
                    Case "ident_current"
                        sb.Append("(SELECT seq FROM sqlite_sequence WHERE name = " & Lit(tk(i + 2).Text) & " COLLATE NOCASE) ")
                        i = close + 1 : Continue While
                    Case "scope_identity" : sb.Append("last_insert_rowid() ") : i = close + 1 : Continue While
                    Case "charindex", "month", "day", "year", "datediff", "left", "right", "dateadd", "formatdatetime"
                        Dim int = lw = "charindex" OrElse lw = "month" OrElse lw = "day" OrElse lw = "year" OrElse lw = "datediff"
                        sb.Append(If(int, "CAST(", "") & "tsql('" & lw & "'")
                        If int Then fr.Suffix = " AS INTEGER)"
                        If lw = "datediff" OrElse lw = "dateadd" Then
                            sb.Append(", " & Lit(tk(i + 2).Text)) : skip = 3            ' the unit: minute, month ...
                        Else
                            sb.Append(", ")
                        End If
                    Case "convert"
                        Dim typ = CastType(tk, i + 1, close)
                        sb.Append("CAST(tsql('convert', " & Lit(typ)) : fr.Suffix = " AS " & Affinity(typ) & ")" : skip = FindTop(tk, i + 2, close - 1, ",") - i
                    Case "cast"
                        Dim typ = CastType(tk, i + 1, close)
                        sb.Append("CAST(tsql('convert', " & Lit(typ) & ", ") : fr.Suffix = " AS " & Affinity(typ) & ")"
                        fr.SkipAt = FindTop(tk, i + 2, close - 1, "as") : fr.SkipTo = close
                    Case Else : sb.Append(NameSql(t) & "(")
                End Select
                st.Push(fr) : i += skip : Continue While
            End If
            If t.IsO("(") Then
                st.Push(New Frame) : sb.Append("( ")
            ElseIf t.IsO(")") Then
                If st.Count > 1 Then st.Pop()
                sb.Append(If(f.Limit IsNot Nothing, "LIMIT " & f.Limit & " ", "") & ")" & f.Suffix & " ")
            ElseIf t.Kind = "v"c Then
                Select Case t.Text.ToLowerInvariant()
                    Case "@@dbts" : sb.Append("(SELECT v FROM __dbts) ")
                    ' Only @@dbts is known; declared variables and built-ins such as @@ROWCOUNT or
                    ' @@IDENTITY raise error 137 here, unlike SQL Server.
                    Case Else : Throw New SqlFault("Must declare the scalar variable """ & t.Text & """.", 137)
                End Select
            ElseIf t.Kind = "s"c Then
                sb.Append(Lit(t.Text) & " ")
            ElseIf t.IsO("+") AndAlso concat.Contains(i) Then
                sb.Append("|| ")
            ElseIf t.Kind = "w"c OrElse t.Kind = "q"c Then
                sb.Append(NameSql(t) & " ")
            Else
                sb.Append(t.Text & " ")
            End If
            i += 1
        End While
        If st.Last().Limit IsNot Nothing Then sb.Append("LIMIT " & st.Last().Limit)
        Return sb.ToString()
    End Function

    Private Class Seg
        Public Plus As New List(Of Integer), Str As Boolean
    End Class

    ' The + tokens that join strings: those in an expression run holding a string literal, a
    ' string function's result or a CAST / CONVERT to a character type (T-SQL decides by the
    ' operands' types); a string function inside a numeric CAST leaves the + arithmetic.
    Private Shared Function ConcatPluses(tk As List(Of Tok)) As HashSet(Of Integer)
        Dim res As New HashSet(Of Integer), st As New Stack(Of Seg), opens As New Stack(Of Integer)
        Dim done As Action(Of Seg) = Sub(s) If s.Str Then res.UnionWith(s.Plus)
        st.Push(New Seg)
        For i = 0 To tk.Count - 1
            Dim t = tk(i)
            If t.IsO("(") Then
                st.Push(New Seg) : opens.Push(i)
            ElseIf t.IsO(")") AndAlso opens.Count > 0 Then
                done(st.Pop())
                Dim o = opens.Pop(), fn = If(o > 0, tk(o - 1), Nothing)
                If fn IsNot Nothing AndAlso (fn.IsW(StrFuncs) OrElse (fn.IsW("convert", "cast") AndAlso
                    CastType(tk, o, i).ToLowerInvariant().Contains("char"))) Then st.Peek().Str = True
            ElseIf t.Kind = "s"c Then
                st.Peek().Str = True
            ElseIf t.IsO("+") Then
                st.Peek().Plus.Add(i)
            ElseIf (t.Kind = "o"c OrElse t.Kind = "w"c) AndAlso Breaks.Contains(t.Text.ToLowerInvariant()) Then
                done(st.Pop()) : st.Push(New Seg)
            End If
        Next
        While st.Count > 0 : done(st.Pop()) : End While
        Return res
    End Function

    ' The target type of CONVERT(type, value) or CAST(value AS type), whose brackets are open .. close.
    Private Shared Function CastType(tk As List(Of Tok), open As Integer, close As Integer) As String
        If tk(open - 1).IsW("convert") Then Return Span(tk, open + 1, FindTop(tk, open + 1, close - 1, ",") - 1)
        Dim asAt = FindTop(tk, open + 1, close - 1, "as")
        If asAt < 0 Then Throw New SqlFault("Incorrect syntax near 'cast'.", 102)
        Return Span(tk, asAt + 1, close - 1)
    End Function

    ' ---- dates ----
    Private Shared ReadOnly DateFormats As String() = {"yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff", "yyyy-MM-ddTHH:mm:ss", "dd MMM yyyy HH:mm:ss:fff"}
    Friend Shared ReadOnly Styles As New Dictionary(Of Integer, String) From {{112, "yyyyMMdd"}, {113, "dd MMM yyyy HH:mm:ss:fff"},
        {120, "yyyy-MM-dd HH:mm:ss"}, {121, "yyyy-MM-dd HH:mm:ss.fff"}, {103, "dd/MM/yyyy"}}

    ' Datetime values are kept as this text, which sorts and compares like the dates.
    Friend Shared Function DateText(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
    End Function

    Friend Shared Function TryDate(v As Object, ByRef d As DateTime) As Boolean
        Dim s = Convert.ToString(v, Inv).Trim()
        If s = "" Then d = New DateTime(1900, 1, 1) : Return True       ' SQL Server reads '' as 1900-01-01
        Return DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.None, d) OrElse DateTime.TryParse(s, Inv, DateTimeStyles.None, d)
    End Function
End Class

' The T-SQL functions SQLite lacks, called as tsql('name', args...). NULL in, NULL out.
<SqliteFunction(Name:="tsql", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class TsqlFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(a As Object()) As Object
        Dim f = CStr(a(0)), inv = CultureInfo.InvariantCulture
        If f = "getdate" Then Return Engine.DateText(Now)
        If a.Skip(1).Any(Function(x) x Is Nothing OrElse TypeOf x Is DBNull) Then Return DBNull.Value
        Dim d As DateTime
        Select Case f
            Case "charindex"
                Dim start = If(a.Length > 3, Math.Max(0, Convert.ToInt32(a(3)) - 1), 0), hay = Convert.ToString(a(2), inv)
                Return If(start > hay.Length, 0, hay.IndexOf(Convert.ToString(a(1), inv), start, StringComparison.OrdinalIgnoreCase) + 1)
            Case "left", "right"
                ' A negative length is clamped to 0 and gives an empty string, unlike SQL Server,
                ' which raises an invalid length error.
                Dim s = Convert.ToString(a(1), inv), n = Math.Max(0, Math.Min(Convert.ToInt32(a(2)), s.Length))
                Return If(f = "left", s.Substring(0, n), s.Substring(s.Length - n))
            Case "year", "month", "day"
                ' A value that is not a date gives NULL here, as in dateadd, datediff and a
                ' CONVERT to a date type, where SQL Server raises a conversion error.
                If Not Engine.TryDate(a(1), d) Then Return DBNull.Value
                Return If(f = "year", d.Year, If(f = "month", d.Month, d.Day))
            Case "datediff", "dateadd"                      ' year and month count calendar steps, the rest boundaries
                Dim u = Unit(a(1)), d2 As DateTime
                If Not Engine.TryDate(a(3), d2) Then Return DBNull.Value
                If f = "dateadd" Then
                    Dim n = Convert.ToInt32(a(2))
                    Return Engine.DateText(If(u = -12, d2.AddYears(n), If(u = -1, d2.AddMonths(n), d2.AddTicks(n * u))))
                End If
                If Not Engine.TryDate(a(2), d) Then Return DBNull.Value
                If u = -12 Then Return d2.Year - d.Year
                Return If(u = -1, (d2.Year - d.Year) * 12 + d2.Month - d.Month, d2.Ticks \ u - d.Ticks \ u)
            Case "formatdatetime"                            ' the POS function dbo.FormatDateTime(date, 'DD/MM/YYYY')
                If Not Engine.TryDate(a(1), d) Then Return DBNull.Value
                Dim map As New Dictionary(Of String, String) From {{"YYYY", "yyyy"}, {"YY", "yy"}, {"MM", "MM"}, {"DD", "dd"}, {"HH", "HH"}, {"MI", "mm"}, {"SS", "ss"}}
                Return Regex.Replace(CStr(a(2)), "YYYY|YY|MM|DD|HH|MI|SS", Function(m) d.ToString(map(m.Value), inv), RegexOptions.IgnoreCase)
            Case "convert"
                Return ConvertTo(CStr(a(1)), a(2), If(a.Length > 3, Convert.ToInt32(a(3)), -1))
        End Select
        Return DBNull.Value
    End Function

    ' Ticks of a datepart; months are -1 and years -12.
    Private Shared Function Unit(u As Object) As Long
        Select Case CStr(u).ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return -12
            Case "month", "mm", "m" : Return -1
            ' Week boundaries fall on Mondays here, since ticks count from 0001-01-01, a Monday,
            ' while SQL Server's DATEDIFF counts Sundays crossed.
            Case "week", "wk", "ww" : Return 7 * TimeSpan.TicksPerDay
            Case "hour", "hh" : Return TimeSpan.TicksPerHour
            Case "minute", "mi", "n" : Return TimeSpan.TicksPerMinute
            Case "second", "ss", "s" : Return TimeSpan.TicksPerSecond
            ' Any other datepart, such as quarter, dayofyear or millisecond, is treated as day
            ' here, unlike SQL Server.
            Case Else : Return TimeSpan.TicksPerDay
        End Select
    End Function

    ' CONVERT(type, value[, style]) and CAST(value AS type).
    Private Shared Function ConvertTo(type As String, v As Object, style As Integer) As Object
        Dim c = Engine.FromDecl(type), inv = CultureInfo.InvariantCulture, d As DateTime
        If c Is Nothing Then Return v
        Dim t = c.Type
        If t Is GetType(String) Then
            Dim fmt As String = Nothing
            ' Only styles 103, 112, 113, 120 and 121 format a date; any other style, or none,
            ' gives the stored text, while SQL Server's default style puts the month name first.
            Dim s = If(style >= 0 AndAlso Engine.Styles.TryGetValue(style, fmt) AndAlso Engine.TryDate(v, d), d.ToString(fmt, inv), Convert.ToString(v, inv))
            Dim size = If(c.Size = 0, 30, c.Size)
            Return If(size > 0 AndAlso s.Length > size, s.Substring(0, size), s)
        End If
        If t Is GetType(DateTime) Then Return If(Engine.TryDate(v, d), Engine.DateText(d), CObj(DBNull.Value))
        ' An empty string becomes 0 for every numeric type and text such as '1.5' is truncated for
        ' an integer type, where SQL Server raises a conversion error for decimal and for that
        ' integer case.
        Dim num = If(TypeOf v Is String, If(CStr(v).Trim() = "", 0D, Decimal.Parse(CStr(v), NumberStyles.Float, inv)), Convert.ToDecimal(v, inv))
        ' The rounded value is returned as a double, so it loses exactness that SQL Server's
        ' decimal keeps.
        If t Is GetType(Decimal) Then Return CDbl(Math.Round(num, c.Scale, MidpointRounding.AwayFromZero))
        If t Is GetType(Double) Then Return CDbl(num)
        If t Is GetType(Boolean) Then Return If(num <> 0, 1L, 0L)
        Return CLng(Math.Truncate(num))
    End Function
End Class

' Datetime columns compare as dates, so '2024-01-05' equals '2024-01-05 00:00:00.000'.
<SqliteFunction(Name:="DT", FuncType:=FunctionType.Collation)>
Public Class DateCollation
    Inherits SqliteFunction

    Public Overrides Function Compare(x As String, y As String) As Integer
        Dim a, b As DateTime
        If Engine.TryDate(x, a) AndAlso Engine.TryDate(y, b) Then Return a.CompareTo(b)
        Return String.Compare(x, y, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
