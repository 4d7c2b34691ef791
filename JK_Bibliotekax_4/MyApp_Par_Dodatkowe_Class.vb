''' <summary>
''' Keeps the list of extra settings that the options panel draws, one entry per name, each with its
''' allowed values and a default that is written to the registry when the setting is registered.
''' </summary>
Public Class MyApp_Par_Dodatkowe_Class

    Public Class Par_Dodatkowy

        Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            ComboBox
        End Enum

        Public Nazwa As String
        Public Domyslna As String
        Public Opis As String
        Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
        Public Wartosci() As String
        Public HKLM As Boolean

    End Class

    Public ReadOnly Parametry As New List(Of Par_Dodatkowy)

    ''' <summary>Registers a parameter (once per name) and stores its default when no value is stored yet.</summary>
    Public Sub AddNew(ByVal HKLM As Boolean, ByVal Nazwa As String, ByVal Domyslna As String, ByVal Opis As String, _
                      ByVal Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow, ByVal Wartosci() As String)
        ' Registering a name again replaces the earlier entry and moves it to the end of the list,
        ' so the panel then shows it last.
        Parametry.RemoveAll(Function(p) p.Nazwa = Nazwa)
        Parametry.Add(New Par_Dodatkowy With {.HKLM = HKLM, .Nazwa = Nazwa, .Domyslna = Domyslna, .Opis = Opis, .Typ = Typ, .Wartosci = Wartosci})
        ' A stored empty value counts as missing, so a setting saved as "" is replaced by the
        ' default at the next registration.
        If Rejestr_Odczytaj(Nazwa, HKLM) = "" Then Rejestr_Zapisz(Nazwa, Domyslna, HKLM)
    End Sub

End Class
