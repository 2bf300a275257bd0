' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): Form_Pusta, formatka bazowa
' programu z paskiem stanu na dole i oknem opcji z parametrami DGV_Par_Dodatkowe.
Public Class Form_Pusta
    Inherits Form
    Public JK_Status_Bar As Panel
    Public TS_Lewy As StatusStrip
    Public TSL_Status As ToolStripStatusLabel
    Public TSB_Opcje As ToolStripButton
    ' Lista {nazwa parametru, wartość domyślna}; wypełnia ją formatka pochodna.
    Public DGV_Par_Dodatkowe As New ArrayList
    Public _Form_Opcje As New Form_Opcje

    Sub New()
        JK_Status_Bar = New Panel With {.Dock = DockStyle.Bottom, .Height = 24, .Visible = False}
        TS_Lewy = New StatusStrip With {.Dock = DockStyle.Fill, .SizingGrip = False}
        TSL_Status = New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
        TSB_Opcje = New ToolStripButton("Opcje")
        AddHandler TSB_Opcje.Click, Sub() _Form_Opcje.Pokaz(DGV_Par_Dodatkowe)
        TS_Lewy.Items.AddRange(New ToolStripItem() {TSL_Status, TSB_Opcje})
        JK_Status_Bar.Controls.Add(TS_Lewy)
        Controls.Add(JK_Status_Bar)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Parametry jeszcze nie zapisane dostają wartość domyślną, zanim formatka je odczyta.
        For Each par As Object In DGV_Par_Dodatkowe
            If JK_Rejestry.Rejestr_Odczytaj(par(0)) Is Nothing Then JK_Rejestry.Rejestr_Zapisz(par(0), par(1))
        Next
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _Form_Opcje.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

' Okno opcji: każdy parametr z jego zapisaną wartością; zmieniona wartość od razu trafia do rejestru.
Public Class Form_Opcje
    Inherits Form
    Public DGV_Opcje As New DataGridView

    Sub New()
        Text = "Opcje"
        DGV_Opcje.Dock = DockStyle.Fill
        DGV_Opcje.AllowUserToAddRows = False
        DGV_Opcje.AllowUserToDeleteRows = False
        DGV_Opcje.Columns.Add("Parametr", "Parametr")
        DGV_Opcje.Columns.Add("Wartosc", "Wartość")
        DGV_Opcje.Columns(0).ReadOnly = True
        DGV_Opcje.Columns(0).Width = 300
        DGV_Opcje.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        AddHandler DGV_Opcje.CellValueChanged, AddressOf Zapisz_Wartosc
        Controls.Add(DGV_Opcje)
    End Sub

    Public Sub Pokaz(ByVal parametry As ArrayList)
        RemoveHandler DGV_Opcje.CellValueChanged, AddressOf Zapisz_Wartosc
        DGV_Opcje.Rows.Clear()
        For Each par As Object In parametry
            DGV_Opcje.Rows.Add(par(0), JK_Rejestry.Rejestr_Odczytaj(par(0)))
        Next
        AddHandler DGV_Opcje.CellValueChanged, AddressOf Zapisz_Wartosc
        WindowState = FormWindowState.Normal
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(640, 480)
        Location = New Point(40, 40)
        Show()
        Activate()
    End Sub

    Private Sub Zapisz_Wartosc(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex <> 1 Then Return
        Dim wiersz As DataGridViewRow = DGV_Opcje.Rows(e.RowIndex)
        JK_Rejestry.Rejestr_Zapisz(wiersz.Cells(0).Value, Module_JK_Funkcje.JK_Null(wiersz.Cells(1).Value, ""))
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Okno zostaje do ponownego otwarcia, zamyka się razem z formatką główną.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class
