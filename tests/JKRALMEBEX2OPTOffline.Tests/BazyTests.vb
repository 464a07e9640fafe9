Imports JK_Bibliotekax_4
Imports MySqlConnector

''' <summary>
''' Runs against a live database; the same connection string the program uses is reused here, so the
''' test and the program see the same data.
''' </summary>
Public Class BazyTests
    <Fact>
    Public Sub Konfiguracja_ListsActiveDatabasesByName()
        Using Polaczenie As New MySqlConnection(Module_JK_Tabele._Polaczenie)
            Polaczenie.Open()
            ' The Bazy table is emptied and seeded with three databases: two active, and Stara
            ' marked inactive (Baz_Nieaktywna 1).
            Using Polecenie As New MySqlCommand("DELETE FROM CDN.Bazy; INSERT INTO CDN.Bazy (Baz_Nazwa, Baz_NazwaBazy, Baz_Nieaktywna) VALUES ('Zeta', 'CDN_Zeta', 0), ('Stara', 'CDN_Stara', 1), ('Alfa', 'CDN_Alfa', 0)", Polaczenie)
                Polecenie.ExecuteNonQuery()
            End Using
        End Using
        ' These are filled inside the nested answers on the UI thread and read only after
        ' NaWatkuUI has returned.
        Dim Lista As List(Of Object) = Nothing
        Dim Licencje As List(Of Object) = Nothing
        ' Each answer registers the next one only when its own window appears, which enforces the
        ' order: the options window, then Form2, then back to the options window. The innermost
        ' answer waits until Form2 is hidden before it closes the options window.
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Odpowiedz(Function(f)
                                    If Not TypeOf f Is Form_Opcje_Okno Then Return False
                                    Kliknij(CType(f, Form_Opcje_Okno).Button_Konfiguracja)
                                    Odpowiedz(Function(g)
                                                  If Not TypeOf g Is JK_RALMEBEX2OPT_Offline.Form2 Then Return False
                                                  Lista = Kolumna(Siatka(g, "DGV"), "DGV_Baz_Nazwa")
                                                  Licencje = Kolumna(Siatka(g, "DGV"), "DGV_Check_Lic")
                                                  Kliknij(CType(g.Controls.Find("Button_Zamknij", True)(0), Button))
                                                  Odpowiedz(Function(h)
                                                                If h IsNot f OrElse g.Visible Then Return False
                                                                h.Close()
                                                                Return True
                                                            End Function)
                                                  Return True
                                              End Function)
                                    Return True
                                End Function)
                      ' The options window is modal, so this click returns only after the answers
                      ' have closed it.
                      Okno._Form_Opcje.PerformClick()
                  End Sub)
        ' Zeta was inserted before Alfa, and Stara is left out, so this checks both the sorting by
        ' name and the filter on active databases.
        Assert.Equal(New Object() {"Alfa", "Zeta"}, Lista)
        ' No row gets a value in the licence column.
        Assert.All(Licencje, Sub(l) Assert.Null(l))
    End Sub
End Class
