Public Module Module_JK_Funkcje

    ''' <summary>Lets the window repaint during long loops.</summary>
    Public Sub JK_DoEvents()
        Application.DoEvents()
    End Sub

End Module
