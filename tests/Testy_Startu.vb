' Start programu, okno opcji i zmiana tła przycisku pod myszą.
Public Class Testy_Startu
    Inherits Test_Formy

    <Fact>
    Public Sub Start_pokazuje_wersje_demo_i_katalog_DBF()
        Assert.True(Forma.Visible)
        Assert.EndsWith("wersja demo", Forma.Text)
        ' The folder label shows the DBF folder the test set up.
        Assert.Equal(Katalog, Forma.Label_FolderDBF.Text)
        Assert.True(Forma.JK_Status_Bar.Visible)
        ' parametry jeszcze nie zapisane dostają wartość domyślną przy starcie
        Assert.Equal("_INDEKSY.DBF", JK_Rejestry.Rejestr_Odczytaj("Plik _INDEKSY.DBF"))
    End Sub

    <Fact>
    Public Sub Okno_opcji_zapisuje_zmieniony_parametr()
        Forma.TSB_Opcje.PerformClick()
        Dim siatka As DataGridView = Forma._Form_Opcje.DGV_Opcje
        Assert.True(Forma._Form_Opcje.Visible)
        ' Single fails if the parameter row is missing or appears twice.
        Dim wiersz As DataGridViewRow = siatka.Rows.Cast(Of DataGridViewRow).Single(Function(w) w.Cells(0).Value = "Katalog z plikami DBF")
        Assert.Equal(Katalog, wiersz.Cells(1).Value)
        ' Editing the cell alone persists the value, with no save button pressed.
        wiersz.Cells(1).Value = "/inny/katalog"
        Assert.Equal("/inny/katalog", JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF"))
    End Sub

    <Fact>
    Public Sub Tlo_przycisku_zmienia_sie_pod_mysza()
        Dim przycisk As Button = Forma.Button_Migruj
        ' The handlers are called directly, and pixel (1, 1) shows the fill colour painted into
        ' the background image: orange on enter, light blue on leave.
        Forma.JK_MouseEnter(przycisk, EventArgs.Empty)
        Assert.Equal(Color.FromArgb(255, 140, 0).ToArgb, CType(przycisk.BackgroundImage, Bitmap).GetPixel(1, 1).ToArgb)
        Forma.JK_MouseLeave(przycisk, EventArgs.Empty)
        Assert.Equal(Color.FromArgb(173, 216, 230).ToArgb, CType(przycisk.BackgroundImage, Bitmap).GetPixel(1, 1).ToArgb)
        ' A True Tag makes leaving paint red instead of light blue.
        przycisk.Tag = True
        Forma.JK_MouseLeave(przycisk, EventArgs.Empty)
        Assert.Equal(Color.FromArgb(220, 20, 20).ToArgb, CType(przycisk.BackgroundImage, Bitmap).GetPixel(1, 1).ToArgb)
    End Sub
End Class
