' Drives the running site (./start.sh) as a browser does: GET a page, then post the form back with its
' hidden fields, the values of its inputs and what the test changes; the session lives in the cookies.
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class Przegladarka

    Public Const Adres As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' One client per instance, so its cookie container carries the session from Zaloguj through
    ''' every later GET and POST; a new Przegladarka starts signed out.
    ''' </summary>
    Private ReadOnly klient As HttpClient
    ''' <summary>
    ''' Html and Url always hold the last response, set by Odbierz; Formularz, Nazwa, Tekst and
    ''' Wyslij read the form from Html and resolve its action against Url, so a page must be opened
    ''' before any of them is called.
    ''' </summary>
    Public Property Html As String = ""
    Public Property Url As String = ""

    Public Sub New()
        klient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Adres), .Timeout = TimeSpan.FromMinutes(5)}
        klient.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
    End Sub

    Public Function Otworz(strona As String) As String
        ' .Result blocks until the response arrives; the handler follows redirects by default, so
        ' Odbierz records the address the request finally ended on.
        Return Odbierz(klient.GetAsync(strona).Result)
    End Function

    ''' <summary>Signs in on Logowanie.aspx and returns the page it ends on.</summary>
    Public Function Zaloguj(login As String, haslo As String) As String
        ' The GET comes first so that Html holds the login form's hidden fields and full input
        ' names, which Kliknij needs to build the post.
        Otworz("Logowanie.aspx")
        Return Kliknij("Button_Logowanie", "TextBox_USER_Logowanie", login, "TextBox_Haslo_Logowanie", haslo)
    End Function

    ''' <summary>Clicks a submit button; pola: ID, value, ID, value ... of inputs to set first.</summary>
    Public Function Kliknij(przycisk As String, ParamArray pola() As String) As String
        Dim dane = Formularz(pola)
        ' Formularz drops every submit input, so only this button's name=value pair is sent and
        ' the server sees this one clicked; if the tag has no value after its name, an empty value
        ' is posted.
        dane(Nazwa(przycisk)) = Regex.Match(Html, "name=""" & Regex.Escape(Nazwa(przycisk)) & """[^>]*value=""([^""]*)""").Groups(1).Value
        Return Wyslij(dane)
    End Function

    ''' <summary>A postback as __doPostBack(control, argument) makes it: AutoPostBack, LinkButton, grid commands.</summary>
    Public Function Zdarzenie(kontrolka As String, argument As String, ParamArray pola() As String) As String
        Dim dane = Formularz(pola)
        ' A name already containing "$" is used as the full control name (a grid has no input to
        ' look it up by); anything else goes through Nazwa.
        dane("__EVENTTARGET") = If(kontrolka.Contains("$"), kontrolka, Nazwa(kontrolka))
        dane("__EVENTARGUMENT") = argument
        Return Wyslij(dane)
    End Function

    ''' <summary>The full name of the input whose ID ends with id (e.g. ctl00$ContentPlaceHolder1$TextBox_Rok).</summary>
    Public Function Nazwa(id As String) As String
        ' The name must end with "$" followed by id, and the first such input in the page wins; a
        ' missing input throws with the page address instead of posting an empty key.
        Dim m = Regex.Match(Html, "name=""([^""]*\$" & Regex.Escape(id) & ")""")
        If Not m.Success Then Throw New InvalidOperationException("Brak pola " & id & " na stronie " & Url)
        Return m.Groups(1).Value
    End Function

    ''' <summary>Text of the element whose id ends with id (label, span), HTML-decoded.</summary>
    Public Function Tekst(id As String) As String
        ' Takes the text of the first element whose id ends in "_" plus id, up to the next closing
        ' tag, so nested markup cuts it short; with no match the result is "".
        Dim m = Regex.Match(Html, "id=""[^""]*_" & Regex.Escape(id) & """[^>]*>(.*?)</", RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    Private Function Formularz(pola() As String) As Dictionary(Of String, String)
        Dim dane As New Dictionary(Of String, String)
        ' Rebuilds what a browser would post: named inputs except buttons, including the hidden
        ' fields that carry the page's state.
        For Each m As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim a = m.Groups(1).Value
            Dim typ = Atrybut(a, "type").ToLower()
            Dim nazwa = Atrybut(a, "name")
            If nazwa = "" OrElse typ = "submit" OrElse typ = "image" OrElse typ = "button" Then Continue For
            ' "checked" is looked for anywhere in the tag's attribute text.
            If (typ = "checkbox" OrElse typ = "radio") AndAlso Not a.Contains("checked") Then Continue For
            ' A checkbox without a value attribute posts "on", as a browser does.
            dane(nazwa) = If(typ = "checkbox" AndAlso Atrybut(a, "value") = "", "on", Atrybut(a, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim opcja = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""")
            ' Without a selected option the first option is posted, as a browser does for a single
            ' select; a select with no options is left out.
            If Not opcja.Success Then opcja = Regex.Match(m.Groups(2).Value, "<option[^>]*value=""([^""]*)""")
            If opcja.Success Then dane(m.Groups(1).Value) = WebUtility.HtmlDecode(opcja.Groups(1).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' Leading line breaks are dropped because HTML ignores a newline right after the
            ' opening textarea tag.
            dane(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value).TrimStart(ChrW(10), ChrW(13))
        Next
        ' Overrides go last so they win over the page's values; pairs are read two by two and an
        ' odd trailing item is ignored. Nothing as a value removes the field from the post.
        For i As Integer = 0 To pola.Length - 2 Step 2
            Dim klucz = If(pola(i).Contains("$"), pola(i), Me.Nazwa(pola(i)))
            If pola(i + 1) Is Nothing Then dane.Remove(klucz) Else dane(klucz) = pola(i + 1)
        Next
        Return dane
    End Function

    Private Shared Function Atrybut(znacznik As String, nazwa As String) As String
        ' An absent attribute yields "", so an input without type is posted like a text field.
        Return WebUtility.HtmlDecode(Regex.Match(znacznik, "\b" & nazwa & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Function Wyslij(dane As Dictionary(Of String, String)) As String
        ' The action of the first form in the page is used; an empty action resolves to Url
        ' itself, posting back to the same page.
        Dim akcja = Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value
        Dim cel = New Uri(New Uri(Url), WebUtility.HtmlDecode(akcja))
        ' UrlEncode writes spaces as "+", which urlencoded form parsing reads back as spaces.
        Dim tresc = String.Join("&", dane.Select(Function(p) WebUtility.UrlEncode(p.Key) & "=" & WebUtility.UrlEncode(p.Value)))
        Return Odbierz(klient.PostAsync(cel, New StringContent(tresc, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
    End Function

    Private Function Odbierz(odpowiedz As HttpResponseMessage) As String
        Url = odpowiedz.RequestMessage.RequestUri.ToString()
        Html = odpowiedz.Content.ReadAsStringAsync().Result
        ' Url and Html are stored before the status check, so after a failure the page can still
        ' be inspected; the exception text carries the whole body.
        If odpowiedz.StatusCode <> HttpStatusCode.OK Then Throw New HttpRequestException(CInt(odpowiedz.StatusCode) & " " & Url & vbLf & Html)
        Return Html
    End Function

End Class
