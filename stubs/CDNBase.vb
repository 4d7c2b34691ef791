' Stand-in for Optima's COM objects (CDNBase): a plain in-memory replacement that lets the
' program run here. It is not Optima. Data lives per company for the life of the process.

Namespace CDNBase

    ''' <summary>Optima's application object: company list and login.</summary>
    Public Class Application

        Private Shared ReadOnly _Firmy As New Dictionary(Of String, Firma)

        Shared Sub New()
            ' This stub has only these two fixed companies; Optima lists the companies set up in
            ' its configuration database.
            For Each nazwa As String In {"Firma Demo", "Firma Testowa"}
                _Firmy.Add(nazwa, New Firma(nazwa, "CDN_" & nazwa.Replace(" ", "_")))
            Next
        End Sub

        ''' <summary>The companies: name and database.</summary>
        Public Function Firmy() As Dictionary(Of String, String)
            Dim lista As New Dictionary(Of String, String)
            For Each f As Firma In _Firmy.Values
                lista.Add(f.Nazwa, f.Baza)
            Next
            Return lista
        End Function

        ''' <summary>
        ''' This stub accepts only operator ADMIN with an empty password; Optima checks the operator
        ''' and password against the operators defined in it.
        ''' </summary>
        Public Function Login(ByVal Operator_ As String, ByVal Haslo As String, ByVal Firma As String, ByVal Moduly As String) As Login
            If Not _Firmy.ContainsKey(Firma) Then Throw New Exception("Nie znaleziono firmy: " & Firma)
            If Operator_ <> "ADMIN" Or Haslo <> "" Then Throw New Exception("Nieprawidłowy operator lub hasło: " & Operator_)
            Return New Login(_Firmy(Firma))
        End Function

    End Class

    Public Class Login
        Private ReadOnly _Firma As Firma
        Friend Sub New(ByVal firma As Firma)
            _Firma = firma
        End Sub
        Public Function CreateSession() As AdoSession
            Return New AdoSession(_Firma)
        End Function
    End Class

    ''' <summary>One company's stored records.</summary>
    Public Class Firma
        Public ReadOnly Nazwa, Baza As String
        Friend ReadOnly Tabele As New Dictionary(Of String, List(Of Rekord))
        Friend Sub New(ByVal nazwa As String, ByVal baza As String)
            Me.Nazwa = nazwa : Me.Baza = baza
            For Each t As String In {"CDN.Kontrahenci", "CDN.Waluty", "CDN.RejestryVat", "CDN.FormyPlatnosci", "CDN.TypyKursowWalut"}
                Tabele.Add(t, New List(Of Rekord))
            Next
            Tabele("CDN.Kontrahenci").Add(New CDNHeal.Kontrahent With {.Akronim = "!NIEOKREŚLONY!", .Nazwa1 = "!NIEOKREŚLONY!"})
            For Each s As String In {"PLN", "EUR", "GBP", "SEK", "CZK", "USD"}
                Tabele("CDN.Waluty").Add(New CDNHeal.Waluta With {.Symbol = s})
            Next
            For Each s As String In {"przelew", "gotówka"}
                Tabele("CDN.FormyPlatnosci").Add(New CDNHeal.FormaPlatnosci With {.Nazwa = s})
            Next
            Tabele("CDN.TypyKursowWalut").Add(New CDNHeal.TypKursuWaluty With {.WkuID = 1})
        End Sub
    End Class

    ''' <summary>A stored record; Pole gives the value of a filter field.</summary>
    Public MustInherit Class Rekord
        Friend Firma As Firma
        Friend Numer As Integer
        Friend MustOverride Function Pole(ByVal nazwa As String) As Object
        Friend Overridable Function Kopia() As Rekord
            Return CType(MemberwiseClone(), Rekord)
        End Function
        Friend Overridable Function Opis() As String
            Return ""
        End Function
    End Class

    Public Class AdoSession

        Private ReadOnly _Firma As Firma
        Private ReadOnly _Nowe As New List(Of KeyValuePair(Of String, Rekord))

        Friend Sub New(ByVal firma As Firma)
            _Firma = firma
        End Sub

        Public Function CreateObject(ByVal nazwa As String) As Object
            If Not _Firma.Tabele.ContainsKey(nazwa) Then Throw New Exception("Nieznany obiekt: " & nazwa)
            Return New Kolekcja(Me, nazwa)
        End Function

        Friend Function Dodaj(ByVal tabela As String) As Rekord
            Dim r As Rekord
            Select Case tabela
                Case "CDN.Kontrahenci" : r = New CDNHeal.Kontrahent
                Case "CDN.RejestryVat" : r = New CDNRVAT.VAT
                Case Else : Throw New Exception("Nie można dodać obiektu: " & tabela)
            End Select
            r.Firma = _Firma
            _Nowe.Add(New KeyValuePair(Of String, Rekord)(tabela, r))
            Return r
        End Function

        Friend Function Tabela(ByVal nazwa As String) As List(Of Rekord)
            Return _Firma.Tabele(nazwa)
        End Function

        ''' <summary>Stores what this session added and prints one line per stored record.</summary>
        Public Sub Save()
            For Each n As KeyValuePair(Of String, Rekord) In _Nowe
                _Firma.Tabele(n.Key).Add(n.Value)
                n.Value.Numer = _Firma.Tabele(n.Key).Count
                Console.WriteLine(n.Value.Opis())
            Next
            _Nowe.Clear()
        End Sub

    End Class

    ''' <summary>A collection: AddNew, and Item(filter) giving a copy of the first stored record that fits.</summary>
    Public Class Kolekcja

        Private ReadOnly _Sesja As AdoSession
        Private ReadOnly _Nazwa As String

        Friend Sub New(ByVal sesja As AdoSession, ByVal nazwa As String)
            _Sesja = sesja : _Nazwa = nazwa
        End Sub

        Public Function AddNew() As Object
            Return _Sesja.Dodaj(_Nazwa)
        End Function

        ' Filters: Field='text' ('' for a quote), Field like '%text%' ([x] is the literal x), Field = number.
        Public Function Item(ByVal filtr As String) As Object
            ' This stub understands only one field compared with = or like; Optima passes the
            ' filter to SQL Server as a condition, so compound filters work there.
            Dim m As Match = Regex.Match(filtr, "^\s*(\w+)\s*(=|like)\s*(?:'((?:[^']|'')*)'|(-?\d+))\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New Exception("Nieprawidłowy filtr: " & filtr)
            Dim wartosc As String = If(m.Groups(3).Success, m.Groups(3).Value.Replace("''", "'"), m.Groups(4).Value)
            Dim wzor As String = "^" & Regex.Escape(wartosc) & "$"
            If m.Groups(2).Value.ToLower = "like" Then
                wzor = "^" & Regex.Replace(wartosc, "\[(.)\]|%|_|[^\[%_]+", Function(c As Match) If(c.Groups(1).Success, Regex.Escape(c.Groups(1).Value), If(c.Value = "%", ".*", If(c.Value = "_", ".", Regex.Escape(c.Value))))) & "$"
            End If
            For Each r As Rekord In _Sesja.Tabela(_Nazwa)
                If Regex.IsMatch(CStr(r.Pole(m.Groups(1).Value)), wzor, RegexOptions.IgnoreCase) Then Return r.Kopia()
            Next
            ' As an Optima collection reached late-bound, the failure carries its cause as the inner exception.
            Throw New Exception("Błąd wywołania " & _Nazwa & ".Item", New Exception("Nie znaleziono obiektu: " & filtr))
        End Function

    End Class

End Namespace
