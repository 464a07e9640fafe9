' Builds one Comarch Optima offline-import XML document in memory from the loaded contractors and
' VAT registers, then lets the user save it as a UTF-8 file. Zapisz_PLIK1 writes the sections in a
' fixed order: contractors, sales VAT registers, then purchase VAT registers. A cash report and
' settlements linking its entries to the invoices come last, and only when at least one sales
' invoice matched the configured payment form. Cash entries and settlements are collected in side
' buffers during the sales loop and appended after the purchase section. One counter, nr_pozycji,
' numbers the registers, feeds the cash entry numbers and drives the demo-mode limit across both
' register loops.
Imports System.IO
Imports System.Text
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4
Imports System.Xml.XPath
Imports System.Xml
Imports System.Xml.Serialization

Imports JK_RALMEBEX2OPT_Offline.Modul_Comarch_XML
Imports JK_RALMEBEX2OPT_Offline.Module1
Imports JK_RALMEBEX2OPT_Offline.Modul_Comarch_Api

Partial Public Class Form1
    Inherits Form_Pusta


    ''' <summary>
    ''' Produces the whole file in one pass over module-level data (JK_Kontrahenci.Kontrahenci and
    ''' Module1.JK_Rejestry.RejestryVAT), so those collections must be filled before the call. Any
    ''' exception while building or writing is caught and reported to the status form rather than
    ''' propagated. The status label is reset afterwards in every case.
    ''' </summary>
    Public Sub Zapisz_PLIK1()
        ' Holds the per-invoice GUID text that goes into both FORMA_PLATNOSCI_ID and
        ' FORMA_PLATNOSCI_ID_PLAT, so the two elements of one sales invoice always carry the same
        ' value.
        Dim ID_Formy_Platnosci As String = ""

        ' Counts processed registers. It becomes the n in the cash entry numbers RVS/n/year and is
        ' compared with 2 for the demo limit. It is set to 0 before the sales loop but not again
        ' before the purchase loop.
        Dim nr_pozycji As Integer = 0

        Dim Plik As String
        Dim saveFile As SaveFileDialog

        Try
            ' The document is assembled by plain string concatenation. Text values are mostly
            ' wrapped in CDATA, so characters such as & or < in names need no escaping, while
            ' numeric and fixed values are inserted bare.
            Plik = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbNewLine
            ' Every section below sits inside this single ROOT element and shares its Optima
            ' offline namespace.
            Plik += "<ROOT xmlns=""http://www.comarch.pl/cdn/optima/offline"">" & vbNewLine
            '---------------------------------------------------------------------------------
            'Sekcja Kontrahenci
            '---------------------------------------------------------------------------------
            Plik += "<KONTRAHENCI>" & vbNewLine
            Plik += "   <WERSJA>2.00</WERSJA>" & vbNewLine
            ' Both the source and target database identifiers are filled from the same registry
            ' entry. It is read again for every section header that needs it.
            Plik += "   <BAZA_ZRD_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_ZRD_ID>" & vbNewLine
            Plik += "   <BAZA_DOC_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_DOC_ID>" & vbNewLine
            ' Every loaded contractor is exported, whether or not any VAT register refers to it.
            ' Each record is built in its own string and appended only once complete.
            For Each Kontrahent As _KONTRAHENT In JK_Kontrahenci.Kontrahenci
                Dim Plik_Kontrahent As String = ""

                Plik_Kontrahent += "   <KONTRAHENT>" & vbNewLine
                ' The akronim doubles as the source ID. The registers later use PODMIOT both as
                ' the akronim lookup key and as PLATNIK_ID / PODMIOT_ID, which is what ties those
                ' references to this record.
                Plik_Kontrahent += "      <ID_ZRODLA><![CDATA[" & Kontrahent.AKRONIM & "]]></ID_ZRODLA>" & vbNewLine
                Plik_Kontrahent += "      <AKRONIM><![CDATA[" & Kontrahent.AKRONIM & "]]></AKRONIM>" & vbNewLine
                ' Export type and VAT-payer status are fixed values here (krajowy, Nie), not taken
                ' from the contractor data.
                Plik_Kontrahent += "      <EKSPORT>krajowy</EKSPORT>" & vbNewLine
                ' String.Concat with an empty string turns Nothing into an empty string, so this
                ' is a null-tolerant emptiness test. Optional elements are omitted entirely when
                ' empty, but whitespace-only values are not trimmed and are still written.
                If String.Concat(Kontrahent.FINALNY, "") <> "" Then
                    Plik_Kontrahent += "      <FINALNY>" & Kontrahent.FINALNY & "</FINALNY>" & vbNewLine
                End If
                Plik_Kontrahent += "      <PLATNIK_VAT>Nie</PLATNIK_VAT>" & vbNewLine
                Plik_Kontrahent += "      <FORMA_PLATNOSCI><![CDATA[" & Kontrahent.FORMA_PLATNOSCI & "]]></FORMA_PLATNOSCI>" & vbNewLine
                If String.Concat(Kontrahent.KRAJ_ISO, "") <> "" Then
                    Plik_Kontrahent += "      <KRAJ_ISO><![CDATA[" & Kontrahent.KRAJ_ISO & "]]></KRAJ_ISO>" & vbNewLine
                End If
                Plik_Kontrahent += "      <ADRESY>" & vbNewLine
                Plik_Kontrahent += "         <ADRES>" & vbNewLine
                ' Only the first address of each contractor is exported. NAZWA1 is always written,
                ' while every further address field below follows the omit-when-empty rule.
                Plik_Kontrahent += "            <NAZWA1><![CDATA[" & Kontrahent.ADRESY(0).NAZWA1 & "]]></NAZWA1>" & vbNewLine
                If String.Concat(Kontrahent.ADRESY(0).NAZWA2, "") <> "" Then
                    Plik_Kontrahent += "            <NAZWA2><![CDATA[" & Kontrahent.ADRESY(0).NAZWA2 & "]]></NAZWA2>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).NAZWA3, "") <> "" Then
                    Plik_Kontrahent += "            <NAZWA3><![CDATA[" & Kontrahent.ADRESY(0).NAZWA3 & "]]></NAZWA3>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).KRAJ, "") <> "" Then
                    Plik_Kontrahent += "            <KRAJ><![CDATA[" & Kontrahent.ADRESY(0).KRAJ & "]]></KRAJ>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).WOJEWODZTWO, "") <> "" Then
                    Plik_Kontrahent += "            <WOJEWODZTWO><![CDATA[" & Kontrahent.ADRESY(0).WOJEWODZTWO & "]]></WOJEWODZTWO>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).ULICA, "") <> "" Then
                    Plik_Kontrahent += "            <ULICA><![CDATA[" & Kontrahent.ADRESY(0).ULICA & "]]></ULICA>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).NR_DOMU, "") <> "" Then
                    Plik_Kontrahent += "            <NR_DOMU><![CDATA[" & Kontrahent.ADRESY(0).NR_DOMU & "]]></NR_DOMU>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).NR_LOKALU, "") <> "" Then
                    Plik_Kontrahent += "            <NR_LOKALU><![CDATA[" & Kontrahent.ADRESY(0).NR_LOKALU & "]]></NR_LOKALU>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).MIASTO, "") <> "" Then
                    Plik_Kontrahent += "            <MIASTO><![CDATA[" & Kontrahent.ADRESY(0).MIASTO & "]]></MIASTO>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).KOD_POCZTOWY, "") <> "" Then
                    Plik_Kontrahent += "            <KOD_POCZTOWY><![CDATA[" & Kontrahent.ADRESY(0).KOD_POCZTOWY & "]]></KOD_POCZTOWY>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).NIP_KRAJ, "") <> "" Then
                    Plik_Kontrahent += "            <NIP_KRAJ><![CDATA[" & Kontrahent.ADRESY(0).NIP_KRAJ & "]]></NIP_KRAJ>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).NIP, "") <> "" Then
                    Plik_Kontrahent += "            <NIP><![CDATA[" & Kontrahent.ADRESY(0).NIP & "]]></NIP>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).REGON, "") <> "" Then
                    Plik_Kontrahent += "            <REGON><![CDATA[" & Kontrahent.ADRESY(0).REGON & "]]></REGON>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).PESEL, "") <> "" Then
                    Plik_Kontrahent += "            <PESEL><![CDATA[" & Kontrahent.ADRESY(0).PESEL & "]]></PESEL>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).TELEFON1, "") <> "" Then
                    Plik_Kontrahent += "            <TELEFON1><![CDATA[" & Kontrahent.ADRESY(0).TELEFON1 & "]]></TELEFON1>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).TELEFON2, "") <> "" Then
                    Plik_Kontrahent += "            <TELEFON2><![CDATA[" & Kontrahent.ADRESY(0).TELEFON2 & "]]></TELEFON2>" & vbNewLine
                End If
                If String.Concat(Kontrahent.ADRESY(0).DODATKOWE, "") <> "" Then
                    Plik_Kontrahent += "            <DODATKOWE><![CDATA[" & Kontrahent.ADRESY(0).DODATKOWE & "]]></DODATKOWE>" & vbNewLine
                End If
                Plik_Kontrahent += "         </ADRES>" & vbNewLine
                Plik_Kontrahent += "      </ADRESY>" & vbNewLine
                Plik_Kontrahent += "   </KONTRAHENT>" & vbNewLine
                Plik += Plik_Kontrahent
            Next
            Plik += "</KONTRAHENCI>" & vbNewLine
            '---------------------------------------------------------------------------------

            '---------------------------------------------------------------------------------
            'Sekcja Rejestry_VAT
            '---------------------------------------------------------------------------------
            nr_pozycji = 0
            Plik += "<REJESTRY_SPRZEDAZY_VAT>" & vbNewLine
            ' Each section header repeats version 2.00 and the two database identifiers.
            Plik += "    <WERSJA>2.00</WERSJA>" & vbNewLine
            Plik += "   <BAZA_ZRD_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_ZRD_ID>" & vbNewLine
            Plik += "   <BAZA_DOC_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_DOC_ID>" & vbNewLine

            ' Both bounds start at today's date formatted yyyy-MM-dd. This fixed-width form sorts
            ' as text in calendar order, so the later string comparisons act as date comparisons.
            ' Because the starting value is today, the opening date can never end up later than
            ' today and the closing date never earlier.
            Dim Data_Najstarsza As String = Format(Now, "yyyy-MM-dd")
            Dim Data_Najmlodsza As String = Format(Now, "yyyy-MM-dd")

            ' Buffers for cash entries and settlements. They are filled only for sales invoices
            ' paid with Module1.Forma_Platnosci and emitted after the purchase section.
            Dim Plik_Ksiega_KB As String = ""
            Dim Plik_Rozliczenia As String = ""

            ' The same RejestryVAT collection is walked twice. This pass takes registers with
            ' Czy_Sprzedaz = True, and the second pass takes the rest.
            For Each rejestr As _RejestrVAT In Module1.JK_Rejestry.RejestryVAT
                ' A new GUID is generated for every register visited in this loop, including
                ' purchase registers that are then skipped. As a result, the payment-form ID
                ' differs between invoices even when their payment form text is the same.
                Dim ID_Forma_Platnosci As Guid = Guid.NewGuid
                ID_Formy_Platnosci = ID_Forma_Platnosci.ToString

                If rejestr.Czy_Sprzedaz = True Then
                    nr_pozycji += 1
                    ' In demo mode only registers counted as 1 and 2 are written. On the third
                    ' sales register the counter goes back to 0 and the loop ends, so the purchase
                    ' loop starts counting from 1 again. With fewer than three sales registers,
                    ' the purchase loop continues from the current count: one sale leaves room for
                    ' only one purchase register.
                    If Module_JK_Licencja._Czy_Wersja_Demo = True And nr_pozycji > 2 Then
                        nr_pozycji = 0
                        Exit For
                    End If
                    Dim Plik_Rejestr As String = ""
                    Plik_Rejestr += "    <REJESTR_SPRZEDAZY_VAT>" & vbNewLine
                    ' The source ID is PODMIOT and NUMER joined by an underscore. The same string
                    ' reappears as ID_ZRODLA_PLAT and as the right-hand document of the
                    ' settlement, so all three must be built the same way.
                    Plik_Rejestr += "       <ID_ZRODLA><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></ID_ZRODLA>" & vbNewLine
                    Plik_Rejestr += "       <MODUL>Handel</MODUL>" & vbNewLine
                    Plik_Rejestr += "       <TYP>Faktura sprzedaży</TYP>" & vbNewLine
                    Plik_Rejestr += "       <REJESTR><![CDATA[SPRZEDAŻ]]></REJESTR>" & vbNewLine
                    ' Tracks the earliest and latest issue dates across both register loops, using
                    ' text comparison. These become the opening and closing dates of the cash
                    ' report. An invoice dated before today lowers Data_Najstarsza to its date,
                    ' while Data_Najmlodsza stays at today unless some invoice is dated later.
                    Data_Najstarsza = IIf(Data_Najstarsza > Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Data_Najstarsza)
                    Data_Najmlodsza = IIf(Data_Najmlodsza < Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Data_Najmlodsza)


                    Plik_Rejestr += "       <DATA_WYSTAWIENIA><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_WYSTAWIENIA>" & vbNewLine
                    Plik_Rejestr += "       <DATA_SPRZEDAZY><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_SPRZEDAZY>" & vbNewLine
                    ' For sales, both the tax-obligation date and the deduction-right date are
                    ' taken from the issue date, not the sale date.
                    Plik_Rejestr += "       <DATA_DATAOBOWIAZKUPODATKOWEGO><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_DATAOBOWIAZKUPODATKOWEGO>" & vbNewLine
                    Plik_Rejestr += "       <DATA_DATAPRAWAODLICZENIA><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_DATAPRAWAODLICZENIA>" & vbNewLine
                    Plik_Rejestr += "       <TERMIN><![CDATA[" & Format(rejestr.TERMIN, "yyyy-MM-dd") & "]]></TERMIN>" & vbNewLine
                    Plik_Rejestr += "       <NUMER><![CDATA[" & rejestr.NUMER & "]]></NUMER>" & vbNewLine

                    ' The presence check uses the untrimmed value, but the Tak/Nie choice trims
                    ' it. So a correction number made only of spaces writes KOREKTA as Nie and
                    ' still writes a KOREKTA_NUMER containing those spaces.
                    If String.Concat(rejestr.KOREKTA, "") <> "" Then
                        Plik_Rejestr += "       <KOREKTA>" & IIf(String.Concat(rejestr.KOREKTA, "").Trim <> "", "Tak", "Nie") & "</KOREKTA>" & vbNewLine
                    End If
                    If String.Concat(rejestr.KOREKTA, "") <> "" Then
                        Plik_Rejestr += "       <KOREKTA_NUMER><![CDATA[" & rejestr.KOREKTA & "]]></KOREKTA_NUMER>" & vbNewLine
                    End If
                    Plik_Rejestr += "       <EKSPORT>krajowy</EKSPORT>" & vbNewLine
                    If String.Concat(rejestr.FINALNY, "") <> "" Then
                        Plik_Rejestr += "       <FINALNY>" & rejestr.FINALNY & "</FINALNY>" & vbNewLine
                    End If
                    Plik_Rejestr += "       <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" & vbNewLine
                    Plik_Rejestr += "       <PODMIOT><![CDATA[" & rejestr.PODMIOT & "]]></PODMIOT>" & vbNewLine
                    Plik_Rejestr += "       <PODMIOT_NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></PODMIOT_NIP>" & vbNewLine
                    ' When the register carries no name line, that line comes from the first
                    ' address of the contractor found by akronim PODMIOT. Each of the three name
                    ' lines is checked and looked up separately.
                    Plik_Rejestr += "       <NAZWA1><![CDATA[" & IIf(rejestr.NAZWA1.Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT).ADRESY(0).NAZWA1, rejestr.NAZWA1) & "]]></NAZWA1>" & vbNewLine
                    Plik_Rejestr += "       <NAZWA2><![CDATA[" & IIf(rejestr.NAZWA2.Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT).ADRESY(0).NAZWA2, rejestr.NAZWA2) & "]]></NAZWA2>" & vbNewLine
                    Plik_Rejestr += "       <NAZWA3><![CDATA[" & IIf(rejestr.NAZWA3.Trim = "", JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT).ADRESY(0).NAZWA3, rejestr.NAZWA3) & "]]></NAZWA3>" & vbNewLine
                    Plik_Rejestr += "       <NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></NIP>" & vbNewLine

                    Dim Adres_Platnika As _KONTRAHENT
                    ' An empty NIP, or one that no loaded contractor has, falls back to the akronim
                    ' lookup. Hyphens and spaces are removed first, so 12-3 4 becomes 1234.
                    If String.Concat(rejestr.PODMIOT_NIP, "").Trim <> "" Then
                        Adres_Platnika = JK_Kontrahenci.OddajKontrahenta_NIP(rejestr.PODMIOT_NIP.Replace("-", "").Replace(" ", ""))
                    Else
                        Adres_Platnika = JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT)
                    End If
                    If IsNothing(Adres_Platnika.ADRESY) Then Adres_Platnika = JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT)


                    ' Address fields come from the payer record resolved above, not from the
                    ' register, and only its first address is used. Empty fields are omitted.
                    If String.Concat(Adres_Platnika.ADRESY(0).KRAJ, "") <> "" Then
                        Plik_Rejestr += "       <KRAJ><![CDATA[" & Adres_Platnika.ADRESY(0).KRAJ & "]]></KRAJ>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).ULICA, "") <> "" Then
                        Plik_Rejestr += "       <ULICA><![CDATA[" & Adres_Platnika.ADRESY(0).ULICA & "]]></ULICA>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).NR_DOMU, "") <> "" Then
                        Plik_Rejestr += "       <NR_DOMU><![CDATA[" & Adres_Platnika.ADRESY(0).NR_DOMU & "]]></NR_DOMU>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).NR_LOKALU, "") <> "" Then
                        Plik_Rejestr += "       <NR_LOKALU><![CDATA[" & Adres_Platnika.ADRESY(0).NR_LOKALU & "]]></NR_LOKALU>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).MIASTO, "") <> "" Then
                        Plik_Rejestr += "       <MIASTO><![CDATA[" & Adres_Platnika.ADRESY(0).MIASTO & "]]></MIASTO>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).KOD_POCZTOWY, "") <> "" Then
                        Plik_Rejestr += "       <KOD_POCZTOWY><![CDATA[" & Adres_Platnika.ADRESY(0).KOD_POCZTOWY & "]]></KOD_POCZTOWY>" & vbNewLine
                    End If
                    If String.Concat(Adres_Platnika.ADRESY(0).DODATKOWE, "") <> "" Then
                        Plik_Rejestr += "       <DODATKOWE><![CDATA[" & Adres_Platnika.ADRESY(0).DODATKOWE & "]]></DODATKOWE>" & vbNewLine
                    End If

                    Plik_Rejestr += "       <TYP_PLATNIKA><![CDATA[kontrahent]]></TYP_PLATNIKA>" & vbNewLine
                    ' PLATNIK and PLATNIK_ID both hold the akronim PODMIOT and are omitted
                    ' together when it is empty. PLATNIK_NIP depends only on PODMIOT_NIP.
                    If String.Concat(rejestr.PODMIOT, "") <> "" Then
                        Plik_Rejestr += "       <PLATNIK><![CDATA[" & rejestr.PODMIOT & "]]></PLATNIK>" & vbNewLine
                    End If
                    If String.Concat(rejestr.PODMIOT, "") <> "" Then
                        Plik_Rejestr += "       <PLATNIK_ID><![CDATA[" & rejestr.PODMIOT & "]]></PLATNIK_ID>" & vbNewLine
                    End If
                    If String.Concat(rejestr.PODMIOT_NIP, "") <> "" Then
                        Plik_Rejestr += "       <PLATNIK_NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></PLATNIK_NIP>" & vbNewLine
                    End If
                    If String.Concat(rejestr.PESEL, "") <> "" Then
                        Plik_Rejestr += "       <PESEL><![CDATA[" & rejestr.PESEL & "]]></PESEL>" & vbNewLine
                    End If

                    ' The farmer flag is fixed at Nie for every sales invoice.
                    Plik_Rejestr += "       <ROLNIK>Nie</ROLNIK>" & vbNewLine
                    If String.Concat(rejestr.OPIS, "") <> "" Then
                        Plik_Rejestr += "      <OPIS><![CDATA[" & rejestr.OPIS & "]]></OPIS>" & vbNewLine
                    End If
                    If String.Concat(rejestr.WALUTA, "") <> "" Then
                        ' PLN is written as an empty currency element and any other code as given.
                        ' The element is written only when the register has a currency at all.
                        Plik_Rejestr += "      <WALUTA><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA>" & vbNewLine
                    End If
                    Plik_Rejestr += "      <FORMA_PLATNOSCI><![CDATA[" & rejestr.FORMA_PLATNOSCI & "]]></FORMA_PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "      <FORMA_PLATNOSCI_ID><![CDATA[" & ID_Formy_Platnosci & "]]></FORMA_PLATNOSCI_ID>" & vbNewLine
                    If String.Concat(rejestr.DATA_WYSTAWIENIA, "") <> "" Then
                        ' The VAT-7 declaration period is the issue date in yyyyMM form. For
                        ' example, an invoice issued in the fourth month of a year gives that year
                        ' followed by 04.
                        Plik_Rejestr += "      <DEKLARACJA_VAT7><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyyMM") & "]]></DEKLARACJA_VAT7>" & vbNewLine
                    End If
                    Plik_Rejestr += "      <DEKLARACJA_VATUE><![CDATA[Nie]]></DEKLARACJA_VATUE>" & vbNewLine
                    '----Kurs
                    Plik_Rejestr += "      <KURS_WALUTY><![CDATA[NBP]]></KURS_WALUTY>" & vbNewLine
                    ' The exchange rate is fixed at NBP with a 1-for-1 quotation in both rate
                    ' blocks. Both rate dates use the sale date.
                    Plik_Rejestr += "      <NOTOWANIE_WALUTY_ILE>1</NOTOWANIE_WALUTY_ILE>" & vbNewLine
                    Plik_Rejestr += "      <NOTOWANIE_WALUTY_ZA_ILE>1</NOTOWANIE_WALUTY_ZA_ILE>" & vbNewLine
                    If String.Concat(rejestr.DATA_SPRZEDAZY, "") <> "" Then
                        Plik_Rejestr += "      <DATA_KURSU><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_KURSU>" & vbNewLine
                    End If
                    Plik_Rejestr += "      <KURS_DO_KSIEGOWANIA>Nie</KURS_DO_KSIEGOWANIA>" & vbNewLine
                    Plik_Rejestr += "      <KURS_WALUTY_2><![CDATA[NBP]]></KURS_WALUTY_2>" & vbNewLine
                    Plik_Rejestr += "      <NOTOWANIE_WALUTY_ILE_2>1</NOTOWANIE_WALUTY_ILE_2>" & vbNewLine
                    Plik_Rejestr += "      <NOTOWANIE_WALUTY_ZA_ILE_2>1</NOTOWANIE_WALUTY_ZA_ILE_2>" & vbNewLine
                    If String.Concat(rejestr.DATA_SPRZEDAZY, "") <> "" Then
                        Plik_Rejestr += "      <DATA_KURSU_2><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_KURSU_2>" & vbNewLine
                    End If
                    Plik_Rejestr += "      <PLATNOSC_VAT_W_PLN>Nie</PLATNOSC_VAT_W_PLN>" & vbNewLine
                    Plik_Rejestr += "      <AKCYZA_NA_WEGIEL>0</AKCYZA_NA_WEGIEL>" & vbNewLine
                    Plik_Rejestr += "      <POZYCJE>" & vbNewLine
                    ' Writes one POZYCJA per VAT line. Every sales line is marked as taxed
                    ' (opodatkowana) and as goods, with its own rate.
                    For Each pozycja As _PozycjaVAT In rejestr.PozycjeVAT
                        Dim Plik_Rejestr_Pozycja As String = ""
                        Plik_Rejestr_Pozycja += "         <POZYCJA>" & vbNewLine
                        Plik_Rejestr_Pozycja += "            <STAWKA_VAT>" & pozycja.STAWKA_VAT & "</STAWKA_VAT>" & vbNewLine
                        Plik_Rejestr_Pozycja += "            <STATUS_VAT>opodatkowana</STATUS_VAT>" & vbNewLine
                        ' ToString follows the current culture, so in a culture with a decimal
                        ' comma a value such as 123,45 is written as 123.45. Every amount in the
                        ' file goes through this same replacement.
                        Plik_Rejestr_Pozycja += "            <NETTO>" & pozycja.NETTO.ToString.Replace(",", ".") & "</NETTO>" & vbNewLine
                        Plik_Rejestr_Pozycja += "            <VAT>" & pozycja.VAT.ToString.Replace(",", ".") & "</VAT>" & vbNewLine
                        ' The system-currency amounts fall back to the document amounts when they
                        ' are zero. NETTO 100 with NETTO_SYS 0 writes 100, while a NETTO_SYS of
                        ' 410 writes 410. VAT_SYS follows the same rule.
                        Plik_Rejestr_Pozycja += "            <NETTO_SYS>" & IIf(pozycja.NETTO_SYS <> 0, pozycja.NETTO_SYS.ToString.Replace(",", "."), pozycja.NETTO.ToString.Replace(",", ".")) & "</NETTO_SYS>" & vbNewLine
                        Plik_Rejestr_Pozycja += "            <VAT_SYS>" & IIf(pozycja.VAT_SYS <> 0, pozycja.VAT_SYS.ToString.Replace(",", "."), pozycja.VAT.ToString.Replace(",", ".")) & "</VAT_SYS>" & vbNewLine
                        Plik_Rejestr_Pozycja += "            <RODZAJ_SPRZEDAZY>Towary</RODZAJ_SPRZEDAZY>" & vbNewLine
                        Plik_Rejestr_Pozycja += "         </POZYCJA>" & vbNewLine
                        Plik_Rejestr += Plik_Rejestr_Pozycja
                    Next
                    Plik_Rejestr += "      </POZYCJE>" & vbNewLine

                    ' Each sales invoice gets exactly one payment, covering its whole gross
                    ' amount.
                    Plik_Rejestr += "      <PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "         <PLATNOSC>" & vbNewLine

                    ' The payment reuses the register's source ID, PODMIOT_NUMER, so the payment
                    ' is tied to its invoice. Its due date is the invoice TERMIN.
                    Plik_Rejestr += "            <ID_ZRODLA_PLAT><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></ID_ZRODLA_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <TERMIN_PLAT><![CDATA[" & Format(rejestr.TERMIN, "yyyy-MM-dd") & "]]></TERMIN_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <FORMA_PLATNOSCI_PLAT><![CDATA[" & rejestr.FORMA_PLATNOSCI & "]]></FORMA_PLATNOSCI_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <FORMA_PLATNOSCI_ID_PLAT><![CDATA[" & ID_Formy_Platnosci & "]]></FORMA_PLATNOSCI_ID_PLAT>" & vbNewLine
                    ' The amount is the absolute value of system-currency net plus VAT, so a
                    ' correction of -100 net and -23 VAT gives 123. The direction is expressed by
                    ' KIERUNEK instead of by the sign.
                    Plik_Rejestr += "            <KWOTA_PLAT>" & Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS).ToString.Replace(",", ".") & "</KWOTA_PLAT>" & vbNewLine

                    If String.Concat(rejestr.WALUTA, "") <> "" Then
                        Plik_Rejestr += "      <WALUTA_PLAT><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA_PLAT>" & vbNewLine
                    End If
                    Plik_Rejestr += "            <KURS_WALUTY_PLAT><![CDATA[NBP]]></KURS_WALUTY_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <NOTOWANIE_WALUTY_ILE_PLAT>1</NOTOWANIE_WALUTY_ILE_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <NOTOWANIE_WALUTY_ZA_ILE_PLAT>1</NOTOWANIE_WALUTY_ZA_ILE_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <KWOTA_PLN_PLAT>" & (Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS)).ToString.Replace(",", ".") & "</KWOTA_PLN_PLAT>" & vbNewLine
                    ' A sales invoice with a non-blank KOREKTA is written as an outflow (rozchód);
                    ' any other sales invoice is written as an inflow (przychód).
                    Plik_Rejestr += "            <KIERUNEK>" & IIf(String.Concat(rejestr.KOREKTA, "").Trim <> "", "rozchód", "przychód") & "</KIERUNEK>" & vbNewLine
                    Plik_Rejestr += "            <PODLEGA_ROZLICZENIU>tak</PODLEGA_ROZLICZENIU>" & vbNewLine
                    Plik_Rejestr += "            <KONTO><![CDATA[]]></KONTO>" & vbNewLine
                    Plik_Rejestr += "            <NIE_NALICZAJ_ODSETEK>Nie</NIE_NALICZAJ_ODSETEK>" & vbNewLine
                    Plik_Rejestr += "            <PRZELEW_SEPA>Nie</PRZELEW_SEPA>" & vbNewLine
                    ' The payment's rate date is the issue date, whereas the rate dates in the
                    ' invoice header use the sale date.
                    Plik_Rejestr += "            <DATA_KURSU_PLAT><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_KURSU_PLAT>" & vbNewLine
                    If String.Concat(rejestr.WALUTA, "") <> "" Then
                        Plik_Rejestr += "      <WALUTA_DOK><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA_DOK>" & vbNewLine
                    End If
                    Plik_Rejestr += "            <PLATNOSC_TYP_PODMIOTU><![CDATA[kontrahent]]></PLATNOSC_TYP_PODMIOTU>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT><![CDATA[" & rejestr.PODMIOT & "]]></PLATNOSC_PODMIOT>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT_ID><![CDATA[" & rejestr.PODMIOT & "]]></PLATNOSC_PODMIOT_ID>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT_NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></PLATNOSC_PODMIOT_NIP>" & vbNewLine
                    ' The first transfer-title line is built from the invoice number. The
                    ' remaining three lines are left empty.
                    Plik_Rejestr += "            <PLAT_ELIXIR_O1><![CDATA[Zapłata za " & rejestr.NUMER & "]]></PLAT_ELIXIR_O1>" & vbNewLine
                    Plik_Rejestr += "            <PLAT_ELIXIR_O2><![CDATA[]]></PLAT_ELIXIR_O2>" & vbNewLine
                    Plik_Rejestr += "            <PLAT_ELIXIR_O3><![CDATA[]]></PLAT_ELIXIR_O3>" & vbNewLine
                    Plik_Rejestr += "            <PLAT_ELIXIR_O4><![CDATA[]]></PLAT_ELIXIR_O4>" & vbNewLine
                    Plik_Rejestr += "         </PLATNOSC>" & vbNewLine
                    '-------------------------------------------------------------------------------------------------------------
                    'Definicja Zapisów KB
                    '-------------------------------------------------------------------------------------------------------------
                    If rejestr.FORMA_PLATNOSCI = Module1.Forma_Platnosci Then
                        ' Only sales invoices whose payment form equals Module1.Forma_Platnosci
                        ' get a cash entry. This step runs while PLATNOSCI is still open, but it
                        ' writes into the separate Plik_Ksiega_KB buffer, so the register text is
                        ' unaffected.
                        Plik_Ksiega_KB += "        <ZAPIS_KB>" & vbNewLine
                        ' The entry number is RVS/nr_pozycji/issue year, used identically as
                        ' source ID, entry number and settlement left-side keys. Since nr_pozycji
                        ' counts every sales register, the numbers can have gaps: if only the
                        ' first and third sales invoices are cash-paid, they get RVS/1/year and
                        ' RVS/3/year.
                        Plik_Ksiega_KB += "          <ID_ZRODLA_ZAPISU><![CDATA[RVS/" & nr_pozycji & "/" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy") & "]]></ID_ZRODLA_ZAPISU>" & vbNewLine
                        Plik_Ksiega_KB += "          <SYMBOL_DOKUMENTU_ZAPISU><![CDATA[RVS]]></SYMBOL_DOKUMENTU_ZAPISU>" & vbNewLine
                        Plik_Ksiega_KB += "          <DATA_DOK><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_DOK>" & vbNewLine
                        Plik_Ksiega_KB += "          <NUMER_ZAPISU><![CDATA[RVS/" & nr_pozycji & "/" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy") & "]]></NUMER_ZAPISU>" & vbNewLine
                        Plik_Ksiega_KB += "          <NUMERATOR_NUMER_NR_ZAPISU>" & nr_pozycji & "</NUMERATOR_NUMER_NR_ZAPISU>" & vbNewLine
                        Plik_Ksiega_KB += "          <NUMER_OBCY_ZAPISU><![CDATA[" & rejestr.NUMER & "]]></NUMER_OBCY_ZAPISU>" & vbNewLine
                        Plik_Ksiega_KB += "          <LP>" & nr_pozycji & "</LP>" & vbNewLine
                        ' The entry type comes from Module1.Forma_Platnosci_Ustalona rather than
                        ' from the invoice.
                        Plik_Ksiega_KB += "          <TYP>" & Module1.Forma_Platnosci_Ustalona & "</TYP>" & vbNewLine
                        ' Uses the same absolute gross amount as the invoice payment, so the
                        ' entry, its settlement and the payment all carry equal amounts.
                        Plik_Ksiega_KB += "          <KWOTA>" & (Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS)).ToString.Replace(",", ".") & "</KWOTA>" & vbNewLine
                        ' Unlike the invoice header, both currency elements here are always
                        ' written, empty for PLN.
                        Plik_Ksiega_KB += "          <WALUTA><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA>" & vbNewLine
                        Plik_Ksiega_KB += "          <WALUTA_DOK><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA_DOK>" & vbNewLine
                        Plik_Ksiega_KB += "          <KURS_WALUTY><![CDATA[NBP]]></KURS_WALUTY>" & vbNewLine
                        Plik_Ksiega_KB += "          <NOTOWANIE_WALUTY_ILE>1</NOTOWANIE_WALUTY_ILE>" & vbNewLine
                        Plik_Ksiega_KB += "          <NOTOWANIE_WALUTY_ZA_ILE>1</NOTOWANIE_WALUTY_ZA_ILE>" & vbNewLine
                        Plik_Ksiega_KB += "          <DATA_KURSU><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_KURSU>" & vbNewLine
                        Plik_Ksiega_KB += "          <KWOTA_PLN>" & (Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS)).ToString.Replace(",", ".") & "</KWOTA_PLN>" & vbNewLine
                        ' The direction is fixed to inflow (przychód) whatever the KOREKTA value.
                        Plik_Ksiega_KB += "          <KIERUNEK>przychód</KIERUNEK>" & vbNewLine
                        Plik_Ksiega_KB += "          <PODLEGA_ROZLICZENIU>tak</PODLEGA_ROZLICZENIU>" & vbNewLine
                        Plik_Ksiega_KB += "          <JEST_WYNAGRODZENIEM>Nie</JEST_WYNAGRODZENIEM>" & vbNewLine
                        Plik_Ksiega_KB += "          <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" & vbNewLine
                        Plik_Ksiega_KB += "          <PODMIOT><![CDATA[" & rejestr.PODMIOT & "]]></PODMIOT>" & vbNewLine
                        Plik_Ksiega_KB += "          <PODMIOT_ID><![CDATA[" & rejestr.PODMIOT & "]]></PODMIOT_ID>" & vbNewLine
                        Plik_Ksiega_KB += "          <OPIS><![CDATA[" & rejestr.OPIS & "]]></OPIS>" & vbNewLine
                        Plik_Ksiega_KB += "          <SPLIT_PAYMENT>Nie</SPLIT_PAYMENT>" & vbNewLine
                        Plik_Ksiega_KB += "          <ZAPIS_VAT>Nie</ZAPIS_VAT>" & vbNewLine
                        Plik_Ksiega_KB += "          <KWOTY_DODATKOWE/>" & vbNewLine
                        Plik_Ksiega_KB += "        </ZAPIS_KB>" & vbNewLine

                        '-------------------------------------------------------------------------------------------------------------
                        'Definicja Rozliczeń - powiązanie Zapisu KB z Rejestrem VAT
                        '-------------------------------------------------------------------------------------------------------------
                        Plik_Rozliczenia += "  <ROZLICZENIE>"
                        ' Each settlement gets a fresh GUID as its source ID. Settlement elements
                        ' are concatenated without line breaks, so the whole ROZLICZENIA body
                        ' comes out as one long line.
                        Plik_Rozliczenia += "    <ID_ZRODLA><![CDATA[" & Guid.NewGuid().ToString & "]]></ID_ZRODLA>"
                        ' The left side is the cash entry (type zapis) and the right side is the
                        ' sales register (type zdarzenie). Both are referenced by the same keys
                        ' used when they were written, so changing either number format breaks the
                        ' link.
                        Plik_Rozliczenia += "    <NUMER_LEWEGO_DOKUMENTU><![CDATA[RVS/" & nr_pozycji & "/" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy") & "]]></NUMER_LEWEGO_DOKUMENTU>"
                        Plik_Rozliczenia += "    <ROWID_LEWEGO><![CDATA[RVS/" & nr_pozycji & "/" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy") & "]]></ROWID_LEWEGO>"
                        Plik_Rozliczenia += "    <NUMER_PRAWEGO_DOKUMENTU><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></NUMER_PRAWEGO_DOKUMENTU>"
                        Plik_Rozliczenia += "    <ROWID_PRAWEGO><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></ROWID_PRAWEGO>"
                        Plik_Rozliczenia += "    <DATA_DOKUMENTU><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_DOKUMENTU>"
                        Plik_Rozliczenia += "    <TYP_LEWEGO_DOKUMENTU>zapis</TYP_LEWEGO_DOKUMENTU>"
                        Plik_Rozliczenia += "    <TYP_PRAWEGO_DOKUMENTU>zdarzenie</TYP_PRAWEGO_DOKUMENTU>"
                        Plik_Rozliczenia += "    <KWOTA>" & (Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS)).ToString.Replace(",", ".") & "</KWOTA>"
                        Plik_Rozliczenia += "  </ROZLICZENIE>"
                    End If

                    ' PLATNOSCI is closed after the optional cash-entry step, which writes
                    ' elsewhere, so the register element is complete either way.
                    Plik_Rejestr += "      </PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "      <ATRYBUTY/>" & vbNewLine
                    Plik_Rejestr += "    </REJESTR_SPRZEDAZY_VAT>" & vbNewLine
                    Plik += Plik_Rejestr
                End If
            Next

            '-------------------------------------------------------------------------------------------------------------
            'Zakończenie Rejestrów VAT
            '-------------------------------------------------------------------------------------------------------------

            Plik += "  </REJESTRY_SPRZEDAZY_VAT>" & vbNewLine

            'Dane do pliku zakupowego rejestr_zakupu_vat
            Plik += "  <REJESTRY_ZAKUPU_VAT>" & vbNewLine
            Plik += "    <WERSJA>2.00</WERSJA>" & vbNewLine
            Plik += "   <BAZA_ZRD_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_ZRD_ID>" & vbNewLine
            Plik += "   <BAZA_DOC_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_DOC_ID>" & vbNewLine
            ' This is the second pass over the same collection, for purchase registers. nr_pozycji
            ' continues from the sales pass, or from 0 if the demo limit ended that pass.
            For Each rejestr As _RejestrVAT In Module1.JK_Rejestry.RejestryVAT
                If rejestr.Czy_Sprzedaz = False Then
                    nr_pozycji += 1
                    If Module_JK_Licencja._Czy_Wersja_Demo = True And nr_pozycji > 2 Then
                        nr_pozycji = 0
                        Exit For
                    End If
                    Dim Plik_Rejestr As String = ""
                    Plik_Rejestr += "    <REJESTR_ZAKUPU_VAT>" & vbNewLine
                    Plik_Rejestr += "      <ID_ZRODLA><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></ID_ZRODLA>" & vbNewLine
                    Plik_Rejestr += "      <MODUL>Handel</MODUL>" & vbNewLine
                    Plik_Rejestr += "      <TYP>Faktura zakupu</TYP>" & vbNewLine
                    Plik_Rejestr += "      <REJESTR><![CDATA[ZAKUP]]></REJESTR>" & vbNewLine

                    Data_Najstarsza = IIf(Data_Najstarsza > Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Data_Najstarsza)
                    Data_Najmlodsza = IIf(Data_Najmlodsza < Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd"), Data_Najmlodsza)

                    ' For purchases, the tax-obligation date, the deduction-right date and the
                    ' VAT-7 period below are all taken from DATA_WPLYWU. The purchase date is read
                    ' from DATA_SPRZEDAZY.
                    Plik_Rejestr += "      <DATA_WYSTAWIENIA><![CDATA[" & Format(rejestr.DATA_WYSTAWIENIA, "yyyy-MM-dd") & "]]></DATA_WYSTAWIENIA>" & vbNewLine
                    Plik_Rejestr += "      <DATA_ZAKUPU><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_ZAKUPU>" & vbNewLine
                    Plik_Rejestr += "      <DATA_WPLYWU><![CDATA[" & Format(rejestr.DATA_WPLYWU, "yyyy-MM-dd") & "]]></DATA_WPLYWU>" & vbNewLine
                    Plik_Rejestr += "      <TERMIN><![CDATA[" & Format(rejestr.TERMIN, "yyyy-MM-dd") & "]]></TERMIN>" & vbNewLine
                    Plik_Rejestr += "      <DATA_DATAOBOWIAZKUPODATKOWEGO><![CDATA[" & Format(rejestr.DATA_WPLYWU, "yyyy-MM-dd") & "]]></DATA_DATAOBOWIAZKUPODATKOWEGO>" & vbNewLine
                    Plik_Rejestr += "      <DATA_DATAPRAWAODLICZENIA><![CDATA[" & Format(rejestr.DATA_WPLYWU, "yyyy-MM-dd") & "]]></DATA_DATAPRAWAODLICZENIA>" & vbNewLine
                    Plik_Rejestr += "      <NUMER><![CDATA[" & rejestr.NUMER & "]]></NUMER>" & vbNewLine
                    If String.Concat(rejestr.KOREKTA, "") <> "" Then
                        Plik_Rejestr += "       <KOREKTA>" & IIf(String.Concat(rejestr.KOREKTA, "").Trim <> "", "Tak", "Nie") & "</KOREKTA>" & vbNewLine
                    End If
                    If String.Concat(rejestr.KOREKTA, "") <> "" Then
                        Plik_Rejestr += "       <KOREKTA_NUMER><![CDATA[" & rejestr.KOREKTA & "]]></KOREKTA_NUMER>" & vbNewLine
                    End If
                    Plik_Rejestr += "       <EKSPORT>krajowy</EKSPORT>" & vbNewLine
                    If String.Concat(rejestr.FINALNY, "") <> "" Then
                        Plik_Rejestr += "       <FINALNY>" & rejestr.FINALNY & "</FINALNY>" & vbNewLine
                    End If
                    Plik_Rejestr += "       <TYP_PODMIOTU><![CDATA[kontrahent]]></TYP_PODMIOTU>" & vbNewLine
                    Plik_Rejestr += "       <PODMIOT><![CDATA[" & rejestr.PODMIOT & "]]></PODMIOT>" & vbNewLine
                    ' Purchase addresses always come from the contractor found by akronim PODMIOT,
                    ' and every address element is written even when empty. PODMIOT_NIP and NIP
                    ' take rejestr.NIP, while PLATNIK_NIP below takes rejestr.PODMIOT_NIP.
                    Dim Adres_kontrahenta As _KONTRAHENT = JK_Kontrahenci.OddajKontrahenta_AKRONIM(rejestr.PODMIOT)
                    Plik_Rejestr += "       <PODMIOT_NIP><![CDATA[" & rejestr.NIP & "]]></PODMIOT_NIP>" & vbNewLine
                    Plik_Rejestr += "       <NAZWA1><![CDATA[" & Adres_kontrahenta.ADRESY(0).NAZWA1 & "]]></NAZWA1>" & vbNewLine
                    Plik_Rejestr += "       <NAZWA2><![CDATA[" & Adres_kontrahenta.ADRESY(0).NAZWA2 & "]]></NAZWA2>" & vbNewLine
                    Plik_Rejestr += "       <NAZWA3><![CDATA[" & Adres_kontrahenta.ADRESY(0).NAZWA3 & "]]></NAZWA3>" & vbNewLine
                    Plik_Rejestr += "       <NIP><![CDATA[" & rejestr.NIP & "]]></NIP>" & vbNewLine
                    Plik_Rejestr += "       <KRAJ><![CDATA[" & Adres_kontrahenta.ADRESY(0).KRAJ & "]]></KRAJ>" & vbNewLine
                    Plik_Rejestr += "       <ULICA><![CDATA[" & Adres_kontrahenta.ADRESY(0).ULICA & "]]></ULICA>" & vbNewLine
                    Plik_Rejestr += "       <NR_DOMU><![CDATA[" & Adres_kontrahenta.ADRESY(0).NR_DOMU & "]]></NR_DOMU>" & vbNewLine
                    Plik_Rejestr += "       <NR_LOKALU><![CDATA[" & Adres_kontrahenta.ADRESY(0).NR_LOKALU & "]]></NR_LOKALU>" & vbNewLine
                    Plik_Rejestr += "       <MIASTO><![CDATA[" & Adres_kontrahenta.ADRESY(0).MIASTO & "]]></MIASTO>" & vbNewLine
                    Plik_Rejestr += "       <KOD_POCZTOWY><![CDATA[" & Adres_kontrahenta.ADRESY(0).KOD_POCZTOWY & "]]></KOD_POCZTOWY>" & vbNewLine
                    Plik_Rejestr += "       <DODATKOWE><![CDATA[" & Adres_kontrahenta.ADRESY(0).DODATKOWE & "]]></DODATKOWE>" & vbNewLine
                    Plik_Rejestr += "       <TYP_PLATNIKA><![CDATA[kontrahent]]></TYP_PLATNIKA>" & vbNewLine
                    Plik_Rejestr += "       <PLATNIK><![CDATA[" & rejestr.PODMIOT & "]]></PLATNIK>" & vbNewLine
                    Plik_Rejestr += "       <PLATNIK_NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></PLATNIK_NIP>" & vbNewLine
                    If String.Concat(rejestr.PESEL, "") <> "" Then
                        Plik_Rejestr += "       <PESEL><![CDATA[" & rejestr.PESEL & "]]></PESEL>" & vbNewLine
                    End If
                    If String.Concat(rejestr.OPIS, "") <> "" Then
                        Plik_Rejestr += "      <OPIS><![CDATA[" & rejestr.OPIS & "]]></OPIS>" & vbNewLine
                    End If
                    If String.Concat(rejestr.WALUTA, "") <> "" Then
                        Plik_Rejestr += "      <WALUTA><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA>" & vbNewLine
                    End If
                    Plik_Rejestr += "      <FORMA_PLATNOSCI><![CDATA[" & rejestr.FORMA_PLATNOSCI & "]]></FORMA_PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "      <DEKLARACJA_VAT7><![CDATA[" & Format(rejestr.DATA_WPLYWU, "yyyyMM") & "]]></DEKLARACJA_VAT7>" & vbNewLine
                    Plik_Rejestr += "      <DATA_KURSU><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_KURSU>" & vbNewLine
                    Plik_Rejestr += "      <DATA_KURSU_2><![CDATA[" & Format(rejestr.DATA_SPRZEDAZY, "yyyy-MM-dd") & "]]></DATA_KURSU_2>" & vbNewLine
                    Plik_Rejestr += "      <POZYCJE>" & vbNewLine
                    ' Set when any line of this invoice is reverse-charge. It then switches both
                    ' payment amounts below to net only.
                    Dim czy_pozostale As Boolean = False
                    For Each pozycja As _PozycjaVAT In rejestr.PozycjeVAT
                        Dim Plik_Rejestr_Pozycja As String = ""
                        Plik_Rejestr_Pozycja += "         <POZYCJA>" & vbNewLine
                        ' A line marked T (compared trimmed and upper-cased, so " t " also
                        ' matches) is written with rate 0, status nie podlega and zero VAT,
                        ' keeping only its net amount. Any other line is written as taxed with its
                        ' own rate and VAT.
                        If String.Concat(pozycja.CZY_VAT_ODWROCONY, "").Trim.ToUpper = "T" Then
                            czy_pozostale = True
                            Plik_Rejestr_Pozycja += "            <STAWKA_VAT>" & 0 & "</STAWKA_VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <STATUS_VAT>nie podlega</STATUS_VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <NETTO>" & pozycja.NETTO.ToString.Replace(",", ".") & "</NETTO>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <VAT>" & 0 & "</VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <NETTO_SYS>" & IIf(pozycja.NETTO_SYS <> 0, pozycja.NETTO_SYS.ToString.Replace(",", "."), pozycja.NETTO.ToString.Replace(",", ".")) & "</NETTO_SYS>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <VAT_SYS>" & 0 & "</VAT_SYS>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <RODZAJ_ZAKUPU>Towary</RODZAJ_ZAKUPU>" & vbNewLine
                        Else
                            Plik_Rejestr_Pozycja += "            <STAWKA_VAT>" & pozycja.STAWKA_VAT & "</STAWKA_VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <STATUS_VAT>opodatkowana</STATUS_VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <NETTO>" & pozycja.NETTO.ToString.Replace(",", ".") & "</NETTO>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <VAT>" & pozycja.VAT.ToString.Replace(",", ".") & "</VAT>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <NETTO_SYS>" & IIf(pozycja.NETTO_SYS <> 0, pozycja.NETTO_SYS.ToString.Replace(",", "."), pozycja.NETTO.ToString.Replace(",", ".")) & "</NETTO_SYS>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <VAT_SYS>" & IIf(pozycja.VAT_SYS <> 0, pozycja.VAT_SYS.ToString.Replace(",", "."), pozycja.VAT.ToString.Replace(",", ".")) & "</VAT_SYS>" & vbNewLine
                            Plik_Rejestr_Pozycja += "            <RODZAJ_ZAKUPU>Towary</RODZAJ_ZAKUPU>" & vbNewLine
                        End If
                        Plik_Rejestr_Pozycja += "         </POZYCJA>" & vbNewLine
                        Plik_Rejestr += Plik_Rejestr_Pozycja
                    Next
                    Plik_Rejestr += "      </POZYCJE>" & vbNewLine

                    Plik_Rejestr += "      <PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "         <PLATNOSC>" & vbNewLine
                    Plik_Rejestr += "            <ID_ZRODLA_PLAT><![CDATA[" & rejestr.PODMIOT & "_" & rejestr.NUMER & "]]></ID_ZRODLA_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <TERMIN_PLAT><![CDATA[" & Format(rejestr.TERMIN, "yyyy-MM-dd") & "]]></TERMIN_PLAT>" & vbNewLine
                    Plik_Rejestr += "            <FORMA_PLATNOSCI_PLAT><![CDATA[" & rejestr.FORMA_PLATNOSCI & "]]></FORMA_PLATNOSCI_PLAT>" & vbNewLine
                    ' If the invoice has any reverse-charge line, the payment is the absolute
                    ' system net total alone: SumaNettoSYS -500 gives 500, whatever SumaVATSYS
                    ' holds. Otherwise it is the absolute gross total, as for sales.
                    If czy_pozostale = True Then
                        Plik_Rejestr += "            <KWOTA_PLAT>" & Math.Abs(rejestr.SumaNettoSYS).ToString.Replace(",", ".") & "</KWOTA_PLAT>" & vbNewLine
                    Else
                        Plik_Rejestr += "            <KWOTA_PLAT>" & Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS).ToString.Replace(",", ".") & "</KWOTA_PLAT>" & vbNewLine
                    End If
                    ' Unlike the sales payment, the currency elements here are written
                    ' unconditionally, empty for PLN.
                    Plik_Rejestr += "      <WALUTA_PLAT><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA_PLAT>" & vbNewLine
                    If czy_pozostale = True Then
                        Plik_Rejestr += "            <KWOTA_PLN_PLAT>" & Math.Abs(rejestr.SumaNettoSYS).ToString.Replace(",", ".") & "</KWOTA_PLN_PLAT>" & vbNewLine
                    Else
                        Plik_Rejestr += "            <KWOTA_PLN_PLAT>" & Math.Abs(rejestr.SumaNettoSYS + rejestr.SumaVATSYS).ToString.Replace(",", ".") & "</KWOTA_PLN_PLAT>" & vbNewLine
                    End If

                    ' For purchases, a blank KOREKTA gives an outflow (rozchód) and a correction
                    ' gives an inflow (przychód).
                    Plik_Rejestr += "            <KIERUNEK>" & IIf(String.Concat(rejestr.KOREKTA, "").Trim = "", "rozchód", "przychód") & "</KIERUNEK>" & vbNewLine
                    Plik_Rejestr += "            <PODLEGA_ROZLICZENIU>tak</PODLEGA_ROZLICZENIU>" & vbNewLine
                    Plik_Rejestr += "      <WALUTA_DOK><![CDATA[" & IIf(rejestr.WALUTA.Trim = "PLN", "", rejestr.WALUTA) & "]]></WALUTA_DOK>" & vbNewLine

                    Plik_Rejestr += "            <PLATNOSC_TYP_PODMIOTU><![CDATA[kontrahent]]></PLATNOSC_TYP_PODMIOTU>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT><![CDATA[" & rejestr.PODMIOT & "]]></PLATNOSC_PODMIOT>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT_ID><![CDATA[" & rejestr.PODMIOT & "]]></PLATNOSC_PODMIOT_ID>" & vbNewLine
                    Plik_Rejestr += "            <PLATNOSC_PODMIOT_NIP><![CDATA[" & rejestr.PODMIOT_NIP & "]]></PLATNOSC_PODMIOT_NIP>" & vbNewLine
                    Plik_Rejestr += "         </PLATNOSC>" & vbNewLine
                    Plik_Rejestr += "      </PLATNOSCI>" & vbNewLine
                    Plik_Rejestr += "      <ATRYBUTY/>" & vbNewLine
                    Plik_Rejestr += "    </REJESTR_ZAKUPU_VAT>" & vbNewLine
                    Plik += Plik_Rejestr

                End If
            Next
            Plik += "  </REJESTRY_ZAKUPU_VAT>" & vbNewLine

            ' The cash report and settlements are added only when at least one sales invoice
            ' produced a cash entry. Otherwise the file ends after the purchase registers.
            If Plik_Ksiega_KB.Trim <> "" Then

                ' This account name serves as the report source ID, account and account ID, and
                ' forms the last part of the report number.
                Dim Konto_KB As String = "KASA"

                'Dane do pliku rejestr_KB
                Plik += "<RAPORTY_KB>" & vbNewLine
                Plik += "    <WERSJA>2.00</WERSJA>" & vbNewLine
                Plik += "    <BAZA_DOC_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_DOC_ID>" & vbNewLine
                Plik += "    <RAPORT_KB>" & vbNewLine
                Plik += "      <ID_ZRODLA><![CDATA[" & Konto_KB & "]]></ID_ZRODLA>" & vbNewLine
                Plik += "      <RACHUNEK><![CDATA[" & Konto_KB & "]]></RACHUNEK>" & vbNewLine
                Plik += "      <RACHUNEK_ID><![CDATA[" & Konto_KB & "]]></RACHUNEK_ID>" & vbNewLine

                ' The report spans the earliest and latest issue dates seen in both register
                ' loops, each bounded by today as set where they were initialised.
                Plik += "      <DATA_OTWARCIA><![CDATA[" & Data_Najstarsza & "]]></DATA_OTWARCIA>" & vbNewLine
                Plik += "      <DATA_ZAMKNIECIA><![CDATA[" & Data_Najmlodsza & "]]></DATA_ZAMKNIECIA>" & vbNewLine


                Plik += "      <SYMBOL_DOKUMENTU><![CDATA[RKB]]></SYMBOL_DOKUMENTU>" & vbNewLine
                Plik += "      <SYMBOL_DOKUMENTU_ID><![CDATA[" & Guid.NewGuid.ToString & "]]></SYMBOL_DOKUMENTU_ID>" & vbNewLine
                ' CDate parses the yyyy-MM-dd text back into a date. The report number is then
                ' RKB/MMdd/yyyy/KASA taken from the earliest date: a month-day of 03-07 gives
                ' 0307, which also becomes the numerator value.
                Plik += "      <NUMER><![CDATA[RKB/" & Format(CDate(Data_Najstarsza), "MMdd") & "/" & Format(CDate(Data_Najstarsza), "yyyy") & "/" & Konto_KB & "]]></NUMER>" & vbNewLine
                Plik += "      <NUMERATOR_NUMER_NR>" & Format(CDate(Data_Najstarsza), "MMdd") & "</NUMERATOR_NUMER_NR>" & vbNewLine
                Plik += "      <NUMER_OBCY><![CDATA[]]></NUMER_OBCY>" & vbNewLine
                Plik += "      <ZAPISY_KB>" & vbNewLine
                ' Cash entries appear in the order their sales invoices were processed.
                Plik += Plik_Ksiega_KB
                Plik += "      </ZAPISY_KB>" & vbNewLine
                Plik += "    </RAPORT_KB>" & vbNewLine
                Plik += "  </RAPORTY_KB>" & vbNewLine

                ' Settlements refer to both the sales registers and the cash entries, and they are
                ' written after both.
                Plik += "<ROZLICZENIA>" & vbNewLine
                Plik += "  <WERSJA>2.00</WERSJA>" & vbNewLine
                Plik += "  <BAZA_DOC_ID>" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Identyfikator bazy docelowej", False).ToString.Trim & "</BAZA_DOC_ID>" & vbNewLine
                Plik += Plik_Rozliczenia
                Plik += "</ROZLICZENIA>" & vbNewLine

            End If

            Plik += "</ROOT>" & vbNewLine

            Module_JK_Funkcje.oo()

            saveFile = New SaveFileDialog
            saveFile.Filter = "Plik XML|*.xml"
            ' FileName starts as *.xml so the dialog opens with the filter pattern in the name
            ' box. The file is written only when the user confirms.
            saveFile.FileName = "*.xml"
            If saveFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Passing False means an existing file is overwritten, not appended to.
                ' Encoding.UTF8 matches the encoding named in the XML declaration and writes a
                ' byte-order mark.
                Using objWriter As New System.IO.StreamWriter(saveFile.FileName, False, System.Text.Encoding.UTF8)
                    objWriter.Write(Plik)
                    objWriter.Flush()
                End Using
            End If
            Module_JK_Funkcje.oo()
        Catch ex As Exception
            ' When an inner exception exists, its message is added to the status text after the
            ' outer one.
            If Not IsNothing(ex.InnerException) Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
            Else
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " & vbNewLine & ex.Message, False, "", False, False)
            End If
        End Try
        ' These steps run after both success and failure: pending UI messages are processed, and
        ' the status label is shown with empty text.
        My.Application.DoEvents()

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub

End Class
