' Stand-in for the maker's shared library JK_Bibliotekax_4: the progress indicator shown over a
' form while it works.
Public Class JK_Progress
    Inherits Form

    Public ReadOnly Pasek As New ProgressBar

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        TopMost = True
        ClientSize = New Size(220, 24)
        Pasek.Dock = DockStyle.Fill
        Pasek.Style = ProgressBarStyle.Marquee
        Controls.Add(Pasek)
    End Sub
End Class

Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(Forma As Form, Progres As JK_Progress)
        Dim Srodek = Forma.PointToScreen(New Point(Forma.ClientSize.Width \ 2, Forma.ClientSize.Height \ 2))
        Progres.Location = New Point(Srodek.X - Progres.Width \ 2, Srodek.Y - Progres.Height \ 2)
        Progres.Show()
        Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(Progres As JK_Progress)
        Progres.Hide()
    End Sub
End Module
