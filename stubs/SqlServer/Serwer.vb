' Zastępczy SQL Server dla projektu JK_WWW_Pulpit_Premiowy: mówi TDS 7.4 po TCP (tak jak System.Data.SqlClient
' z Mono), a polecenia T-SQL tłumaczy na SQLite (Mono.Data.Sqlite). Ten plik: nasłuch, pakiety TDS, logowanie,
' zapisywanie wyników (COLMETADATA/ROW/DONE, ERROR).
' Uruchomienie: mono SqlServer.exe <port> <katalogDanych> <katalogSeed> <uzytkownik> <haslo>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Serwer

    Private Uzytkownik As String, Haslo As String

    Sub Main(args As String())
        If args.Length < 5 Then
            Console.Error.WriteLine("Użycie: SqlServer.exe <port> <katalogDanych> <katalogSeed> <uzytkownik> <haslo>")
            Environment.Exit(2)
        End If
        Uzytkownik = args(3) : Haslo = args(4)
        Baza.Otworz(args(1), args(2))
        Dim nasluch As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        nasluch.Start()
        Console.WriteLine("SqlServer (TDS nad SQLite) słucha na 127.0.0.1:" & args(0))
        Do
            Dim klient = nasluch.AcceptTcpClient()
            Dim w As New Thread(Sub() Obsluz(klient)) With {.IsBackground = True}
            w.Start()
        Loop
    End Sub

    ' Jedno połączenie klienta: PRELOGIN, LOGIN7, potem paczki SQL.
    Private Sub Obsluz(klient As TcpClient)
        Dim rozmiar As Integer = 4096
        Try
            klient.NoDelay = True
            Dim s = klient.GetStream()
            Dim zalogowany = False
            Do
                Dim typ As Byte
                Dim dane = CzytajWiadomosc(s, typ)
                If dane Is Nothing Then Exit Do
                Dim o As New Odpowiedz()
                Select Case typ
                    Case &H12 ' PRELOGIN
                        Wyslij(s, &H4, PreloginOdpowiedz(), rozmiar)
                        Continue Do
                    Case &H10 ' LOGIN7
                        Dim baza As String = "master"
                        If Login(dane, rozmiar, baza) Then
                            o.EnvChange(1, baza, "master")
                            o.EnvCollation()
                            o.LoginAck()
                            o.EnvChange(4, rozmiar.ToString(), "4096")
                            o.Done(0, 0, 0)
                            Wyslij(s, &H4, o.Bajty(), 4096)
                            zalogowany = True
                        Else
                            o.Blad(18456, 14, "Login failed for user '" & Uzytkownik & "'.")
                            o.Done(2, 0, 0)
                            Wyslij(s, &H4, o.Bajty(), 4096)
                            Exit Do
                        End If
                        Continue Do
                    Case &H1 ' SQL batch
                        If Not zalogowany Then Exit Do
                        Dim naglowki = BitConverter.ToInt32(dane, 0)
                        Dim tekst = Encoding.Unicode.GetString(dane, naglowki, dane.Length - naglowki)
                        Baza.WykonajPaczke(tekst, o)
                    Case &H6 ' ATTENTION
                        o.Done(&H20, 0, 0)
                    ' SQL Server would begin, commit or roll back a transaction and answer with a
                    ' transaction ENVCHANGE. Here nothing happens, so a SqlTransaction opened by
                    ' the client has no effect on the data.
                    Case &HE ' menedżer transakcji: potwierdzamy bez działania
                        o.Done(0, 0, 0)
                    Case Else ' RPC i inne: nieobsługiwane
                        ' SqlClient sends commands that have parameters, and stored procedure
                        ' calls, as RPC requests, which SQL Server runs. This stub answers each
                        ' one with error 50000, so only plain text batches work.
                        o.Blad(50000, 16, "Stand-in SQL Server: message type " & typ & " is not supported.")
                        o.Done(2, 0, 0)
                End Select
                Wyslij(s, &H4, o.Bajty(), rozmiar)
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("Połączenie: " & ex.ToString())
        Finally
            klient.Close()
        End Try
    End Sub

    ' Czyta wiadomość złożoną z pakietów (do bitu EOM); flaga resetu połączenia (0x08/0x10) jest pomijana.
    Private Function CzytajWiadomosc(s As Stream, ByRef typ As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim nag(7) As Byte
        Do
            If Not CzytajDokladnie(s, nag, 8) Then Return Nothing
            typ = nag(0)
            Dim dl = (CInt(nag(2)) << 8) Or nag(3)
            Dim buf(dl - 9) As Byte
            If dl > 8 AndAlso Not CzytajDokladnie(s, buf, dl - 8) Then Return Nothing
            ms.Write(buf, 0, dl - 8)
            If (nag(1) And 1) = 1 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Function CzytajDokladnie(s As Stream, buf As Byte(), n As Integer) As Boolean
        Dim p = 0
        While p < n
            Dim k = s.Read(buf, p, n - p)
            If k <= 0 Then Return False
            p += k
        End While
        Return True
    End Function

    ' Dzieli odpowiedź na pakiety o rozmiarze uzgodnionym przy logowaniu.
    Private Sub Wyslij(s As Stream, typ As Byte, dane As Byte(), rozmiar As Integer)
        Dim max = rozmiar - 8, p = 0, nr As Byte = 1
        Do
            Dim n = Math.Min(max, dane.Length - p)
            Dim ost = (p + n >= dane.Length)
            Dim pak(n + 7) As Byte
            pak(0) = typ : pak(1) = If(ost, CByte(1), CByte(0))
            pak(2) = CByte((n + 8) >> 8) : pak(3) = CByte((n + 8) And &HFF)
            pak(4) = 0 : pak(5) = 51 : pak(6) = nr : pak(7) = 0
            Array.Copy(dane, p, pak, 8, n)
            s.Write(pak, 0, pak.Length)
            p += n : nr = CByte((nr + 1) And &HFF)
            If ost Then Exit Do
        Loop
        s.Flush()
    End Sub

    ' PRELOGIN: wersja, szyfrowanie nieobsługiwane (ENCRYPT_NOT_SUP), instancja OK, bez MARS.
    Private Function PreloginOdpowiedz() As Byte()
        Dim opcje = New Byte()() {New Byte() {11, 0, 12, 56, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim ms As New MemoryStream()
        Dim off = opcje.Length * 5 + 1
        For i = 0 To opcje.Length - 1
            ms.WriteByte(CByte(If(i = 3, 4, i)))
            ms.WriteByte(CByte(off >> 8)) : ms.WriteByte(CByte(off And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(opcje(i).Length))
            off += opcje(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each b In opcje : ms.Write(b, 0, b.Length) : Next
        Return ms.ToArray()
    End Function

    ' LOGIN7: sprawdza użytkownika i hasło, odczytuje bazę i rozmiar pakietu.
    Private Function Login(d As Byte(), ByRef rozmiar As Integer, ByRef baza As String) As Boolean
        Dim pole = Function(poz As Integer) As String
                       Dim ib = BitConverter.ToUInt16(d, poz), cch = BitConverter.ToUInt16(d, poz + 2)
                       Return Encoding.Unicode.GetString(d, ib, cch * 2)
                   End Function
        Dim zadany = BitConverter.ToInt32(d, 8)
        If zadany >= 512 AndAlso zadany <= 32767 Then rozmiar = zadany Else rozmiar = 4096
        Dim ibH = BitConverter.ToUInt16(d, 44), cchH = BitConverter.ToUInt16(d, 46)
        Dim hb(cchH * 2 - 1) As Byte
        For i = 0 To cchH * 2 - 1
            Dim b = d(ibH + i) Xor &HA5
            hb(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim db = pole(68)
        ' The requested database is only echoed back in the ENVCHANGE, and any name logs in to the
        ' single SQLite store. SQL Server refuses the login when it cannot open that database.
        If db <> "" Then baza = db
        Return String.Equals(pole(40), Uzytkownik, StringComparison.OrdinalIgnoreCase) AndAlso Encoding.Unicode.GetString(hb) = Haslo
    End Function

End Module

' Składanie tokenów odpowiedzi TDS.
Public Class Odpowiedz
    Private ReadOnly m As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(m, Encoding.Unicode)
    Private Shared ReadOnly Kolacja As Byte() = {&H15, &H4, &HD0, &H0, &H0} ' Polish_CI_AS

    Public Function Bajty() As Byte()
        w.Flush() : Return m.ToArray()
    End Function

    Private Sub BVarchar(t As String)
        If t.Length > 255 Then t = t.Substring(0, 255)
        w.Write(CByte(t.Length)) : w.Write(Encoding.Unicode.GetBytes(t))
    End Sub

    Private Sub ZTokenem(tok As Byte, tresc As Action(Of BinaryWriter))
        Dim ms As New MemoryStream(), bw As New BinaryWriter(ms)
        tresc(bw) : bw.Flush()
        w.Write(tok) : w.Write(CUShort(ms.Length)) : w.Write(ms.ToArray())
    End Sub

    Public Sub EnvChange(typ As Byte, nowa As String, stara As String)
        ZTokenem(&HE3, Sub(b)
                           b.Write(typ)
                           b.Write(CByte(nowa.Length)) : b.Write(Encoding.Unicode.GetBytes(nowa))
                           b.Write(CByte(stara.Length)) : b.Write(Encoding.Unicode.GetBytes(stara))
                       End Sub)
    End Sub

    Public Sub EnvCollation()
        ZTokenem(&HE3, Sub(b)
                           b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(Kolacja) : b.Write(CByte(0))
                       End Sub)
    End Sub

    Public Sub LoginAck()
        ZTokenem(&HAD, Sub(b)
                           b.Write(CByte(1)) : b.Write(New Byte() {&H74, 0, 0, 4})
                           Dim n = "Microsoft SQL Server"
                           b.Write(CByte(n.Length)) : b.Write(Encoding.Unicode.GetBytes(n))
                           b.Write(New Byte() {11, 0, 12, 56})
                       End Sub)
    End Sub

    Public Sub Blad(numer As Integer, klasa As Byte, tekst As String)
        If tekst.Length > 2000 Then tekst = tekst.Substring(0, 2000)
        ZTokenem(&HAA, Sub(b)
                           b.Write(numer) : b.Write(CByte(1)) : b.Write(klasa)
                           b.Write(CUShort(tekst.Length)) : b.Write(Encoding.Unicode.GetBytes(tekst))
                           Dim srv = "SQLITE"
                           b.Write(CByte(srv.Length)) : b.Write(Encoding.Unicode.GetBytes(srv))
                           b.Write(CByte(0)) : b.Write(1)
                       End Sub)
    End Sub

    Public Sub Done(status As Integer, polecenie As Integer, wiersze As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(status)) : w.Write(CUShort(polecenie)) : w.Write(wiersze)
    End Sub

    ' Zbiór wyników: kolumny z typami i zbuforowane wiersze (wartości już w typach .NET zgodnych z typem kolumny).
    Public Sub Wyniki(kol As List(Of Kolumna), wiersze As List(Of Object()))
        w.Write(CByte(&H81)) : w.Write(CUShort(kol.Count))
        For Each k In kol
            ' Flags 1 marks every column as nullable whatever its declaration, while SQL Server
            ' reports each column's real nullability.
            w.Write(0) : w.Write(CUShort(1))
            Select Case k.Typ
                Case TypKol.Bit : w.Write(CByte(&H68)) : w.Write(CByte(1))
                Case TypKol.Int : w.Write(CByte(&H26)) : w.Write(CByte(4))
                Case TypKol.BigInt : w.Write(CByte(&H26)) : w.Write(CByte(8))
                Case TypKol.Float : w.Write(CByte(&H6D)) : w.Write(CByte(8))
                Case TypKol.DataCzas : w.Write(CByte(&H6F)) : w.Write(CByte(8))
                ' Precision is always sent as 38, where SQL Server sends the precision the column
                ' or expression was declared with.
                Case TypKol.Dziesietny : w.Write(CByte(&H6A)) : w.Write(CByte(17)) : w.Write(CByte(38)) : w.Write(CByte(k.Skala))
                ' Every text column is described as NVARCHAR of 8000 bytes, and values are cut to
                ' 4000 characters. SQL Server sends nvarchar(max) and ntext values in full.
                Case Else : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Kolacja)
            End Select
            BVarchar(If(k.Nazwa.Length > 128, k.Nazwa.Substring(0, 128), k.Nazwa))
        Next
        For Each r In wiersze
            w.Write(CByte(&HD1))
            For i = 0 To kol.Count - 1
                Wartosc(kol(i), r(i))
            Next
        Next
    End Sub

    Private Sub Wartosc(k As Kolumna, v As Object)
        Dim nul = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case k.Typ
            Case TypKol.Bit
                If nul Then w.Write(CByte(0)) Else w.Write(CByte(1)) : w.Write(If(CBool(v), CByte(1), CByte(0)))
            Case TypKol.Int
                If nul Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(CInt(v))
            Case TypKol.BigInt
                If nul Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CLng(v))
            Case TypKol.Float
                If nul Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CDbl(v))
            Case TypKol.DataCzas
                If nul Then
                    w.Write(CByte(0))
                Else
                    Dim d = CDate(v)
                    Dim dni = CInt((d.Date - New Date(1900, 1, 1)).TotalDays)
                    Dim tyk = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                    If tyk >= 25920000 Then tyk = 25919999
                    w.Write(CByte(8)) : w.Write(dni) : w.Write(CUInt(tyk))
                End If
            Case TypKol.Dziesietny
                If nul Then
                    w.Write(CByte(0))
                Else
                    Dim d = CDec(v)
                    Dim sk = Decimal.Truncate(Decimal.Round(Math.Abs(d) * CDec(Math.Pow(10, k.Skala))))
                    Dim bity = Decimal.GetBits(sk)
                    w.Write(CByte(17)) : w.Write(If(d < 0, CByte(0), CByte(1)))
                    w.Write(bity(0)) : w.Write(bity(1)) : w.Write(bity(2)) : w.Write(0)
                End If
            Case Else
                If nul Then
                    w.Write(CUShort(&HFFFF))
                Else
                    Dim t = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                    If t.Length > 4000 Then t = t.Substring(0, 4000)
                    w.Write(CUShort(t.Length * 2)) : w.Write(Encoding.Unicode.GetBytes(t))
                End If
        End Select
    End Sub

End Class
