' Part of the ADODB stand-in: maps the Jet (Access) SQL that the program sends onto SQLite.
' The program's SQL stays as written; what SQLite lacks is supplied here: Jet's functions as
' SQLite functions, TOP n as LIMIT n, #date# and 'dd-MMM-yyyy' literals as ISO text, True/False
' as Jet's -1/0, the * and ? wildcards of LIKE, and a table of another file named through
' [MS Access;...;DATABASE=file].table as a table of that file ATTACHed. Quoted text passes
' through unchanged, but for a date literal and a LIKE pattern.
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Module JetSql
        Private _registered As Boolean

        ''' <summary>The file a Jet (or SQLite) connection string names in its Data Source.</summary>
        Public Function DataSource(ByVal connectionString As String) As String
            For Each part As String In connectionString.Split(";"c)
                Dim kv() As String = part.Split(New Char() {"="c}, 2)
                If kv.Length = 2 AndAlso String.Equals(kv(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return kv(1).Trim().Trim(""""c).Replace("\"c, "/"c)
                End If
            Next
            Throw New ArgumentException("The connection string names no Data Source: " & connectionString)
        End Function

        Friend Function OpenFile(ByVal file As String) As SqliteConnection
            If Not _registered Then
                For Each t As Type In GetType(JetSql).Assembly.GetTypes()
                    If t.IsSubclassOf(GetType(SqliteFunction)) Then SqliteFunction.RegisterFunction(t)
                Next
                _registered = True
            End If
            Dim cn As New SqliteConnection("Data Source=" & file & ";Version=3;DateTimeFormat=ISO8601")
            cn.Open()
            Return cn
        End Function

        Friend Function ReturnsRows(ByVal sql As String) As Boolean
            Dim s As String = sql.TrimStart(" "c, "("c, vbTab(0), vbCr(0), vbLf(0)).ToUpperInvariant()
            Return s.StartsWith("SELECT") AndAlso Not Regex.IsMatch(sql, "\bINTO\s+\[?\w+\]?\s+FROM\b", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>Replaces each ? placeholder outside quotes by @p0, @p1, ...</summary>
        Friend Function BindPositional(ByVal sql As String, ByVal params As List(Of Parameter)) As String
            If params Is Nothing OrElse params.Count = 0 Then Return sql
            Dim sb As New StringBuilder, n As Integer = 0, inQuote As Boolean
            For Each c As Char In sql
                If c = "'"c Then inQuote = Not inQuote
                If c = "?"c AndAlso Not inQuote Then
                    sb.Append("@p" & n) : n += 1
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function

        Private ReadOnly ExternalDb As New Regex("\[MS Access;[^\]]*?\bDATABASE=(?<file>[^\];]*)[^\]]*\]\." & Unquoted, RegexOptions.IgnoreCase)

        ''' <summary>
        ''' Jet's reference to a table of another file, [MS Access;PWD=...;DATABASE=file].table: the
        ''' file is attached to cn (a missing one throws, as Jet does) and the reference becomes
        ''' ext0.table, ext1.table, ... Returns the names attached, for Detach.
        ''' </summary>
        Friend Function AttachExternal(ByVal cn As SqliteConnection, ByRef sql As String) As List(Of String)
            Dim names As New List(Of String)
            sql = ExternalDb.Replace(sql, Function(m)
                                              Dim file As String = m.Groups("file").Value.Trim().Replace("\"c, "/"c)
                                              If Not System.IO.File.Exists(file) Then Throw New System.IO.FileNotFoundException("Could not find file '" & file & "'.", file)
                                              names.Add("ext" & names.Count)
                                              Using cmd As New SqliteCommand("ATTACH DATABASE @file AS " & names(names.Count - 1), cn)
                                                  cmd.Parameters.AddWithValue("@file", file)
                                                  cmd.ExecuteNonQuery()
                                              End Using
                                              Return names(names.Count - 1) & "."
                                          End Function)
            Return names
        End Function

        Friend Sub Detach(ByVal cn As SqliteConnection, ByVal names As List(Of String))
            For Each name As String In names
                Using cmd As New SqliteCommand("DETACH DATABASE " & name, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Private ReadOnly MonthDate As New Regex("^(\d{1,2})[-/ ]([A-Za-z]{3})[-/ ](\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2}))?\s*([AP]M)?)?$", RegexOptions.IgnoreCase)

        ''' <summary>A Jet date text (dd-MMM-yyyy, with or without a time) as SQLite's ISO text, else Nothing.</summary>
        Public Function IsoDate(ByVal text As String) As String
            Dim t As String = text.Trim()
            Dim d As DateTime
            Dim m As Match = MonthDate.Match(t)
            If m.Success Then
                If Not DateTime.TryParseExact(m.Groups(1).Value & "-" & m.Groups(2).Value & "-" & m.Groups(3).Value, "d-MMM-yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return Nothing
                If m.Groups(4).Success Then
                    Dim h As Integer = CInt(m.Groups(4).Value) Mod 24
                    If m.Groups(7).Success AndAlso m.Groups(7).Value.ToUpperInvariant() = "PM" AndAlso h < 12 Then h += 12
                    If m.Groups(7).Success AndAlso m.Groups(7).Value.ToUpperInvariant() = "AM" AndAlso h = 12 Then h = 0
                    d = d.AddHours(h).AddMinutes(CInt(m.Groups(5).Value))
                    If m.Groups(6).Success Then d = d.AddSeconds(CInt(m.Groups(6).Value))
                End If
                Return d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            End If
            Return Nothing
        End Function

        ''' <summary>Maps one Jet statement onto SQLite.</summary>
        Public Function Translate(ByVal sql As String) As String
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Dim top As String = Nothing
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c OrElse c = """"c Then
                    ' a quoted text: copy it, turning a date literal into ISO text
                    Dim j As Integer = i + 1
                    Dim lit As New StringBuilder
                    While j < sql.Length
                        If sql(j) = c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = c Then
                                lit.Append(c) : j += 2 : Continue While
                            End If
                            Exit While
                        End If
                        lit.Append(sql(j)) : j += 1
                    End While
                    Dim iso As String = IsoDate(lit.ToString())
                    If iso IsNot Nothing Then
                        sb.Append("'" & iso & "'")
                    Else
                        sb.Append("'" & lit.ToString().Replace("'", "''") & "'")
                    End If
                    i = j + 1
                ElseIf c = "#"c Then
                    Dim j As Integer = sql.IndexOf("#"c, i + 1)
                    Dim iso As String = If(j > i, IsoDate(sql.Substring(i + 1, j - i - 1)), Nothing)
                    If iso Is Nothing AndAlso j > i Then
                        Dim d As DateTime
                        If DateTime.TryParse(sql.Substring(i + 1, j - i - 1), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) _
                            OrElse DateTime.TryParse(sql.Substring(i + 1, j - i - 1), Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, d) Then iso = d.ToString("yyyy-MM-dd HH:mm:ss")
                    End If
                    If iso Is Nothing Then
                        sb.Append(c) : i += 1
                    Else
                        sb.Append("'" & iso & "'") : i = j + 1
                    End If
                ElseIf c = "["c Then
                    Dim j As Integer = sql.IndexOf("]"c, i + 1)
                    If j < 0 Then j = sql.Length - 1
                    sb.Append(sql, i, j - i + 1) : i = j + 1
                Else
                    sb.Append(c) : i += 1
                End If
            End While
            Dim s As String = sb.ToString()
            s = MapWords(s)
            ' Jet names an index within its table, SQLite within the file: CREATE INDEX x ON t
            ' becomes index t_x, so tables may share an index name as they do in Jet.
            s = IndexName.Replace(s, "CREATE ${u}INDEX [${t}_${n}] ON ${on}")
            ' Jet's UPDATE over two tables (UPDATE a x, b y SET x.c = ... WHERE ...) becomes SQLite's
            ' UPDATE a AS x SET c = ... FROM b AS y WHERE ...
            Dim m As Match = JoinUpdate.Match(s)
            If m.Success Then
                s = "UPDATE " & m.Groups("t1").Value & " AS " & m.Groups("a1").Value & " SET " &
                    Regex.Replace(m.Groups("set").Value, "(^|,)\s*" & m.Groups("a1").Value & "\.(\w+)\s*=", "$1 $2 =", RegexOptions.IgnoreCase) &
                    " FROM " & m.Groups("t2").Value & " AS " & m.Groups("a2").Value & " WHERE " & m.Groups("where").Value
            End If
            Return s
        End Function

        ' What a pattern ends with to match only outside quoted text: an even number of quotes follows.
        Private Const Unquoted As String = "(?=(?:[^']*'[^']*')*[^']*$)"
        Private ReadOnly JoinUpdate As New Regex("^\s*UPDATE\s+(?<t1>\w+)\s+(?<a1>\w+)\s*,\s*(?<t2>\w+)\s+(?<a2>\w+)\s+SET\s+(?<set>.*?)\s+WHERE\s+" & Unquoted & "(?<where>.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private ReadOnly IndexName As New Regex("^\s*CREATE\s+(?<u>UNIQUE\s+)?INDEX\s+\[?(?<n>[^\]\s]+)\]?\s+ON\s+(?<on>\[?(?<t>[^\]\s(]+)\]?)", RegexOptions.IgnoreCase)
        Private ReadOnly TableDdl As New Regex("^\s*(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)

        Private ReadOnly TopN As New Regex("\bSELECT(\s+DISTINCT)?\s+TOP\s+(\d+)\s" & Unquoted, RegexOptions.IgnoreCase)

        ''' <summary>Keyword-level mappings, applied outside quoted text and [names].</summary>
        Private Function MapWords(ByVal s As String) As String
            ' split into pieces that are quoted text or [names], and plain SQL between them
            Dim parts As New List(Of String)
            Dim plain As New List(Of Boolean)
            Dim i As Integer = 0, startPlain As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If c = "'"c OrElse c = "["c Then
                    If i > startPlain Then parts.Add(s.Substring(startPlain, i - startPlain)) : plain.Add(True)
                    Dim j As Integer = i + 1
                    If c = "'"c Then
                        While j < s.Length
                            If s(j) = "'"c Then
                                If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 2 : Continue While
                                Exit While
                            End If
                            j += 1
                        End While
                    Else
                        j = s.IndexOf("]"c, i + 1)
                        If j < 0 Then j = s.Length - 1
                    End If
                    parts.Add(s.Substring(i, Math.Min(j, s.Length - 1) - i + 1)) : plain.Add(False)
                    i = j + 1 : startPlain = i
                Else
                    i += 1
                End If
            End While
            If startPlain < s.Length Then parts.Add(s.Substring(startPlain)) : plain.Add(True)
            Dim ddl As Boolean = TableDdl.IsMatch(s)

            For k As Integer = 0 To parts.Count - 1
                If Not plain(k) Then
                    ' LIKE patterns: Jet's * and ? wildcards
                    If parts(k).StartsWith("'") AndAlso k > 0 AndAlso plain(k - 1) AndAlso Regex.IsMatch(parts(k - 1), "\bLIKE\s*$", RegexOptions.IgnoreCase) Then
                        parts(k) = parts(k).Replace("*", "%").Replace("?", "_")
                    End If
                    Continue For
                End If
                Dim p As String = parts(k)
                p = Regex.Replace(p, "\bTrue\b", "-1", RegexOptions.IgnoreCase)
                p = Regex.Replace(p, "\bFalse\b", "0", RegexOptions.IgnoreCase)
                p = Regex.Replace(p, "\bDISTINCTROW\b", "DISTINCT", RegexOptions.IgnoreCase)
                ' Jet reads 29and as 29 and; SQLite needs the space.
                p = Regex.Replace(p, "(?<![\w.])(\d+(?:\.\d+)?)(and|or)\b", "$1 $2", RegexOptions.IgnoreCase)
                p = Regex.Replace(p, "\bCOUNTER\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                If ddl Then
                    ' column types: Jet's MEMO and String hold text (SQLite would give them numeric
                    ' affinity), and a Yes/No column is never Null: it reads False until written.
                    p = Regex.Replace(p, "\b(MEMO|STRING)\b", "TEXT", RegexOptions.IgnoreCase)
                    p = Regex.Replace(p, "\b(BIT|YESNO)\b(?=\s*[,)])", "$1 DEFAULT 0", RegexOptions.IgnoreCase)
                    ' Jet compares and sorts text without regard to case.
                    p = Regex.Replace(p, "\b((N?VARCHAR|N?CHAR)\s*\(\s*\d+\s*\)|N?TEXT)", "$1 COLLATE NOCASE", RegexOptions.IgnoreCase)
                End If
                p = Regex.Replace(p, "(?<![<>!])&(?!&)", "||")
                ' Jet reads "< =" as "<="; Left(, Right( and IsNull( are SQLite key words, called quoted.
                p = Regex.Replace(p, "([<>])\s+([=>])", "$1$2")
                p = Regex.Replace(p, "\b(left|right|isnull)\s*\(", """$1""(", RegexOptions.IgnoreCase)
                p = Regex.Replace(p, "\bDATEDIFF\s*\(\s*(DAY|DD)\s*,", "DateDiff('d',", RegexOptions.IgnoreCase)
                parts(k) = p
            Next
            Dim r As String = String.Concat(parts)
            ' SELECT TOP n ... -> SELECT ... LIMIT n, for the statement and for each subquery: the
            ' LIMIT goes where that SELECT ends (its closing bracket, or the end of the text).
            Dim m As Match = TopN.Match(r)
            While m.Success
                Dim depth As Integer = 0, j As Integer = m.Index, q As Boolean = False
                While j < r.Length
                    If r(j) = "'"c Then q = Not q
                    If Not q AndAlso r(j) = "("c Then depth += 1
                    If Not q AndAlso r(j) = ")"c Then
                        If depth = 0 Then Exit While
                        depth -= 1
                    End If
                    If Not q AndAlso depth = 0 AndAlso UnionAt.IsMatch(r.Substring(j, Math.Min(6, r.Length - j))) AndAlso Not Char.IsLetterOrDigit(r(j - 1)) Then Exit While
                    j += 1
                End While
                Dim body As String = r.Substring(m.Index + m.Length, j - m.Index - m.Length).TrimEnd()
                If body.EndsWith(";") Then body = body.Substring(0, body.Length - 1)
                r = r.Substring(0, m.Index) & "SELECT" & m.Groups(1).Value & " " & body & " LIMIT " & m.Groups(2).Value & " " & r.Substring(j)
                m = TopN.Match(r)
            End While
            r = Unions(r)
            ' a bracketed statement, (SELECT ... UNION ...) ORDER BY ...
            If r.TrimStart().StartsWith("(") Then
                Dim depth As Integer = 0, j As Integer = r.IndexOf("("c), q As Boolean = False
                While j < r.Length
                    If r(j) = "'"c Then q = Not q
                    If Not q AndAlso r(j) = "("c Then depth += 1
                    If Not q AndAlso r(j) = ")"c Then depth -= 1
                    If depth = 0 Then Exit While
                    j += 1
                End While
                If Regex.IsMatch(r.Substring(Math.Min(j + 1, r.Length)), "^\s*(ORDER\s+BY\b[^()]*)?;?\s*$", RegexOptions.IgnoreCase) Then r = "SELECT * FROM " & r
            End If
            Return r
        End Function

        Private ReadOnly UnionAt As New Regex("^UNION\b", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' Jet lets each SELECT of a UNION have its own ORDER BY and TOP; SQLite only the whole
        ''' compound: such a member becomes SELECT * FROM (member), at every bracket depth.
        ''' </summary>
        Private Function Unions(ByVal s As String) As String
            Dim sb As New StringBuilder, masked As New StringBuilder
            Dim i As Integer = 0, q As Boolean = False
            While i < s.Length
                If s(i) = "'"c Then q = Not q
                If Not q AndAlso s(i) = "("c Then
                    Dim depth As Integer = 0, j As Integer = i, q2 As Boolean = False
                    While j < s.Length
                        If s(j) = "'"c Then q2 = Not q2
                        If Not q2 AndAlso s(j) = "("c Then depth += 1
                        If Not q2 AndAlso s(j) = ")"c Then
                            depth -= 1
                            If depth = 0 Then Exit While
                        End If
                        j += 1
                    End While
                    Dim inner As String = Unions(s.Substring(i + 1, Math.Min(j, s.Length) - i - 1))
                    sb.Append("(" & inner & ")") : masked.Append("(" & New String(" "c, inner.Length) & ")")
                    i = j + 1 : Continue While
                End If
                sb.Append(s(i)) : masked.Append(If(q OrElse s(i) = "'"c, " "c, s(i)))
                i += 1
            End While
            Dim text As String = sb.ToString(), mask As String = masked.ToString()
            Dim cuts As MatchCollection = Regex.Matches(mask, "\bUNION(\s+ALL)?\b", RegexOptions.IgnoreCase)
            If cuts.Count = 0 Then Return text
            Dim result As New StringBuilder, start As Integer = 0
            For k As Integer = 0 To cuts.Count
                Dim finish As Integer = If(k < cuts.Count, cuts(k).Index, text.Length)
                Dim member As String = text.Substring(start, finish - start)
                If Regex.IsMatch(mask.Substring(start, finish - start), If(k < cuts.Count, "\b(ORDER\s+BY|LIMIT)\b", "\bLIMIT\b"), RegexOptions.IgnoreCase) Then
                    member = " SELECT * FROM (" & member.Trim() & ") "
                ElseIf Regex.IsMatch(mask.Substring(start, finish - start), "^\s*\(\s*\)\s*$") Then
                    ' a bracketed member, (SELECT ...) UNION (SELECT ...)
                    member = " SELECT * FROM " & member.Trim() & " "
                End If
                result.Append(member)
                If k < cuts.Count Then result.Append(cuts(k).Value) : start = finish + cuts(k).Length
            Next
            Return result.ToString()
        End Function
    End Module

End Namespace
