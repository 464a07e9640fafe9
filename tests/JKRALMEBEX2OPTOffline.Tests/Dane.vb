Imports JK_RALMEBEX2OPT_Offline

''' <summary>
''' Source files for the tests, and the steps a user takes with them.
''' </summary>
Public Module Dane
    ''' <summary>
    ''' Every contractor gets the same single address (Polna 1, Kraków). The test on sales with an
    ''' empty or unknown NIP looks for that street under ULICA.
    ''' </summary>
    Public Function Kontrahent(Csk As String, Nip As String, Nazwa As String) As XElement
        Return <KONTRAHENT>
                   <CSK><%= Csk %></CSK>
                   <NAZWA_PELNA_1><%= Nazwa %></NAZWA_PELNA_1>
                   <NIP><%= Nip %></NIP>
                   <ADRESY><ADRES><ULICA>Polna</ULICA><NR_DOMU>1</NR_DOMU><MIASTO>Kraków</MIASTO><KOD_POCZTOWY>30-001</KOD_POCZTOWY></ADRES></ADRESY>
               </KONTRAHENT>
    End Function

    ''' <summary>
    ''' One position at the 23% rate. The receipt's own number is the register number prefixed with
    ''' "P-", and all three dates take the one Data.
    ''' </summary>
    Public Function Paragon(Numer As String, Csk As String, Data As String, Forma As String, Netto As String, Vat As String) As XElement
        Return <REJESTR>
                   <SYMBOL_REJESTRU>PAR</SYMBOL_REJESTRU>
                   <TRANSAKCJA><%= Numer %></TRANSAKCJA>
                   <CSK><%= Csk %></CSK>
                   <DATA_WYSTAWIENIA><%= Data %></DATA_WYSTAWIENIA>
                   <DATA_SPRZEDAZY><%= Data %></DATA_SPRZEDAZY>
                   <TERMIN_ZAPLATY><%= Data %></TERMIN_ZAPLATY>
                   <WALUTA>PLN</WALUTA>
                   <FORMA_PLATNOSCI><%= Forma %></FORMA_PLATNOSCI>
                   <PARAGONY><PARAGON><TRANSAKCJA_PARAGONU>P-<%= Numer %></TRANSAKCJA_PARAGONU></PARAGON></PARAGONY>
                   <POZYCJE><POZYCJA><SYMBOL_ST_VAT>23%</SYMBOL_ST_VAT><KWOTA_NETTO><%= Netto %></KWOTA_NETTO><KWOTA_VAT><%= Vat %></KWOTA_VAT></POZYCJA></POZYCJE>
               </REJESTR>
    End Function

    ''' <summary>
    ''' Korekta left empty gives an empty KOREKTA element. A correction passes the number of the
    ''' document it corrects, as in the test on corrections.
    ''' </summary>
    Public Function Sprzedaz(Numer As String, Podmiot As String, Nip As String, Data As String, Forma As String, Netto As String, Vat As String, Optional Korekta As String = "") As XElement
        Return <REJESTR_SPRZEDAZY_VAT>
                   <REJESTR>SPRZEDAŻ</REJESTR>
                   <NUMER><%= Numer %></NUMER>
                   <KOREKTA><%= Korekta %></KOREKTA>
                   <PODMIOT><%= Podmiot %></PODMIOT>
                   <PODMIOT_NIP><%= Nip %></PODMIOT_NIP>
                   <DATA_WYSTAWIENIA><%= Data %></DATA_WYSTAWIENIA>
                   <DATA_SPRZEDAZY><%= Data %></DATA_SPRZEDAZY>
                   <TERMIN><%= Data %></TERMIN>
                   <WALUTA>PLN</WALUTA>
                   <FORMA_PLATNOSCI><%= Forma %></FORMA_PLATNOSCI>
                   <POZYCJE><POZYCJA><STAWKA_VAT>23</STAWKA_VAT><NETTO><%= Netto %></NETTO><VAT><%= Vat %></VAT></POZYCJA></POZYCJE>
               </REJESTR_SPRZEDAZY_VAT>
    End Function

    ''' <summary>
    ''' The NIP is always 1234567890, whatever Podmiot is. The positions are passed in whole, so a
    ''' test can give several of them, each built with Pozycja.
    ''' </summary>
    Public Function Zakup(Numer As String, Podmiot As String, Data As String, Pozycje As XElement(), Optional Korekta As String = "") As XElement
        Return <REJESTR_ZAKUPU_VAT>
                   <NUMER><%= Numer %></NUMER>
                   <KOREKTA><%= Korekta %></KOREKTA>
                   <PODMIOT><%= Podmiot %></PODMIOT>
                   <NIP>1234567890</NIP>
                   <DATA_WYSTAWIENIA><%= Data %></DATA_WYSTAWIENIA>
                   <DATA_ZAKUPU><%= Data %></DATA_ZAKUPU>
                   <DATA_WPLYWU><%= Data %></DATA_WPLYWU>
                   <TERMIN><%= Data %></TERMIN>
                   <WALUTA>PLN</WALUTA>
                   <FORMA_PLATNOSCI>przelew</FORMA_PLATNOSCI>
                   <POZYCJE><%= Pozycje %></POZYCJE>
               </REJESTR_ZAKUPU_VAT>
    End Function

    ''' <summary>
    ''' Odwrocony is "N" unless a test passes "T", as the reverse-charge test does.
    ''' </summary>
    Public Function Pozycja(Netto As String, Vat As String, Optional Odwrocony As String = "N") As XElement
        Return <POZYCJA><STAWKA_VAT>23</STAWKA_VAT><NETTO><%= Netto %></NETTO><VAT><%= Vat %></VAT><CZY_VAT_ODWROCONY><%= Odwrocony %></CZY_VAT_ODWROCONY></POZYCJA>
    End Function

    ''' <summary>Two contractors, a receipt, a sale and a purchase.</summary>
    Public Function Plik_Wzorcowy() As XElement
        ' ALFA's NIP is written with dashes and BETA's without. The sale names BETA by the bare
        ' form.
        Return <ROOT>
                   <KONTRAHENCI>
                       <%= Kontrahent("ALFA", "123-456-78-90", "Alfa Sp. z o.o.") %>
                       <%= Kontrahent("BETA", "9876543210", "Beta SA") %>
                   </KONTRAHENCI>
                   <REJESTRY_PAR><%= Paragon("PAR/1", "ALFA", "2026-11-05", "karta", "100.00", "23.00") %></REJESTRY_PAR>
                   <REJESTRY_SPRZEDAZY_VAT><%= Sprzedaz("FS/1", "BETA", "9876543210", "2026-11-10", "gotówka", "1234.50", "283.94") %></REJESTRY_SPRZEDAZY_VAT>
                   <REJESTRY_ZAKUPU_VAT><%= Zakup("FZ/7", "ALFA", "2026-11-12", {Pozycja("500.00", "115.00")}) %></REJESTRY_ZAKUPU_VAT>
               </ROOT>
    End Function

    ''' <summary>
    ''' The GUID name keeps the files of different tests apart. UTF8Encoding(False) writes no
    ''' byte-order mark. The files are never deleted.
    ''' </summary>
    Public Function Zapisz_Plik(Tresc As String) As String
        Dim Sciezka = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString + ".xml")
        File.WriteAllText(Sciezka, Tresc, New Text.UTF8Encoding(False))
        Return Sciezka
    End Function

    ''' <summary>Starts the program's main window as My.Application does.</summary>
    Public Function Otworz() As Form1
        Dim Okno As New Form1
        Okno.Show()
        ' DoEvents processes the messages queued by Show, so the window is up before the test
        ' clicks anything.
        Application.DoEvents()
        Return Okno
    End Function

    ''' <summary>"Otwórz plik …", and the file picked in the dialog (Nothing: cancelled).</summary>
    Public Sub Wczytaj(Okno As Form1, Sciezka As String)
        ' The answer has to be queued before the click: the open-file dialog is modal, so
        ' PerformClick returns only after the timer in Okna has answered it.
        Odpowiedz_Plik(Sciezka)
        Okno.Button_Wczytaj.PerformClick()
    End Sub

    ''' <summary>
    ''' Nested controls are searched too. No match throws IndexOutOfRangeException, and a control
    ''' that is not a grid throws InvalidCastException.
    ''' </summary>
    Public Function Siatka(Okno As Form, Nazwa As String) As DataGridView
        Return CType(Okno.Controls.Find(Nazwa, True)(0), DataGridView)
    End Function

    Public Function Kolumna(Siatka As DataGridView, Nazwa As String) As List(Of Object)
        ' One value per row, in the grid's row order, read by column name.
        Return Siatka.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(Nazwa).Value).ToList
    End Function

    ''' <summary>Sets a parameter in the settings store for the test, and every parameter back to its default after it.</summary>
    Public Sub Z_Ustawieniem(Nazwa As String, Wartosc As String, Test As Action)
        ' Globalny False writes into the program's own key.
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz(Nazwa, Wartosc, False)
        Try
            Test()
        Finally
            ' The whole key of the entry assembly is deleted, so every parameter saved there
            ' during the test reads as its AddNew default again. False suppresses the error when
            ' the key is already gone.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK_Bibliotekax_4\" + Reflection.Assembly.GetEntryAssembly.GetName.Name, False)
        End Try
    End Sub
End Module
