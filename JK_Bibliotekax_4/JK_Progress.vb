''' <summary>A small window that tells the progress of a long job.</summary>
Public Class JK_Progress
    Inherits Form

    Public Label As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(260, 60)
        Controls.Add(Label)
    End Sub

End Class
