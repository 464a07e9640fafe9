' Stand-in for the maker's shared library JK_Bibliotekax_4: the per-user settings store, kept in
' the current user's registry (under Mono, a folder in the user's home), one key a program.
Imports Microsoft.Win32

Public Module JK_Rejestry
    Private Function Klucz(Globalny As Boolean) As RegistryKey
        Dim Sciezka As String = "Software\JK_Bibliotekax_4"
        If Not Globalny Then
            Sciezka += "\" + Reflection.Assembly.GetEntryAssembly.GetName.Name
        End If
        Return Registry.CurrentUser.CreateSubKey(Sciezka)
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As String, Globalny As Boolean)
        Using K = Klucz(Globalny)
            K.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

    ''' <summary>
    ''' The stored value; a parameter never written reads as its AddNew default, anything else
    ''' unset as "".
    ''' </summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Globalny As Boolean) As String
        Dim Parametr = JK_Module1.MyApp_Par_Dodatkowe.Find(Function(p) p.Nazwa = Nazwa)
        Using K = Klucz(Globalny)
            Return K.GetValue(Nazwa, If(Parametr?.Domyslna, "")).ToString
        End Using
    End Function
End Module
