' Stand-in for the maker's shared library JK_Bibliotekax_4: the licence. No licence server can be
' had, so it always refuses: the program runs as DEMO, and nothing can change that.
Public Module Module_JK_Licencja
    Public ReadOnly Property _Czy_Wersja_Demo As Boolean = True
    Public ReadOnly Property _Licencja_Wersja As String = "DEMO"
    ''' <summary>
    ''' A version number that grants nothing.
    ''' </summary>
    Public ReadOnly Property _Licencja_WersjaNr As Integer = 0

    ''' <summary>
    ''' True when the database has no licence, as the caller reads it; every database has none.
    ''' </summary>
    Public Function Sprawdz_Licencje_Bazy(Baza As String, Cicho As Boolean) As Boolean
        Return True
    End Function
End Module
