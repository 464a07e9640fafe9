''' <summary>
''' Runs each test on one UI thread and answers the program's modal windows as a user does: a
''' timer on that thread finds a window that a waiting answer fits and clicks for it.
''' </summary>
Public Module Okna
    ''' <summary>
    ''' Tests queue their work here. The single thread started in the constructor runs each item in
    ''' turn, so every window of every test lives on that one thread.
    ''' </summary>
    Private ReadOnly Kolejka As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' Each answer returns True when it has handled the form it was given; that removes it from the
    ''' list.
    ''' </summary>
    Private ReadOnly Odpowiedzi As New List(Of Func(Of Form, Boolean))
    ''' <summary>
    ''' A Windows Forms timer ticks on its own thread, and also while a modal dialog runs its
    ''' message loop. That is what lets it answer dialogs.
    ''' </summary>
    Private WithEvents Zegar As Timer
    ''' <summary>Texts of the messages that were answered, in order.</summary>
    Public ReadOnly Komunikaty As New List(Of String)
    ''' <summary>
    ''' Time since the last answer was used. It feeds the 30-second limit in Zegar_Tick.
    ''' </summary>
    Private ReadOnly Czas As New Stopwatch

    Sub New()
        Dim Watek As New Threading.Thread(Sub()
                                              For Each Zadanie In Kolejka.GetConsumingEnumerable
                                                  Zadanie()
                                              Next
                                          End Sub)
        ' A background thread does not keep the test process alive.
        Watek.IsBackground = True
        ' Windows Forms and the common file dialogs need an STA thread.
        Watek.SetApartmentState(Threading.ApartmentState.STA)
        Watek.Start()
    End Sub

    Public Sub NaWatkuUI(Test As Action)
        Dim Blad As Exception = Nothing
        Using Koniec As New Threading.ManualResetEventSlim
            Kolejka.Add(Sub()
                            Try
                                ' Answers and messages left over from the previous test are
                                ' dropped.
                                Odpowiedzi.Clear()
                                Komunikaty.Clear()
                                If Zegar Is Nothing Then Zegar = New Timer With {.Interval = 100}
                                Czas.Restart()
                                Zegar.Start()
                                Test()
                                ' Every queued answer must have been used. An answer whose window
                                ' never appeared fails the test here.
                                Assert.Empty(Odpowiedzi)
                            Catch ex As Exception
                                Blad = ex
                            Finally
                                Zegar.Stop()
                                For Each f In Application.OpenForms.Cast(Of Form).ToList
                                    ' Every form the test left open is disposed, except progress
                                    ' indicators.
                                    If Not TypeOf f Is JK_Bibliotekax_4.JK_Progress Then f.Dispose()
                                Next
                                Koniec.Set()
                            End Try
                        End Sub)
            ' The caller blocks until the UI thread is done. A failure there is rethrown on the
            ' caller's thread, with the original as the inner exception.
            Koniec.Wait()
        End Using
        If Blad IsNot Nothing Then Throw New Exception(Blad.Message, Blad)
    End Sub

    Public Sub Odpowiedz(Odpowiedz As Func(Of Form, Boolean))
        Odpowiedzi.Add(Odpowiedz)
    End Sub

    ''' <summary>A file dialog: the path typed into it, then its accept button, or its cancel button
    ''' when Anuluj or there is no path.</summary>
    Public Sub Odpowiedz_Plik(Sciezka As String, Optional Anuluj As Boolean = False)
        Odpowiedz(Function(f)
                      ' A file dialog is recognised by an editable combo box, the file-name box,
                      ' together with an accept button. Any other window is left for other
                      ' answers.
                      Dim Nazwa = Wszystkie(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                      If Nazwa Is Nothing OrElse f.AcceptButton Is Nothing Then Return False
                      ' Without a path the name box keeps its text, and the cancel button is
                      ' clicked.
                      Nazwa.Text = If(Sciezka, Nazwa.Text)
                      Kliknij(CType(If(Anuluj OrElse Sciezka Is Nothing, f.CancelButton, f.AcceptButton), Button))
                      Return True
                  End Function)
    End Sub

    ''' <summary>A message window: its text is kept in Komunikaty, and OK clicked.</summary>
    Public Sub Odpowiedz_Komunikat()
        Odpowiedz(Function(f)
                      Dim Tekst = Wszystkie(f).FirstOrDefault(Function(c) c.Name = "Tekst")
                      If Tekst Is Nothing Then Return False
                      Komunikaty.Add(f.Text + ": " + Tekst.Text)
                      Kliknij(CType(f.AcceptButton, Button))
                      Return True
                  End Function)
    End Sub

    Public Sub Kliknij(Przycisk As Button)
        ' BeginInvoke posts the click instead of running it now, so the tick handler or answer
        ' returns before the dialog closes.
        Przycisk.BeginInvoke(New Action(AddressOf Przycisk.PerformClick))
    End Sub

    Public Function Wszystkie(c As Control) As IEnumerable(Of Control)
        ' Recursive and depth first: each child, followed by all of its descendants.
        Return c.Controls.Cast(Of Control).SelectMany(Function(d) {d}.Concat(Wszystkie(d)))
    End Function

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        ' Only visible modal windows are answered. ToList takes a copy, because an answer can
        ' close forms.
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Visible AndAlso o.Modal).ToList
            For Each Czeka In Odpowiedzi.ToList
                ' At most one answer is used per tick: Return leaves both loops as soon as one
                ' fits.
                If Czeka(f) Then
                    Odpowiedzi.Remove(Czeka)
                    Czas.Restart()
                    Return
                End If
            Next
            ' Reached only when no answer fit this window. After 30 seconds without any answer
            ' being used, the window is noted in Komunikaty and closed, so the test does not hang.
            If Czas.Elapsed.TotalSeconds > 30 Then
                Komunikaty.Add("Nie odpowiedziano: " + f.Text)
                f.Close()
            End If
        Next
    End Sub
End Module
