' Stand-in for System.Web.DataVisualization, which Mono does not have: a plain Chart web control with
' only the members that the analysis pages call and their markup needs. DataBind reads the points from
' DataSource by each series' XValueMember / YValueMembers; it renders them as a table of x and y.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace System.Web.UI.DataVisualization.Charting

    Public Enum SeriesChartType
        Column
    End Enum

    Public Class ChartArea
        Public Property Name As String
    End Class

    Public Class ChartAreaCollection
        Inherits Collections.Generic.List(Of ChartArea)
    End Class

    Public Class Series
        Private ReadOnly _wlasciwosci As New Collections.Generic.Dictionary(Of String, String)
        Public Property Name As String
        Public Property ChartType As SeriesChartType
        Public Property XValueMember As String
        Public Property YValueMembers As String
        Public Property IsValueShownAsLabel As Boolean
        ''' <summary>
        ''' Defaults to SteelBlue in this stub; the library's Series defaults to Color.Empty and
        ''' takes its color from the chart palette.
        ''' </summary>
        Public Property Color As Drawing.Color = Drawing.Color.SteelBlue
        Public ReadOnly Property Points As New Collections.Generic.List(Of KeyValuePair(Of Object, Object))

        Default Public Property Item(nazwa As String) As String
            Get
                Return If(_wlasciwosci.ContainsKey(nazwa), _wlasciwosci(nazwa), Nothing)
            End Get
            Set(value As String)
                _wlasciwosci(nazwa) = value
            End Set
        End Property
    End Class

    Public Class SeriesCollection
        Inherits Collections.Generic.List(Of Series)

        Default Public Overloads ReadOnly Property Item(nazwa As String) As Series
            Get
                ' An unknown name gives Nothing in this stub, unlike the library, whose name
                ' indexer throws an ArgumentException.
                Return Find(Function(s) s.Name = nazwa)
            End Get
        End Property
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class Chart
        Inherits DataBoundControl

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Series As New SeriesCollection

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property ChartAreas As New ChartAreaCollection

        Protected Overrides Sub PerformDataBinding(dane As Collections.IEnumerable)
            For Each s As Series In Series
                s.Points.Clear()
                If dane Is Nothing OrElse String.IsNullOrEmpty(s.XValueMember) Then Continue For
                For Each wiersz As Object In dane
                    s.Points.Add(New KeyValuePair(Of Object, Object)(DataBinder.Eval(wiersz, s.XValueMember), DataBinder.Eval(wiersz, s.YValueMembers)))
                Next
            Next
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each s As Series In Series
                For Each p In s.Points
                    writer.Write("<tr><td>" & HttpUtility.HtmlEncode(Convert.ToString(p.Key)) & "</td><td style=""color:" & Drawing.ColorTranslator.ToHtml(s.Color) & """>" & HttpUtility.HtmlEncode(Convert.ToString(p.Value)) & "</td></tr>")
                Next
            Next
        End Sub
    End Class

End Namespace
