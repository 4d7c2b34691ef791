Public Class OptimaTests

    ''' <summary>
    ''' Gives a nine-digit number from 100000000 to 899999999 taken from the clock, so calls at
    ''' different ticks get different NIPs and a new customer is made.
    ''' </summary>
    Private Shared Function Nip() As String
        Return (100000000 + Now.Ticks Mod 800000000).ToString
    End Function

    Private Shared Function Status() As String
        ' Lists each root node's text followed by the texts of its direct children, one per line;
        ' grandchildren are left out, so asserted messages must sit at the first or second level.
        Return String.Join(vbLf, Form_Status_Drzewo.Nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode))).Select(Function(n) n.Text))
    End Function

    Private Shared Function Linie(ByVal wyjscie As String, ByVal poczatek As String) As String()
        ' Accepts CRLF and LF line ends and drops blank lines; the prefix "VAT " skips the element
        ' lines, which start with two spaces, while "  stawka" picks only them.
        Return wyjscie.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith(poczatek)).ToArray()
    End Function

    <Fact>
    Public Sub Import_zapisuje_VAT_i_zaklada_kontrahenta()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Dim n As String = Nip()
                     ' D1 and D2 carry the same NIP, once bare with DE in the country column and
                     ' once already prefixed, and D3 has none; D1 also fills the second gross/VAT
                     ' pair.
                     Wczytaj(f, Plik({Wiersz("D1", "Anna Nowak", n, "DE", "123.00", "23.00", "12.30", "2.30"),
                                      Wiersz("D2", "Anna Nowak", "DE" & n, "DE", "61.50", "11.50"),
                                      Wiersz("D3", "Max Muster", "", "US", "50.00", "0.00")}))
                     Dim wyjscie As String = Importuj(f)
                     ' One customer line only: D2 is matched to the customer made for D1 under DE
                     ' plus the number, the prefix is not doubled, and DE is printed as its
                     ' country name.
                     Assert.Equal({"Kontrahent: DE" & n & "; NIP DE" & n & "; Anna Nowak; Berlin; Niemcy"}, Linie(wyjscie, "Kontrahent:"))
                     Dim vat() As String = Linie(wyjscie, "VAT ")
                     Assert.Equal(3, vat.Length)
                     Assert.Contains("kontrahent DE" & n & " Anna Nowak; NIP DE" & n & "; daty 2024-03-05 2024-03-05 2024-03-05; waluta EUR; export 2; OSS DE", vat(0))
                     Assert.Contains("kontrahent DE" & n & " ", vat(1))
                     ' Without a NIP the entry goes to !NIEOKREŚLONY! but keeps the buyer's name
                     ' and an empty NIP.
                     Assert.Contains("kontrahent !NIEOKREŚLONY! Max Muster; NIP ; ", vat(2))
                     Assert.Contains("; rejestr Sprzedaży; typ 2; ", vat(2))
                     ' Net is gross less VAT and the rate is VAT over net: 123.00 - 23.00 = 100.00
                     ' at 23%, the second pair 12.30 - 2.30 = 10.00 at 23% with rodzaj 2, D2 61.50
                     ' - 11.50 = 50.00 at 23%, and D3's zero VAT gives rate 0 with flaga 1.
                     Assert.Equal({"  stawka 23; flaga 0; rodzaj 1; netto 100.00; VAT 23.00", "  stawka 23; flaga 0; rodzaj 2; netto 10.00; VAT 2.30",
                                   "  stawka 23; flaga 0; rodzaj 1; netto 50.00; VAT 11.50", "  stawka 0; flaga 1; rodzaj 1; netto 50.00; VAT 0.00"}, Linie(wyjscie, "  stawka"))
                     ' A finished import disables the button until another file is read.
                     Assert.False(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Opcja_NIEOKRESLONY_nie_zaklada_kontrahenta()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Dim n As String = Nip()
                     ' With this option the document goes to !NIEOKREŚLONY! even though it has a
                     ' NIP, and that NIP with its FR prefix still goes into the entry.
                     CType(f.Controls("RadioButton_Nieokreslony"), RadioButton).Checked = True
                     Wczytaj(f, Plik({Wiersz("E1", "Ewa Lis", n, "FR", "120.00", "20.00")}))
                     Dim wyjscie As String = Importuj(f)
                     Assert.Empty(Linie(wyjscie, "Kontrahent:"))
                     Assert.Contains("kontrahent !NIEOKREŚLONY! Ewa Lis; NIP FR" & n & ";", Linie(wyjscie, "VAT ").Single())
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Krotki_identyfikator_znajdowany_po_GLN()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     ' Both documents carry the short identifier K7 and no country; the second is
                     ' matched to the customer made for the first, so K7 is created once and used
                     ' by both.
                     Wczytaj(f, Plik({Wiersz("G1", "Sklep K7", "K7", "", "10.00", "0.00"), Wiersz("G2", "Sklep K7", "K7", "", "20.00", "0.00")}))
                     Dim wyjscie As String = Importuj(f)
                     Assert.Single(Linie(wyjscie, "Kontrahent: K7;"))
                     Assert.All(Linie(wyjscie, "VAT "), Sub(l) Assert.Contains("kontrahent K7 Sklep K7;", l))
                     Assert.Equal(2, Linie(wyjscie, "VAT ").Length)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Bledny_polski_NIP_daje_kontrahenta_z_kodem_czasu()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Form_Status_Drzewo?.Nodes.Clear()
                     Wczytaj(f, Plik({Wiersz("K1", "Piotr Zieliński", "1234567890", "PL", "123.00", "23.00"), Wiersz("K2", "Ola Mak", "1234567891", "PL", "123.00", "23.00")}))
                     Dim wyjscie As String = Importuj(f)
                     ' Substring(12) drops "Kontrahent: " and the split keeps the customer code
                     ' before the first semicolon.
                     Dim kody() As String = Linie(wyjscie, "Kontrahent: ").Select(Function(l) l.Split(";"c)(0).Substring(12)).ToArray()
                     ' Both failing NIPs get 18-digit codes, and two codes made in one import must
                     ' differ.
                     Assert.Equal(2, kody.Distinct().Count())
                     Assert.All(kody, Sub(k) Assert.Matches("^\d{18}$", k))
                     ' The second document's entry uses the second code, so the codes follow
                     ' document order.
                     Assert.Contains("kontrahent " & kody(1) & " Ola Mak;", Linie(wyjscie, "VAT ")(1))
                     ' The rejected NIP is shown with its PL prefix, and the next status line
                     ' names the code used instead.
                     Assert.Contains("Błędny NIP: PL1234567890 !" & vbLf & "Akronimem kontrahenta będzie: " & kody(0), Status())
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Ten_sam_plik_drugi_raz_to_duplikat()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Dim sciezka As String = Plik({Wiersz("H1", "Olaf Berg", "", "SE", "125.00", "25.00")})
                     ' Reading the same path twice gives the same document numbers, since Plik
                     ' fixed their prefix when writing the file.
                     Wczytaj(f, sciezka)
                     Assert.Single(Linie(Importuj(f), "VAT "))
                     Form_Status_Drzewo.Nodes.Clear()
                     Wczytaj(f, sciezka)
                     ' The second import finds the entry stored by the first with the same
                     ' document and customer, saves nothing and names the stored number.
                     Assert.Empty(Linie(Importuj(f), "VAT "))
                     Assert.Matches("Błąd generowania zapisu VAT! - duplikacja z dokumentem\(ami\): \d+", Status())
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Status_oznacza_zapisany_i_bledny_dokument()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     ' S3's second line has gross equal to VAT, a rate Optima cannot take: the document must not be saved without it.
                     Wczytaj(f, Plik({Wiersz("S1", "Olaf Berg", "", "SE", "125.00", "25.00"), Wiersz("S2", "Olaf Berg", "", "SE", "125.00", "25.00", waluta:="JPY"),
                                      Wiersz("S3", "Olaf Berg", "", "SE", "125.00", "25.00"), Wiersz("S3", "Olaf Berg", "", "SE", "10.00", "10.00")}))
                     Form_Status_Drzewo.Nodes.Clear()
                     ' Only S1 is saved: S2 in JPY and S3 both fail.
                     Assert.Single(Linie(Importuj(f), "VAT "))
                     ' Each document is a root node starting "Dokument: ", and its last child ends
                     ' with the outcome.
                     Dim dokumenty = Form_Status_Drzewo.Nodes.Cast(Of TreeNode).Where(Function(w) w.Text.StartsWith("Dokument: ")).ToArray()
                     Assert.Equal(3, dokumenty.Length)
                     Assert.EndsWith(" - Wykonano", dokumenty(0).Nodes.Cast(Of TreeNode).Last().Text)
                     Assert.EndsWith(" - Błąd", dokumenty(1).Nodes.Cast(Of TreeNode).Last().Text)
                     Assert.Contains("Błąd generowania zapisu VAT!", String.Join(vbLf, dokumenty(2).Nodes.Cast(Of TreeNode).Select(Function(w) w.Text)))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Demo_czyta_i_przenosi_najwyzej_10_dokumentow()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Dim sciezka As String = Plik(Enumerable.Range(1, 12).Select(Function(i) Wiersz("M" & i, "Olaf Berg", "", "SE", "125.00", "25.00")).ToArray())
                     Wczytaj(f, sciezka)
                     Assert.EndsWith("liczba dokumentów: 10", f.Button_Wczytaj.Text)
                     Try
                         ' Switched off only to read all twelve; the Finally puts demo mode back
                         ' even if reading fails, so later tests start in it.
                         _Czy_Wersja_Demo = False
                         Wczytaj(f, sciezka)
                     Finally
                         _Czy_Wersja_Demo = True
                     End Try
                     Assert.EndsWith("liczba dokumentów: 12", f.Button_Wczytaj.Text)
                     ' With demo mode back on, the import stops at ten even though twelve were
                     ' read, and says so in the status.
                     Assert.Equal(10, Linie(Importuj(f), "VAT ").Length)
                     Assert.Contains("Wersja DEMO przenosi max 10 dokumentów!", Status())
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Firma_odrzucona_przez_Optime_nic_nie_przenosi()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Wczytaj(f, Plik({Wiersz("N1", "Olaf Berg", "", "SE", "125.00", "25.00")}))
                     f.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = f.ComboBox_Bazy_Wielofirmowosc.Items.Add("Nieznana;CDN_Nieznana")
                     Komunikaty.Clear()
                     ' Nothing is printed; the error comes as a message closed by the timer in
                     ' Odpowiadaj, and the button stays enabled so the import can be tried again.
                     Assert.Equal("", Importuj(f))
                     Assert.Contains("Błąd logowania do Optimy", Komunikaty.Single())
                     Assert.True(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub

End Class
