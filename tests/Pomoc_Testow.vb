' Pomoc testów: pliki DBF, świeża baza zastępcza (JK_BAZA) i Form1 uruchomiona tak jak w programie.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit creates a new instance for each test, so the constructor and Dispose give every test its
''' own directory and database file; tests run one at a time because JK_BAZA, the connection held in
''' Module_JK_Tabele and the default Form1 are shared by the whole process.
''' </summary>
Public MustInherit Class Test_Formy
    Implements IDisposable
    Protected ReadOnly Katalog As String = IO.Path.Combine(IO.Path.GetTempPath(), "jk_test_" & Guid.NewGuid.ToString("N"))
    Private _forma As Form1

    Sub New()
        IO.Directory.CreateDirectory(Katalog)
        ' This must happen before Forma is first read, because the form opens the database when it
        ' is created; Ustal_Connection reads JK_BAZA and loads the schema into a file that has no
        ' KONTRAHENT table.
        Environment.SetEnvironmentVariable("JK_BAZA", IO.Path.Combine(Katalog, "baza.sqlite"))
        JK_Rejestry.Rejestr_Zapisz("Katalog z plikami DBF", Katalog)
    End Sub

    ' Domyślna instancja Form1, pokazana jak przy starcie programu.
    Protected ReadOnly Property Forma As Form1
        Get
            If _forma Is Nothing Then
                ' The default My.Forms instance is shown, and pending window messages are
                ' processed, before any test touches its controls.
                _forma = JK_DBF_WFMAG.My.MyProject.Forms.Form1
                _forma.Show()
                Application.DoEvents()
            End If
            Return _forma
        End Get
    End Property

    Protected Sub Migruj(ParamArray pola() As CheckBox)
        For Each p As CheckBox In pola
            p.Checked = True
        Next
        ' PerformClick raises the button's Click event synchronously on the test thread.
        Forma.Button_Migruj.PerformClick()
    End Sub

    ' Wiersze wszystkich otwartych okien Form_Status (ze znacznikiem #C/#P).
    Protected Function Opisy() As List(Of String)
        ' Pokaz_Blad opens a new Form_Status whenever the previous one is closed, so the lines can
        ' be spread over several windows; this collects them from all of them.
        Return Application.OpenForms.OfType(Of Form_Status).SelectMany(Function(f) f.ListBox_Opis.Items.Cast(Of String)).ToList
    End Function

    ' Baza formy (Form1 otwiera ją w konstruktorze), czytana przez Tabela_Select.
    Protected Function Baza(ByVal pola As String, ByVal tabela As String, Optional ByVal warunek As String = "", Optional ByVal sortowanie As String = "") As DataTable
        Assert.NotNull(Forma)
        Return Module_JK_Tabele.Tabela_Select(pola, tabela, warunek, sortowanie, False)
    End Function

    Protected Sub Wykonaj(ByVal sql As String)
        Assert.NotNull(Forma)
        ' On failure the call returns the error text, and the assertion then shows that text.
        Assert.Equal("", Module_JK_Tabele.Tabela_WykonajPolecenie_Message_Ex(sql, False))
    End Sub

    ' Plik DBF: pola "NAZWA:C:20", "KWOTA:N:12:2", "DATA:D:8", "ZNACZ:L:1"; Nothing = puste pole.
    Protected Sub Zapisz_DBF(ByVal plik As String, ByVal pola() As String, ByVal wiersze As IEnumerable(Of Object()), Optional ByVal jezyk As Byte = &HC8, Optional ByVal usuniete As Integer = -1)
        Dim kodowanie As Text.Encoding = Text.Encoding.GetEncoding(If(jezyk = &H64, 852, 1250))
        Dim opis = pola.Select(Function(p) p.Split(":"c)).ToList
        Dim lista = wiersze.ToList
        Using s As New IO.BinaryWriter(IO.File.Create(IO.Path.Combine(Katalog, plik)))
            s.Write(CByte(3)) : s.Write(New Byte() {124, 1, 1})
            s.Write(lista.Count)
            ' The header length is the 32-byte file header, plus 32 bytes per field, plus one
            ' terminator byte; the record length is one deletion-flag byte plus all field widths,
            ' e.g. for Pola_Listy 1 + 6+6+20+10+10+2+5 = 60.
            s.Write(CShort(32 + 32 * opis.Count + 1))
            s.Write(CShort(1 + opis.Sum(Function(p) CInt(p(2)))))
            ' Seventeen zero bytes bring the offset to 29, where the language byte goes, and two
            ' more bytes complete the 32-byte header.
            s.Write(New Byte(16) {}) : s.Write(jezyk) : s.Write(New Byte(1) {})
            For Each p In opis
                ' Each name goes into 11 zero-filled bytes; a name longer than 11 ASCII characters
                ' makes CopyTo throw.
                Dim nazwa(10) As Byte
                Text.Encoding.ASCII.GetBytes(p(0)).CopyTo(nazwa, 0)
                s.Write(nazwa) : s.Write(CByte(Asc(p(1)))) : s.Write(New Byte(3) {})
                s.Write(CByte(p(2))) : s.Write(CByte(If(p.Length > 3, p(3), 0))) : s.Write(New Byte(13) {})
            Next
            s.Write(CByte(&HD))
            For r As Integer = 0 To lista.Count - 1
                s.Write(CByte(Asc(If(r = usuniete, "*", " "))))
                For i As Integer = 0 To opis.Count - 1
                    Dim d As Integer = opis(i)(2), w As Object = lista(r)(i), t As String = ""
                    If w IsNot Nothing Then
                        Select Case opis(i)(1)
                            ' Numbers are written with the field's decimal count and
                            ' right-aligned, e.g. 10.5 in KWOTA:N:12:2 becomes "10.50" padded on
                            ' the left to 12 characters; a field given without decimals rounds to
                            ' a whole number.
                            Case "N" : t = CDbl(w).ToString("F" & If(opis(i).Length > 3, opis(i)(3), "0"), Globalization.CultureInfo.InvariantCulture).PadLeft(d)
                            Case "D" : t = CDate(w).ToString("yyyyMMdd")
                            Case "L" : t = If(w, "T", "F")
                            Case Else : t = w
                        End Select
                    End If
                    ' Each value is padded or cut to exactly the field width, so Nothing becomes
                    ' all blanks.
                    s.Write(kodowanie.GetBytes(t.PadRight(d).Substring(0, d)))
                Next
            Next
            s.Write(CByte(&H1A))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the status windows lets the next test's Opisy start empty, and clearing the
        ' default Form1 makes the next Forma read create a fresh form.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If TypeOf f Is Form_Status Then f.Dispose()
        Next
        If _forma IsNot Nothing Then JK_DBF_WFMAG.My.MyProject.Forms.Form1 = Nothing
        ' A failed delete, e.g. of a file that is still open, is ignored.
        Try
            IO.Directory.Delete(Katalog, True)
        Catch
        End Try
    End Sub
End Class
