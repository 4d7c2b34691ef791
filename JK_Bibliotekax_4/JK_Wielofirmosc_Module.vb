Public Module JK_Wielofirmosc_Module

    ''' <summary>Fills the form's ComboBox_Bazy_Wielofirmowosc with Optima's companies as "name;database" and selects the first.</summary>
    Public Sub JK_OPT_Wielofirmowosc(ByVal Forma As Object, ByVal Cicho As Boolean)
        Dim lista As ComboBox = Forma.ComboBox_Bazy_Wielofirmowosc
        lista.Items.Clear()
        For Each f As KeyValuePair(Of String, String) In New CDNBase.Application().Firmy
            lista.Items.Add(f.Key & ";" & f.Value)
        Next
        If lista.Items.Count > 0 Then lista.SelectedIndex = 0
    End Sub

End Module
