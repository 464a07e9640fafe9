' Stand-in for the maker's shared library JK_Bibliotekax_4: the connection to the accounting
' program's configuration database. A MariaDB server stands in for its SQL Server; the setting
' JK_POLACZENIE_SQL (environment) points at it, by default on this machine.
Imports MySqlConnector

Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean = True
    Public _Sprawdzac_Wersje As Boolean = True
    Public _Czy_Jest_SQL As Boolean = True
    Public _Polaczenie As String = If(Environment.GetEnvironmentVariable("JK_POLACZENIE_SQL"),
                                      "Server=127.0.0.1;Port=3306;User ID=jk;Database=CDN")

    ''' <summary>
    ''' Checks the connection where the program needs SQL. On success the form's Tag is True; when
    ''' the server cannot be reached, the error is reported and the Tag is False.
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Pytaj As Boolean, Moduly As String, Cicho As Boolean)
        Forma.Tag = True
        If Not _Czy_Jest_SQL Then
            Return
        End If
        Try
            Using Polaczenie As New MySqlConnection(_Polaczenie)
                Polaczenie.Open()
            End Using
        Catch ex As Exception
            Zglos_Blad("Brak połączenia z serwerem SQL", ex.Message)
            Forma.Tag = False
        End Try
    End Sub

    ''' <summary>
    ''' SELECT Kolumny FROM Tabela [WHERE Warunek] [ORDER BY Sortowanie], at most Ile rows (0: all).
    ''' An error is reported as the _Bledy_Do_* flags say when Pokaz_Blad, and gives an empty table.
    ''' </summary>
    Public Function Tabela_Select(Kolumny As String, Tabela As String, Warunek As String, Sortowanie As String, Pokaz_Blad As Boolean, Ile As Integer) As DataTable
        Dim Zapytanie As String = "SELECT " + Kolumny + " FROM " + Tabela
        If Warunek <> "" Then Zapytanie += " WHERE " + Warunek
        If Sortowanie <> "" Then Zapytanie += " ORDER BY " + Sortowanie
        If Ile > 0 Then Zapytanie += " LIMIT " + CStr(Ile)
        Dim Wynik As New DataTable
        Try
            Using Polaczenie As New MySqlConnection(_Polaczenie), Adapter As New MySqlDataAdapter(Zapytanie, Polaczenie)
                Adapter.Fill(Wynik)
            End Using
        Catch ex As Exception
            If Pokaz_Blad Then Zglos_Blad("Błąd zapytania SQL", ex.Message)
        End Try
        Return Wynik
    End Function
End Module
