''' <summary>The login to Optima and its session.</summary>
Public Module JK_Module_Optima

    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession

    ''' <summary>Logs in to the company named before ";" in the combo's text with the operator and password of
    ''' the settings "Operator" (ADMIN when none is stored) and "Haslo". On a refusal tells the reason and returns False.</summary>
    Public Function JK_CDN_Logowanie_OPT(ByVal Moduly As String, ByVal Firma As ComboBox, ByVal Aplikacja As CDNBase.Application, _
                                         ByRef Login As CDNBase.Login, ByVal Cicho As Boolean, ByVal Forma As Form, ByVal Zablokuj As Boolean) As Boolean
        Dim operator_ As String = Rejestr_Odczytaj("Operator", False)
        Try
            Login = Aplikacja.Login(If(operator_ = "", "ADMIN", operator_), Rejestr_Odczytaj("Haslo", False), Firma.Text.Split(";"c)(0), Moduly)
            Return True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "", "Błąd logowania do Optimy||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Forma)
            Return False
        End Try
    End Function

    ''' <summary>Ends the login.</summary>
    Public Sub Wylogowanie(ByVal Forma As Form, ByVal Cicho As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub

End Module
