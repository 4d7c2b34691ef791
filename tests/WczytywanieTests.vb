''' <summary>
''' Tests reading an Amazon report into documents and the small parsers behind it: NIP splitting,
''' splitting a name into three fields, EU country lookup and date parsing. The form tests go
''' through Wczytaj and check the button text and state; the others call the helpers directly.
''' </summary>
Public Class WczytywanieTests

    <Fact>
    Public Sub Plik_trzech_faktur_daje_trzy_dokumenty()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     ' Rows with the same order number form one document, so four rows give three:
                     ' A1's two rows merge while A2 and A3 stand alone.
                     Wczytaj(f, Plik({Wiersz("A1", "Anna Nowak", "123456789", "DE", "123.00", "23.00"),
                                      Wiersz("A1", "Anna Nowak", "123456789", "DE", "61.50", "11.50"),
                                      Wiersz("A2", "Jan Kowalski", "", "PL", "123.00", "23.00", "12.30", "2.30"),
                                      Wiersz("A3", "Max Muster", "", "US", "50.00", "0.00")}))
                     Assert.Equal("Otwórz plik Amazon txt, liczba dokumentów: 3", f.Button_Wczytaj.Text)
                     Assert.True(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub Krotki_wiersz_daje_blad_dekodowania()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Komunikaty.Clear()
                     ' Cut to 40 characters the row has too few columns; reading fails with a
                     ' message and the button keeps its text without a count.
                     Wczytaj(f, Plik({Wiersz("B1", "Anna Nowak", "", "DE", "123.00", "23.00").Substring(0, 40)}))
                     Assert.Contains("Błąd dekodowania danych pliku Amazon txt", Komunikaty.Single())
                     Assert.Equal("Otwórz plik Amazon txt", f.Button_Wczytaj.Text)
                     Assert.False(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub NIP_dzieli_sie_na_kraj_i_numer()
        Dim p As Podmiot = Nothing
        ' Two leading letters become Nip_Kraj; a bare number is trimmed and gets no country, and
        ' empty input leaves both empty.
        p.NIP_rozbij_na_NIP_i_kraj("DE123456789")
        Assert.Equal({"DE", "123456789"}, {p.Nip_Kraj, p.Nip})
        p.NIP_rozbij_na_NIP_i_kraj(" 5260250274 ")
        Assert.Equal({"", "5260250274"}, {p.Nip_Kraj, p.Nip})
        p.NIP_rozbij_na_NIP_i_kraj("")
        Assert.Equal({"", ""}, {p.Nip_Kraj, p.Nip})
    End Sub

    <Fact>
    Public Sub Nazwa_dzieli_sie_na_trzy_pola()
        Dim p As Podmiot = Nothing
        Dim nazwa As String = New String("a"c, 50) & New String("b"c, 50) & "c"
        ' Nazwa keeps the whole name while Nazwa1 to Nazwa3 take 50-character pieces: 101
        ' characters give 50, 50 and 1, and a short name fills only Nazwa1.
        p.Nazwa_rozbij_na_123(nazwa)
        Assert.Equal({nazwa, New String("a"c, 50), New String("b"c, 50), "c"}, {p.Nazwa, p.Nazwa1, p.Nazwa2, p.Nazwa3})
        p.Nazwa_rozbij_na_123("Anna Nowak")
        Assert.Equal({"Anna Nowak", ""}, {p.Nazwa1, p.Nazwa2})
    End Sub

    <Fact>
    Public Sub Kraje_UE_w_obie_strony()
        ' Lookup works in both directions and accepts a lower-case code; a country outside the
        ' list, such as US or Norwegia, gives an empty string.
        Assert.Equal("Niemcy", JK_NIP.JK_Oddaj_Kraj_UE_Nazwa("DE"))
        Assert.Equal("Polska", JK_NIP.JK_Oddaj_Kraj_UE_Nazwa("pl"))
        Assert.Equal("", JK_NIP.JK_Oddaj_Kraj_UE_Nazwa("US"))
        Assert.Equal("DE", JK_NIP.JK_Oddaj_Kraj_UE_ISO("Niemcy"))
        Assert.Equal("", JK_NIP.JK_Oddaj_Kraj_UE_ISO("Norwegia"))
    End Sub

    <Fact>
    Public Sub Data_z_raportu()
        ' An empty format reads the report's yyyy-MM-dd dates; any other format is applied as
        ' given.
        Assert.Equal(New Date(2024, 3, 5), JK_Data_Parse("2024-03-05", ""))
        Assert.Equal(New Date(2024, 3, 5), JK_Data_Parse("05-03-2024", "dd-MM-yyyy"))
    End Sub

End Class
