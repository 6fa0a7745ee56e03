Imports System.Globalization
Imports System.Web.UI.WebControls

''' <summary>
''' Knf keeps almost all of its UI state in Session. Each handler writes the choice it received into
''' a Session key, sets Knf_Load to True and redirects back to Knf.aspx. The next Page_Load then
''' rebuilds every panel and grid from those keys and clears Knf_Load. A postback that does not go
''' through such a redirect leaves Knf_Load False, so the controls keep what view state held. A new
''' section needs its own Session key, its own branch in Page_Load and a handler that sets the flag
''' and redirects in the same way.
''' </summary>
Public Class Knf
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs on every request. After the login check, it does its work only when Knf_Load is True,
    ''' which the handlers below set just before redirecting here. Each of the five sections
    ''' (Salony, Potracenia, Premie, Userow, Blokowanie_Okresow) is then shown or hidden from its
    ''' Knf_CheckBox_Pokaz_* key and, when shown, reloaded from the database.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' In VB's loose comparison a missing Session value compares equal to 0, so both the zero
        ' case and the missing case send the visitor to Logowanie.aspx. Response.Redirect ends the
        ' request, so nothing below runs for a visitor without a user ID.
        If Session("Użytkownik_ID") = 0 Or IsNothing(Session("Użytkownik_ID")) Then Response.Redirect("Logowanie.aspx")


        ' Master.FindControl looks the control up by ID on the master page; hiding Button_KNF
        ' there removes it from the shared layout while this page is rendered.
        Master.FindControl("Button_KNF").Visible = False

        ' Knf_Load is a one-shot rebuild flag that is reset to False at the end of this block.
        ' Because of that, a later ordinary postback does not reload the grids and overwrite what
        ' the user is typing in the forms.
        If Session("Knf_Load") = True Then
            ' Each section's Session key, once True, keeps that section open across every rebuild
            ' until its check box is unticked again.
            If Session("Knf_CheckBox_Pokaz_Salony") = True Then
                CheckBox_Pokaz_Salony.Checked = True
                Me.Panel_Pokaz_Salony1.Visible = True

                ' wypelnij_salony clears the tree before filling it, so calling it on every
                ' rebuild does not duplicate nodes.
                wypelnij_salony()

            Else
                CheckBox_Pokaz_Salony.Checked = False
                Me.Panel_Pokaz_Salony1.Visible = False
            End If

            If Session("Knf_CheckBox_Pokaz_Potracenia") = True Then
                CheckBox_Pokaz_Potracenia.Checked = True
                Me.Panel_Pokaz_PPo1.Visible = True

                ' Button_Dodaj_PPo switches the section between the grid (Panel_PPo_1) and the
                ' add/edit form (Panel_PPo_Dodaj); exactly one of the two is visible. A missing
                ' key converts to False, which shows the grid.
                If Session("Button_Dodaj_PPo") Then
                    Me.Panel_PPo_1.Visible = False
                    Me.Panel_PPo_Dodaj.Visible = True
                    ' An add with no previous edit has no edit ID yet. Storing 0 gives the lookup
                    ' below a number to splice into its filter.
                    If IsNothing(Session("Button_Dodaj_PPo_Edycja_ID")) Then Session("Button_Dodaj_PPo_Edycja_ID") = 0

                    ' The row is looked up by the ID kept in Session. If a row comes back, its
                    ' values fill the form; otherwise the form is blanked and the amount is set to
                    ' 0, which Liczba_SQL can parse when the form is saved.
                    Dim tabela As DataTable = Tabela_Select("*", "JK_PPo", "PPo_ID = " & Session("Button_Dodaj_PPo_Edycja_ID"), "", "WWW")
                    If tabela.Rows.Count > 0 Then
                        TextBox5.Text = tabela.Rows(0).Item("PPo_Powod")
                        DropDownList_PPo_kiedy.Text = tabela.Rows(0).Item("PPo_Kiedy")
                        TextBox7.Text = tabela.Rows(0).Item("PPo_Wartosc")
                        TextBox9.Text = tabela.Rows(0).Item("PPo_Opis")
                    Else
                        TextBox5.Text = ""
                        DropDownList_PPo_kiedy.Text = ""
                        TextBox7.Text = 0
                        TextBox9.Text = ""
                    End If
                    ' In edit mode TextBox5 is locked because the UPDATE in
                    ' Button_Zapisz_PPo_Click never writes PPo_Powod, the column checked for
                    ' duplicates on insert. Focus goes to the first field that can still change.
                    If Session("Button_Dodaj_PPo_Edycja") = True Then
                        TextBox5.Enabled = False
                        DropDownList_PPo_kiedy.Focus()
                    Else
                        TextBox5.Enabled = True
                        TextBox5.Focus()
                    End If

                Else
                    Me.Panel_PPo_1.Visible = True
                    Me.Panel_PPo_Dodaj.Visible = False
                End If

                ' Wczytaj_PPo runs in both modes, so the grid is bound even while the form panel
                ' hides it.
                Wczytaj_PPo()
            Else
                CheckBox_Pokaz_Potracenia.Checked = False
                Me.Panel_Pokaz_PPo1.Visible = False
            End If

            If Session("Knf_CheckBox_Pokaz_Premie") = True Then

                CheckBox_Pokaz_Premie.Checked = True
                Me.Panel_Pokaz_PPr1.Visible = True

                If Session("Button_Dodaj_PPr") = True Then
                    Me.Panel_PPr_1.Visible = False
                    Me.Panel_PPr_Dodaj.Visible = True
                    If IsNothing(Session("Button_Dodaj_PPr_Edycja_ID")) Then Session("Button_Dodaj_PPr_Edycja_ID") = 0

                    ' Same lookup as for PPo, keyed by Button_Dodaj_PPr_Edycja_ID, with the extra
                    ' PPr_Salonow field.
                    Dim tabela As DataTable = Tabela_Select("*", "JK_PPr", "PPr_ID = " & Session("Button_Dodaj_PPr_Edycja_ID"), "", "WWW")
                    If tabela.Rows.Count > 0 Then
                        TextBox10.Text = tabela.Rows(0).Item("PPr_Powod")
                        DropDownList_PPr_kiedy.Text = tabela.Rows(0).Item("PPr_Kiedy")
                        TextBox13.Text = tabela.Rows(0).Item("PPr_Wartosc")
                        ' The stored PPr_Salonow, -1 included, is selected by value, so
                        ' DropDownList_PPr_kiedy0 needs an item with a matching value. -1 is the
                        ' value the grid shows as 'bez ograniczeń'.
                        If tabela.Rows(0).Item("PPr_Salonow") = -1 Then
                            DropDownList_PPr_kiedy0.SelectedValue = -1
                        Else
                            DropDownList_PPr_kiedy0.SelectedValue = tabela.Rows(0).Item("PPr_Salonow")
                        End If
                        TextBox11.Text = tabela.Rows(0).Item("PPr_Opis")
                    Else
                        TextBox10.Text = ""
                        DropDownList_PPr_kiedy.Text = ""
                        TextBox13.Text = 0
                        DropDownList_PPr_kiedy0.SelectedValue = -1
                        TextBox11.Text = ""
                    End If
                    ' Same locking rule as the PPo form: the UPDATE in Button_Zapisz_PPr_Click
                    ' leaves PPr_Powod untouched.
                    If Session("Button_Dodaj_PPr_Edycja") = True Then
                        TextBox10.Enabled = False
                        DropDownList_PPr_kiedy.Focus()
                    Else
                        TextBox10.Enabled = True
                        TextBox10.Focus()
                    End If
                Else
                    Me.Panel_PPr_1.Visible = True
                    Me.Panel_PPr_Dodaj.Visible = False
                End If


                Wczytaj_PPr()
            Else
                CheckBox_Pokaz_Premie.Checked = False
                Me.Panel_Pokaz_PPr1.Visible = False
            End If

            If Session("Knf_CheckBox_Pokaz_Userow") = True Then

                CheckBox_Pokaz_Userow.Checked = True
                Me.Panel_Pokaz_Userzy1.Visible = True

                ' On the first visit the radio index defaults to 2. Wczytaj_Operatorow turns the
                ' index into the filter ParamT_1 = 4 - index, so index 2 shows rows with ParamT_1
                ' = 2 and index 0 shows rows with ParamT_1 = 4.
                If IsNothing(Session("Knf_Typ_Usera")) Then Session("Knf_Typ_Usera") = 2
                RadioButtonList1.SelectedIndex = Session("Knf_Typ_Usera")

                Wczytaj_Operatorow()

            Else
                CheckBox_Pokaz_Userow.Checked = False
                Me.Panel_Pokaz_Userzy1.Visible = False
            End If

            If Session("Knf_CheckBox_Pokaz_Blokowanie_Okresow") = True Then

                CheckBox_Pokaz_Blokowanie_Okresow.Checked = True
                Me.Panel_Pokaz_Blokowanie_Okresow.Visible = True

                ' Both lock grids default to index 2. Wczytaj_Blokowanie_PPo and
                ' Wczytaj_Blokowanie_PPr turn that index into a filter for rows whose Blokada is 0
                ' or null.
                If IsNothing(Session("Knf_RadioButtonList_PPo")) Then Session("Knf_RadioButtonList_PPo") = 2
                RadioButtonList_PPo.SelectedIndex = Session("Knf_RadioButtonList_PPo")
                Wczytaj_Blokowanie_PPo()

                If IsNothing(Session("Knf_RadioButtonList_PPr")) Then Session("Knf_RadioButtonList_PPr") = 2
                RadioButtonList_PPr.SelectedIndex = Session("Knf_RadioButtonList_PPr")
                Wczytaj_Blokowanie_PPr()

            Else
                CheckBox_Pokaz_Blokowanie_Okresow.Checked = False
                Me.Panel_Pokaz_Blokowanie_Okresow.Visible = False
            End If

            ' After this reset, only a redirect issued by one of the handlers triggers the next
            ' rebuild.
            Session("Knf_Load") = False
        End If
        ' The add/edit forms already set their own focus above; when neither form is visible,
        ' focus goes to the first section check box.
        If Not Me.Panel_PPo_Dodaj.Visible And Not Me.Panel_PPr_Dodaj.Visible Then CheckBox_Pokaz_Salony.Focus()

    End Sub
    ''' <summary>
    ''' Binds GridView_Blokowanie_PPo to the View_Blokady rows of Pe_Typ 1. The rows are grouped so
    ''' that each combination of rok_miesiac, Region, Salon and the lock fields appears once. The
    ''' grid uses its own declared columns, and its last three columns are hidden after binding.
    ''' </summary>
    Private Sub Wczytaj_Blokowanie_PPo()
        Dim pom_columns As String = "rok_miesiac, Region, Salon,   Pe_Typ, Blokada, Eksport, Pbo_ID, Pe_Region, Pe_Salon"
        Dim pom_from As String = "View_Blokady "


        ' The text passed as the filter carries the GROUP BY and HAVING clauses. The Select Case
        ' below puts the row condition in front of that text, so the condition comes before GROUP
        ' BY as SQL requires. Pe_Typ 1 is the Pbo_Typ that the lock buttons for this grid insert.
        Dim pom_where As String = "GROUP BY rok_miesiac, Region, Salon,   Pe_Typ, Pbo_ID, Pe_Region, Pe_Salon, Blokada, Eksport HAVING Pe_Typ = 1"

        ' Index 0 keeps every row (1 = 1), index 1 keeps rows with Blokada = 1, and index 2 keeps
        ' rows whose Blokada is 0 or null. For example, index 1 yields " (Blokada = 1)   GROUP BY
        ' ... HAVING Pe_Typ = 1".
        Select Case Session("Knf_RadioButtonList_PPo")
            Case 0
                pom_where = " (1 = 1)   " & pom_where
            Case 1
                pom_where = " (Blokada = 1)   " & pom_where
            Case 2
                pom_where = " ((Blokada = 0) or (Blokada is null))   " & pom_where
        End Select


        ' Ordering by period first keeps all Region and Salon rows of one rok_miesiac together.
        Dim pom_order As String = "rok_miesiac, Region, Salon"
        Dim pom_datatable As DataTable = Tabela_Select(pom_columns,
                                                       pom_from,
                                                       pom_where,
                                                       pom_order,
                                                       "WWW")


        Me.GridView_Blokowanie_PPo.DataSource = pom_datatable
        Me.GridView_Blokowanie_PPo.DataBind()

        ' These indexes count the columns declared for the grid. Hiding runs after DataBind, so
        ' the hidden cells are already filled with data and stay readable on the server.
        Me.GridView_Blokowanie_PPo.Columns(Me.GridView_Blokowanie_PPo.Columns.Count - 3).Visible = False
        Me.GridView_Blokowanie_PPo.Columns(Me.GridView_Blokowanie_PPo.Columns.Count - 2).Visible = False
        Me.GridView_Blokowanie_PPo.Columns(Me.GridView_Blokowanie_PPo.Columns.Count - 1).Visible = False

    End Sub
    ''' <summary>
    ''' Same query as Wczytaj_Blokowanie_PPo, but for Pe_Typ 2 and driven by
    ''' Knf_RadioButtonList_PPr; it fills GridView_Blokowanie_PPr with the same index mapping.
    ''' </summary>
    Private Sub Wczytaj_Blokowanie_PPr()
        Dim pom_columns As String = "rok_miesiac, Region, Salon,   Pe_Typ, Blokada, Eksport, Pbo_ID, Pe_Region, Pe_Salon"
        Dim pom_from As String = "View_Blokady "


        Dim pom_where As String = " GROUP BY rok_miesiac, Region, Salon,   Pe_Typ, Pbo_ID, Pe_Region, Pe_Salon, Blokada, Eksport HAVING Pe_Typ = 2"

        Select Case Session("Knf_RadioButtonList_PPr")
            Case 0
                pom_where = " (1 = 1)   " & pom_where
            Case 1
                pom_where = " (Blokada = 1)   " & pom_where
            Case 2
                pom_where = " ((Blokada = 0) or (Blokada is null))   " & pom_where
        End Select

        Dim pom_order As String = "rok_miesiac, Region, Salon"
        Dim pom_datatable As DataTable = Tabela_Select(pom_columns,
                                                       pom_from,
                                                       pom_where,
                                                       pom_order,
                                                       "WWW")


        Me.GridView_Blokowanie_PPr.DataSource = pom_datatable
        Me.GridView_Blokowanie_PPr.DataBind()

        Me.GridView_Blokowanie_PPr.Columns(Me.GridView_Blokowanie_PPr.Columns.Count - 3).Visible = False
        Me.GridView_Blokowanie_PPr.Columns(Me.GridView_Blokowanie_PPr.Columns.Count - 2).Visible = False
        Me.GridView_Blokowanie_PPr.Columns(Me.GridView_Blokowanie_PPr.Columns.Count - 1).Visible = False

    End Sub
    ''' <summary>
    ''' Rebuilds GridView_PPr from scratch. The column set is cleared and the JK_PPr rows are read
    ''' with display aliases. For a user with Button_Kierownik the grid then gets an E button, one
    ''' field per returned data column and a U button, with the ID column hidden. Without
    ''' Button_Kierownik no columns are added, and AutoGenerateColumns is False.
    ''' </summary>
    Private Sub Wczytaj_PPr()
        Me.GridView_PPr.Columns.Clear()

        ' The aliases become the grid headers and sort expressions. The Arch column is included
        ' only when Knf_PPr_Archiwalny is set; in that case the filter below also stops excluding
        ' archived rows. A PPr_Salonow of -1 is shown as text, and any other value, e.g. 3, is
        ' shown as '3'.
        Dim pom_columns As String = IIf(Session("Knf_PPr_Archiwalny"), "PPr_Archiwalny as [Arch], ", "") & " PPr_Powod as [Powód premiowy], PPr_Kiedy as [Częstotliwość], PPr_Wartosc as [Wartość (pkt)], CASE WHEN PPr_Salonow = - 1 THEN 'bez ograniczeń' ELSE CAST(PPr_Salonow AS nvarchar(5)) END AS [Ile salonów],  PPr_Opis as [Opis (interpretacja)], PPr_ID as [ID]"

        Dim pom_from As String = "JK_PPr"
        Dim pom_where As String = ""

        ' The sort column is the alias stored by GridView_PPr_Sorting. It is wrapped in brackets
        ' because aliases such as [Wartość (pkt)] contain spaces and parentheses. Although the
        ' variable is named pom_where, this string is passed as the order argument.
        If Not IsNothing(Session("Knf_PPr_SORT")) Then pom_where = "[" & Session("Knf_PPr_SORT") & "]"

        Dim pom_where_direction As String = ""
        If Not pom_where = "" Then
            ' A direction is appended only when a column has been chosen, giving for example
            ' '[Częstotliwość] DESC'. With no stored sort, the order text is empty after Trim.
            If Not IsNothing(Session("Knf_PPr_SORT_Kierunek")) Then pom_where_direction = Session("Knf_PPr_SORT_Kierunek")
        End If


        ' IIf evaluates both branches and returns the filter: an empty filter when archived rows
        ' are wanted, otherwise PPr_Archiwalny=0. Under the default filter, rows marked by the U
        ' command disappear from the grid.
        Dim pom_datatable As DataTable = Tabela_Select(pom_columns,
                                                       pom_from,
                                                       IIf(Session("Knf_PPr_Archiwalny"), "", "PPr_Archiwalny=0"),
                                                       (pom_where & " " & pom_where_direction).Trim,
                                                       "WWW")


        ' Columns are added in a fixed order: E button, data fields, U button. That way
        ' Columns.Count - 2 afterwards is the last data field, which is the ID alias selected last
        ' in pom_columns.
        If Session("Button_Kierownik") Then
            Dim col As New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "E"
            col.CommandName = "E"
            Me.GridView_PPr.Columns.Add(col)
            Me.GridView_PPr.Columns(Me.GridView_PPr.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView_PPr.Columns(Me.GridView_PPr.Columns.Count - 1).ItemStyle.Width = 20

            ' A Boolean column (the Arch flag, when present) gets a CheckBoxField; every other
            ' column gets a BoundField. HeaderText is the column name, which is what the
            ' RowCommand handler compares with "ID". SortExpression is also the column name, and
            ' the Sorting handler stores it as the order column.
            For Each kolumna As DataColumn In pom_datatable.Columns
                If kolumna.DataType.Name = "Boolean" Then

                    Dim coll As New CheckBoxField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView_PPr.Columns.Add(coll)

                Else

                    Dim coll As New BoundField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView_PPr.Columns.Add(coll)
                End If
            Next


            ' A fresh ButtonField is created for U, so the E field already added keeps its own
            ' text and command name.
            col = New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "U"
            col.CommandName = "U"
            Me.GridView_PPr.Columns.Add(col)
            Me.GridView_PPr.Columns(Me.GridView_PPr.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView_PPr.Columns(Me.GridView_PPr.Columns.Count - 1).ItemStyle.Width = 20
        End If

        ' With AutoGenerateColumns off, only the fields added above appear; otherwise every data
        ' column would show up a second time.
        Me.GridView_PPr.AutoGenerateColumns = False
        Me.GridView_PPr.DataSource = pom_datatable
        Me.GridView_PPr.DataBind()

        ' The ID column is hidden after DataBind, so its cells are already filled.
        ' GridView_PPr_RowCommand reads the row's ID from that hidden cell.
        If Session("Button_Kierownik") Then Me.GridView_PPr.Columns(Me.GridView_PPr.Columns.Count - 2).Visible = False


    End Sub
    ''' <summary>
    ''' Same construction as Wczytaj_PPr, but for JK_PPo, with its own keys (Knf_PPo_Archiwalny,
    ''' Knf_PPo_SORT, Knf_PPo_SORT_Kierunek) and no salon-count column. If the layout changes, keep
    ''' the two methods in step: each hides Count - 2 on the assumption that the ID alias is the
    ''' last data column.
    ''' </summary>
    Private Sub Wczytaj_PPo()
        Me.GridView_PPo.Columns.Clear()

        ' The amount header reads (PLN) here, where the PPr grid uses (pkt). The ID alias stays
        ' last so that the Count - 2 hiding below hits it.
        Dim pom_columns As String = IIf(Session("Knf_PPo_Archiwalny"), "PPo_Archiwalny as [Arch], ", "") & " PPo_Powod as [Powód premiowy], PPo_Kiedy as [Częstotliwość], PPo_Wartosc as [Wartość (PLN)], PPo_Opis as [Opis (interpretacja)], PPo_ID as [ID]"
        Dim pom_from As String = "JK_PPo"
        Dim pom_where As String = ""

        If Not IsNothing(Session("Knf_PPo_SORT")) Then pom_where = "[" & Session("Knf_PPo_SORT") & "]"

        Dim pom_where_direction As String = ""
        If Not pom_where = "" Then
            If Not IsNothing(Session("Knf_PPo_SORT_Kierunek")) Then pom_where_direction = Session("Knf_PPo_SORT_Kierunek")
        End If


        ' Archived rows are hidden unless Knf_PPo_Archiwalny is set, mirroring the added Arch
        ' column.
        Dim pom_datatable As DataTable = Tabela_Select(pom_columns,
                                                       pom_from,
                                                       IIf(Session("Knf_PPo_Archiwalny"), "", "PPo_Archiwalny=0"),
                                                       (pom_where & " " & pom_where_direction).Trim,
                                                       "WWW")


        If Session("Button_Kierownik") Then
            Dim col As New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "E"
            col.CommandName = "E"
            Me.GridView_PPo.Columns.Add(col)
            Me.GridView_PPo.Columns(Me.GridView_PPo.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView_PPo.Columns(Me.GridView_PPo.Columns.Count - 1).ItemStyle.Width = 20

            For Each kolumna As DataColumn In pom_datatable.Columns
                If kolumna.DataType.Name = "Boolean" Then

                    Dim coll As New CheckBoxField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView_PPo.Columns.Add(coll)

                Else

                    Dim coll As New BoundField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView_PPo.Columns.Add(coll)
                End If
            Next


            col = New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "U"
            col.CommandName = "U"
            Me.GridView_PPo.Columns.Add(col)
            Me.GridView_PPo.Columns(Me.GridView_PPo.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView_PPo.Columns(Me.GridView_PPo.Columns.Count - 1).ItemStyle.Width = 20
        End If

        Me.GridView_PPo.AutoGenerateColumns = False
        Me.GridView_PPo.DataSource = pom_datatable
        Me.GridView_PPo.DataBind()

        If Session("Button_Kierownik") Then Me.GridView_PPo.Columns(Me.GridView_PPo.Columns.Count - 2).Visible = False


    End Sub
    ''' <summary>
    ''' Fills GridView1 with the JK_Operatorzy rows of one user type, chosen by RadioButtonList1,
    ''' using the same button/field/button layout as the PPo and PPr grids. The type label is
    ''' computed in SQL from ParamT_1: 4, 3 and 2 map to fixed labels, and any other value maps to
    ''' 'Oceniany'.
    ''' </summary>
    Private Sub Wczytaj_Operatorow()
        Me.GridView1.Columns.Clear()

        Dim pom_typ_usera As String = " (case when ParamT_1 = 4 then 'Administrator'  when ParamT_1 = 3 then 'Kontrolny' when ParamT_1 = 2 then 'Oceniający' else 'Oceniany' end ) as Typ, "


        ' Param_1 is shown as [Arch] only when OSO_Archiwalny is set; the same flag drives the
        ' filter below and CheckBox1.
        Dim pom_columns As String = IIf(Session("OSO_Archiwalny"), "Param_1 as [Arch],", "") & pom_typ_usera & " Operator as [Użytkownik], ParamT_4 as  [Imię i nazwisko],  ID as [ID]"
        Dim pom_from As String = "JK_Operatorzy"

        ' Keeps CheckBox1 in step with the Session flag, because after a redirect the page is
        ' rebuilt from Session rather than from the posted state.
        CheckBox1.Checked = Session("OSO_Archiwalny")

        Dim pom_where As String = ""


        If Not IsNothing(Session("Knf_SORT")) Then pom_where = "[" & Session("Knf_SORT") & "]"

        Dim pom_where_direction As String = ""
        If Not pom_where = "" Then
            If Not IsNothing(Session("Knf_SORT_Kierunek")) Then pom_where_direction = Session("Knf_SORT_Kierunek")
        End If


        ' The filter is the optional 'Param_1 = 0 and ' followed by ParamT_1 = 4 - Knf_Typ_Usera.
        ' With index 1 and archived rows hidden, it reads 'Param_1 = 0 and  ParamT_1 = 3'.
        Dim pom_datatable As DataTable = Tabela_Select(pom_columns,
                                                       pom_from,
                                                       IIf(Session("OSO_Archiwalny"), "", "Param_1 = 0 and ") & " ParamT_1 = " & (4 - Session("Knf_Typ_Usera")),
                                                       (pom_where & " " & pom_where_direction).Trim,
                                                       "WWW")


        If Session("Button_Kierownik") Then
            Dim col As New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "E"
            col.CommandName = "E"
            Me.GridView1.Columns.Add(col)
            Me.GridView1.Columns(Me.GridView1.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView1.Columns(Me.GridView1.Columns.Count - 1).ItemStyle.Width = 20

            For Each kolumna As DataColumn In pom_datatable.Columns
                If kolumna.DataType.Name = "Boolean" Then

                    Dim coll As New CheckBoxField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView1.Columns.Add(coll)

                Else

                    Dim coll As New BoundField
                    coll.HeaderText = kolumna.ColumnName
                    coll.DataField = kolumna.ColumnName
                    coll.SortExpression = kolumna.ColumnName

                    Me.GridView1.Columns.Add(coll)
                End If
            Next


            col = New ButtonField
            col.ButtonType = ButtonType.Button

            col.ItemStyle.Width = 20
            col.Text = "U"
            col.CommandName = "U"
            Me.GridView1.Columns.Add(col)
            Me.GridView1.Columns(Me.GridView1.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Me.GridView1.Columns(Me.GridView1.Columns.Count - 1).ItemStyle.Width = 20
        End If

        Me.GridView1.AutoGenerateColumns = False
        Me.GridView1.DataSource = pom_datatable
        Me.GridView1.DataBind()

        ' The ID column is hidden after binding, so GridView1_RowCommand can still read the ID
        ' from its cell.
        If Session("Button_Kierownik") Then Me.GridView1.Columns(Me.GridView1.Columns.Count - 2).Visible = False


    End Sub
    ''' <summary>
    ''' Adds one TreeNode per row of dtParent and recurses depth-first. For each node it queries
    ''' cdn.Centra for rows whose CNT_ParentId equals the node's CNT_CntId, then calls itself with
    ''' those rows. parentId -1 marks the top level, so those nodes go straight into tree.Nodes;
    ''' deeper nodes go under treeNode. Recursion stops at a node whose query returns no rows. One
    ''' query runs per node.
    ''' </summary>
    Private Sub PopulateTreeView(ByVal dtParent As DataTable, ByVal parentId As Integer, ByVal treeNode As TreeNode, ByVal pom_nazwa As String, ByVal tree As TreeView)
        For Each row As DataRow In dtParent.Rows
            Dim child As New TreeNode()
            ' Nazwa comes from pom_nazwa, which is passed down unchanged so that every level
            ' selects the same display expression.
            child.Text = row("Nazwa")
            child.Value = row("CNT_CntId").ToString()
            If parentId = -1 Then
                tree.Nodes.Add(child)
                Dim dtChild As DataTable = New DataTable()
                ' CNT_CntId is spliced into the child filter as a bare number, and Integer.Parse
                ' on the next line requires it to be an integer.
                dtChild = Tabela_Select("CNT_CntId, " & pom_nazwa, "cdn.Centra", "CNT_ParentId = " & child.Value, "CNT_ParentId, CNT_CntId", "Firma")
                PopulateTreeView(dtChild, Integer.Parse(child.Value), child, pom_nazwa, tree)
            Else
                treeNode.ChildNodes.Add(child)
                Dim dtChild As DataTable = New DataTable()
                dtChild = Tabela_Select("CNT_CntId, " & pom_nazwa, "cdn.Centra", "CNT_ParentId = " & child.Value, "CNT_ParentId, CNT_CntId", "Firma")
                PopulateTreeView(dtChild, Integer.Parse(child.Value), child, pom_nazwa, tree)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prepares OPE_Szczegoly.aspx for a new entry: Dodaj True, KNT_ID -1, a load request, and
    ''' Profil_Powrot False.
    ''' </summary>
    Protected Sub Button_Dodaj_OPE_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_OPE.Click
        Session("OPE_Szczegoly_Profil_Powrot") = False

        Session("OPE_Szczegoly_Load") = True
        Session("OPE_Szczegoly_Dodaj") = True
        Session("OPE_Szczegoly_KNT_ID") = -1

        Response.Redirect("~/OPE_Szczegoly.aspx")
    End Sub

    ''' <summary>
    ''' For a ButtonField the command argument is the row index, which locates the row; the handler
    ''' then looks for the cell under the ID header and converts its text to Integer. E and U both
    ''' pass that ID to OPE_Szczegoly.aspx. pom_ID stays -1 if no column carries the ID header, and
    ''' T does nothing.
    ''' </summary>
    Private Sub GridView1_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView1.RowCommand
        ' A header click raises RowCommand too (CommandName "Sort", argument not a row index).
        If e.CommandName = "Sort" Then Exit Sub
        Dim pom_ID As Integer = -1
        For Each komorka As DataControlFieldCell In GridView1.Rows(e.CommandArgument).Cells
            If komorka.ContainingField.HeaderText = "ID" Then
                pom_ID = komorka.Text
                Exit For
            End If
        Next
        Session("OPE_Szczegoly_Profil_Powrot") = False

        Select Case e.CommandName
            Case "E"
                Session("OPE_Szczegoly_Load") = True
                Session("OPE_Szczegoly_Dodaj") = False
                Session("OPE_Szczegoly_OSO_ID") = pom_ID

                Response.Redirect("~/OPE_Szczegoly.aspx")

            Case "T"


            Case "U"
                ' Kasowanie is set only on U, so this key is the only difference the target page
                ' receives between E and U.
                Session("OPE_Szczegoly_Kasowanie") = True
                Session("OPE_Szczegoly_Load") = True
                Session("OPE_Szczegoly_Dodaj") = False
                Session("OPE_Szczegoly_OSO_ID") = pom_ID

                Response.Redirect("~/OPE_Szczegoly.aspx")
        End Select
    End Sub
    ''' <summary>
    ''' One direction key is shared by every column of this grid, so each header click flips it. The
    ''' first click on any column gives DESC and the next gives ASC, even when the second click is
    ''' on a different column. After the redirect, Wczytaj_Operatorow uses the stored alias as the
    ''' order column.
    ''' </summary>
    Protected Sub GridView1_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView1.Sorting

        If Session("Knf_SORT_Kierunek") = "DESC" Then
            Session("Knf_SORT_Kierunek") = "ASC"
        Else
            Session("Knf_SORT_Kierunek") = "DESC"
        End If
        Session("Knf_SORT") = e.SortExpression
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    ''' <summary>
    ''' Each new instance assigns itself to GenerujDokumenty._GarlaTo_WS_Optima, before any page
    ''' event runs.
    ''' </summary>
    Public Sub New()
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub
    ''' <summary>
    ''' Opens the empty PPr form. Edycja False makes Page_Load leave TextBox10 editable and makes
    ''' Button_Zapisz_PPr_Click take the INSERT path.
    ''' </summary>
    Protected Sub Button_Dodaj_PPr_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_PPr.Click

        Session("Button_Dodaj_PPr") = True
        Session("Button_Dodaj_PPr_Edycja") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    ''' <summary>
    ''' Closes the PPr form and reloads the grid through the redirect; nothing is saved.
    ''' </summary>
    Protected Sub Button_Odswiez_PPr_Click(sender As Object, e As EventArgs) Handles Button_Odswiez_PPr.Click

        Session("Button_Dodaj_PPr") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    ''' <summary>
    ''' Opens the empty PPo form; as with PPr, Edycja False selects the editable name field and the
    ''' INSERT path.
    ''' </summary>
    Protected Sub Button_Dodaj_PPo_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_PPo.Click

        Session("Button_Dodaj_PPo") = True
        Session("Button_Dodaj_PPo_Edycja") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    Protected Sub Button_Odswiez_PPo_Click(sender As Object, e As EventArgs) Handles Button_Odswiez_PPo.Click

        Session("Button_Dodaj_PPo") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    ''' <summary>
    ''' E opens the form in edit mode for the row's ID, and Page_Load then fills the form from
    ''' JK_PPo. U archives the row by setting PPo_Archiwalny = 1, which the default filter in
    ''' Wczytaj_PPo hides; the row itself is not deleted.
    ''' </summary>
    Private Sub GridView_PPo_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView_PPo.RowCommand
        ' A header click raises RowCommand too (CommandName "Sort", argument not a row index).
        If e.CommandName = "Sort" Then Exit Sub
        Dim pom_ID As Integer = -1
        For Each komorka As DataControlFieldCell In GridView_PPo.Rows(e.CommandArgument).Cells
            If komorka.ContainingField.HeaderText = "ID" Then
                pom_ID = komorka.Text
                Exit For
            End If
        Next

        Select Case e.CommandName
            Case "E"

                Session("Button_Dodaj_PPo") = True
                Session("Button_Dodaj_PPo_Edycja") = True
                Session("Button_Dodaj_PPo_Edycja_ID") = pom_ID

                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")

            Case "T"


            Case "U"
                Tabela_WykonajPolecenie("update JK_PPo set PPo_Archiwalny = 1 where PPo_ID = " & pom_ID, "WWW")
                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")
        End Select
    End Sub
    ''' <summary>
    ''' Same shared-direction toggle as GridView1_Sorting, using the PPo keys that Wczytaj_PPo
    ''' reads.
    ''' </summary>
    Private Sub GridView_PPo_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView_PPo.Sorting
        If Session("Knf_PPo_SORT_Kierunek") = "DESC" Then
            Session("Knf_PPo_SORT_Kierunek") = "ASC"
        Else
            Session("Knf_PPo_SORT_Kierunek") = "DESC"
        End If
        Session("Knf_PPo_SORT") = e.SortExpression
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' Same flow as GridView_PPo_RowCommand against JK_PPr and the Button_Dodaj_PPr keys.
    ''' </summary>
    Private Sub GridView_PPr_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView_PPr.RowCommand
        ' A header click raises RowCommand too (CommandName "Sort", argument not a row index).
        If e.CommandName = "Sort" Then Exit Sub
        Dim pom_ID As Integer = -1
        For Each komorka As DataControlFieldCell In GridView_PPr.Rows(e.CommandArgument).Cells
            If komorka.ContainingField.HeaderText = "ID" Then
                pom_ID = komorka.Text
                Exit For
            End If
        Next

        Select Case e.CommandName
            Case "E"

                Session("Button_Dodaj_PPr") = True
                Session("Button_Dodaj_PPr_Edycja") = True
                Session("Button_Dodaj_PPr_Edycja_ID") = pom_ID

                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")

            Case "T"


            Case "U"
                Tabela_WykonajPolecenie("update JK_PPr set PPr_Archiwalny = 1 where PPr_ID = " & pom_ID, "WWW")
                Session("Knf_Load") = True
                Response.Redirect("~/Knf.aspx")
        End Select
    End Sub
    Private Sub GridView_PPr_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView_PPr.Sorting
        If Session("Knf_PPr_SORT_Kierunek") = "DESC" Then
            Session("Knf_PPr_SORT_Kierunek") = "ASC"
        Else
            Session("Knf_PPr_SORT_Kierunek") = "DESC"
        End If
        Session("Knf_PPr_SORT") = e.SortExpression
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' Cancel resets only the panel flag; the edit keys stay as they are, and the grid is shown
    ''' again after the redirect.
    ''' </summary>
    Protected Sub Button_Anuluj_PPr_Click(sender As Object, e As EventArgs) Handles Button_Anuluj_PPr.Click
        Session("Button_Dodaj_PPr") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    Protected Sub Button_Anuluj_PPo_Click(sender As Object, e As EventArgs) Handles Button_Anuluj_PPo.Click
        Session("Button_Dodaj_PPo") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")

    End Sub
    ''' <summary>
    ''' On add, the typed PPo_Powod is looked up case-insensitively: both sides are upper-cased and
    ''' the input is trimmed, so 'abc ' matches an existing 'ABC'. Archived rows take part in this
    ''' check. A match marks CustomValidator3 invalid and returns without redirecting, so the form
    ''' stays open with the typed values. On edit, only PPo_Kiedy, PPo_Wartosc and PPo_Opis change.
    ''' </summary>
    Protected Sub Button_Zapisz_PPo_Click(sender As Object, e As EventArgs) Handles Button_Zapisz_PPo.Click
        If Session("Button_Dodaj_PPo_Edycja") = False Then
            ' Single quotes are doubled so that the typed text stays inside the SQL string
            ' literal.
            Dim tabela As DataTable = Tabela_Select("PPo_Powod", "JK_PPo", "UPPER(PPo_Powod)='" & TextBox5.Text.Trim.ToUpper.Replace("'", "''") & "'", "", "WWW")
            If tabela.Rows.Count > 0 Then
                CustomValidator3.IsValid = False
                Exit Sub
            Else
                CustomValidator3.IsValid = True
                ' The N'' literals carry Unicode text. PPo_Opis is not trimmed, unlike the other
                ' text fields. The amount goes through Liczba_SQL, so a value that does not parse
                ' throws before anything is written.
                Tabela_Insert("insert into JK_PPo (PPo_Powod, PPo_Kiedy, PPo_Wartosc, PPo_Opis, PPo_Archiwalny) " &
                              "values (N'" & TextBox5.Text.Trim.Replace("'", "''") & "', " &
                              "N'" & DropDownList_PPo_kiedy.Text.Trim.Replace("'", "''") & "'," &
                              Liczba_SQL(TextBox7.Text) & ", " &
                              "N'" & TextBox9.Text.Replace("'", "''") & "',0)",
                              "PPo_ID", "JK_PPo", "WWW")
            End If
        Else
            ' The target row is the ID kept in Session since the E command; PPo_Powod is not in
            ' the SET list.
            Tabela_WykonajPolecenie("UPDATE JK_PPo set " &
                                    "PPo_Kiedy = N'" & DropDownList_PPo_kiedy.Text.Trim.Replace("'", "''") & "' , " &
                                    "PPo_Wartosc = " & Liczba_SQL(TextBox7.Text) & ", " &
                                    "PPo_Opis = N'" & TextBox9.Text.Replace("'", "''") & "' " &
                                    "where PPo_ID = " & Session("Button_Dodaj_PPo_Edycja_ID"), "WWW")
        End If

        Session("Button_Dodaj_PPo") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' Same add/edit logic as Button_Zapisz_PPo_Click, using CustomValidator2 for duplicates and
    ''' also writing PPr_Salonow from DropDownList_PPr_kiedy0, -1 included.
    ''' </summary>
    Protected Sub Button_Zapisz_PPr_Click(sender As Object, e As EventArgs) Handles Button_Zapisz_PPr.Click
        If Session("Button_Dodaj_PPr_Edycja") = False Then
            Dim tabela As DataTable = Tabela_Select("PPr_Powod", "JK_PPr", "UPPER(PPr_Powod)='" & TextBox10.Text.Trim.ToUpper.Replace("'", "''") & "'", "", "WWW")
            If tabela.Rows.Count > 0 Then
                CustomValidator2.IsValid = False
                Exit Sub
            Else
                CustomValidator2.IsValid = True
                Tabela_Insert("insert into JK_PPr (PPr_Powod, PPr_Kiedy, PPr_Wartosc, PPr_Salonow, PPr_Opis, PPr_Archiwalny) " &
                              "values (N'" & TextBox10.Text.Trim.Replace("'", "''") & "', " &
                              "N'" & DropDownList_PPr_kiedy.Text.Trim.Replace("'", "''") & "'," &
                              Liczba_SQL(TextBox13.Text) & ", " &
                              Liczba_SQL(DropDownList_PPr_kiedy0.SelectedValue) & ", " &
                              "N'" & TextBox11.Text.Replace("'", "''") & "',0)",
                              "PPr_ID", "JK_PPr", "WWW")
            End If
        Else
            Tabela_WykonajPolecenie("UPDATE JK_PPr set " &
                                    "PPr_Kiedy = N'" & DropDownList_PPr_kiedy.Text.Trim.Replace("'", "''") & "' , " &
                                    "PPr_Wartosc = " & Liczba_SQL(TextBox13.Text) & ", " &
                                    "PPr_Salonow = " & Liczba_SQL(DropDownList_PPr_kiedy0.SelectedValue) & ", " &
                                    "PPr_Opis = N'" & TextBox11.Text.Replace("'", "''") & "' " &
                                    "where PPr_ID = " & Session("Button_Dodaj_PPr_Edycja_ID"), "WWW")
        End If

        Session("Button_Dodaj_PPr") = False

        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' Normalises a number for splicing into SQL using the invariant culture. NumberStyles.Float
    ''' accepts surrounding spaces, a leading sign, a '.' decimal point and an exponent, but no
    ''' thousands separator. '12.50' gives '12.50', ' -3 ' gives '-3' and '1e3' gives '1000', while
    ''' '12,5' or an empty string throws FormatException.
    ''' </summary>
    Private Function Liczba_SQL(ByVal tekst As String) As String
        Return Decimal.Parse(tekst.Trim, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Leaves for Przeglad.aspx and sets that page's own load flag.
    ''' </summary>
    Protected Sub Button_Powrot_Click(sender As Object, e As EventArgs) Handles Button_Powrot.Click
        Session("Przeglad_Load") = True
        Response.Redirect("~/Przeglad.aspx")
    End Sub
    ''' <summary>
    ''' Refills the tree within the current postback, without the Session and redirect cycle.
    ''' </summary>
    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        wypelnij_salony()

    End Sub
    ''' <summary>
    ''' SelectedIndex is stored as is; Wczytaj_Operatorow converts it to a ParamT_1 value after the
    ''' redirect.
    ''' </summary>
    Protected Sub RadioButtonList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        Session("Knf_Load") = True
        Session("Knf_Typ_Usera") = Me.RadioButtonList1.SelectedIndex
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' The early exit skips the update when Knf_Load is already True at this point. Page_Load
    ''' leaves the flag False before change events run, so it is True here only if another handler
    ''' in the same postback has already asked for a rebuild.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If Session("Knf_Load") = True Then Exit Sub
        Session("OSO_Archiwalny") = CheckBox1.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' Rebuilds TreeView_Regiony_Salony from cdn.Centra on the Firma connection. Top-level rows are
    ''' those with CNT_Poziom=1, ordered by CNT_CntId, and PopulateTreeView adds their descendants.
    ''' Each node shows the code in brackets before the name, so code 12 and name Test give '[12]
    ''' Test'.
    ''' </summary>
    Private Sub wypelnij_salony()

        TreeView_Regiony_Salony.Nodes.Clear()

        Dim pom_datatable As DataTable
        Dim pom_nazwa As String = "'[' + CNT_Kod + '] ' + CNT_Nazwa as Nazwa"

        ' A null CNT_CntId becomes -1, the same value PopulateTreeView uses to mark the top level.
        pom_datatable = Tabela_Select("isnull(CNT_CntId,-1) as CNT_CntId, " & pom_nazwa,
                                      "cdn.Centra",
                                      "CNT_Poziom=1",
                                      "CNT_CntId",
                                      "Firma")
        PopulateTreeView(pom_datatable, -1, Nothing, pom_nazwa, TreeView_Regiony_Salony)

    End Sub
    ''' <summary>
    ''' The five section check boxes all work alike: the new state goes into Session, and the
    ''' redirected request shows or hides the panel and loads its data.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Salony_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Salony.CheckedChanged
        Session("Knf_CheckBox_Pokaz_Salony") = CheckBox_Pokaz_Salony.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Premie_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Premie.CheckedChanged
        Session("Knf_CheckBox_Pokaz_Premie") = CheckBox_Pokaz_Premie.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Potracenia_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Potracenia.CheckedChanged
        Session("Knf_CheckBox_Pokaz_Potracenia") = CheckBox_Pokaz_Potracenia.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    Protected Sub CheckBox_Pokaz_Userow_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Userow.CheckedChanged
        Session("Knf_CheckBox_Pokaz_Userow") = CheckBox_Pokaz_Userow.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Blokowanie_Okresow_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Blokowanie_Okresow.CheckedChanged
        Session("Knf_CheckBox_Pokaz_Blokowanie_Okresow") = CheckBox_Pokaz_Blokowanie_Okresow.Checked
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    ''' <summary>
    ''' Locks every row of GridView_Blokowanie_PPo whose cell-3 check box, the cell RowDataBound
    ''' reads as the lock flag, is unticked. A row with a JK_Pbo ID is updated to Pbo_Blokada = 1; a
    ''' row without one gets a new JK_Pbo row of type 1, locked and not exported. Only the rows
    ''' currently bound are visited, i.e. those matching the active radio filter, and one redirect
    ''' follows all the writes.
    ''' </summary>
    Protected Sub Button_Blokowanie_PPo_Zablokuj_Wszystkie_Click(sender As Object, e As EventArgs) Handles Button_Blokowanie_PPo_Zablokuj_Wszystkie.Click

        For Each RowPom As GridViewRow In GridView_Blokowanie_PPo.Rows

            ' Cell 3 is addressed by position, so moving that column in the markup changes which
            ' flag is read here; the other values are found by header text.
            If Not CType(RowPom.Cells(3).Controls(0), CheckBox).Checked Then
                Dim ID_Region As String = ""
                Dim ID_Salon As String = ""
                Dim ID_rok_miesiac As String = ""
                Dim ID_Pbo_ID As String = ""

                ' If reading a cell throws, the catch keeps whatever values were collected so far,
                ' and the insert or update below still runs with them.
                Try
                    For Each komorka As DataControlFieldCell In RowPom.Cells
                        Select Case komorka.ContainingField.HeaderText
                            Case "R"
                                ID_Region = komorka.Text

                            Case "S"
                                ID_Salon = komorka.Text

                            Case "Rok i miesiąc"
                                ID_rok_miesiac = komorka.Text

                            Case "ID"
                                ' An empty bound cell renders as &nbsp;. Stripping it leaves an
                                ' empty ID for rows that have no JK_Pbo record yet.
                                ID_Pbo_ID = komorka.Text.Trim.Replace("&nbsp;", "")

                        End Select
                    Next

                Catch ex As Exception

                End Try

                ' Pbo_Rok comes from characters 1–4 of the Rok i miesiąc text and Pbo_Miesiac from
                ' characters 6–7. The text must therefore hold the year first, one separator
                ' character, then the month. Both values go into the SQL unquoted, as numbers.
                If ID_Pbo_ID.Trim = "" Then
                    Tabela_Insert("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) " &
                                  "values (N'" & ID_Region & "',N'" & ID_Salon & "'," & Mid(ID_rok_miesiac, 1, 4) & "," & Mid(ID_rok_miesiac, 6, 2) & ",1,1,0)",
                                  "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
            End If
        Next
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    ''' <summary>
    ''' Same as the PPo bulk lock, but for GridView_Blokowanie_PPr; new records get Pbo_Typ 2,
    ''' matching the Pe_Typ = 2 filter of Wczytaj_Blokowanie_PPr.
    ''' </summary>
    Protected Sub Button_Blokowanie_PPr_Zablokuj_Wszystkie_Click(sender As Object, e As EventArgs) Handles Button_Blokowanie_PPr_Zablokuj_Wszystkie.Click
        For Each RowPom As GridViewRow In GridView_Blokowanie_PPr.Rows

            If Not CType(RowPom.Cells(3).Controls(0), CheckBox).Checked Then
                Dim ID_Region As String = ""
                Dim ID_Salon As String = ""
                Dim ID_rok_miesiac As String = ""
                Dim ID_Pbo_ID As String = ""

                Try
                    For Each komorka As DataControlFieldCell In RowPom.Cells
                        Select Case komorka.ContainingField.HeaderText
                            Case "R"
                                ID_Region = komorka.Text

                            Case "S"
                                ID_Salon = komorka.Text

                            Case "Rok i miesiąc"
                                ID_rok_miesiac = komorka.Text

                            Case "ID"
                                ID_Pbo_ID = komorka.Text.Trim.Replace("&nbsp;", "")

                        End Select
                    Next

                Catch ex As Exception

                End Try

                If ID_Pbo_ID.Trim = "" Then
                    Tabela_Insert("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) " &
                                  "values (N'" & ID_Region & "',N'" & ID_Salon & "'," & Mid(ID_rok_miesiac, 1, 4) & "," & Mid(ID_rok_miesiac, 6, 2) & ",2,1,0)",
                                  "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
            End If
        Next
        Session("Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    ''' <summary>
    ''' Only the index is stored; after the redirect, Wczytaj_Blokowanie_PPo turns it into the
    ''' Blokada filter.
    ''' </summary>
    Protected Sub RadioButtonList_PPo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList_PPo.SelectedIndexChanged
        Session("Knf_Load") = True
        Session("Knf_RadioButtonList_PPo") = RadioButtonList_PPo.SelectedIndex
        Response.Redirect("~/Knf.aspx")
    End Sub
    Protected Sub RadioButtonList_PPr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList_PPr.SelectedIndexChanged
        Session("Knf_Load") = True
        Session("Knf_RadioButtonList_PPr") = RadioButtonList_PPr.SelectedIndex
        Response.Redirect("~/Knf.aspx")
    End Sub
    ''' <summary>
    ''' The row is found through the clicked Button's DataItemContainer rather than the command
    ''' argument. If the source is not a Button, the cast throws and is caught, and the values stay
    ''' empty. B locks the row, inserting a type 1 JK_Pbo record when none exists. O clears the lock
    ''' only on an existing record. Any other command sets Knf_Load and returns without a redirect.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPo_RowCommand(sender As GridView, e As GridViewCommandEventArgs) Handles GridView_Blokowanie_PPo.RowCommand
        Dim ID_Region As String = ""
        Dim ID_Salon As String = ""
        Dim ID_rok_miesiac As String = ""
        Dim ID_Pbo_ID As String = ""

        Try
            Dim row_index = CType(CType(e.CommandSource, System.Web.UI.WebControls.Button).DataItemContainer, GridViewRow).RowIndex

            For Each komorka As DataControlFieldCell In sender.Rows(row_index).Cells
                Select Case komorka.ContainingField.HeaderText
                    Case "R"
                        ID_Region = komorka.Text

                    Case "S"
                        ID_Salon = komorka.Text

                    Case "Rok i miesiąc"
                        ID_rok_miesiac = komorka.Text

                    Case "ID"
                        ID_Pbo_ID = komorka.Text.Trim.Replace("&nbsp;", "")

                End Select
            Next

        Catch ex As Exception

        End Try


        ' Knf_Load is set before the branches; after B or O, the redirect that follows makes
        ' Page_Load rebuild every open section.
        Session("Knf_Load") = True

        Select Case e.CommandName
            Case "B"
                If ID_Pbo_ID.Trim = "" Then
                    Tabela_Insert("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) " &
                                  "values (N'" & ID_Region & "',N'" & ID_Salon & "'," & Mid(ID_rok_miesiac, 1, 4) & "," & Mid(ID_rok_miesiac, 6, 2) & ",1,1,0)",
                                  "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
                Response.Redirect("~/Knf.aspx")
            Case "O"
                If ID_Pbo_ID.Trim = "" Then

                Else
                    ' With the Pbo_Eksport = 0 condition, unlocking an exported record changes
                    ' nothing, so an exported period stays locked.
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 0 where Pbo_Eksport = 0  and Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
                Response.Redirect("~/Knf.aspx")
        End Select

    End Sub
    ''' <summary>
    ''' Same as GridView_Blokowanie_PPo_RowCommand, but for GridView_Blokowanie_PPr; a new record
    ''' gets Pbo_Typ 2.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPr_RowCommand(sender As GridView, e As GridViewCommandEventArgs) Handles GridView_Blokowanie_PPr.RowCommand
        Dim ID_Region As String = ""
        Dim ID_Salon As String = ""
        Dim ID_rok_miesiac As String = ""
        Dim ID_Pbo_ID As String = ""

        Try
            Dim row_index = CType(CType(e.CommandSource, System.Web.UI.WebControls.Button).DataItemContainer, GridViewRow).RowIndex

            For Each komorka As DataControlFieldCell In sender.Rows(row_index).Cells
                Select Case komorka.ContainingField.HeaderText
                    Case "R"
                        ID_Region = komorka.Text

                    Case "S"
                        ID_Salon = komorka.Text

                    Case "Rok i miesiąc"
                        ID_rok_miesiac = komorka.Text

                    Case "ID"
                        ID_Pbo_ID = komorka.Text.Trim.Replace("&nbsp;", "")

                End Select
            Next

        Catch ex As Exception

        End Try


        Session("Knf_Load") = True

        Select Case e.CommandName
            Case "B"
                If ID_Pbo_ID.Trim = "" Then
                    Tabela_Insert("insert into JK_Pbo (Pbo_Region, Pbo_Salon, Pbo_Rok, Pbo_Miesiac, Pbo_Typ, Pbo_Blokada, Pbo_Eksport) " &
                                  "values (N'" & ID_Region & "',N'" & ID_Salon & "'," & Mid(ID_rok_miesiac, 1, 4) & "," & Mid(ID_rok_miesiac, 6, 2) & ",2,1,0)",
                                  "Pbo_ID", "JK_Pbo", "WWW")
                Else
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 1 where Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
                Response.Redirect("~/Knf.aspx")
            Case "O"
                If ID_Pbo_ID.Trim = "" Then

                Else
                    Tabela_WykonajPolecenie("update JK_Pbo set Pbo_Blokada = 0 where Pbo_Eksport = 0  and Pbo_ID = " & ID_Pbo_ID, "WWW")
                End If
                Response.Redirect("~/Knf.aspx")
        End Select

    End Sub

    ''' <summary>
    ''' Chooses which of two action buttons a data row keeps, by cell position. If the check box in
    ''' cell 4 is ticked, both button cells 5 and 6 are emptied. Otherwise a ticked lock box in cell
    ''' 3 empties cell 5 and an unticked one empties cell 6, leaving one button. Header and footer
    ''' rows are skipped, and a failed cast leaves the row unchanged.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPo_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView_Blokowanie_PPo.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                Dim row As GridViewRow = e.Row
                Dim pom As Boolean = CType(row.Cells(4).Controls(0), CheckBox).Checked
                If pom Then
                    row.Cells(5).Controls.Clear()
                    row.Cells(6).Controls.Clear()
                Else
                    Dim blokada As Boolean = CType(row.Cells(3).Controls(0), CheckBox).Checked


                    If blokada Then
                        row.Cells(5).Controls.Clear()
                    Else
                        row.Cells(6).Controls.Clear()
                    End If
                End If


            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same button choice for GridView_Blokowanie_PPr, using the same cell positions.
    ''' </summary>
    Private Sub GridView_Blokowanie_PPr_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView_Blokowanie_PPr.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                Dim row As GridViewRow = e.Row
                Dim pom As Boolean = CType(row.Cells(4).Controls(0), CheckBox).Checked
                If pom Then
                    row.Cells(5).Controls.Clear()
                    row.Cells(6).Controls.Clear()
                Else
                    Dim blokada As Boolean = CType(row.Cells(3).Controls(0), CheckBox).Checked


                    If blokada Then
                        row.Cells(5).Controls.Clear()
                    Else
                        row.Cells(6).Controls.Clear()
                    End If
                End If


            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
