Public Module module_jk_progres

    ''' <summary>Shows the progress window, not modal, centred on the form.</summary>
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal Forma As Form, ByVal Progres As JK_Progress)
        Progres.Location = New Point(Forma.Left + (Forma.Width - Progres.Width) \ 2, Forma.Top + (Forma.Height - Progres.Height) \ 2)
        If Not Progres.Visible Then Progres.Show(Forma)
        Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(ByVal Progres As JK_Progress)
        Progres.Hide()
    End Sub

End Module
