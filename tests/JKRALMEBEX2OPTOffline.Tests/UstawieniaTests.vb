Imports JK_Bibliotekax_4

Public Class UstawieniaTests
    <Fact>
    Public Sub Opcje_ChangedValuesAreWhatTheNextRunReadsAndExports()
        ' Keys are the parameter names in column 0 of the options grid, and each row's new value
        ' is looked up by that name, so a renamed parameter makes the lookup throw.
        Dim Zmiany As New Dictionary(Of String, String) From {
            {"Identyfikator bazy docelowej", "BIURO"},
            {"Szukaj najpierw: <Nip/Akronim>", "Akronim"},
            {"Ustalona forma płatności do podmiany", "przelew"},
            {"Podstawiana forma płatności", "bank"}}
        Z_Ustawieniem("Identyfikator bazy docelowej", "ksieg", Sub()
            NaWatkuUI(Sub()
                          Dim Okno = Otworz()
                          ' Registered before the click so that it answers the options dialog when
                          ' it appears; it returns False for any other form.
                          Odpowiedz(Function(f)
                                        If Not TypeOf f Is Form_Opcje_Okno Then Return False
                                        Dim Opcje = CType(f, Form_Opcje_Okno)
                                        Assert.Equal(4, Opcje.DGV_Parametry.Rows.Count)
                                        For Each Row As DataGridViewRow In Opcje.DGV_Parametry.Rows
                                            Row.Cells(1).Value = Zmiany(Row.Cells(0).Value)
                                        Next
                                        Kliknij(Opcje.Button_Zapisz)
                                        Return True
                                    End Function)
                          ' Opens the options dialog, which the handler above fills with the new
                          ' values and saves.
                          Okno._Form_Opcje.PerformClick()
                      End Sub)
            ' The export runs after the UI block has ended, so it sees the settings that were just
            ' saved.
            Dim Dok = EksportTests.Eksportuj(<ROOT>
                                                 <KONTRAHENCI><%= Kontrahent("BETA", "9876543210", "Beta SA") %></KONTRAHENCI>
                                                 <REJESTRY_SPRZEDAZY_VAT><%= Sprzedaz("FS/1", "BETA", "9876543210", "2026-11-10", "przelew", "10", "2.30") %></REJESTRY_SPRZEDAZY_VAT>
                                             </ROOT>)
            ' Choosing Akronim in the options turns the NIP-first flag off.
            Assert.False(CBool(StartTests.Pole("_Szukaj_Najpierw_NIP")))
            Assert.All(EksportTests.Teksty(Dok, "BAZA_ZRD_ID"), Sub(t) Assert.Equal("BIURO", t))
            ' The sale is paid by przelew, the payment form set for replacement, so its one
            ' ZAPIS_KB carries the substitute form bank.
            Assert.Equal({"bank"}, EksportTests.Teksty(Assert.Single(EksportTests.Elementy(Dok, "ZAPIS_KB")), "TYP"))
        End Sub)
    End Sub
End Class
