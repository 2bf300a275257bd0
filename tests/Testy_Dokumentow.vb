' Import dokumentów magazynowych i handlowych, zamówień i rozliczeń przez procedury bazy zastępczej.
Public Class Testy_Dokumentow
    Inherits Test_Formy

    Private ReadOnly Dzien As Date = New Date(2024, 3, 15)
    ''' <summary>
    ''' This is the day number the tests expect in the database for Dzien; it is built from a date
    ''' two days earlier, so it equals Dzien.ToOADate + 36161, and due dates and rate dates are
    ''' checked as offsets from it.
    ''' </summary>
    Private ReadOnly Dzien_Bazy As Integer = New Date(2024, 3, 13).ToOADate + 36163

    Private Sub Artykuly()
        ' Article 1 is ZAW-1 with VAT '23' and article 2 is POMPA with VAT '8'; the imports find
        ' them by the INDEKS_KATALOGOWY values named in the DBF files and in pw.txt.
        Wykonaj("insert into ARTYKUL (ID_ARTYKULU, ID_MAGAZYNU, ID_JEDNOSTKI, VAT_ZAKUPU, INDEKS_KATALOGOWY, NAZWA) values (1, 1, 1, '23', 'ZAW-1', 'Zawór'), (2, 1, 1, '8', 'POMPA', 'Pompa')")
    End Sub

    Private Sub Kontrahent(ByVal id As Integer, ByVal pole10 As String)
        ' DBF contractor codes are matched against POLE10, e.g. "K1" finds id 3 below; the value
        ' is pasted into the SQL text, so it must not contain an apostrophe.
        Wykonaj("insert into KONTRAHENT (ID_KONTRAHENTA, NAZWA, POLE10) values (" & id & ", 'K" & id & "', '" & pole10 & "')")
    End Sub

    ''' <summary>
    ''' Header and position fields of the _PZ files, in Zapisz_DBF notation; positions belong to the
    ''' header with the same NR_SYSTEM.
    ''' </summary>
    Private ReadOnly Pola_PZ() As String = {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS_KON:C:10", "DATA:D:8", "PLATNIK:C:20", "ADRES1:C:20", "ADRES2:C:20", "UWAGI:C:20", "UWAGI1:C:20", "OPERATOR:C:5", "NR_FK:C:15"}
    Private ReadOnly Pola_Listy() As String = {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS:C:20", "CENA_PRZ:N:10:2", "ILOSC:N:10:3", "VAT:C:2", "NAZWA_J_M:C:5"}

    <Fact>
    Public Sub PW_BO_z_kazdym_artykulem()
        Artykuly()
        ' PW documents take the contractor whose POLE10 is '99999', which is expected here as id
        ' 7.
        Kontrahent(7, "99999")
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PW)
        Dim d As DataTable = Baza("*", "DOKUMENT_MAGAZYNOWY")
        Assert.Equal(1, d.Rows.Count)
        Assert.Equal({1L, "PW/1", 1L, 7L, "PW - BO"}, {d.Rows(0)("ID_TYPU"), d.Rows(0)("NUMER"), d.Rows(0)("ZATWIERDZONY"), d.Rows(0)("ID_KONTRAHENTA"), d.Rows(0)("UWAGI")})
        ' Each article goes in at quantity 100000 and net price 0.01, i.e. 1000 net apiece: 2000
        ' net in total, and 1000 × 1.23 + 1000 × 1.08 = 2310 gross.
        Assert.Equal({2000.0, 2310.0}, {d.Rows(0)("WARTOSC_NETTO"), d.Rows(0)("WARTOSC_BRUTTO")})
        Dim p As DataTable = Baza("*", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "", "ID_ARTYKULU")
        Assert.Equal(2, p.Rows.Count)
        Assert.Equal({1L, 100000.0, 0.01, "23", 0L}, {p.Rows(0)("ID_ARTYKULU"), p.Rows(0)("ILOSC"), p.Rows(0)("CENA_NETTO"), p.Rows(0)("KOD_VAT"), p.Rows(0)("FLAGA_STANU")})
        ' "Update ... from pozycja_dokumentu_magazynowego p where p.id_poz_dok_mag = @r_id_poz_dok" trafia w tę jedną pozycję
        Assert.All(p.Rows.Cast(Of DataRow), Sub(w) Assert.Equal(w("ID_POZ_DOK_MAG"), w("ID_POZ_ORYGINALNEJ")))
    End Sub

    <Fact>
    Public Sub PW_z_pliku_z_artykulami_znalezionymi()
        Artykuly()
        Kontrahent(7, "99999")
        ' Each line is INDEKS;ILOSC;CENA; BRAK has no article and is left out, so the document
        ' holds 5 × 12.5 + 2 × 100 = 262.5 net and the status reports 2.
        IO.File.WriteAllLines(IO.Path.Combine(Katalog, "pw.txt"), {"ZAW-1;5;12.5", "BRAK;1;1", "POMPA;2;100"})
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PW_plik)
        Dim d As DataTable = Baza("*", "DOKUMENT_MAGAZYNOWY")
        Assert.Equal(1, d.Rows.Count)
        Assert.Equal({"PW/1", 1L, "PW z pliku"}, {d.Rows(0)("NUMER"), d.Rows(0)("ZATWIERDZONY"), d.Rows(0)("UWAGI")})
        Assert.Equal(262.5, d.Rows(0)("WARTOSC_NETTO"))
        Dim p As DataTable = Baza("ID_ARTYKULU, ILOSC, CENA_NETTO, CENA_BRUTTO", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "", "ID_ARTYKULU")
        ' Gross prices follow each article's VAT rate: 12.5 × 1.23 = 15.375 and 100 × 1.08 = 108.
        Assert.Equal({1L, 5.0, 12.5, 15.375}, p.Rows(0).ItemArray)
        Assert.Equal({2L, 2.0, 100.0, 108.0}, p.Rows(1).ItemArray)
        Assert.Equal("Zakończono generowanie PW (2)", Forma.TSL_Status.Text)
    End Sub

    <Fact>
    Public Sub PZ_z_pozycjami_i_stawka_z_pliku_VAT()
        Artykuly()
        Kontrahent(3, "K1")
        Zapisz_DBF("_PZ.DBF", Pola_PZ, {New Object() {2, 2, "K1", Dzien, "", "", "", "", "", "MW", "FZ/2"}, New Object() {1, 1, "K1", Dzien, "", "", "", "", "", "GD", "FZ/1"}})
        Zapisz_DBF("_PZ_LIST.DBF", Pola_Listy, {New Object() {1, 1, "ZAW-1", 10.5, 2, "23", "szt."}, New Object() {1, 2, "POMPA", 100, 1, "", "szt."}, New Object() {2, 3, "ZAW-1", 10, 3, "23", "szt."}})
        ' Its single row supplies rate 8 for POMPA, whose position VAT is empty; the test with
        ' missing data shows that the article's own VAT_ZAKUPU is not used instead.
        Zapisz_DBF("_PZ_VAT.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "VAT:C:2"}, {New Object() {1, 1, "8"}})
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PZ)
        ' PZ/1 comes from NR_SYSTEM 1: 10.5 × 2 + 100 = 121 net, and 25.83 + 108 = 133.83 gross;
        ' PZ/2 holds 10 × 3 = 30 net and 36.9 gross.
        Dim d As DataTable = Baza("*", "DOKUMENT_MAGAZYNOWY", "", "ID_DOK_MAGAZYNOWEGO")
        Assert.Equal(2, d.Rows.Count)
        ' w kolejności NR_REK
        Assert.Equal({"PZ/1", 2L, 3L, CLng(Dzien_Bazy), 121.0, 133.83, "FZ/1" & vbCrLf, 3L}, {d.Rows(0)("NUMER"), d.Rows(0)("ID_TYPU"), d.Rows(0)("ID_KONTRAHENTA"), d.Rows(0)("DATA"), d.Rows(0)("WARTOSC_NETTO"), d.Rows(0)("WARTOSC_BRUTTO"), d.Rows(0)("UWAGI"), d.Rows(0)("ID_PRACOWNIKA")})
        Assert.Equal({"PZ/2", 30.0, 36.9, 16L}, {d.Rows(1)("NUMER"), d.Rows(1)("WARTOSC_NETTO"), d.Rows(1)("WARTOSC_BRUTTO"), d.Rows(1)("ID_PRACOWNIKA")})
        Dim p As DataTable = Baza("ID_ARTYKULU, ILOSC, CENA_NETTO, CENA_BRUTTO, KOD_VAT", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_DOK_MAGAZYNOWEGO = " & d.Rows(0)("ID_DOK_MAGAZYNOWEGO"), "ID_POZ_DOK_MAG")
        ' The gross price is rounded to cents: 10.5 × 1.23 = 12.915 gives 12.92.
        Assert.Equal({1L, 2.0, 10.5, 12.92, "23"}, p.Rows(0).ItemArray)
        Assert.Equal({2L, 1.0, 100.0, 108.0, "8"}, p.Rows(1).ItemArray)
        ' No status line carries a # tag, so the import reported neither errors (#C) nor warnings
        ' (#P).
        Assert.DoesNotContain(Opisy(), Function(o) o.StartsWith("#"))
    End Sub

    <Fact>
    Public Sub FVK_koryguje_fakture_o_wyrozniku_NR_FK()
        Artykuly()
        Kontrahent(3, "K1")
        ' This is the invoice being corrected: its WYROZNIK 'FK/1' is what the first KF header's
        ' NR_FK names, and position 5 holds 5 units at 10 net.
        Wykonaj("insert into DOKUMENT_HANDLOWY (ID_DOKUMENTU_HANDLOWEGO, ID_TYPU, NUMER, WYROZNIK, ID_KONTRAHENTA, ZATWIERDZONY) values (10, 1, 'FV/1', 'FK/1', 3, 1)")
        Wykonaj("insert into POZYCJA_DOKUMENTU_MAGAZYNOWEGO (ID_POZ_DOK_MAG, ID_DOK_HANDLOWEGO, ID_ARTYKULU, ILOSC, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL) values (5, 10, 1, 5, 10, 12.3, 10, 12.3)")
        ' KF header 1 points at FK/1 and header 2 at FK/9; the only KF position, NR_SYSTEM 1,
        ' changes ZAW-1 from quantity 5 at 10 to quantity 4 at 9.
        Zapisz_FVK({New Object() {1, 1, "K1", Dzien, 14, "", "", "FK/1", "", "KF/1", "", "", "", "", Nothing, "GD"}, New Object() {2, 2, "K1", Dzien, 14, "", "", "FK/9", "", "KF/2", "", "", "", "", Nothing, "GD"}},
                   {New Object() {1, "ZAW-1", 9, "23", 5, 4, 10, "szt."}})
        ' "Migruj pierwsze 50 %": tylko pierwszy z dwóch
        Forma.NumericUpDown1.Value = 50
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_FVK)
        Dim k As DataTable = Baza("*", "DOKUMENT_HANDLOWY", "ID_TYPU = 3")
        Assert.Equal(1, k.Rows.Count)
        ' An empty PLAT_BIEZ gives payment by transfer, and TERMIN 14 sets the due date 14 days
        ' after DATA.
        Assert.Equal({"FVk/1", 1L, 10L, 3L, "przelew", CLng(Dzien_Bazy), CLng(Dzien_Bazy + 14)}, {k.Rows(0)("NUMER"), k.Rows(0)("ZATWIERDZONY"), k.Rows(0)("ID_DOK_KORYGOWANEGO"), k.Rows(0)("ID_KONTRAHENTA"), k.Rows(0)("FORMA_PLATNOSCI"), k.Rows(0)("DATA"), k.Rows(0)("TERMIN_PLATNOSCI")})
        ' The correction holds only the difference: 4 × 9 − 5 × 10 = −14 net and −14 × 1.23 =
        ' −17.22 gross; with no currency the _WAL totals stay at 0.
        Assert.Equal({-14.0, -17.22, 0.0, 0.0}, {k.Rows(0)("WARTOSC_NETTO"), k.Rows(0)("WARTOSC_BRUTTO"), k.Rows(0)("WARTOSC_NETTO_WAL"), k.Rows(0)("WARTOSC_BRUTTO_WAL")})
        Dim p As DataTable = Baza("ILOSC, CENA_NETTO, CENA_BRUTTO, ID_POZ_KORYGOWANEJ", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_DOK_HANDLOWEGO = " & k.Rows(0)("ID_DOKUMENTU_HANDLOWEGO"))
        ' The position records the new state, 4 at 9 net (9 × 1.23 = 11.07 gross), and points back
        ' to position 5, which the next check shows unchanged.
        Assert.Equal({4.0, 9.0, 11.07, 5L}, p.Rows(0).ItemArray)
        Assert.Equal({5.0, 10.0}, Baza("ILOSC, CENA_NETTO", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_POZ_DOK_MAG = 5").Rows(0).ItemArray)
        Assert.DoesNotContain(Opisy(), Function(o) o.StartsWith("#"))
    End Sub

    Protected Sub Zapisz_FVK(ByVal naglowki As IEnumerable(Of Object()), ByVal pozycje As IEnumerable(Of Object()))
        ' _KF_LIST positions link to their headers by NR_SYSTEM alone and carry both the old and
        ' the new quantity and price; _KF_VAT is written empty.
        Zapisz_DBF("_KF.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS_KON:C:10", "DATA:D:8", "TERMIN:N:3", "PLAT_BIEZ:C:5", "SPOS_ZAP:C:5", "NR_FK:C:15", "NR_KOR:C:15", "NR_KF:C:15", "PLATNIK:C:20", "ADRES1:C:20", "ADRES2:C:20", "WALUTA:C:3", "KURS:N:8:4", "OPERATOR:C:5"}, naglowki)
        Zapisz_DBF("_KF_LIST.DBF", {"NR_SYSTEM:N:6", "INDEKS:C:20", "CENA_SPRZ:N:10:2", "VAT:C:2", "OLD_ILOSC:N:10:3", "ILOSC:N:10:3", "POPRZ_CENA:N:10:2", "NAZWA_J_M:C:5"}, pozycje)
        Zapisz_DBF("_KF_VAT.DBF", {"NR_SYSTEM:N:6", "VAT:C:2"}, New List(Of Object()))
    End Sub

    Private Sub Zapisz_Zamowienia(ByVal plik As String, ByVal numer As String, ByVal waluta As String)
        ' The caller names the document-number field (NR_OF or NR_ZK); with OPIS1 to OPIS10 added,
        ' the header has 20 fields.
        Dim pola As New List(Of String) From {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS_KON:C:10", "DATA:D:8", "DATA_ALERT:D:8", "WALUTA:C:3", numer & ":C:15", "OPERATOR:C:5", "UWAGI1:C:20", "UWAGI2:C:20"}
        pola.AddRange(Enumerable.Range(1, 10).Select(Function(i) "OPIS" & i & ":C:10"))
        Dim naglowek As New List(Of Object) From {1, 1, "K1", Dzien, Dzien.AddDays(7), waluta, "Z/77", "GD", "u1", "u2", "o1"}
        ' Eleven values plus nine empty strings fill the 20 fields, so OPIS1 holds "o1" and the
        ' other OPIS fields are empty.
        naglowek.AddRange(Enumerable.Repeat(Of Object)("", 9))
        Zapisz_DBF(plik & ".DBF", pola.ToArray, {naglowek.ToArray})
        ' Only the first position has NR_SYSTEM 1, matching the single header, so each order ends
        ' up with one position.
        Zapisz_DBF(plik & "_LIST.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS:C:20", "CENA_SPRZ:N:10:2", "ILOSC:N:10:3", "VAT:C:2", "NAZWA_J_M:C:5", "UWAGI:C:20"},
                   {New Object() {1, 1, "ZAW-1", 12.4, 2, "23", "szt.", "pilne"}, New Object() {2, 2, "POMPA", 1, 1, "8", "szt.", ""}})
    End Sub

    <Fact>
    Public Sub Oferty_w_walucie_po_kursie()
        Artykuly()
        Kontrahent(3, "K1")
        ' The rate is dated five days before the document; EUR is at 4.3.
        Wykonaj("insert into DATY_KURSOW (ID_DATY, DATA_NOT) values (1, " & Dzien_Bazy - 5 & ")")
        Wykonaj("insert into KURSY_WALUT (ID_DATY, SYM_WALUTY, KURS_SREDNI) values (1, 'EUR', 4.3)")
        Zapisz_Zamowienia("_OF", "NR_OF", "EUR")
        Migruj(Forma.CheckBox_OF)
        Dim z As DataTable = Baza("*", "ZAMOWIENIE")
        Assert.Equal(1, z.Rows.Count)
        ' An offer gets RODZAJ 10, takes DATA_REALIZACJI from DATA_ALERT (Dzien + 7), and gets
        ' UWAGI1 and UWAGI2 joined by CRLF.
        Assert.Equal({"ZO/1", 1L, 3L, 3L, "Z/77", "EUR", 4.3, CLng(Dzien_Bazy), CLng(Dzien_Bazy), CLng(Dzien_Bazy + 7), 10L, "u1" & vbCrLf & "u2"},
                     {z.Rows(0)("NUMER"), z.Rows(0)("ZATWIERDZONE"), z.Rows(0)("ID_KONTRAHENTA"), z.Rows(0)("ID_TYPU"), z.Rows(0)("NR_ZAMOWIENIA_KLIENTA"), z.Rows(0)("SYM_WAL"), z.Rows(0)("KURS_WALUTY"), z.Rows(0)("DATA_KURSU"), z.Rows(0)("DATA"), z.Rows(0)("DATA_REALIZACJI"), z.Rows(0)("RODZAJ"), z.Rows(0)("UWAGI")})
        Assert.StartsWith("o1" & vbCrLf, z.Rows(0)("OPIS"))
        Dim p As DataTable = Baza("ID_ARTYKULU, ZAMOWIONO, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL, KOD_VAT, UWAGI", "pozycja_zamowienia", "", "ID_POZYCJI_ZAMOWIENIA")
        Assert.Equal(1, p.Rows.Count)
        ' The DBF prices are in EUR: 12.4 × 4.3 = 53.32 net and 53.32 × 1.23 = 65.58 gross in
        ' złoty, and 12.4 × 1.23 = 15.252, rounded to 15.25, in the currency.
        Assert.Equal({1L, 2.0, 53.32, 65.58, 12.4, 15.25, "23", "pilne"}, p.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub Zamowienia_z_pozycjami()
        Artykuly()
        Kontrahent(3, "K1")
        Zapisz_Zamowienia("_ZK", "NR_ZK", "")
        Migruj(Forma.CheckBox_ZA)
        Dim z As DataTable = Baza("*", "ZAMOWIENIE")
        Assert.Equal(1, z.Rows.Count)
        ' With an empty WALUTA the rate is 1 and SYM_WAL stays empty; an order gets RODZAJ 0, and,
        ' unlike an offer, its realisation date equals the document date.
        Assert.Equal({"ZO/1", 1L, "Z/77", "", 1.0, 0L, CLng(Dzien_Bazy)}, {z.Rows(0)("NUMER"), z.Rows(0)("ZATWIERDZONE"), z.Rows(0)("NR_ZAMOWIENIA_KLIENTA"), z.Rows(0)("SYM_WAL"), z.Rows(0)("KURS_WALUTY"), z.Rows(0)("RODZAJ"), z.Rows(0)("DATA_REALIZACJI")})
        Dim p As DataTable = Baza("ID_ARTYKULU, ZAMOWIONO, CENA_NETTO, CENA_BRUTTO, UWAGI", "pozycja_zamowienia", "", "ID_POZYCJI_ZAMOWIENIA")
        ' The net price 12.4 is taken as given, and the gross price 12.4 × 1.23 = 15.252 is
        ' rounded to 15.25.
        Assert.Equal({1L, 2.0, 12.4, 15.25, ""}, p.Rows(0).ItemArray)
    End Sub

    <Theory>
    <InlineData(1, "ZAPL_ODB", "W")>
    <InlineData(2, "ZAPL_DOS", "Y")>
    Public Sub Rozliczenia_jako_dokumenty_finansowe(ByVal rozrachunek As Integer, ByVal plik As String, ByVal strona As String)
        Kontrahent(3, "K1")
        ' Each of the two payments by K1 becomes its own financial document, numbered DF followed
        ' by the settlement number and the running number, e.g. DF1/1 and DF1/2.
        Zapisz_DBF(plik & ".DBF", {"NR_REK:N:6", "INDEKS:C:10", "DATA:D:8", "KWOTA:N:12:2", "OPIS:C:20"}, {New Object() {1, "K1", Dzien, 123.45, "zapłata"}, New Object() {2, "K1", Dzien, 10, "zaliczka"}})
        Migruj(If(rozrachunek = 1, Forma.CheckBox_Rozl_odb, Forma.CheckBox_Rozl_dos))
        Dim d As DataTable = Baza("*", "DOKUMENT_FINANSOWY", "", "ID_DOK_FIN")
        Assert.Equal(2, d.Rows.Count)
        Assert.Equal({CLng(rozrachunek), "DF" & rozrachunek & "/1", 123.45, 3L, 1L, CLng(Dzien_Bazy), "zapłata"}, {d.Rows(0)("ID_ROZRACHUNKU"), d.Rows(0)("NUMER"), d.Rows(0)("KWOTA"), d.Rows(0)("ID_KONTRAHENTA"), d.Rows(0)("ZATWIERDZONY"), d.Rows(0)("DATA"), d.Rows(0)("OPIS")})
        Assert.Equal("DF" & rozrachunek & "/2", d.Rows(1)("NUMER"))
        Dim p As DataTable = Baza("KWOTA, STRONA, RODZAJ", "POZYCJA_DOKUMENTU_FINANSOWEGO", "ID_DOK_FIN = " & d.Rows(0)("ID_DOK_FIN"))
        ' The position repeats the amount, with side W for ZAPL_ODB and side Y for ZAPL_DOS, as
        ' given in the InlineData.
        Assert.Equal({123.45, strona, 0L}, p.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub Braki_w_dokumencie_PZ_zgloszone_w_oknie_statusu()
        Artykuly()
        Kontrahent(3, "K1")
        ' Header 2 names an unknown contractor and header 3 has no positions; header 1's positions
        ' name a missing article (INNY) and POMPA with an empty VAT, while _PZ_VAT is empty.
        Zapisz_DBF("_PZ.DBF", Pola_PZ, {New Object() {1, 1, "K1", Dzien, "", "", "", "", "", "GD", "A"}, New Object() {2, 2, "NIEMA", Dzien, "", "", "", "", "", "GD", "B"}, New Object() {3, 3, "K1", Dzien, "", "", "", "", "", "GD", "C"}})
        Zapisz_DBF("_PZ_LIST.DBF", Pola_Listy, {New Object() {1, 1, "INNY", 1, 1, "23", "szt."}, New Object() {1, 2, "POMPA", 10, 1, "", "szt."}, New Object() {2, 3, "ZAW-1", 1, 1, "23", "szt."}})
        Zapisz_DBF("_PZ_VAT.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "VAT:C:2"}, New List(Of Object()))
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PZ)
        Dim komunikaty As List(Of String) = Opisy()
        Assert.Contains("#CNie znalazłem towaru INDEKS = INNY  pozycja NR_SYSTEM = 1 NR_REK=1", komunikaty)
        Assert.Contains("#PBrak stawki VAT dla towaru  : POMPA ustawiam stawkę '0'!  pozycja NR_SYSTEM = 1 NR_REK=2", komunikaty)
        Assert.Contains("#CBrak kontrahentów!", komunikaty)
        Assert.Contains("#CNie znalazłem kontrahenta = NIEMA   NR_SYSTEM=2", komunikaty)
        Assert.Contains("#CNie znalazłem pozycji _PZ_LIST dla NR_SYSTEM = 3", komunikaty)
        ' PZ 1 z jedną pozycją (stawka 0), PZ 3 bez pozycji zostaje niezatwierdzony
        Dim d As DataTable = Baza("NUMER, WARTOSC_NETTO, WARTOSC_BRUTTO", "DOKUMENT_MAGAZYNOWY", "ZATWIERDZONY = 1")
        ' Only PZ/1 is approved: INNY is skipped and POMPA goes in at rate 0, so 10 net equals 10
        ' gross.
        Assert.Equal({"PZ/1", 10.0, 10.0}, d.Rows(0).ItemArray)
        Assert.Equal(1, d.Rows.Count)
    End Sub

    <Fact>
    Public Sub Brak_pliku_pw_txt_przerywa_import()
        Artykuly()
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PW_plik)
        ' Without pw.txt the import from file stops with a #C message and writes no document.
        Assert.Contains(Opisy(), Function(o) o.StartsWith("#CBłąd odczytu pliku PW.TXT - przerywam import PW z pliku!"))
        Assert.Equal(0L, Baza("count(*)", "DOKUMENT_MAGAZYNOWY").Rows(0)(0))
    End Sub
    Private Sub Zapisz_FS(ByVal co As String, ByVal naglowki As IEnumerable(Of Object()), ByVal pozycje As IEnumerable(Of Object()), ByVal stawki As IEnumerable(Of Object()))
        ' Writes the header, position and rate files _co.DBF, _co_LIST.DBF and _co_VAT.DBF; co is
        ' FK with CheckBox_FV and RS with CheckBox_PA.
        Zapisz_DBF("_" & co & ".DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS_KON:C:10", "DATA:D:8", "TERMIN:N:3", "PLAT_BIEZ:C:5", "SPOS_ZAP:C:5", "NR_FK:C:15", "PLATNIK:C:20", "ADRES1:C:20", "ADRES2:C:20", "UWAGI:C:20", "UWAGI1:C:20", "WALUTA:C:3", "KURS:N:8:4", "OPERATOR:C:5"}, naglowki)
        Zapisz_DBF("_" & co & "_LIST.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "INDEKS:C:20", "CENA_SPRZ:N:10:2", "ILOSC:N:10:3", "VAT:C:2", "NAZWA_J_M:C:5"}, pozycje)
        Zapisz_DBF("_" & co & "_VAT.DBF", {"NR_SYSTEM:N:6", "NR_REK:N:6", "VAT:C:2"}, stawki)
    End Sub

    <Fact>
    Public Sub FV_faktury_z_pozycjami_i_wyroznikiem_NR_FK()
        Artykuly()
        Kontrahent(3, "K1")
        ' Header NR_SYSTEM 2 is in EUR at 4.3, with PLAT_BIEZ "X" and TERMIN 0; header 1 has no
        ' currency, TERMIN 14 and operator TB.
        Zapisz_FS("FK", {New Object() {2, 2, "K1", Dzien, 0, "X", "", "FK/2", "", "", "", "", "", "EUR", 4.3, "GD"}, New Object() {1, 1, "K1", Dzien, 14, "", "", "FK/1", "", "", "", "", "", "", Nothing, "TB"}},
                  {New Object() {1, 1, "ZAW-1", 10.5, 2, "23", "szt."}, New Object() {1, 2, "POMPA", 100, 1, "", "szt."}, New Object() {2, 3, "ZAW-1", 10, 3, "23", "szt."}},
                  {New Object() {1, 1, "8"}})
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_FV)
        Dim d As DataTable = Baza("*", "DOKUMENT_HANDLOWY", "", "ID_DOKUMENTU_HANDLOWEGO")
        Assert.Equal(2, d.Rows.Count)
        ' FV/1 repeats the PZ figures of 121 net and 133.83 gross; operator TB is expected as
        ' ID_HANDLOWCA 4.
        Assert.Equal({"FV/1", 1L, 1L, "FK/1", 3L, "przelew", CLng(Dzien_Bazy), CLng(Dzien_Bazy + 14), 121.0, 133.83, 0.0, "", 4L},
                     {d.Rows(0)("NUMER"), d.Rows(0)("ID_TYPU"), d.Rows(0)("ZATWIERDZONY"), d.Rows(0)("WYROZNIK"), d.Rows(0)("ID_KONTRAHENTA"), d.Rows(0)("FORMA_PLATNOSCI"), d.Rows(0)("DATA"), d.Rows(0)("TERMIN_PLATNOSCI"), d.Rows(0)("WARTOSC_NETTO"), d.Rows(0)("WARTOSC_BRUTTO"), d.Rows(0)("WARTOSC_NETTO_WAL"), d.Rows(0)("SYM_WAL"), d.Rows(0)("ID_HANDLOWCA")})
        ' PLAT_BIEZ "X" gives cash payment, and the EUR invoice shows 30 as both the net and the
        ' currency-net total, so its prices are not converted by the rate.
        Assert.Equal({"FV/2", "FK/2", "gotówka", 30.0, 36.9, "EUR", 4.3, 30.0}, {d.Rows(1)("NUMER"), d.Rows(1)("WYROZNIK"), d.Rows(1)("FORMA_PLATNOSCI"), d.Rows(1)("WARTOSC_NETTO"), d.Rows(1)("WARTOSC_BRUTTO"), d.Rows(1)("SYM_WAL"), d.Rows(1)("KURS_WALUTY"), d.Rows(1)("WARTOSC_NETTO_WAL")})
        Dim p As DataTable = Baza("ID_ARTYKULU, ILOSC, CENA_NETTO, CENA_BRUTTO, KOD_VAT", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_DOK_HANDLOWEGO = " & d.Rows(0)("ID_DOKUMENTU_HANDLOWEGO"), "ID_POZ_DOK_MAG")
        Assert.Equal({1L, 2.0, 10.5, 12.92, "23"}, p.Rows(0).ItemArray)
        Assert.Equal({2L, 1.0, 100.0, 108.0, "8"}, p.Rows(1).ItemArray)
        Assert.Equal("Zakończono import dokumentów FK (2)", Forma.TSL_Status.Text)
        Assert.DoesNotContain(Opisy(), Function(o) o.StartsWith("#"))
    End Sub

    <Fact>
    Public Sub PA_paragon_bez_kontrahenta_na_kontrahencie_detalicznym()
        Artykuly()
        Kontrahent(3, "K1")
        Kontrahent(9, "1")
        ' Receipt 1 has no INDEKS_KON but has a payer name and address; receipt 2 is for K1.
        Zapisz_FS("RS", {New Object() {1, 1, "", Dzien, 0, "X", "", "R/1", "Jan Nowak", "Rynek 1", "", "", "", "", Nothing, "GD"}, New Object() {2, 2, "K1", Dzien, 0, "X", "", "R/2", "", "", "", "", "", "", Nothing, "GD"}},
                  {New Object() {1, 1, "ZAW-1", 12.3, 2, "23", "szt."}, New Object() {2, 2, "POMPA", 108, 1, "8", "szt."}},
                  New List(Of Object()))
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_PA)
        Dim d As DataTable = Baza("NUMER, ID_TYPU, ZATWIERDZONY, ID_KONTRAHENTA, WARTOSC_NETTO, WARTOSC_BRUTTO, UWAGI", "DOKUMENT_HANDLOWY", "", "ID_DOKUMENTU_HANDLOWEGO")
        ' Receipt 1 falls back on contractor 9, whose POLE10 is '1', with the payer and address
        ' lines joined by CRLF in UWAGI; its net total is 2 × 12.30 / 1.23 = 20, and receipt 2's
        ' is 108 / 1.08 = 100.
        Assert.Equal({"PA/1", 2L, 1L, 9L, 20.0, 24.6, "Jan Nowak" & vbCrLf & "Rynek 1" & vbCrLf & vbCrLf & vbCrLf}, d.Rows(0).ItemArray)
        Assert.Equal({"PA/2", 2L, 1L, 3L, 100.0, 108.0, ""}, d.Rows(1).ItemArray)
        ' ceny paragonu są brutto: netto = 12,30 / 1,23
        Assert.Equal({10.0, 12.3}, Baza("CENA_NETTO, CENA_BRUTTO", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_ARTYKULU = 1").Rows(0).ItemArray)
        Assert.Contains("#PINDEKS_KON jest pustym ciągiem!  podstawiam kontrahenta (pole10 = '1') o ID = 9 z tabeli KONTRAHENT, NR_SYSTEM=1", Opisy())
        Assert.Equal("Zakończono import dokumentów RS (2)", Forma.TSL_Status.Text)
    End Sub

    <Fact>
    Public Sub FVK_koryguje_fakture_z_importu_FV()
        Artykuly()
        Kontrahent(3, "K1")
        ' NR_FK z przecinkiem: WYROZNIK "FK.1", jak go szuka import FVK
        Zapisz_FS("FK", {New Object() {1, 1, "K1", Dzien, 14, "", "", "FK,1", "", "", "", "", "", "", Nothing, "GD"}}, {New Object() {1, 1, "ZAW-1", 10, 5, "23", "szt."}, New Object() {1, 2, "POMPA", 100, 1, "8", "szt."}}, New List(Of Object()))
        ' najpierw korekta nieznanego kontrahenta bez faktury: jego płatnik nie trafia do następnej
        Kontrahent(7, "99999")
        ' FVK header 1 (NIEMA, FK/9) matches neither a contractor nor an invoice; header 2
        ' corrects FV/1 through "FK,1", changing ZAW-1 from 5 at 10 to 4 at 9.
        Zapisz_FVK({New Object() {1, 1, "NIEMA", Dzien, 14, "", "", "FK/9", "", "KF/0", "Jan Nowak", "Rynek 1", "", "", Nothing, "GD"}, New Object() {2, 2, "K1", Dzien, 14, "", "", "FK,1", "", "KF/1", "", "", "", "", Nothing, "GD"}}, {New Object() {2, "ZAW-1", 9, "23", 5, 4, 10, "szt."}})
        Migruj(Forma.CheckBox_DokHandlowe, Forma.CheckBox_FV, Forma.CheckBox_FVK)
        Assert.Contains("#CNie znalazłem dokumentu do skorygowania!  pozycja NR_SYSTEM = 1", Opisy())
        Dim k As DataTable = Baza("ID_DOKUMENTU_HANDLOWEGO, NUMER, ID_DOK_KORYGOWANEGO, WARTOSC_NETTO, WARTOSC_BRUTTO, UWAGI", "DOKUMENT_HANDLOWY", "ID_TYPU = 3")
        ' Only ZAW-1 changes: 4 × 9 − 5 × 10 = −14 net and −17.22 gross; the corrected document is
        ' expected as id 1, the first trade document in the fresh database.
        Assert.Equal({"FVk/1", 1L, -14.0, -17.22, ""}, k.Rows(0).ItemArray.Skip(1))
        Dim p As DataTable = Baza("ID_ARTYKULU, ILOSC, CENA_NETTO", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "ID_DOK_HANDLOWEGO = " & k.Rows(0)(0), "ID_ARTYKULU")
        Assert.Equal({1L, 4.0, 9.0}, p.Rows(0).ItemArray)
        ' POMPA is unchanged and is carried into the correction as 1 at 100.
        Assert.Equal({2L, 1.0, 100.0}, p.Rows(1).ItemArray)
    End Sub
End Class
