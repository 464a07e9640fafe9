<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    Public Shared Function Pole(Nazwa As String) As Object
        ' Reads a public shared field of Module1 by reflection, reaching the module through
        ' Form1's assembly; the target is Nothing because the field is shared.
        Return GetType(JK_RALMEBEX2OPT_Offline.Form1).Assembly.GetType("JK_RALMEBEX2OPT_Offline.Module1").GetField(Nazwa).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub Start_OpensMainWindowInDemoWithSettingsRead()
        NaWatkuUI(Sub()
                      Dim Okno As New JK_RALMEBEX2OPT_Offline.Form1
                      Okno.Show()
                      ' Pumps pending window messages so the form's startup work is finished
                      ' before the checks run.
                      Application.DoEvents()
                      Assert.StartsWith("Import z XML do Offline [DEMO ver.", Okno.Text)
                      ' The main window has read its settings at start, with the NIP-first search
                      ' on and cash as the payment form.
                      Assert.True(CBool(Pole("_Szukaj_Najpierw_NIP")))
                      Assert.Equal("gotówka", Pole("Forma_Platnosci"))
                      Assert.Equal(2, Wszystkie(Okno).OfType(Of DataGridView).Count)
                      Assert.True(Okno.Button_Wczytaj.Enabled)
                      Assert.False(Okno.Button_Zapisz.Enabled)
                  End Sub)
    End Sub
End Class
