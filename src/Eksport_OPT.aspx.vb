''' <summary>
''' Shows two grids of period locks and exports allowance amounts from the WWW database into the
''' FIRMA database's CDN.Dodatki and CDN.DodatkiHist tables. The PPo grid lists month, region and
''' store rows from View_Blokady, and the PPr grid lists quarter and region rows aggregated from
''' JK_Pr. Every handler saves its choice in Session, sets Eksport_OPT_Load and redirects to this
''' same page. On that reload Page_Load rebinds the grids and clears the flag. The two
''' Eksportuj_Do_Optimy functions return "wykonano" only on full success, and only then do callers
''' mark the period exported in JK_Pbo or JK_Pr.
''' </summary>
Public Class Eksport_OPT
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any request without a nonzero user ID in Session goes to the login page.
        ' Response.Redirect ends the response, so nothing below runs for such a request.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then
            Response.Redirect("Logowanie.aspx")
        End If
        ' The master page must contain a control with this ID. If it does not, FindControl returns
        ' Nothing and this line throws.
        Master.FindControl("Button_KNF").Visible = False

        ' Grids are bound only on the request that follows a handler's redirect. On other requests
        ' they keep what view state restored.
        If Session("Eksport_OPT_Load") = True Then
            If Session("Eksport_OPT_CheckBox_Pokaz_Blokowanie_Okresow") = True Then
                CheckBox_Pokaz_Blokowanie_Okresow.Checked = True
                Panel_Pokaz_Blokowanie_Okresow.Visible = True

                ' The default index 2 selects the "not exported" filter in Wczytaj_Blokowanie_PPo.
                ' The stored index drives both the radio list and the query.
                If IsNothing(Session("Eksport_OPT_RadioButtonList_PPo")) Then Session("Eksport_OPT_RadioButtonList_PPo") = 2
                RadioButtonList_PPo.SelectedIndex = Session("Eksport_OPT_RadioButtonList_PPo")
                Wczytaj_Blokowanie_PPo()

                If IsNothing(Session("Eksport_OPT_RadioButtonList_PPr")) Then Session("Eksport_OPT_RadioButtonList_PPr") = 2
                RadioButtonList_PPr.SelectedIndex = Session("Eksport_OPT_RadioButtonList_PPr")
                Wczytaj_Blokowanie_PPr()

            Else
                Panel_Pokaz_Blokowanie_Okresow.Visible = False
            End If
            ' Clearing the flag keeps the next postback from rebinding the grids before its row or
            ' button event runs. Those events then read the rows restored from view state.
            Session("Eksport_OPT_Load") = False
        End If

        ' Focus is set on every request, whether or not the panel is shown.
        CheckBox_Pokaz_Blokowanie_Okresow.Focus()

    End Sub

    ''' <summary>
    ''' Doubles each apostrophe so the value can sit inside a quoted SQL literal: O'Neil becomes
    ''' O''Neil. Nothing comes back as Nothing.
    ''' </summary>
    Private Function SQL_Tekst(wartosc As String) As String
        If wartosc Is Nothing Then Return wartosc
        Return wartosc.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Keeps only the characters 0 through 9. For example, "03" stays "03", "2024 - 1" becomes
    ''' "20241", and text with no digits becomes an empty string.
    ''' </summary>
    Private Function SQL_Liczba(wartosc As String) As String
        If wartosc Is Nothing Then Return wartosc
        Return New String(wartosc.Where(Function(c) c >= "0"c AndAlso c <= "9"c).ToArray())
    End Function

    Private Sub Wczytaj_Blokowanie_PPo()
        Dim pom_Tabela_Select_Kolumny As String, pom_Tabela_Select_FROM As String, pom_Tabela_Select_WHERE As String, pom_Tabela_Select_ORDER As String

        ' The last three names (Pbo_ID, Pe_Region, Pe_Salon) are bound to the three columns hidden
        ' after DataBind below.
        pom_Tabela_Select_Kolumny = "rok_miesiac, Region, Salon,   Pe_Typ, Blokada, Eksport, Pbo_ID, Pe_Region, Pe_Salon"
        pom_Tabela_Select_FROM = "View_Blokady "
        ' The filter chosen below is put in front of this grouping text. With index 1 the value
        ' becomes " (Eksport = 1)   GROUP BY ... HAVING Pe_Typ = 1". Any index outside 0 to 2
        ' leaves the value starting with GROUP BY.
        pom_Tabela_Select_WHERE = "GROUP BY rok_miesiac, Region, Salon,   Pe_Typ, Pbo_ID, Pe_Region, Pe_Salon, Blokada, Eksport HAVING Pe_Typ = 1"

        Select Case Session("Eksport_OPT_RadioButtonList_PPo")
            Case 0 ' wszystkie
                pom_Tabela_Select_WHERE = " (1 = 1)   " & pom_Tabela_Select_WHERE
            Case 1 ' Tylko eksportowane
                pom_Tabela_Select_WHERE = " (Eksport = 1)   " & pom_Tabela_Select_WHERE
            Case 2 ' Tylko NIE eksportowane
                pom_Tabela_Select_WHERE = " ((Eksport = 0) or (Eksport is null))   " & pom_Tabela_Select_WHERE
        End Select
        pom_Tabela_Select_ORDER = "rok_miesiac, Region, Salon"
        GridView_Blokowanie_PPo.DataSource = Tabela_Select(pom_Tabela_Select_Kolumny, pom_Tabela_Select_FROM, pom_Tabela_Select_WHERE, pom_Tabela_Select_ORDER, "WWW")
        GridView_Blokowanie_PPo.DataBind()
        ' Columns are counted from the end, so the last three declared columns are the ones
        ' hidden, whatever comes before them in the markup.
        GridView_Blokowanie_PPo.Columns(GridView_Blokowanie_PPo.Columns.Count - 3).Visible = False
        GridView_Blokowanie_PPo.Columns(GridView_Blokowanie_PPo.Columns.Count - 2).Visible = False
        GridView_Blokowanie_PPo.Columns(GridView_Blokowanie_PPo.Columns.Count - 1).Visible = False
    End Sub

    Private Sub Wczytaj_Blokowanie_PPr()
        Dim pom_Tabela_Select_Kolumny As String, pom_Tabela_Select_FROM As String, pom_Tabela_Select_WHERE As String, pom_Tabela_Select_ORDER As String

        ' Blokada and Eksport are cast to bit so the grid's checkbox columns can bind to them. R
        ' is renamed Pe_Region to match the PPo grid's naming.
        pom_Tabela_Select_Kolumny = "rok_miesiac, R AS Pe_Region, CONVERT(bit, Blokada) AS Blokada, CONVERT(bit, Eksport) AS Eksport, Region"
        ' Groups JK_Pr by region and a "year - quarter" string. Year 2024, quarter 1 gives "2024 -
        ' 1", and callers later cut the year with Mid(…,1,4) and the quarter with Mid(…,8,2).
        ' Blokada uses MIN, so a period counts as locked only if every row has Pr_Zatw set.
        ' Eksport uses MAX, so one row with Pr_Wys set marks the period exported. The Region text
        ' is looked up in the company database's CDN.Centra by node address.
        pom_Tabela_Select_FROM = " (SELECT     CONVERT(nvarchar, Pr_Rok) + ' - ' + CONVERT(nvarchar, Pr_Kwartal) AS rok_miesiac, Pr_Region AS R, MIN(CONVERT(int, Pr_Zatw)) AS Blokada,  MAX(CONVERT(int, Pr_Wys)) AS Eksport, (SELECT     CNT_Kod + ' - ' + CNT_Nazwa AS Expr1 FROM " & My.Settings._Serwer_BazaFirmowa & ".CDN.Centra WHERE      (CNT_AdresWezla = JK_Pr.Pr_Region)) AS Region FROM          JK_Pr GROUP BY Pr_Region, CONVERT(nvarchar, Pr_Rok) + ' - ' + CONVERT(nvarchar, Pr_Kwartal)) AS derivedtbl_1"
        '--- 
        pom_Tabela_Select_WHERE = ""
        ' Index 0 leaves the filter empty and shows every period.
        Select Case Session("Eksport_OPT_RadioButtonList_PPr")
            Case 0 ' wszystkie
            Case 1 ' Tylko eksportowane
                pom_Tabela_Select_WHERE = " (CONVERT(bit, Eksport) = 1)"
            Case 2 ' Tylko NIE eksportowane
                pom_Tabela_Select_WHERE = " (CONVERT(bit, Eksport) = 0)"
        End Select
        pom_Tabela_Select_ORDER = "rok_miesiac, Region"
        GridView_Blokowanie_PPr.DataSource = Tabela_Select(pom_Tabela_Select_Kolumny, pom_Tabela_Select_FROM, pom_Tabela_Select_WHERE, pom_Tabela_Select_ORDER, "WWW")
        GridView_Blokowanie_PPr.DataBind()
        ' Only the last declared column is hidden in this grid.
        GridView_Blokowanie_PPr.Columns(GridView_Blokowanie_PPr.Columns.Count - 1).Visible = False
    End Sub

    Sub New()
        ' Each new instance of the page replaces the value held in
        ' GenerujDokumenty._GarlaTo_WS_Optima.
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub


    ''' <summary>
    ''' Sets Przeglad_Load before leaving, the same pattern this page uses with its own
    ''' Eksport_OPT_Load flag.
    ''' </summary>
    Protected Sub Button_Powrot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Powrot.Click
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Blokowanie_Okresow_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_Pokaz_Blokowanie_Okresow.CheckedChanged
        ' The redirect makes Page_Load show or hide the panel from this saved value.
        Session("Eksport_OPT_CheckBox_Pokaz_Blokowanie_Okresow") = CheckBox_Pokaz_Blokowanie_Okresow.Checked
        Session("Eksport_OPT_Load") = True
        Response.Redirect("~/Eksport_OPT.aspx")
    End Sub

    ''' <summary>
    ''' Only writes lock rows to JK_Pbo for every listed period whose cell 3 checkbox is clear. It
    ''' does not call the Optima export.
    ''' </summary>
    Protected Sub Button_Blokowanie_PPo_Zablokuj_Wszystkie_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Blokowanie_PPo_Zablokuj_Wszystkie.Click
        Dim pom_Region As String, pom_S As String, pom_RokMiesiac As String, pom_SQL As String, pom_col_id As String

        For Each GridView_Blokowanie_PPo_row As GridViewRow In GridView_Blokowanie_PPo.Rows
            ' Cell 3 is fixed by position in the grid markup, so reordering the grid's columns
            ' changes which flag this tests.
            If DirectCast(GridView_Blokowanie_PPo_row.Cells(3).Controls(0), CheckBox).Checked = False Then
                ' jak nie jest wyeksportowane to wyeksportuj
                pom_Region = ""
                pom_S = ""
                pom_RokMiesiac = ""
                pom_col_id = ""

                Try
                    ' Values are taken by column header text. A header that is missing leaves its
                    ' variable as an empty string.
                    For Each cel As DataControlFieldCell In GridView_Blokowanie_PPo_row.Cells
                        Select Case cel.ContainingField.HeaderText
                            Case "R"
                                pom_Region = cel.Text
                            Case "S"
                                pom_S = cel.Text
                            Case "Rok i miesiąc"
                                pom_RokMiesiac = cel.Text
                            Case "ID"
                                ' A GridView renders an empty cell as &nbsp;, so stripping it lets
                                ' a row without an ID compare equal to "".
                                pom_col_id = cel.Text.Trim.Replace("&nbsp;", "")
                        End Select
                    Next
                Catch ex As Exception
                    ' A failure while reading cells is swallowed, and the row is still written
                    ' with whatever values were read before it.
                    Dim procedura As Object = 0
                End Try

                ' --- zapis do bazy wwwpp ---------------------
                If pom_col_id.Trim = "" Then
                    ' The month cell holds "yyyy-MM". For "2024-03", Mid(1,4) gives 2024 and
                    ' Mid(6,2) gives 03. The row is created as type 1, locked, not exported.
                    pom_SQL = "insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) values (N'" & SQL_Tekst(pom_Region) & "',N'" & SQL_Tekst(pom_S) & "'," & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & "," & SQL_Liczba(Mid(pom_RokMiesiac, 6, 2)) & ",1,1,0)"
                    ' The new row's ID returned here is not used, because the redirect below
                    ' reloads the grid.
                    Tabela_Insert(pom_SQL, "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    ' An existing row only gets its lock set, and Pbo_Eksport keeps its value.
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & SQL_Liczba(pom_col_id), "WWW")
                End If

            End If
        Next
        ' Rebinding after the redirect shows the new lock states under the current filter.
        Session("Eksport_OPT_Load") = True
        Response.Redirect("~/Eksport_OPT.aspx")
    End Sub

    Protected Sub Button_Blokowanie_PPr_Zablokuj_Wszystkie_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Blokowanie_PPr_Zablokuj_Wszystkie.Click
        Dim pom_Region As String, pom_RokMiesiac As String, pom_SQL As String
        For Each GridView_Blokowanie_PPr_row As GridViewRow In GridView_Blokowanie_PPr.Rows
            ' Only periods whose cell 2 checkbox is set and cell 3 checkbox is clear are exported.
            ' Unlike the PPo button, this one runs the Optima export.
            If DirectCast(GridView_Blokowanie_PPr_row.Cells(2).Controls(0), CheckBox).Checked And Not DirectCast(GridView_Blokowanie_PPr_row.Cells(3).Controls(0), CheckBox).Checked Then
                ' jak nie jest wyeksportowane to wyeksportuj

                pom_Region = ""
                pom_RokMiesiac = ""

                Try
                    For Each cel As DataControlFieldCell In GridView_Blokowanie_PPr_row.Cells
                        Select Case cel.ContainingField.HeaderText
                            Case "R"
                                pom_Region = cel.Text
                            ' The quarter text looks like "2024 - 1", which the Mid calls below
                            ' split by position.
                            Case "Rok i kwartał"
                                pom_RokMiesiac = cel.Text
                        End Select
                    Next
                Catch ex As Exception
                    Dim procedura As Object = 0
                End Try


                ' The result is "wykonano" only when no employee failed or was skipped. Pr_Wys is
                ' set only on that result.
                If Eksportuj_Do_Optimy_PPr(pom_Region, pom_RokMiesiac, -1) = "wykonano" Then
                    ' For "2024 - 1", Mid(1,4) gives 2024 and Mid(8,2) gives "1". Pr_Wys is set on
                    ' every JK_Pr row of that region and quarter.
                    pom_SQL = "update JK_Pr set Pr_Wys = 1  where Pr_Region = N'" & SQL_Tekst(pom_Region) & "'" & " and Pr_Rok = " & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & " and Pr_Kwartal = " & SQL_Liczba(Mid(pom_RokMiesiac, 8, 2))
                    Tabela_WykonajPolecenie(pom_SQL, "WWW")
                Else
                    ' On any other result Pr_Wys stays unset, so the period remains under the "not
                    ' exported" filter and can be exported again.
                    Dim procedura As Object = 0
                End If

            End If
        Next
        Session("Eksport_OPT_Load") = True
        Response.Redirect("~/Eksport_OPT.aspx")
    End Sub

    Protected Sub RadioButtonList_PPo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonList_PPo.SelectedIndexChanged
        Session("Eksport_OPT_Load") = True
        ' The new index is read back in Page_Load and used both to reselect the item and to filter
        ' the query.
        Session("Eksport_OPT_RadioButtonList_PPo") = RadioButtonList_PPo.SelectedIndex
        Response.Redirect("~/Eksport_OPT.aspx")
    End Sub

    Protected Sub RadioButtonList_PPr_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonList_PPr.SelectedIndexChanged
        Session("Eksport_OPT_Load") = True
        Session("Eksport_OPT_RadioButtonList_PPr") = RadioButtonList_PPr.SelectedIndex
        Response.Redirect("~/Eksport_OPT.aspx")
    End Sub

    ''' <summary>
    ''' Handles the per-row buttons of the PPo grid. Each row's values are read from the row that
    ''' holds the clicked button.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPo_RowCommand(sender As GridView, e As GridViewCommandEventArgs) Handles GridView_Blokowanie_PPo.RowCommand
        Dim pom_Region As String = "", pom_Salon As String = "", pom_RokMiesiac As String = "", col_id As String = ""
        Dim grid_Row_Index As Object


        pom_Region = ""
        pom_Salon = ""
        pom_RokMiesiac = ""
        col_id = ""

        Try
            ' CommandSource must be a Button inside a GridViewRow. Otherwise the cast throws, the
            ' catch below runs, and all values stay empty.
            grid_Row_Index = (DirectCast(DirectCast(e.CommandSource, Button).DataItemContainer, GridViewRow)).RowIndex

            For Each cel As DataControlFieldCell In sender.Rows(grid_Row_Index).Cells
                Select Case cel.ContainingField.HeaderText
                    Case "R"
                        pom_Region = cel.Text
                    Case "S"
                        pom_Salon = cel.Text
                    Case "Rok i miesiąc"
                        pom_RokMiesiac = cel.Text
                    Case "ID"
                        col_id = cel.Text.Trim.Replace("&nbsp;", "")
                End Select
            Next

        Catch ex As Exception
            Dim procedura As Object = 0
        End Try

        ' Set before the command runs. For "R", "O" and other commands nothing redirects, so the
        ' flag stays set and the next request rebinds.
        Session("Eksport_OPT_Load") = True

        Select Case e.CommandName
            Case "E" ' --- wyeksportuj do OPT ---------------------------------------------------------------
                ' A row without an ID has no JK_Pbo record yet, so one is inserted and its ID is
                ' kept for the export and flag update below.
                If col_id.Trim = "" Then
                    ' The lock is written before the export runs; Pbo_Eksport only when the export
                    ' reports "wykonano". The new row's ID comes from Tabela_Insert.
                    col_id = Tabela_Insert("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) values (N'" & SQL_Tekst(pom_Region) & "',N'" & SQL_Tekst(pom_Salon) & "'," & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & "," & SQL_Liczba(Mid(pom_RokMiesiac, 6, 2)) & ",1,1,0)", "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    ' The lock is set before exporting, so it stays set even if the export later
                    ' fails.
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & SQL_Liczba(col_id), "WWW")
                End If
                ' col_id now holds either the grid's ID or the ID returned by Tabela_Insert above.
                If Eksportuj_Do_Optimy_PPo(pom_Region, pom_Salon, pom_RokMiesiac, col_id) = "wykonano" Then
                    ' Only a full "wykonano" result marks the period exported.
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Eksport = 1 where Pbo_ID = " & SQL_Liczba(col_id), "WWW")
                End If

                Response.Redirect("~/Eksport_OPT.aspx")

            Case "P" ' --- propozycja ----------------------------------------------------------------
                ' "P" runs the export only for rows that already have a JK_Pbo record. It writes
                ' neither the lock nor Pbo_Eksport, so the row's flags stay as they were.
                If col_id.Trim = "" Then
                Else
                    Eksportuj_Do_Optimy_PPo(pom_Region, pom_Salon, pom_RokMiesiac, col_id)
                End If
                Response.Redirect("~/Eksport_OPT.aspx")

            Case "R" ' --- rezygnacja ------------------------------------------------------------------

            Case "O" ' --- otwarcie ------------------------------------------------------------------

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Same pattern as the PPo grid handler, keyed by region and quarter instead of region, store
    ''' and month.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPr_RowCommand(sender As GridView, e As GridViewCommandEventArgs) Handles GridView_Blokowanie_PPr.RowCommand

        '(sender.Rows(grid_Row_Index))  numer wiersza
        Dim pom_Region As String = "", pom_RokMiesiac As String = ""
        Dim grid_Row_Index As Object


        pom_Region = ""
        pom_RokMiesiac = ""

        Try
            ' The same Button cast as in the PPo handler. A failure leaves region and quarter
            ' empty.
            grid_Row_Index = (DirectCast(DirectCast(e.CommandSource, Button).DataItemContainer, GridViewRow)).RowIndex

            For Each cel As DataControlFieldCell In sender.Rows(grid_Row_Index).Cells
                Select Case cel.ContainingField.HeaderText
                    Case "R"
                        pom_Region = cel.Text
                    Case "Rok i kwartał"
                        pom_RokMiesiac = cel.Text
                End Select
            Next

        Catch ex As Exception
            Dim procedura As Object = 0
        End Try

        Session("Eksport_OPT_Load") = True

        Select Case e.CommandName
            Case "E" ' --- wyeksportuj do OPT ---------------------------------------------------------------
                ' -1 is passed as the function's third argument. The export's result alone decides
                ' whether Pr_Wys is set.
                If Eksportuj_Do_Optimy_PPr(pom_Region, pom_RokMiesiac, -1) = "wykonano" Then
                    Tabela_WykonajPolecenie("update JK_Pr set Pr_Wys = 1  where Pr_Region = N'" & SQL_Tekst(pom_Region) & "' and Pr_Rok = " & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & " and Pr_Kwartal = " & SQL_Liczba(Mid(pom_RokMiesiac, 8, 2)), "WWW")
                Else
                    Dim procedura As Object = 0
                End If
                Response.Redirect("~/Eksport_OPT.aspx")
            Case "P" ' --- propozycja ----------------------------------------------------------------
                ' The result is only tested, and nothing is marked in JK_Pr whatever it is.
                If Not Eksportuj_Do_Optimy_PPr(pom_Region, pom_RokMiesiac, -1) = "wykonano" Then
                    Dim procedura As Object = 0
                End If
                Response.Redirect("~/Eksport_OPT.aspx")

            Case "R" ' --- rezygnacja -------------------------------------------------------------------
            Case "O" ' --- otwarcie -------------------------------------------------------------------
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Writes one CDN.Dodatki row and one CDN.DodatkiHist row per employee listed in JK_Pe with
    ''' Pe_Typ = 2 for this region, store and month, skipping archived rows and employees whose
    ''' allowance for the month was written by an earlier export. The allowance type must exist in
    ''' CDN.TypWyplata under the name PPo, and the first match is used. Returns "wykonano" only when
    ''' no employee failed or was skipped for want of an employee record.
    ''' </summary>
    Private Function Eksportuj_Do_Optimy_PPo(pom_Region As String, pom_Salon As String, pom_RokMiesiac As String, col_id As String) As String
        Dim row_Select As DataRow
        Dim Tabela_Select_Pe, Tabela_Select_Dodatki, Tabela_Select_Pracownik, Tabela_Select_PPo As DataTable
        Dim rok_m_d As Date
        Dim pom_Str, pom_Str10 As String, dod_id As Integer
        Dim TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom As String
        Dim TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom As String
        ' Starts as "wykonano". Any failure below replaces it with "niepowodzenie", and nothing
        ' sets it back.
        Dim Status_Eksportu As String = "wykonano"
        Dim INSERT_INTO_1 As String = ""
        Dim INSERT_INTO_2 As String = ""


        GenerujDokumenty._writeFileLOG("START Eksportu do OPT => Region=" & pom_Region & " Salon=" & pom_Salon & " Rok i miesiąc=" & pom_RokMiesiac, Me)

        '=== operacje dla każdego pracownika
        TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom = "DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj"
        TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom = "DOH_DodId, DOH_TwpId, DOH_ListaPlacSymbol, DOH_Nazwa, DOH_OkresOd, DOH_OkresDo, DOH_WaznyOd, DOH_WaznyDo, DOH_Wartosc1, DOH_Wartosc2, DOH_PozyczkaNr, DOH_Opis, DOH_OpeZalId, DOH_StaZalId, DOH_TS_Zal, DOH_OpeModId, DOH_StaModId, DOH_TS_Mod"

        ' --- pobieranie procentów PPo dla wszystkich pracowników
        Tabela_Select_Pe = Tabela_Select("*", "JK_Pe", " (Pe_Typ = 2) and Pe_Region = '" & SQL_Tekst(pom_Region) & "' and Pe_Salon = '" & SQL_Tekst(pom_Salon) & "' and format(Pe_Data,'yyyy-MM') = '" & SQL_Tekst(pom_RokMiesiac) & "' and (Pe_Archiwalny = 0 OR Pe_Archiwalny IS NULL)", "", "WWW")
        ' --- pobieranie wlaściwego dodatku - PPo
        Tabela_Select_PPo = Tabela_Select("TWP_TwpId, TWP_Nazwa", "CDN.TypWyplata", "TWP_Nazwa='PPo'", "", "FIRMA")
        ' --- dodatki zapisane przed tym eksportem (te, które zapisze ta pętla, nie liczą się jako istniejące)
        Dim dod_id_przed As Integer = Tabela_Select("ISNULL(MAX(DOD_DodId), 0) AS ostatni", "CDN.Dodatki", "", "", "FIRMA").Rows(0)("ostatni")

        ' ----- sprawdzenie czy jest utworzony 
        If Tabela_Select_PPo.Rows.Count > 0 Then

            ' --- pętla dla każdego pracownika
            For Each row_Select In Tabela_Select_Pe.Rows

                ' --- pobieranie id pracownika z pomocniczej_tabeli
                Tabela_Select_Pracownik = Tabela_Select("PRE_PraId as PRE_PraId, RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1) AS pre_Nazwisko_imie", "CDN.PracEtaty", "PRE_PraId = " & row_Select("Pe_Osoba"), "", "FIRMA")

                ' --- sprawdzenia istniejącą dla tego okresu wszystkie wypłaty
                If Tabela_Select_Pracownik.Rows.Count > 0 Then

                    ' The values follow the column order in TabelaDot…_pom: employee ID, allowance
                    ' name, NULL for DOD_RdzId, and 0 for DOD_Rodzaj.
                    INSERT_INTO_1 = Tabela_Select_Pracownik.Rows(0)("PRE_PraId") & ",'" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "',NULL,0"
                    ' The string "2024-03-01" is converted to a Date, and the next line moves it
                    ' to the month's last day: 2024-03-31, or 2024-02-29 for February 2024.
                    rok_m_d = pom_RokMiesiac & "-01"
                    rok_m_d = rok_m_d.AddMonths(1).AddDays(-1)
                    pom_Str = Format(rok_m_d, "yyyy-MM-dd")

                    ' An allowance counts as existing only if its validity runs exactly from the
                    ' first to the last day of the month.
                    Tabela_Select_Dodatki = Tabela_Select("*", "CDN.Dodatki INNER JOIN CDN.DodatkiHist ON CDN.Dodatki.DOD_DodId = CDN.DodatkiHist.DOH_DodId", "(CDN.Dodatki.DOD_PraId =" & Tabela_Select_Pracownik.Rows(0)("PRE_PraId") & ") AND (CDN.Dodatki.DOD_Nazwa = '" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "') AND (CDN.DodatkiHist.DOH_WaznyOd = CONVERT(DATETIME, '" & SQL_Tekst(pom_RokMiesiac) & "-01 00:00:00', 102)) AND (CDN.DodatkiHist.DOH_WaznyDo = CONVERT(DATETIME, '" & pom_Str & " 00:00:00', 102)) AND (CDN.Dodatki.DOD_DodId <= " & dod_id_przed & ")", "", "FIRMA")
                    If Tabela_Select_Dodatki.Rows.Count > 0 Then
                        GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "pominięto!" & vbNewLine & "dodatek już jest", Me)
                        Continue For
                    End If

                    ' --- CDN.Dodatki : sprawdzenie czy był wykonany insert pierwszego rekordu czyli to w którym: DOD_DodId, DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj
                    dod_id = Tabela_Insert("insert into CDN.Dodatki (" & TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom & ") values (" & INSERT_INTO_1 & ")", "DOD_DodId", "CDN.Dodatki", "FIRMA")
                    ' Tabela_Insert's result is treated as the new row's ID, and 0 is treated as a
                    ' failed insert.
                    If dod_id <> 0 Then

                        ' CStr follows the current culture, so a decimal comma may appear. The
                        ' Replace below turns "12,5" into the SQL literal 12.5.
                        pom_Str10 = CStr(row_Select("Pe_Wartosc"))


                        ' Recomputes the same last-day string as before the duplicate check.
                        rok_m_d = pom_RokMiesiac & "-01"
                        rok_m_d = rok_m_d.AddMonths(1).AddDays(-1)
                        pom_Str = Format(rok_m_d, "yyyy-MM-dd")


                        ' The values follow the column order in TabelaHist…_pom. The period runs
                        ' from 1900-01-01 to 2999-12-31, and validity runs from the first to the
                        ' last day of the month. The amount goes in DOH_Wartosc1 and 0 in
                        ' DOH_Wartosc2, with empty loan number and description. The creating and
                        ' modifying operator and station are 1, both stamped with the current
                        ' time.
                        INSERT_INTO_2 = "" & dod_id.ToString & "," & Tabela_Select_PPo.Rows(0)("TWP_TwpId") & ",NULL,'" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "','1900-01-01 00:00:00','2999-12-31 00:00:00','" & SQL_Tekst(pom_RokMiesiac) & "-01 00:00:00','" & pom_Str & " 00:00:00'," & pom_Str10.Replace(",", ".") & ",0,'','',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'"


                        ' --- CDN.DodatkiHist : sprawdzenie czy był wykonany insert pierwszego rekordu czyli to w którym: DOD_DodId, DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj
                        If Tabela_Insert("insert into CDN.DodatkiHist (" & TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom & ") values (" & INSERT_INTO_2 & ")", " DOH_DohId", " CDN.DodatkiHist", "FIRMA") <> 0 Then
                            ' --- obsługa komunikacji : zapis postępu procesu
                            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "wykonano", Me)

                        Else ' --- jeżeli nie udało się wykonać polecenia INSERT, czyli nie pobrano id nowo utworzonego rekordu
                            Status_Eksportu = "niepowodzenie"
                            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu & " =>" & INSERT_INTO_2, Me)
                        End If

                    Else ' --- jeżeli nie udało się wykonać polecenia INSERT, czyli nie pobrano id nowo utworzonego rekordu
                        Status_Eksportu = "niepowodzenie"
                        GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu & " =>" & INSERT_INTO_1, Me)
                    End If
                Else
                    ' A missing employee counts as a failure, even though the log line says
                    ' skipped.
                    Status_Eksportu = "niepowodzenie"
                    GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "pominięto!" & vbNewLine & "brak pracownika", Me)
                End If

            Next
        Else
            ' When the PPo type is missing, the result becomes a line break followed by "brak
            ' dodatku : PPo", which callers never match as "wykonano".
            Status_Eksportu = Replace(Status_Eksportu, "wykonano", "") & vbNewLine & "brak dodatku : PPo"
            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu, Me)
        End If

        ' If JK_Pe has no matching rows but the type exists, the loop does nothing and the result
        ' is still "wykonano".
        Eksportuj_Do_Optimy_PPo = Status_Eksportu

        GenerujDokumenty._writeFileLOG("KONIEC Eksportu do OPT => Region=" & pom_Region & " Salon=" & pom_Salon & " Rok i miesiąc=" & pom_RokMiesiac, Me)
    End Function


    Private Function Eksportuj_Do_Optimy_PPr(pom_Region As String, pom_RokMiesiac As String, col_id1 As String) As String
        Dim row_Select As DataRow
        Dim Tabela_Select_Pr, Tabela_Select_Dodatki, Tabela_Select_Pracownik, Tabela_Select_PPo As DataTable
        Dim rok_m_d As Date
        Dim pom_Str, pom_Str10 As String, dod_id As Integer
        Dim TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom As String
        Dim TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom As String
        Dim pom_kw_miesiac As String = "03"
        Dim Status_Eksportu As String = "wykonano"
        Dim INSERT_INTO_1 As String = ""
        Dim INSERT_INTO_2 As String = ""

        GenerujDokumenty._writeFileLOG("START Eksportu do OPT => Region=" & pom_Region & " Rok i kwartał=" & pom_RokMiesiac, Me)

        ' The quarter is taken from "2024 - 2" at position 8 and mapped to its last month: 1→03,
        ' 2→06, 3→09, and anything else→12. CInt throws if that text is not a number.
        Select Case CInt(Mid(pom_RokMiesiac, 8, 2))
            Case 1
                pom_kw_miesiac = "03"
            Case 2
                pom_kw_miesiac = "06"
            Case 3
                pom_kw_miesiac = "09"
            Case Else
                pom_kw_miesiac = "12"
        End Select

        '=== operacje dla każdego pracownika
        TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom = "DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj"
        TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom = "DOH_DodId, DOH_TwpId, DOH_ListaPlacSymbol, DOH_Nazwa, DOH_OkresOd, DOH_OkresDo, DOH_WaznyOd, DOH_WaznyDo, DOH_Wartosc1, DOH_Wartosc2, DOH_PozyczkaNr, DOH_Opis, DOH_OpeZalId, DOH_StaZalId, DOH_TS_Zal, DOH_OpeModId, DOH_StaModId, DOH_TS_Mod"

        ' --- pobieranie procentów PPr dla wszystkich pracowników
        Tabela_Select_Pr = Tabela_Select("*", "JK_Pr", " Pr_Region = '" & SQL_Tekst(pom_Region) & "' and Pr_Rok = " & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & " and Pr_Kwartal = " & SQL_Liczba(Mid(pom_RokMiesiac, 8, 2)), "", "WWW")
        ' --- pobieranie wlaściwego dodatku - PPr
        Tabela_Select_PPo = Tabela_Select("TWP_TwpId, TWP_Nazwa", "CDN.TypWyplata", "TWP_Nazwa='PPr'", "", "FIRMA")
        ' The same snapshot as in the PPo export: only allowances that existed before this call
        ' can cause a skip.
        Dim dod_id_przed As Integer = Tabela_Select("ISNULL(MAX(DOD_DodId), 0) AS ostatni", "CDN.Dodatki", "", "", "FIRMA").Rows(0)("ostatni")

        ' ----- sprawdzenie czy jest utworzony 
        If Tabela_Select_PPo.Rows.Count > 0 Then

            ' --- pętla dla każdego pracownika
            For Each row_Select In Tabela_Select_Pr.Rows

                ' --- pobieranie id pracownika z pomocniczej_tabeli
                Tabela_Select_Pracownik = Tabela_Select("PRE_PraId as PRE_PraId, RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1) AS pre_Nazwisko_imie", "CDN.PracEtaty", "PRE_PraId = " & row_Select("Pr_Osoba"), "", "FIRMA")

                ' --- sprawdzenia istniejącą dla tego okresu wszystkie wypłaty
                If Tabela_Select_Pracownik.Rows.Count > 0 Then

                    INSERT_INTO_1 = Tabela_Select_Pracownik.Rows(0)("PRE_PraId") & ",'" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "',NULL,0"

                    ' For quarter 2 of 2024 this gives 2024-06-01, and the next line gives
                    ' 2024-06-30. The allowance is therefore valid only in the quarter's last
                    ' month.
                    rok_m_d = Mid(pom_RokMiesiac, 1, 4) & "-" & pom_kw_miesiac & "-01"
                    rok_m_d = rok_m_d.AddMonths(1).AddDays(-1)
                    pom_Str = Format(rok_m_d, "yyyy-MM-dd")

                    ' The year here is cut to digits by SQL_Liczba, and the month comes from
                    ' pom_kw_miesiac.
                    Tabela_Select_Dodatki = Tabela_Select("*", "CDN.Dodatki INNER JOIN CDN.DodatkiHist ON CDN.Dodatki.DOD_DodId = CDN.DodatkiHist.DOH_DodId", "(CDN.Dodatki.DOD_PraId =" & Tabela_Select_Pracownik.Rows(0)("PRE_PraId") & ") AND (CDN.Dodatki.DOD_Nazwa = '" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "') AND (CDN.DodatkiHist.DOH_WaznyOd = CONVERT(DATETIME, '" & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & "-" & pom_kw_miesiac & "-01 00:00:00', 102)) AND (CDN.DodatkiHist.DOH_WaznyDo = CONVERT(DATETIME, '" & pom_Str & " 00:00:00', 102)) AND (CDN.Dodatki.DOD_DodId <= " & dod_id_przed & ")", "", "FIRMA")
                    If Tabela_Select_Dodatki.Rows.Count > 0 Then
                        GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "pominięto!" & vbNewLine & "dodatek już jest", Me)
                        Continue For
                    End If

                    ' --- CDN.Dodatki : sprawdzenie czy był wykonany insert pierwszego rekordu czyli to w którym: DOD_DodId, DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj
                    dod_id = Tabela_Insert("insert into CDN.Dodatki (" & TabelaDot_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom & ") values (" & INSERT_INTO_1 & ")", "DOD_DodId", "CDN.Dodatki", "FIRMA")
                    If dod_id <> 0 Then

                        ' Pr_Kwota is the amount written to DOH_Wartosc1, with its decimal comma
                        ' turned into a dot below.
                        pom_Str10 = CStr(row_Select("Pr_Kwota"))


                        rok_m_d = Mid(pom_RokMiesiac, 1, 4) & "-" & pom_kw_miesiac & "-01"
                        rok_m_d = rok_m_d.AddMonths(1).AddDays(-1)
                        pom_Str = Format(rok_m_d, "yyyy-MM-dd")


                        ' The same column order as in the PPo export, with validity running over
                        ' the quarter's last month.
                        INSERT_INTO_2 = "" & dod_id.ToString & "," & Tabela_Select_PPo.Rows(0)("TWP_TwpId") & ",NULL,'" & Tabela_Select_PPo.Rows(0)("TWP_Nazwa") & "','1900-01-01 00:00:00','2999-12-31 00:00:00','" & SQL_Liczba(Mid(pom_RokMiesiac, 1, 4)) & "-" & pom_kw_miesiac & "-01 00:00:00','" & pom_Str & " 00:00:00'," & pom_Str10.Replace(",", ".") & ",0,'','',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'"


                        ' --- CDN.DodatkiHist : sprawdzenie czy był wykonany insert pierwszego rekordu czyli to w którym: DOD_DodId, DOD_PraId, DOD_Nazwa, DOD_RdzId, DOD_Rodzaj
                        If Tabela_Insert("insert into CDN.DodatkiHist (" & TabelaHist_insert_TabelaZrodlowa_Kolumny_UNIKALNE_pom & ") values (" & INSERT_INTO_2 & ")", " DOH_DohId", " CDN.DodatkiHist", "FIRMA") <> 0 Then
                            ' --- obsługa komunikacji : zapis postępu procesu
                            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "wykonano", Me)

                        Else ' --- jeżeli nie udało się wykonać polecenia INSERT, czyli nie pobrano id nowo utworzonego rekordu
                            Status_Eksportu = "niepowodzenie"
                            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu & " =>" & INSERT_INTO_2, Me)
                        End If

                    Else ' --- jeżeli nie udało się wykonać polecenia INSERT, czyli nie pobrano id nowo utworzonego rekordu
                        Status_Eksportu = "niepowodzenie"
                        GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu & " =>" & INSERT_INTO_1, Me)
                    End If
                Else
                    Status_Eksportu = "niepowodzenie"
                    GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & "pominięto!" & vbNewLine & "brak pracownika", Me)
                End If

            Next
        Else
            ' A missing PPr type gives a non-"wykonano" result, so Pr_Wys is never set for that
            ' period.
            Status_Eksportu = Replace(Status_Eksportu, "wykonano", "") & vbNewLine & "brak dodatku : PPr"
            GenerujDokumenty._writeFileLOG("      Status Eksportu do OPT => " & Status_Eksportu, Me)
        End If
        ' As in the PPo export, a quarter with no JK_Pr rows still returns "wykonano".
        Eksportuj_Do_Optimy_PPr = Status_Eksportu

        GenerujDokumenty._writeFileLOG("KONIEC Eksportu do OPT => Region=" & pom_Region & " Rok i kwartał=" & pom_RokMiesiac, Me)
    End Function

    Private Sub GridView_Blokowanie_PPo_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView_Blokowanie_PPo.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                With e.Row
                    ' Clears cell 5 unless cell 3 is checked and cell 4 is clear.
                    If ((DirectCast(.Cells(4).Controls(0), CheckBox)).Checked = True) Or ((DirectCast(.Cells(3).Controls(0), CheckBox)).Checked = False) Then
                        .Cells(5).Controls.Clear()
                    End If
                    ' Clears cell 6 unless both cell 3 and cell 4 are checked. A row therefore
                    ' shows at most one of the two controls, and neither when cell 3 is clear.
                    If ((DirectCast(.Cells(4).Controls(0), CheckBox)).Checked = False) Or ((DirectCast(.Cells(3).Controls(0), CheckBox)).Checked = False) Then
                        .Cells(6).Controls.Clear()
                    End If
                End With
            Catch ex As Exception
                ' A row whose cells 3 or 4 do not start with a CheckBox throws here. Such a row
                ' keeps whichever of its controls had not yet been cleared.
                Dim procedura As Object = 0
            End Try
        End If
    End Sub

    Private Sub GridView_Blokowanie_PPr_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView_Blokowanie_PPr.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                With e.Row
                    ' Clears cell 4 unless cell 2 is checked and cell 3 is clear.
                    If ((DirectCast(.Cells(3).Controls(0), CheckBox)).Checked = True) Or ((DirectCast(.Cells(2).Controls(0), CheckBox)).Checked = False) Then
                        .Cells(4).Controls.Clear()
                    End If
                    ' Clears cell 5 unless both cell 2 and cell 3 are checked, the same rule as
                    ' the PPo grid shifted one column left.
                    If ((DirectCast(.Cells(3).Controls(0), CheckBox)).Checked = False) Or ((DirectCast(.Cells(2).Controls(0), CheckBox)).Checked = False) Then
                        .Cells(5).Controls.Clear()
                    End If
                End With
            Catch ex As Exception
                ' A cast failure is swallowed here too, leaving any control not yet cleared in
                ' place.
                Dim procedura As Object = 0
            End Try
        End If
    End Sub

End Class
