' Holds the program's shared in-memory data: a document with a header and line items, a set of
' contractors with their addresses, and a set of VAT registers, each with VAT lines and payments.
' Every collection is a plain array that starts as Nothing and grows by exactly one slot per add
' through ReDim Preserve. Some adds first scan for an existing entry with the same NIP, acronym or
' register key and then skip the new one. Lookups are linear scans. The module-level instances
' below are the single copies that the rest of the program reads and fills.
Imports JK_Bibliotekax_4.Module_JK_Funkcje


Public Module Module1


    ''' <summary>
    ''' Created once, on first use of the module, and shared by every caller through Module1.
    ''' </summary>
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress


    ''' <summary>
    ''' Members declared with Dim inside a Structure are Public, so Naglowek and Pozycje are open to
    ''' callers just like the Public fields of _Naglowek.
    ''' </summary>
    Public Structure _Dokument
        Dim Naglowek As _Naglowek
        Dim Pozycje() As _Pozycja

        ''' <summary>
        ''' Appends one item. Each call reallocates the array, so adding n items copies the array n
        ''' times.
        ''' </summary>
        Public Sub DodajPozycje(ByVal Pozycja As _Pozycja)
            If IsNothing(Pozycje) = True Then
                ' A never-assigned array is Nothing, so the first add creates one slot, at upper
                ' bound 0.
                ReDim Preserve Pozycje(0)
            Else
                ' ReDim takes an upper bound, so passing the current Length adds exactly one slot.
                ' With 3 items, ReDim Preserve Pozycje(3) gives 4 slots, and the new item goes to
                ' index 3.
                ReDim Preserve Pozycje(Pozycje.Length)
            End If
            Pozycje(Pozycje.Length - 1) = Pozycja
        End Sub

    End Structure

    ''' <summary>
    ''' Wraps the contractor array. Adds and lookups must be called on the stored instance
    ''' (JK_Kontrahenci), because a copied structure gets its own changes.
    ''' </summary>
    Public Structure _Kontrahenci
        Dim Kontrahenci() As _KONTRAHENT
        ''' <summary>
        ''' Appends without checking for duplicates.
        ''' </summary>
        Public Sub DodajKontrahenta(ByVal Kontrahent As _KONTRAHENT)
            If IsNothing(Kontrahenci) = True Then
                ReDim Preserve Kontrahenci(0)
            Else
                ReDim Preserve Kontrahenci(Kontrahenci.Length)
            End If
            Kontrahenci(Kontrahenci.Length - 1) = Kontrahent
        End Sub

        ''' <summary>
        ''' Appends Kontrahent only if no existing contractor's first address has this NIP. Later
        ''' addresses are not compared here, although OddajKontrahenta_NIP searches all of them.
        ''' </summary>
        Public Sub DodajKontrahentaJakGoNieMa_NIP(ByVal Kontrahent As _KONTRAHENT, ByVal Nip As String)
            Try
                Dim ex = False
                If IsNothing(Kontrahenci) = False Then
                    For Each K As _KONTRAHENT In Kontrahenci
                        If IsNothing(K.ADRESY) = False Then
                            ' If ADRESY is an empty array rather than Nothing, indexing 0 throws.
                            ' The Catch then runs and nothing is appended.
                            If K.ADRESY(0).NIP = Nip Then
                                ex = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If ex = False Then
                    If IsNothing(Kontrahenci) = True Then
                        ReDim Preserve Kontrahenci(0)
                    Else
                        ReDim Preserve Kontrahenci(Kontrahenci.Length)
                    End If
                    Kontrahenci(Kontrahenci.Length - 1) = Kontrahent
                End If
            Catch ex As Exception
                ' Any exception during the scan or the append ends the call here, so the new
                ' contractor is not added.
                oo()
            End Try
        End Sub

        ''' <summary>
        ''' Same add-if-absent pattern as above, with the key being an exact match on AKRONIM.
        ''' </summary>
        Public Sub DodajKontrahentaJakGoNieMa_AKRONIM(ByVal Kontrahent As _KONTRAHENT, ByVal Akronim As String)
            Try
                Dim ex = False
                If IsNothing(Kontrahenci) = False Then
                    For Each K As _KONTRAHENT In Kontrahenci
                        If K.AKRONIM = Akronim Then
                            ex = True
                            Exit For
                        End If
                    Next
                End If
                If ex = False Then
                    If IsNothing(Kontrahenci) = True Then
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
        ''' Returns the first contractor whose AKRONIM matches. For Each over a structure array
        ''' yields copies, so changes made to the returned value do not reach the array.
        ''' </summary>
        Public Function OddajKontrahenta_AKRONIM(ByVal Akronim As String) As _KONTRAHENT
            Try
                If IsNothing(Kontrahenci) = False Then
                    For Each K As _KONTRAHENT In Kontrahenci
                        If K.AKRONIM = Akronim Then
                            Return K
                        End If
                    Next
                Else
                    ' Returning Nothing from a function typed as a structure gives a default
                    ' _KONTRAHENT with every field unset. IsNothing on that result is False. The
                    ' same default comes back when the loop finds no match and the function ends
                    ' without a Return.
                    Return Nothing
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function

        ''' <summary>
        ''' Checks every address of every contractor and returns the first contractor with any
        ''' address matching NIP. A miss yields a default _KONTRAHENT, as in the acronym lookup.
        ''' </summary>
        Public Function OddajKontrahenta_NIP(ByVal NIP As String) As _KONTRAHENT
            Try
                If IsNothing(Kontrahenci) = False Then
                    For Each K As _KONTRAHENT In Kontrahenci
                        If IsNothing(K.ADRESY) = False Then
                            For Each A As _ADRES In K.ADRESY
                                If A.NIP = NIP Then
                                    Return K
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
    Public Structure _KONTRAHENT
        Dim AKRONIM As String
        Dim EKSPORT As String
        Dim FINALNY As String
        Dim PLATNIK_VAT As String
        Dim FORMA_PLATNOSCI As String
        Dim KRAJ_ISO As String
        Dim ADRESY() As _ADRES

        ''' <summary>
        ''' Appends one address using the same grow-by-one pattern. Call it on the contractor before
        ''' adding it to the collection, because calling it on a copy obtained from a lookup leaves
        ''' the stored contractor unchanged.
        ''' </summary>
        Public Sub DodajAdres(ByVal Adres As _ADRES)
            If IsNothing(ADRESY) = True Then
                ReDim Preserve ADRESY(0)
            Else
                ReDim Preserve ADRESY(ADRESY.Length)
            End If
            ADRESY(ADRESY.Length - 1) = Adres
        End Sub
        Dim ALGORYTM As String
    End Structure
    Public Structure _ADRES
        Dim STATUS As String
        Dim NAZWA1 As String
        Dim NAZWA2 As String
        Dim NAZWA3 As String
        Dim KRAJ As String
        Dim WOJEWODZTWO As String
        Dim ULICA As String
        Dim NR_DOMU As String
        Dim NR_LOKALU As String
        Dim MIASTO As String
        Dim KOD_POCZTOWY As String
        Dim NIP_KRAJ As String
        Dim NIP As String
        Dim REGON As String
        Dim PESEL As String
        Dim TELEFON1 As String
        Dim TELEFON2 As String
        Dim DODATKOWE As String
    End Structure

    ''' <summary>
    ''' Wraps the VAT register array with a plain add and a duplicate-skipping add.
    ''' </summary>
    Public Structure _RejestryVAT
        Dim RejestryVAT() As _RejestrVAT

        ''' <summary>
        ''' Skips the new register when an existing one has the same NUMER, REJESTR and
        ''' SumaNettoSYS. SumaNettoSYS is the stored field, not the value from OddajSumeNetto_SYS,
        ''' so callers must fill it before adding. Otherwise every entry compares with 0.
        ''' </summary>
        Public Sub DodajRejestrVAT_BezDuplikatow_TRANSAKCJA_REJESTR_SumaNettoSYS(ByVal RejestrVAT As _RejestrVAT)
            Try
                If IsNothing(RejestryVAT) = True Then
                    ReDim Preserve RejestryVAT(0)
                    RejestryVAT(RejestryVAT.Length - 1) = RejestrVAT
                ElseIf IsNothing(RejestryVAT) = False Then
                    Dim ex = False
                    For Each R As _RejestrVAT In RejestryVAT
                        ' And evaluates all three comparisons. The net total is compared as an
                        ' exact Double, so two entries with the same number and register but
                        ' totals of 100.0 and 100.01 are both kept.
                        If R.NUMER = RejestrVAT.NUMER And R.REJESTR = RejestrVAT.REJESTR And R.SumaNettoSYS = RejestrVAT.SumaNettoSYS Then
                            ex = True
                            Exit For
                        End If
                    Next
                    If ex = False Then
                        ReDim Preserve RejestryVAT(RejestryVAT.Length)
                        RejestryVAT(RejestryVAT.Length - 1) = RejestrVAT
                    End If
                End If
            Catch ex As Exception
                oo()
            End Try
        End Sub

        ''' <summary>
        ''' Appends unconditionally. Exceptions go to oo() and leave the array as it was before the
        ''' failing step.
        ''' </summary>
        Public Sub DodajRejestrVAT(ByVal RejestrVAT As _RejestrVAT)
            Try
                If IsNothing(RejestryVAT) = True Then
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
    ''' <summary>
    ''' One VAT register entry: header data, buyer and payer details, currency rates held as
    ''' strings, and arrays of VAT lines and payments filled through DodajPozycjeVAT and
    ''' DodajPlatnosciVAT.
    ''' </summary>
    Public Structure _RejestrVAT
        Dim Czy_Sprzedaz As Boolean
        Dim ID_ZRODLA As String
        Dim MODUL As String
        Dim TYP As String
        Dim REJESTR As String
        Dim DATA_WYSTAWIENIA As Date
        Dim DATA_SPRZEDAZY As Date
        Dim DATA_WPLYWU As Date
        Dim TERMIN As Date
        Dim NUMER As String
        Dim KOREKTA As String
        Dim KOREKTA_NUMER As String
        Dim METODA_KASOWA As String
        Dim FISKALNA As String
        Dim DETALICZNA As String
        Dim WEWNETRZNA As String
        Dim EKSPORT As String
        Dim FINALNY As String
        Dim PODATNIK_CZYNNY As String
        Dim IDENTYFIKATOR_KSIEGOWY As String
        Dim TYP_PODMIOTU As String
        Dim PODMIOT As String
        Dim PODMIOT_ID As String
        Dim PODMIOT_NIP As String
        Dim NAZWA1 As String
        Dim NAZWA2 As String
        Dim NAZWA3 As String
        Dim NIP_KRAJ As String
        Dim NIP As String
        Dim KRAJ As String
        Dim WOJEWODZTWO As String
        Dim POWIAT As String
        Dim GMINA As String
        Dim ULICA As String
        Dim NR_DOMU As String
        Dim NR_LOKALU As String
        Dim MIASTO As String
        Dim KOD_POCZTOWY As String
        Dim POCZTA As String
        Dim DODATKOWE As String

        Dim TYP_PLATNIKA As String
        Dim PLATNIK As String
        Dim PLATNIK_ID As String
        Dim PLATNIK_NIP As String

        Dim PESEL As String
        Dim ROLNIK As String
        Dim KATEGORIA As String
        Dim KATEGORIA_ID As String
        Dim OPIS As String

        Dim WALUTA As String
        Dim FORMA_PLATNOSCI As String
        Dim FORMA_PLATNOSCI_ID As String

        Dim DEKLARACJA_VAT7 As String
        Dim DEKLARACJA_VATUE As String
        Dim DEKLARACJA_VAT27 As String

        Dim KURS_WALUTY As String
        Dim NOTOWANIE_WALUTY_ILE As String
        Dim NOTOWANIE_WALUTY_ZA_ILE As String
        Dim DATA_KURSU As String
        Dim KURS_DO_KSIEGOWANIA As String

        Dim KURS_WALUTY_2 As String
        Dim NOTOWANIE_WALUTY_ILE_2 As String
        Dim NOTOWANIE_WALUTY_ZA_ILE_2 As String
        Dim DATA_KURSU_2 As String

        Dim PLATNOSC_VAT_W_PLN As String
        Dim AKCYZA_NA_WEGIEL As String
        Dim PozycjeVAT() As _PozycjaVAT
        Dim PlatnosciVAT() As _PlatnoscVAT

        ''' <summary>
        ''' Grow-by-one append for VAT lines. The sum functions below read this array.
        ''' </summary>
        Public Sub DodajPozycjeVAT(ByVal PozycjaVAT As _PozycjaVAT)
            If IsNothing(PozycjeVAT) = True Then
                ReDim Preserve PozycjeVAT(0)
            Else
                ReDim Preserve PozycjeVAT(PozycjeVAT.Length)
            End If
            PozycjeVAT(PozycjeVAT.Length - 1) = PozycjaVAT
        End Sub

        ''' <summary>
        ''' Grow-by-one append for payments. Nothing in this module sums or reads them.
        ''' </summary>
        Public Sub DodajPlatnosciVAT(ByVal PlatnoscVAT As _PlatnoscVAT)
            If IsNothing(PlatnosciVAT) = True Then
                ReDim Preserve PlatnosciVAT(0)
            Else
                ReDim Preserve PlatnosciVAT(PlatnosciVAT.Length)
            End If
            PlatnosciVAT(PlatnosciVAT.Length - 1) = PlatnoscVAT
        End Sub

        ''' <summary>
        ''' Declared without a type, so it holds Object.
        ''' </summary>
        Dim ATRYBUTY
        ''' <summary>
        ''' Stored totals that the caller sets. The sum functions do not write them, and
        ''' SumaNettoSYS is part of the duplicate key used by _RejestryVAT.
        ''' </summary>
        Dim SumaNettoSYS As Double
        Dim SumaVATSYS As Double

        ''' <summary>
        ''' Has no return type, so it returns Object. With VAT lines NETTO_SYS 100.0 and 23.5, the
        ''' result is the Double 123.5. When PozycjeVAT is Nothing, the result is the Integer 0. An
        ''' empty, non-Nothing array gives the Double 0.
        ''' </summary>
        Function OddajSumeNetto_SYS()
            Try
                If IsNothing(PozycjeVAT) = False Then
                    ' New Double starts at 0, which is the running total before the loop.
                    Dim Wynik As New Double
                    For Each P In PozycjeVAT
                        Wynik = Wynik + P.NETTO_SYS
                    Next
                    Return Wynik
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function

        ''' <summary>
        ''' Same as OddajSumeNetto_SYS, but it adds VAT_SYS.
        ''' </summary>
        Function OddajSumeVAT_SYS()
            Try
                If IsNothing(PozycjeVAT) = False Then
                    Dim Wynik As New Double
                    For Each P In PozycjeVAT
                        Wynik = Wynik + P.VAT_SYS
                    Next
                    Return Wynik
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function

        ''' <summary>
        ''' Adds the per-line NETTO field instead of NETTO_SYS. The result type follows the same
        ''' Object rules.
        ''' </summary>
        Function OddajSumeNetto_Poz()
            Try
                If IsNothing(PozycjeVAT) = False Then
                    Dim Wynik As New Double
                    For Each P In PozycjeVAT
                        Wynik = Wynik + P.NETTO
                    Next
                    Return Wynik
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function

        ''' <summary>
        ''' Adds the per-line VAT field. A Nothing array gives the Integer 0.
        ''' </summary>
        Function OddajSumeVAT_Poz()
            Try
                If IsNothing(PozycjeVAT) = False Then
                    Dim Wynik As New Double
                    For Each P In PozycjeVAT
                        Wynik = Wynik + P.VAT
                    Next
                    Return Wynik
                Else
                    Return 0
                End If
            Catch ex As Exception
                oo()
            End Try
        End Function

    End Structure


    ''' <summary>
    ''' One payment of a VAT register entry. Amounts are Doubles, while the exchange rate stays a
    ''' string.
    ''' </summary>
    Public Structure _PlatnoscVAT
        Dim ID_ZRODLA_PLAT As String
        Dim TERMIN_PLAT As Date
        Dim FORMA_PLATNOSCI_PLAT As String
        Dim FORMA_PLATNOSCI_ID_PLAT As String
        Dim KWOTA_PLAT As Double
        Dim WALUTA_PLAT As String
        Dim KURS_WALUTY_PLAT As String
        Dim NOTOWANIE_WALUTY_ILE_PLAT As Double
        Dim NOTOWANIE_WALUTY_ZA_ILE_PLAT As Double
        Dim KWOTA_PLN_PLAT As Double

        Dim KIERUNEK As String
        Dim PODLEGA_ROZLICZENIU As String

        Dim KONTO As String
        Dim NIE_NALICZAJ_ODSETEK As String
        Dim PRZELEW_SEPA As String
        Dim DATA_KURSU_PLAT As Date
        Dim WALUTA_DOK As String

        Dim PLATNOSC_TYP_PODMIOTU As String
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
    ''' <summary>
    ''' One VAT line with three pairs of net and VAT amounts. The register sums read NETTO, VAT,
    ''' NETTO_SYS and VAT_SYS; the *_SYS2 pair is not summed in this module.
    ''' </summary>
    Public Structure _PozycjaVAT
        Dim KATEGORIA_POS As String
        Dim KATEGORIA_ID_POS As String
        Dim STAWKA_VAT As Double
        Dim STATUS_VAT As String
        Dim NETTO As Double
        Dim VAT As Double
        Dim NETTO_SYS As Double
        Dim VAT_SYS As Double
        Dim NETTO_SYS2 As Double
        Dim VAT_SYS2 As Double

        Dim RODZAJ_SPRZEDAZY As String
        Dim UWZ_W_PROPORCJI As String
        Dim CZY_VAT_ODWROCONY As String
    End Structure
    ''' <summary>
    ''' Document header with Public fields. It holds no arrays, so a copy carries all of its data.
    ''' </summary>
    Public Structure _Naglowek
        Public KntID As Integer
        Public Nip As String
        Public Akronim As String
        Public Nazwa As String

        Public Adres As String
        Public KodPocztowy As String
        Public Miasto As String

        Public DataSprzedazy As Date
        Public DataWystawienia As Date
        Public Termin As Date

        Public NumerObcy As String
        Public Waluta As String
        Public FormaPlat As String
    End Structure
    ''' <summary>
    ''' One document line item, appended through _Dokument.DodajPozycje.
    ''' </summary>
    Public Structure _Pozycja

        Public KodTowaru As String

        Public Nazwa As String
        Public Ilosc As Double
        Public Cena As Double
        Public StawkaVAT As Double
        Public Opis As String
        Public EAN As String
    End Structure

    Public Forma_Platnosci As String = ""
    Public Forma_Platnosci_Ustalona As String = ""

    ''' <summary>
    ''' A module-level Dim is Private to Module1, unlike the Public fields around it.
    ''' </summary>
    Dim czy_blad As Boolean = False
    ''' <summary>
    ''' Module-level structure instances. Call their add methods directly on these fields, for
    ''' example JK_Rejestry.DodajRejestrVAT(r). Adding through a local copy leaves these fields
    ''' unchanged.
    ''' </summary>
    Public JK_Dokument As _Dokument
    Public JK_Kontrahenci As _Kontrahenci
    Public JK_Rejestry As _RejestryVAT

    Public _Szukaj_Najpierw_NIP As Boolean = True

End Module
