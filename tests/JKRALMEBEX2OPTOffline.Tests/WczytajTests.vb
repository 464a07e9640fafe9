''' <summary>
''' Tests loading an XML file into the main window: each test opens the window on the UI thread
''' through NaWatkuUI, writes its XML to a file with Zapisz_Plik and passes that file to Wczytaj.
''' The checks then read grid columns, the export button's text and enabled state, and the messages
''' collected in Komunikaty. A malformed file or a receipt for an unknown contractor must raise
''' exactly one message and leave export disabled. A cancelled load must change nothing. Two tests
''' load one set of duplicate contractors and show which of them survive when NIP is searched first
''' and when akronim is searched first.
''' </summary>
Public Class WczytajTests
    <Fact>
    Public Sub Wczytaj_FillsBothGridsAndEnablesExport()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Plik_Wzorcowy.ToString))
                      Dim Kontrahenci = Siatka(Okno, "DGV_Kontrahenci")
                      ' Each Kod cell holds the akronim and the NIP on two lines joined by vbCr.
                      Assert.Equal(New Object() {"ALFA" + vbCr + "1234567890", "BETA" + vbCr + "9876543210"}, Kolumna(Kontrahenci, "DGV_Kontrahenci_Kod"))
                      Assert.Equal(New Object() {"Alfa Sp. z o.o.", "Beta SA"}, Kolumna(Kontrahenci, "DGV_Kontrahenci_Nazwa"))
                      Dim Dokumenty = Siatka(Okno, "DGV_Dokumenty")
                      ' Only the first vbCr-separated line of each Numer cell is compared, which
                      ' is the document number.
                      Assert.Equal({"PAR/1", "FS/1", "FZ/7"}, Kolumna(Dokumenty, "DGV_Dokumenty_Numer").Select(Function(n) n.ToString.Split(vbCr)(0)))
                      ' The expected values are Double literals because boxed Object elements also
                      ' compare by type, so an Integer 100 would not equal 100.0.
                      Assert.Equal(New Object() {100.0, 1234.5, 500.0}, Kolumna(Dokumenty, "DGV_Dokumenty_KwotaNetto"))
                      Assert.Equal(New Object() {23.0, 283.94, 115.0}, Kolumna(Dokumenty, "DGV_Dokumenty_KwotaVAT"))
                      Assert.Contains("liczba kontrahentów: 2", Okno.Button_Zapisz.Text)
                      Assert.Contains("liczba dokumentów: 3", Okno.Button_Zapisz.Text)
                      Assert.True(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_MalformedXml_ShowsStructureErrorAndLeavesExportDisabled()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Odpowiedz_Komunikat()
                      ' KONTRAHENCI is never closed, so the file fails XML parsing.
                      Wczytaj(Okno, Zapisz_Plik("<ROOT><KONTRAHENCI></ROOT>"))
                      Assert.StartsWith("Błąd struktury XML: ", Assert.Single(Komunikaty))
                      Assert.False(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_ReceiptOfUnknownContractor_ShowsMessageAndKeepsGrids()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Plik_Wzorcowy.ToString))
                      ' The receipt names GAMMA, which this file's KONTRAHENCI does not list.
                      Dim Plik = <ROOT>
                                     <KONTRAHENCI><%= Kontrahent("ALFA", "1234567890", "Alfa") %></KONTRAHENCI>
                                     <REJESTRY_PAR><%= Paragon("PAR/9", "GAMMA", "2026-11-05", "karta", "1", "0.23") %></REJESTRY_PAR>
                                 </ROOT>
                      Odpowiedz_Komunikat()
                      Wczytaj(Okno, Zapisz_Plik(Plik.ToString))
                      Assert.Contains("Brak kontrahenta: GAMMA", Assert.Single(Komunikaty))
                      ' The grids still show the two contractors and three documents from the
                      ' earlier sample load.
                      Assert.Equal(2, Siatka(Okno, "DGV_Kontrahenci").Rows.Count)
                      Assert.Equal(3, Siatka(Okno, "DGV_Dokumenty").Rows.Count)
                      ' Export stays off after the failed load, even though the grids keep the old
                      ' data.
                      Assert.False(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_CancelledDialog_ChangesNothing()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Plik_Wzorcowy.ToString))
                      Wczytaj(Okno, Nothing)
                      Assert.Equal(2, Siatka(Okno, "DGV_Kontrahenci").Rows.Count)
                      Assert.Equal(3, Siatka(Okno, "DGV_Dokumenty").Rows.Count)
                      ' A cancelled load raises no message.
                      Assert.Empty(Komunikaty)
                  End Sub)
    End Sub

    ''' <summary>
    ''' ALFA/111 and ALFA2/111 share a NIP, ALFA/222 shares ALFA's akronim, and the last has neither.
    ''' </summary>
    Private Function Kontrahenci_Z_Duplikatami() As String
        Return <ROOT><KONTRAHENCI>
                   <%= Kontrahent("ALFA", "111", "A1") %>
                   <%= Kontrahent("ALFA2", "111", "A2") %>
                   <%= Kontrahent("ALFA", "222", "A3") %>
                   <%= Kontrahent("", "", "Bez akronimu i NIP") %>
               </KONTRAHENCI></ROOT>.ToString
    End Function

    <Fact>
    Public Sub Wczytaj_NipFirst_DropsRepeatedNipAndContractorWithNeither()
        NaWatkuUI(Sub()
                      Dim Okno = Otworz()
                      Wczytaj(Okno, Zapisz_Plik(Kontrahenci_Z_Duplikatami))
                      ' ALFA2 repeats NIP 111 and the last contractor has neither value, so both
                      ' are dropped; ALFA/222 stays because its NIP is new, even though its
                      ' akronim repeats.
                      Assert.Equal(New Object() {"A1", "A3"}, Kolumna(Siatka(Okno, "DGV_Kontrahenci"), "DGV_Kontrahenci_Nazwa"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_AkronimFirst_DropsRepeatedAkronimAndContractorWithNeither()
        Z_Ustawieniem("Szukaj najpierw: <Nip/Akronim>", "Akronim",
                      Sub() NaWatkuUI(Sub()
                                          Dim Okno = Otworz()
                                          Wczytaj(Okno, Zapisz_Plik(Kontrahenci_Z_Duplikatami))
                                          ' With akronim first, ALFA/222 is dropped for repeating
                                          ' ALFA, while ALFA2 stays under its own akronim.
                                          Assert.Equal(New Object() {"A1", "A2"}, Kolumna(Siatka(Okno, "DGV_Kontrahenci"), "DGV_Kontrahenci_Nazwa"))
                                      End Sub))
    End Sub
End Class
