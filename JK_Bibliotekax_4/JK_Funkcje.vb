
Public Module JK_Funkcje

    ''' <summary>Splits the text on the whole separator string.</summary>
    Public Function JK_Split(ByVal Tekst As String, ByVal Separator As String, ByVal Opcje As StringSplitOptions) As String()
        Return Tekst.Split(New String() {Separator}, Opcje)
    End Function

    ''' <summary>A date: with Format "" the text is parsed in the current culture, else by the format.</summary>
    Public Function JK_Data_Parse(ByVal Tekst As String, ByVal Format As String) As Date
        If Format = "" Then Return Date.Parse(Tekst.Trim, CultureInfo.CurrentCulture)
        Return Date.ParseExact(Tekst.Trim, Format, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Encodes the text (UTF-8 bytes mixed with the key, as Base64). The program calls only the encoding direction.</summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal Koduj As Boolean, ByVal Klucz As String) As String
        Dim bajty() As Byte = System.Text.Encoding.UTF8.GetBytes(Tekst)
        Dim klucz_bajty() As Byte = System.Text.Encoding.UTF8.GetBytes(Klucz & "JK")
        For i As Integer = 0 To bajty.Length - 1
            bajty(i) = bajty(i) Xor klucz_bajty(i Mod klucz_bajty.Length)
        Next
        Return Convert.ToBase64String(bajty)
    End Function

End Module
