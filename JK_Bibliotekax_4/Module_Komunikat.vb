''' <summary>
''' Builds a fixed-size dialog with at most an error icon, a text label and one button, shows it
''' modally and returns how it was closed.
''' </summary>
Public Module Module_Komunikat

    ''' <summary>A modal message: title and text (each "|" a new line), an error icon for _Ikona.Blad and one OK button.</summary>
    Public Function JK_Komunikat(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tekst As String, _
                                 ByVal Przycisk1 As String, ByVal Przycisk1_Ikona As _Button_Ikona, _
                                 ByVal Przycisk2 As String, ByVal Przycisk2_Ikona As _Button_Ikona, _
                                 ByVal Modalny As Boolean, ByVal Czas As Integer, ByVal Domyslny As DialogResult, _
                                 ByVal Pozycja As Integer, ByVal Przycisk3 As String, ByVal Przycisk3_Ikona As _Button_Ikona, _
                                 ByVal Wlasciciel As Form) As DialogResult
        ' Using disposes the dialog after it closes, because a form shown with ShowDialog is not
        ' disposed when it closes.
        Using okno As New Form With {.Text = Tytul, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen, _
                                     .ClientSize = New Size(420, 160), .MinimizeBox = False, .MaximizeBox = False}
            If Tlo = _Tlo.Blad Then okno.BackColor = Color.MistyRose
            If Ikona = _Ikona.Blad Then okno.Controls.Add(New PictureBox With {.Image = SystemIcons.Error.ToBitmap, .Location = New Point(12, 12), .Size = New Size(32, 32)})
            ' Every "|" becomes a line break; the label keeps its 352 by 100 size, so text that
            ' does not fit wraps and may be cut off.
            okno.Controls.Add(New Label With {.Text = Tekst.Replace("|", vbCrLf), .Location = New Point(56, 12), .Size = New Size(352, 100)})
            ' An empty Przycisk1 gives the caption OK, and the button's DialogResult closes the
            ' dialog with OK.
            Dim ok As New Button With {.Text = If(Przycisk1 = "", "OK", Przycisk1), .DialogResult = DialogResult.OK, .Location = New Point(170, 122)}
            okno.Controls.Add(ok)
            ' Enter presses OK; closing with the title-bar X returns DialogResult.Cancel instead.
            okno.AcceptButton = ok
            ' With Wlasciciel Nothing the dialog has no owner, but StartPosition still centres it
            ' on the screen.
            Return okno.ShowDialog(Wlasciciel)
        End Using
    End Function

End Module
