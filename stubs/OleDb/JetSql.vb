' Stand-in for OLE DB / the Jet engine on Mono: part of the System.Data.OleDb replacement that hands
' all work to SQLite through Mono.Data.Sqlite. This file turns the Jet SQL the program writes into
' SQLite SQL, maps Jet connection-string paths to files, and replaces SQLite's ASCII-only LIKE with
' a case-insensitive one as Jet has.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSql

        ' How dates are stored: the ISO form Mono.Data.Sqlite writes and parses back into DateTime
        ' for DATETIME columns; it also sorts and compares correctly as text.
        Friend Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"
        Friend Const ParamPrefix As String = "@jp"

        Private Shared ReadOnly JetDateFormats As String() = {
            "M/d/yyyy H:m:s", "M/d/yyyy H:m", "M/d/yyyy", "M/d/yyyy h:m:s tt", "M/d/yyyy h:m tt",
            "M/d/yy H:m:s", "M/d/yy", "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d", "yyyy/M/d H:m:s", "yyyy/M/d"}

        Friend Shared Function FormatDate(ByVal d As DateTime) As String
            Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function TryParseDate(ByVal s As String, ByRef d As DateTime) As Boolean
            s = s.Trim()
            Return DateTime.TryParseExact(s, JetDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) OrElse
                   DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d)
        End Function

        ''' <summary>
        ''' Jet SQL to SQLite SQL. Every parameter marker ("?" or "@Name") becomes "@jpN", where N is
        ''' the position of the parameter to bind (OLE DB binds by position; a repeated @Name is one
        ''' parameter). paramCount returns how many parameters the text needs.
        ''' </summary>
        Friend Shared Function Translate(ByVal sql As String, ByRef paramCount As Integer) As String
            Dim s As String = If(sql, "").Trim()
            paramCount = 0

            ' TRUNCATE TABLE t (written for the non-Jet variant) -> DELETE FROM t
            s = Regex.Replace(s, "^TRUNCATE\s+TABLE\s+", "DELETE FROM ", RegexOptions.IgnoreCase)
            ' SQL Server style date of DBSQL.Date2SQL's non-Jet branch: CONVERT(DATETIME, 'y-m-d h:m:s', 102)
            s = Regex.Replace(s, "CONVERT\s*\(\s*DATETIME\s*,\s*'([^']*)'\s*(?:,\s*\d+\s*)?\)",
                              Function(m As Match) DateLiteral(m.Groups(1).Value, m.Value), RegexOptions.IgnoreCase)
            ' SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n
            Dim limit As String = Nothing
            Dim top As Match = Regex.Match(s, "^(SELECT\s+(?:DISTINCT\s+|DISTINCTROW\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then
                limit = top.Groups(2).Value
                s = top.Groups(1).Value & s.Substring(top.Length)
            End If

            Dim sb As New StringBuilder(s.Length + 16)
            Dim names As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Select Case c
                    Case "'"c, "["c
                        ' string literal or bracketed name: copied unchanged
                        Dim close As Char = If(c = "["c, "]"c, "'"c)
                        Dim j As Integer = i + 1
                        While j < s.Length
                            If s(j) = close Then
                                If close = "'"c AndAlso j + 1 < s.Length AndAlso s(j + 1) = "'"c Then
                                    j += 1
                                Else
                                    Exit While
                                End If
                            End If
                            j += 1
                        End While
                        j = Math.Min(j, s.Length - 1)
                        sb.Append(s, i, j - i + 1)
                        i = j + 1
                    Case """"c
                        ' Jet: "text" is a string literal
                        Dim j As Integer = i + 1
                        Dim lit As New StringBuilder()
                        While j < s.Length
                            If s(j) = """"c Then
                                If j + 1 < s.Length AndAlso s(j + 1) = """"c Then
                                    j += 1
                                Else
                                    Exit While
                                End If
                            End If
                            lit.Append(s(j))
                            j += 1
                        End While
                        sb.Append("'"c).Append(lit.ToString().Replace("'", "''")).Append("'"c)
                        i = j + 1
                    Case "#"c
                        ' Jet date literal #M/D/YYYY[ H:M:S]#
                        Dim j As Integer = s.IndexOf("#"c, i + 1)
                        If j < 0 Then
                            sb.Append(c)
                            i += 1
                        Else
                            sb.Append(DateLiteral(s.Substring(i + 1, j - i - 1), s.Substring(i, j - i + 1)))
                            i = j + 1
                        End If
                    Case "&"c
                        ' Jet string concatenation
                        sb.Append("||")
                        i += 1
                    Case "?"c
                        sb.Append(ParamPrefix).Append(paramCount)
                        paramCount += 1
                        i += 1
                    Case "@"c
                        Dim j As Integer = i + 1
                        While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                            j += 1
                        End While
                        If j = i + 1 Then
                            sb.Append(c)
                        Else
                            Dim name As String = s.Substring(i + 1, j - i - 1)
                            Dim n As Integer
                            If Not names.TryGetValue(name, n) Then
                                n = paramCount
                                names.Add(name, n)
                                paramCount += 1
                            End If
                            sb.Append(ParamPrefix).Append(n)
                        End If
                        i = j
                    Case Else
                        sb.Append(c)
                        i += 1
                End Select
            End While

            s = sb.ToString().TrimEnd()
            While s.EndsWith(";", StringComparison.Ordinal)
                s = s.Substring(0, s.Length - 1).TrimEnd()
            End While
            If limit IsNot Nothing Then s &= " LIMIT " & limit
            Return s
        End Function

        Private Shared Function DateLiteral(ByVal text As String, ByVal original As String) As String
            Dim d As DateTime
            If TryParseDate(text, d) Then Return "'" & FormatDate(d) & "'"
            Return original
        End Function

        ''' <summary>
        ''' A path from "data source=": on Unix the drive letter is dropped and backslashes become
        ''' "/", as MONO_IOMAP does for managed file access (SQLite opens the file natively, so
        ''' MONO_IOMAP does not reach it); a missing name is looked up ignoring case.
        ''' </summary>
        Friend Shared Function MapPath(ByVal p As String) As String
            p = If(p, "").Trim().Trim(""""c)
            If IO.Path.DirectorySeparatorChar = "\"c OrElse p = "" Then Return p
            If p.Length >= 2 AndAlso p(1) = ":"c AndAlso Char.IsLetter(p(0)) Then p = p.Substring(2)
            p = p.Replace("\"c, "/"c)
            If IO.File.Exists(p) Then Return p
            Dim parts As String() = p.Split("/"c)
            Dim cur As String = If(p.StartsWith("/", StringComparison.Ordinal), "/", ".")
            For k As Integer = 0 To parts.Length - 1
                Dim part As String = parts(k)
                If part = "" OrElse part = "." Then Continue For
                Dim exact As String = IO.Path.Combine(cur, part)
                If IO.File.Exists(exact) OrElse IO.Directory.Exists(exact) OrElse part = ".." Then
                    cur = exact
                    Continue For
                End If
                Dim found As String = Nothing
                If IO.Directory.Exists(cur) Then
                    For Each entry As String In IO.Directory.GetFileSystemEntries(cur)
                        If String.Equals(IO.Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase) Then
                            found = entry
                            Exit For
                        End If
                    Next
                End If
                If found Is Nothing Then Return p
                cur = found
            Next
            Return cur
        End Function
    End Class

    ''' <summary>
    ''' LIKE as Jet does it: case-insensitive for all letters (SQLite's own LIKE folds ASCII only),
    ''' with % and _ wildcards and [a-z] / [!a-z] character lists.
    ''' </summary>
    <SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class JetLikeFunction
        Inherits SqliteFunction

        Private Shared ReadOnly Cache As New Dictionary(Of String, Regex)()

        Public Overrides Function Invoke(ByVal args As Object()) As Object
            ' like(pattern, value) is "value LIKE pattern"
            If args Is Nothing OrElse args.Length < 2 OrElse args(0) Is Nothing OrElse args(1) Is Nothing OrElse
               TypeOf args(0) Is DBNull OrElse TypeOf args(1) Is DBNull Then Return DBNull.Value
            Dim pattern As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Dim value As String = Convert.ToString(args(1), CultureInfo.InvariantCulture)
            Return If(GetRegex(pattern).IsMatch(value), 1, 0)
        End Function

        Private Shared Function GetRegex(ByVal pattern As String) As Regex
            SyncLock Cache
                Dim r As Regex = Nothing
                If Cache.TryGetValue(pattern, r) Then Return r
                Dim sb As New StringBuilder("^")
                Dim i As Integer = 0
                While i < pattern.Length
                    Dim c As Char = pattern(i)
                    Dim close As Integer = If(c = "["c, pattern.IndexOf("]"c, i + 2), -1)
                    If c = "%"c Then
                        sb.Append(".*")
                    ElseIf c = "_"c Then
                        sb.Append("."c)
                    ElseIf close > 0 Then
                        Dim body As String = pattern.Substring(i + 1, close - i - 1)
                        sb.Append("["c)
                        If body.StartsWith("!", StringComparison.Ordinal) AndAlso body.Length > 1 Then
                            sb.Append("^"c)
                            body = body.Substring(1)
                        End If
                        For Each ch As Char In body
                            If ch = "-"c Then sb.Append("-"c) Else sb.Append(Regex.Escape(ch.ToString()).Replace("]", "\]"))
                        Next
                        sb.Append("]"c)
                        i = close
                    Else
                        sb.Append(Regex.Escape(c.ToString()))
                    End If
                    i += 1
                End While
                sb.Append("$")
                r = New Regex(sb.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
                If Cache.Count > 500 Then Cache.Clear()
                Cache.Add(pattern, r)
                Return r
            End SyncLock
        End Function
    End Class

End Namespace
