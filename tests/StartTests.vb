''' <summary>
''' Checks a freshly shown Form1: demo title, the Sprzedaży register, the default company entry, and
''' import disabled before any file is read.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Okno_po_starcie_ma_tytul_rejestr_i_firmy()
        NaUI(Sub()
                 Using f As Form1 = Okno()
                     Assert.StartsWith("Import VAT z Amazon txt [DEMO ver.", f.Text)
                     Assert.Equal("Sprzedaży", f.ComboBox_ImportDoRejestru.Text)
                     Assert.Equal("Firma Demo;CDN_Firma_Demo", f.ComboBox_Bazy_Wielofirmowosc.Text)
                     Assert.False(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub

End Class
