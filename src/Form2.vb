''' <summary>
''' Loads the active rows of CDN.Bazy into the grid behind a progress indicator, then sets each
''' row's DGV_Check_Lic cell from _Licencja_WersjaNr.
''' </summary>
Public Class Form2
    Inherits JK_Bibliotekax_4.Form_Pusta
    Private _load As Boolean = True
    Private JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = False
        ' The grid's columns are predefined, so the loop addresses cells by their column names.
        DGV.AutoGenerateColumns = False
        JK_Bibliotekax_4.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
        My.Application.DoEvents()
        ' Bazy:
        DGV.DataSource = JK_Bibliotekax_4.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
        My.Application.DoEvents()
        For Each Row As DataGridViewRow In DGV.Rows
            ' Values 2 to 998 store the negation of Sprawdz_Licencje_Bazy for the row's database
            ' name, 999 sets every row True, and 1 or lower leaves the cell untouched.
            If JK_Bibliotekax_4._Licencja_WersjaNr > 1 And JK_Bibliotekax_4._Licencja_WersjaNr < 999 Then
                My.Application.DoEvents()
                Row.Cells("DGV_Check_Lic").Value = Not JK_Bibliotekax_4.Sprawdz_Licencje_Bazy(Row.Cells("DGV_Baz_NazwaBazy").Value, True)
                My.Application.DoEvents()
            End If
            'nieograniczona :
            If JK_Bibliotekax_4._Licencja_WersjaNr = 999 Then
                My.Application.DoEvents()
                Row.Cells("DGV_Check_Lic").Value = True
                My.Application.DoEvents()
            End If
        Next
        JK_Bibliotekax_4.JK_Progres_Ukryj(JK_Progres)
        ' Without this, the grid would open with its first row selected.
        DGV.ClearSelection()
        _load = False
    End Sub
    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.Close()
    End Sub
End Class
