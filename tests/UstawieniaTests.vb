''' <summary>
''' Tests settings and status helpers: the encoding option set through the options panel and read
''' back with Rejestr_Odczytaj, the defaulting done by MyApp_Par_Dodatkowe.AddNew, and how
''' Form_Status_Dodaj_Opis turns coded text into status tree nodes. Stored values outlive a single
''' test, so the encoding test sets UTF-8 again in a Finally.
''' </summary>
Public Class UstawieniaTests

    Private Const Kodowanie As String = "Kodowanie znaków <Windows-1250/UTF-8>"

    <Fact>
    Public Sub Kodowanie_wybrane_w_opcjach_czyta_plik_Windows_1250()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Dim wybierz = Sub(wartosc As String)
                                       ' The first click opens the options panel and the second
                                       ' closes it; the combo box is found by the Nazwa of the
                                       ' parameter in its Tag, and the next assert checks the
                                       ' value is stored once both clicks are done.
                                       f.TSL_Opcje.PerformClick()
                                       f._Form_Opcje.Controls.OfType(Of ComboBox).Single(Function(c) c.Tag.Nazwa = Kodowanie).SelectedItem = wartosc
                                       f.TSL_Opcje.PerformClick()
                                   End Sub
                     Try
                         wybierz("Windows-1250")
                         Assert.Equal("Windows-1250", Rejestr_Odczytaj(Kodowanie, False))
                         ' The file is written in Windows-1250, so the Polish letters come back
                         ' intact only if reading uses the chosen encoding.
                         Wczytaj(f, Plik({Wiersz("C1", "Zażółć Gęślą Jaźń", "", "PL", "123.00", "23.00")}, Text.Encoding.GetEncoding("Windows-1250")))
                         ' The parsed documents are taken from the form's private field through
                         ' reflection.
                         Dim dokumenty As Dokumenty_VAT_Class = GetType(Form1).GetField("_Dokumenty_VAT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                         Assert.Equal("Zażółć Gęślą Jaźń", dokumenty.Dokumenty_VAT.Single().Podmiot.Nazwa)
                     Finally
                         wybierz("UTF-8")
                     End Try
                     Assert.Equal("UTF-8", Rejestr_Odczytaj(Kodowanie, False))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub AddNew_zapisuje_domyslna_tylko_gdy_brak_wartosci()
        Dim nazwa As String = "Test AddNew"
        ' Emptied first so AddNew finds no value and stores its default A; the second call, made
        ' after B is stored, must leave B.
        Rejestr_Zapisz(nazwa, "", False)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, nazwa, "A", "", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"A", "B"})
        Assert.Equal("A", Rejestr_Odczytaj(nazwa, False))
        Rejestr_Zapisz(nazwa, "B", False)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, nazwa, "A", "", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"A", "B"})
        Assert.Equal("B", Rejestr_Odczytaj(nazwa, False))
        ' Two AddNew calls with one name still leave a single parameter of that name.
        Assert.Single(JK_Module1.MyApp_Par_Dodatkowe.Parametry, Function(p) p.Nazwa = nazwa)
    End Sub

    <Fact>
    Public Sub Linie_statusu_wedlug_kodu_i_poziomu()
        NaUI(Sub()
                 ' Text with no leading code starts a new root node; #S and #C lines become
                 ' children of the last root, drawn gray and red, with the code removed.
                 Form_Status_Dodaj_Opis("Dokument 1", False, "", False, False)
                 Form_Status_Dodaj_Opis("#SSzczegół", False, "", False, False)
                 ' Both | and CRLF split the text into separate child nodes, giving three children
                 ' here.
                 Form_Status_Dodaj_Opis("#CBłąd|drugi wiersz" & vbCrLf & "trzeci", False, "", False, False)
                 ' With index -1 this marks the last node at level 2 as an error: it gets the " -
                 ' Błąd" suffix and the MistyRose background.
                 Form_StatusTree_Opis_Zmien(JK_TreeView._TN_Status.Blad, Nothing, JK_TreeView._TN_Poziom._2, -1, JK_Funkcje_Graficzne._TN_Image.Blad, False, JK_Funkcje_Graficzne._Tlo.Blad)
                 Dim ostatni As TreeNode = Form_Status_Drzewo.Nodes(Form_Status_Drzewo.Nodes.Count - 1)
                 Assert.Equal("Dokument 1", ostatni.Text)
                 Assert.Equal({"Szczegół", "Błąd", "drugi wiersz", "trzeci - Błąd"}, ostatni.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                 Assert.Equal({Drawing.Color.Gray, Drawing.Color.Red}, {ostatni.Nodes(0).ForeColor, ostatni.Nodes(1).ForeColor})
                 Assert.Equal(Drawing.Color.MistyRose, ostatni.Nodes(3).BackColor)
             End Sub)
    End Sub

End Class
