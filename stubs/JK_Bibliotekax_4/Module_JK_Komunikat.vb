' Stand-in for the maker's shared library JK_Bibliotekax_4: the modal message window.
Public Module Module_JK_Komunikat
    Public Const _Tlo_System As Integer = 0
    Public Const _Ikona_Brak As Integer = 0
    Public Const _Ikona_Informacja As Integer = 1
    Public Const _Ikona_Błąd As Integer = 2
    Public Const _Button_Ikona_Brak As Integer = 0
    Public Const _Button_Ikona_OK As Integer = 1

    ''' <summary>
    ''' Shows Tekst ("|" starts a new line) under the title Tytul with the icon Ikona and an OK
    ''' button, and waits until the user closes it.
    ''' </summary>
    Public Function JK_Komunikat(Tlo As Integer, Ikona As Integer, Tytul As String, Tekst As String,
                                 Przycisk1_Tekst As String, Przycisk1_Ikona As Integer,
                                 Przycisk2_Tekst As String, Przycisk2_Ikona As Integer,
                                 Dzwiek As Boolean, Czas As Integer, Domyslny As DialogResult, Szerokosc As Integer,
                                 Przycisk3_Tekst As String, Przycisk3_Ikona As Integer, Wlasciciel As Form) As DialogResult
        Using Okno As New Form, Etykieta As New Label, Obraz As New PictureBox, OK As New Button
            Okno.Text = If(Tytul = "", Application.ProductName, Tytul)
            Okno.FormBorderStyle = FormBorderStyle.FixedDialog
            Okno.StartPosition = FormStartPosition.CenterScreen
            Okno.ClientSize = New Size(420, 160)
            Select Case Ikona
                Case _Ikona_Błąd
                    Obraz.Image = SystemIcons.Error.ToBitmap
                Case _Ikona_Informacja
                    Obraz.Image = SystemIcons.Information.ToBitmap
            End Select
            Obraz.SetBounds(10, 10, 32, 32)
            Etykieta.Name = "Tekst"
            Etykieta.Text = Tekst.Replace("|", vbCrLf)
            Etykieta.SetBounds(52, 10, 358, 100)
            OK.Text = If(Przycisk1_Tekst = "", "OK", Przycisk1_Tekst)
            OK.DialogResult = DialogResult.OK
            OK.SetBounds(320, 122, 90, 28)
            Okno.AcceptButton = OK
            Okno.Controls.AddRange({Obraz, Etykieta, OK})
            Return Okno.ShowDialog(Wlasciciel)
        End Using
    End Function
End Module
