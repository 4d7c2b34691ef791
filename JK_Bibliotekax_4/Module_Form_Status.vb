''' <summary>The status window: one TreeView window, opened by the first message and left open.</summary>
Public Module Module_Form_Status

    Public Form_Status As Form
    Public Form_Status_Drzewo As TreeView

    Friend Function Okno_Status() As TreeView
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then
            Form_Status = New Form With {.Text = "Status", .ClientSize = New Size(560, 380), .ShowInTaskbar = False}
            Form_Status_Drzewo = New TreeView With {.Dock = DockStyle.Fill, .ImageList = New ImageList}
            Form_Status_Drzewo.ImageList.Images.Add(SystemIcons.Information)
            Form_Status_Drzewo.ImageList.Images.Add(SystemIcons.Error)
            Form_Status.Controls.Add(Form_Status_Drzewo)
        End If
        If Not Form_Status.Visible Then Form_Status.Show()
        Return Form_Status_Drzewo
    End Function

    ''' <summary>A text without a code adds a top-level node; "#C" (error, red), "#P" (customer note) or "#S" (detail, grey)
    ''' adds a child of the last top-level node, without the code. "|" and line breaks divide the text into lines, a node each.</summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Tekst As String, ByVal Pogrubienie As Boolean, ByVal Klucz As String, ByVal Rozwin As Boolean, ByVal Wyczysc As Boolean)
        Dim drzewo As TreeView = Okno_Status()
        Dim kod As String = If(Tekst Like "[#][CPS]*", Tekst.Substring(0, 2), "")
        Dim linie() As String = JK_Split(Tekst.Substring(kod.Length).Replace(vbCrLf, "|").Replace(vbLf, "|"), "|", StringSplitOptions.RemoveEmptyEntries)
        For Each linia As String In linie
            Dim wezel As New TreeNode(linia.Trim)
            If kod = "#C" Then wezel.ForeColor = Color.Red
            If kod = "#S" Then wezel.ForeColor = Color.Gray
            If kod = "" Or drzewo.Nodes.Count = 0 Then
                drzewo.Nodes.Add(wezel)
            Else
                drzewo.Nodes(drzewo.Nodes.Count - 1).Nodes.Add(wezel)
                wezel.Parent.Expand()
            End If
            wezel.EnsureVisible()
        Next
        Application.DoEvents()
    End Sub

End Module
