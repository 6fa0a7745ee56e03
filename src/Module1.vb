Imports System.Data.SqlClient
Imports JK_WWW_Pulpit_Premiowy.GenerujDokumenty
Imports System.Text


''' <summary>
''' Builds three SQL Server connection strings from application settings and checks each one by
''' opening and closing a connection. It then provides helpers that run SQL text against the
''' database picked by the key "WWW", "FIRMA" or "KNF". The Ustal_Polaczenia routines must run
''' before the helpers, because the helpers read the module-level strings those routines fill.
''' Failures inside the helpers' Try blocks are logged through _writeFileLOG and turned into a
''' fallback result (Nothing or 0) rather than thrown. A separate pair of routines hashes passwords
''' to hexadecimal SHA-1 and checks character-class minimums.
''' </summary>
Module Module1

    ' Każde polecenie bierze własne połączenie z puli (z tych parametrów) i je zamyka: żądania nie dzielą połączeń.
    Private conStr_BazaWWW As String = ""
    Private conStr_BazaFirmowa As String = ""
    Private conStr_BazaKNF As String = ""


#Region "Połączenia"

    Sub Ustal_PolaczeniaWWW()

        Try

            ' Integrated Security is used when the setting is true; otherwise the configured user
            ' id and password are used. IIf returns Object, hence the ToString.
            conStr_BazaWWW = "Data Source=" & My.Settings._Serwer & ";Initial Catalog=" & My.Settings._Serwer_BazaWWW & ";" & IIf(CBool(My.Settings._Serwer_Integrated_Security), "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString()

            ' The connection is opened and disposed at once only to prove the server and database
            ' are reachable. The string was already assigned, so it stays set even when Open fails
            ' and the failure is only logged.
            Using Polaczenie As New SqlConnection(conStr_BazaWWW)
                Polaczenie.Open()
            End Using

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Ustal_PolaczeniaWWW (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Sub

    Sub Ustal_PolaczeniaFirmowa()

        Try

            ' Same construction as the WWW string, but with the company database name from
            ' settings.
            conStr_BazaFirmowa = "Data Source=" & My.Settings._Serwer & ";Initial Catalog=" & My.Settings._Serwer_BazaFirmowa & ";" & IIf(CBool(My.Settings._Serwer_Integrated_Security), "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString()

            Using Polaczenie As New SqlConnection(conStr_BazaFirmowa)
                Polaczenie.Open()
            End Using

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Ustal_PolaczeniaFirmowa (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Sub

    Sub Ustal_PolaczeniaKNF()

        Try

            ' Same construction again, with the KNF database name from settings.
            conStr_BazaKNF = "Data Source=" & My.Settings._Serwer & ";Initial Catalog=" & My.Settings._Serwer_Baza_KNF & ";" & IIf(CBool(My.Settings._Serwer_Integrated_Security), "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString()

            Using Polaczenie As New SqlConnection(conStr_BazaKNF)
                Polaczenie.Open()
            End Using

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Ustal_PolaczeniaKNF (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Sub

#End Region

#Region "Obsługa bazy danych"

    ''' <summary>
    ''' Builds the query by dropping any clause whose trimmed argument is blank. For example, ("id",
    ''' "T", "", "") gives "SELECT id FROM T", and adding sort "id" appends " order by id". Returns
    ''' the filled DataTable, or Nothing after logging both the SQL text and the message.
    ''' </summary>
    Function Tabela_Select(_select As String, _from As String, _filtr As String, _sortuj As String, _Connection_Baza As String) As DataTable

        Dim Tekst_SQL As String = "SELECT " & _select.Trim() & IIf(_from.Trim() <> "", " FROM " & _from.Trim(), "").ToString() & IIf(_filtr.Trim() <> "", " WHERE " & _filtr.Trim(), "").ToString() & IIf(_sortuj.Trim() <> "", " order by " & _sortuj.Trim(), "").ToString()

        Try

            Tabela_Select = Nothing
            Dim DA As New SqlDataAdapter

            ' The key is compared in upper case, so "www" also selects the WWW database. Any other
            ' key leaves the adapter without a select command, so Fill throws and the catch
            ' handles it.
            Select Case _Connection_Baza.ToUpper
                Case "WWW" : DA = New SqlDataAdapter(Tekst_SQL, conStr_BazaWWW)
                Case "FIRMA" : DA = New SqlDataAdapter(Tekst_SQL, conStr_BazaFirmowa)
                Case "KNF" : DA = New SqlDataAdapter(Tekst_SQL, conStr_BazaKNF)
            End Select

            Dim temp_table As New DataTable()
            ' Fill opens and closes the connection itself, so no explicit Open is needed here.
            DA.Fill(temp_table)

            Tabela_Select = temp_table

        Catch ex As Exception
            Tabela_Select = Nothing
            _writeFileLOG("BŁĄD => Tabela_Select (" & Tekst_SQL & ")", _GarlaTo_WS_Optima)
            _writeFileLOG("BŁĄD => Tabela_Select (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Function

    Function Tabela_Insert(TekstPolecenia As String, _oddaj As String, _tabela As String, _Connection_Baza As String) As Integer

        Tabela_Insert = 0

        Try

            TekstPolecenia += " ; SELECT " & _oddaj & " FROM " & _tabela & " WHERE " & _oddaj & " = @@IDENTITY"

            Dim Komenda As New SqlCommand

            Select Case _Connection_Baza.ToUpper
                Case "WWW" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaWWW))
                Case "FIRMA" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaFirmowa))
                Case "KNF" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaKNF))
            End Select

            ' Disposing the connection created inline with the command closes it and hands it back
            ' to the pool.
            Using Polaczenie As SqlConnection = Komenda.Connection
                Polaczenie.Open()
                ' If the lookup finds no row, ExecuteScalar yields Nothing and CInt turns that
                ' into 0, which is the same value returned on failure.
                Tabela_Insert = CInt(Komenda.ExecuteScalar)
            End Using

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Tabela_Insert (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Function

    ''' <summary>
    ''' Returns ExecuteNonQuery's count of affected rows, which is -1 for statements that report no
    ''' count, or 0 when an exception is caught.
    ''' </summary>
    Function Tabela_WykonajPolecenie(TekstPolecenia As String, _Connection_Baza As String) As Integer

        Try

            Dim Komenda As New SqlCommand

            Select Case _Connection_Baza.ToUpper
                Case "WWW" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaWWW))
                Case "FIRMA" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaFirmowa))
                Case "KNF" : Komenda = New SqlCommand(TekstPolecenia, New SqlConnection(conStr_BazaKNF))
            End Select

            Using Polaczenie As SqlConnection = Komenda.Connection
                Polaczenie.Open()
                Tabela_WykonajPolecenie = Komenda.ExecuteNonQuery
            End Using

        Catch ex As Exception
            Tabela_WykonajPolecenie = 0
            _writeFileLOG("BŁĄD => Tabela_WykonajPolecenie (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Function

    ''' <summary>
    ''' Works like Tabela_Select but takes complete SQL text. It returns the DataTable typed as
    ''' Object, or Nothing on failure.
    ''' </summary>
    Function Tabela_WykonajPolecenie1(TekstPolecenia As String, _Connection_Baza As String) As Object

        Tabela_WykonajPolecenie1 = Nothing

        Try

            Dim DA As New SqlDataAdapter

            Select Case _Connection_Baza.ToUpper
                Case "WWW" : DA = New SqlDataAdapter(TekstPolecenia, conStr_BazaWWW)
                Case "FIRMA" : DA = New SqlDataAdapter(TekstPolecenia, conStr_BazaFirmowa)
                Case "KNF" : DA = New SqlDataAdapter(TekstPolecenia, conStr_BazaKNF)
            End Select

            Dim temp_table As New DataTable()
            DA.Fill(temp_table)

            Tabela_WykonajPolecenie1 = temp_table

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Tabela_WykonajPolecenie (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Function

#End Region

#Region "Obsługa haseł"

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the input and writes each of the 20 bytes as two uppercase hex
    ''' digits, producing a 40-character string.
    ''' </summary>
    Function JK_KR_SHA1(haslo As String) As String

        Dim provider As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
        Dim bytes As Byte() = provider.ComputeHash(Encoding.UTF8.GetBytes(haslo))
        Dim builder As New StringBuilder()

        For index As Short = 0 To bytes.Length - 1
            builder.Append(bytes(index).ToString("X2"))
        Next index

        JK_KR_SHA1 = builder.ToString

    End Function

    ''' <summary>
    ''' Checks the rules in order and returns False at the first unmet minimum. With the defaults,
    ''' "Abcdefg1" fails only the special-character rule.
    ''' </summary>
    Public Function validacja_Hasla(pas As String, Optional ByVal minLength As Integer = 8, Optional ByVal numUpper As Integer = 1, Optional ByVal numLower As Integer = 1, Optional ByVal numNumbers As Integer = 1, Optional ByVal numSpecial As Integer = 1) As Boolean

        Dim upper As New System.Text.RegularExpressions.Regex("[A-Z]")
        Dim lower As New System.Text.RegularExpressions.Regex("[a-z]")
        Dim number As New System.Text.RegularExpressions.Regex("[0-9]")
        ' Counts every character outside ASCII letters and digits, so spaces and letters such as
        ' "ą" count as special.
        Dim special As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")

        If Len(pas) < minLength Then
            Return False
        End If

        If upper.Matches(pas).Count < numUpper Then
            Return False
        End If

        If lower.Matches(pas).Count < numLower Then
            Return False
        End If

        If number.Matches(pas).Count < numNumbers Then
            Return False
        End If

        If special.Matches(pas).Count < numSpecial Then
            Return False
        End If

        Return True

    End Function

#End Region

End Module
