' Import kontrahentów i towarów z plików DBF oraz reguły, na których stoją.
Public Class Testy_Kontrahentow_Towarow
    Inherits Test_Formy

    ''' <summary>
    ''' Each spec reads name, type (C for text, N for number), width and, for numbers, decimals; the
    ''' order must match the values built by Kontrahent, since a row is written by position.
    ''' </summary>
    Private ReadOnly Pola_Kontrahenta() As String = {"INDEKS:C:10", "NAZWA:C:40", "NAZWA1:C:40", "NR_IDENT:C:13", "UWAGI:C:20", "TEL:C:15", "FAX:C:15", "OPIS1:C:10", "OPIS2:C:10", "OPIS3:C:10", "OPIS4:C:10", "BANK:C:20", "OSOBA1:C:20", "OSOBA2:C:20", "EMAIL:C:30", "DYR_WL:C:20", "ADRES1:C:40", "ADRES2:C:40", "POCHODZ:C:10", "PROFIL:C:10", "PROFIL1:C:10", "HANDLOWIEC:C:5", "KONTO:C:10", "GRUPA:C:10", "KRAJ_ZAGR:C:1", "TERMIN:N:3", "KREDYT:N:10:2", "KONTO_BANK:C:34"}

    Private Function Kontrahent(ByVal indeks As String, ByVal nazwa As String, Optional ByVal handlowiec As String = "GD", Optional ByVal kredyt As Object = 0, Optional ByVal konto_bank As String = "") As Object()
        ' ADRES1 packs postal code and town with no separator, and the import is expected to split
        ' it into KOD_POCZTOWY "00-950" and MIEJSCOWOSC "Warszawa"; KONTO "K" & indeks becomes
        ' KOD_KONTRAHENTA, so "O1" gives "KO1".
        Return {indeks, nazwa, "", "123-45-67-890", "", "", "", "", "", "", "", "", "", "", "", "", "00-950Warszawa", "ul. Długa 1", "", "", "", handlowiec, "K" & indeks, "HANDEL", "U", 14, kredyt, konto_bank}
    End Function

    <Fact>
    Public Sub Odbiorcy_trafiaja_do_KONTRAHENT_z_rachunkiem_bankowym()
        ' The bank number seeded here is the eight digits after the first two in O1's account,
        ' which is how the import finds ID_BANKU 5.
        Wykonaj("insert into BANKI (ID_BANKU, NUMER_BANKU, NAZWA) values (5, '10201026', 'PKO')")
        ' O1 has a known salesman "TB" and a 5000 limit; O2 has an unknown salesman, no limit and
        ' a 14-digit account.
        Zapisz_DBF("_ODBIOR.DBF", Pola_Kontrahenta, {Kontrahent("O1", "Zakład Łódź", "TB", 5000, "12102010260000123456789012"), Kontrahent("O2", "Sklep", "XX", 0, "99999999990000")})
        Migruj(Forma.CheckBox_Kontrahenci, Forma.CheckBox_Odbiorcy)
        Dim k As DataTable = Baza("*", "KONTRAHENT", "", "ID_KONTRAHENTA")
        Assert.Equal(2, k.Rows.Count)
        Assert.Equal("Zakład Łódź", k.Rows(0)("NAZWA"))
        ' A file of recipients sets ODBIORCA 1 and DOSTAWCA 0; salesman "TB" is expected as 4,
        ' GRUPA "HANDEL" as 9 and TERMIN 14 passes through unchanged.
        Assert.Equal({1L, 0L, 4L, 9L, 14L}, {k.Rows(0)("ODBIORCA"), k.Rows(0)("DOSTAWCA"), k.Rows(0)("ID_HANDLOWCA"), k.Rows(0)("ID_KLASYFIKACJI"), k.Rows(0)("TERMIN_NALEZNOSCI")})
        ' POLE10 keeps the original INDEKS, and a non-zero limit switches the payment form to
        ' "przelew".
        Assert.Equal({"O1", "KO1", "przelew", "00-950", "Warszawa"}, {k.Rows(0)("POLE10"), k.Rows(0)("KOD_KONTRAHENTA"), k.Rows(0)("FORMA_PLATNOSCI"), k.Rows(0)("KOD_POCZTOWY"), k.Rows(0)("MIEJSCOWOSC")})
        Assert.Equal(5000.0, k.Rows(0)("LIMIT_KUPIECKI"))
        Assert.Equal(1L, k.Rows(0)("KontrahentUE"))
        ' nieznany handlowiec -> 1, bez limitu zostaje gotówka
        Assert.Equal({1L, "gotówka"}, {k.Rows(1)("ID_HANDLOWCA"), k.Rows(1)("FORMA_PLATNOSCI")})
        ' Only O1's account is stored: the 26 digits split into LK "12" and the 24-digit
        ' NUMER_RACHUNKU, and NAZWA is the bank number, a dash and the remaining 16 digits.
        Dim r As DataTable = Baza("*", "RACHUNEK_KONTRAHENTA")
        Assert.Equal(1, r.Rows.Count)
        Assert.Equal({1L, 5L, "102010260000123456789012", "12", "10201026-0000123456789012"}, {r.Rows(0)("ID_KONTRAHENTA"), r.Rows(0)("ID_BANKU"), r.Rows(0)("NUMER_RACHUNKU"), r.Rows(0)("LK"), r.Rows(0)("NAZWA")})
        ' The count in the status text is the number of records read from the file.
        Assert.Equal("Zakończono import odbiorców (2)", Forma.TSL_Status.Text)
    End Sub

    <Fact>
    Public Sub Dostawcy_z_pliku_w_stronie_852()
        ' The file is written with a different language byte in its header, so the Polish letters
        ' must still come back exactly as expected below; kredyt:=Nothing leaves the numeric field
        ' blank.
        Zapisz_DBF("_DOSTAW.DBF", Pola_Kontrahenta, {Kontrahent("D1", "Hurtownia Śląsk"), Kontrahent("D2", "Żuraw", kredyt:=Nothing)}, jezyk:=&H64)
        Migruj(Forma.CheckBox_Kontrahenci, Forma.CheckBox_Dostawcy)
        ' pusty KREDYT (Żuraw) to brak limitu, import idzie dalej
        Dim k As DataTable = Baza("NAZWA, ODBIORCA, DOSTAWCA, POLE10", "KONTRAHENT", "", "ID_KONTRAHENTA")
        Assert.Equal({"Hurtownia Śląsk", "Żuraw"}, k.Rows.Cast(Of DataRow).Select(Function(w) w("NAZWA")))
        ' A file of suppliers flips the flags, so every row has ODBIORCA 0 and DOSTAWCA 1.
        Assert.All(k.Rows.Cast(Of DataRow), Sub(w) Assert.Equal({0L, 1L}, {w("ODBIORCA"), w("DOSTAWCA")}))
    End Sub

    <Fact>
    Public Sub Dostawcy_z_PZ_bez_usunietych_rekordow()
        ' The record at index 0 is written with the deleted mark, so only P2 may reach KONTRAHENT.
        Zapisz_DBF("_DOSTAW_PZ.DBF", Pola_Kontrahenta, {Kontrahent("P1", "Usunięty"), Kontrahent("P2", "Dostawca PZ")}, usuniete:=0)
        Migruj(Forma.CheckBox_Kontrahenci, Forma.CheckBox_Dost_Z_PZ)
        Dim k As DataTable = Baza("NAZWA, DOSTAWCA, POLE10", "KONTRAHENT")
        Assert.Equal(1, k.Rows.Count)
        Assert.Equal({"Dostawca PZ", 1L, "P2"}, {k.Rows(0)("NAZWA"), k.Rows(0)("DOSTAWCA"), k.Rows(0)("POLE10")})
    End Sub

    <Fact>
    Public Sub Towary_z_kategoria_i_trzema_cenami_w_walucie_pliku()
        ' A date ten days ago, in the day numbering the rate tables use, so it is the newest rate
        ' on or before the import.
        Dim dzien As Integer = Now.AddDays(-10).ToOADate + 36163
        Wykonaj("insert into DATY_KURSOW (ID_DATY, DATA_NOT) values (1, " & dzien & ")")
        Wykonaj("insert into KURSY_WALUT (ID_DATY, SYM_WALUTY, KURS_SREDNI) values (1, 'EUR', 4.3)")
        Zapisz_DBF("_INDEKSY.DBF", {"INDEKS:C:20", "NAZWA:C:60", "GRUPA_KS:C:20", "VAT:C:2", "SWW:C:10", "WAGA:N:8:3", "UWAGI:C:20", "SYM_WAL:C:3", "CENA_NETTO:N:10:2", "CENA_BRUT:N:10:2"},
                   {New Object() {"ZAW-1", "Zawór kulowy", "APATOR", "23", "", 1.5, "", "EUR", 10, 12.3}, New Object() {"POMPA-2", "Pompa", "INNA", "8", "", Nothing, "", "PLN", 100, 108},
                    New Object() {"TCV-3", "Zawór TCV", "PL PODPIONÓWKA, TCV", "8", "", Nothing, "", "", Nothing, Nothing}})
        Migruj(Forma.CheckBox_Towary)
        Dim a As DataTable = Baza("*", "ARTYKUL", "", "ID_ARTYKULU")
        Assert.Equal(3, a.Rows.Count)
        ' INDEKS_HANDLOWY is generated as "HAN" plus an eight-digit counter, so the first article
        ' gets "HAN00000001".
        Assert.Equal({"ZAW-1", "Zawór kulowy", "23", "HAN00000001"}, {a.Rows(0)("INDEKS_KATALOGOWY"), a.Rows(0)("NAZWA"), a.Rows(0)("VAT_ZAKUPU"), a.Rows(0)("INDEKS_HANDLOWY")})
        ' grupa z przecinkiem ma swoją kategorię (65)
        Assert.Equal({5L, 1L, 65L}, {a.Rows(0)("ID_KATEGORII"), a.Rows(1)("ID_KATEGORII"), a.Rows(2)("ID_KATEGORII")})
        Dim c As DataTable = Baza("ID_ARTYKULU, ID_CENY, SYM_WAL, PRZELICZNIK_WAL, CENA_NETTO, CENA_BRUTTO", "CENA_ARTYKULU", "", "ID_ARTYKULU, ID_CENY")
        ' Three articles with three prices each make nine rows; ordered by article and then price,
        ' rows 1, 4 and 7 hold ID_CENY 2 of articles 1, 2 and 3, where the file's prices land.
        Assert.Equal(9, c.Rows.Count)
        ' The EUR price takes the 4.3 rate seeded above as its converter.
        Assert.Equal({2L, "EUR", 4.3, 10.0, 12.3}, {c.Rows(1)("ID_CENY"), c.Rows(1)("SYM_WAL"), c.Rows(1)("PRZELICZNIK_WAL"), c.Rows(1)("CENA_NETTO"), c.Rows(1)("CENA_BRUTTO")})
        ' waluta bez kursu -> 1
        Assert.Equal({"PLN", 1.0, 100.0}, {c.Rows(4)("SYM_WAL"), c.Rows(4)("PRZELICZNIK_WAL"), c.Rows(4)("CENA_NETTO")})
        ' puste ceny -> 0
        Assert.Equal({2L, "", 0.0, 0.0}, {c.Rows(7)("ID_CENY"), c.Rows(7)("SYM_WAL"), c.Rows(7)("CENA_NETTO"), c.Rows(7)("CENA_BRUTTO")})
    End Sub

    <Fact>
    Public Sub Wersja_demo_importuje_50_z_51_rekordow()
        ' 51 recipients, one more than the demo limit.
        Zapisz_DBF("_ODBIOR.DBF", Pola_Kontrahenta, Enumerable.Range(1, 51).Select(Function(i) Kontrahent("O" & i, "Odbiorca " & i)))
        Migruj(Forma.CheckBox_Kontrahenci, Forma.CheckBox_Odbiorcy)
        ' Only 50 are saved, yet the status below reports all 51 read.
        Assert.Equal(50L, Baza("count(*)", "KONTRAHENT").Rows(0)(0))
        Assert.Equal("Zakończono import odbiorców (51)", Forma.TSL_Status.Text)
    End Sub

    <Fact>
    Public Sub Brak_pliku_DBF_zgloszony_bez_importu()
        ' No DBF is written, so the import must fail on the missing file.
        Migruj(Forma.CheckBox_Kontrahenci, Forma.CheckBox_Odbiorcy)
        ' The error is logged as a description starting with "#C" that names the file.
        Assert.Contains(Opisy(), Function(o) o.StartsWith("#C") And o.Contains("_ODBIOR.DBF"))
        Assert.Equal(0L, Baza("count(*)", "KONTRAHENT").Rows(0)(0))
        ' The failed section is unticked.
        Assert.False(Forma.CheckBox_Odbiorcy.Checked)
    End Sub

    <Fact>
    Public Sub Kurs_najnowszy_z_dnia_lub_wczesniej()
        Dim dzien As Integer = 80000
        Wykonaj("insert into DATY_KURSOW (ID_DATY, DATA_NOT) values (1, " & dzien - 5 & "), (2, " & dzien - 1 & "), (3, " & dzien + 3 & ")")
        Wykonaj("insert into KURSY_WALUT (ID_DATY, SYM_WALUTY, KURS_SREDNI) values (1, 'EUR', 4.1), (2, 'EUR', 4.2), (3, 'EUR', 4.5), (2, 'USD', 3.9)")
        Assert.NotNull(Forma)
        ' The newest date not after dzien is dzien-1, giving 4.2; the rate dated dzien+3 is
        ' ignored, and the USD row on the same date does not interfere.
        Assert.Equal(4.2, Module1.Oddaj_Kurs("EUR", dzien))
        ' On dzien-2 only the dzien-5 date qualifies, giving 4.1.
        Assert.Equal(4.1, Module1.Oddaj_Kurs("EUR", dzien - 2))
        ' A currency with no rate at all falls back to 1.
        Assert.Equal(1.0, Module1.Oddaj_Kurs("CHF", dzien))
    End Sub

    <Fact>
    Public Sub Podsumowanie_VAT_zaokragla_kazda_stawke()
        Dim vat As New ArrayList
        Module1.dodaj_pozycje_do_pom_tab_VAT(vat, 100.005, 23)
        Module1.dodaj_pozycje_do_pom_tab_VAT(vat, 10.01, 8)
        Module1.dodaj_pozycje_do_pom_tab_VAT(vat, 5, 23)
        ' Both 23% entries merge into one line of 105.005, beside 10.01 at 8%.
        Assert.Equal(2, vat.Count)
        ' The expected value matches gross rounded per rate: 105.005 × 1.23 = 129.156 → 129.16,
        ' plus 10.01 × 1.08 = 10.8108 → 10.81, giving 139.97.
        Assert.Equal("139.97", Module1.podsumuj_pozycje_do_pom_tab_VAT(vat, "Netto"))
        ' "RS" matches the plain unrounded sum of the amounts, 105.005 + 10.01 = 115.015.
        Assert.Equal("115.015", Module1.podsumuj_pozycje_do_pom_tab_VAT(vat, "RS"))
    End Sub
End Class
