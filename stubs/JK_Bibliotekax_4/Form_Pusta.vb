' Stand-in for the maker's shared library JK_Bibliotekax_4: the base form of the program's forms,
' with its two status strips, its status window and the options control.
Public Class Form_Pusta
    Inherits Form

    Public WithEvents SS_Gorny As New StatusStrip
    Public WithEvents SS_Dolny As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel
    ''' <summary>
    ''' Opens the options window: the parameters registered with MyApp_Par_Dodatkowe.AddNew, and
    ''' the form's Konfiguracja_Call where the form has one.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Button

    Public Sub New()
        SS_Gorny.Dock = DockStyle.Top
        SS_Gorny.SizingGrip = False
        SS_Dolny.Items.Add(TSL_Status)
        _Form_Opcje.Text = "Opcje"
        _Form_Opcje.Size = New Size(60, 20)
        Controls.Add(_Form_Opcje)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        _Form_Opcje.Location = New Point(ClientSize.Width - _Form_Opcje.Width - 2, 1)
        _Form_Opcje.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _Form_Opcje.BringToFront()
        MyBase.OnLoad(e)
    End Sub

    Private Sub _Form_Opcje_Click(sender As Object, e As EventArgs) Handles _Form_Opcje.Click
        Using Okno As New Form_Opcje_Okno(Me)
            Okno.ShowDialog(Me)
        End Using
    End Sub

    Private Okno_Statusu As Form
    Private Opisy_Statusu As TextBox

    ''' <summary>
    ''' Adds a line to the form's status window, opened on the first line; Wyczysc starts it anew.
    ''' A leading "#C", the callers' mark of an error line, is not shown.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Opis As String, Wyczysc As Boolean, Plik As String, Pogrubienie As Boolean, Do_Logu As Boolean)
        If IsNothing(Okno_Statusu) OrElse Okno_Statusu.IsDisposed Then
            Opisy_Statusu = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
            Okno_Statusu = New Form With {.Text = "Status", .ClientSize = New Size(420, 160), .ShowInTaskbar = False}
            Okno_Statusu.Controls.Add(Opisy_Statusu)
            Okno_Statusu.Show(Me)
        End If
        If Wyczysc Then Opisy_Statusu.Clear()
        Opisy_Statusu.AppendText(If(Opis.StartsWith("#C"), Opis.Substring(2), Opis) + vbCrLf)
    End Sub
End Class

''' <summary>
''' The options window: one row a parameter with its current value, kept in the settings store
''' with "Zapisz".
''' </summary>
Public Class Form_Opcje_Okno
    Inherits Form

    Private ReadOnly Forma As Form
    Public ReadOnly DGV_Parametry As New DataGridView
    Public WithEvents Button_Zapisz As New Button
    Public WithEvents Button_Konfiguracja As New Button

    Public Sub New(Forma As Form)
        Me.Forma = Forma
        Text = "Opcje"
        ClientSize = New Size(480, 240)
        StartPosition = FormStartPosition.CenterParent
        DGV_Parametry.SetBounds(6, 6, 468, 190)
        DGV_Parametry.AllowUserToAddRows = False
        DGV_Parametry.RowHeadersVisible = False
        DGV_Parametry.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        DGV_Parametry.Columns.Add("Parametr", "Parametr")
        DGV_Parametry.Columns.Add("Wartosc", "Wartość")
        DGV_Parametry.Columns(0).ReadOnly = True
        For Each Parametr In JK_Module1.MyApp_Par_Dodatkowe
            DGV_Parametry.Rows.Add(Parametr.Nazwa, JK_Rejestry.Rejestr_Odczytaj(Parametr.Nazwa, Parametr.Globalny))
        Next
        Button_Zapisz.Text = "Zapisz"
        Button_Zapisz.SetBounds(374, 204, 100, 28)
        Button_Konfiguracja.Text = "Konfiguracja"
        Button_Konfiguracja.SetBounds(6, 204, 100, 28)
        Button_Konfiguracja.Visible = Forma.GetType.GetMethod("Konfiguracja_Call") IsNot Nothing
        Controls.AddRange({DGV_Parametry, Button_Zapisz, Button_Konfiguracja})
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        DGV_Parametry.EndEdit()
        ' The rows were added in the order of MyApp_Par_Dodatkowe.
        For i As Integer = 0 To JK_Module1.MyApp_Par_Dodatkowe.Count - 1
            Dim Parametr = JK_Module1.MyApp_Par_Dodatkowe(i)
            JK_Rejestry.Rejestr_Zapisz(Parametr.Nazwa, If(DGV_Parametry.Rows(i).Cells(1).Value, "").ToString, Parametr.Globalny)
        Next
        Close()
    End Sub

    Private Sub Button_Konfiguracja_Click(sender As Object, e As EventArgs) Handles Button_Konfiguracja.Click
        CallByName(Forma, "Konfiguracja_Call", CallType.Method)
    End Sub
End Class
