''' <summary>The EU countries: ISO code and Polish name.</summary>
Public Module JK_NIP

    Private ReadOnly Kraje_UE As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"AT", "Austria"}, {"BE", "Belgia"}, {"BG", "Bułgaria"}, {"HR", "Chorwacja"}, {"CY", "Cypr"},
        {"CZ", "Czechy"}, {"DK", "Dania"}, {"EE", "Estonia"}, {"FI", "Finlandia"}, {"FR", "Francja"},
        {"GR", "Grecja"}, {"ES", "Hiszpania"}, {"NL", "Holandia"}, {"IE", "Irlandia"}, {"LT", "Litwa"},
        {"LU", "Luksemburg"}, {"LV", "Łotwa"}, {"MT", "Malta"}, {"DE", "Niemcy"}, {"PL", "Polska"},
        {"PT", "Portugalia"}, {"RO", "Rumunia"}, {"SK", "Słowacja"}, {"SI", "Słowenia"}, {"SE", "Szwecja"},
        {"HU", "Węgry"}, {"IT", "Włochy"}}

    ''' <summary>The Polish name of an EU country, "" for any other code.</summary>
    Public Function JK_Oddaj_Kraj_UE_Nazwa(ByVal ISO As String) As String
        Dim nazwa As String = ""
        Kraje_UE.TryGetValue(ISO.Trim, nazwa)
        Return If(nazwa, "")
    End Function

    ''' <summary>The ISO code of an EU country given by its Polish name, "" for any other name.</summary>
    Public Function JK_Oddaj_Kraj_UE_ISO(ByVal Nazwa As String) As String
        For Each k As KeyValuePair(Of String, String) In Kraje_UE
            If String.Equals(k.Value, Nazwa.Trim, StringComparison.CurrentCultureIgnoreCase) Then Return k.Key
        Next
        Return ""
    End Function

End Module
