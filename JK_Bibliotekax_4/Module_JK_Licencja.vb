''' <summary>The licence state. No licence key exists: the program runs as the demo.</summary>
Public Module Module_JK_Licencja

    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_Wersja As String = "DEMO"
    Public _Licencja_WersjaNr As Integer = 0

End Module
