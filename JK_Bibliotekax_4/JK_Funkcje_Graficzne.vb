''' <summary>
''' Holds the enumerations that the message, status-tree and button code pass to each other, and a
''' helper that walks a control tree and hooks every Button it finds, at any depth, so its flat
''' border grows from 1 to 2 while the mouse is over it.
''' </summary>
Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Brak
        Blad
    End Enum

    Public Enum _Ikona
        Blad
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    Public Enum _TN_Image
        OK
        Blad
    End Enum

    ''' <summary>Gives the form's buttons a highlight while the mouse is over them.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal Forma As Control)
        For Each c As Control In Forma.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) CType(s, Button).FlatAppearance.BorderSize = 2
                AddHandler c.MouseLeave, Sub(s, e) CType(s, Button).FlatAppearance.BorderSize = 1
            End If
            ' The recursion reaches buttons inside panels and group boxes; calling this twice on
            ' one form attaches each handler twice.
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub

End Module
