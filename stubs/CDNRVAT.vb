' Stand-in for Optima's COM objects (CDNRVAT): VAT register entries kept in memory by the
' CDNBase stand-in. It is not Optima: it has no exchange rates and computes nothing.

Namespace CDNRVAT

    Public Class VAT
        Inherits Rekord

        Public Podmiot As CDNHeal.Kontrahent
        Public NipE As String = ""
        Public Dokument As String = ""
        Public Rejestr As String = ""
        Public KodKrajuOSS As String = ""
        Public KorektaDo As String = ""
        Public PodAdres As New PodAdres
        Public JPK_FA, Typ, Export, Korekta As Integer
        Public DataZap, DataOpe, DataWys, DataObowiazkuPodatkowego, DataPrawaOdliczenia As Date
        Public FormaPlatnosci As Object
        Public Waluta, WalutaDoVAT, WalutaOSS As CDNHeal.Waluta
        Public KursL As Decimal = 1
        Public KursM As Decimal = 1
        Public ReadOnly Elementy As New VATElementy

        Friend Overrides Function Pole(ByVal nazwa As String) As Object
            Throw New Exception("Nieznane pole: " & nazwa)
        End Function

        ''' <summary>Changes nothing: the stand-in has no exchange rates.</summary>
        Public Sub PrzeliczPoZmianieWaluty(ByVal Pole As String)
        End Sub

        ''' <summary>"" or the numbers of stored entries of this company with the same document and customer code.</summary>
        Public Function SprawdzDuplikatVATEx(ByVal Tryb As Integer) As String
            Dim numery As New List(Of String)
            For Each v As VAT In Firma.Tabele("CDN.RejestryVat")
                If v.Dokument = Dokument And v.Podmiot.Akronim = Podmiot.Akronim Then numery.Add(v.Numer.ToString)
            Next
            Return String.Join(", ", numery)
        End Function

        Friend Overrides Function Opis() As String
            Dim d As String = "yyyy-MM-dd"
            Dim tekst As String = "VAT " & Numer & ": " & Firma.Nazwa & "; rejestr " & Rejestr & "; typ " & Typ & "; dokument " & Dokument & _
                "; kontrahent " & Podmiot.Akronim & " " & Podmiot.Nazwa1 & "; NIP " & NipE & "; daty " & DataWys.ToString(d) & " " & _
                DataOpe.ToString(d) & " " & DataZap.ToString(d) & "; waluta " & Waluta.Symbol & "; export " & Export & "; OSS " & KodKrajuOSS
            For Each e As VATElement In Elementy
                tekst &= vbCrLf & "  stawka " & e.Stawka.ToString(CultureInfo.InvariantCulture) & "; flaga " & e.Flaga & "; rodzaj " & e.RodzajZakupu & _
                    "; netto " & e.Netto.ToString("0.00", CultureInfo.InvariantCulture) & "; VAT " & e.VAT.ToString("0.00", CultureInfo.InvariantCulture)
            Next
            Return tekst
        End Function

    End Class

    Public Class PodAdres
        Public Dodatkowe As String = ""
    End Class

    Public Class VATElementy
        Inherits List(Of VATElement)
        Public Function AddNew() As VATElement
            Add(New VATElement)
            Return Item(Count - 1)
        End Function
    End Class

    Public Class VATElement
        Public Stawka As Decimal
        Public Flaga, Odliczenia, RodzajZakupu As Integer
        Public Netto, VAT As Decimal
    End Class

End Namespace
