' Reads a tab-separated sales report text file into VAT document structures, then posts each
' document as a VAT register entry through the CDN COM objects of the accounting database.
' Wczytaj_PLIK fills _Dokumenty_VAT. It groups consecutive rows that share the number in the first
' column into one document, and each row adds one or two positions. A successful load enables
' Button_Zapisz. Zapisz_PLIK logs in and calls Dodaj_Vat, which opens a session per document,
' finds or creates the customer through Dodaj_KNT or Uzyj_KNT_Nieokreslony_Local, checks for
' duplicates and saves. The demo flag caps both loading and posting, and progress goes to the
' status window and TSL_Status.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Secij
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_Form_StatusTree
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Wielofirmosc_Module
Imports JK_Bibliotekax_4.module_jk_progres

Public Class Form1

    Public GenerujDokumenty_BLAD As Boolean = False
    ''' <summary>
    ''' Progress window shown centred on the form while Wczytaj_PLIK parses rows; it is hidden again
    ''' at the end of that method's file branch.
    ''' </summary>
    Public JK_Progres As JK_Bibliotekax_4.JK_Progress = New JK_Bibliotekax_4.JK_Progress

    Dim Podmioty
    Public demo As Boolean = True

    Public _load As Boolean = True


    ''' <summary>
    ''' Shared by Dodaj_KNT and Uzyj_KNT_Nieokreslony_Local, and each of them replaces it with a
    ''' fresh session from JK_OPT_Login, so a customer object belongs to whichever of these sessions
    ''' was created last.
    ''' </summary>
    Dim sesja_KNT As CDNBase.AdoSession

    Dim liczba_faktur As Integer = 0

    ''' <summary>
    ''' Filled by Wczytaj_PLIK and consumed by Dodaj_Vat. It is cleared at the start of every load,
    ''' and Button_Zapisz stays disabled until a load finishes without error.
    ''' </summary>
    Private _Dokumenty_VAT As Dokumenty_VAT_Class = Nothing
    ''' <summary>
    ''' Working values reused while parsing rows; each is cleared before it is filled for a new
    ''' document, customer or position.
    ''' </summary>
    Dim _Dokument_VAT As Dokument_VAT_Class = Nothing
    Dim _Podmiot As Podmiot = Nothing
    Dim _Pozycja As Dokument_VAT_Class.Pozycja = Nothing

    ''' <summary>
    ''' Registers the encoding parameter that Wczytaj_PLIK reads back under the same label, with
    ''' Windows-1250 and UTF-8 as choices and UTF-8 as the default. It then sets up the database
    ''' connection before the form loads.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Kodowanie znaków <Windows-1250/UTF-8>", "UTF-8", "", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"Windows-1250", "UTF-8"})

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        '--> Przygotowanie do WPŁYW.EXE
        '--> Te dwie linijki
        Module_JK_Tabele._Wspolpraca_Z_Optima = True
        Module_JK_Tabele._Sprawdzac_Wersje = True
        ' Ustal_Connection gets the same "KB;KP" module list that Zapisz_PLIK later passes to the
        ' login call.
        Ustal_Connection(Me, True, "KB;KP", True)
        ' If the form's Tag is False after the connection setup, End stops the whole process
        ' before the form is shown.
        If Me.Tag = False Then End

    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.SS_Dolny.Visible = True
        Me.SS_Gorny.Visible = True


        ' This flag is what caps posting in Dodaj_Vat, while Wczytaj_PLIK reads _Czy_Wersja_Demo
        ' directly for its own limit.
        demo = _Czy_Wersja_Demo

        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        Me.Text = "Import VAT z Amazon txt [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"
        JK_OPT_Wielofirmowosc(Me, False)
        My.Application.DoEvents()
        ' _load turns False only after the multi-company setup and the pending events have run.
        _load = False


        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' Wczytaj_PLIK copies this text into every document's register. Only the exact text
        ' Sprzedaży gives the sales type; any other text gives the purchase type.
        ComboBox_ImportDoRejestru.Text = "Sprzedaży"

    End Sub


    '--> Dodaj kontrahenta
    '
    Function Dodaj_KNT(ByVal DokVAT As Dokument_VAT_Class) As CDNHeal.Kontrahent

        ' Creates a customer in the accounting database from the document's party and returns it,
        ' or returns the generic customer when the radio button asks for it or creation fails. The
        ' customer's code is the prefixed tax number, or the current tick count when there is none
        ' or it is invalid.
        Dim rKontrahent_KNT As CDNHeal.Kontrahent = Nothing

        ' With the generic option chosen, no lookup or creation happens; the party's details are
        ' only copied onto the generic customer.
        If RadioButton_Nieokreslony.Checked = True Then
            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
            '--> Ustal odwzorowanie z KNT-a na !NIEOKREŚLONY!
            '
            rKontrahent_KNT = Uzyj_KNT_Nieokreslony_Local(rKontrahent_KNT, DokVAT.Podmiot)
            '
            Dodaj_KNT = rKontrahent_KNT
            Exit Function
        End If


        '--> SprawdzniePoNIP
        '
        Dim NIP As String
        ' The country prefix and number are joined before any test, so prefix DE with number
        ' 123456789 gives DE123456789. NIP is empty only when both parts are empty.
        NIP = DokVAT.Podmiot.Nip_Kraj & DokVAT.Podmiot.Nip

        sesja_KNT = JK_OPT_Login.CreateSession

        '--> Sprwadzanie NIPU
        '
        Try
            sesja_KNT = JK_OPT_Login.CreateSession
            '
            Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
            rKontrahent_KNT = Podmioty.addNew
            ' Export takes the document's transaction kind, the same value Dodaj_Vat writes to the
            ' VAT entry.
            rKontrahent_KNT.Export = DokVAT.RodzajTransakcji
            '
            '--> Powiązanie rKontrahent_KNT-waluta(DokVAT.Waluta)


            If (NIP.Length > 0 And NIP.Length < 5) Then
                ' Identifiers of one to four characters, prefix included, skip validation and
                ' become both code and GLN. Prefix DE with number 12 gives DE12.
                rKontrahent_KNT.Akronim = NIP
                rKontrahent_KNT.GLN = NIP
                rKontrahent_KNT.Finalny = 0
            Else
                If NIP <> "" Then
                    '--> Sprawdzanie poprawnosci NIP-u
                    '
                    rKontrahent_KNT.Finalny = 0
                    Try
                        ' A result of 0 marks the number invalid. The code becomes the tick count
                        ' and NIP is emptied, so NipE ends up empty a few lines below.
                        If rKontrahent_KNT.NumerNIP.SprawdzNIP(DokVAT.Podmiot.Nip_Kraj, DokVAT.Podmiot.Nip) = 0 Then
                            rKontrahent_KNT.Akronim = Now.Ticks
                            Form_Status_Dodaj_Opis("#PBłędny NIP: " & NIP & " !" & "|Akronimem kontrahenta będzie: " & rKontrahent_KNT.Akronim, False, "", False, False)
                            NIP = ""
                        Else
                            rKontrahent_KNT.NipE = DokVAT.Podmiot.Nip_Kraj & DokVAT.Podmiot.Nip
                        End If
                    Catch ex As Exception
                        ' An exception from validation is swallowed; NIP stays as built and later
                        ' becomes both the code and NipE.
                        JK_Bibliotekax_4.Module_JK_Funkcje.JK_DoEvents()
                    End Try
                    '
                    rKontrahent_KNT.NumerNIP.NIPKraj = DokVAT.Podmiot.Nip_Kraj
                    If NIP <> "" Then rKontrahent_KNT.Akronim = NIP
                    rKontrahent_KNT.NipE = NIP
                Else
                    ' With neither prefix nor number, the code is the tick count. This is the only
                    ' branch that sets Finalny to 1.
                    rKontrahent_KNT.Akronim = Now.Ticks
                    rKontrahent_KNT.Finalny = 1
                End If
            End If
            '
            Dim kta_Waluta As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & Filtr_Tekst(DokVAT.Waluta) & "'")
            ' The currency is looked up through JK_OPT_Sesja, not sesja_KNT, by its symbol with
            ' quotes doubled.
            rKontrahent_KNT.Waluta = kta_Waluta
            rKontrahent_KNT.Nazwa1 = DokVAT.Podmiot.Nazwa1
            rKontrahent_KNT.Nazwa2 = DokVAT.Podmiot.Nazwa2
            rKontrahent_KNT.Nazwa3 = DokVAT.Podmiot.Nazwa3
            rKontrahent_KNT.Adres.Ulica = DokVAT.Podmiot.Adres.Ulica
            rKontrahent_KNT.Adres.KodPocztowyZKreska = DokVAT.Podmiot.Adres.KodPocztowy
            rKontrahent_KNT.Adres.Miasto = DokVAT.Podmiot.Adres.Miasto
            rKontrahent_KNT.Adres.Kraj = DokVAT.Podmiot.Adres.Kraj
            rKontrahent_KNT.Telefon = DokVAT.Podmiot.Adres.Telefon
            rKontrahent_KNT.Email = DokVAT.Podmiot.Adres.Email

            ' A failure anywhere from the session creation up to and including Save lands in the
            ' Catch below.
            sesja_KNT.Save()
            Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & DokVAT.Podmiot.Nazwa.ToString & " , NIP: " & NIP, False, "", False, False)
            ' The customer is read back by its code from sesja_KNT, so the caller gets the stored
            ' record rather than the object used for creation.
            rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Filtr_Tekst(rKontrahent_KNT.Akronim) & "'")

        Catch ex As Exception

            ' The failure is logged, and the generic customer, carrying this party's details, is
            ' returned instead.
            Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & DokVAT.Podmiot.Nazwa.ToString & " , NIP: " & NIP & _
                                   "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
            '--> Ustal odwzorowanie z KNT-a na !NIEOKREŚLONY!
            '
            rKontrahent_KNT = Uzyj_KNT_Nieokreslony_Local(rKontrahent_KNT, DokVAT.Podmiot)
            '
        End Try

        Dodaj_KNT = rKontrahent_KNT

    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted filter string; Nothing gives an
    ''' empty string. O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function Filtr_Tekst(ByVal wartosc As String) As String
        If wartosc Is Nothing Then Return ""
        Return wartosc.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Brackets LIKE wildcards so they match literally, then doubles quotes. The opening bracket is
    ''' replaced first, so the brackets added around % and _ are not escaped again; A_1% becomes
    ''' A[_]1[%].
    ''' </summary>
    Private Shared Function Filtr_Like(ByVal wartosc As String) As String
        If wartosc Is Nothing Then Return ""
        Return Filtr_Tekst(wartosc.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]"))
    End Function

    ''' <summary>
    ''' Fetches the customer with code !NIEOKREŚLONY! through a new sesja_KNT, ignoring the object
    ''' passed in, and copies the party's name, address, phone and email onto it. This method calls
    ''' no Save.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony_Local(ByVal rKontrahent_KNT As CDNHeal.Kontrahent, _
                                                 ByVal Podmiot As Podmiot) As CDNHeal.Kontrahent

        sesja_KNT = JK_OPT_Login.CreateSession
        Dim Akronim_Nieokreslony As String = "!NIEOKREŚLONY!"
        rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Akronim_Nieokreslony & "'")

        '--> Sprawdzanie NIP-u
        '
        If Podmiot.Nip.Trim <> "" Then
            Try
                ' A valid number sets NipE. An invalid number or an exception only logs that the
                ' number is skipped, and NipE keeps the value fetched.
                If rKontrahent_KNT.NumerNIP.SprawdzNIP(Podmiot.Nip_Kraj, Podmiot.Nip) = 0 Then
                    Form_Status_Dodaj_Opis("#PBłędny NIP: " & Podmiot.Nip_Kraj & Podmiot.Nip & _
                                           " !" & "||Pomijam NIP w dokumencie!", False, "", False, False)
                Else
                    rKontrahent_KNT.NipE = Podmiot.Nip_Kraj & Podmiot.Nip
                End If
            Catch ex As Exception
                Form_Status_Dodaj_Opis("#PBłędny NIP: " & Podmiot.Nip_Kraj & Podmiot.Nip & _
                                       " !" & "||Pomijam NIP w dokumencie!", False, "", False, False)
            End Try
        End If
        '
        rKontrahent_KNT.Nazwa1 = Podmiot.Nazwa1
        rKontrahent_KNT.Nazwa2 = Podmiot.Nazwa2
        rKontrahent_KNT.Nazwa3 = Podmiot.Nazwa3
        rKontrahent_KNT.Adres.Ulica = Podmiot.Adres.Ulica
        rKontrahent_KNT.Adres.KodPocztowyZKreska = Podmiot.Adres.KodPocztowy
        rKontrahent_KNT.Adres.Miasto = Podmiot.Adres.Miasto
        rKontrahent_KNT.Adres.Kraj = Podmiot.Adres.Kraj
        rKontrahent_KNT.Telefon = Podmiot.Adres.Telefon
        rKontrahent_KNT.Email = Podmiot.Adres.Email
        Uzyj_KNT_Nieokreslony_Local = rKontrahent_KNT
        '
    End Function


    ''' <summary>
    ''' Posts every loaded document as a VAT entry, one session per document. The sequence for each
    ''' is: resolve the customer, fill header, dates, currency and positions, then check for
    ''' duplicates and save. A failing document is logged and the loop moves on. It needs
    ''' JK_OPT_Login from the login in Zapisz_PLIK.
    ''' </summary>
    Sub Dodaj_Vat()

        '--> Tu następuje dodanie rejestru VAT
        '-->

        Dim ktoryelement As Integer = 0

        ' With no documents, the loop and the logout are skipped and only the final status text is
        ' set.
        If _Dokumenty_VAT.Dokumenty_VAT.Length > 0 Then

            liczba_faktur = _Dokumenty_VAT.Dokumenty_VAT.Length
            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & liczba_faktur, False, "", False, False)
            If demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            For Each vat As Dokument_VAT_Class In _Dokumenty_VAT.Dokumenty_VAT

                ' The running count feeds both the status text and the ten-document demo cap
                ' below.
                ktoryelement += 1
                Form_Status_Dodaj_Opis("Generuję zapisy vat dla kontrahenta: " & vat.Podmiot.Nazwa & vbCrLf & "Dokument: " & vat.NrDokumentu, False, "", False, False)
                TSL_Status.Text = "(" & ktoryelement & " z " & liczba_faktur & ") " & "Generuję zapisy vat dla kontrahenta: " & vat.Podmiot.Nazwa & vbCrLf & "Dokument: " & vat.NrDokumentu
                My.Application.DoEvents()

                Try

                    '--> Jeden dokument -> jedna sesja
                    '--> Optima na OsA i tak dung 5 sekund pobiera logowanie
                    '
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    ' Each document is saved or abandoned in its own session, so an error stops
                    ' only the current document.
                    Dim rVat As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew
                    Dim kta_KNT As CDNHeal.Kontrahent = Nothing

                    Try
                        ' An empty tax number or "BRAK" goes straight to the generic customer.
                        ' Identifiers of 1–4 characters are searched by GLN with their country
                        ' prefix, because Dodaj_KNT stores short identifiers there that way.
                        ' Longer ones are matched as a substring of Knt_Nip. Any exception from
                        ' the lookup sends the document to Dodaj_KNT.
                        If vat.Podmiot.Nip <> "" And vat.Podmiot.Nip.ToUpper <> "BRAK" Then
                            If vat.Podmiot.Nip.Length > 0 And vat.Podmiot.Nip.Length < 5 Then
                                kta_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_GLN='" & Filtr_Tekst(vat.Podmiot.Nip_Kraj & vat.Podmiot.Nip) & "'")
                            Else
                                kta_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip like '%" & Filtr_Like(vat.Podmiot.Nip) & "%'")
                            End If
                        Else
                            kta_KNT = Uzyj_KNT_Nieokreslony_Local(kta_KNT, vat.Podmiot)
                        End If
                    Catch ex As Exception
                        ' Dodaj_KNT falls back to the generic customer itself when its creation
                        ' fails.
                        kta_KNT = Dodaj_KNT(vat)
                    End Try

                    rVat.Podmiot = kta_KNT
                    ' NipE is copied only when longer than five characters, so short identifiers
                    ' and empty numbers leave the entry's own value.
                    If kta_KNT.NipE.Length > 5 Then rVat.NipE = kta_KNT.NipE
                    rVat.PodAdres.Dodatkowe = vat.Podmiot.Adres.Email
                    rVat.JPK_FA = vat.JPK_FA
                    rVat.Dokument = vat.NrDokumentu
                    rVat.Typ = vat.TypRejestru
                    rVat.Rejestr = vat.Rejestr
                    Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & rVat.Rejestr, False, "", False, False)
                    rVat.DataZap = vat.DataZapisu

                    ' For a sales entry only the operation and issue dates are set. Other types
                    ' also get the tax obligation and deduction dates.
                    If vat.TypRejestru = Dokument_VAT_Class._TypRejestru.Sprzedaży Then
                        rVat.DataOpe = vat.DataOperacji
                        rVat.DataWys = vat.DataWystawienia

                    Else
                        rVat.DataOpe = vat.DataOperacji
                        rVat.DataWys = vat.DataWystawienia
                        rVat.DataObowiazkuPodatkowego = vat.DataObowiazkuPodatkowego
                        rVat.DataPrawaOdliczenia = vat.DataPrawaOdliczenia
                    End If

                    ' The payment form is found by name; Wczytaj_PLIK always sets przelew.
                    rVat.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & Filtr_Tekst(vat.FormaPlatnosci) & "'")

                    Dim kta_Waluta As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & Filtr_Tekst(vat.Waluta) & "'")
                    rVat.Waluta = kta_Waluta
                    ' One currency object fills the document, VAT and OSS currency fields alike.
                    rVat.WalutaDoVAT = kta_Waluta
                    rVat.WalutaOSS = kta_Waluta

                    rVat.KodKrajuOSS = vat.Podmiot.Nip_Kraj
                    ' Without a prefix, a triangular transaction takes its OSS country from the
                    ' address country; for example, an address in Germany yields that country's EU
                    ' ISO code.
                    If vat.Podmiot.Nip_Kraj = "" And vat.RodzajTransakcji = RodzajTransakcji_Enum.TrojstronnaUproszczona Then rVat.KodKrajuOSS = JK_NIP.JK_Oddaj_Kraj_UE_ISO(vat.Podmiot.Adres.Kraj)

                    rVat.Export = vat.RodzajTransakcji
                    ' The recalculation runs after currency and payment form are set and before
                    ' any position is added.
                    rVat.PrzeliczPoZmianieWaluty("FormaPlatnosci")
                    Dim kta_TypyKursowWalut = JK_OPT_Sesja.CreateObject("CDN.TypyKursowWalut").item("Wku_WkuID = 1")
                    Dim rVatKursL As String = rVat.KursL
                    Dim rVatKursM As String = rVat.KursM

                    Try
                        ' Correction fields are set only for documents marked as corrections; an
                        ' exception here is ignored and posting goes on.
                        If vat.Korekta = _Tak_Nie.Tak Then
                            rVat.Korekta = 1
                            rVat.KorektaDo = vat.KorektaDo
                        End If
                    Catch ex As Exception

                    End Try


                    '
                    '--> Dodaj elementy VAT-owskie.
                    '
                    For Each kt As Dokument_VAT_Class.Pozycja In vat.Pozycje

                        Try
                            ' Each parsed position becomes one VAT element with its rate, flag,
                            ' deduction, purchase kind and currency amounts.
                            Dim rVat_Element As CDNRVAT.VATElement = rVat.Elementy.AddNew
                            rVat_Element.Stawka = kt.StawkaVAT
                            rVat_Element.Flaga = kt.StawkaVAT_Flaga
                            rVat_Element.Odliczenia = kt.Odliczenia
                            rVat_Element.RodzajZakupu = kt.RodzajZakupu

                            If vat.Waluta <> "PLN" And vat.Waluta <> "" Then
                                rVat_Element.Netto = CDec(kt.Netto_Wal)
                                rVat_Element.VAT = CDec(kt.VAT_Wal)
                            Else
                                rVat_Element.Netto = CDec(kt.Netto_Wal)
                                rVat_Element.VAT = CDec(kt.VAT_Wal)
                            End If
                        Catch ex As Exception
                            JK_Bibliotekax_4.Module_JK_Funkcje.JK_DoEvents()
                            ' Rethrowing sends the error to the outer Catch, so Save is never
                            ' reached for this document.
                            Throw
                        End Try
                    Next

                    ' An empty result means no duplicate was found; only then is the session saved
                    ' and the tree node marked done.
                    Dim wynik_sprawdzania As String = rVat.SprawdzDuplikatVATEx(0)
                    If wynik_sprawdzania = "" Then
                        JK_OPT_Sesja.Save()
                        Form_StatusTree_Opis_Zmien(JK_TreeView._TN_Status.Wykonano, Nothing, JK_TreeView._TN_Poziom._2, -1, JK_Funkcje_Graficzne._TN_Image.OK, False, JK_Funkcje_Graficzne._Tlo.Brak)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & _
                                               "- duplikacja z dokumentem(ami): " & wynik_sprawdzania, False, "", False, False)
                    End If

                Catch ex As Exception

                    ' The tree node is marked as failed only when there is an inner exception;
                    ' otherwise the message is just logged.
                    If IsNothing(ex.InnerException) = False Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & _
                                               ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                        Form_StatusTree_Opis_Zmien(JK_TreeView._TN_Status.Blad, Nothing, JK_TreeView._TN_Poziom._2, -1, JK_Funkcje_Graficzne._TN_Image.Blad, False, JK_Funkcje_Graficzne._Tlo.Blad)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message, False, "", False, False)
                    End If

                End Try

                demo = _Czy_Wersja_Demo

                ' The check runs after the document is handled, so demo mode posts at most ten
                ' documents, counting failed ones.
                If ktoryelement >= 10 And demo = True Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                    Exit For
                End If

            Next

            ' Logout happens once, after all documents.
            Wylogowanie(Nothing, False)
            My.Application.DoEvents()

        End If

        TSL_Status.Visible = True
        TSL_Status.Text = "Koniec generowania."

    End Sub

    ''' <summary>
    ''' Lets the user pick a file, decodes it with the configured encoding and builds
    ''' _Dokumenty_VAT. Button_Zapisz is enabled only when parsing succeeds; any error shows a
    ''' message and leaves it disabled.
    ''' </summary>
    Private Sub Wczytaj_PLIK()

        Button_Wczytaj.Text = "Otwórz plik Amazon txt"
        _Dokumenty_VAT = Nothing
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Plik Amazon TXT|*.txt"
        ' The preset name stays unchanged when the dialog is cancelled, which is how cancelling is
        ' detected below.
        OpenFileDialog1.FileName = "*.txt"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()


        '--> Tu nastąpi wczytanie pliku txt
        '
        If OpenFileDialog1.FileName <> "*.txt" Then

            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            Dim txt As String = ""
            Try

                ' The encoding name comes from the parameter registered in the constructor.
                Dim kodowanie As System.Text.Encoding = System.Text.Encoding.GetEncoding(Rejestr_Odczytaj("Kodowanie znaków <Windows-1250/UTF-8>", False))

                ' Passing True lets a byte order mark in the file override the configured
                ' encoding.
                Dim myStreamReader As New System.IO.StreamReader(OpenFileDialog1.FileName, kodowanie, True)
                txt = myStreamReader.ReadToEnd
                myStreamReader.Close()

                Try

                    '--> Dzielienie wczytanego pliku do Tablicy wierszy
                    '
                    Dim Wiersze() As String = JK_Split(txt, vbCrLf, StringSplitOptions.RemoveEmptyEntries)
                    Dim Cele() As String = {}
                    Dim Nr_Faktury As String = ""
                    Dim StawkaVAT As Double = 0
                    Dim JestDokument As Boolean = False

                    _Dokument_VAT = Nothing
                    ' Starting at 1 skips the header row; empty lines were removed by the split.
                    For wie As Integer = 1 To Wiersze.Length - 1

                        JK_Progres.Label.Text = "Wczytywanie pozycji: " & wie
                        ' Rows use fixed columns: 0 number, 2 date, 4 email, 11 currency, 12–15
                        ' amounts, 17 name, 18–25 address and phone, 40 tax number, 41 country
                        ' code.
                        Cele = Wiersze(wie).Split(ControlChars.Tab)

                        If Nr_Faktury <> Cele(0) Then
                            Nr_Faktury = Cele(0)
                            ' A change of number closes the previous document. In demo mode,
                            ' loading stops at the first new document past data row 10. Only
                            ' adjacent rows are grouped, so a number that reappears later starts a
                            ' separate document.
                            If JestDokument = True Then _Dokumenty_VAT.AddNew(_Dokument_VAT) : JestDokument = False
                            '--> Sprawdzanie demo wersji
                            '
                            If _Czy_Wersja_Demo = True Then If wie > 10 Then Exit For

                            _Dokument_VAT = Nothing
                            JestDokument = True

                        End If

                        JK_DoEvents()
                        ' Header fields are rewritten on every row of a document, so the last
                        ' row's values stand.
                        _Dokument_VAT.NrDokumentu = Cele(0)
                        ' The one date column feeds the operation, issue, entry and deduction
                        ' dates and the due date.
                        _Dokument_VAT.DataOperacji = JK_Data_Parse(Cele(2), "")
                        _Dokument_VAT.DataWystawienia = JK_Data_Parse(Cele(2), "")
                        _Dokument_VAT.DataZapisu = JK_Data_Parse(Cele(2), "")
                        _Dokument_VAT.DataPrawaOdliczenia = JK_Data_Parse(Cele(2), "")
                        _Dokument_VAT.FormaPlatnosci = "przelew"
                        _Dokument_VAT.JPK_FA = _Tak_Nie.Tak
                        '
                        _Podmiot = Nothing
                        _Podmiot.PodmiotTyp = Podmiot._PodmiotTyp.Kontrahent_1
                        _Podmiot.Nazwa_rozbij_na_123(Cele(17))
                        ' The prefix is added only if the number doesn't already start with it:
                        ' country DE with 123 gives DE123, and DE123 stays DE123.
                        _Podmiot.NIP_rozbij_na_NIP_i_kraj(IIf(Mid(Cele(40), 1, 2) = Cele(41), Cele(40), Cele(41) & Cele(40)))
                        '
                        Dim _Adres As Adresy_Class.Adres = Nothing
                        _Adres.Email = Cele(4)
                        _Adres.KodPocztowy = Cele(23)
                        _Adres.Kraj = JK_NIP.JK_Oddaj_Kraj_UE_Nazwa(Cele(24))
                        _Adres.Miasto = Cele(21)
                        _Adres.Ulica = (Cele(18) & " " & Cele(19) & " " & Cele(20)).Trim
                        _Adres.Telefon = Cele(25)
                        _Adres.TypAdresu = Adresy_Class.Adres._TypAdresu.Glowny_1
                        _Podmiot.Adres = _Adres

                        _Dokument_VAT.Podmiot = _Podmiot
                        '
                        '--> VAT-owski typ transakcji.
                        '
                        If _Adres.Kraj <> "PL" And _Adres.Kraj.ToUpper <> "POLSKA" Then

                            ' Outside Poland, a country that the EU lookup names gives
                            ' TrojstronnaUproszczona; an empty lookup result gives
                            ' WewnątrzwspólnotowaDostawaTowarow.
                            If JK_NIP.JK_Oddaj_Kraj_UE_Nazwa(Cele(24)) <> "" Then
                                _Dokument_VAT.RodzajTransakcji = RodzajTransakcji_Enum.TrojstronnaUproszczona
                            Else
                                _Dokument_VAT.RodzajTransakcji = RodzajTransakcji_Enum.WewnątrzwspólnotowaDostawaTowarow
                            End If

                        Else
                            _Dokument_VAT.RodzajTransakcji = RodzajTransakcji_Enum.Krajowe
                        End If
                        '
                        _Dokument_VAT.Rejestr = ComboBox_ImportDoRejestru.Text
                        If ComboBox_ImportDoRejestru.Text = "Sprzedaży" Then
                            _Dokument_VAT.TypRejestru = Dokument_VAT_Class._TypRejestru.Sprzedaży
                        Else
                            _Dokument_VAT.TypRejestru = Dokument_VAT_Class._TypRejestru.Zakupu
                        End If

                        _Dokument_VAT.Termin = JK_Data_Parse(Cele(2), "")
                        _Dokument_VAT.Waluta = Cele(11)

                        ' The rate is VAT over net, rounded to a whole number with ties to even.
                        ' Gross 123 and VAT 23 give 23*100/100 = 23.
                        StawkaVAT = Math.Round(CDbl((Cele(13) & "").Replace(".", ",")) * 100 / (CDbl((Cele(12) & "").Replace(".", ",")) - CDbl((Cele(13) & "").Replace(".", ","))), 0, MidpointRounding.ToEven)

                        _Pozycja = Nothing
                        ' Dots become commas before CDbl, which parses with the current culture.
                        _Pozycja.Brutto_Wal = CDbl((Cele(12) & "").Replace(".", ","))
                        _Pozycja.VAT_Wal = CDbl((Cele(13) & "").Replace(".", ","))
                        _Pozycja.Netto_Wal = _Pozycja.Brutto_Wal - _Pozycja.VAT_Wal
                        _Pozycja.StawkaVAT = StawkaVAT

                        ' A zero rate on an intra-community delivery gets the NPD flag; any other
                        ' case is taxed.
                        If _Pozycja.StawkaVAT = 0 And _Dokument_VAT.RodzajTransakcji = RodzajTransakcji_Enum.WewnątrzwspólnotowaDostawaTowarow Then
                            _Pozycja.StawkaVAT_Flaga = StawkaVAT_Flaga_Enum.NPD
                        Else
                            _Pozycja.StawkaVAT_Flaga = StawkaVAT_Flaga_Enum.Opodatkowanie
                        End If

                        _Pozycja.RodzajZakupu = Dokument_VAT_Class.Pozycja._RodzajZakupu.Towary
                        _Pozycja.Odliczenia = Dokument_VAT_Class.Pozycja._Odliczenia.Odliczenie_100
                        '
                        '--> Dodaj pozycję
                        '
                        _Dokument_VAT.Pozycje_AddNew(_Pozycja)

                        ' A positive amount in column 14 adds a second, service position from
                        ' columns 14 and 15.
                        If CDbl((Cele(14) & "").Replace(".", ",")) > 0 Then

                            _Pozycja = Nothing
                            _Pozycja.Brutto_Wal = CDbl((Cele(14) & "").Replace(".", ","))
                            _Pozycja.VAT_Wal = CDbl((Cele(15) & "").Replace(".", ","))
                            _Pozycja.Netto_Wal = _Pozycja.Brutto_Wal - _Pozycja.VAT_Wal
                            ' This rate keeps two decimals, rounded away from zero. Gross 4.92 and
                            ' VAT 0.92 give net 4.00 and rate 23.
                            _Pozycja.StawkaVAT = Math.Round(((_Pozycja.VAT_Wal * 100) / _Pozycja.Netto_Wal), 2, MidpointRounding.AwayFromZero)

                            If _Pozycja.StawkaVAT = 0 And _Dokument_VAT.RodzajTransakcji = RodzajTransakcji_Enum.WewnątrzwspólnotowaDostawaTowarow Then
                                _Pozycja.StawkaVAT_Flaga = StawkaVAT_Flaga_Enum.NPD
                            Else
                                _Pozycja.StawkaVAT_Flaga = StawkaVAT_Flaga_Enum.Opodatkowanie
                            End If

                            _Pozycja.RodzajZakupu = Dokument_VAT_Class.Pozycja._RodzajZakupu.Uslugi
                            _Pozycja.Odliczenia = Dokument_VAT_Class.Pozycja._Odliczenia.Odliczenie_100
                            '
                            '--> Dodaj pozycję
                            '
                            _Dokument_VAT.Pozycje_AddNew(_Pozycja)


                        End If

                        JK_DoEvents()

                    Next wie

                    ' The last document has no following number change, so it is added here.
                    If JestDokument = True Then _Dokumenty_VAT.AddNew(_Dokument_VAT)

                    Button_Wczytaj.Text = "Otwórz plik Amazon txt, liczba dokumentów: " & _Dokumenty_VAT.Dokumenty_VAT.Length
                    Button_Zapisz.Refresh()
                    Button_Zapisz.Enabled = True

                Catch ex As Exception

                    ' Decoding errors, such as a short row or an unparsable amount, hide the
                    ' progress, show the message and restore the caption.
                    JK_Progres_Ukryj(JK_Progres)
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "", "Błąd dekodowania danych pliku Amazon txt" & "||" & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Button_Wczytaj.Text = "Otwórz plik Amazon txt"

                End Try

            Catch ex As Exception

                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "", "Błąd odczytu pliku Amazon txt" & "||" & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Button_Wczytaj.Text = "Otwórz plik Amazon txt"

            End Try

            ' This runs after either Catch too; hiding an already hidden window is repeated.
            JK_Progres_Ukryj(JK_Progres)

        End If

    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click

        '--> Wczytaj zawartość pliku
        Wczytaj_PLIK()

    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Zapisz_PLIK()

    End Sub

    ''' <summary>
    ''' Logs in to the company chosen in ComboBox_Bazy_Wielofirmowosc; only on success are the
    ''' documents posted.
    ''' </summary>
    Private Sub Zapisz_PLIK()

        If JK_CDN_Logowanie_OPT("KB;KP", ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, JK_OPT_Login, False, Nothing, False) = True Then
            '--> Wygenruj dokumenty

            '--> Przygotuj eksport
            '
            Dodaj_Vat()

            ' The loaded set can be posted again only after reloading the file, which enables the
            ' button anew.
            Button_Zapisz.Enabled = False
        End If

    End Sub

    Private Sub ComboBox_Bazy_Wielofirmowosc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged

        '' -->
        '' --> Przeniesione aby odswiezyc baze glowna firmy która jest wybrana
        '' -->

        If Module_JK_Licencja._Licencja_WersjaNr > 1 Then
            ' The text after the first semicolon is the database name, so Shop;ShopDb connects to
            ' ShopDb.
            Dim IDent() As String = ComboBox_Bazy_Wielofirmowosc.Text.Split(";")
            Dim conString As String = "Data Source=" & _Serwer & ";Initial Catalog=" & _
                IDent(1) & ";" & _
                IIf(_Serwer_Integrated_Security = True, "Integrated Security=True", "user id=" & _Serwer_User & ";" & "password=" & _Serwer_Haslo & "").ToString
            Try
                ' A failure closing the old connection is ignored so the new one can still be
                ' opened.
                Module_JK_Tabele.Connection_Baza.Close()
            Catch

            End Try
            Module_JK_Tabele.Connection_Baza = New System.Data.SqlClient.SqlConnection(conString)
            Module_JK_Tabele.Connection_Baza.Open()
            Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command = New System.Data.SqlClient.SqlCommand
            Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.Connection = Module_JK_Tabele.Connection_Baza
            Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text

            ' Tabela_STAT runs only after the command is bound to the new connection.
            Module_JK_Tabele.Tabela_STAT()
        End If

    End Sub

End Class
