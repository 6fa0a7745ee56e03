' Zastępczy SQL Server dla projektu JK_WWW_Pulpit_Premiowy (TDS nad SQLite). Ten plik: tłumaczenie tylko tego
' T-SQL, który wysyła program, na SQLite: TOP (n) -> LIMIT n, ISNULL -> IFNULL, + -> ||, N'..', [nazwy],
' <katalog>.CDN.<tabela> / CDN.<tabela>.<kolumna> / dbo. -> bez przedrostków (jedna baza SQLite), CONVERT, CAST,
' YEAR, MONTH, DATEPART(quarter, ..), FORMAT(data, 'yyyy-MM[-dd]'), GETDATE(), @@IDENTITY, IF OBJECT_ID(..) IS NULL,
' EXEC(N'..'), CREATE TABLE z IDENTITY i kolumnami tekstowymi COLLATE NOCASE.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Tok
    Public Rodzaj As Integer ' 0 nazwa, 1 nazwa w [] lub "", 2 napis, 3 liczba, 4 symbol
    Public Tekst As String
    Public Sub New(r As Integer, t As String)
        Rodzaj = r : Tekst = t
    End Sub
    Public Function Jest(t As String) As Boolean
        Return (Rodzaj = 0 OrElse Rodzaj = 4) AndAlso String.Equals(Tekst, t, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Module Tlumacz

    Public Function Tokeny(s As String) As List(Of Tok)
        Dim l As New List(Of Tok), i = 0
        While i < s.Length
            Dim c = s(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                Dim k = s.IndexOf("*/", i + 2) : i = If(k < 0, s.Length, k + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder() : i += 1
                While i < s.Length
                    If s(i) = "'"c Then
                        If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                i += 1 : l.Add(New Tok(2, sb.ToString()))
            ElseIf c = "["c OrElse c = """"c Then
                Dim kon = If(c = "["c, "]"c, """"c), sb As New StringBuilder() : i += 1
                While i < s.Length
                    If s(i) = kon Then
                        If i + 1 < s.Length AndAlso s(i + 1) = kon Then sb.Append(kon) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                i += 1 : l.Add(New Tok(1, sb.ToString()))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1))) Then
                Dim p = i
                While i < s.Length AndAlso (Char.IsDigit(s(i)) OrElse s(i) = "."c) : i += 1 : End While
                l.Add(New Tok(3, s.Substring(p, i - p)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim p = i
                While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_@#$".IndexOf(s(i)) >= 0) : i += 1 : End While
                l.Add(New Tok(0, s.Substring(p, i - p)))
            Else
                Dim dwa = If(i + 1 < s.Length, s.Substring(i, 2), "")
                If dwa = "<>" OrElse dwa = "<=" OrElse dwa = ">=" OrElse dwa = "!=" OrElse dwa = "||" Then
                    l.Add(New Tok(4, dwa)) : i += 2
                Else
                    l.Add(New Tok(4, c.ToString())) : i += 1
                End If
            End If
        End While
        Return l
    End Function

    ' Dzieli paczkę na polecenia po ';' poza nawiasami.
    Public Function Polecenia(t As List(Of Tok)) As List(Of List(Of Tok))
        Dim wynik As New List(Of List(Of Tok)), biez As New List(Of Tok), gl = 0
        For Each k In t
            If k.Rodzaj = 4 AndAlso k.Tekst = "(" Then gl += 1
            If k.Rodzaj = 4 AndAlso k.Tekst = ")" Then gl -= 1
            If k.Rodzaj = 4 AndAlso k.Tekst = ";" AndAlso gl <= 0 Then
                If biez.Count > 0 Then wynik.Add(biez)
                biez = New List(Of Tok)()
            Else
                biez.Add(k)
            End If
        Next
        If biez.Count > 0 Then wynik.Add(biez)
        Return wynik
    End Function

    Public Function Napis(t As String) As String
        Return "'" & t.Replace("'", "''") & "'"
    End Function

    Private Function Schemat(t As String) As Boolean
        Return t.Equals("CDN", StringComparison.OrdinalIgnoreCase) OrElse t.Equals("dbo", StringComparison.OrdinalIgnoreCase)
    End Function

    ' Tłumaczy jedno polecenie (już bez IF OBJECT_ID / EXEC) na tekst SQLite.
    Public Function NaSqlite(t As List(Of Tok)) As String
        Dim i = 0
        Dim s = String.Join(", ", Grupa(t, i, False))
        If t.Count > 1 AndAlso t(0).Jest("CREATE") AndAlso t(1).Jest("TABLE") Then
            ' The seed and increment of IDENTITY are dropped, so keys start at 1 and grow by 1 as
            ' SQLite's AUTOINCREMENT assigns them, whatever IDENTITY(seed, step) asked for.
            s = Regex.Replace(s, "\b(big)?int\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s*(NOT\s+NULL\s+)?PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\b(n?varchar|n?char|n?text)\b(\s*\(\s*(\d+|max)\s*\))?", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase)
        End If
        Return s
    End Function

    ' Przetwarza tokeny do zamykającego nawiasu (lub końca); zwraca części rozdzielone przecinkami najwyższego poziomu.
    Private Function Grupa(t As List(Of Tok), ByRef i As Integer, wNawiasie As Boolean) As List(Of String)
        Dim czesci As New List(Of String), sb As New StringBuilder(), limit As String = Nothing
        While i < t.Count
            Dim k = t(i)
            If k.Rodzaj = 4 Then
                Select Case k.Tekst
                    Case ")"
                        i += 1
                        If wNawiasie Then Exit While
                        sb.Append(") ")
                    Case "("
                        i += 1
                        sb.Append("(" & String.Join(", ", Grupa(t, i, True)) & ") ")
                    Case ","
                        czesci.Add(sb.ToString()) : sb.Clear() : i += 1
                    Case "+"
                        ' Every + becomes ||, so numeric addition such as a + 1 turns into text
                        ' concatenation. SQL Server adds when both sides are numbers.
                        sb.Append("|| ") : i += 1
                    Case Else
                        sb.Append(k.Tekst & " ") : i += 1
                End Select
            ElseIf k.Rodzaj = 2 Then
                sb.Append(Napis(k.Tekst) & " ") : i += 1
            ElseIf k.Rodzaj = 3 Then
                sb.Append(k.Tekst & " ") : i += 1
            Else
                Dim nast = If(i + 1 < t.Count, t(i + 1), Nothing)
                If k.Jest("SELECT") AndAlso nast IsNot Nothing AndAlso nast.Jest("TOP") Then
                    If i + 2 < t.Count AndAlso t(i + 2).Jest("(") Then
                        limit = t(i + 3).Tekst : i += 5
                    Else
                        limit = t(i + 2).Tekst : i += 3
                    End If
                    sb.Append("SELECT ")
                ElseIf k.Jest("@@IDENTITY") Then
                    sb.Append("last_insert_rowid() ") : i += 1
                ElseIf k.Rodzaj = 0 AndAlso nast IsNot Nothing AndAlso nast.Jest("(") Then
                    i += 2
                    sb.Append(Funkcja(k.Tekst.ToUpperInvariant(), k.Tekst, Grupa(t, i, True)) & " ")
                Else
                    ' nazwa z kropkami: pomijamy katalog i schemat (CDN, dbo)
                    Dim czl As New List(Of Tok) From {k}
                    i += 1
                    While i + 1 < t.Count AndAlso t(i).Rodzaj = 4 AndAlso t(i).Tekst = "." AndAlso (t(i + 1).Rodzaj = 0 OrElse t(i + 1).Rodzaj = 1)
                        czl.Add(t(i + 1)) : i += 2
                    End While
                    If czl.Count >= 3 AndAlso Schemat(czl(1).Tekst) Then
                        czl.RemoveRange(0, 2)
                    ElseIf czl.Count >= 2 AndAlso Schemat(czl(0).Tekst) Then
                        czl.RemoveAt(0)
                    End If
                    sb.Append(String.Join(".", czl.Select(Function(x) If(x.Rodzaj = 1, """" & x.Tekst.Replace("""", """""") & """", x.Tekst))) & " ")
                End If
            End If
        End While
        If limit IsNot Nothing Then sb.Append(" LIMIT " & limit)
        czesci.Add(sb.ToString())
        Return czesci
    End Function

    Private Function Funkcja(nazwa As String, oryg As String, a As List(Of String)) As String
        Select Case nazwa
            Case "ISNULL" : Return "IFNULL(" & String.Join(", ", a) & ")"
            Case "LEN" : Return "length(" & a(0) & ")"
            Case "GETDATE" : Return "datetime('now','localtime')"
            Case "YEAR" : Return "CAST(strftime('%Y', " & a(0) & ") AS INTEGER)"
            Case "MONTH" : Return "CAST(strftime('%m', " & a(0) & ") AS INTEGER)"
            Case "DAY" : Return "CAST(strftime('%d', " & a(0) & ") AS INTEGER)"
            Case "DATEPART"
                If a(0).Trim().Equals("quarter", StringComparison.OrdinalIgnoreCase) Then Return "((CAST(strftime('%m', " & a(1) & ") AS INTEGER) + 2) / 3)"
                ' Any DATEPART other than quarter is passed on by name, but SQLite has no such
                ' function, unlike SQL Server.
                Return oryg & "(" & String.Join(", ", a) & ")"
            Case "FORMAT"
                Dim f = a(1).Trim().Trim("'"c).Replace("yyyy", "%Y").Replace("MM", "%m").Replace("dd", "%d").Replace("HH", "%H").Replace("mm", "%M").Replace("ss", "%S")
                Return "strftime('" & f & "', " & a(0) & ")"
            Case "CONVERT"
                Return Rzutuj(a(1), a(0))
            Case "CAST"
                Dim p = a(0).LastIndexOf(" AS ", StringComparison.OrdinalIgnoreCase)
                Return Rzutuj(a(0).Substring(0, p), a(0).Substring(p + 4))
            Case Else
                Return oryg & "(" & String.Join(", ", a) & ")"
        End Select
    End Function

    ' CONVERT / CAST do typu T-SQL.
    Private Function Rzutuj(wyr As String, typ As String) As String
        typ = typ.Trim().ToLowerInvariant()
        Dim w = wyr.Trim()
        If typ.StartsWith("datetime") OrElse typ.StartsWith("date") Then
            Dim d As Date
            If w.Length > 1 AndAlso w.StartsWith("'") AndAlso w.EndsWith("'") AndAlso
               Date.TryParse(w.Substring(1, w.Length - 2), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                Return Napis(d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
            End If
            Return "datetime(" & w & ")"
        End If
        If typ.StartsWith("bit") Then Return "CAST((" & w & ") <> 0 AS BIT)"
        If typ.StartsWith("int") OrElse typ.StartsWith("bigint") OrElse typ.StartsWith("smallint") Then Return "CAST(" & w & " AS INTEGER)"
        ' Decimal, numeric and money casts become REAL, which is binary floating point. SQL Server
        ' keeps exact decimal arithmetic for these types.
        If typ.StartsWith("dec") OrElse typ.StartsWith("num") OrElse typ.StartsWith("money") OrElse typ.StartsWith("float") Then Return "CAST(" & w & " AS REAL)"
        Return "CAST(" & w & " AS TEXT)"
    End Function

    ' IF OBJECT_ID(N'nazwa'[, N'U']) IS NULL <polecenie>: zwraca nazwę i ustawia początek polecenia; inaczej Nothing.
    Public Function WarunekObiektu(t As List(Of Tok), ByRef start As Integer) As String
        If t.Count > 7 AndAlso t(0).Jest("IF") AndAlso t(1).Jest("OBJECT_ID") AndAlso t(2).Jest("(") AndAlso t(3).Rodzaj = 2 Then
            Dim i = 4
            While i < t.Count AndAlso Not t(i).Jest(")") : i += 1 : End While
            If i + 2 < t.Count AndAlso t(i + 1).Jest("IS") AndAlso t(i + 2).Jest("NULL") Then
                start = i + 3
                Dim n = t(3).Tekst
                Dim kr = n.LastIndexOf("."c)
                ' The object-type argument is ignored, and only the part after the last dot is
                ' looked up, case-insensitively, among all tables and views. OBJECT_ID on SQL
                ' Server also checks the schema and the requested type.
                Return If(kr >= 0, n.Substring(kr + 1), n).Trim("["c, "]"c)
            End If
        End If
        Return Nothing
    End Function

End Module
