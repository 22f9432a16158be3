' The T-SQL side of the SQL Server stand-in: runs the statements of a batch one by one on SQLite,
' translating each into SQLite's dialect. Control flow (IF, ELSE, WHILE, BEGIN ... END, RETURN),
' variables, table variables, logins and user functions are carried out here; every row comes
' from the data.
Public Class Tok
    Public Kind As Char   ' W word, Q [quoted], S 'string', N number, V @variable, O operator
    Public Text As String
    Public Function Is1(ByVal s As String) As Boolean
        Return (Kind = "W"c Or Kind = "O"c) AndAlso String.Equals(Text, s, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class Stmt
    Public Kind As String
    Public Toks As List(Of Tok)
    Public Body As List(Of Stmt)
    Public ElseBody As Stmt
End Class

Public Class ReturnSignal
    Inherits Exception
    Public Value As Object
End Class

Public Class Scope
    Public Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public TableVars As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Results As New List(Of Object)
    Public NoCount As Boolean
End Class

Public Class TSqlSession
    <ThreadStatic> Public Shared Current As TSqlSession
    Private ReadOnly cn As SqliteConnection
    Private sc As New Scope
    Private Shared ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "ELSE", "BEGIN", "END", "CREATE", "ALTER", "RETURN", "WHILE"}

    Public Sub New(ByVal strDb As String, ByVal strUser As String, ByVal strPassword As String)
        Dim strMaster As String = Path.Combine(strDataFolder, "master.db")
        Dim strFile As String = Path.Combine(strDataFolder, strDb & ".db")
        cn = New SqliteConnection("Data Source=" & strMaster)
        cn.Open()
        ' Login names are compared with SQLite's default binary collation, so they are
        ' case-sensitive here. SQL Server, under its default case-insensitive server collation,
        ' treats them as case-insensitive.
        If Scalar("select count(*) from logins where name = @n and password = @p", New Dictionary(Of String, Object) From {{"n", strUser}, {"p", strPassword}}) = 0 Then
            cn.Close()
            Throw New Exception("Login failed for user '" & strUser & "'.")
        End If
        cn.Close()
        If Not File.Exists(strFile) Then Throw New Exception("Cannot open database """ & strDb & """ requested by the login. The login failed." & vbCrLf & "Login failed for user '" & strUser & "'.")
        cn = New SqliteConnection("Data Source=" & strFile)
        cn.Open()
        Run("attach database '" & strMaster.Replace("'", "''") & "' as master")
        ' For real objects, type holds SQLite's own kinds ('table', 'index', 'view'), not SQL
        ' Server codes such as 'U'. Only functions get 'FN' and table types get 'TT'.
        Run("create temp view sys_objects as select rowid as object_id, name, type from main.sqlite_master" &
            " union all select -rowid, name, 'FN' from main._udf union all select -1000000 - rowid, name, 'TT' from main._types")
    End Sub

    Public ReadOnly Property Results As List(Of Object)
        Get
            Return sc.Results
        End Get
    End Property

    Public Sub Close()
        cn.Close()
    End Sub

    Public Shared Function IsoDate(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ' ---- running SQLite ----

    Private Function NewCommand(ByVal strSql As String, ByVal dicVars As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(strSql, cn)
        For Each strName As String In Text.RegularExpressions.Regex.Matches(strSql, "@(\w+)").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).Distinct(StringComparer.OrdinalIgnoreCase)
            Dim v As Object = Nothing
            If dicVars Is Nothing OrElse Not dicVars.TryGetValue(strName, v) Then v = DBNull.Value
            cmd.Parameters.AddWithValue("@" & strName, v)
        Next
        Return cmd
    End Function

    Public Sub Run(ByVal strSql As String)
        NewCommand(strSql, Nothing).ExecuteNonQuery()
    End Sub

    Private Function Scalar(ByVal strSql As String, ByVal dicVars As Dictionary(Of String, Object)) As Object
        Dim v As Object = NewCommand(strSql, dicVars).ExecuteScalar()
        Return If(v Is Nothing, DBNull.Value, v)
    End Function

    Private Function Query(ByVal strSql As String) As DataTable
        Using rdr As SqliteDataReader = NewCommand(strSql, sc.Vars).ExecuteReader()
            Dim rows As New List(Of Object())
            While rdr.Read()
                Dim vals(rdr.FieldCount - 1) As Object
                rdr.GetValues(vals)
                rows.Add(vals)
            End While
            Dim tbl As New DataTable
            For i As Integer = 0 To rdr.FieldCount - 1
                ' Column types are guessed from the returned values, not taken from declared types
                ' as SQL Server reports them. A column that is all null comes back as String, and
                ' bit values come back as Long rather than Boolean.
                Dim vs = rows.Select(Function(r) r(i)).Where(Function(v) Not IsDBNull(v) And v IsNot Nothing).ToList()
                Dim t As Type = GetType(String)
                If vs.Count > 0 Then
                    If vs.All(Function(v) TypeOf v Is Long Or TypeOf v Is Integer Or TypeOf v Is Short Or TypeOf v Is Byte Or TypeOf v Is Boolean) Then
                        t = GetType(Long)
                    ElseIf vs.All(Function(v) TypeOf v Is Long Or TypeOf v Is Integer Or TypeOf v Is Double Or TypeOf v Is Decimal Or TypeOf v Is Single) Then
                        t = GetType(Double)
                    ElseIf vs.All(Function(v) TypeOf v Is Date OrElse Text.RegularExpressions.Regex.IsMatch(v.ToString(), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")) Then
                        t = GetType(Date)
                    End If
                End If
                tbl.Columns.Add(New DataColumn With {.ColumnName = rdr.GetName(i), .DataType = t, .Caption = ""})
            Next
            For Each r In rows
                tbl.Rows.Add(r.Select(Function(v, i) If(v Is Nothing Or IsDBNull(v), DBNull.Value, ToType(v, tbl.Columns(i).DataType))).ToArray())
            Next
            Return tbl
        End Using
    End Function

    Private Shared Function ToType(ByVal v As Object, ByVal t As Type) As Object
        If t Is GetType(Date) AndAlso TypeOf v Is String Then Return Date.Parse(v, Globalization.CultureInfo.InvariantCulture)
        If t Is GetType(String) AndAlso TypeOf v Is Date Then Return IsoDate(v)
        Return Convert.ChangeType(v, t, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' ---- tokens and statements ----

    Public Shared Function Tokenize(ByVal s As String) As List(Of Tok)
        Dim lst As New List(Of Tok)
        Dim i As Integer = 0
        While i < s.Length
            Dim c As Char = s(i)
            Dim j As Integer = i + 1
            Dim kind As Char = "O"c
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "-"c AndAlso j < s.Length AndAlso s(j) = "-"c Then
                While j < s.Length AndAlso s(j) <> vbLf : j += 1 : End While
                i = j
                Continue While
            ElseIf c = "/"c AndAlso j < s.Length AndAlso s(j) = "*"c Then
                j = s.IndexOf("*/", j) + 2
                i = If(j < 2, s.Length, j)
                Continue While
            ElseIf c = "'"c Or ((c = "N"c Or c = "n"c) AndAlso j < s.Length AndAlso s(j) = "'"c) Then
                kind = "S"c
                If c <> "'"c Then j += 1
                Do
                    j = s.IndexOf("'"c, j) + 1
                    If j = 0 Then j = s.Length : Exit Do
                    If j < s.Length AndAlso s(j) = "'"c Then j += 1 Else Exit Do
                Loop
                lst.Add(New Tok With {.Kind = kind, .Text = s.Substring(i, j - i).TrimStart("N"c, "n"c)})
                i = j
                Continue While
            ElseIf c = "["c Then
                kind = "Q"c
                j = s.IndexOf("]"c, i) + 1
                ' A ]] inside brackets is not read as an escaped ] as SQL Server reads it; the
                ' name ends at the first ].
                lst.Add(New Tok With {.Kind = kind, .Text = s.Substring(i + 1, j - i - 2)})
                i = j
                Continue While
            ElseIf Char.IsDigit(c) Then
                kind = "N"c
                While j < s.Length AndAlso (Char.IsDigit(s(j)) Or s(j) = "."c) : j += 1 : End While
            ElseIf Char.IsLetter(c) Or c = "_"c Or c = "@"c Or c = "#"c Then
                kind = If(c = "@"c, "V"c, "W"c)
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) Or s(j) = "_"c Or s(j) = "@"c Or s(j) = "#"c) : j += 1 : End While
                If s.Substring(i, j - i).StartsWith("@@") Then kind = "W"c
            ElseIf j < s.Length AndAlso {"<>", "<=", ">=", "!="}.Contains(s.Substring(i, 2)) Then
                j += 1
            End If
            lst.Add(New Tok With {.Kind = kind, .Text = s.Substring(i, j - i)})
            i = j
        End While
        Return lst
    End Function

    Private toks As List(Of Tok)
    Private p As Integer

    Private Function Peek(Optional ByVal k As Integer = 0) As Tok
        Return If(p + k < toks.Count, toks(p + k), New Tok With {.Kind = "E"c, .Text = ""})
    End Function

    Private Function ParseBlock(ByVal bUntilEnd As Boolean) As List(Of Stmt)
        Dim lst As New List(Of Stmt)
        Do
            While Peek().Is1(";") : p += 1 : End While
            If p >= toks.Count Then Exit Do
            If bUntilEnd AndAlso Peek().Is1("END") Then p += 1 : Exit Do
            lst.Add(ParseStatement())
        Loop
        Return lst
    End Function

    Private Function ParseStatement() As Stmt
        While Peek().Is1(";") : p += 1 : End While
        Dim t As Tok = Peek()
        If t.Is1("BEGIN") AndAlso Not (Peek(1).Is1("TRAN") Or Peek(1).Is1("TRANSACTION")) Then
            p += 1
            Return New Stmt With {.Kind = "BLOCK", .Body = ParseBlock(True)}
        End If
        If t.Is1("IF") Or t.Is1("WHILE") Then
            p += 1
            Dim st As New Stmt With {.Kind = t.Text.ToUpper(), .Toks = Collect(False)}
            st.Body = New List(Of Stmt) From {ParseStatement()}
            If st.Kind = "IF" Then
                While Peek().Is1(";") : p += 1 : End While
                If Peek().Is1("ELSE") Then p += 1 : st.ElseBody = ParseStatement()
            End If
            Return st
        End If
        If t.Is1("CREATE") AndAlso Peek(1).Is1("FUNCTION") Then
            Dim stF As New Stmt With {.Kind = "FUNCTION", .Toks = toks.Skip(p).ToList()}
            p = toks.Count
            Return stF
        End If
        p += 1
        Dim lst As New List(Of Tok) From {t}
        lst.AddRange(Collect(True, t))
        Return New Stmt With {.Kind = t.Text.ToUpper(), .Toks = lst}
    End Function

    ' The tokens up to where the next statement starts.
    Private Function Collect(ByVal bInStatement As Boolean, Optional ByVal first As Tok = Nothing) As List(Of Tok)
        Dim lst As New List(Of Tok)
        Dim nDepth As Integer = 0, nCase As Integer = 0
        Dim bSelectSeen As Boolean = first IsNot Nothing AndAlso (first.Is1("SELECT") Or first.Is1("DECLARE"))
        Dim bSetSeen As Boolean = False
        While p < toks.Count
            Dim t As Tok = toks(p)
            If nDepth = 0 And nCase = 0 Then
                If t.Is1(";") Then Exit While
                If Starters.Contains(t.Text) And t.Kind = "W"c And (lst.Count > 0 Or Not bInStatement) Then
                    Dim prev As Tok = If(lst.Count > 0, lst(lst.Count - 1), first)
                    Dim bPart As Boolean = False
                    If t.Is1("SELECT") Then
                        bPart = (prev IsNot Nothing AndAlso (prev.Is1("UNION") Or prev.Is1("ALL") Or prev.Is1("EXCEPT"))) Or
                                (first IsNot Nothing AndAlso (first.Is1("INSERT") Or first.Is1("WITH")) And Not bSelectSeen)
                        If bPart Then bSelectSeen = True
                    ElseIf t.Is1("SET") Then
                        bPart = first IsNot Nothing AndAlso first.Is1("UPDATE") And Not bSetSeen
                        bSetSeen = True
                    End If
                    If Not bPart Then Exit While
                End If
            End If
            If nDepth = 0 And t.Is1("VALUES") Then bSelectSeen = True
            If t.Is1("(") Then nDepth += 1
            If t.Is1(")") Then nDepth -= 1
            If t.Is1("CASE") Then nCase += 1
            If t.Is1("END") And nCase > 0 Then nCase -= 1
            lst.Add(t)
            p += 1
        End While
        Return lst
    End Function

    ' ---- execution ----

    Public Function Execute(ByVal strSql As String, ByVal dicParams As Dictionary(Of String, Object)) As List(Of Object)
        Current = Me
        sc = New Scope
        For Each kv In dicParams
            sc.Vars(kv.Key.TrimStart("@"c)) = kv.Value
        Next
        toks = Tokenize(strSql)
        p = 0
        Dim lst As List(Of Stmt) = ParseBlock(False)
        Try
            For Each st In lst
                Exec(st)
            Next
        Finally
            For Each strTable In sc.TableVars
                Run("drop table if exists temp.tv_" & strTable)
            Next
        End Try
        Return sc.Results
    End Function

    Public Function CallFunction(ByVal strName As String, ByVal args() As Object) As Object
        Dim cmd = NewCommand("select params, body from main._udf where name = @n collate nocase", New Dictionary(Of String, Object) From {{"n", strName}})
        Dim strParams As String, strBody As String
        Using rdr = cmd.ExecuteReader()
            If Not rdr.Read() Then Throw New Exception("Cannot find either column ""dbo"" or the user-defined function or aggregate """ & strName & """.")
            strParams = rdr.GetString(0)
            strBody = rdr.GetString(1)
        End Using
        Dim scOld As Scope = sc, toksOld = toks, pOld = p
        sc = New Scope
        Dim names() As String = strParams.Split(","c)
        For i As Integer = 0 To names.Length - 1
            If names(i) <> "" Then sc.Vars(names(i)) = args(i)
        Next
        toks = Tokenize(strBody)
        p = 0
        Try
            For Each st In ParseBlock(False)
                Exec(st)
            Next
            Return DBNull.Value
        Catch r As ReturnSignal
            Return r.Value
        Finally
            sc = scOld : toks = toksOld : p = pOld
        End Try
    End Function

    Private Function IsTrue(ByVal cond As List(Of Tok)) As Boolean
        Return CLng(Scalar("select case when " & Tr(cond) & " then 1 else 0 end", sc.Vars)) = 1
    End Function

    Private Sub Exec(ByVal st As Stmt)
        Dim t As List(Of Tok) = st.Toks
        Select Case st.Kind
            Case "BLOCK"
                For Each s In st.Body : Exec(s) : Next
            Case "IF"
                If IsTrue(t) Then
                    Exec(st.Body(0))
                ElseIf st.ElseBody IsNot Nothing Then
                    Exec(st.ElseBody)
                End If
            Case "WHILE"
                Dim n As Integer = 0
                ' The loop stops after 100000 passes even if the condition still holds. SQL Server
                ' has no such cap.
                While IsTrue(t) And n < 100000
                    Exec(st.Body(0))
                    n += 1
                End While
            Case "DECLARE"
                For Each part In SplitTop(t.Skip(1).ToList(), ",")
                    Dim strName As String = part(0).Text.TrimStart("@"c)
                    Dim k As Integer = If(part.Count > 1 AndAlso part(1).Is1("AS"), 2, 1)
                    Dim strType As String = part(k).Text
                    Dim strCols As Object = If(part(k).Is1("TABLE"), Tr(part.Skip(k + 1).ToList()), Scalar("select cols from main._types where name = @n collate nocase", New Dictionary(Of String, Object) From {{"n", strType}}))
                    If Not IsDBNull(strCols) Then
                        Run("drop table if exists temp.tv_" & strName)
                        Run("create temp table tv_" & strName & " " & strCols)
                        sc.TableVars.Add(strName)
                    Else
                        Dim nEq As Integer = part.FindIndex(Function(x) x.Is1("="))
                        ' The declared type is not applied, so DECLARE @n int = '5' stores the
                        ' text '5'. SQL Server would convert it to 5.
                        sc.Vars(strName) = If(nEq < 0, DBNull.Value, Scalar("select " & Tr(part.Skip(nEq + 1).ToList()), sc.Vars))
                    End If
                Next
            Case "SET"
                If t(1).Kind = "V"c Then
                    sc.Vars(t(1).Text.TrimStart("@"c)) = Scalar("select " & Tr(t.Skip(3).ToList()), sc.Vars)
                ElseIf t(1).Is1("NOCOUNT") Then
                    sc.NoCount = t(2).Is1("ON")
                End If
            Case "SELECT"
                If t.Count > 2 AndAlso t(1).Kind = "V"c AndAlso t(2).Is1("=") Then
                    Dim nFrom As Integer = IndexTop(t, "FROM")
                    Dim items = SplitTop(t.Skip(1).Take(If(nFrom < 0, t.Count, nFrom) - 1).ToList(), ",")
                    Dim tbl As DataTable = Query("select " & String.Join(", ", items.Select(Function(it) Tr(it.Skip(2).ToList()))) & " " & If(nFrom < 0, "", Tr(t.Skip(nFrom).ToList())))
                    For Each row As DataRow In tbl.Rows
                        For i As Integer = 0 To items.Count - 1
                            ' Dates land in variables as 'yyyy-MM-dd HH:mm:ss' text, which drops
                            ' the milliseconds SQL Server would keep.
                            sc.Vars(items(i)(0).Text.TrimStart("@"c)) = If(tbl.Columns(i).DataType Is GetType(Date) And Not IsDBNull(row(i)), IsoDate(row(i)), row(i))
                        Next
                    Next
                Else
                    sc.Results.Add(Query(Tr(t)))
                End If
            Case "INSERT", "DELETE", "UPDATE"
                Dim n As Integer = NewCommand(If(st.Kind = "UPDATE", TrUpdate(t), If(st.Kind = "INSERT", TrInsert(t), Tr(t))), sc.Vars).ExecuteNonQuery()
                If Not sc.NoCount Then sc.Results.Add(CLng(n))
            Case "CREATE", "ALTER", "FUNCTION"
                ExecCreate(st)
            Case "RETURN"
                Throw New ReturnSignal With {.Value = If(t.Count > 1, Scalar("select " & Tr(t.Skip(1).ToList()), sc.Vars), DBNull.Value)}
            Case Else
                Run(Tr(t))
        End Select
    End Sub

    Private Sub ExecCreate(ByVal st As Stmt)
        Dim t As List(Of Tok) = st.Toks
        Dim strWhat As String = t(1).Text.ToUpper()
        Dim strName As String = t.Skip(2).TakeWhile(Function(x) Not x.Is1("(") And Not x.Is1("AS") And Not x.Is1("WITH")).Last().Text
        Select Case strWhat
            Case "LOGIN"
                Dim strPwd As String = t.First(Function(x) x.Kind = "S"c).Text
                strPwd = strPwd.Substring(1, strPwd.Length - 2).Replace("''", "'")
                Dim dic As New Dictionary(Of String, Object) From {{"n", strName}, {"p", strPwd}}
                If t(0).Is1("CREATE") Then
                    NewCommand("insert into master.logins values (@n, @p)", dic).ExecuteNonQuery()
                ElseIf NewCommand("update master.logins set password = @p where name = @n", dic).ExecuteNonQuery() = 0 Then
                    Throw New Exception("Cannot alter the login '" & strName & "', because it does not exist or you do not have permission.")
                End If
            Case "TYPE"
                Dim nOpen As Integer = t.FindIndex(Function(x) x.Is1("("))
                NewCommand("insert into main._types values (@n, @c)", New Dictionary(Of String, Object) From {{"n", strName}, {"c", Tr(t.Skip(nOpen).ToList())}}).ExecuteNonQuery()
            Case "TABLE"
                Dim nOpen As Integer = t.FindIndex(Function(x) x.Is1("("))
                Dim inner = t.Skip(nOpen + 1).Take(t.Count - nOpen - 2).ToList()
                ' IDENTITY's seed and increment are ignored. SQLite's AUTOINCREMENT starts at 1 on
                ' an empty table whatever the seed says.
                Dim cols = SplitTop(inner, ",").Select(Function(c) If(c.Any(Function(x) x.Is1("IDENTITY")), Tr(c.Take(1).ToList()) & " INTEGER PRIMARY KEY AUTOINCREMENT", Tr(c)))
                Run("create table " & Tr(t.Skip(2).Take(nOpen - 2).ToList()) & " (" & String.Join(", ", cols) & ")")
            Case "FUNCTION"
                Dim nAs As Integer = IndexTop(t, "AS")
                Dim nOpen As Integer = t.FindIndex(Function(x) x.Is1("("))
                Dim strParams As String = String.Join(",", t.Take(nAs).Skip(nOpen).Where(Function(x) x.Kind = "V"c).Select(Function(x) x.Text.TrimStart("@"c)))
                ' With insert or replace, CREATE FUNCTION silently overwrites an existing
                ' function. SQL Server fails because the object already exists.
                NewCommand("insert or replace into main._udf values (@n, @p, @b)", New Dictionary(Of String, Object) From {{"n", strName}, {"p", strParams}, {"b", String.Join(" ", t.Skip(nAs + 1).Select(Function(x) If(x.Kind = "Q"c, "[" & x.Text & "]", x.Text)))}}).ExecuteNonQuery()
        End Select
    End Sub

    Private Shared Function IndexTop(ByVal t As List(Of Tok), ByVal strWord As String) As Integer
        Dim nDepth As Integer = 0
        For i As Integer = 0 To t.Count - 1
            If t(i).Is1("(") Then nDepth += 1
            If t(i).Is1(")") Then nDepth -= 1
            If nDepth = 0 And t(i).Is1(strWord) Then Return i
        Next
        Return -1
    End Function

    Private Shared Function SplitTop(ByVal t As List(Of Tok), ByVal strSep As String) As List(Of List(Of Tok))
        Dim lst As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim nDepth As Integer = 0
        For Each x In t
            If x.Is1("(") Then nDepth += 1
            If x.Is1(")") Then nDepth -= 1
            If nDepth = 0 And x.Is1(strSep) Then lst.Add(New List(Of Tok)) Else lst(lst.Count - 1).Add(x)
        Next
        Return lst
    End Function

    ' INSERT INTO table SELECT/VALUES without a column list leaves out an identity column, as
    ' SQL Server does.
    Private Function TrInsert(ByVal t As List(Of Tok)) As String
        Dim s As String = Tr(t)
        Dim m = Text.RegularExpressions.Regex.Match(s, "^insert\s+(into\s+)?""?(\w+)""?\s+(select|values)\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not m.Success Then Return s
        Dim cols As New List(Of String)
        Dim bIdentity As Boolean = False
        Using rdr = NewCommand("pragma table_info(""" & m.Groups(2).Value & """)", Nothing).ExecuteReader()
            While rdr.Read()
                If rdr.GetInt64(5) = 1 And rdr.GetString(2).ToUpper() = "INTEGER" Then bIdentity = True Else cols.Add("""" & rdr.GetString(1) & """")
            End While
        End Using
        If Not bIdentity Then Return s
        Return s.Substring(0, m.Groups(3).Index) & "(" & String.Join(", ", cols) & ") " & s.Substring(m.Groups(3).Index)
    End Function

    ' UPDATE target SET ... FROM ... WHERE ...: the target is a table of the FROM clause, by name or
    ' alias; the rows it updates are those the FROM clause finds.
    Private Function TrUpdate(ByVal t As List(Of Tok)) As String
        Dim nFrom As Integer = IndexTop(t, "FROM")
        If nFrom < 0 Then Return Tr(t)
        Dim nSet As Integer = IndexTop(t, "SET")
        Dim strTarget As String = Tr(t.Skip(1).Take(nSet - 1).ToList()).Trim(""""c)
        Dim fromToks = t.Skip(nFrom + 1).ToList()
        Dim strTable As String = strTarget, strAlias As String = strTarget
        For i As Integer = 0 To fromToks.Count - 2
            Dim strName As String = Tr(New List(Of Tok) From {fromToks(i)}).Trim(""""c)
            Dim nxt As Tok = fromToks(i + 1)
            Dim keywords() As String = {"ON", "WHERE", "LEFT", "RIGHT", "INNER", "JOIN", "OUTER", "CROSS", "AS"}
            If (nxt.Kind = "W"c Or nxt.Kind = "Q"c) And Not keywords.Contains(nxt.Text.ToUpper()) And Not keywords.Contains(strName.ToUpper()) Then
                If String.Equals(strName, strTarget, StringComparison.OrdinalIgnoreCase) Then strAlias = nxt.Text
                If String.Equals(nxt.Text, strTarget, StringComparison.OrdinalIgnoreCase) Then strTable = strName
            End If
        Next
        Dim strSet As String = Text.RegularExpressions.Regex.Replace(Tr(t.Skip(nSet + 1).Take(nFrom - nSet - 1).ToList()), "\b" & strAlias & "\s*\.\s*", "")
        Return "update """ & strTable & """ set " & strSet & " where rowid in (select " & strAlias & ".rowid from " & Tr(fromToks) & ")"
    End Function

    ' One statement's or expression's tokens in SQLite's dialect.
    Private Function Tr(ByVal t As List(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        Dim Nxt = Function(k As Integer) If(i + k < t.Count, t(i + k), New Tok With {.Kind = "E"c, .Text = ""})
        While i < t.Count
            Dim x As Tok = t(i)
            Dim u As String = If(x.Kind = "W"c Or x.Kind = "Q"c, x.Text.ToUpper(), "")
            If (x.Kind = "W"c Or x.Kind = "Q"c) AndAlso Nxt(1).Is1(".") AndAlso Nxt(2).Is1(".") Then
                ' A database prefix (db..t or db.dbo.t) is dropped, so the statement always runs
                ' on the session's own database. SQL Server would use the named database.
                i += 3 : Continue While
            ElseIf (x.Kind = "W"c Or x.Kind = "Q"c) AndAlso Nxt(1).Is1(".") AndAlso Nxt(2).Text.ToUpper() = "DBO" AndAlso Nxt(3).Is1(".") Then
                i += 2 : Continue While
            ElseIf u = "DBO" AndAlso Nxt(1).Is1(".") Then
                i += 2 : Continue While
            ElseIf x.Is1(".") AndAlso Nxt(1).Text.ToUpper() = "DBO" AndAlso Nxt(2).Is1(".") Then
                i += 3 : Continue While
            ElseIf x.Is1("(") AndAlso Nxt(1).Is1("NOLOCK") AndAlso Nxt(2).Is1(")") Then
                i += 3 : Continue While
            ElseIf u = "WITH" AndAlso Nxt(1).Is1("(") AndAlso Nxt(2).Is1("NOLOCK") Then
                i += 1 : Continue While
            ElseIf u = "SYS" AndAlso Nxt(1).Is1(".") Then
                ' Every sys view other than sys.objects maps to the logins table, so sys.tables,
                ' for example, returns login rows.
                sb.Append(If(Nxt(2).Text.ToUpper() = "OBJECTS", " sys_objects", " master.logins"))
                i += 3 : Continue While
            ElseIf (u = "CAST" Or u = "CONVERT") AndAlso Nxt(1).Is1("(") Then
                Dim nEnd As Integer = i + 1, nDepth As Integer = 0
                Do
                    If t(nEnd).Is1("(") Then nDepth += 1
                    If t(nEnd).Is1(")") Then nDepth -= 1
                    If nDepth = 0 Then Exit Do
                    nEnd += 1
                Loop
                Dim inner = t.Skip(i + 2).Take(nEnd - i - 2).ToList()
                Dim expr As List(Of Tok), strType As String
                If u = "CAST" Then
                    Dim nAs As Integer = inner.FindLastIndex(Function(y) y.Is1("AS"))
                    expr = inner.Take(nAs).ToList()
                    strType = inner(nAs + 1).Text.ToUpper()
                Else
                    Dim parts = SplitTop(inner, ",")
                    expr = parts(1)
                    ' CONVERT's style argument is ignored, so the value comes out in its stored
                    ' form whatever style is asked for.
                    strType = parts(0)(0).Text.ToUpper()
                End If
                Dim strExpr As String = Tr(expr)
                If strType.Contains("DATE") Then
                    ' Every date type, DATE included, gives 'yyyy-MM-dd HH:mm:ss' text. CAST(x AS
                    ' DATE) therefore keeps the time that SQL Server drops.
                    sb.Append(" todate(" & strExpr & ")")
                ElseIf {"NUMERIC", "DECIMAL", "FLOAT", "REAL", "MONEY"}.Contains(strType) Then
                    ' Precision and scale are ignored. CAST(1.005 AS DECIMAL(10,2)) stays 1.005
                    ' here, where SQL Server gives 1.01.
                    sb.Append(" cast(" & strExpr & " as real)")
                ElseIf strType.Contains("INT") Or strType = "BIT" Then
                    sb.Append(" cast(" & strExpr & " as integer)")
                Else
                    ' Lengths are ignored. CAST('abcdef' AS VARCHAR(3)) keeps all six characters,
                    ' where SQL Server gives 'abc'.
                    sb.Append(" cast(" & strExpr & " as text)")
                End If
                i = nEnd + 1 : Continue While
            ElseIf u = "OBJECT_ID" AndAlso Nxt(1).Is1("(") Then
                ' The name is compared exactly as written, so OBJECT_ID('dbo.t') finds nothing
                ' here. SQL Server resolves the schema prefix and finds t.
                sb.Append(" (select object_id from sys_objects where name = ")
                i += 2 : Continue While
            ElseIf u = "ISNULL" Then
                sb.Append(" ifnull")
            ElseIf u = "LEN" Then
                ' SQLite's length counts trailing spaces and SQL Server's LEN does not. LEN('ab
                ' ') is 2 in SQL Server and 4 here.
                sb.Append(" length")
            ElseIf u = "GETDATE" Then
                ' This gives local time to the second, while SQL Server's GETDATE also carries
                ' milliseconds.
                sb.Append(" datetime('now', 'localtime')")
                i += 3 : Continue While
            ElseIf u = "NEWID" Then
                sb.Append(" upper(hex(randomblob(4)) || '-' || hex(randomblob(2)) || '-4' || substr(hex(randomblob(2)), 2) || '-' || hex(randomblob(2)) || '-' || hex(randomblob(6)))")
                i += 3 : Continue While
            ElseIf u = "SCOPE_IDENTITY" Or u = "@@IDENTITY" Then
                ' This gives the rowid of the connection's last insert into any table. SQL
                ' Server's SCOPE_IDENTITY gives NULL after an insert into a table with no identity
                ' column.
                sb.Append(" last_insert_rowid()")
                i += If(u = "@@IDENTITY", 1, 3) : Continue While
            ElseIf x.Kind = "W"c AndAlso Nxt(1).Is1("(") AndAlso CLng(Scalar("select count(*) from main._udf where name = @n collate nocase", New Dictionary(Of String, Object) From {{"n", x.Text}})) > 0 Then
                sb.Append(" udf('" & x.Text & "', ")
                i += 2 : Continue While
            ElseIf x.Kind = "V"c Then
                sb.Append(If(sc.TableVars.Contains(x.Text.TrimStart("@"c)), " tv_" & x.Text.TrimStart("@"c), " " & x.Text))
            ElseIf x.Kind = "Q"c Then
                sb.Append(" """ & x.Text & """")
            ElseIf x.Is1("+") AndAlso (Nxt(1).Kind = "S"c Or (i > 0 AndAlso t(i - 1).Kind = "S"c)) Then
                sb.Append(" ||")
            ElseIf u = "MAX" AndAlso i > 0 AndAlso t(i - 1).Is1("(") AndAlso Nxt(1).Is1(")") Then
                sb.Append(" 2147483647")
            ElseIf u = "CLUSTERED" Or u = "NONCLUSTERED" Then
            Else
                sb.Append(" " & x.Text)
            End If
            i += 1
        End While
        Return sb.ToString().Trim()
    End Function
End Class

<SqliteFunction(Name:="isnumeric", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class FnIsNumeric
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Dim d As Double
        Return If(Not IsDBNull(args(0)) AndAlso Double.TryParse(Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d), 1, 0)
    End Function
End Class

' isdate reads dates as SQL Server does under us_english: mm/dd/yyyy, or yyyy-mm-dd.
<SqliteFunction(Name:="isdate", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class FnIsDate
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' Only ParseDate's six formats count. ISDATE('20200101') therefore gives 0 here, while SQL
        ' Server gives 1.
        Return If(FnToDate.ParseDate(args(0)) Is Nothing, 0, 1)
    End Function
End Class

<SqliteFunction(Name:="todate", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class FnToDate
    Inherits SqliteFunction
    Public Shared Function ParseDate(ByVal v As Object) As Object
        Dim d As Date
        If IsDBNull(v) OrElse v Is Nothing Then Return Nothing
        If Date.TryParseExact(CStr(v), {"MM/dd/yyyy", "M/d/yyyy", "MM/dd/yyyy HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) Then Return DBNull.Value
        Dim d As Object = ParseDate(args(0))
        If d Is Nothing Then Throw New Exception("Conversion failed when converting date and/or time from character string.")
        Return TSqlSession.IsoDate(d)
    End Function
End Class

<SqliteFunction(Name:="udf", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class FnUdf
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return TSqlSession.Current.CallFunction(args(0), args.Skip(1).ToArray())
    End Function
End Class
