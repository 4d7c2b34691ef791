' Stand-in for Optima's COM objects (CDNHeal): customers, currencies, payment forms and exchange
' rate types, kept in memory by the CDNBase stand-in. It is not Optima.

Namespace CDNHeal

    Public Class Kontrahent
        Inherits Rekord

        Public Akronim As String = ""
        Public GLN As String = ""
        Public NipE As String = ""
        Public Nazwa1 As String = ""
        Public Nazwa2 As String = ""
        Public Nazwa3 As String = ""
        Public Telefon As String = ""
        Public Email As String = ""
        Public Export As Integer
        Public Finalny As Integer
        Public Waluta As Waluta
        Public Adres As New AdresKontrahenta
        Public NumerNIP As New NumerNIP

        ''' <summary>
        ''' Only Knt_Kod, Knt_GLN and Knt_NIP can be filtered on in this stub, and any other field
        ''' throws; Optima's filter can use the other columns of the customers table too.
        ''' </summary>
        Friend Overrides Function Pole(ByVal nazwa As String) As Object
            Select Case nazwa.ToLower
                Case "knt_kod" : Return Akronim
                Case "knt_gln" : Return GLN
                Case "knt_nip" : Return NipE
            End Select
            Throw New Exception("Nieznane pole: " & nazwa)
        End Function

        Friend Overrides Function Kopia() As Rekord
            Dim k As Kontrahent = CType(MyBase.Kopia(), Kontrahent)
            k.Adres = CType(Adres.Kopia(), AdresKontrahenta)
            k.NumerNIP = New NumerNIP With {.NIPKraj = NumerNIP.NIPKraj}
            Return k
        End Function

        Friend Overrides Function Opis() As String
            Return "Kontrahent: " & Akronim & "; NIP " & NipE & "; " & Nazwa1 & Nazwa2 & Nazwa3 & "; " & Adres.Miasto & "; " & Adres.Kraj
        End Function

    End Class

    Public Class AdresKontrahenta
        Public Ulica As String = ""
        Public KodPocztowyZKreska As String = ""
        Public Miasto As String = ""
        Public Kraj As String = ""
        Friend Function Kopia() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Public Class NumerNIP

        Public NIPKraj As String = ""

        ''' <summary>0 for a Polish NIP (country "" or "PL") whose check digit is wrong, else 1.</summary>
        Public Function SprawdzNIP(ByVal Kraj As String, ByVal Nip As String) As Integer
            If Kraj <> "" And Kraj.ToUpper <> "PL" Then Return 1
            Dim cyfry As String = Nip.Replace("-", "").Replace(" ", "")
            If Not System.Text.RegularExpressions.Regex.IsMatch(cyfry, "^\d{10}$") Then Return 0
            Dim wagi() As Integer = {6, 5, 7, 2, 3, 4, 5, 6, 7}
            Dim suma As Integer = 0
            For i As Integer = 0 To 8
                suma += wagi(i) * (AscW(cyfry(i)) - 48)
            Next
            Return If(suma Mod 11 = AscW(cyfry(9)) - 48, 1, 0)
        End Function

    End Class

    Public Class Waluta
        Inherits Rekord
        Public Symbol As String = ""
        Friend Overrides Function Pole(ByVal nazwa As String) As Object
            If nazwa.ToLower = "wna_symbol" Then Return Symbol
            Throw New Exception("Nieznane pole: " & nazwa)
        End Function
    End Class

    Public Class FormaPlatnosci
        Inherits Rekord
        Public Nazwa As String = ""
        Friend Overrides Function Pole(ByVal nazwa As String) As Object
            If nazwa.ToLower = "fpl_nazwa" Then Return Me.Nazwa
            Throw New Exception("Nieznane pole: " & nazwa)
        End Function
    End Class

    Public Class TypKursuWaluty
        Inherits Rekord
        Public WkuID As Integer
        Friend Overrides Function Pole(ByVal nazwa As String) As Object
            If nazwa.ToLower = "wku_wkuid" Then Return WkuID
            Throw New Exception("Nieznane pole: " & nazwa)
        End Function
    End Class

End Namespace
