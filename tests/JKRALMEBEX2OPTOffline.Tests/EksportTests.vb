''' <summary>
''' Drives the whole export through the main window: each test writes a source file, loads it,
''' clicks the export button and reads back the XML the program saved. Eksportuj queues the answers
''' to the DEMO notice and to the save dialog before the click, because both windows are modal and
''' the click returns only once the timer in Okna has answered them. Elementy and Teksty look up
''' names in the root's namespace, so the checks hold even if the program writes a default
''' namespace. Each export through the UI is checked to leave the export button disabled afterwards.
''' </summary>
Public Class EksportTests
    ''' <summary>Reads Plik, then "Rozpocznij eksport": the DEMO notice and the save dialog answered.</summary>
    Public Shared Function Eksportuj(Plik As XElement) As XElement
        Dim Wynik As XElement = Nothing
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Plik.ToString))
                      Dim Sciezka = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString + ".xml")
                      ' The timer tries every waiting answer on each modal window, and each answer
                      ' refuses a window it does not recognise. So the order of these two calls
                      ' does not matter.
                      Odpowiedz_Komunikat()
                      Odpowiedz_Plik(Sciezka)
                      Okno.Button_Zapisz.PerformClick()
                      ' Assert.Single means any message besides the DEMO notice fails the test.
                      Assert.Contains("Wersja DEMO", Assert.Single(Komunikaty))
                      Assert.False(Okno.Button_Zapisz.Enabled)
                      ' EF BB BF is the UTF-8 byte-order mark. The saved file must start with it,
                      ' unlike the source files that Zapisz_Plik writes.
                      Assert.Equal({&HEF, &HBB, &HBF}, File.ReadAllBytes(Sciezka).Take(3).Select(Function(b) CInt(b)))
                      Wynik = XElement.Load(Sciezka)
                  End Sub)
        Return Wynik
    End Function

    Public Shared Function Elementy(Dok As XElement, Nazwa As String) As List(Of XElement)
        ' Descendants is searched with the root's own namespace, so a default namespace on the
        ' saved document does not hide the elements.
        Return Dok.Descendants(Dok.Name.Namespace + Nazwa).ToList
    End Function

    Public Shared Function Teksty(Dok As XElement, Nazwa As String) As String()
        Return Elementy(Dok, Nazwa).Select(Function(e) e.Value).ToArray
    End Function

    Private Shared Function Plik(Sprzedaze As XElement(), Zakupy As XElement()) As XElement
        Return <ROOT>
                   <KONTRAHENCI>
                       <%= Kontrahent("ALFA", "1234567890", "Alfa Sp. z o.o.") %>
                       <%= Kontrahent("BETA", "9876543210", "Beta SA") %>
                   </KONTRAHENCI>
                   <REJESTRY_SPRZEDAZY_VAT><%= Sprzedaze %></REJESTRY_SPRZEDAZY_VAT>
                   <REJESTRY_ZAKUPU_VAT><%= Zakupy %></REJESTRY_ZAKUPU_VAT>
               </ROOT>
    End Function

    <Fact>
    Public Sub Eksport_WritesContractorsRegistersAndCashReport()
        Dim Dok = Eksportuj(Plik({Sprzedaz("FS/1", "BETA", "9876543210", "2026-11-10", "gotówka", "1234.50", "283.94")},
                                 {Zakup("FZ/7", "ALFA", "2026-11-12", {Pozycja("500.00", "115.00")})}))
        Assert.Equal({"ALFA", "BETA"}, Teksty(Dok, "AKRONIM"))
        Assert.All(Teksty(Dok, "BAZA_ZRD_ID").Concat(Teksty(Dok, "BAZA_DOC_ID")), Sub(t) Assert.Equal("ksieg", t))
        Dim Sprzedaz1 = Assert.Single(Elementy(Dok, "REJESTR_SPRZEDAZY_VAT"))
        Assert.Equal({"BETA_FS/1"}, Teksty(Sprzedaz1, "ID_ZRODLA"))
        Assert.Equal({"Beta SA"}, Teksty(Sprzedaz1, "NAZWA1"))
        ' The source's "1234.50" comes back as "1234.5": amounts are written without trailing
        ' zeros.
        Assert.Equal({"1234.5"}, Teksty(Sprzedaz1, "NETTO"))
        Assert.Equal({"283.94"}, Teksty(Sprzedaz1, "VAT"))
        ' 1234.50 + 283.94 = 1518.44, net plus VAT.
        Assert.Equal({"1518.44"}, Teksty(Sprzedaz1, "KWOTA_PLAT"))
        Assert.Equal({"przychód"}, Teksty(Sprzedaz1, "KIERUNEK"))
        Dim Zakup1 = Assert.Single(Elementy(Dok, "REJESTR_ZAKUPU_VAT"))
        Assert.Equal({"ALFA_FZ/7"}, Teksty(Zakup1, "ID_ZRODLA"))
        ' 500.00 + 115.00 = 615.
        Assert.Equal({"615"}, Teksty(Zakup1, "KWOTA_PLAT"))
        Assert.Equal({"rozchód"}, Teksty(Zakup1, "KIERUNEK"))
        ' The only cash entry comes from the sale paid "gotówka". The purchase is paid by przelew,
        ' which Zakup fixes.
        Dim Zapis = Assert.Single(Elementy(Dok, "ZAPIS_KB"))
        Assert.Equal({"gotówka MR"}, Teksty(Zapis, "TYP"))
        Assert.Equal({"1518.44"}, Teksty(Zapis, "KWOTA"))
        ' The cash report opens on the sale's date and closes on the day the test runs.
        Assert.Equal({"2026-11-10"}, Teksty(Dok, "DATA_OTWARCIA"))
        Assert.Equal({Format(Now, "yyyy-MM-dd")}, Teksty(Dok, "DATA_ZAMKNIECIA"))
        ' Only the first NUMER under the report is compared. Its 1110 matches the month and day of
        ' the opening date 2026-11-10.
        Assert.Equal({"RKB/1110/2026/KASA"}, Teksty(Elementy(Dok, "RAPORT_KB")(0), "NUMER").Take(1))
        Dim Rozliczenie = Assert.Single(Elementy(Dok, "ROZLICZENIE"))
        ' The settlement pairs the cash entry, on the left by its entry number, with the sale it
        ' pays, on the right by its source id.
        Assert.Equal({"BETA_FS/1"}, Teksty(Rozliczenie, "NUMER_PRAWEGO_DOKUMENTU"))
        Assert.Equal(Teksty(Zapis, "NUMER_ZAPISU"), Teksty(Rozliczenie, "NUMER_LEWEGO_DOKUMENTU"))
    End Sub

    <Fact>
    Public Sub Eksport_CancelledSaveDialog_WritesNothingAndDisablesExport()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Plik_Wzorcowy.ToString))
                      Dim Sciezka = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString + ".xml")
                      Odpowiedz_Komunikat()
                      Odpowiedz_Plik(Sciezka, Anuluj:=True)
                      Okno.Button_Zapisz.PerformClick()
                      ' With the dialog cancelled no file appears at the path, yet the export
                      ' button is disabled all the same.
                      Assert.False(File.Exists(Sciezka))
                      Assert.False(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Eksport_DemoCapCountsSalesAndPurchasesTogether()
        ' One sale and two purchases are given, but only the sale and FZ/1 come out. The DEMO
        ' limit counts both kinds together: here, two registers in all.
        Dim Dok = Eksportuj(Plik({Sprzedaz("FS/1", "BETA", "9876543210", "2026-11-10", "przelew", "10", "2.30")},
                                 {Zakup("FZ/1", "ALFA", "2026-11-12", {Pozycja("1", "0.23")}),
                                  Zakup("FZ/2", "ALFA", "2026-11-12", {Pozycja("2", "0.46")})}))
        Assert.Single(Elementy(Dok, "REJESTR_SPRZEDAZY_VAT"))
        Assert.Equal({"ALFA_FZ/1"}, Teksty(Assert.Single(Elementy(Dok, "REJESTR_ZAKUPU_VAT")), "ID_ZRODLA"))
    End Sub

    <Fact>
    Public Sub Eksport_ReverseChargePurchaseWithoutCurrency_WritesNoVatAndPaysNetOnly()
        ' The first position is reverse charge ("T"). Removing WALUTA checks a purchase with no
        ' currency at all.
        Dim Zakup1 = Zakup("FZ/1", "ALFA", "2026-11-12", {Pozycja("1000", "230", "T"), Pozycja("100", "23")})
        Zakup1.Element("WALUTA").Remove()
        Dim Dok = Eksportuj(Plik({}, {Zakup1}))
        Dim Pozycje = Elementy(Dok, "POZYCJA")
        Assert.Equal({"0", "23"}, Pozycje.Select(Function(p) Teksty(p, "STAWKA_VAT")(0)))
        Assert.Equal({"nie podlega", "opodatkowana"}, Pozycje.Select(Function(p) Teksty(p, "STATUS_VAT")(0)))
        Assert.Equal({"0", "23"}, Pozycje.Select(Function(p) Teksty(p, "VAT")(0)))
        ' 1000 + 100 = 1100: no VAT is added to the amount paid, not even the 23 of the taxed
        ' position.
        Assert.Equal({"1100"}, Teksty(Dok, "KWOTA_PLAT"))
    End Sub

    <Fact>
    Public Sub Eksport_CorrectionsReverseKierunekAndOtherPaymentFormGetsNoCashEntry()
        Dim Dok = Eksportuj(Plik({Sprzedaz("FK/1", "BETA", "9876543210", "2026-11-10", "przelew", "-100", "-23", "FS/1")},
                                 {Zakup("FZK/1", "ALFA", "2026-11-12", {Pozycja("-50", "-11.50")}, "FZ/1")}))
        ' Negative amounts in a correction turn the direction around: the sale goes out (rozchód)
        ' and the purchase comes in.
        Assert.Equal({"rozchód"}, Teksty(Assert.Single(Elementy(Dok, "REJESTR_SPRZEDAZY_VAT")), "KIERUNEK"))
        ' -100 + -23 is written without its sign, as 123.
        Assert.Equal({"123"}, Teksty(Elementy(Dok, "REJESTR_SPRZEDAZY_VAT")(0), "KWOTA_PLAT"))
        Assert.Equal({"przychód"}, Teksty(Assert.Single(Elementy(Dok, "REJESTR_ZAKUPU_VAT")), "KIERUNEK"))
        ' Both documents are paid by przelew, so there is no cash report and no settlement.
        Assert.Empty(Elementy(Dok, "RAPORTY_KB"))
        Assert.Empty(Elementy(Dok, "ROZLICZENIA"))
    End Sub

    <Fact>
    Public Sub Eksport_SaleWithEmptyOrUnknownNip_TakesTheAddressOfItsAkronim()
        ' FS/1 has no NIP, and FS/2 has a NIP that no contractor in the file has.
        Dim Dok = Eksportuj(Plik({Sprzedaz("FS/1", "BETA", "", "2026-11-10", "przelew", "10", "2.30"),
                                  Sprzedaz("FS/2", "BETA", "555-000-11-22", "2026-11-11", "przelew", "20", "4.60")}, {}))
        ' Both sales still get BETA's address through their Podmiot.
        Assert.Equal({"Polna", "Polna"}, Elementy(Dok, "REJESTR_SPRZEDAZY_VAT").Select(Function(r) Teksty(r, "ULICA").Single))
    End Sub

    <Fact>
    Public Sub Eksport_SaleOfContractorNotInFile_ShowsTheErrorInTheStatusWindow()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      ' GAMMA is not among the file's contractors.
                      Wczytaj(Okno, Zapisz_Plik(Plik({Sprzedaz("FS/1", "GAMMA", "1112223344", "2026-11-10", "przelew", "10", "2.30")}, {}).ToString))
                      Odpowiedz_Komunikat()
                      Okno.Button_Zapisz.PerformClick()
                      ' The status window is found among the open forms by its title. Single fails
                      ' when there is none, or more than one.
                      Dim Status = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Status")
                      ' Wszystkie walks the nested controls, so the text box is found inside the
                      ' window.
                      Assert.StartsWith("Błąd generowania zapisu!", Wszystkie(Status).OfType(Of TextBox).Single.Text)
                      Assert.False(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub
End Class
