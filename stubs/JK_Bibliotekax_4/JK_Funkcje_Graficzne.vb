' Stand-in for the maker's shared library JK_Bibliotekax_4: the hover highlight of a form's buttons.
Public Module JK_Funkcje_Graficzne
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(Kontrolka As Control)
        For Each Dziecko As Control In Kontrolka.Controls
            If TypeOf Dziecko Is Button Then
                AddHandler Dziecko.MouseEnter, Sub(s, e) CType(s, Button).BackColor = Color.LightSkyBlue
                AddHandler Dziecko.MouseLeave, Sub(s, e) CType(s, Button).BackColor = SystemColors.Control
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(Dziecko)
        Next
    End Sub
End Module
