' Stand-in for the maker's shared library JK_Bibliotekax_4: the program's extra parameters,
' where errors are reported, the text encoder and the debugging hook.
Public Module JK_Module1
    Public MyApp_Par_Dodatkowe As New Parametry_Dodatkowe
    Public _Bledy_Do_Komunikatu As Boolean = False
    Public _Bledy_Do_Logu As Boolean = False
    Public _Bledy_Do_Statusu As Boolean = False

    ''' <summary>
    ''' Reports an error where the _Bledy_Do_* flags send it.
    ''' </summary>
    Public Sub Zglos_Blad(Tytul As String, Opis As String)
        If _Bledy_Do_Logu Then
            Trace.TraceError(Tytul + ": " + Opis)
        End If
        If _Bledy_Do_Statusu AndAlso TypeOf Form.ActiveForm Is Form_Pusta Then
            CType(Form.ActiveForm, Form_Pusta).Form_Status_Dodaj_Opis(Tytul + ": " + Opis, False, "", False, False)
        End If
        If _Bledy_Do_Komunikatu Then
            JK_Komunikat(_Tlo_System, _Ikona_Błąd, Tytul, Opis, "", _Button_Ikona_OK, "", _Button_Ikona_Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona_Brak, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Encodes a text (Szyfruj True) as Base64 of the key and the text in UTF-8. There is no way
    ''' back.
    ''' </summary>
    Public Function JK_Kr(Tekst As String, Szyfruj As Boolean, Klucz As String) As String
        If Not Szyfruj Then
            Throw New NotSupportedException("JK_Kr only encodes.")
        End If
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Klucz + Tekst))
    End Function

    ''' <summary>
    ''' An empty hook, a place for a breakpoint.
    ''' </summary>
    Public Sub oo()
    End Sub
End Module

Public Class Parametr_Dodatkowy
    Public Globalny As Boolean
    Public Nazwa As String
    Public Domyslna As String
End Class

''' <summary>
''' The parameters a program registers; the options window offers them for editing and
''' Rejestr_Odczytaj reads an unset one as its default.
''' </summary>
Public Class Parametry_Dodatkowe
    Inherits List(Of Parametr_Dodatkowy)

    Public Sub AddNew(Globalny As Boolean, Nazwa As String, Domyslna As String)
        RemoveAll(Function(p) p.Nazwa = Nazwa)
        Add(New Parametr_Dodatkowy With {.Globalny = Globalny, .Nazwa = Nazwa, .Domyslna = Domyslna})
    End Sub
End Class
