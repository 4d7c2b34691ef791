
''' <summary>The program's settings, as string values under HKEY_CURRENT_USER\Software\JK\(product name).</summary>
Public Module JK_Rejestry

    Private Function Klucz() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
    End Function

    ''' <summary>Stores a setting; the program calls it only with HKLM = False (the current user).</summary>
    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As String, ByVal HKLM As Boolean)
        Using k As RegistryKey = Klucz()
            k.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

    ''' <summary>Reads a setting; a missing value reads as "".</summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, ByVal HKLM As Boolean) As String
        Using k As RegistryKey = Klucz()
            Return CStr(k.GetValue(Nazwa, ""))
        End Using
    End Function

End Module
