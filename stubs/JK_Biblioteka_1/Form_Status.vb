' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): Form_Status, okno komunikatów
' importu. "#C" na początku opisu oznacza błąd (czerwony), "#P" ostrzeżenie (pomarańczowy); znacznik
' nie jest wyświetlany.
Public Class Form_Status
    Inherits Form
    Public ListBox_Opis As New ListBox
    Public Button_Zamknij As New Button

    Sub New()
        Text = "Status"
        Size = New Size(700, 400)
        ListBox_Opis.Dock = DockStyle.Fill
        ListBox_Opis.DrawMode = DrawMode.OwnerDrawFixed
        ListBox_Opis.ItemHeight = ListBox_Opis.Font.Height + 2 ' z dolnym brzegiem znaku "_"
        ListBox_Opis.HorizontalScrollbar = True
        AddHandler ListBox_Opis.DrawItem, AddressOf Rysuj_Opis
        Button_Zamknij.Text = "Zamknij"
        Button_Zamknij.Dock = DockStyle.Bottom
        Button_Zamknij.Enabled = False
        AddHandler Button_Zamknij.Click, Sub() Close()
        Controls.Add(ListBox_Opis)
        Controls.Add(Button_Zamknij)
    End Sub

    Public Sub Dodaj_Opis(ByVal opis As String)
        ListBox_Opis.Items.Add(opis)
        ' pasek przewijania w poziomie sięga końca najdłuższego wiersza
        ListBox_Opis.HorizontalExtent = Math.Max(ListBox_Opis.HorizontalExtent, TextRenderer.MeasureText(Wiersz(opis), ListBox_Opis.Font, Size.Empty, Flagi).Width + 4)
        ListBox_Opis.TopIndex = ListBox_Opis.Items.Count - 1
        ListBox_Opis.Refresh()
    End Sub

    Private Sub Rysuj_Opis(sender As Object, e As DrawItemEventArgs)
        If e.Index < 0 Then Return
        Dim opis As String = ListBox_Opis.Items(e.Index).ToString
        Dim kolor As Color = e.ForeColor
        If opis.StartsWith("#C") Then kolor = Color.Red
        If opis.StartsWith("#P") Then kolor = Color.DarkOrange
        e.DrawBackground()
        TextRenderer.DrawText(e.Graphics, Wiersz(opis), e.Font, New Rectangle(e.Bounds.X, e.Bounds.Y, Math.Max(e.Bounds.Width, ListBox_Opis.HorizontalExtent), e.Bounds.Height), kolor, Flagi)
    End Sub

    ' Opis w jednym wierszu, bez znacznika: łamania wierszy jako spacje, bez zawijania.
    Private Const Flagi As TextFormatFlags = TextFormatFlags.Left Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix
    Private Function Wiersz(ByVal opis As String) As String
        If opis.StartsWith("#C") Or opis.StartsWith("#P") Then opis = opis.Substring(2)
        Return opis.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function
End Class
