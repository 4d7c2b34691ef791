''' <summary>The VAT documents read from a file. Structures: the program assigns Nothing and then sets fields.</summary>
Public Module JK_Struktury

    Public Enum RodzajTransakcji_Enum
        Krajowe
        WewnątrzwspólnotowaDostawaTowarow
        TrojstronnaUproszczona
    End Enum

    Public Enum StawkaVAT_Flaga_Enum
        Opodatkowanie
        NPD
    End Enum

    ''' <summary>Tak = 1; the default 0 means no.</summary>
    Public Enum _Tak_Nie
        Tak = 1
    End Enum

    ''' <summary>A copy of the array with the element added at its end.</summary>
    Private Function Dopisz(Of T)(ByVal Tablica() As T, ByVal Element As T) As T()
        ReDim Preserve Tablica(Tablica.Length)
        Tablica(Tablica.Length - 1) = Element
        Return Tablica
    End Function

    Public Structure Dokumenty_VAT_Class

        Private _Dokumenty() As Dokument_VAT_Class

        ''' <summary>The documents added; an empty array while nothing is added.</summary>
        Public ReadOnly Property Dokumenty_VAT As Dokument_VAT_Class()
            Get
                Return If(_Dokumenty, New Dokument_VAT_Class() {})
            End Get
        End Property

        Public Sub AddNew(ByVal Dokument As Dokument_VAT_Class)
            _Dokumenty = Dopisz(Dokumenty_VAT, Dokument)
        End Sub

    End Structure

    Public Structure Dokument_VAT_Class

        Public Enum _TypRejestru
            Zakupu = 1
            Sprzedaży = 2
        End Enum

        Public Structure Pozycja

            Public Enum _RodzajZakupu
                Towary = 1
                Uslugi = 2
            End Enum

            Public Enum _Odliczenia
                Odliczenie_100 = 1
            End Enum

            Public Brutto_Wal As Double
            Public VAT_Wal As Double
            Public Netto_Wal As Double
            Public StawkaVAT As Double
            Public StawkaVAT_Flaga As StawkaVAT_Flaga_Enum
            Public RodzajZakupu As _RodzajZakupu
            Public Odliczenia As _Odliczenia

        End Structure

        Public NrDokumentu As String
        Public DataOperacji As Date
        Public DataWystawienia As Date
        Public DataZapisu As Date
        Public DataPrawaOdliczenia As Date
        Public DataObowiazkuPodatkowego As Date
        Public Termin As Date
        Public FormaPlatnosci As String
        Public Waluta As String
        Public Rejestr As String
        Public KorektaDo As String
        Public JPK_FA As _Tak_Nie
        Public Korekta As _Tak_Nie
        Public TypRejestru As _TypRejestru
        Public RodzajTransakcji As RodzajTransakcji_Enum
        Public Podmiot As Podmiot

        Private _Pozycje() As Pozycja

        ''' <summary>The document's lines; an empty array while nothing is added.</summary>
        Public ReadOnly Property Pozycje As Pozycja()
            Get
                Return If(_Pozycje, New Pozycja() {})
            End Get
        End Property

        Public Sub Pozycje_AddNew(ByVal Poz As Pozycja)
            _Pozycje = Dopisz(Pozycje, Poz)
        End Sub

    End Structure

    Public Structure Podmiot

        Public Enum _PodmiotTyp
            Kontrahent_1 = 1
        End Enum

        ''' <summary>The width of Optima's name fields Nazwa1..3.</summary>
        Public Const Nazwa_Szerokosc As Integer = 50

        Public PodmiotTyp As _PodmiotTyp
        Public Nazwa As String
        Public Nazwa1 As String
        Public Nazwa2 As String
        Public Nazwa3 As String
        Public Nip As String
        Public Nip_Kraj As String
        Public Adres As Adresy_Class.Adres

        ''' <summary>Keeps the whole name in Nazwa and splits it into Nazwa1..3 of Optima's field width.</summary>
        Public Sub Nazwa_rozbij_na_123(ByVal Tekst As String)
            Nazwa = Tekst.Trim
            Nazwa1 = Mid(Nazwa, 1, Nazwa_Szerokosc)
            Nazwa2 = Mid(Nazwa, Nazwa_Szerokosc + 1, Nazwa_Szerokosc)
            Nazwa3 = Mid(Nazwa, 2 * Nazwa_Szerokosc + 1, Nazwa_Szerokosc)
        End Sub

        ''' <summary>A leading two-letter country code goes to Nip_Kraj, the rest to Nip; both "" when absent.</summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(ByVal Tekst As String)
            Tekst = Tekst.Trim
            If Tekst Like "[A-Za-z][A-Za-z]*" Then
                Nip_Kraj = Tekst.Substring(0, 2).ToUpper
                Nip = Tekst.Substring(2).Trim
            Else
                Nip_Kraj = ""
                Nip = Tekst
            End If
        End Sub

    End Structure

    Public Class Adresy_Class

        Public Structure Adres

            Public Enum _TypAdresu
                Glowny_1 = 1
            End Enum

            Public Ulica As String
            Public KodPocztowy As String
            Public Miasto As String
            Public Kraj As String
            Public Telefon As String
            Public Email As String
            Public TypAdresu As _TypAdresu

        End Structure

    End Class

End Module
