Public Module Module_Form_StatusTree

    ''' <summary>Marks a node of the status window with a status, an image and a background. With Wezel Nothing and
    ''' Indeks -1 it is the last node at the given level (1 the top level, 2 the children of the last top-level node).</summary>
    Public Sub Form_StatusTree_Opis_Zmien(ByVal Status As _TN_Status, ByVal Wezel As TreeNode, ByVal Poziom As _TN_Poziom, ByVal Indeks As Integer, _
                                          ByVal Obraz As _TN_Image, ByVal Pogrubienie As Boolean, ByVal Tlo As _Tlo)
        Dim wezly As TreeNodeCollection = Okno_Status().Nodes
        For p As Integer = 2 To Poziom
            If wezly.Count = 0 Then Return
            wezly = wezly(wezly.Count - 1).Nodes
        Next
        If Wezel Is Nothing Then
            If wezly.Count = 0 Then Return
            Wezel = wezly(If(Indeks = -1, wezly.Count - 1, Indeks))
        End If
        Wezel.Text &= " - " & If(Status = _TN_Status.Wykonano, "Wykonano", "Błąd")
        Wezel.ImageIndex = If(Obraz = _TN_Image.OK, 0, 1)
        Wezel.SelectedImageIndex = Wezel.ImageIndex
        If Tlo = _Tlo.Blad Then Wezel.BackColor = Color.MistyRose
    End Sub

End Module
