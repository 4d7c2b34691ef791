''' <summary>The program's additional parameters, shown in the options panel of Form_Pusta.</summary>
Public Module JK_Module1

    Public MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class

End Module
