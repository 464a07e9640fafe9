Imports System.IO
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.module_jk_progres

''' <summary>
''' The form reads one XML export into the shared JK_Kontrahenci and JK_Rejestry lists, shows them
''' in two grids and writes them out again as one XML file with contractors, sales and purchase
''' registers, cash entries and settlements. Reading runs from Button_Wczytaj through Wczytaj_PLIK
''' to Grupa_RALMEBEX_Handel_SA, which is the only code in this form that enables Button_Zapisz.
''' Export runs from Button_Zapisz through Zapisz_PLIK to Zapisz_PLIK1, and the button is disabled
''' again afterwards, so each export needs a fresh read.
''' </summary>
Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False

    Public _load As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' These setting names are also the keys read back through Rejestr_Odczytaj, so the text
        ' must match exactly in both places.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Identyfikator bazy docelowej", "ksieg")
        ' With the default NIP, Load sets _Szukaj_Najpierw_NIP to True, so contractors that carry
        ' a NIP are deduplicated by NIP while reading. Any other stored text, such as Akronim,
        ' switches reading to the akronim-first branch, where the NIP is used only for contractors
        ' without an akronim.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Szukaj najpierw: <Nip/Akronim>", "NIP")
        ' The default gotówka is the value Load puts into Forma_Platnosci. At export, only sales
        ' documents whose payment form equals it produce a cash entry and a settlement, so
        ' changing this default changes which documents reach the cash report.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Ustalona forma płatności do podmiany", "gotówka")
        ' The default gotówka MR is what Load puts into Forma_Platnosci_Ustalona, which becomes
        ' the TYP of every generated cash entry whatever form the source document carried.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Podstawiana forma płatności", "gotówka MR")
        JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        ' These module flags are assigned before Ustal_Connection runs below, so the connection
        ' setup already sees the values chosen here. Moving these lines after that call would
        ' change what it sees.
        Module_JK_Tabele._Wspolpraca_Z_Optima = False
        Module_JK_Tabele._Sprawdzac_Wersje = False
        Module_JK_Tabele._Czy_Jest_SQL = False
        JK_Module1._Bledy_Do_Komunikatu = True
        JK_Module1._Bledy_Do_Logu = True
        JK_Module1._Bledy_Do_Statusu = True
        Module_JK_Tabele.Ustal_Connection(Me, False, "KB;KP", True)
        ' When the connection setup leaves Tag equal to False, End stops the process before the
        ' form is shown.
        If Not IsNothing(MyBase.Tag) AndAlso MyBase.Tag = False Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Load reads three of the settings once into module fields: the NIP-first flag used while
    ''' reading contractors, and the two payment forms used at export. Within this form only the
    ''' database identifier is read again, on each export, so the other three are not re-read after
    ''' Load.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim czyDemo = _Czy_Wersja_Demo

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(
             JK_Kr(DateTime.Now.ToString & "12345", True, ""), True, ""), False)

        Me.Text = "Import z XML do Offline [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        ' This flag is True only when the setting reads "NIP" after trimming and uppercasing. It
        ' decides the deduplication key used while reading contractors.
        _Szukaj_Najpierw_NIP = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Szukaj najpierw: <Nip/Akronim>", False).ToString.Trim.ToUpper = "NIP"
        ' _load becomes False once the settings have been read during Load.
        _load = False

        ' The status label is shown but emptied here, and Zapisz_PLIK1 clears it the same way when
        ' it finishes, whether the export succeeded or failed.
        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' Forma_Platnosci is the form that selects cash entries. Forma_Platnosci_Ustalona is the
        ' text written as their type.
        Forma_Platnosci = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Ustalona forma płatności do podmiany", False).ToString.Trim
        ' Forma_Platnosci_Ustalona is written into each cash entry's TYP element without CDATA, so
        ' it reaches the file exactly as stored after trimming.
        Forma_Platnosci_Ustalona = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Podstawiana forma płatności", False).ToString.Trim

    End Sub

    ''' <summary>
    ''' This opens Form2 as a modal dialog owned by this form, with its bottom status strip hidden.
    ''' </summary>
    Sub Konfiguracja_Call()
        Dim f As New Form2
        f.SS_Dolny.Visible = False
        f.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Builds the whole output as one string from the shared lists filled by
    ''' Grupa_RALMEBEX_Handel_SA, in a fixed section order: contractors, sales registers, purchase
    ''' registers, and then, only when cash entries exist, the cash report and the settlements. The
    ''' register list is walked twice, once per register section. Cash entries and settlements are
    ''' gathered during the sales pass but appended after the purchase section. The save dialog
    ''' appears only once the string is complete, so an exception while building skips the dialog
    ''' and goes to the status instead.
    ''' </summary>
    Sub Zapisz_PLIK1()
        Dim formaplatnosciid As String = ""
        ' numeratornr numbers the sales documents and also supplies the RVS number, numerator and
        ' LP of each cash entry. These therefore follow the position of the document among all
        ' sales, not among the cash entries alone.
        Dim numeratornr As Integer = 0
        ' dok collects every section in order. Nothing reaches disk until the save dialog is
        ' confirmed at the end of the method.
        Dim dok As String = ""

        Try
            ' The header declares UTF-8, which must agree with the encoding of the writer that saves
            ' the file.
            dok += "<?xml version=""1.0"" encoding=""UTF-8""?>" + vbCrLf
            ' ROOT declares a default namespace and no element below declares another, so every
            ' element in the file belongs to that namespace.
            dok += "<ROOT xmlns=""http://www.comarch.pl/cdn/optima/offline"">" + vbCrLf

            ' Contractors are written before the registers, cash entries and settlements that
            ' refer to them by akronim.
            dok += "<KONTRAHENCI>" + vbCrLf
            ' Each section repeats version 2.00 and the database identifiers, all taken from the same
            ' setting.
            dok += "   <WERSJA>2.00</WERSJA>" + vbCrLf
            ' Nadawca 
            dok += "   <BAZA_ZRD_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_ZRD_ID>" + vbCrLf
            ' Odbiorca 
            dok += "   <BAZA_DOC_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_DOC_ID>" + vbCrLf
            ' Every loaded contractor is exported, even in the demo version, where only some documents
            ' are exported.
            For Each k As _KONTRAHENT In JK_Kontrahenci.Kontrahenci
                ' Each contractor is assembled in its own string and appended to dok only when
                ' complete. Every ADRESY(0) access below relies on the reading code, which calls
                ' DodajAdres on each contractor before adding it to the list.
                Dim ADRES_0 As String = ""
                ADRES_0 += "   <KONTRAHENT>" + vbCrLf
                ' The akronim serves as the contractor's source id. Documents point to it through
                ' PODMIOT, PLATNIK_ID and PODMIOT_ID.
                ADRES_0 += "      <ID_ZRODLA><![CDATA[" + k.AKRONIM + "]]></ID_ZRODLA>" + vbCrLf
                ' AKRONIM repeats the value already written as ID_ZRODLA, so the akronim appears
                ' twice in each contractor element.
                ADRES_0 += "      <AKRONIM><![CDATA[" + k.AKRONIM + "]]></AKRONIM>" + vbCrLf
                ADRES_0 += "      <EKSPORT>" + "krajowy" + "</EKSPORT>" + vbCrLf
                ' Reading sets FINALNY to Tak or Nie when a DETALISTA or FINALNY element is
                ' present. A contractor read without either element has no value here, and no
                ' FINALNY element is written for it.
                If Not If(k.FINALNY, "") = "" Then
                    ADRES_0 += "      <FINALNY>" + k.FINALNY + "</FINALNY>" + vbCrLf
                End If
                ' PLATNIK_VAT and EKSPORT are always fixed values here, whatever was read from the
                ' file.
                ADRES_0 += "      <PLATNIK_VAT>Nie</PLATNIK_VAT>" + vbCrLf
                ADRES_0 += "      <FORMA_PLATNOSCI><![CDATA[" + k.FORMA_PLATNOSCI + "]]></FORMA_PLATNOSCI>" + vbCrLf
                If Not If(k.KRAJ_ISO, "") = "" Then
                    ADRES_0 += "      <KRAJ_ISO><![CDATA[" + k.KRAJ_ISO + "]]></KRAJ_ISO>" + vbCrLf
                End If

                ADRES_0 += "      <ADRESY>" + vbCrLf
                ADRES_0 += "         <ADRES>" + vbCrLf
                ' NAZWA1 is always written. The other address fields appear only when they are not
                ' empty.
                ADRES_0 += "            <NAZWA1><![CDATA[" + k.ADRESY(0).NAZWA1 + "]]></NAZWA1>" + vbCrLf
                If Not If(k.ADRESY(0).NAZWA2, "") = "" Then
                    ADRES_0 += "            <NAZWA2><![CDATA[" + k.ADRESY(0).NAZWA2 + "]]></NAZWA2>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).NAZWA3, "") = "" Then
                    ADRES_0 += "            <NAZWA3><![CDATA[" + k.ADRESY(0).NAZWA3 + "]]></NAZWA3>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).KRAJ, "") = "" Then
                    ADRES_0 += "            <KRAJ><![CDATA[" + k.ADRESY(0).KRAJ + "]]></KRAJ>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).WOJEWODZTWO, "") = "" Then
                    ADRES_0 += "            <WOJEWODZTWO><![CDATA[" + k.ADRESY(0).WOJEWODZTWO + "]]></WOJEWODZTWO>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).ULICA, "") = "" Then
                    ADRES_0 += "            <ULICA><![CDATA[" + k.ADRESY(0).ULICA + "]]></ULICA>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).NR_DOMU, "") = "" Then
                    ADRES_0 += "            <NR_DOMU><![CDATA[" + k.ADRESY(0).NR_DOMU + "]]></NR_DOMU>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).NR_LOKALU, "") = "" Then
                    ADRES_0 += "            <NR_LOKALU><![CDATA[" + k.ADRESY(0).NR_LOKALU + "]]></NR_LOKALU>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).MIASTO, "") = "" Then
                    ADRES_0 += "            <MIASTO><![CDATA[" + k.ADRESY(0).MIASTO + "]]></MIASTO>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).KOD_POCZTOWY, "") = "" Then
                    ADRES_0 += "            <KOD_POCZTOWY><![CDATA[" + k.ADRESY(0).KOD_POCZTOWY + "]]></KOD_POCZTOWY>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).NIP_KRAJ, "") = "" Then
                    ADRES_0 += "            <NIP_KRAJ><![CDATA[" + k.ADRESY(0).NIP_KRAJ + "]]></NIP_KRAJ>" + vbCrLf
                End If
                ' The NIP was stripped of dashes and spaces while reading, so a source value of
                ' 123-456-78-90 is written here as 1234567890.
                If Not If(k.ADRESY(0).NIP, "") = "" Then
                    ADRES_0 += "            <NIP><![CDATA[" + k.ADRESY(0).NIP + "]]></NIP>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).REGON, "") = "" Then
                    ADRES_0 += "            <REGON><![CDATA[" + k.ADRESY(0).REGON + "]]></REGON>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).PESEL, "") = "" Then
                    ADRES_0 += "            <PESEL><![CDATA[" + k.ADRESY(0).PESEL + "]]></PESEL>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).TELEFON1, "") = "" Then
                    ADRES_0 += "            <TELEFON1><![CDATA[" + k.ADRESY(0).TELEFON1 + "]]></TELEFON1>" + vbCrLf
                End If
                If Not If(k.ADRESY(0).TELEFON2, "") = "" Then
                    ADRES_0 += "            <TELEFON2><![CDATA[" + k.ADRESY(0).TELEFON2 + "]]></TELEFON2>" + vbCrLf
                End If
                ' DODATKOWE holds either the DODATKOWE element or ADRES_1 and ADRES_2 joined with
                ' a space, depending on which of them was read last for this contractor.
                If Not If(k.ADRESY(0).DODATKOWE, "") = "" Then
                    ADRES_0 += "            <DODATKOWE><![CDATA[" + k.ADRESY(0).DODATKOWE + "]]></DODATKOWE>" + vbCrLf
                End If
                ADRES_0 += "         </ADRES>" + vbCrLf
                ADRES_0 += "      </ADRESY>" + vbCrLf
                ADRES_0 += "   </KONTRAHENT>" + vbCrLf
                dok += ADRES_0
            Next
            dok += "</KONTRAHENCI>" + vbCrLf

            ' The sales numbering starts at 0, so the first sales document is number 1.
            numeratornr = 0

            ' The sales section holds every register with Czy_Sprzedaz set. That covers both the
            ' sales registers and the receipt registers read from REJESTRY_PAR, which are written
            ' here as sales invoices.
            dok += "<REJESTRY_SPRZEDAZY_VAT>" + vbCrLf
            dok += "    <WERSJA>2.00</WERSJA>" + vbCrLf
            ' Nadawca 
            dok += "   <BAZA_ZRD_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_ZRD_ID>" + vbCrLf
            ' Odbiorca 
            dok += "   <BAZA_DOC_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_DOC_ID>" + vbCrLf
            ' Both range ends start at today's date and are only widened by the documents.
            Dim data_od As String = Format(Now, "yyyy-MM-dd")
            Dim data_do As String = Format(Now, "yyyy-MM-dd")

            ' rozlicz and zapisy grow together. Each sales document whose payment form matches
            ' Forma_Platnosci adds one cash entry to zapisy and one settlement to rozlicz in the
            ' same branch, so the n-th settlement always pairs with the n-th cash entry.
            Dim rozlicz As String = ""
            Dim zapisy As String = ""


            ' This pass handles only sales. Purchases in the same list are skipped here and picked
            ' up by the second pass over JK_Rejestry.RejestryVAT below, in the same list order.
            For Each vat As _RejestrVAT In JK_Rejestry.RejestryVAT
                ' A new GUID per sales document links its FORMA_PLATNOSCI_ID to the
                ' FORMA_PLATNOSCI_ID_PLAT of its single payment.
                formaplatnosciid = Guid.NewGuid.ToString

                If vat.Czy_Sprzedaz Then
                    numeratornr += 1
                    ' The demo cap counts sales documents. When the third one is reached, the loop
                    ' stops and numeratornr is reset to 0, so purchases start counting again from 1.
                    ' With only one sale, numeratornr is already 1 when the purchase loop starts, so
                    ' only one purchase passes before the cap.
                    If _Czy_Wersja_Demo And (numeratornr > 2) Then
                        numeratornr = 0
                        Exit For
                    End If
                    ' Dok_str holds one sales document and is appended to dok only at its end,
                    ' after the optional cash entry has been added to zapisy. The cash entry
                    ' itself is never part of this string.
                    Dim Dok_str As String = ""
                    Dok_str += "    <REJESTR_SPRZEDAZY_VAT>" + vbCrLf
                    ' ID_ZRODLA is the contractor akronim and the document number joined by "_". Two
                    ' documents from one contractor with the same number produce the same identifier.
                    Dok_str += "       <ID_ZRODLA><![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></ID_ZRODLA>" + vbCrLf
                    Dok_str += "       <MODUL>Handel</MODUL>" + vbCrLf
                    Dok_str += "       <TYP>Faktura sprzedaży</TYP>" + vbCrLf
                    Dok_str += "       <REJESTR><![CDATA[SPRZEDAŻ]]></REJESTR>" + vbCrLf
                    ' data_od and data_do are compared as yyyy-MM-dd strings. Text order equals date
                    ' order because every part is zero-padded. Both start at today, so the range
                    ' always covers today: an invoice from the 5th of last month moves data_od to that
                    ' day while data_do stays today.
                    data_od = IIf(data_od > Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), data_od)
                    data_do = IIf(data_do < Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), data_do)
                    ' The issue date also feeds the tax-obligation date, the deduction date, the
                    ' VAT-7 period and the payment's rate date, so it controls most dates of a
                    ' sales document. Only the sale date and the rate dates of the document use
                    ' DATA_SPRZEDAZY.
                    Dok_str += "       <DATA_WYSTAWIENIA><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_WYSTAWIENIA>" + vbCrLf
                    Dok_str += "       <DATA_SPRZEDAZY><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_SPRZEDAZY>" + vbCrLf
                    ' For sales, both the tax-obligation and the deduction date are the issue date,
                    ' not the sale date.
                    Dok_str += "       <DATA_DATAOBOWIAZKUPODATKOWEGO><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_DATAOBOWIAZKUPODATKOWEGO>" + vbCrLf
                    Dok_str += "       <DATA_DATAPRAWAODLICZENIA><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_DATAPRAWAODLICZENIA>" + vbCrLf
                    ' TERMIN comes from TERMIN_ZAPLATY or TERMIN while reading. The same value is
                    ' written again as the payment's TERMIN_PLAT.
                    Dok_str += "       <TERMIN><![CDATA[" + Format(vat.TERMIN, "yyyy-MM-dd") + "]]></TERMIN>" + vbCrLf
                    Dok_str += "       <NUMER><![CDATA[" + vat.NUMER + "]]></NUMER>" + vbCrLf
                    If Not If(vat.KOREKTA, "") = "" Then
                        ' Inside this guard the value is "Nie" only when KOREKTA is whitespace,
                        ' because the Trim makes it empty. Any other text gives "Tak".
                        Dok_str += "       <KOREKTA>" + IIf(If(vat.KOREKTA, "").Trim <> "", "Tak", "Nie") + "</KOREKTA>" + vbCrLf
                    End If
                    ' The same KOREKTA text drives both elements. A value such as FV/7 gives
                    ' KOREKTA Tak and KOREKTA_NUMER FV/7, while an absent one writes neither
                    ' element.
                    If Not If(vat.KOREKTA, "") = "" Then
                        Dok_str += "       <KOREKTA_NUMER><![CDATA[" + vat.KOREKTA + "]]></KOREKTA_NUMER>" + vbCrLf
                    End If
                    Dok_str += "       <EKSPORT>" + "krajowy" + "</EKSPORT>" + vbCrLf
                    If Not If(vat.FINALNY, "") = "" Then
                        Dok_str += "       <FINALNY>" + vat.FINALNY + "</FINALNY>" + vbCrLf
                    End If
                    Dok_str += "       <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" + vbCrLf
                    ' PODMIOT is the contractor akronim. The same value serves as payer, payment
                    ' subject, cash entry subject and the first part of every source id of this
                    ' document.
                    Dok_str += "       <PODMIOT><![CDATA[" + vat.PODMIOT + "]]></PODMIOT>" + vbCrLf
                    ' For sales registers PODMIOT_NIP comes from the PODMIOT_NIP element, while
                    ' receipt registers copy it from their NIP element. It is written unchanged
                    ' here, dashes included, even though the address lookup below strips them.
                    Dok_str += "       <PODMIOT_NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></PODMIOT_NIP>" + vbCrLf
                    ' When the register has a blank name line, the contractor's name from its first
                    ' address is used instead.
                    Dok_str += "       <NAZWA1><![CDATA[" + IIf(If(vat.NAZWA1, "").Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT).ADRESY(0).NAZWA1, vat.NAZWA1) + "]]></NAZWA1>" + vbCrLf
                    ' IIf evaluates both of its branches, so the contractor lookup and its
                    ' ADRESY(0) access run for every name line, even when the register has its own
                    ' name. The fallback value is only chosen when the register's line is blank
                    ' after trimming.
                    Dok_str += "       <NAZWA2><![CDATA[" + IIf(If(vat.NAZWA2, "").Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT).ADRESY(0).NAZWA2, vat.NAZWA2) + "]]></NAZWA2>" + vbCrLf
                    Dok_str += "       <NAZWA3><![CDATA[" + IIf(If(vat.NAZWA3, "").Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT).ADRESY(0).NAZWA3, vat.NAZWA3) + "]]></NAZWA3>" + vbCrLf
                    Dok_str += "       <NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></NIP>" + vbCrLf
                    Dim Kontrahent As _KONTRAHENT
                    ' An empty PODMIOT_NIP, or one that no loaded contractor has, falls back to the
                    ' akronim.
                    If If(vat.PODMIOT_NIP, "").Trim <> "" Then
                        ' Dashes and spaces are removed before the lookup because contractor NIPs
                        ' were stored that way while reading. 123-456-78-90 on the document
                        ' therefore finds the contractor stored as 1234567890.
                        Kontrahent = JK_Kontrahenci.OddajKontrahenta_NIP(vat.PODMIOT_NIP.Replace("-", "").Replace(" ", ""))
                    Else
                        Kontrahent = JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT)
                    End If
                    If IsNothing(Kontrahent.ADRESY) Then Kontrahent = JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT)

                    ' These address fields come from the contractor found above, not from the
                    ' register's own MIASTO, KOD_POCZTOWY or DODATKOWE, and each one is written
                    ' only when it is not empty.
                    If Not If(Kontrahent.ADRESY(0).KRAJ, "") = "" Then
                        Dok_str += "       <KRAJ><![CDATA[" + Kontrahent.ADRESY(0).KRAJ + "]]></KRAJ>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).ULICA, "") = "" Then
                        Dok_str += "       <ULICA><![CDATA[" + Kontrahent.ADRESY(0).ULICA + "]]></ULICA>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).NR_DOMU, "") = "" Then
                        Dok_str += "       <NR_DOMU><![CDATA[" + Kontrahent.ADRESY(0).NR_DOMU + "]]></NR_DOMU>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).NR_LOKALU, "") = "" Then
                        Dok_str += "       <NR_LOKALU><![CDATA[" + Kontrahent.ADRESY(0).NR_LOKALU + "]]></NR_LOKALU>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).MIASTO, "") = "" Then
                        Dok_str += "       <MIASTO><![CDATA[" + Kontrahent.ADRESY(0).MIASTO + "]]></MIASTO>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).KOD_POCZTOWY, "") = "" Then
                        Dok_str += "       <KOD_POCZTOWY><![CDATA[" + Kontrahent.ADRESY(0).KOD_POCZTOWY + "]]></KOD_POCZTOWY>" + vbCrLf
                    End If
                    If Not If(Kontrahent.ADRESY(0).DODATKOWE, "") = "" Then
                        Dok_str += "       <DODATKOWE><![CDATA[" + Kontrahent.ADRESY(0).DODATKOWE + "]]></DODATKOWE>" + vbCrLf
                    End If

                    ' The payer is always the document's own contractor. PLATNIK and PLATNIK_ID
                    ' both repeat PODMIOT, and PLATNIK_NIP repeats PODMIOT_NIP.
                    Dok_str += "       <TYP_PLATNIKA><![CDATA[kontrahent]]></TYP_PLATNIKA>" + vbCrLf
                    If Not If(vat.PODMIOT, "") = "" Then
                        Dok_str += "       <PLATNIK><![CDATA[" + vat.PODMIOT + "]]></PLATNIK>" + vbCrLf
                    End If
                    If Not If(vat.PODMIOT, "") = "" Then
                        Dok_str += "       <PLATNIK_ID><![CDATA[" + vat.PODMIOT + "]]></PLATNIK_ID>" + vbCrLf
                    End If
                    If Not If(vat.PODMIOT_NIP, "") = "" Then
                        Dok_str += "       <PLATNIK_NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></PLATNIK_NIP>" + vbCrLf
                    End If
                    If Not If(vat.PESEL, "") = "" Then
                        Dok_str += "       <PESEL><![CDATA[" + vat.PESEL + "]]></PESEL>" + vbCrLf
                    End If
                    Dok_str += "       <ROLNIK>" + "Nie" + "</ROLNIK>" + vbCrLf

                    ' For receipt registers OPIS holds the receipt list built while reading, one
                    ' line per receipt, so this element can span several lines.
                    If Not If(vat.OPIS, "") = "" Then
                        Dok_str += "      <OPIS><![CDATA[" + vat.OPIS + "]]></OPIS>" + vbCrLf
                    End If
                    If Not If(vat.WALUTA, "") = "" Then
                        ' The guard tests the raw value, so a null currency writes no element, while
                        ' PLN writes an empty one.
                        Dok_str += "      <WALUTA><![CDATA[" + IIf(vat.WALUTA.Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA>" + vbCrLf
                    End If
                    ' The payment form is written as read. Receipt registers carry it uppercased,
                    ' sales registers in their original case.
                    Dok_str += "      <FORMA_PLATNOSCI><![CDATA[" + vat.FORMA_PLATNOSCI + "]]></FORMA_PLATNOSCI>" + vbCrLf
                    Dok_str += "      <FORMA_PLATNOSCI_ID><![CDATA[" + formaplatnosciid + "]]></FORMA_PLATNOSCI_ID>" + vbCrLf
                    If Not If(CStr(vat.DATA_WYSTAWIENIA), "") = "" Then
                        ' The VAT-7 period is the issue month as yyyyMM. A sale issued on the last
                        ' day of March is declared in yyyy03 even when its sale date falls in
                        ' another month.
                        Dok_str += "      <DEKLARACJA_VAT7><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyyMM") + "]]></DEKLARACJA_VAT7>" + vbCrLf
                    End If

                    ' The rate source and quotation are fixed: NBP with 1 unit for 1. The second
                    ' rate set below repeats the same fixed values.
                    Dok_str += "      <DEKLARACJA_VATUE><![CDATA[" + "Nie" + "]]></DEKLARACJA_VATUE>" + vbCrLf
                    Dok_str += "      <KURS_WALUTY><![CDATA[" + "NBP" + "]]></KURS_WALUTY>" + vbCrLf
                    Dok_str += "      <NOTOWANIE_WALUTY_ILE>1</NOTOWANIE_WALUTY_ILE>" + vbCrLf
                    Dok_str += "      <NOTOWANIE_WALUTY_ZA_ILE>1</NOTOWANIE_WALUTY_ZA_ILE>" + vbCrLf
                    ' The document's rate date follows the sale date, whereas the payment's
                    ' DATA_KURSU_PLAT below uses the issue date.
                    If Not If(CStr(vat.DATA_SPRZEDAZY), "") = "" Then
                        Dok_str += "      <DATA_KURSU><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_KURSU>" + vbCrLf
                    End If

                    Dok_str += "      <KURS_DO_KSIEGOWANIA>" + "Nie" + "</KURS_DO_KSIEGOWANIA>" + vbCrLf

                    Dok_str += "      <KURS_WALUTY_2><![CDATA[" + "NBP" + "]]></KURS_WALUTY_2>" + vbCrLf
                    Dok_str += "      <NOTOWANIE_WALUTY_ILE_2>1</NOTOWANIE_WALUTY_ILE_2>" + vbCrLf
                    Dok_str += "      <NOTOWANIE_WALUTY_ZA_ILE_2>1</NOTOWANIE_WALUTY_ZA_ILE_2>" + vbCrLf
                    If Not If(CStr(vat.DATA_SPRZEDAZY), "") = "" Then
                        Dok_str += "      <DATA_KURSU_2><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_KURSU_2>" + vbCrLf
                    End If
                    Dok_str += "      <PLATNOSC_VAT_W_PLN>Nie</PLATNOSC_VAT_W_PLN>" + vbCrLf
                    Dok_str += "      <AKCYZA_NA_WEGIEL>0</AKCYZA_NA_WEGIEL>" + vbCrLf
                    Dok_str += "      <POZYCJE>" + vbCrLf
                    ' Positions are written in the order they were added while reading, one
                    ' POZYCJA per _PozycjaVAT of the register.
                    For Each p As _PozycjaVAT In vat.PozycjeVAT

                        Dim Pozycja As String = ""
                        Pozycja += "         <POZYCJA>" + vbCrLf
                        ' The rate was read without its percent sign, so a source value of 23% is
                        ' written as 23.
                        Pozycja += "            <STAWKA_VAT>" + CStr(p.STAWKA_VAT) + "</STAWKA_VAT>" + vbCrLf
                        ' Every sales position is written as taxed, whatever status text the
                        ' source held.
                        Pozycja += "            <STATUS_VAT>" + "opodatkowana" + "</STATUS_VAT>" + vbCrLf
                        ' The current culture may format the number with a comma, and the output needs
                        ' a dot, so commas are replaced. 1234,5 becomes "1234.5".
                        Pozycja += "            <NETTO>" + p.NETTO.ToString.Replace(",", ".") + "</NETTO>" + vbCrLf
                        Pozycja += "            <VAT>" + p.VAT.ToString.Replace(",", ".") + "</VAT>" + vbCrLf
                        ' NETTO is written in place of NETTO_SYS when NETTO_SYS is 0.
                        Pozycja += "            <NETTO_SYS>" + IIf(p.NETTO_SYS <> 0, p.NETTO_SYS.ToString.Replace(",", "."), p.NETTO.ToString.Replace(",", ".")) + "</NETTO_SYS>" + vbCrLf
                        ' VAT_SYS follows the same rule as NETTO_SYS: a position with VAT 23 and
                        ' VAT_SYS 0 writes 23 in both elements.
                        Pozycja += "            <VAT_SYS>" + IIf(p.VAT_SYS <> 0, p.VAT_SYS.ToString.Replace(",", "."), p.VAT.ToString.Replace(",", ".")) + "</VAT_SYS>" + vbCrLf
                        Pozycja += "            <RODZAJ_SPRZEDAZY>" + "Towary" + "</RODZAJ_SPRZEDAZY>" + vbCrLf
                        Pozycja += "         </POZYCJA>" + vbCrLf
                        Dok_str += Pozycja
                    Next

                    Dok_str += "      </POZYCJE>" + vbCrLf

                    ' Each sales document gets exactly one payment, covering its whole absolute
                    ' total.
                    Dok_str += "      <PLATNOSCI>" + vbCrLf
                    Dok_str += "         <PLATNOSC>" + vbCrLf
                    ' The payment id repeats the document's PODMIOT_NUMER id, so the payment and
                    ' its document share one source string.
                    Dok_str += "            <ID_ZRODLA_PLAT><![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></ID_ZRODLA_PLAT>" + vbCrLf
                    Dok_str += "            <TERMIN_PLAT><![CDATA[" + Format(vat.TERMIN, "yyyy-MM-dd") + "]]></TERMIN_PLAT>" + vbCrLf
                    Dok_str += "            <FORMA_PLATNOSCI_PLAT><![CDATA[" + vat.FORMA_PLATNOSCI + "]]></FORMA_PLATNOSCI_PLAT>" + vbCrLf
                    Dok_str += "            <FORMA_PLATNOSCI_ID_PLAT><![CDATA[" + formaplatnosciid + "]]></FORMA_PLATNOSCI_ID_PLAT>" + vbCrLf
                    ' The amount is written as the absolute value of net plus VAT, and the sign is
                    ' carried by KIERUNEK. A correction of -100 net and -23 VAT gives 123 with
                    ' KIERUNEK rozchód.
                    Dok_str += "            <KWOTA_PLAT>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA_PLAT>" + vbCrLf
                    If Not If(vat.WALUTA, "") = "" Then
                        Dok_str += "      <WALUTA_PLAT><![CDATA[" + IIf(vat.WALUTA.Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA_PLAT>" + vbCrLf
                    End If
                    Dok_str += "            <KURS_WALUTY_PLAT><![CDATA[" + "NBP" + "]]></KURS_WALUTY_PLAT>" + vbCrLf
                    Dok_str += "            <NOTOWANIE_WALUTY_ILE_PLAT>1</NOTOWANIE_WALUTY_ILE_PLAT>" + vbCrLf
                    Dok_str += "            <NOTOWANIE_WALUTY_ZA_ILE_PLAT>1</NOTOWANIE_WALUTY_ZA_ILE_PLAT>" + vbCrLf
                    ' The PLN amount equals the document amount. No conversion is applied, which
                    ' matches the 1-for-1 quotation written for the payment.
                    Dok_str += "            <KWOTA_PLN_PLAT>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA_PLN_PLAT>" + vbCrLf
                    ' For sales, a correction is an outflow and anything else an inflow. Purchases at
                    ' the payment section use the opposite rule.
                    Dok_str += "            <KIERUNEK>" + IIf(If(vat.KOREKTA, "").Trim <> "", "rozchód", "przychód") + "</KIERUNEK>" + vbCrLf
                    Dok_str += "            <PODLEGA_ROZLICZENIU>" + "tak" + "</PODLEGA_ROZLICZENIU>" + vbCrLf
                    Dok_str += "            <KONTO><![CDATA[]]></KONTO>" + vbCrLf
                    Dok_str += "            <NIE_NALICZAJ_ODSETEK>Nie</NIE_NALICZAJ_ODSETEK>" + vbCrLf
                    Dok_str += "            <PRZELEW_SEPA>Nie</PRZELEW_SEPA>" + vbCrLf
                    Dok_str += "            <DATA_KURSU_PLAT><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_KURSU_PLAT>" + vbCrLf
                    If Not If(vat.WALUTA, "") = "" Then
                        Dok_str += "      <WALUTA_DOK><![CDATA[" + IIf(vat.WALUTA.Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA_DOK>" + vbCrLf
                    End If
                    Dok_str += "            <PLATNOSC_TYP_PODMIOTU><![CDATA[kontrahent]]></PLATNOSC_TYP_PODMIOTU>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT><![CDATA[" + vat.PODMIOT + "]]></PLATNOSC_PODMIOT>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT_ID><![CDATA[" + vat.PODMIOT + "]]></PLATNOSC_PODMIOT_ID>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT_NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></PLATNOSC_PODMIOT_NIP>" + vbCrLf
                    ' The first transfer-title line reads Zapłata za followed by the document
                    ' number, for example Zapłata za FV/7. The other three lines are written
                    ' empty.
                    Dok_str += "            <PLAT_ELIXIR_O1><![CDATA[" + "Zapłata za " + vat.NUMER + "]]></PLAT_ELIXIR_O1>" + vbCrLf
                    Dok_str += "            <PLAT_ELIXIR_O2><![CDATA[" + "]]></PLAT_ELIXIR_O2>" + vbCrLf
                    Dok_str += "            <PLAT_ELIXIR_O3><![CDATA[" + "]]></PLAT_ELIXIR_O3>" + vbCrLf
                    Dok_str += "            <PLAT_ELIXIR_O4><![CDATA[" + "]]></PLAT_ELIXIR_O4>" + vbCrLf
                    Dok_str += "         </PLATNOSC>" + vbCrLf
                    ' Only sales documents whose payment form equals the configured Forma_Platnosci
                    ' exactly get a cash entry and a settlement. Forms read from REJESTRY_PAR are
                    ' uppercased at reading, but the setting is only trimmed, so for receipts the
                    ' setting must be entered in uppercase to match.
                    If vat.FORMA_PLATNOSCI = Forma_Platnosci Then


                        ' The cash entry goes into zapisy rather than Dok_str. It therefore ends
                        ' up in the cash report after the purchase section, not inside this sales
                        ' document.
                        zapisy += "        <ZAPIS_KB>" + vbCrLf
                        ' Entry numbers reuse numeratornr, which counts every sales document, so
                        ' they can have gaps. If only the second and third sales match the cash
                        ' form, their entries are RVS/2/<year> and RVS/3/<year> with LP 2 and 3,
                        ' where each year comes from that document's issue date.
                        zapisy += "          <ID_ZRODLA_ZAPISU><![CDATA[" + "RVS/" + CStr(numeratornr) + "/" + Format(vat.DATA_WYSTAWIENIA, "yyyy") + "]]></ID_ZRODLA_ZAPISU>" + vbCrLf
                        zapisy += "          <SYMBOL_DOKUMENTU_ZAPISU><![CDATA[" + "RVS" + "]]></SYMBOL_DOKUMENTU_ZAPISU>" + vbCrLf
                        zapisy += "          <DATA_DOK><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_DOK>" + vbCrLf
                        zapisy += "          <NUMER_ZAPISU><![CDATA[" + "RVS/" + CStr(numeratornr) + "/" + Format(vat.DATA_WYSTAWIENIA, "yyyy") + "]]></NUMER_ZAPISU>" + vbCrLf
                        zapisy += "          <NUMERATOR_NUMER_NR_ZAPISU>" + CStr(numeratornr) + "</NUMERATOR_NUMER_NR_ZAPISU>" + vbCrLf
                        ' NUMER_OBCY_ZAPISU carries the sales document number, the only place in
                        ' the entry where that number appears.
                        zapisy += "          <NUMER_OBCY_ZAPISU><![CDATA[" + vat.NUMER + "]]></NUMER_OBCY_ZAPISU>" + vbCrLf
                        zapisy += "          <LP>" + CStr(numeratornr) + "</LP>" + vbCrLf
                        ' The cash entry type is the substituted payment form from the settings, not
                        ' the form read from the file.
                        zapisy += "          <TYP>" + Forma_Platnosci_Ustalona + "</TYP>" + vbCrLf
                        ' KWOTA and KWOTA_PLN repeat the payment's absolute total, for example 123
                        ' for 100 net and 23 VAT.
                        zapisy += "          <KWOTA>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA>" + vbCrLf
                        ' Unlike the register's WALUTA element, this one is written even when no
                        ' currency was read, and a PLN currency gives an empty value.
                        zapisy += "          <WALUTA><![CDATA[" + IIf(If(vat.WALUTA, "").Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA>" + vbCrLf
                        zapisy += "          <WALUTA_DOK><![CDATA[" + IIf(If(vat.WALUTA, "").Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA_DOK>" + vbCrLf
                        zapisy += "          <KURS_WALUTY><![CDATA[" + "NBP" + "]]></KURS_WALUTY>" + vbCrLf
                        zapisy += "          <NOTOWANIE_WALUTY_ILE>1</NOTOWANIE_WALUTY_ILE>" + vbCrLf
                        zapisy += "          <NOTOWANIE_WALUTY_ZA_ILE>1</NOTOWANIE_WALUTY_ZA_ILE>" + vbCrLf
                        zapisy += "          <DATA_KURSU><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_KURSU>" + vbCrLf
                        zapisy += "          <KWOTA_PLN>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA_PLN>" + vbCrLf
                        ' The cash entry is always an inflow, even for a correction whose payment
                        ' above is written as an outflow.
                        zapisy += "          <KIERUNEK>" + "przychód" + "</KIERUNEK>" + vbCrLf
                        zapisy += "          <PODLEGA_ROZLICZENIU>" + "tak" + "</PODLEGA_ROZLICZENIU>" + vbCrLf
                        zapisy += "          <JEST_WYNAGRODZENIEM>" + "Nie" + "</JEST_WYNAGRODZENIEM>" + vbCrLf
                        zapisy += "          <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" + vbCrLf
                        zapisy += "          <PODMIOT><![CDATA[" + vat.PODMIOT + "]]></PODMIOT>" + vbCrLf
                        zapisy += "          <PODMIOT_ID><![CDATA[" + vat.PODMIOT + "]]></PODMIOT_ID>" + vbCrLf
                        ' OPIS is written unconditionally here, so a receipt register's multi-line
                        ' receipt list also lands in its cash entry.
                        zapisy += "          <OPIS><![CDATA[" + vat.OPIS + "]]></OPIS>" + vbCrLf

                        zapisy += "          <SPLIT_PAYMENT>" + "Nie" + "</SPLIT_PAYMENT>" + vbCrLf

                        zapisy += "          <ZAPIS_VAT>" + "Nie" + "</ZAPIS_VAT>" + vbCrLf

                        zapisy += "          <KWOTY_DODATKOWE/>" + vbCrLf
                        zapisy += "        </ZAPIS_KB>" + vbCrLf

                        ' Settlement pieces are joined without line breaks, so all settlements end
                        ' up on one line of the file. XML parsing treats this the same as separate
                        ' lines.
                        rozlicz += "  <ROZLICZENIE>"
                        ' Every settlement gets a fresh GUID as its source id. Running the export
                        ' twice therefore gives different ids for the same data.
                        rozlicz += "    <ID_ZRODLA>" + "<![CDATA[" + Guid.NewGuid.ToString + "]]></ID_ZRODLA>"
                        ' The left document is the cash entry, named by the same RVS/n/year string
                        ' as its ID_ZRODLA_ZAPISU and NUMER_ZAPISU. numeratornr has not changed
                        ' since the entry was built, so the strings agree.
                        rozlicz += "    <NUMER_LEWEGO_DOKUMENTU>" + "<![CDATA[RVS/" + CStr(numeratornr) + "/" + Format(vat.DATA_WYSTAWIENIA, "yyyy") + "]]></NUMER_LEWEGO_DOKUMENTU>"
                        rozlicz += "    <ROWID_LEWEGO>" + "<![CDATA[RVS/" + CStr(numeratornr) + "/" + Format(vat.DATA_WYSTAWIENIA, "yyyy") + "]]></ROWID_LEWEGO>"
                        ' The right-hand document is identified as PODMIOT_NUMER, the same string as
                        ' the sales document's ID_ZRODLA and ID_ZRODLA_PLAT. Changing the format in
                        ' one place and not the others breaks the settlement link.
                        rozlicz += "    <NUMER_PRAWEGO_DOKUMENTU>" + "<![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></NUMER_PRAWEGO_DOKUMENTU>"
                        rozlicz += "    <ROWID_PRAWEGO>" + "<![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></ROWID_PRAWEGO>"
                        rozlicz += "    <DATA_DOKUMENTU><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_DOKUMENTU>"
                        ' The left side is typed zapis and the right side zdarzenie, matching the
                        ' cash entry and the sales document named above.
                        rozlicz += "    <TYP_LEWEGO_DOKUMENTU>" + "zapis" + "</TYP_LEWEGO_DOKUMENTU>"
                        rozlicz += "    <TYP_PRAWEGO_DOKUMENTU>" + "zdarzenie" + "</TYP_PRAWEGO_DOKUMENTU>"
                        ' The settled amount is the same absolute total as the payment and the
                        ' cash entry, so all three carry one number.
                        rozlicz += "    <KWOTA>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA>"
                        rozlicz += "  </ROZLICZENIE>"

                    End If
                    Dok_str += "      </PLATNOSCI>" + vbCrLf
                    Dok_str += "      <ATRYBUTY/>" + vbCrLf
                    Dok_str += "    </REJESTR_SPRZEDAZY_VAT>" + vbCrLf
                    dok += Dok_str
                End If

            Next
            dok += "  </REJESTRY_SPRZEDAZY_VAT>" + vbCrLf

            ' The purchase section holds the registers read from REJESTRY_ZAKUPU or
            ' REJESTRY_ZAKUPU_VAT, the only ones read with Czy_Sprzedaz False.
            dok += "  <REJESTRY_ZAKUPU_VAT>" + vbCrLf
            dok += "    <WERSJA>2.00</WERSJA>" + vbCrLf
            ' Nadawca 
            dok += "   <BAZA_ZRD_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_ZRD_ID>" + vbCrLf
            ' Odbiorca 
            dok += "   <BAZA_DOC_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_DOC_ID>" + vbCrLf
            ' This second pass over the same list writes only purchases, in list order, and skips
            ' everything already written as sales.
            For Each vat As _RejestrVAT In JK_Rejestry.RejestryVAT
                If Not vat.Czy_Sprzedaz Then
                    numeratornr += 1
                    ' Outside the demo, numeratornr is not reset between the loops, so purchases
                    ' continue the count after the sales.
                    If _Czy_Wersja_Demo And (numeratornr > 2) Then
                        numeratornr = 0
                        Exit For
                    End If
                    Dim Dok_str As String = ""
                    Dok_str += "    <REJESTR_ZAKUPU_VAT>" + vbCrLf
                    ' Purchases use the same PODMIOT_NUMER id format as sales. A purchase and a
                    ' sale with the same contractor and number therefore get the same id string,
                    ' in different sections.
                    Dok_str += "      <ID_ZRODLA><![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></ID_ZRODLA>" + vbCrLf
                    Dok_str += "      <MODUL>Handel</MODUL>" + vbCrLf
                    Dok_str += "      <TYP>Faktura zakupu</TYP>" + vbCrLf
                    Dok_str += "      <REJESTR><![CDATA[ZAKUP]]></REJESTR>" + vbCrLf
                    ' Purchase issue dates also widen data_od and data_do. They shape the cash
                    ' report's dates and number even though purchases add no cash entries: when
                    ' the earliest purchase was issued on 2 January, the report opens on that day
                    ' and its number takes 0102.
                    data_od = IIf(data_od > Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), data_od)
                    data_do = IIf(data_do < Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd"), data_do)

                    Dok_str += "      <DATA_WYSTAWIENIA><![CDATA[" + Format(vat.DATA_WYSTAWIENIA, "yyyy-MM-dd") + "]]></DATA_WYSTAWIENIA>" + vbCrLf
                    Dok_str += "      <DATA_ZAKUPU><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_ZAKUPU>" + vbCrLf
                    ' The receipt date is written as read, and the tax dates and the VAT-7 period
                    ' below all follow it.
                    Dok_str += "      <DATA_WPLYWU><![CDATA[" + Format(vat.DATA_WPLYWU, "yyyy-MM-dd") + "]]></DATA_WPLYWU>" + vbCrLf
                    Dok_str += "      <TERMIN><![CDATA[" + Format(vat.TERMIN, "yyyy-MM-dd") + "]]></TERMIN>" + vbCrLf
                    ' For purchases, the tax-obligation date, the deduction date and the VAT-7 period
                    ' all follow the receipt date. For sales they follow the issue date.
                    Dok_str += "      <DATA_DATAOBOWIAZKUPODATKOWEGO><![CDATA[" + Format(vat.DATA_WPLYWU, "yyyy-MM-dd") + "]]></DATA_DATAOBOWIAZKUPODATKOWEGO>" + vbCrLf
                    Dok_str += "      <DATA_DATAPRAWAODLICZENIA><![CDATA[" + Format(vat.DATA_WPLYWU, "yyyy-MM-dd") + "]]></DATA_DATAPRAWAODLICZENIA>" + vbCrLf
                    Dok_str += "      <NUMER><![CDATA[" + vat.NUMER + "]]></NUMER>" + vbCrLf
                    If Not If(vat.KOREKTA, "") = "" Then
                        Dok_str += "       <KOREKTA>" + IIf(If(vat.KOREKTA, "").Trim <> "", "Tak", "Nie") + "</KOREKTA>" + vbCrLf
                    End If
                    If Not If(vat.KOREKTA, "") = "" Then
                        Dok_str += "       <KOREKTA_NUMER><![CDATA[" + vat.KOREKTA + "]]></KOREKTA_NUMER>" + vbCrLf
                    End If
                    Dok_str += "       <EKSPORT>" + "krajowy" + "</EKSPORT>" + vbCrLf
                    If Not If(vat.FINALNY, "") = "" Then
                        Dok_str += "       <FINALNY>" + vat.FINALNY + "</FINALNY>" + vbCrLf
                    End If
                    Dok_str += "       <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" + vbCrLf
                    Dok_str += "       <PODMIOT><![CDATA[" + vat.PODMIOT + "]]></PODMIOT>" + vbCrLf
                    ' Purchases always take name and address from the contractor found by akronim.
                    ' Each element is written even when it is empty, unlike the optional elements of
                    ' sales.
                    Dim Kontrahent As _KONTRAHENT = JK_Kontrahenci.OddajKontrahenta_AKRONIM(vat.PODMIOT)
                    ' For purchases the subject NIP comes from the NIP field, while PLATNIK_NIP
                    ' and the payment's NIP come from PODMIOT_NIP. The two are read from separate
                    ' elements and can differ.
                    Dok_str += "       <PODMIOT_NIP><![CDATA[" + vat.NIP + "]]></PODMIOT_NIP>" + vbCrLf
                    Dok_str += "       <NAZWA1><![CDATA[" + Kontrahent.ADRESY(0).NAZWA1 + "]]></NAZWA1>" + vbCrLf
                    Dok_str += "       <NAZWA2><![CDATA[" + Kontrahent.ADRESY(0).NAZWA2 + "]]></NAZWA2>" + vbCrLf
                    Dok_str += "       <NAZWA3><![CDATA[" + Kontrahent.ADRESY(0).NAZWA3 + "]]></NAZWA3>" + vbCrLf
                    Dok_str += "       <NIP><![CDATA[" + vat.NIP + "]]></NIP>" + vbCrLf
                    Dok_str += "       <KRAJ><![CDATA[" + Kontrahent.ADRESY(0).KRAJ + "]]></KRAJ>" + vbCrLf
                    Dok_str += "       <ULICA><![CDATA[" + Kontrahent.ADRESY(0).ULICA + "]]></ULICA>" + vbCrLf
                    Dok_str += "       <NR_DOMU><![CDATA[" + Kontrahent.ADRESY(0).NR_DOMU + "]]></NR_DOMU>" + vbCrLf
                    Dok_str += "       <NR_LOKALU><![CDATA[" + Kontrahent.ADRESY(0).NR_LOKALU + "]]></NR_LOKALU>" + vbCrLf
                    Dok_str += "       <MIASTO><![CDATA[" + Kontrahent.ADRESY(0).MIASTO + "]]></MIASTO>" + vbCrLf
                    Dok_str += "       <KOD_POCZTOWY><![CDATA[" + Kontrahent.ADRESY(0).KOD_POCZTOWY + "]]></KOD_POCZTOWY>" + vbCrLf
                    Dok_str += "       <DODATKOWE><![CDATA[" + Kontrahent.ADRESY(0).DODATKOWE + "]]></DODATKOWE>" + vbCrLf
                    Dok_str += "       <TYP_PLATNIKA><![CDATA[kontrahent]]></TYP_PLATNIKA>" + vbCrLf
                    ' Unlike sales, PLATNIK and PLATNIK_NIP are written even when empty.
                    Dok_str += "       <PLATNIK><![CDATA[" + vat.PODMIOT + "]]></PLATNIK>" + vbCrLf
                    Dok_str += "       <PLATNIK_NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></PLATNIK_NIP>" + vbCrLf
                    If Not If(vat.PESEL, "") = "" Then
                        Dok_str += "       <PESEL><![CDATA[" + vat.PESEL + "]]></PESEL>" + vbCrLf
                    End If

                    If Not If(vat.OPIS, "") = "" Then
                        Dok_str += "      <OPIS><![CDATA[" + vat.OPIS + "]]></OPIS>" + vbCrLf
                    End If
                    If Not If(vat.WALUTA, "") = "" Then
                        Dok_str += "      <WALUTA><![CDATA[" + IIf(vat.WALUTA.Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA>" + vbCrLf
                    End If
                    ' Purchases write no FORMA_PLATNOSCI_ID, and their payment carries no matching
                    ' id either, so the GUID link used for sales does not exist here.
                    Dok_str += "      <FORMA_PLATNOSCI><![CDATA[" + vat.FORMA_PLATNOSCI + "]]></FORMA_PLATNOSCI>" + vbCrLf
                    ' The VAT-7 period is the receipt date as yyyyMM, so a document received in March
                    ' of a year gives yyyy03.
                    Dok_str += "      <DEKLARACJA_VAT7><![CDATA[" + Format(vat.DATA_WPLYWU, "yyyyMM") + "]]></DEKLARACJA_VAT7>" + vbCrLf


                    Dok_str += "      <DATA_KURSU><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_KURSU>" + vbCrLf
                    Dok_str += "      <DATA_KURSU_2><![CDATA[" + Format(vat.DATA_SPRZEDAZY, "yyyy-MM-dd") + "]]></DATA_KURSU_2>" + vbCrLf

                    Dok_str += "      <POZYCJE>" + vbCrLf
                    ' A single position marked "T" sets VatOdwrocony for the whole document. The
                    ' payment amount then becomes SumaNettoSYS alone, without the VAT of any other
                    ' position. For 1000 net and 230 VAT on a reverse-charge invoice, the payment is
                    ' 1000.
                    Dim VatOdwrocony As Boolean = False
                    For Each p As _PozycjaVAT In vat.PozycjeVAT
                        Dim Pozycja As String = ""
                        Pozycja += "         <POZYCJA>" + vbCrLf
                        ' Reverse-charge positions are written with rate 0, status "nie podlega" and
                        ' zero VAT. Their net amount is kept as read.
                        If If(p.CZY_VAT_ODWROCONY, "").Trim.ToUpper = "T" Then
                            VatOdwrocony = True
                            Pozycja += "            <STAWKA_VAT>0</STAWKA_VAT>" + vbCrLf
                            Pozycja += "            <STATUS_VAT>" + "nie podlega" + "</STATUS_VAT>" + vbCrLf
                            Pozycja += "            <NETTO>" + p.NETTO.ToString.Replace(",", ".") + "</NETTO>" + vbCrLf
                            Pozycja += "            <VAT>0</VAT>" + vbCrLf
                            ' NETTO_SYS keeps the usual fallback to NETTO, while VAT and VAT_SYS
                            ' are forced to 0 for a reverse-charge position.
                            Pozycja += "            <NETTO_SYS>" + IIf(p.NETTO_SYS <> 0, p.NETTO_SYS.ToString.Replace(",", "."), p.NETTO.ToString.Replace(",", ".")) + "</NETTO_SYS>" + vbCrLf
                            Pozycja += "            <VAT_SYS>0</VAT_SYS>" + vbCrLf
                            Pozycja += "            <RODZAJ_ZAKUPU>" + "Towary" + "</RODZAJ_ZAKUPU>" + vbCrLf
                        Else
                            ' Ordinary purchase positions are written like sales positions, as
                            ' taxed whatever STATUS_VAT was read. Only RODZAJ_ZAKUPU takes the
                            ' place of RODZAJ_SPRZEDAZY.
                            Pozycja += "            <STAWKA_VAT>" + CStr(p.STAWKA_VAT) + "</STAWKA_VAT>" + vbCrLf
                            Pozycja += "            <STATUS_VAT>" + "opodatkowana" + "</STATUS_VAT>" + vbCrLf
                            Pozycja += "            <NETTO>" + p.NETTO.ToString.Replace(",", ".") + "</NETTO>" + vbCrLf
                            Pozycja += "            <VAT>" + p.VAT.ToString.Replace(",", ".") + "</VAT>" + vbCrLf
                            Pozycja += "            <NETTO_SYS>" + IIf(p.NETTO_SYS <> 0, p.NETTO_SYS.ToString.Replace(",", "."), p.NETTO.ToString.Replace(",", ".")) + "</NETTO_SYS>" + vbCrLf
                            Pozycja += "            <VAT_SYS>" + IIf(p.VAT_SYS <> 0, p.VAT_SYS.ToString.Replace(",", "."), p.VAT.ToString.Replace(",", ".")) + "</VAT_SYS>" + vbCrLf
                            Pozycja += "            <RODZAJ_ZAKUPU>" + "Towary" + "</RODZAJ_ZAKUPU>" + vbCrLf
                        End If
                        Pozycja += "         </POZYCJA>" + vbCrLf
                        Dok_str += Pozycja
                    Next

                    Dok_str += "      </POZYCJE>" + vbCrLf

                    Dok_str += "      <PLATNOSCI>" + vbCrLf
                    Dok_str += "         <PLATNOSC>" + vbCrLf
                    Dok_str += "            <ID_ZRODLA_PLAT><![CDATA[" + vat.PODMIOT + "_" + vat.NUMER + "]]></ID_ZRODLA_PLAT>" + vbCrLf
                    Dok_str += "            <TERMIN_PLAT><![CDATA[" + Format(vat.TERMIN, "yyyy-MM-dd") + "]]></TERMIN_PLAT>" + vbCrLf
                    Dok_str += "            <FORMA_PLATNOSCI_PLAT><![CDATA[" + vat.FORMA_PLATNOSCI + "]]></FORMA_PLATNOSCI_PLAT>" + vbCrLf
                    If VatOdwrocony Then
                        Dok_str += "            <KWOTA_PLAT>" + Math.Abs(vat.SumaNettoSYS).ToString.Replace(",", ".") + "</KWOTA_PLAT>" + vbCrLf
                    Else
                        Dok_str += "            <KWOTA_PLAT>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA_PLAT>" + vbCrLf
                    End If
                    ' For purchases, WALUTA_PLAT and WALUTA_DOK are always written. They are empty
                    ' for PLN or when no currency was read.
                    Dok_str += "      <WALUTA_PLAT><![CDATA[" + IIf(If(vat.WALUTA, "").Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA_PLAT>" + vbCrLf
                    If VatOdwrocony Then
                        Dok_str += "            <KWOTA_PLN_PLAT>" + Math.Abs(vat.SumaNettoSYS).ToString.Replace(",", ".") + "</KWOTA_PLN_PLAT>" + vbCrLf
                    Else
                        Dok_str += "            <KWOTA_PLN_PLAT>" + Math.Abs(vat.SumaNettoSYS + vat.SumaVATSYS).ToString.Replace(",", ".") + "</KWOTA_PLN_PLAT>" + vbCrLf
                    End If

                    ' For purchases, a document without a correction number is an outflow and a
                    ' correction is an inflow, the reverse of the sales rule.
                    Dok_str += "            <KIERUNEK>" + IIf(If(vat.KOREKTA, "").Trim = "", "rozchód", "przychód") + "</KIERUNEK>" + vbCrLf
                    Dok_str += "            <PODLEGA_ROZLICZENIU>" + "tak" + "</PODLEGA_ROZLICZENIU>" + vbCrLf
                    Dok_str += "      <WALUTA_DOK><![CDATA[" + IIf(If(vat.WALUTA, "").Trim = "PLN", "", vat.WALUTA) + "]]></WALUTA_DOK>" + vbCrLf
                    Dok_str += "            <PLATNOSC_TYP_PODMIOTU><![CDATA[kontrahent]]></PLATNOSC_TYP_PODMIOTU>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT><![CDATA[" + vat.PODMIOT + "]]></PLATNOSC_PODMIOT>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT_ID><![CDATA[" + vat.PODMIOT + "]]></PLATNOSC_PODMIOT_ID>" + vbCrLf
                    Dok_str += "            <PLATNOSC_PODMIOT_NIP><![CDATA[" + vat.PODMIOT_NIP + "]]></PLATNOSC_PODMIOT_NIP>" + vbCrLf
                    Dok_str += "         </PLATNOSC>" + vbCrLf
                    Dok_str += "      </PLATNOSCI>" + vbCrLf
                    Dok_str += "      <ATRYBUTY/>" + vbCrLf
                    Dok_str += "    </REJESTR_ZAKUPU_VAT>" + vbCrLf
                    dok += Dok_str
                End If

            Next

            dok += "  </REJESTRY_ZAKUPU_VAT>" + vbCrLf


            ' The cash report and settlements are written only when at least one cash entry was built.
            ' Purchases never add entries, so a file with purchases only never has these sections.
            If Not (zapisy.Trim = "") Then
                ' The same "KASA" string serves as report id, account, account id and the last part of
                ' the report number.
                Dim kb As String = "KASA"
                ' raport kb
                dok += "<RAPORTY_KB>" + vbCrLf
                dok += "    <WERSJA>2.00</WERSJA>" + vbCrLf
                ' The cash report and settlement sections carry only BAZA_DOC_ID, without the
                ' BAZA_ZRD_ID that the register sections have.
                dok += "    <BAZA_DOC_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_DOC_ID>" + vbCrLf
                ' A single RAPORT_KB holds every cash entry of the file, whatever the dates of the
                ' documents behind them.
                dok += "    <RAPORT_KB>" + vbCrLf

                dok += "      <ID_ZRODLA><![CDATA[" + kb + "]]></ID_ZRODLA>" + vbCrLf
                dok += "      <RACHUNEK><![CDATA[" + kb + "]]></RACHUNEK>" + vbCrLf
                dok += "      <RACHUNEK_ID><![CDATA[" + kb + "]]></RACHUNEK_ID>" + vbCrLf
                ' The report opens on data_od and closes on data_do. Together they span all
                ' exported sales and purchase issue dates and today.
                dok += "      <DATA_OTWARCIA><![CDATA[" + data_od + "]]></DATA_OTWARCIA>" + vbCrLf
                dok += "      <DATA_ZAMKNIECIA><![CDATA[" + data_do + "]]></DATA_ZAMKNIECIA>" + vbCrLf
                dok += "      <SYMBOL_DOKUMENTU><![CDATA[RKB]]></SYMBOL_DOKUMENTU>" + vbCrLf
                ' SYMBOL_DOKUMENTU_ID is a new GUID on every export, so it differs between two
                ' runs over the same data.
                dok += "      <SYMBOL_DOKUMENTU_ID><![CDATA[" + Guid.NewGuid.ToString + "]]></SYMBOL_DOKUMENTU_ID>" + vbCrLf
                ' The cash report number comes from data_od. An opening day of 5 March gives
                ' RKB/0305/<year>/KASA, and the same "0305" becomes NUMERATOR_NUMER_NR.
                dok += "      <NUMER><![CDATA[" + "RKB/" + Format(CDate(data_od), "MMdd") + "/" + Format(CDate(data_od), "yyyy") + "/" + kb + "]]></NUMER>" + vbCrLf
                dok += "      <NUMERATOR_NUMER_NR>" + Format(CDate(data_od), "MMdd") + "</NUMERATOR_NUMER_NR>" + vbCrLf
                dok += "      <NUMER_OBCY><![CDATA[]]></NUMER_OBCY>" + vbCrLf
                dok += "      <ZAPISY_KB>" + vbCrLf
                dok += zapisy


                dok += "      </ZAPISY_KB>" + vbCrLf

                dok += "    </RAPORT_KB>" + vbCrLf
                dok += "  </RAPORTY_KB>" + vbCrLf

                ' Settlements follow the cash report, so both the cash entry and the sales
                ' document that each one names appear earlier in the file.
                dok += "<ROZLICZENIA>" + vbCrLf
                dok += "  <WERSJA>2.00</WERSJA>" + vbCrLf
                dok += "  <BAZA_DOC_ID>" + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim + "</BAZA_DOC_ID>" + vbCrLf
                dok += rozlicz
                dok += "</ROZLICZENIA>" + vbCrLf


            End If

            dok += "</ROOT>" + vbCrLf
            ' Zapisywanie XML

            oo()
            Dim saveFile As SaveFileDialog
            saveFile = New SaveFileDialog
            ' The dialog offers only XML files and starts with the *.xml placeholder as its file
            ' name.
            saveFile.Filter = "Plik XML|*.xml"
            saveFile.FileName = "*.xml"
            ' The document is built in memory. When the dialog is cancelled, nothing is written and
            ' the built text is lost.
            If saveFile.ShowDialog() = DialogResult.OK Then
                ' Encoding.UTF8 writes a byte order mark, and the False argument overwrites any
                ' existing file.
                Using writer As TextWriter = New StreamWriter(saveFile.FileName, False, System.Text.Encoding.UTF8)
                    writer.Write(dok)
                    writer.Flush()
                End Using
            End If

            oo()

        Catch ex As Exception
            ' When there is an inner exception, its message is added on its own line. Otherwise
            ' only the outer message is passed to the status.
            If Not IsNothing(ex.InnerException) Then
                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " + vbCrLf + ex.Message + vbCrLf + ex.InnerException.Message, False, "", False, False)
            Else
                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " + vbCrLf + ex.Message, False, "", False, False)
            End If
        End Try

        ' This runs after the Try block, so the status label is cleared after both success and
        ' failure.
        My.Application.DoEvents()
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    ''' <summary>
    ''' Reads one chosen file and shows its content. The steps are the open dialog, a full read into
    ''' memory, decoding by Grupa_RALMEBEX_Handel_SA, and then both grids refilled from the shared
    ''' lists. The progress indicator is shown once a file is chosen and hidden on every path after
    ''' that.
    ''' </summary>
    Private Sub Wczytaj_PLIK()
        ' Export is disabled at the start of every read. In this form only
        ' Grupa_RALMEBEX_Handel_SA enables it again, after a complete decode.
        Button_Zapisz.Text = "Rozpocznij import"
        Button_Zapisz.Enabled = False
        ' A byte order mark in the file still takes precedence over this encoding, because this
        ' StreamReader overload detects one.
        Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
        Dim Filter As String = "Plik XML|*.xml"
        Dim FileName As String = "*.xml"
        Dim Stream As System.IO.StreamReader

        ' The filter and file name are set on every call, overriding the Excel filter given in the
        ' designer.
        OpenFileDialog1.Filter = Filter
        OpenFileDialog1.FileName = FileName
        OpenFileDialog1.ShowDialog()
        ' Refresh repaints the form after the dialog closes, before the long read begins.
        Me.Refresh()

        ' The dialog result is not checked. Cancelling is recognised only because FileName is
        ' still the "*.xml" placeholder. The export button then stays disabled even if earlier
        ' data is still loaded.
        If OpenFileDialog1.FileName = FileName Then

            Exit Sub
        End If

        ' The progress indicator is centred on this form and appears only after a file was chosen,
        ' because the cancel check above leaves first.
        JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

        Dim DOK As String = ""
        Try
            ' The whole file is read as one string and handed to the decoder, so memory use grows
            ' with the file size.
            Stream = New StreamReader(OpenFileDialog1.FileName, encoding)
            DOK = Stream.ReadToEnd
            Stream.Close()

            ' When parsing returns False, the method leaves before the grids are cleared, so they
            ' still show the previous rows.
            If Not Grupa_RALMEBEX_Handel_SA(DOK) Then
                JK_Progres_Ukryj(JK_Progres)
                Exit Sub
            End If

            ' The grid is hidden while it is refilled and shown again after the last row.
            DGV_Kontrahenci.Visible = False
            DGV_Kontrahenci.Rows.Clear()
            If Not IsNothing(JK_Kontrahenci.Kontrahenci) Then
                ' kontrahenci
                For i As Integer = 0 To JK_Kontrahenci.Kontrahenci.Length - 1
                    ' Rows.Add(1) adds one empty row and returns its index, and the cells below
                    ' are filled through that index.
                    Dim r As Integer = DGV_Kontrahenci.Rows.Add(1)
                    ' vbCr puts the akronim and the NIP on two lines in a wrapping cell.
                    DGV_Kontrahenci.Rows(r).Cells("DGV_Kontrahenci_Kod").Value = JK_Kontrahenci.Kontrahenci(i).AKRONIM + vbCr + JK_Kontrahenci.Kontrahenci(i).ADRESY(0).NIP
                    DGV_Kontrahenci.Rows(r).Cells("DGV_Kontrahenci_Nazwa").Value = JK_Kontrahenci.Kontrahenci(i).ADRESY(0).NAZWA1
                    ' The ID cell stores the array index, tying each row to
                    ' JK_Kontrahenci.Kontrahenci at that position.
                    DGV_Kontrahenci.Rows(r).Cells("DGV_Kontrahenci_ID").Value = i
                    ' Integer and real division agree only for multiples of 10. Row 20 passes
                    ' because 2 = 2.0, and row 25 does not because 2 differs from 2.5, so messages
                    ' are pumped every tenth row.
                    If i \ 10 = i / 10 Then
                        My.Application.DoEvents()
                    End If
                Next
            End If
            DGV_Kontrahenci.Visible = True
            My.Application.DoEvents()

            oo()

            ' The grid is hidden and its layout suspended while rows are added, and shown again
            ' after the loop.
            DGV_Dokumenty.Visible = False
            DGV_Dokumenty.SuspendLayout()
            DGV_Dokumenty.Rows.Clear()
            If Not IsNothing(JK_Rejestry.RejestryVAT) Then
                For i As Integer = 0 To JK_Rejestry.RejestryVAT.Length - 1
                    Dim r As Integer = DGV_Dokumenty.Rows.Add(1)
                    ' The number and the NIP share one cell on two lines, as in the contractor
                    ' grid.
                    DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_Numer").Value = JK_Rejestry.RejestryVAT(i).NUMER + vbCr + JK_Rejestry.RejestryVAT(i).NIP
                    ' When a contractor with the document's NIP is found, its name is appended
                    ' directly to the document's NAZWA1, with no separator.
                    If Not IsNothing(JK_Kontrahenci.OddajKontrahenta_NIP(If(JK_Rejestry.RejestryVAT(i).NIP, "")).ADRESY) Then
                        DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_Nazwa").Value = JK_Rejestry.RejestryVAT(i).NAZWA1 + JK_Kontrahenci.OddajKontrahenta_NIP(If(JK_Rejestry.RejestryVAT(i).NIP, "")).ADRESY(0).NAZWA1
                    Else
                        DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_Nazwa").Value = JK_Rejestry.RejestryVAT(i).NAZWA1
                    End If
                    ' The amounts shown are the SYS totals computed while reading, including the
                    ' fallback to the plain sums.
                    DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_KwotaNetto").Value = JK_Rejestry.RejestryVAT(i).SumaNettoSYS
                    DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_KwotaVAT").Value = JK_Rejestry.RejestryVAT(i).SumaVATSYS
                    ' The ID cell keeps the index into JK_Rejestry.RejestryVAT, in the same way as
                    ' the contractor grid.
                    DGV_Dokumenty.Rows(r).Cells("DGV_Dokumenty_ID").Value = i
                    If i \ 10 = i / 10 Then
                        My.Application.DoEvents()
                    End If
                Next
            End If
            DGV_Dokumenty.ResumeLayout()
            DGV_Dokumenty.Visible = True
            My.Application.DoEvents()

            oo()


        Catch ex As Exception
            ' On a read error the message shows the exception text, and export stays disabled
            ' because the button was switched off at the start of this method.
            JK_Progres_Ukryj(JK_Progres)
            JK_Komunikat(_Tlo_System, _Ikona_Błąd, "Błąd odczytu pliku XML", ex.Message, "", _Button_Ikona_OK, "", _Button_Ikona_Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)

            Button_Zapisz.Text = "Rozpocznij import"
        End Try


        JK_Progres_Ukryj(JK_Progres)
        ' Clearing the selection leaves no contractor row marked after a refill.
        DGV_Kontrahenci.ClearSelection()

    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_PLIK()
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' The demo notice is shown before the dialog, and the cap itself is applied inside
        ' Zapisz_PLIK1.
        If _Czy_Wersja_Demo Then
            JK_Komunikat(_Tlo_System, _Ikona_Informacja, "", "||Wersja DEMO zapisisuje tylko 2 dokumenty!", "", _Button_Ikona_OK, "", _Button_Ikona_Brak, False, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)
        End If
        Zapisz_PLIK()
    End Sub

    Private Sub Zapisz_PLIK()
        Zapisz_PLIK1()
        ' The button is disabled after every save attempt, including a cancelled one, so the file
        ' must be read again to export again.
        Button_Zapisz.Enabled = False
    End Sub

    ''' <summary>
    ''' This parses the whole export into JK_Kontrahenci and JK_Rejestry. It returns False only when
    ''' a receipt register names an unknown contractor. XML structure and decoding errors are shown
    ''' to the user, but the function still returns True, and the export button stays disabled.
    ''' </summary>
    Function Grupa_RALMEBEX_Handel_SA(ByVal dok As String) As Boolean
        Grupa_RALMEBEX_Handel_SA = True

        ' The global state is cleared first, so a new file replaces the previous one instead of
        ' being added to it.
        JK_Dokument = Nothing
        JK_Kontrahenci = Nothing
        JK_Rejestry = Nothing

        Try
            ' LoadXml parses the whole string at once. Malformed XML throws here, before anything
            ' is added, and lands in the outer structure-error catch.
            Dim DOC As New XmlDataDocument()
            DOC.LoadXml(dok)
            Try
                ' Only elements of the document are walked. Their children are the sections, which
                ' are matched by name in any case of letters. Unknown sections are passed over.
                For Each n As Object In DOC
                    If TypeOf n Is XmlElement Then
                        ' The loop variable is typed XmlElement, so each child node is converted
                        ' to it. A comment or text node directly inside the root raises an invalid
                        ' cast and ends decoding in the inner catch, and the nested loops below
                        ' behave the same.
                        For Each e As XmlElement In n
                            Select Case e.Name.ToUpper
                                Case "KONTRAHENCI".ToUpper
                                    For Each element As XmlElement In e
                                        If element.Name.ToUpper = "KONTRAHENT".ToUpper Then
                                            ' lista atrybutów
                                            Dim kontrahent As New _KONTRAHENT
                                            Dim adres As New _ADRES
                                            For Each al As XmlElement In element
                                                Select Case al.Name.ToUpper

                                                    ' CSK and AKRONIM both set the akronim, and
                                                    ' whichever comes later in the element wins. The
                                                    ' value is not trimmed, unlike the other fields read
                                                    ' here.
                                                    Case "CSK".ToUpper, "AKRONIM".ToUpper
                                                        kontrahent.AKRONIM = If(al.InnerText, "")
                                                    Case "NAZWA_PELNA_1".ToUpper
                                                        ' Mid keeps at most the first 50 characters of the
                                                        ' name.
                                                        adres.NAZWA1 = Mid(If(al.InnerText.Trim, ""), 1, 50)
                                                    Case "NAZWA_PELNA_2".ToUpper
                                                        adres.NAZWA2 = Mid(If(al.InnerText.Trim, ""), 51, 100)
                                                    Case "NIP".ToUpper
                                                        ' NIP loses dashes and spaces here, so 123-456-78-90
                                                        ' is stored as 1234567890. Later lookups by NIP
                                                        ' strip the same characters to match.
                                                        adres.NIP = If(al.InnerText.Trim, "").Replace("-", "").Replace(" ", "")
                                                        If adres.NIP = "1111111111" Then
                                                            oo()
                                                        End If
                                                    Case "REGON".ToUpper
                                                        adres.REGON = If(al.InnerText.Trim, "")
                                                    Case "PESEL".ToUpper
                                                        adres.PESEL = If(al.InnerText.Trim, "")
                                                    Case "DETALISTA".ToUpper, "FINALNY".ToUpper
                                                        ' Only an exact uppercase "T" gives "Tak". Any other
                                                        ' value, including "t", gives "Nie".
                                                        kontrahent.FINALNY = IIf(If(al.InnerText.Trim, "") = "T", "Tak", "Nie")
                                                    Case "KONTRAHENT_PL".ToUpper
                                                        ' KONTRAHENT_PL with T gives krajowy and any other
                                                        ' value an empty EKSPORT. An EKSPORT element read
                                                        ' later overwrites it with its own text.
                                                        kontrahent.EKSPORT = IIf(If(al.InnerText.Trim, "") = "T", "krajowy", "")
                                                    Case "EKSPORT".ToUpper
                                                        kontrahent.EKSPORT = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK_VAT".ToUpper
                                                        kontrahent.PLATNIK_VAT = If(al.InnerText.Trim, "")


                                                    Case "ADRESY".ToUpper
                                                        For Each A As XmlElement In al
                                                            If A.Name.ToUpper = "ADRES".ToUpper Then
                                                                ' Fields at contractor level and inside ADRES write
                                                                ' into the same address. For NIP or REGON given in
                                                                ' both places, the one read later wins.
                                                                For Each a_e As XmlElement In A
                                                                    Select Case a_e.Name.ToUpper
                                                                        Case "KOD_POCZTOWY".ToUpper
                                                                            adres.KOD_POCZTOWY = If(a_e.InnerText.Trim, "")
                                                                        Case "MIASTO".ToUpper
                                                                            adres.MIASTO = If(a_e.InnerText.Trim, "")
                                                                        Case "NR_DOMU".ToUpper
                                                                            adres.NR_DOMU = If(a_e.InnerText.Trim, "")
                                                                        Case "NR_LOKALU".ToUpper
                                                                            adres.NR_LOKALU = If(a_e.InnerText.Trim, "")
                                                                        Case "ULICA".ToUpper
                                                                            adres.ULICA = If(a_e.InnerText.Trim, "")
                                                                        Case "ADRES_1".ToUpper
                                                                            adres.DODATKOWE = If(a_e.InnerText.Trim, "")
                                                                        Case "ADRES_2".ToUpper
                                                                            ' ADRES_2 is appended to ADRES_1 with a space
                                                                            ' between them. This works only when ADRES_1 comes
                                                                            ' first, because ADRES_1 overwrites DODATKOWE.
                                                                            adres.DODATKOWE = (adres.DODATKOWE + " " + If(a_e.InnerText.Trim, "")).Trim
                                                                        Case "NAZWA1".ToUpper
                                                                            adres.NAZWA1 = Mid(If(a_e.InnerText.Trim, ""), 1, 50)
                                                                        Case "NAZWA2".ToUpper
                                                                            adres.NAZWA2 = Mid(If(a_e.InnerText.Trim, ""), 51, 100)
                                                                        Case "NIP".ToUpper
                                                                            adres.NIP = If(a_e.InnerText.Trim, "").Replace("-", "").Replace(" ", "")
                                                                        ' A DODATKOWE element replaces whatever ADRES_1 and
                                                                        ' ADRES_2 built when it comes after them, and it is
                                                                        ' extended by ADRES_2 when it comes before.
                                                                        Case "DODATKOWE".ToUpper
                                                                            adres.DODATKOWE = If(a_e.InnerText.Trim, "")
                                                                        Case "REGON".ToUpper
                                                                            adres.REGON = If(a_e.InnerText.Trim, "")
                                                                        Case Else
                                                                            oo()
                                                                    End Select

                                                                Next
                                                            End If
                                                        Next


                                                    Case Else
                                                        oo()
                                                End Select
                                            Next
                                            ' Every contractor gets exactly one address. All ADRES
                                            ' elements are merged into it, with later values
                                            ' overwriting earlier ones, and export reads only
                                            ' ADRESY(0).
                                            kontrahent.DodajAdres(adres)
                                            ' With the NIP-first setting, contractors that have a
                                            ' NIP are deduplicated by NIP, and the rest by
                                            ' akronim. A contractor with neither is not added.
                                            If _Szukaj_Najpierw_NIP Then
                                                If If(adres.NIP, "").Trim <> "" Then
                                                    JK_Kontrahenci.DodajKontrahentaJakGoNieMa_NIP(kontrahent, If(kontrahent.ADRESY(0).NIP, ""))
                                                Else
                                                    If If(kontrahent.AKRONIM, "") <> "" Then
                                                        JK_Kontrahenci.DodajKontrahentaJakGoNieMa_AKRONIM(kontrahent, kontrahent.AKRONIM)
                                                    Else
                                                        oo()
                                                    End If
                                                End If
                                            Else
                                                ' Without the NIP-first setting the akronim is
                                                ' preferred, and the NIP is used only for
                                                ' contractors that have no akronim.
                                                If If(kontrahent.AKRONIM, "") <> "" Then
                                                    JK_Kontrahenci.DodajKontrahentaJakGoNieMa_AKRONIM(kontrahent, kontrahent.AKRONIM)
                                                Else
                                                    If If(adres.NIP, "").Trim <> "" Then
                                                        JK_Kontrahenci.DodajKontrahentaJakGoNieMa_NIP(kontrahent, kontrahent.ADRESY(0).NIP)
                                                    Else
                                                        oo()
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Case "REJESTRY_PAR".ToUpper

                                    For Each element As XmlElement In e
                                        If element.Name.ToUpper = "REJESTR".ToUpper Then
                                            ' lista atrybutów
                                            Dim rejestr As New _RejestrVAT
                                            ' Receipt registers are loaded as sales documents and
                                            ' exported with them.
                                            rejestr.Czy_Sprzedaz = True
                                            For Each al As XmlElement In element
                                                oo()
                                                ' Empty elements are skipped in receipt registers.
                                                ' An empty WALUTA therefore never gets the PLN
                                                ' default here, and WALUTA stays unset.
                                                If Not If(al.InnerText.Trim, "") = "" Then
                                                    Select Case al.Name.ToUpper
                                                        Case "PARAGONY".ToUpper
                                                            Dim Opis As String = ""
                                                            ' Each PARAGON inside PARAGONY adds one line to
                                                            ' Opis, and the finished text replaces OPIS. A later
                                                            ' PARAGONY element in the same register therefore
                                                            ' discards the earlier list.
                                                            For Each A As XmlElement In al
                                                                ' Each receipt adds one line to OPIS in the form
                                                                ' "Par.:x;D.:y;D.VAT:z;" followed by a line break.
                                                                ' The case labels are already uppercase, so they
                                                                ' match the uppercased names.
                                                                If A.Name.ToUpper = "PARAGON" Then
                                                                    For Each A_E As XmlElement In A
                                                                        Select Case A_E.Name.ToUpper
                                                                            Case "TRANSAKCJA_PARAGONU".ToUpper
                                                                                Opis += "Par.:" + A_E.InnerText.Trim + ";"
                                                                            Case "DATA_WYSTAWIENIA_PAR"
                                                                                Opis += "D.:" + A_E.InnerText.Trim + ";"
                                                                            Case "DATA_VAT_PAR"
                                                                                Opis += "D.VAT:" + A_E.InnerText.Trim + ";"
                                                                        End Select
                                                                    Next
                                                                    ' The line break is added for every PARAGON, even
                                                                    ' when none of its three fields was present, which
                                                                    ' then gives an empty line.
                                                                    Opis += vbCrLf
                                                                End If
                                                            Next
                                                            rejestr.OPIS = Opis
                                                        Case "SYMBOL_REJESTRU".ToUpper
                                                            rejestr.REJESTR = If(al.InnerText.Trim, "")
                                                        Case "TRANSAKCJA".ToUpper
                                                            ' For receipts, TRANSAKCJA is the document number
                                                            ' used in ids, cash entries and the error message
                                                            ' below.
                                                            rejestr.NUMER = If(al.InnerText.Trim, "")
                                                        Case "KOREKTA".ToUpper
                                                            rejestr.KOREKTA = If(al.InnerText.Trim, "")
                                                        Case "CSK".ToUpper
                                                            rejestr.PODMIOT = If(al.InnerText.Trim, "")
                                                            ' A contractor is found here only if it was loaded
                                                            ' earlier in the same file, so the KONTRAHENCI
                                                            ' section must come before REJESTRY_PAR. If it does
                                                            ' not, the first receipt register stops the whole
                                                            ' read with False. Registers already added before
                                                            ' that point stay in JK_Rejestry.
                                                            Dim kontrahent = JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT)
                                                            ' An unknown akronim is recognised by the returned
                                                            ' contractor having no AKRONIM.
                                                            If IsNothing(kontrahent.AKRONIM) Then
                                                                ' The message shows NUMER only when TRANSAKCJA came
                                                                ' before CSK in the element. Otherwise NUMER is
                                                                ' still unset at this point.
                                                                JK_Komunikat(_Tlo_System, _Ikona_Błąd, "", "|Brak kontrahenta: " + rejestr.PODMIOT + "|TRANSAKCJA: " + rejestr.NUMER + "||Może jest już założony inny kontrahent o takim samym numerze NIP w programie źródłowym.||Przerywam wczytywanie danych!", "", _Button_Ikona_OK, "", _Button_Ikona_Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)
                                                                ' Leaving here skips the button update at the end of
                                                                ' decoding. Export stays disabled, and the caller
                                                                ' hides the progress and keeps the old grid rows.
                                                                Grupa_RALMEBEX_Handel_SA = False
                                                                Exit Function
                                                            End If

                                                            ' The contractor's first name line is copied onto
                                                            ' the receipt register. Without it, export would
                                                            ' fall back to the contractor lookup for NAZWA1.
                                                            rejestr.NAZWA1 = JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT).ADRESY(0).NAZWA1
                                                        Case "NIP".ToUpper
                                                            ' The same NIP fills both NIP and PODMIOT_NIP. Sales
                                                            ' export looks up the address by PODMIOT_NIP.
                                                            rejestr.NIP = If(al.InnerText.Trim, "")
                                                            rejestr.PODMIOT_NIP = If(al.InnerText.Trim, "")
                                                        Case "PESEL".ToUpper
                                                            rejestr.PESEL = If(al.InnerText.Trim, "")
                                                        Case "DATA_WYSTAWIENIA".ToUpper
                                                            rejestr.DATA_WYSTAWIENIA = al.InnerText.Trim
                                                        Case "DATA_SPRZEDAZY".ToUpper
                                                            rejestr.DATA_SPRZEDAZY = al.InnerText.Trim
                                                        Case "TERMIN_ZAPLATY".ToUpper
                                                            rejestr.TERMIN = al.InnerText.Trim
                                                        Case "WALUTA".ToUpper
                                                            rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                            ' An empty currency becomes PLN here, and export
                                                            ' writes PLN back as an empty element.
                                                            rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                        ' SYMBOL_WALUTY fills the same field as WALUTA, so
                                                        ' when both appear the later element wins.
                                                        Case "SYMBOL_WALUTY".ToUpper
                                                            rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                            rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                        Case "KURS_KSIEG".ToUpper
                                                            rejestr.KURS_WALUTY = If(al.InnerText.Trim, "")
                                                        Case "KURS_VAT".ToUpper
                                                            rejestr.KURS_WALUTY_2 = If(al.InnerText.Trim, "")
                                                        Case "FORMA_PLATNOSCI".ToUpper
                                                            ' Only receipt registers uppercase the payment form.
                                                            ' This affects the exact match against
                                                            ' Forma_Platnosci at export.
                                                            rejestr.FORMA_PLATNOSCI = al.InnerText.Trim.ToUpper

                                                        Case "POZYCJE".ToUpper
                                                            For Each PozycjaVAT As XmlElement In al
                                                                If PozycjaVAT.Name.ToUpper = "POZYCJA".ToUpper Then

                                                                    ' A new position is made for every POZYCJA and added
                                                                    ' even when some of its fields could not be
                                                                    ' converted.
                                                                    Dim POZYCJA As New _PozycjaVAT
                                                                    For Each A As XmlElement In PozycjaVAT

                                                                        ' Each field has its own Try, so an amount that
                                                                        ' cannot be parsed leaves that field at its default
                                                                        ' and reading goes on with the next field.
                                                                        Try
                                                                            Select Case A.Name.ToUpper
                                                                                Case "SYMBOL_ST_VAT".ToUpper
                                                                                    ' The percent sign is removed, so "23%" becomes 23.
                                                                                    ' Purchases also strip "RR" before conversion.
                                                                                    POZYCJA.STAWKA_VAT = CDbl(If(A.InnerText.Trim, "").Replace("%", ""))
                                                                                    ' The status is set only together with the rate, so
                                                                                    ' a receipt position without SYMBOL_ST_VAT keeps its
                                                                                    ' default status.
                                                                                    POZYCJA.STATUS_VAT = "opodatkowana"
                                                                                Case "KWOTA_NETTO".ToUpper
                                                                                    ' Decimal points are turned into commas before CDbl,
                                                                                    ' so parsing relies on a culture whose decimal
                                                                                    ' separator is a comma. "1234.50" becomes 1234.5,
                                                                                    ' and export turns the comma back into a dot.
                                                                                    POZYCJA.NETTO = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                    ' One KWOTA_NETTO fills NETTO and both SYS copies,
                                                                                    ' so receipt positions have equal plain and SYS
                                                                                    ' amounts. 81.30 becomes 81.3 in all three fields.
                                                                                    POZYCJA.NETTO_SYS = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                    POZYCJA.NETTO_SYS2 = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                Case "KWOTA_VAT".ToUpper
                                                                                    POZYCJA.VAT = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                    POZYCJA.VAT_SYS = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                    POZYCJA.VAT_SYS2 = CDbl(If(A.InnerText.Trim, "").Replace(".", ","))
                                                                                Case "CZY_VAT_ODWROCONY".ToUpper
                                                                                    ' Sales export does not look at this flag. Only the
                                                                                    ' purchase loop turns a T into a reverse-charge
                                                                                    ' position.
                                                                                    POZYCJA.CZY_VAT_ODWROCONY = If(A.InnerText.Trim, "").Replace(".", ",")

                                                                            End Select
                                                                        Catch ex As Exception
                                                                            oo()
                                                                        End Try
                                                                    Next
                                                                    Try
                                                                        ' Adding the position has its own Try, so a failure
                                                                        ' here drops only this position and reading goes on
                                                                        ' with the next one.
                                                                        rejestr.DodajPozycjeVAT(POZYCJA)
                                                                    Catch ex As Exception
                                                                        oo()
                                                                    End Try

                                                                End If
                                                                Application.DoEvents()
                                                            Next

                                                        Case Else
                                                            oo()
                                                    End Select
                                                End If
                                                Application.DoEvents()
                                            Next
                                            ' dodanie elementu -
                                            If Not IsNothing(rejestr) Then
                                                ' The document total uses the SYS sums, but falls
                                                ' back to the plain position sums when the SYS sum
                                                ' is zero. A position with NETTO 100 and no
                                                ' NETTO_SYS gives 100. A document whose SYS total
                                                ' really is zero also takes the plain sum.
                                                rejestr.SumaNettoSYS = IIf(rejestr.OddajSumeNetto_SYS <> 0, rejestr.OddajSumeNetto_SYS, rejestr.OddajSumeNetto_Poz)
                                                rejestr.SumaVATSYS = IIf(rejestr.OddajSumeVAT_SYS <> 0, rejestr.OddajSumeVAT_SYS, rejestr.OddajSumeVAT_Poz)
                                                ' Receipt registers go through
                                                ' DodajRejestrVAT_BezDuplikatow_TRANSAKCJA_REJESTR_SumaNettoSYS.
                                                ' Sales and purchase registers go through
                                                ' DodajRejestrVAT, so the totals must be set before
                                                ' this call.
                                                JK_Rejestry.DodajRejestrVAT_BezDuplikatow_TRANSAKCJA_REJESTR_SumaNettoSYS(rejestr)
                                            Else
                                                oo()
                                            End If
                                            oo()
                                        End If
                                        oo()
                                        Application.DoEvents()
                                    Next
                                ' Sales registers are accepted under both the short and the full
                                ' section name.
                                Case "REJESTRY_SPRZEDAZY".ToUpper, "REJESTRY_SPRZEDAZY_VAT".ToUpper

                                    For Each element As XmlElement In e
                                        ' Both the short REJESTR tag and the full
                                        ' REJESTR_SPRZEDAZY_VAT tag are accepted as a sales
                                        ' document.
                                        If element.Name.ToUpper = "REJESTR".ToUpper Or element.Name.ToUpper = "REJESTR_SPRZEDAZY_VAT" Then
                                            ' lista atrybutów
                                            Dim rejestr As New _RejestrVAT
                                            rejestr.Czy_Sprzedaz = True
                                            For Each al As XmlElement In element
                                                oo()
                                                Select Case al.Name.ToUpper
                                                    Case "SYMBOL_REJESTRU".ToUpper, "REJESTR".ToUpper
                                                        rejestr.REJESTR = If(al.InnerText.Trim, "")
                                                    Case "TRANSAKCJA".ToUpper, "NUMER".ToUpper
                                                        rejestr.NUMER = If(al.InnerText.Trim, "")
                                                    Case "KOREKTA".ToUpper
                                                        rejestr.KOREKTA = If(al.InnerText.Trim, "")
                                                    Case "CSK".ToUpper, "PODMIOT".ToUpper
                                                        rejestr.PODMIOT = If(al.InnerText.Trim, "")
                                                    ' Sales keep NIP and PODMIOT_NIP apart. Export uses
                                                    ' PODMIOT_NIP for the NIP elements and the address
                                                    ' lookup, while the document grid shows NIP.
                                                    Case "NIP".ToUpper
                                                        rejestr.NIP = If(al.InnerText.Trim, "")
                                                    Case "PODMIOT_NIP".ToUpper
                                                        rejestr.PODMIOT_NIP = If(al.InnerText.Trim, "")
                                                    Case "PESEL".ToUpper
                                                        rejestr.PESEL = If(al.InnerText.Trim, "")
                                                    Case "DATA_WYSTAWIENIA".ToUpper
                                                        rejestr.DATA_WYSTAWIENIA = al.InnerText.Trim
                                                    Case "DATA_SPRZEDAZY".ToUpper
                                                        rejestr.DATA_SPRZEDAZY = al.InnerText.Trim
                                                    Case "TERMIN_ZAPLATY".ToUpper, "TERMIN".ToUpper
                                                        rejestr.TERMIN = al.InnerText.Trim
                                                    ' A blank or missing NAZWA1 makes export take the
                                                    ' name from the contractor found by akronim.
                                                    Case "NAZWA1".ToUpper
                                                        rejestr.NAZWA1 = If(al.InnerText.Trim, "")
                                                    Case "MIASTO".ToUpper
                                                        rejestr.MIASTO = If(al.InnerText.Trim, "")
                                                    Case "KOD_POCZTOWY".ToUpper
                                                        rejestr.KOD_POCZTOWY = If(al.InnerText.Trim, "")
                                                    Case "DODATKOWE".ToUpper
                                                        rejestr.DODATKOWE = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK".ToUpper
                                                        rejestr.PLATNIK = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK_ID".ToUpper
                                                        rejestr.PLATNIK_ID = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK_NIP".ToUpper
                                                        rejestr.PLATNIK_NIP = If(al.InnerText.Trim, "")
                                                    Case "WALUTA".ToUpper
                                                        rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                        rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                    Case "SYMBOL_WALUTY".ToUpper
                                                        rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                        rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                    Case "KURS_KSIEG".ToUpper
                                                        rejestr.KURS_WALUTY = If(al.InnerText.Trim, "")
                                                    Case "KURS_VAT".ToUpper
                                                        rejestr.KURS_WALUTY_2 = If(al.InnerText.Trim, "")
                                                    Case "FORMA_PLATNOSCI".ToUpper
                                                        ' Unlike receipts, the sales payment form is kept in
                                                        ' its original case.
                                                        rejestr.FORMA_PLATNOSCI = If(al.InnerText.Trim, "")
                                                    Case "EKSPORT".ToUpper
                                                        rejestr.EKSPORT = If(al.InnerText.Trim, "")
                                                    Case "ROLNIK".ToUpper
                                                        rejestr.ROLNIK = If(al.InnerText.Trim, "")
                                                    Case "OPIS".ToUpper
                                                        rejestr.OPIS = If(al.InnerText.Trim, "")
                                                    Case "POZYCJE".ToUpper
                                                        For Each PozycjaVAT As XmlElement In al
                                                            If PozycjaVAT.Name.ToUpper = "POZYCJA".ToUpper Then
                                                                Dim pozycja As New _PozycjaVAT
                                                                ' poniżej ustawienie wartości pozycji vat
                                                                For Each a_e As XmlElement In PozycjaVAT

                                                                    Try

                                                                        Select Case a_e.Name.ToUpper
                                                                            Case "SYMBOL_ST_VAT".ToUpper, "STAWKA_VAT".ToUpper
                                                                                pozycja.STAWKA_VAT = CDbl(If(a_e.InnerText.Trim, "").Replace("%", ""))
                                                                            ' A STATUS_VAT element sets the status to
                                                                            ' opodatkowana whatever its text.
                                                                            Case "STATUS_VAT".ToUpper
                                                                                pozycja.STATUS_VAT = "opodatkowana"
                                                                            Case "KWOTA_NETTO".ToUpper, "NETTO".ToUpper
                                                                                pozycja.NETTO = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            ' For sales, the SYS amounts are separate elements.
                                                                            ' When they are absent the position keeps 0, and
                                                                            ' both the document total and the position export
                                                                            ' fall back to the plain amounts.
                                                                            Case "KWOTA_NETTO_SYS".ToUpper
                                                                                pozycja.NETTO_SYS = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            Case "KWOTA_NETTO_SYS2".ToUpper
                                                                                pozycja.NETTO_SYS2 = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            Case "KWOTA_VAT".ToUpper, "VAT".ToUpper
                                                                                pozycja.VAT = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            Case "VAT_SYS".ToUpper
                                                                                pozycja.VAT_SYS = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            Case "VAT_SYS2".ToUpper
                                                                                pozycja.VAT_SYS2 = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))

                                                                            ' NETTO_SYS is a second name for KWOTA_NETTO_SYS and
                                                                            ' fills the same field, so whichever comes later
                                                                            ' wins.
                                                                            Case "NETTO_SYS".ToUpper
                                                                                pozycja.NETTO_SYS = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            Case "CZY_VAT_ODWROCONY".ToUpper
                                                                                pozycja.CZY_VAT_ODWROCONY = If(a_e.InnerText.Trim, "").Replace(".", ",")
                                                                            Case Else
                                                                                oo()
                                                                        End Select
                                                                    Catch ex As Exception
                                                                        oo()
                                                                    End Try
                                                                Next
                                                                ' koniec ustawiania pozycji vat
                                                                Try
                                                                    rejestr.DodajPozycjeVAT(pozycja)
                                                                Catch ex As Exception
                                                                    oo()
                                                                End Try

                                                            End If
                                                            Application.DoEvents()
                                                        Next

                                                    Case Else
                                                        oo()
                                                End Select
                                                Application.DoEvents()
                                            Next
                                            ' dodanie elementu -
                                            If Not IsNothing(rejestr) Then
                                                rejestr.SumaNettoSYS = IIf(rejestr.OddajSumeNetto_SYS <> 0, rejestr.OddajSumeNetto_SYS, rejestr.OddajSumeNetto_Poz)
                                                rejestr.SumaVATSYS = IIf(rejestr.OddajSumeVAT_SYS <> 0, rejestr.OddajSumeVAT_SYS, rejestr.OddajSumeVAT_Poz)
                                                JK_Rejestry.DodajRejestrVAT(rejestr)
                                            Else
                                                oo()
                                            End If
                                            oo()
                                        End If
                                        oo()
                                        Application.DoEvents()
                                    Next


                                ' Purchases are accepted under the short and the full section
                                ' name, and they are the only registers read with Czy_Sprzedaz
                                ' False.
                                Case "REJESTRY_ZAKUPU".ToUpper, "REJESTRY_ZAKUPU_VAT".ToUpper
                                    For Each element As XmlElement In e
                                        ' Record elements other than REJESTR and
                                        ' REJESTR_ZAKUPU_VAT are passed over without building a
                                        ' register.
                                        If element.Name.ToUpper = "REJESTR".ToUpper Or element.Name.ToUpper = "REJESTR_ZAKUPU_VAT".ToUpper Then
                                            ' lista atrybutów

                                            Dim rejestr As New _RejestrVAT
                                            rejestr.Czy_Sprzedaz = False

                                            For Each al As XmlElement In element
                                                Select Case al.Name.ToUpper
                                                    Case "SYMBOL_REJESTRU".ToUpper
                                                        rejestr.REJESTR = If(al.InnerText.Trim, "")
                                                    Case "TRANSAKCJA".ToUpper, "NUMER".ToUpper
                                                        rejestr.NUMER = If(al.InnerText.Trim, "")
                                                    Case "KOREKTA".ToUpper
                                                        rejestr.KOREKTA = If(al.InnerText.Trim, "")
                                                    Case "KOREKTA_NUMER".ToUpper
                                                        rejestr.KOREKTA_NUMER = If(al.InnerText.Trim, "")
                                                    Case "CSK".ToUpper, "PODMIOT".ToUpper
                                                        rejestr.PODMIOT = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK".ToUpper
                                                        rejestr.PLATNIK = If(al.InnerText.Trim, "")
                                                    Case "PLATNIK_NIP".ToUpper
                                                        rejestr.PLATNIK_NIP = If(al.InnerText.Trim, "")
                                                    Case "NAZWA1".ToUpper
                                                        rejestr.NAZWA1 = If(al.InnerText.Trim, "")
                                                    Case "MIASTO".ToUpper
                                                        rejestr.MIASTO = If(al.InnerText.Trim, "")
                                                    Case "KOD_POCZTOWY".ToUpper
                                                        rejestr.KOD_POCZTOWY = If(al.InnerText.Trim, "")
                                                    Case "DODATKOWE".ToUpper
                                                        rejestr.DODATKOWE = If(al.InnerText.Trim, "")
                                                    Case "NIP".ToUpper
                                                        rejestr.NIP = If(al.InnerText.Trim, "")
                                                    Case "PODMIOT_NIP".ToUpper
                                                        rejestr.PODMIOT_NIP = If(al.InnerText.Trim, "")
                                                    Case "PESEL".ToUpper
                                                        rejestr.PESEL = If(al.InnerText.Trim, "")
                                                    Case "DATA_WYSTAWIENIA".ToUpper
                                                        rejestr.DATA_WYSTAWIENIA = al.InnerText.Trim
                                                    ' DATA_SPRZEDAZY_ZEW and DATA_ZAKUPU both fill
                                                    ' DATA_SPRZEDAZY, and whichever comes later in the
                                                    ' element wins. Export writes it as DATA_ZAKUPU and
                                                    ' as the exchange-rate dates.
                                                    Case "DATA_SPRZEDAZY_ZEW".ToUpper
                                                        rejestr.DATA_SPRZEDAZY = al.InnerText.Trim
                                                    ' DATA_WPLYWU drives the purchase's tax-obligation
                                                    ' date, deduction date and VAT-7 period at export.
                                                    Case "DATA_WPLYWU".ToUpper
                                                        rejestr.DATA_WPLYWU = al.InnerText.Trim
                                                    Case "DATA_ZAKUPU".ToUpper
                                                        rejestr.DATA_SPRZEDAZY = al.InnerText.Trim
                                                    Case "TERMIN_ZAPLATY".ToUpper, "TERMIN".ToUpper
                                                        rejestr.TERMIN = al.InnerText.Trim
                                                    Case "WALUTA".ToUpper
                                                        rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                        rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                    Case "SYMBOL_WALUTY".ToUpper
                                                        rejestr.WALUTA = If(al.InnerText.Trim, "")
                                                        rejestr.WALUTA = IIf(rejestr.WALUTA.Trim = "", "PLN", rejestr.WALUTA)
                                                    Case "KURS_KSIEG".ToUpper
                                                        rejestr.KURS_WALUTY = If(al.InnerText.Trim, "")
                                                    Case "KURS_VAT".ToUpper
                                                        rejestr.KURS_WALUTY_2 = If(al.InnerText.Trim, "")
                                                    Case "EKSPORT".ToUpper
                                                        rejestr.EKSPORT = If(al.InnerText.Trim, "")
                                                    Case "FORMA_PLATNOSCI".ToUpper
                                                        rejestr.FORMA_PLATNOSCI = If(al.InnerText.Trim, "")

                                                    Case "REJESTR".ToUpper
                                                        rejestr.REJESTR = If(al.InnerText.Trim, "")
                                                    Case "POZYCJE".ToUpper
                                                        For Each PozycjaVAT As XmlElement In al
                                                            If PozycjaVAT.Name.ToUpper = "POZYCJA".ToUpper Then
                                                                Dim pozycja As New _PozycjaVAT
                                                                ' Purchase positions have no per-field Try. A rate
                                                                ' or amount that cannot be parsed jumps to the catch
                                                                ' at the end of decoding and stops reading all later
                                                                ' sections.
                                                                For Each a_e As XmlElement In PozycjaVAT
                                                                    Select Case a_e.Name.ToUpper
                                                                        Case "SYMBOL_ST_VAT".ToUpper, "STAWKA_VAT".ToUpper
                                                                            pozycja.STAWKA_VAT = CDbl(If(a_e.InnerText.Trim, "").Replace("%", "").Replace("RR", ""))
                                                                        Case "STATUS_VAT".ToUpper
                                                                            pozycja.STATUS_VAT = If(a_e.InnerText.Trim, "")
                                                                        Case "KWOTA_NETTO".ToUpper, "NETTO".ToUpper
                                                                            pozycja.NETTO = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                        ' NETTO_SYS fills both SYS copies at once, while
                                                                        ' KWOTA_NETTO or NETTO fills only the plain amount.
                                                                        Case "NETTO_SYS".ToUpper
                                                                            pozycja.NETTO_SYS = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            pozycja.NETTO_SYS2 = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                        Case "KWOTA_VAT".ToUpper, "VAT".ToUpper
                                                                            pozycja.VAT = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                        Case "VAT_SYS".ToUpper
                                                                            pozycja.VAT_SYS = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                            pozycja.VAT_SYS2 = CDbl(If(a_e.InnerText.Trim, "").Replace(".", ","))
                                                                        Case "CZY_VAT_ODWROCONY".ToUpper
                                                                            pozycja.CZY_VAT_ODWROCONY = If(a_e.InnerText.Trim, "").Replace(".", ",")
                                                                        Case Else
                                                                            oo()
                                                                    End Select
                                                                Next
                                                                ' Positions are added without a Try, so a failure
                                                                ' here ends decoding in the same way as a conversion
                                                                ' failure.
                                                                rejestr.DodajPozycjeVAT(pozycja)
                                                            End If
                                                        Next

                                                    Case Else
                                                        oo()
                                                End Select
                                                Application.DoEvents()
                                            Next

                                            If Not IsNothing(rejestr) Then
                                                rejestr.SumaNettoSYS = IIf(rejestr.OddajSumeNetto_SYS <> 0, rejestr.OddajSumeNetto_SYS, rejestr.OddajSumeNetto_Poz)
                                                rejestr.SumaVATSYS = IIf(rejestr.OddajSumeVAT_SYS <> 0, rejestr.OddajSumeVAT_SYS, rejestr.OddajSumeVAT_Poz)
                                                JK_Rejestry.DodajRejestrVAT(rejestr)
                                            Else
                                                oo()
                                            End If
                                        Else
                                            oo()
                                        End If
                                        oo()
                                        Application.DoEvents()
                                    Next
                                Case Else
                                    oo()
                            End Select
                            Application.DoEvents()
                        Next
                    End If
                Next

                ' The counts shown on the button include sales, receipts and purchases together.
                Dim TEKST As String = "Rozpocznij eksport," + vbCrLf

                If Not IsNothing(JK_Kontrahenci.Kontrahenci) Then
                    ' The counts come straight from the shared arrays, so they reflect the
                    ' contractors and registers after the adding methods have run.
                    TEKST += "liczba kontrahentów: " + CStr(JK_Kontrahenci.Kontrahenci.Length) + vbCrLf
                Else
                    TEKST += "liczba kontrahentów: 0" + vbCrLf
                End If
                If Not IsNothing(JK_Rejestry.RejestryVAT) Then
                    TEKST += "liczba dokumentów: " + CStr(JK_Rejestry.RejestryVAT.Length)
                Else
                    TEKST += "liczba dokumentów: 0"
                End If

                Button_Zapisz.Text = TEKST
                ' Refresh repaints the button at once, so the new counts appear before the caller
                ' fills the grids.
                Button_Zapisz.Refresh()
                ' Export becomes available only after the whole file has been decoded without an
                ' exception.
                Button_Zapisz.Enabled = True

            Catch ex As Exception
                ' The function still returns True here, so the caller goes on to fill the grids
                ' with whatever was decoded before the error, while export stays disabled.
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo_System, _Ikona_Błąd, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona_OK, "", _Button_Ikona_Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)
                Button_Zapisz.Text = "Rozpocznij import"
                JK_Dokument = Nothing
            End Try

        Catch ex As Exception
            ' No section has been read when LoadXml fails, so nothing from the new file has
            ' reached the shared lists.
            JK_Progres_Ukryj(JK_Progres)
            JK_Komunikat(_Tlo_System, _Ikona_Błąd, "Błąd struktury XML", ex.Message, "", _Button_Ikona_OK, "", _Button_Ikona_Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)
            Button_Zapisz.Text = "Rozpocznij import"
            JK_Dokument = Nothing
        End Try

    End Function
End Class
