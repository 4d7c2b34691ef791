
''' <summary>The connection to the SQL Server of Optima's databases.</summary>
Public Module Module_JK_Tabele

    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean
    Public _Serwer As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean
    Public Connection_Baza As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand

    ''' <summary>Reads the server settings and, when working with Optima, makes sure Optima is there.
    ''' Sets Forma.Tag to True, or to False after telling the reason.</summary>
    Public Sub Ustal_Connection(ByVal Forma As Form, ByVal Optima As Boolean, ByVal Moduly As String, ByVal Komunikat As Boolean)
        _Serwer = Rejestr_Odczytaj("Serwer", False)
        _Serwer_User = Rejestr_Odczytaj("Serwer_User", False)
        _Serwer_Haslo = Rejestr_Odczytaj("Serwer_Haslo", False)
        _Serwer_Integrated_Security = Rejestr_Odczytaj("Serwer_Integrated_Security", False) <> "False"
        Forma.Tag = True
        If _Wspolpraca_Z_Optima Then
            Try
                Dim aplikacja As New CDNBase.Application
            Catch ex As Exception
                JK_Komunikat(_Tlo.Blad, _Ikona.Blad, "", "Nie można uruchomić Optimy (" & Moduly & ")||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Forma.Tag = False
            End Try
        End If
    End Sub

    ''' <summary>Records in the open company database (table JK_STAT, created when missing) that this program,
    ''' with its version, works on it, and when.</summary>
    Public Sub Tabela_STAT()
        With Tabela_WykonajPolecenie_Baza_Command
            .Parameters.Clear()
            .CommandText = "IF OBJECT_ID('dbo.JK_STAT') IS NULL CREATE TABLE dbo.JK_STAT (Program nvarchar(200), Wersja nvarchar(50), Data datetime); " & _
                           "INSERT INTO dbo.JK_STAT (Program, Wersja, Data) VALUES (@Program, @Wersja, @Data)"
            .Parameters.AddWithValue("@Program", Application.ProductName)
            .Parameters.AddWithValue("@Wersja", Application.ProductVersion)
            .Parameters.AddWithValue("@Data", Now)
            .ExecuteNonQuery()
        End With
    End Sub

End Module
