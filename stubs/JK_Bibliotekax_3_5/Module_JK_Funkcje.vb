' Stand-in for the maker's library JK_Bibliotekax_3_5, which can't be had here: only the member that
' the program calls. JK_Kr turns a password between the text a user types and the older stored form
' (same length, shorter than the 40 characters of a SHA1 hash); written from its caller alone.
Namespace JK_Bibliotekax_3_5

    Public Module Module_JK_Funkcje

        ' _szyfruj True: typed text -> stored form; False: stored form -> typed text. _klucz shifts the codes.
        Public Function JK_Kr(_tekst As Object, _szyfruj As Boolean, _klucz As String) As String
            Dim tekst As String = If(IsDBNull(_tekst) OrElse _tekst Is Nothing, "", CStr(_tekst))
            If Not _szyfruj Then tekst = StrReverse(tekst)
            Dim wynik As New System.Text.StringBuilder()
            For i As Integer = 0 To tekst.Length - 1
                Dim przesuniecie As Integer = 3 + (i Mod 5) + _klucz.Length
                wynik.Append(ChrW(AscW(tekst(i)) + If(_szyfruj, przesuniecie, -przesuniecie)))
            Next
            Return If(_szyfruj, StrReverse(wynik.ToString()), wynik.ToString())
        End Function

    End Module

End Namespace
