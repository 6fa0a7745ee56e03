' Arranges and checks data in the databases the site works on (the SQL Server stand-in that start.sh
' runs), with the connection settings of src/Web.config.
Imports System.Data
Imports System.Data.SqlClient

Public Module Baza

    Public Const WWW As String = "JK_WWW_Pulpit_Premiowy"
    Public Const FIRMA As String = "CDN_WWW_PP"

    Public Function Tabela(sql As String, Optional katalog As String = WWW) As DataTable
        Using polaczenie As New SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=" & katalog & ";user id=sa;password=Pulpit#2026")
            Dim wynik As New DataTable()
            Call New SqlDataAdapter(sql, polaczenie).Fill(wynik)
            Return wynik
        End Using
    End Function

    Public Function Wartosc(sql As String, Optional katalog As String = WWW) As Object
        Dim t = Tabela(sql, katalog)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

End Module
