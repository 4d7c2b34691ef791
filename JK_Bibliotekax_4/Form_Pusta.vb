''' <summary>The base form: status strips at the top and bottom, and the options panel opened from "Opcje".</summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False, .SizingGrip = False}
    Public SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom, .Visible = False}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public WithEvents TSL_Opcje As New ToolStripStatusLabel With {.Text = "Opcje", .IsLink = True}
    ''' <summary>
    ''' The 60-pixel height is only the starting size; each opening of the panel sets the height
    ''' from the number of parameters.
    ''' </summary>
    Public _Form_Opcje As New Panel With {.Visible = False, .BorderStyle = BorderStyle.FixedSingle, .BackColor = SystemColors.Info, .Size = New Size(280, 60)}

    Public Sub New()
        SS_Gorny.Items.Add(TSL_Opcje)
        SS_Dolny.Items.Add(TSL_Status)
        ' Added first, the panel is at the front of the z-order, above the two status strips, so
        ' when shown it covers them instead of lying behind them.
        Controls.Add(_Form_Opcje)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    ''' <summary>Shows each registered parameter with its values set to the stored one; the same item hides the panel.</summary>
    Private Sub TSL_Opcje_Click(sender As Object, e As EventArgs) Handles TSL_Opcje.Click
        ' A click while the panel is open only closes it, so the same link toggles the panel.
        If _Form_Opcje.Visible Then _Form_Opcje.Visible = False : Return
        ' Rebuilding on every opening picks up values stored since the last opening and parameters
        ' registered later.
        _Form_Opcje.Controls.Clear()
        Dim y As Integer = 8
        For Each p As MyApp_Par_Dodatkowe_Class.Par_Dodatkowy In MyApp_Par_Dodatkowe.Parametry
            _Form_Opcje.Controls.Add(New Label With {.Text = p.Nazwa, .Location = New Point(8, y), .AutoSize = True})
            Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(8, y + 18), .Width = 260, .Tag = p}
            lista.Items.AddRange(p.Wartosci)
            ' The selection is set before the handler below is attached, so showing the stored
            ' value does not write it back to the registry.
            lista.SelectedItem = Rejestr_Odczytaj(p.Nazwa, p.HKLM)
            ' Tag carries the parameter, read late-bound, so each change stores the list's text
            ' under that parameter's name and registry flag.
            AddHandler lista.SelectedIndexChanged, Sub(s, a) Rejestr_Zapisz(CType(s, ComboBox).Tag.Nazwa, CType(s, ComboBox).Text, CType(s, ComboBox).Tag.HKLM)
            _Form_Opcje.Controls.Add(lista)
            y += 48
        Next
        ' Each parameter takes 48 pixels, with its label at y and its list 18 below; with two
        ' parameters y ends at 8 + 2 × 48 = 104 and the panel is 108 high.
        _Form_Opcje.Height = y + 4
        _Form_Opcje.Visible = True
        _Form_Opcje.BringToFront()
    End Sub

End Class
