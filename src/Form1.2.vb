' Loads an XML file chosen by the user, shows its contractors and VAT register documents in two
' grids, and then runs the import from the save button. The constructor registers extra parameters
' and sets up the connection, and closes the application if that setup leaves Tag False.
' Wczytaj_PLIK reads the file as UTF-8 text and passes it to a routine whose False result stops
' the load. It then fills the grids from JK_Kontrahenci and JK_Rejestry, and each row keeps its
' array index in an ID cell. The save button calls Zapisz_PLIK, which hands off to Zapisz_PLIK1
' and then disables the button.
Imports System.IO
Imports System.IO.File
Imports System.Text
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Baz_Danych
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.JK_Schematy
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_StringBuilder
Imports JK_Bibliotekax_4.JK_DateTime

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

#Region "KOMUNIKATY"




#End Region


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyApp_Par_Dodatkowe.AddNew("Identyfikator bazy docelowej", "ksieg", "", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Szukaj najpierw: <Nip/Akronim>", "NIP", "", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Ustalona forma płatności do podmiany", "gotówka", "", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Podstawiana forma płatności", "gotówka MR", "", Nothing, Nothing)

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = False
        _Sprawdzac_Wersje = False
        _Czy_Jest_SQL = False
        _Bledy_Do_Komunikatu = True
        _Bledy_Do_Logu = True
        _Bledy_Do_Statusu = True


        Ustal_Connection(Me, "KB;KP", True)

        ' End stops the whole application at once, so if Ustal_Connection leaves Tag False the
        ' form is never shown.
        If Tag = False Then End

    End Sub
#Region "Procedury"
    Private Sub Wczytaj_PLIK()

        ' The save button is reset and disabled at the start of every load, so no import can start
        ' while a new file is being read or after a failed read.
        Button_Zapisz.Text = "Rozpocznij import"
        Button_Zapisz.Enabled = False


        Dim UTF8 As Text.Encoding = Text.Encoding.UTF8
        OpenFileDialog1.Filter = "Plik XML|*.xml"
        ' FileName is preset to the filter text, and the dialog's result is not checked.
        OpenFileDialog1.FileName = "*.xml"
        OpenFileDialog1.ShowDialog()

        Refresh()

        ' If FileName is still "*.xml" after the dialog, no file was picked (for example after
        ' Cancel), so the load stops before the progress indicator appears.
        If OpenFileDialog1.FileName = "*.xml" Then Exit Sub

        JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

        Dim XML_TXT As String = ""
        Try
            ' Utwórz element klasy StreamReader.
            Dim objReader As New StreamReader(OpenFileDialog1.FileName, UTF8)


            ' Odczytaj plik XML.
            XML_TXT = objReader.ReadToEnd()


            ' Zamknij obiekt StreamReader.
            objReader.Close()


            ' On False only the progress indicator is hidden, and both grids keep the rows from
            ' the previous load.
            If Grupa_RALMEBEX_Handel_SA(XML_TXT) = False Then JK_Progres_Ukryj(JK_Progres) : Exit Sub


            ' The grid is hidden while rows are added, so it is not repainted once per row.
            DGV_Kontrahenci.Visible = False
            DGV_Kontrahenci.Rows.Clear()
            If IsNothing(JK_Kontrahenci.Kontrahenci) = False Then
                For j As Integer = 0 To JK_Kontrahenci.Kontrahenci.Length - 1
                    Dim _IDR As Integer = DGV_Kontrahenci.Rows.Add(1)

                    ' Each contractor needs at least one address, because ADRESY(0) is read;
                    ' otherwise the exception reaches the Catch below.
                    DGV_Kontrahenci.Rows.Item(_IDR).Cells("DGV_Kontrahenci_Kod").Value = JK_Kontrahenci.Kontrahenci(j).AKRONIM & Chr(13) & JK_Kontrahenci.Kontrahenci(j).ADRESY(0).NIP &
                                                         ""
                    DGV_Kontrahenci.Rows.Item(_IDR).Cells("DGV_Kontrahenci_Nazwa").Value = JK_Kontrahenci.Kontrahenci(j).ADRESY(0).NAZWA1
                    ' The ID cell holds index j into JK_Kontrahenci.Kontrahenci, which ties a grid
                    ' row back to its contractor.
                    DGV_Kontrahenci.Rows.Item(_IDR).Cells("DGV_Kontrahenci_ID").Value = j
                    ' j \ 10 equals j / 10 only when j is a multiple of ten: j=20 gives 2 and 2.0,
                    ' but j=25 gives 2 and 2.5, so messages are pumped every tenth row to keep the
                    ' window responsive.
                    If j \ 10 = j / 10 Then My.Application.DoEvents()
                Next
            End If

            DGV_Kontrahenci.Visible = True
            My.Application.DoEvents() : oo()


            DGV_Dokumenty.Visible = False
            DGV_Dokumenty.SuspendLayout()
            DGV_Dokumenty.Rows.Clear()
            If IsNothing(JK_Rejestry.RejestryVAT) = False Then
                For i As Integer = 0 To JK_Rejestry.RejestryVAT.Length - 1
                    Dim _IDR As Integer = DGV_Dokumenty.Rows.Add(1)

                    ' Chr(13) puts the NIP on a second line below the document number, and & ""
                    ' turns a Nothing NIP into an empty string.
                    DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_Numer").Value = JK_Rejestry.RejestryVAT(i).NUMER & Chr(13) & JK_Rejestry.RejestryVAT(i).NIP & ""

                    ' The document's contractor is looked up by the NIP text, and an empty NIP is
                    ' passed as "".
                    Dim kontr As _KONTRAHENT = JK_Kontrahenci.OddajKontrahenta_NIP(JK_Rejestry.RejestryVAT(i).NIP & "")
                    If IsNothing(kontr.ADRESY) = False Then
                        ' The register name and the contractor's first-address name are joined
                        ' directly, with no separator between them.
                        DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_Nazwa").Value = JK_Rejestry.RejestryVAT(i).NAZWA1 & JK_Kontrahenci.OddajKontrahenta_NIP(JK_Rejestry.RejestryVAT(i).NIP & "").ADRESY(0).NAZWA1
                    Else
                        ' When the looked-up contractor has no address array, only the register's
                        ' own name is shown.
                        DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_Nazwa").Value = JK_Rejestry.RejestryVAT(i).NAZWA1
                    End If
                    DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_KwotaNetto").Value = JK_Rejestry.RejestryVAT(i).SumaNettoSYS
                    DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_KwotaVAT").Value = JK_Rejestry.RejestryVAT(i).SumaVATSYS

                    ' Index i into JK_Rejestry.RejestryVAT is kept, just as the contractor grid
                    ' keeps j.
                    DGV_Dokumenty.Rows.Item(_IDR).Cells("DGV_Dokumenty_ID").Value = i

                    If i \ 10 = i / 10 Then My.Application.DoEvents()
                Next
            End If

            DGV_Dokumenty.ResumeLayout()
            DGV_Dokumenty.Visible = True
            My.Application.DoEvents() : oo()


        Catch ex As Exception
            ' Whichever grid was being filled when the error hit is made visible again and its
            ' layout resumed, so neither grid stays hidden or suspended.
            JK_Progres_Ukryj(JK_Progres)
            DGV_Kontrahenci.Visible = True
            DGV_Dokumenty.ResumeLayout()
            DGV_Dokumenty.Visible = True
            JK_Komunikat(_Tlo.OknoDialogowe,
                                     _Ikona.Error,
                                     "Błąd odczytu pliku XML",
                                      ex.Message,
                                      "",
                                      _Button_Ikona.OK,
                                      "",
                                      _Button_Ikona.Brak,
                                      True,
                                      -1,
                                      DialogResult.OK,
                                      -1,
                                      "",
                                      _Button_Ikona.Brak,
                                      Nothing)
            ' The button text is reset, but the button stays disabled from the start of the load.
            Button_Zapisz.Text = "Rozpocznij import"
        End Try

        JK_Progres_Ukryj(JK_Progres)
        ' No contractor row is left selected after loading.
        DGV_Kontrahenci.ClearSelection()

    End Sub
    Private Sub Button_Wczytaj_Click(sender As System.Object, e As System.EventArgs)
        Wczytaj_PLIK()

    End Sub
#End Region
    Private Sub Button_Zapisz_Click(sender As System.Object, e As System.EventArgs)
        ' The demo notice only informs the user, and the save goes ahead afterwards either way.
        If _Czy_Wersja_Demo = True Then JK_Komunikat(_Tlo.OknoDialogowe,
                                                 _Ikona.Information,
                                                 "",
                                                 "||Wersja DEMO zapisisuje tylko 2 dokumenty!",
                                                 "",
                                                 _Button_Ikona.OK,
                                                 "",
                                                 _Button_Ikona.Brak,
                                                 False,
                                                 -1,
                                                 DialogResult.OK,
                                                 -1,
                                                 "",
                                                 _Button_Ikona.Brak,
                                                 Nothing)


        Zapisz_PLIK()

    End Sub
    Private Sub Zapisz_PLIK()

        Zapisz_PLIK1()
        ' The button is disabled after the run and is only touched again by the next Wczytaj_PLIK,
        ' which also leaves it disabled.
        Button_Zapisz.Enabled = False

    End Sub


End Class
