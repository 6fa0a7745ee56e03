' Zastępczy SQL Server dla projektu JK_WWW_Pulpit_Premiowy (TDS nad SQLite). Ten plik: jedna baza SQLite dla
' wszystkich trzech katalogów (WWW, firmowy CDN, KNF), zakładana z plików seed, wykonywanie poleceń i dobór typów
' kolumn wyniku (bit -> BITN, datetime -> DATETIMN, int -> INTN, decimal -> DECIMALN, tekst -> NVARCHAR); daty
' wpisywane napisem, UPPER, NOCASE i LIKE jak na SQL Server.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Enum TypKol
    Tekst
    Bit
    Int
    BigInt
    Float
    DataCzas
    Dziesietny
End Enum

Public Class Kolumna
    Public Nazwa As String
    Public Typ As TypKol
    Public Skala As Integer
End Class

Public Module Baza

    Private Pol As SqliteConnection
    Private ReadOnly Zamek As New Object()
    Private TypyKolumn As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub Otworz(katalog As String, seed As String)
        Directory.CreateDirectory(katalog)
        Dim plik = Path.Combine(katalog, "pulpit.sqlite")
        Dim nowa = Not File.Exists(plik)
        SqliteFunction.RegisterFunction(GetType(Wielkie))
        SqliteFunction.RegisterFunction(GetType(BezWielkosci))
        SqliteFunction.RegisterFunction(GetType(Podobne))
        Pol = New SqliteConnection("Data Source=" & plik & ";Version=3;")
        Pol.Open()
        If nowa Then
            Try
                For Each f In Directory.GetFiles(seed, "*.sql").OrderBy(Function(x) x, StringComparer.Ordinal)
                    Using c = Pol.CreateCommand()
                        c.CommandText = File.ReadAllText(f)
                        c.ExecuteNonQuery()
                    End Using
                    Console.WriteLine("Seed: " & Path.GetFileName(f))
                Next
            Catch
                Pol.Close() : File.Delete(plik) : Throw
            End Try
        End If
        OdswiezSchemat()
    End Sub

    ' Zapamiętuje zadeklarowane typy wszystkich kolumn tabel i widoków (nazwy kolumn są unikalne w całym programie).
    Private Sub OdswiezSchemat()
        Dim t As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), nazwy As New List(Of String)
        Using c = Pol.CreateCommand()
            c.CommandText = "SELECT name FROM sqlite_master WHERE type IN ('table','view') ORDER BY type, name"
            Using r = c.ExecuteReader()
                While r.Read() : nazwy.Add(r.GetString(0)) : End While
            End Using
            For Each n In nazwy
                c.CommandText = "PRAGMA table_info(" & Napis(n) & ")"
                Using r = c.ExecuteReader()
                    While r.Read()
                        Dim typ = If(r.IsDBNull(2), "", r.GetString(2))
                        If typ <> "" AndAlso Not t.ContainsKey(r.GetString(1)) Then t(r.GetString(1)) = typ
                    End While
                End Using
            Next
        End Using
        TypyKolumn = t
    End Sub

    Private Function Istnieje(nazwa As String) As Boolean
        Using c = Pol.CreateCommand()
            c.CommandText = "SELECT count(*) FROM sqlite_master WHERE lower(name) = lower(" & Napis(nazwa) & ")"
            Return CLng(c.ExecuteScalar()) > 0
        End Using
    End Function

    ' Paczka T-SQL: wyniki każdego polecenia i DONE (z DONE_MORE poza ostatnim); błąd kończy paczkę tokenem ERROR.
    Public Sub WykonajPaczke(tekst As String, o As Odpowiedz)
        ' Every failure is reported as error 50000, class 16, and the batch stops at the failing
        ' statement. SQL Server gives each error its own number, and for statement-level errors
        ' such as a constraint violation it goes on with the rest of the batch.
        SyncLock Zamek
            Dim sqlite As String = ""
            Try
                Wykonaj(tekst, o, True, sqlite)
            Catch ex As Exception
                Console.Error.WriteLine("BŁĄD: " & ex.Message & vbLf & "  T-SQL: " & tekst & vbLf & "  SQLite: " & sqlite)
                o.Blad(50000, 16, ex.Message.Replace(vbCr, "").Replace(vbLf, ": "))
                o.Done(2, 0, 0)
            End Try
        End SyncLock
    End Sub

    Private Sub Wykonaj(tekst As String, o As Odpowiedz, ostatniaPaczka As Boolean, ByRef sqlite As String)
        Dim lista = Polecenia(Tokeny(tekst))
        If lista.Count = 0 AndAlso ostatniaPaczka Then o.Done(0, 0, 0)
        For n = 0 To lista.Count - 1
            Dim t = lista(n)
            Dim wiecej = If(n < lista.Count - 1 OrElse Not ostatniaPaczka, 1, 0)
            Dim start = 0
            Dim obiekt = WarunekObiektu(t, start)
            If obiekt IsNot Nothing Then
                If Istnieje(obiekt) Then o.Done(wiecej, 0, 0) : Continue For
                t = t.GetRange(start, t.Count - start)
            End If
            If t.Count > 0 AndAlso (t(0).Jest("EXEC") OrElse t(0).Jest("EXECUTE")) Then
                Dim napisy = t.Where(Function(x) x.Rodzaj = 2).ToList()
                Wykonaj(napisy(0).Tekst, o, wiecej = 0, sqlite)
                Continue For
            End If
            DatyWNapisach(t)
            sqlite = NaSqlite(t)
            Dim slowo = If(t.Count > 0, t(0).Tekst.ToUpperInvariant(), "")
            Using c = Pol.CreateCommand()
                c.CommandText = sqlite
                If slowo = "SELECT" OrElse slowo = "WITH" Then
                    Dim kol As New List(Of Kolumna), wiersze As New List(Of Object())
                    Using r = c.ExecuteReader()
                        For i = 0 To r.FieldCount - 1
                            kol.Add(New Kolumna With {.Nazwa = r.GetName(i)})
                        Next
                        While r.Read()
                            Dim w(r.FieldCount - 1) As Object
                            For i = 0 To r.FieldCount - 1
                                Try
                                    w(i) = r.GetValue(i)
                                Catch
                                    w(i) = r.GetString(i)
                                End Try
                            Next
                            wiersze.Add(w)
                        End While
                    End Using
                    Dim el = ElementySelect(sqlite)
                    For i = 0 To kol.Count - 1
                        ' Result types come from casts, from the declared types of named source
                        ' columns, or else from the fetched values, not from a real schema. A
                        ' computed column whose values are all NULL is sent as NVARCHAR, where SQL
                        ' Server reports the expression's own type.
                        UstalTyp(kol(i), If(el.Count = kol.Count, el(i), """" & kol(i).Nazwa & """"), wiersze, i)
                    Next
                    o.Wyniki(kol, wiersze)
                    o.Done(&H10 Or wiecej, &HC1, wiersze.Count)
                Else
                    Dim ile = c.ExecuteNonQuery()
                    Select Case slowo
                        Case "INSERT" : o.Done(&H10 Or wiecej, &HC3, ile)
                        Case "UPDATE" : o.Done(&H10 Or wiecej, &HC5, ile)
                        Case "DELETE" : o.Done(&H10 Or wiecej, &HC4, ile)
                        Case Else
                            o.Done(wiecej, 0, 0)
                            OdswiezSchemat()
                    End Select
                End If
            End Using
        Next
    End Sub

    ' Napisy, które INSERT i UPDATE wpisują do kolumn datetime, zapisuje jak inne daty ('yyyy-MM-dd HH:mm:ss'); SQL Server
    ' przy polskim loginie (DATEFORMAT dmy) przyjmuje też 'dd.MM.yyyy HH:mm:ss'. Napis, który nie jest datą, zostaje.
    Private Sub DatyWNapisach(t As List(Of Tok))
        ' Only literals in UPDATE ... col = '...' and in INSERT ... VALUES are turned into dates.
        ' A date string anywhere else, such as a WHERE comparison, stays text, while SQL Server
        ' converts it to datetime there too.
        If t.Count > 2 AndAlso t(0).Jest("UPDATE") Then
            For i = 2 To t.Count - 1
                If t(i).Rodzaj = 2 AndAlso t(i - 1).Jest("=") Then DataWNapisie(t(i - 2).Tekst, t(i))
            Next
        ElseIf t.Count > 0 AndAlso t(0).Jest("INSERT") Then
            ' kolumny z pierwszego nawiasu, wartości z nawiasu po VALUES, parami według pozycji
            Dim kolumny As New List(Of String), wartosci = False, gl = 0, poz = 0
            For i = 1 To t.Count - 1
                Dim k = t(i)
                If k.Jest("VALUES") Then
                    wartosci = True
                ElseIf k.Jest("(") Then
                    gl += 1 : If gl = 1 Then poz = 0
                ElseIf k.Jest(")") Then
                    gl -= 1
                ElseIf gl = 1 AndAlso k.Jest(",") Then
                    poz += 1
                ElseIf gl = 1 AndAlso Not wartosci AndAlso k.Rodzaj <= 1 Then
                    kolumny.Add(k.Tekst)
                ElseIf gl = 1 AndAlso wartosci AndAlso k.Rodzaj = 2 AndAlso poz < kolumny.Count AndAlso (t(i - 1).Jest("(") OrElse t(i - 1).Jest(",")) AndAlso
                       i + 1 < t.Count AndAlso (t(i + 1).Jest(")") OrElse t(i + 1).Jest(",")) Then
                    DataWNapisie(kolumny(poz), k)
                End If
            Next
        End If
    End Sub

    Private Sub DataWNapisie(kolumna As String, k As Tok)
        Dim d As Date
        If TypyKolumn.ContainsKey(kolumna) AndAlso Regex.IsMatch(TypyKolumn(kolumna), "date|time", RegexOptions.IgnoreCase) AndAlso
           Date.TryParse(k.Tekst, CultureInfo.GetCultureInfo("pl-PL"), DateTimeStyles.None, d) Then
            k.Tekst = d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
        End If
    End Sub

    ' Wyrażenia listy SELECT najwyższego poziomu (bez aliasów AS).
    Private Function ElementySelect(sql As String) As List(Of String)
        Dim el As New List(Of String), gl = 0, p = -1, i = 0
        While i < sql.Length
            Dim c = sql(i)
            If c = "'"c OrElse c = """"c Then
                Dim k = sql.IndexOf(c, i + 1)
                While k >= 0 AndAlso k + 1 < sql.Length AndAlso sql(k + 1) = c : k = sql.IndexOf(c, k + 2) : End While
                i = If(k < 0, sql.Length, k + 1) : Continue While
            End If
            If c = "("c Then gl += 1
            If c = ")"c Then gl -= 1
            If gl = 0 AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(sql(i - 1))) Then
                If p < 0 AndAlso String.Compare(sql, i, "SELECT ", 0, 7, True) = 0 Then
                    p = i + 7
                    If String.Compare(sql, p, "DISTINCT ", 0, 9, True) = 0 Then p += 9
                ElseIf p >= 0 AndAlso String.Compare(sql, i, "FROM ", 0, 5, True) = 0 Then
                    Exit While
                ElseIf p >= 0 AndAlso c = ","c Then
                    el.Add(sql.Substring(p, i - p)) : p = i + 1
                End If
            End If
            i += 1
        End While
        If p >= 0 Then el.Add(sql.Substring(p, Math.Min(i, sql.Length) - p))
        Return el.Select(Function(x) Regex.Replace(x, "\s+AS\s+(""[^""]*""|\w+)\s*$", "", RegexOptions.IgnoreCase).Trim()).ToList()
    End Function

    ' Typ kolumny: z rzutowania, z typu kolumny źródłowej (także pod ISNULL/SUM/MIN/MAX/podzapytaniem), inaczej z wartości.
    Private Sub UstalTyp(k As Kolumna, wyr As String, wiersze As List(Of Object()), i As Integer)
        Dim e = wyr.ToLowerInvariant()
        Dim dekl As String = Nothing
        If e.StartsWith("cast(") Then
            If e.EndsWith("as bit)") Then dekl = "bit"
            If e.EndsWith("as integer)") Then dekl = "int"
            If e.EndsWith("as text)") Then dekl = "nvarchar"
            If e.EndsWith("as real)") Then dekl = "float"
        ElseIf e.StartsWith("count(") Then
            dekl = "int"
        ElseIf e.StartsWith("strftime(") Then
            dekl = "nvarchar"
        ElseIf Regex.IsMatch(e, "^(ifnull|sum|min|max|avg)\s*\(|^\(\s*select\b|^[\w"".]+$") Then
            Dim bez = Regex.Replace(e, "'[^']*'", " ")
            For Each m As Match In Regex.Matches(bez, "(?<![\w""])[\w""]+(?![\w""])(?!\s*\()")
                Dim n = m.Value.Trim(""""c)
                If TypyKolumn.ContainsKey(n) Then dekl = TypyKolumn(n) : Exit For
            Next
        End If
        If dekl IsNot Nothing Then ZDeklaracji(k, dekl) Else ZWartosci(k, wiersze, i)
        Try
            For Each w In wiersze
                w(i) = Konwertuj(w(i), k.Typ)
            Next
        Catch
            k.Typ = TypKol.Tekst
            For Each w In wiersze
                w(i) = Konwertuj(w(i), TypKol.Tekst)
            Next
        End Try
    End Sub

    Private Sub ZDeklaracji(k As Kolumna, d As String)
        d = d.ToLowerInvariant()
        If d.Contains("bit") Then
            k.Typ = TypKol.Bit
        ElseIf d.Contains("bigint") Then
            k.Typ = TypKol.BigInt
        ElseIf d.Contains("int") Then
            k.Typ = TypKol.Int
        ElseIf d.Contains("date") OrElse d.Contains("time") Then
            k.Typ = TypKol.DataCzas
        ElseIf d.Contains("dec") OrElse d.Contains("num") OrElse d.Contains("money") Then
            k.Typ = TypKol.Dziesietny
            Dim m = Regex.Match(d, ",\s*(\d+)")
            ' A decimal or numeric declared without a scale gets scale 2 here, whereas SQL
            ' Server's default scale is 0.
            k.Skala = If(m.Success, CInt(m.Groups(1).Value), If(d.Contains("money"), 4, 2))
        ElseIf d.Contains("float") OrElse d.Contains("real") OrElse d.Contains("double") Then
            k.Typ = TypKol.Float
        Else
            k.Typ = TypKol.Tekst
        End If
    End Sub

    Private Sub ZWartosci(k As Kolumna, wiersze As List(Of Object()), i As Integer)
        Dim calk = False, ulam = False, inne = False, duze = False, daty = False
        For Each w In wiersze
            Dim v = w(i)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Boolean OrElse TypeOf v Is Short Then
                calk = True
                If TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then duze = True
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then
                ulam = True
            ElseIf TypeOf v Is Date Then
                daty = True
            Else
                inne = True
            End If
        Next
        If inne OrElse (daty AndAlso (calk OrElse ulam)) Then
            k.Typ = TypKol.Tekst
        ElseIf daty Then
            k.Typ = TypKol.DataCzas
        ElseIf ulam Then
            k.Typ = TypKol.Float
        ElseIf calk Then
            k.Typ = If(duze, TypKol.BigInt, TypKol.Int)
        Else
            k.Typ = TypKol.Tekst
        End If
    End Sub

    Private Function Konwertuj(v As Object, t As TypKol) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Dim s = TryCast(v, String)
        Select Case t
            Case TypKol.Bit
                If s IsNot Nothing Then
                    If s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
                    If s = "0" OrElse s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
                    Throw New FormatException()
                End If
                Return Convert.ToDouble(v, Inv) <> 0
            Case TypKol.Int
                Return Convert.ToInt32(If(s IsNot Nothing, Decimal.Parse(s, Inv), v), Inv)
            Case TypKol.BigInt
                Return Convert.ToInt64(If(s IsNot Nothing, Decimal.Parse(s, Inv), v), Inv)
            Case TypKol.Float
                Return Convert.ToDouble(v, Inv)
            Case TypKol.Dziesietny
                Return Convert.ToDecimal(If(s IsNot Nothing, Double.Parse(s, Inv), v), Inv)
            Case TypKol.DataCzas
                If TypeOf v Is Date Then Return v
                Return Date.Parse(s, Inv, DateTimeStyles.None)
            Case Else
                If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Inv)
                Return Convert.ToString(v, Inv)
        End Select
    End Function

End Module

' UPPER i porównanie NOCASE także dla polskich liter, jak na SQL Server (SQLite zmienia tylko ASCII).
<SqliteFunction(Name:="UPPER", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class Wielkie
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        Return If(TypeOf args(0) Is String, CStr(args(0)).ToUpperInvariant(), args(0))
    End Function
End Class

<SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
Public Class BezWielkosci
    Inherits SqliteFunction
    Public Overrides Function Compare(a As String, b As String) As Integer
        ' The comparison is ordinal after case folding, so Polish letters such as ą sort after z.
        ' Polish_CI_AS on SQL Server orders them by the Polish alphabet instead.
        Return String.Compare(a, b, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

' LIKE bez względu na wielkość liter także dla polskich liter (SQLite składa tylko ASCII); % i _ jak na SQL Server.
<SqliteFunction(Name:="LIKE", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class Podobne
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull OrElse args(1) Is Nothing OrElse TypeOf args(1) Is DBNull Then Return Nothing
        ' Regex.Escape makes a bracket literal, so a pattern such as [abc] matches that text
        ' itself. On SQL Server, LIKE treats it as a set of characters.
        Dim wzor = "^" & Regex.Escape(Convert.ToString(args(0), CultureInfo.InvariantCulture)).Replace("%", ".*").Replace("_", ".") & "$"
        Return If(Regex.IsMatch(Convert.ToString(args(1), CultureInfo.InvariantCulture), wzor, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant Or RegexOptions.Singleline), 1, 0)
    End Function
End Class
