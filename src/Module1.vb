Option Explicit On
Imports JK_Bibliotekax_4
Module Module1
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Dim czy_blad As Boolean = False
    ''' <summary>
    ''' One VAT line of a register entry. The _SYS amounts are the system-currency counterparts of
    ''' NETTO and VAT, and they feed OddajSumeNetto_SYS and OddajSumeVAT_SYS.
    ''' </summary>
    Structure _PozycjaVAT
        Dim KATEGORIA_POS As String 'nazwa kategorii analitycznej używanej w pozycjach
        Dim KATEGORIA_ID_POS As String 'opcjonalnie ID kategorii 
        Dim STAWKA_VAT As Double 'Double
        Dim STATUS_VAT As String 'enum (“A”, “NP”, “ZW”, “N”, “R”, “O”, “NA”, “OO”, “WN”, “WZ” [*])
        Dim NETTO As Double '   Double
        Dim VAT As Double '  Double
        Dim NETTO_SYS As Double '   Double
        Dim VAT_SYS As Double '  Double
        Dim NETTO_SYS2 As Double
        Dim VAT_SYS2 As Double
        Dim RODZAJ_SPRZEDAZY As String
        Dim UWZ_W_PROPORCJI As String
        Dim CZY_VAT_ODWROCONY As String
    End Structure
    Structure _Pozycja
        Dim KodTowaru As String
        Dim Nazwa As String
        Dim Ilosc As Double
        Dim Cena As Double
        Dim StawkaVAT As Double
        Dim Opis As String
        Dim EAN As String
    End Structure
    Structure _PlatnoscVAT
        Dim ID_ZRODLA_PLAT As String 'opcjonalne ID, słuzy to wygenerowania ID płatności o ile jest używane. ID zródła używane do tworzenia płatnosci
        Dim TERMIN_PLAT As Date 'opcjonalnie Data, ale wymagane jest ustawienie znacznika TERMIN na pojedynczej płatności
        Dim FORMA_PLATNOSCI_PLAT As String 'nazwa formy płatności
        Dim FORMA_PLATNOSCI_ID_PLAT As String 'opcjonalnie ID formy płatności
        Dim KWOTA_PLAT As Double 'kwota płatności zgodna z walutą
        Dim WALUTA_PLAT As String 'opcjonalnie szablon waluty, ale wymagane jest ustawienie KURS na pojedynczej płatności
        Dim KURS_WALUTY_PLAT As String 'opcjonalnie
        Dim NOTOWANIE_WALUTY_ILE_PLAT As Double
        Dim NOTOWANIE_WALUTY_ZA_ILE_PLAT As Double
        Dim KWOTA_PLN_PLAT As Double 'kwota płatności w PLN
        Dim KIERUNEK As String 'enum ("TAK", "NIE")
        Dim PODLEGA_ROZLICZENIU As String 'enum ("TAK", "NIE") lub enum ("Z", "B", "N") analogicznie do prawej dla Kod()
        Dim KONTO As String 'opcjonalnie
        Dim NIE_NALICZAJ_ODSETEK As String 'enum ("TAK", "NIE")
        Dim PRZELEW_SEPA As String 'enum ("TAK", "NIE")
        Dim DATA_KURSU_PLAT As Date 'opcjonalnie Data
        Dim WALUTA_DOK As String
        Dim PLATNOSC_TYP_PODMIOTU As String 'enum ("1"-Firma Krajowa, "2"-Firma Zagraniczna, "3"-Osoba Prywatna)
        Dim PLATNOSC_PODMIOT As String
        Dim PLATNOSC_PODMIOT_ID As String
        Dim PLATNOSC_PODMIOT_NIP As String
        Dim PLAT_KATEGORIA As String
        Dim PLAT_KATEGORIA_ID As String
        Dim PLAT_ELIXIR_O1 As String
        Dim PLAT_ELIXIR_O2 As String
        Dim PLAT_ELIXIR_O3 As String
        Dim PLAT_ELIXIR_O4 As String
    End Structure
    Structure _RejestrVAT
        Dim Czy_Sprzedaz As Boolean
        Dim ID_ZRODLA As String 'opcjonalne ID, słuzy to wygenerowania ID dokumentu o ile jest używane
        Dim MODUL As String 'enum ("VAT", "SPRZ")
        Dim TYP As String 'enum ("ZAKUP", "SPRZEDAZ", "POZOSTALE", "ZIMPORT")
        Dim REJESTR As String 'enum (Symbole rejestrów VAT z bazy danych)
        Dim DATA_WYSTAWIENIA As Date 'Data - Data Wystawienia  – Standardowo DATA WPŁYWU dla dokumentów zakupu oraz DATA SPRZEDAŻY dla dokumentów sprzedaży (=> DEFAULT)
        Dim DATA_SPRZEDAZY As Date 'Data - Data Sprzedaży - Rozszerzone przez pozycję 8.5 - Standardowo DATA SPRZEDAŻY dla dokumentów sprzedaży (=> DEFAULT)      
        Dim DATA_WPLYWU As Date 'Data - Data Wpływu - Do ujęcia w pozycji 40.4 - W przypadku braku danych pozwala na tworzenie PLIK IV dla Urzędu Skarbowego - Standardowo DATA WPŁYWU  dla dokumentów zakupu (=> DEFAULT)
        Dim TERMIN As Date 'Data - Data Terminy Płatności – Standardowo wyznaczone przez każde Forma Płatności
        Dim NUMER As String
        Dim KOREKTA As String 'enum ("TRUE", "FALSE") - Gdy TRUE – jest dokumentem korygującym, gdy FALSE – jest normalnym dokumentem
        Dim KOREKTA_NUMER As String
        Dim METODA_KASOWA As String 'enum ("TRUE", "FALSE")
        Dim FISKALNA As String 'enum ("TRUE", "FALSE") - Gdy TRUE – dokument dotyczy sprzedaży detalicznej, gdy FALSE nie dotyczy - Standardowo TRUE
        Dim DETALICZNA As String 'enum ("TRUE", "FALSE")  - Standardowo FALSE
        Dim WEWNETRZNA As String 'enum ("TRUE", "FALSE")  - Standardowo FALSE
        Dim EKSPORT As String 'enum ("TRUE", "FALSE")
        Dim FINALNY As String 'enum ("TRUE", "FALSE")  
        Dim PODATNIK_CZYNNY As String 'enum ("TRUE", "FALSE") - Gdy TAK – przy podmiocie jest czynny, gdy NIE nie jest
        Dim IDENTYFIKATOR_KSIEGOWY As String ' – Opcjonalnie Identyfikator Księgowy - Należy go generować jako XSD_DECIMAL
        Dim TYP_PODMIOTU As String 'enum ("FIRMA", "ZAGRANICZNY", "PRYWATNA") - Gdy FIRMA – pochodzi z Polski NIP, gdy ZAGRANICZNY musi mieć podany Numer VAT (pochodzi z UE) lub Numer Identyfikacyjny (poza UE), gdy PRYWATNA jest podana PESEL.
        Dim PODMIOT As String
        Dim PODMIOT_ID As String 'opcjonalne ID, służy do połączenia z nagłówkiem używanego przez właściwy program
        Dim PODMIOT_NIP As String 'Nip
        Dim NAZWA1 As String
        Dim NAZWA2 As String 'opcjonalne
        Dim NAZWA3 As String 'opcjonalne
        Dim NIP_KRAJ As String 'kod kraju NIP ze standardzie ISO 3166
        Dim NIP As String 'Nip
        Dim KRAJ As String 'ISO_KRAJ
        Dim WOJEWODZTWO As String
        Dim POWIAT As String
        Dim GMINA As String
        Dim ULICA As String
        Dim NR_DOMU As String 'opcjonalny - numer domu powinno być osobnym atrybutem
        Dim NR_LOKALU As String 'opcjonalny  - numer lokalu powinno być osobnym atrybutem
        Dim MIASTO As String
        Dim KOD_POCZTOWY As String
        Dim POCZTA As String
        Dim DODATKOWE As String 'ciag tekstowy – Adres Dodatkowo - Pole tylko informacyjne - opcjonalnie
        Dim TYP_PLATNIKA As String 'enum ("FIRMA", "ZAGRANICZNY", "PRYWATNA")
        Dim PLATNIK As String
        Dim PLATNIK_ID As String
        Dim PLATNIK_NIP As String
        Dim PESEL As String
        Dim ROLNIK As String 'enum ("TAK", "NIE")
        Dim KATEGORIA As String 'enum (nazwy)
        Dim KATEGORIA_ID As String 'opcjonalne ID kategorii
        Dim OPIS As String
        Dim WALUTA As String 'Waluta - Należy generować symbol waluty zgodnie ze standardem ISO-4217 3-Literowy, oraz powinna być zgodna z walutami zdefiniowanymi w bazie danych programu.
        Dim FORMA_PLATNOSCI As String 'nazwa formy płatności
        Dim FORMA_PLATNOSCI_ID As String 'opcjonalne ID formy płatności
        Dim DEKLARACJA_VAT7 As String 'enum ("TRUE", "FALSE") - Gdy TRUE – dokument jest rozliczany przez deklaracje VAT-7, gdy FALSE – jest odłączony
        Dim DEKLARACJA_VATUE As String 'enum ("TRUE", "FALSE") - Gdy TRUE – dokument jest rozliczany przez deklaracje VAT-UE, gdy FALSE – jest odłączony
        Dim DEKLARACJA_VAT27 As String 'enum ("TRUE", "FALSE") - Gdy TRUE – dokument jest rozliczany przez deklaracje VAT27, gdy FALSE – jest odłączony
        Dim KURS_WALUTY As String 'Waga: Ogólny Kurs Waluty – Obliczany na podstawie Notowania Waluty i Kursy Walut
        Dim NOTOWANIE_WALUTY_ILE As String 'Waga: Ogólne Notowanie Waluty – Obliczany na podstawie Kursy Walut.
        Dim NOTOWANIE_WALUTY_ZA_ILE As String 'Waga: Ogólne Notowanie Waluty – Obliczany na podstawie Kursy Walut.
        Dim DATA_KURSU As String 'Data - Data Kursu – Standardowo Data Wystawienia dla Dokumentów Sprzedaży oraz Data Wpływu dla Dokumentów Zakupu
        Dim KURS_DO_KSIEGOWANIA As String
        Dim KURS_WALUTY_2 As String 'opcjonalny Kurs Waluty – Obliczany na podstawie Notowania Waluty i Kursy Walut (dla drugiego rodzaju waluty, np. EUR dla opłat autorskich)
        Dim NOTOWANIE_WALUTY_ILE_2 As String 'opcjonalny Notowanie Waluty - na podstawie Kursy Walut (dla drugiego rodzaju waluty, np.EUR dla opłat autorskich).
        Dim NOTOWANIE_WALUTY_ZA_ILE_2 As String 'opcjonalny Notowanie Waluty – na podstawie Kursy Walut (dla drugiego rodzaju waluty, np.EUR dla opłat autorskich).
        Dim DATA_KURSU_2 As String 'opcjonalna Data - Data Kursu - Standardowo Data Wystawienia dla Dokumentów Sprzedaży oraz Data Wpływu dla Dokumentów Zakupu (dla drugiego rodzaju waluty, np. EUR dla opłat autorskich)
        Dim PLATNOSC_VAT_W_PLN As String 'enum ("TAK", "NIE") - Od Versji 5.4.7250 - Gdy TAK – oznacza wystawienie płatności VAT w PLN, gdy NIE – oznacza wystawienie płatności VAT w walucie
        Dim AKCYZA_NA_WEGIEL As String 'Gdy TAK – oznacza że dokument rozliczamy odwrotnym obciążeniem, gdy NIE – oznacza że nie jest obciążony odwrotnością - Wprowadzono ze względu na rozporządzenie w sprawie  rozliczania VAT, na mocy ustawy o zmianie ustawy o podatku akcyzowym w brzmieniu obowiązującym w wersji 6.0.0 programu
        ''' <summary>
        ''' Stays Nothing until the first DodajPozycjeVAT call. The sum functions treat Nothing as
        ''' an empty list.
        ''' </summary>
        Dim PozycjeVAT() As _PozycjaVAT
        ''' <summary>
        ''' Stays Nothing until the first DodajPlatnosciVAT call.
        ''' </summary>
        Dim PlatnosciVAT() As _PlatnoscVAT
        Dim ATRYBUTY As Object 'Dodatkowe Atrybuty - Przeszły rozwojowe - lista w postaci atrybut=wartosc => Możliwa do rozwoju
        ''' <summary>
        ''' Not computed automatically. Set it, for example from OddajSumeNetto_SYS, before using it
        ''' in the duplicate check.
        ''' </summary>
        Dim SumaNettoSYS As Double
        Dim SumaVATSYS As Double

        ''' <summary>
        ''' _RejestrVAT is a structure, so calling this on a copy (a For Each variable or a local
        ''' taken from an array) grows only that copy's array. ReDim Preserve allocates a new array,
        ''' so copies that shared the old array stop seeing each other's additions. SumaNettoSYS and
        ''' SumaVATSYS are not updated here.
        ''' </summary>
        Public Sub DodajPozycjeVAT(ByVal PozycjaVAT As _PozycjaVAT)
            If IsNothing(PozycjeVAT) Then

                ' For an empty list, ReDim (0) creates one slot, which the next line fills.
                ReDim Preserve PozycjeVAT(0)
            Else

                ' The upper bound is an index, so ReDim to Length adds exactly one slot. With 3
                ' lines (indices 0 to 2), ReDim Preserve (3) gives 4 elements and the new one goes
                ' to index 3. Each addition copies the whole array.
                ReDim Preserve PozycjeVAT(PozycjeVAT.Length)
            End If
            PozycjeVAT(PozycjeVAT.Length - 1) = PozycjaVAT
        End Sub
        Public Sub DodajPlatnosciVAT(ByVal PlatnoscVAT As _PlatnoscVAT)
            If IsNothing(PlatnosciVAT) Then

                ReDim Preserve PlatnosciVAT(0)
            Else

                ReDim Preserve PlatnosciVAT(PlatnosciVAT.Length)
            End If
            PlatnosciVAT(PlatnosciVAT.Length - 1) = PlatnoscVAT
        End Sub
        ''' <summary>
        ''' With no As clause this returns Object. It returns 0 when there are no VAT lines. After
        ''' oo() in the Catch, control falls off the end and the result is Nothing, not 0.
        ''' </summary>
        Public Function OddajSumeNetto_SYS()
            Try
                If Not IsNothing(PozycjeVAT) Then
                    Dim Suma As Double = 0
                    For Each el In PozycjeVAT
                        Suma += el.NETTO_SYS
                    Next
                    Return Suma
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function
        ''' <summary>
        ''' Same rules as OddajSumeNetto_SYS, summing VAT_SYS: 0 for no lines, Nothing after a
        ''' caught exception.
        ''' </summary>
        Public Function OddajSumeVAT_SYS()
            Try
                If Not IsNothing(PozycjeVAT) Then
                    Dim Suma As Double = 0
                    For Each el In PozycjeVAT
                        Suma += el.VAT_SYS
                    Next
                    Return Suma
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function
        ''' <summary>
        ''' Sums NETTO in the document currency, unlike the _SYS sums. It returns 0 for no lines and
        ''' Nothing after a caught exception.
        ''' </summary>
        Public Function OddajSumeNetto_Poz()
            Try
                If Not IsNothing(PozycjeVAT) Then
                    Dim Suma As Double = 0
                    For Each el In PozycjeVAT
                        Suma += el.NETTO
                    Next
                    Return Suma
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function
        ''' <summary>
        ''' Sums VAT in the document currency. It returns 0 for no lines and Nothing after a caught
        ''' exception.
        ''' </summary>
        Public Function OddajSumeVAT_Poz()
            Try
                If Not IsNothing(PozycjeVAT) Then
                    Dim Suma As Double = 0
                    For Each el In PozycjeVAT
                        Suma += el.VAT
                    Next
                    Return Suma
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function
    End Structure
    ''' <summary>
    ''' Register entries accumulate here. Whether duplicates are allowed depends on which add method
    ''' is used.
    ''' </summary>
    Structure _RejestryVAT
        Dim RejestryVAT() As _RejestrVAT
        Public Sub DodajRejestrVAT_BezDuplikatow_TRANSAKCJA_REJESTR_SumaNettoSYS(ByVal RejestrVAT As _RejestrVAT)
            Try
                If IsNothing(RejestryVAT) Then

                    ReDim Preserve RejestryVAT(0)
                    RejestryVAT(RejestryVAT.Length - 1) = RejestrVAT

                Else
                    Dim Istnieje As Boolean = False
                    For Each el In RejestryVAT
                        ' An entry counts as a duplicate only when NUMER, REJESTR and SumaNettoSYS
                        ' all match. The sums are compared as exact Doubles, so 100.1 and
                        ' 100.10000000001 count as different entries. SumaNettoSYS is a stored
                        ' field that nothing here fills in, so the caller must set it before
                        ' adding. Entries with the same number and register whose sums were never
                        ' set both hold 0 and are treated as duplicates. VB string "=" treats
                        ' Nothing and "" as equal.
                        If el.NUMER = RejestrVAT.NUMER And el.REJESTR = RejestrVAT.REJESTR And el.SumaNettoSYS = RejestrVAT.SumaNettoSYS Then
                            Istnieje = True
                            Exit For
                        End If
                    Next
                    ' If a duplicate is found, the incoming entry is dropped and the stored one is
                    ' left as it was.
                    If Istnieje = False Then
                        ReDim Preserve RejestryVAT(RejestryVAT.Length)
                        RejestryVAT(RejestryVAT.Length - 1) = RejestrVAT

                    End If
                End If
            Catch ex As Exception
                oo()
            End Try



        End Sub
        ''' <summary>
        ''' Appends with no duplicate check. Use
        ''' DodajRejestrVAT_BezDuplikatow_TRANSAKCJA_REJESTR_SumaNettoSYS when repeated input must
        ''' be collapsed.
        ''' </summary>
        Public Sub DodajRejestrVAT(ByVal RejestrVAT As _RejestrVAT)
            Try
                If IsNothing(RejestryVAT) Then

                    ReDim Preserve RejestryVAT(0)

                Else
                    ReDim Preserve RejestryVAT(RejestryVAT.Length)

                End If
                RejestryVAT(RejestryVAT.Length - 1) = RejestrVAT
            Catch ex As Exception

                oo()
            End Try



        End Sub
    End Structure
    Structure _Dokument
        Dim Naglowek As _Naglowek
        Dim Pozycje() As _Pozycja
        ''' <summary>
        ''' _Dokument is a structure, so this must be called on JK_Dokument itself or on a copy that
        ''' is then written back.
        ''' </summary>
        Public Sub DodajPozycje(ByVal Pozycja As _Pozycja)
            If IsNothing(Pozycje) Then
                ReDim Preserve Pozycje(0)
            Else
                ReDim Preserve Pozycje(Pozycje.Length)
            End If
            Pozycje(Pozycje.Length - 1) = Pozycja
        End Sub
    End Structure
    Structure _Naglowek

        Dim KntID As Integer
        Dim Nip As String 'Nip
        Dim Akronim As String
        Dim Nazwa As String
        Dim Adres As String
        Dim KodPocztowy As String 'opcjonalny, MUSI być użyte przy zakupie zagranicznym
        Dim Miasto As String
        Dim DataSprzedazy As Date
        Dim DataWystawienia As Date
        Dim Termin As Date
        Dim NumerObcy As String
        Dim Waluta As String 'OpcjonalnySymbol waluty
        Dim FormaPlat As String 'Nazwa Formy Platności
    End Structure
    Structure _Kontrahenci
        Dim Kontrahenci() As _KONTRAHENT
        ''' <summary>
        ''' Appends without any duplicate check. The NIP and AKRONIM variants check for duplicates
        ''' first.
        ''' </summary>
        Public Sub DodajKontrahenta(ByVal Kontrahent As _KONTRAHENT)
            If IsNothing(Kontrahenci) Then

                ReDim Preserve Kontrahenci(0)
            Else

                ReDim Preserve Kontrahenci(Kontrahenci.Length)
            End If
            Kontrahenci(Kontrahenci.Length - 1) = Kontrahent

        End Sub
        Public Sub DodajKontrahentaJakGoNieMa_NIP(ByVal Kontrahent As _KONTRAHENT, ByVal Nip As String)
            Try
                Dim Istnieje As Boolean = False
                If Not IsNothing(Kontrahenci) Then
                    For Each el In Kontrahenci
                        If Not IsNothing(el.ADRESY) Then

                            ' Only the first address is checked against the given Nip, and the Nip
                            ' comes from the parameter, not from Kontrahent. A contractor with no
                            ' addresses never matches, so adding it again creates a second copy.
                            ' OddajKontrahenta_NIP searches every address, so it can find a
                            ' contractor by a NIP that this check would not have caught.
                            If el.ADRESY(0).NIP = Nip Then
                                Istnieje = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If Istnieje = False Then
                    If IsNothing(Kontrahenci) Then

                        ReDim Preserve Kontrahenci(0)
                    Else

                        ReDim Preserve Kontrahenci(Kontrahenci.Length)
                    End If
                    Kontrahenci(Kontrahenci.Length - 1) = Kontrahent
                End If
            Catch ex As Exception
                oo()
            End Try
        End Sub
        Public Sub DodajKontrahentaJakGoNieMa_AKRONIM(ByVal Kontrahent As _KONTRAHENT, ByVal Akronim As String)
            Try
                Dim Istnieje As Boolean = False

                If Not IsNothing(Kontrahenci) Then
                    For Each el In Kontrahenci


                        ' Matching is by exact string equality on AKRONIM. If a match is found,
                        ' the incoming contractor is dropped and the one already in the list is
                        ' kept.
                        If el.AKRONIM = Akronim Then
                            Istnieje = True
                            Exit For
                        End If

                    Next
                End If

                If Istnieje = False Then
                    If IsNothing(Kontrahenci) Then

                        ReDim Preserve Kontrahenci(0)
                    Else

                        ReDim Preserve Kontrahenci(Kontrahenci.Length)
                    End If
                    Kontrahenci(Kontrahenci.Length - 1) = Kontrahent
                End If
            Catch ex As Exception
                oo()
            End Try
        End Sub
        ''' <summary>
        ''' The first contractor whose AKRONIM matches is returned. If there is no match, or an
        ''' exception is caught, the result is a default _KONTRAHENT (a structure, never null), so
        ''' IsNothing on the result is always False. Callers must test a field, for example AKRONIM
        ''' being Nothing.
        ''' </summary>
        Public Function OddajKontrahenta_AKRONIM(ByVal Akronim As String) As _KONTRAHENT
            Try
                If Not IsNothing(Kontrahenci) Then
                    For Each el In Kontrahenci


                        If el.AKRONIM = Akronim Then

                            Return el

                        End If

                    Next
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                oo()
            End Try


        End Function
        ''' <summary>
        ''' Every address of every contractor is searched, and the first contractor with a matching
        ''' address NIP wins. When nothing matches, the result is a default _KONTRAHENT, as in
        ''' OddajKontrahenta_AKRONIM.
        ''' </summary>
        Public Function OddajKontrahenta_NIP(ByVal NIP As String) As _KONTRAHENT
            Try
                If Not IsNothing(Kontrahenci) Then
                    For Each Kon In Kontrahenci
                        If Not IsNothing(Kon.ADRESY) Then
                            For Each el In Kon.ADRESY

                                If el.NIP = NIP Then

                                    Return Kon

                                End If
                            Next
                        End If
                    Next

                Else
                    Return Nothing
                End If
            Catch ex As Exception
                oo()
            End Try

        End Function
    End Structure
    Public Forma_Platnosci As String = ""
    Public Forma_Platnosci_Ustalona As String = ""


    ''' <summary>
    ''' These are single module-wide instances shared by all code in the module. Being structures,
    ''' they must be changed through these fields; a local copy does not write back.
    ''' </summary>
    Public JK_Dokument As _Dokument
    Public JK_Kontrahenci As _Kontrahenci
    Public JK_Rejestry As _RejestryVAT
    Public _Szukaj_Najpierw_NIP As Boolean = True
    Structure _KONTRAHENT

        ''''' 1 105, KONTRAHENT AKRONIM, TEXT(32), "Akronim"
        ''''''2 104, CZY EKSPORT, Boolean, Czy eksport
        ''''''3 103, CZY FINALNY, Boolean
        ''''''4 100  CZY PLATNIK VAT (FIRMA SIE NIE POJAWI JAK SIE ODZNACZY)
        ''''''5 117, FORMA PŁATNOŚCI DOMYSLNA
        ''''' 109 KRAJ ISO
        '''' 108 TYP NIP
        ''''78 Adresy
        Dim AKRONIM As String
        Dim EKSPORT As String 'enum ("TRUE", "FALSE")
        Dim FINALNY As String 'enum ("TRUE", "FALSE")  
        Dim PLATNIK_VAT As String 'enum ("TAK", "NIE")
        Dim FORMA_PLATNOSCI As String
        Dim KRAJ_ISO As String '109
        Dim ADRESY() As _ADRES
        Dim ALGORYTM As String

        ''' <summary>
        ''' Grows ADRESY by one. Entry 0 is the only address that DodajKontrahentaJakGoNieMa_NIP
        ''' compares, so add order matters.
        ''' </summary>
        Public Sub DodajAdres(ByVal Adres As _ADRES)
            If IsNothing(ADRESY) Then

                ReDim Preserve ADRESY(0)
            Else

                ReDim Preserve ADRESY(ADRESY.Length)
            End If
            ADRESY(ADRESY.Length - 1) = Adres

        End Sub
    End Structure
    Structure _ADRES
        Dim STATUS As String 'enum (“A”, “DR”, “KR”, “DZ”, “T”) Status Adresu Główny, Dodatkowy, Rejestrowy, Do Destruktu, Twój
        Dim NAZWA1 As String 'Nazwa Podmiotu 1  NA KONTRAHENCIE, AKRONIM, NAZWA1 NA ADRESIE
        Dim NAZWA2 As String 'Nazwa Podmiotu 2  opcjonalne
        Dim NAZWA3 As String 'Nazwa Podmiotu 3   opcjonalne
        Dim KRAJ As String 'ISO_KRAJ
        Dim WOJEWODZTWO As String 'enum (TEXT) Wojewodztwo
        Dim ULICA As String 'Ulica
        Dim NR_DOMU As String 'opcjonalny - numer domu powinno być osobnym atrybutem
        Dim NR_LOKALU As String 'opcjonalny  - numer lokalu powinno być osobnym atrybutem
        Dim MIASTO As String 'Miasto
        Dim KOD_POCZTOWY As String
        Dim NIP_KRAJ As String 'kod kraju NIP ze standardzie ISO 3166
        Dim NIP As String 'Nip
        Dim REGON As String 'REGON
        Dim PESEL As String 'Pesel
        Dim TELEFON1 As String 'Telefon 1
        Dim TELEFON2 As String 'Telefon 2
        Dim DODATKOWE As String 'Adres Dodatkowo - Pole tylko informacyjne - tekstowe
    End Structure
End Module
