Imports JK_Biblioteka_1
Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1.Module_JK_Zgloszenia
''' <summary>
''' Imports correction invoices from three dBASE files into the accounting database and registers
''' each one as a correction of an invoice that already exists. The sub first copies the header
''' file, the item file and the VAT file into the work tables JK_KF, JK_KF_LIST and JK_KF_VAT
''' through OPENROWSET. It then walks the header rows. For each row it finds the corrected invoice
''' by NR_FK and creates a correction document with a stored procedure. It then rewrites that
''' document's item lines from JK_KF_LIST and sums and approves the document in one SQL batch.
''' Problems are collected in a shared Form_Status window, and the Brak_KNT / Brak_KNT_Uwagi pair
''' carries note text from the contractor lookup into the approval call.
''' </summary>
Module Module_KF

    Public Sub Importuj_KF(ByVal _Form As Form1)
        Dim Polecenie_SQL As String
        Polecenie_SQL = ""
        ' The timeout applies to every command sent through the shared command object during the
        ' import. It is set back to a fixed value when the sub ends.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = JK_Rejestry.Rejestr_Odczytaj("TimeOut")

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' OPENROWSET only works after 'Ad Hoc Distributed Queries' is switched on. That option
        ' only becomes visible to sp_configure after 'show advanced options' is on, so the two
        ' settings must run in this order before any of the three imports.
        Polecenie_SQL = "exec sp_configure 'show advanced options', 1;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "RECONFIGURE;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "RECONFIGURE;" & vbCrLf

        Tabela_WykonajPolecenie(Polecenie_SQL)

        Polecenie_SQL = "SET ANSI_NULLS ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_KF]') AND type in (N'U'))" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "drop table dbo.JK_KF;" & vbCrLf
        ' Dropping and then recreating with SELECT INTO gives JK_KF exactly the columns of the
        ' current DBF file. The dBASE query sorts rows by the registry "Sortowanie" column, which
        ' is the same column the header rows are later read back by.
        Polecenie_SQL = Polecenie_SQL & "SELECT * into JK_KF FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF.DBF").ToString.Trim & " ORDER BY " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf
        Tabela_WykonajPolecenie(Polecenie_SQL)

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF_LIST.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        Polecenie_SQL = "SET ANSI_NULLS ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_KF_LIST]') AND type in (N'U'))" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "drop table dbo.JK_KF_LIST;" & vbCrLf
        ' The item file is imported the same way but without sorting, because its rows are always
        ' looked up by NR_SYSTEM.
        Polecenie_SQL = Polecenie_SQL & "SELECT * into JK_KF_LIST FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF_LIST.DBF").ToString.Trim & "');" & vbCrLf
        Tabela_WykonajPolecenie(Polecenie_SQL)

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF_VAT.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        Polecenie_SQL = "SET ANSI_NULLS ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_KF_VAT]') AND type in (N'U'))" & vbCrLf
        Polecenie_SQL = Polecenie_SQL & "drop table dbo.JK_KF_VAT;" & vbCrLf
        ' The VAT file is only read as a fallback rate per document when an item row has no VAT
        ' value.
        Polecenie_SQL = Polecenie_SQL & "SELECT * into JK_KF_VAT FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _KF_VAT.DBF").ToString.Trim & "');" & vbCrLf
        Tabela_WykonajPolecenie(Polecenie_SQL)

        ' Only the top percentage set in NumericUpDown1 is processed. For example, 10 with 200
        ' header rows gives 20 rows, taken in "Sortowanie" order.
        Dim Tabela_KF As DataTable = Tabela_Select("top(" & Form1.NumericUpDown1.Value & ") PERCENT *", "JK_KF", "", JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim)
        If Tabela_KF.Rows.Count > 0 Then
            Dim LimitWierszy As Integer = Tabela_KF.Rows.Count
            Dim Licznik As Integer = 0
            _Form.TSL_Status.Text = "Import dokumentów KF (0 z " & LimitWierszy & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()
            ' The employee id falls back to 0 when the current user has no employee row.
            Dim Tabela_Pracownikow As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika)

            Dim IdPracownika As Integer = 0
            If Tabela_Pracownikow.Rows.Count > 0 Then IdPracownika = Tabela_Pracownikow.Rows(0)("id_pracownika")

            ' Rows(0) is read directly, so the firm must have a row for position 7 and a document
            ' type with signature 'FVk' before the import starts.
            Dim Forma_Platnosci_pom As String = Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7").Rows(0)("wartosc")
            Dim TypDokumentu_pom As Integer = Tabela_Select("id_typu", "dbo.typ_dokumentu_handlowego WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and sygnatura = 'FVk'").Rows(0)("id_typu")
            Dim SposobZaokrTotalu As Integer = 10
            Dim Tabela_Pol_Okr As DataTable = Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200")
            Dim IdOkrTotalu As Integer = 1
            ' The total-rounding id comes from the user's position 200 and defaults to 1 when the
            ' user has no such row.
            If Tabela_Pol_Okr.Rows.Count > 0 Then IdOkrTotalu = Tabela_Pol_Okr.Rows(0)(0)
            Dim TypCeny As String = "Netto"

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''petla dla jednego dokumentu z CDN'''''''''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim ID_Ost_Dokumentu As Integer = 0
            Dim poprzedni_doc As Integer = 0
            ' Each header row in JK_KF is one correction document. Its items are matched through
            ' NR_SYSTEM.
            For Each Wiersz As DataRow In Tabela_KF.Rows
                ' The VAT summary list is rebuilt for every document, so rates from one correction
                ' never mix with the next.
                Dim pom_tab_VAT As New ArrayList
                Licznik = Licznik + 1
                ' In demo mode the counter is raised before this check, so the 51st row stops the
                ' loop. The status then reports 51.
                If _Form.demo Then
                    If Licznik > 50 Then
                        JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów KF (" & Licznik & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If

                End If
                _Form.TSL_Status.Text = "Import dokumentów KF (" & Licznik & " z " & LimitWierszy & ")..."
                _Form.TS_Lewy.Refresh()
                Dim DataPrzeksiegowania_pom As Double


                ' The contractor is resolved from the index and the system number. When that
                ' lookup leaves Brak_KNT set, the payer name and both address lines become the
                ' note text for the approval call, and the flag is cleared.
                Dim Id_Kon As Integer = _Form.oddaj_Kontrahenta(JK_Null(Wiersz("INDEKS_KON")), Wiersz("NR_SYSTEM")) 'odszukanie kontrahenta
                If Brak_KNT Then
                    Brak_KNT_Uwagi = Wiersz("PLATNIK") & vbCrLf & Wiersz("ADRES1") & vbCrLf & Wiersz("ADRES2")

                    Brak_KNT = False
                End If

                ' The date is moved back two days, turned into an OLE Automation day count, and
                ' 36163 is added. For a date whose OA value is 45000 this gives 44998 + 36163 =
                ' 81161.
                DataPrzeksiegowania_pom = CDate(Wiersz("data")).AddDays(-2).ToOADate + 36163 'data dokumentu
                ' The due date uses the same conversion after first adding the "termin" days. For
                ' example, 14 days on the same date gives 45012 + 36163 = 81175.
                Dim DataTerminuPlatnosci_pom As Double = CDate(Wiersz("data")).AddDays(Wiersz("termin")).AddDays(-2).ToOADate + 36163
                Dim Forma_Platnosci_pom2 As String
                ' The payment is cash ("gotówka") only when PLAT_BIEZ has a value and SPOS_ZAP is
                ' blank. Every other combination becomes a transfer ("przelew").
                Forma_Platnosci_pom2 = IIf(JK_Null(Wiersz("PLAT_BIEZ"), "").ToString.Trim <> "" And JK_Null(Wiersz("SPOS_ZAP"), "").ToString.Trim = "", "gotówka", "przelew")

                Dim ID_Subiektu As Integer = 0
                Dim ID_Korygowanego As Integer = 0
                ' The corrected invoice is found by WYROZNIK equal to NR_FK. Single quotes are
                ' doubled so the value stays inside the SQL literal, and commas become dots.
                Dim rs_pom1 As DataTable = Tabela_Select("ID_DOKUMENTU_HANDLOWEGO", "DOKUMENT_HANDLOWY", "(WYROZNIK = '" & Replace(Replace(JK_Null(Wiersz("NR_FK"), ""), "'", "''"), ",", ".").Trim & "')")
                If rs_pom1.Rows.Count > 0 Then
                    ID_Subiektu = rs_pom1.Rows(0)("ID_DOKUMENTU_HANDLOWEGO")
                    ID_Korygowanego = ID_Subiektu
                    If JK_Null(Wiersz("NR_KOR")).ToString.Trim <> "" Then 'to jest korekta
                        Dim NrKor As Integer
                        ' NR_KOR is split at the first slash. For "12/A", NrKor is 12 and Seria is
                        ' "/A", so the lookup pattern becomes 'FK/000012/A'.
                        NrKor = Mid(JK_Null(Wiersz("NR_KOR")).ToString.Trim, 1, InStr(JK_Null(Wiersz("NR_KOR")).ToString.Trim, "/") - 1)
                        Dim Seria As String
                        Seria = Mid(JK_Null(Wiersz("NR_KOR")).ToString.Trim, InStr(JK_Null(Wiersz("NR_KOR")).ToString.Trim, "/"))
                        Dim rs_pom2 As DataTable = Tabela_Select("ID_DOKUMENTU_HANDLOWEGO, NUMER", "DOKUMENT_HANDLOWY", "(NUMER like 'FK/" & Format(NrKor, "000000") & Replace(Seria, "'", "''") & "')")
                        If rs_pom2.Rows.Count > 0 Then
                            ' When the numbered correction is a different document from the one
                            ' found by NR_FK, the new correction targets that earlier correction
                            ' instead. The case is also reported in the status window.
                            If rs_pom2.Rows(0)("ID_DOKUMENTU_HANDLOWEGO") <> ID_Subiektu Then
                                ID_Korygowanego = rs_pom2.Rows(0)("ID_DOKUMENTU_HANDLOWEGO") 'to jest korekta do korekty
                                ' The status window is only created when none is visible, so all
                                ' messages of one run pile up in the same window.
                                If Not _Form.Form_Status.Visible Then
                                    _Form.Form_Status = New Form_Status
                                    _Form.Form_Status.Show()
                                    _Form.Form_Status.Button_Zamknij.Enabled = True
                                End If
                                _Form.Form_Status.Dodaj_Opis("Korekta do korekty! nr korygowanego : " & rs_pom2.Rows(0)("numer").ToString.Trim & " nr korekty (KF) : " & Wiersz("NR_KF").ToString.Trim & "  pozycja NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                            End If
                        End If
                    End If
                    ' The stored procedure receives both the document being corrected and the
                    ' original invoice, plus the shifted date. The contractor id is passed twice,
                    ' in the two contractor slots.
                    Dim Zapytanie_Korekty As String = " EXEC dbo.JL_DodajDokumentKorekty " & ID_Korygowanego & "," & ID_Subiektu & "," & DataPrzeksiegowania_pom & "," & Id_Kon & "," & Id_Kon & "," & _Form.pom_idfirmy & "," & _Form.pom_IdMagazynu & "," & TypDokumentu_pom & "," & _Form.pom_IdUzytkownika & vbCrLf 'dodanie dokumentu
                    _Form.Tab_Wyk_Pol_Mes(Zapytanie_Korekty, Wiersz("NR_SYSTEM"), "0")

                    ' The newest document id is taken as the correction just created.
                    Dim Tabela_Id_Ost_Dokumentu As DataTable = Tabela_Select("top(1) ID_DOKUMENTU_HANDLOWEGO", "DOKUMENT_HANDLOWY", "", "ID_DOKUMENTU_HANDLOWEGO DESC")
                    If Tabela_Id_Ost_Dokumentu.Rows.Count > 0 Then
                        ' The new document's lines are only processed and approved when that
                        ' newest id differs from the one seen on the previous row. If no new
                        ' document appeared, this row is skipped silently.
                        If ID_Ost_Dokumentu <> Tabela_Id_Ost_Dokumentu.Rows(0)("ID_DOKUMENTU_HANDLOWEGO") Then
                            ID_Ost_Dokumentu = Tabela_Id_Ost_Dokumentu.Rows(0)("ID_DOKUMENTU_HANDLOWEGO")

                            Dim wartosc_netto_pom As Double = 0
                            Dim wartosc_brutto_pom As Double = 0
                            ' All item rows of this correction are read from the imported item
                            ' table by the header's NR_SYSTEM.
                            Dim Tabela_Korygowane As DataTable = Tabela_Select("*", "JK_KF_LIST", " NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                            If Tabela_Korygowane.Rows.Count > 0 Then
                                wartosc_netto_pom = 0 'wartosci beda liczone programowo
                                wartosc_brutto_pom = 0
                                For Each Wiersz_Pozycja As DataRow In Tabela_Korygowane.Rows
                                    _Form.TSL_Status.Text = "Import dokumentów KF (" & Licznik & " z " & LimitWierszy & ") pozycja towarowa " & Replace(Replace(JK_Null(Wiersz_Pozycja("INDEKS")), "'", "''"), ",", ".")
                                    _Form.TS_Lewy.Refresh()


                                    ' The article is matched by catalog index within the current
                                    ' warehouse, using the same quote and comma escaping as the
                                    ' header lookups.
                                    Dim Tabela_Art As DataTable = Tabela_Select(" a.id_artykulu as IdArtykulu ", "ARTYKUL AS a INNER JOIN JEDNOSTKA AS j ON a.ID_JEDNOSTKI = j.ID_JEDNOSTKI", "isnull(a.INDEKS_KATALOGOWY,'') = '" & Replace(Replace(JK_Null(Wiersz_Pozycja("INDEKS")), "'", "''"), ",", ".") & "' and ID_MAGAZYNU = " & _Form.pom_IdMagazynu)
                                    If Tabela_Art.Rows.Count > 0 Then
                                        Dim Id_art As Object = Tabela_Art.Rows(0)("IdArtykulu")
                                        Dim cena_sprz As String = Replace(Wiersz_Pozycja("CENA_SPRZ"), ",", ".")

                                        Dim Stawka_VAT As String = ""
                                        ' A blank VAT on the item falls back to the first VAT row
                                        ' stored for the same document. If both are blank, a
                                        ' warning is logged and the rate below becomes 0.
                                        If JK_Null(Wiersz_Pozycja("VAT"), "") = "" Then
                                            Dim Tabela_Vat As DataTable = Tabela_Select("VAT", "JK_KF_VAT", " NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                                            If Tabela_Vat.Rows.Count > 0 Then
                                                Stawka_VAT = Replace(JK_Null(Tabela_Vat.Rows(0)("vat"), ""), ",", ".")

                                            End If
                                        Else
                                            Stawka_VAT = Wiersz_Pozycja("VAT")
                                        End If
                                        If Stawka_VAT = "" Then
                                            If Not _Form.Form_Status.Visible Then
                                                _Form.Form_Status = New Form_Status
                                                _Form.Form_Status.Show()
                                                _Form.Form_Status.Button_Zamknij.Enabled = True
                                            End If
                                            _Form.Form_Status.Dodaj_Opis("#PBrak stawki VAT dla towaru  : " & Replace(Replace(JK_Null(Wiersz_Pozycja("INDEKS")), "'", "''"), ",", ".") & " ustawiam stawkę '0'!" & "  pozycja NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                                        End If

                                        ' The exempt codes "ZW" and "WN" and a blank rate all map
                                        ' to 0. Any other value is converted to a whole number, so
                                        ' "23" becomes 23.
                                        Dim Stawka_VAT_n As Integer = IIf(Stawka_VAT = "ZW" Or Stawka_VAT = "WN" Or Stawka_VAT = "", 0, Stawka_VAT)
                                        ' The gross price is the net price times (1 + rate/100),
                                        ' rounded to 2 places. At 23, a price of 10.00 gives
                                        ' 12.30. The comma-to-dot replacement keeps the number
                                        ' valid in SQL text.
                                        Dim Cena_Brutto_pom As String = Replace(Math.Round(Wiersz_Pozycja("CENA_SPRZ") * (1 + Stawka_VAT_n / 100), 2), ",", ".")
                                        Dim ilosc_poz_pom_stara As String = Replace(Wiersz_Pozycja("OLD_ILOSC"), ",", ".")
                                        Dim Ilosc_poz_pom As String = Replace(Wiersz_Pozycja("ilosc"), ",", ".")
                                        ' Each line adds the old value minus the new value. For
                                        ' example, 10 × 5 before and 9 × 5 after adds 5 to the net
                                        ' total. The gross total does the same with gross prices
                                        ' rounded per unit.
                                        wartosc_netto_pom = wartosc_netto_pom + ((Wiersz_Pozycja("POPRZ_CENA") * Wiersz_Pozycja("OLD_ILOSC")) - (Wiersz_Pozycja("CENA_SPRZ") * Wiersz_Pozycja("ilosc")))
                                        wartosc_brutto_pom = wartosc_brutto_pom + ((Math.Round(Wiersz_Pozycja("POPRZ_CENA") * (1 + Stawka_VAT_n / 100), 2) * Wiersz_Pozycja("OLD_ILOSC")) - (Math.Round(Wiersz_Pozycja("CENA_SPRZ") * (1 + Stawka_VAT_n / 100), 2) * Wiersz_Pozycja("ilosc")))
                                        ' The same old-minus-new net difference is recorded under
                                        ' its VAT rate for this document.
                                        dodaj_pozycje_do_pom_tab_VAT(pom_tab_VAT, (Wiersz_Pozycja("POPRZ_CENA") * Wiersz_Pozycja("OLD_ILOSC")) - (Wiersz_Pozycja("CENA_SPRZ") * Wiersz_Pozycja("ilosc")), Stawka_VAT_n)
                                        Dim Jednostka As String = Replace(Wiersz_Pozycja("NAZWA_J_M"), ",", ".")
                                        ' A line is only rewritten when the original invoice has a
                                        ' warehouse item for the same article.
                                        Dim Tabela_Poz_KOR As DataTable = Tabela_Select("ID_POZ_DOK_MAG, ID_DOK_MAGAZYNOWEGO", "POZYCJA_DOKUMENTU_MAGAZYNOWEGO", "(ID_DOK_HANDLOWEGO = " & ID_Subiektu & ") AND (ID_ARTYKULU =  " & Id_art & " )")

                                        If Tabela_Poz_KOR.Rows.Count > 0 Then

                                            Dim Tajmer_pom As Date = Now
                                            Dim ID_pozycji_Subiekta As Integer = Tabela_Poz_KOR.Rows(0)("ID_POZ_DOK_MAG")
                                            ' The update targets the new correction's lines for
                                            ' the article. It sets the new quantity and replaces
                                            ' both the net and gross prices, in both the base and
                                            ' the currency columns.
                                            Dim zapytanie As String = "update POZYCJA_DOKUMENTU_MAGAZYNOWEGO set ilosc=" & Ilosc_poz_pom & ", CENA_NETTO=" & cena_sprz & ", CENA_BRUTTO=" & Cena_Brutto_pom & ",CENA_NETTO_WAL=" & cena_sprz & ", CENA_BRUTTO_WAL=" & Cena_Brutto_pom & "  where ID_DOK_HANDLOWEGO=" & ID_Ost_Dokumentu & " and ID_ARTYKULU=" & Id_art
                                            _Form.Tab_Wyk_Pol_Mes(zapytanie, Wiersz_Pozycja("NR_SYSTEM"), -1)


                                            Dim Tajmer_pom2 As Date = Now
                                            ' The wall-clock time around the update is measured. A
                                            ' run of 10 seconds or more is logged with the item
                                            ' index and the document numbers.
                                            Dim Roznica_pom As Double = (Tajmer_pom2 - Tajmer_pom).TotalSeconds
                                            If Roznica_pom >= 10 Then  'Przekroczenie czasu wykonania
                                                If Not _Form.Form_Status.Visible Then
                                                    _Form.Form_Status = New Form_Status
                                                    _Form.Form_Status.Show()
                                                    _Form.Form_Status.Button_Zamknij.Enabled = True
                                                End If
                                                _Form.Form_Status.Dodaj_Opis("#CPrzekroczony czas operacji SQL! indeks = " & Replace(Replace(JK_Null(Wiersz_Pozycja("INDEKS")), "'", "''"), ",", ".") & "  pozycja NR_SYSTEM = " & Wiersz("NR_SYSTEM") & " NR_FK = " & Replace(Replace(JK_Null(Wiersz("NR_FK")), "'", "''"), ",", ".").Trim & " NR_KF = " & Replace(Replace(JK_Null(Wiersz("NR_KF")), "'", "''"), ",", ".").Trim)

                                            End If
                                        End If

                                    Else
                                        ' An item whose index matches no article in the warehouse
                                        ' is logged and left out of the correction.
                                        If Not _Form.Form_Status.Visible Then
                                            _Form.Form_Status = New Form_Status
                                            _Form.Form_Status.Show()
                                            _Form.Form_Status.Button_Zamknij.Enabled = True
                                        End If
                                        _Form.Form_Status.Dodaj_Opis("#CNie znalazłem towaru INDEKS = " & Replace(Replace(JK_Null(Wiersz_Pozycja("INDEKS")), "'", "''"), ",", ".") & "  pozycja NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                                    End If
                                    ' Pumping messages after each item keeps the status bar and
                                    ' the status window updating during long documents.
                                    Application.DoEvents()
                                Next
                            End If
                            'zaktualizowanie wartosci dokumentu
                            Polecenie_SQL = "declare   @id_kasy int , @forma_platnosci varchar(10), @id_k_p  int , @termin_zobowiazan int , @num_format varchar(50), @num_okresnumeracji tinyint,   @num_auto TinyInt , @num_niezalezna TinyInt , @suma_netto decimal(14,2),@suma_brutto decimal(14,2),@suma_netto_wal decimal(14,2),@suma_brutto_wal decimal(14,2)" & vbCrLf
                            ' Declaration, numbering lookup, summing and approval all go out as
                            ' one batch, because T-SQL variables only live inside the batch that
                            ' declares them. The sums and the numbering format feed straight into
                            ' the approval call.
                            Polecenie_SQL = Polecenie_SQL & "EXEC dbo.JL_PobierzFormatNumeracji_Server    " & _Form.pom_idfirmy & ",4," & TypDokumentu_pom & "," & _Form.pom_IdMagazynu & ",@num_format OUTPUT,@num_okresnumeracji OUTPUT,@num_auto OUTPUT,@num_niezalezna OUTPUT" & vbCrLf
                            Polecenie_SQL = Polecenie_SQL & "EXEC dbo.JL_SumujDokumentKorekty_Server     " & ID_Ost_Dokumentu & ",'s','Netto',0,@suma_netto OUTPUT,@suma_brutto OUTPUT,@suma_netto_wal OUTPUT,@suma_brutto_wal OUTPUT" & vbCrLf

                            Polecenie_SQL = Polecenie_SQL & "SELECT" & vbTab & "@suma_netto as N'@suma_netto',@suma_brutto as N'@suma_brutto'" & vbCrLf

                            ' The currency flag is 0 when WALUTA is blank and 1 otherwise. The
                            ' exchange rate is 1 without a currency, or "kurs" (defaulting to 1)
                            ' with a dot decimal. The contractor note text and the corrected
                            ' document id are passed through here.
                            Polecenie_SQL = Polecenie_SQL & "EXEC dbo.JL_ZatwierdzDokumentHandlowy_Server " & ID_Ost_Dokumentu & "," & TypDokumentu_pom & ",'',  @num_format,@num_okresnumeracji,@num_auto,@num_niezalezna," & _Form.pom_idfirmy & "," & _Form.pom_IdMagazynu & ",'" & Forma_Platnosci_pom2 & "','" & Forma_Platnosci_pom & "'," & DataPrzeksiegowania_pom & "," & DataPrzeksiegowania_pom & "," & DataPrzeksiegowania_pom & "," & Id_Kon & "," & Id_Kon & ",'', '" & Replace(Brak_KNT_Uwagi, "'", "''") & "',0,2," & DataTerminuPlatnosci_pom & ",0,0,0,@suma_netto,2,@suma_brutto," & IIf(JK_Null(Wiersz("WALUTA")).ToString.Trim = "", 0, 1) & ",'" & Replace(JK_Null(Wiersz("WALUTA")).ToString.Trim, "'", "''") & "'," & IIf(JK_Null(Wiersz("WALUTA")) = "", 1, Replace(CDbl(JK_Null(Wiersz("kurs"), 1)), ",", ".")) & "," & DataPrzeksiegowania_pom & ",0,0, 's', '" & TypCeny & "', 'FIFO',0," & ID_Korygowanego & ",0," & IdOkrTotalu & "," & Oddaj_Handlowca(JK_Null(Wiersz("OPERATOR"))) & ",0,0,0,1,0,0,0" & vbCrLf
                            ' The note text is cleared so it cannot attach to the next document.
                            Brak_KNT_Uwagi = ""
                            _Form.Tab_Wyk_Pol_Mes(Polecenie_SQL, Wiersz("NR_SYSTEM"), "0")

                            'zaktualizowanie wartości netto waluta na 0
                            Polecenie_SQL = "update DOKUMENT_HANDLOWY set  WARTOSC_NETTO_WAL=0, WARTOSC_BRUTTO_WAL=0 where LTRIM(RTRIM(SYM_WAL))='' and ID_DOKUMENTU_HANDLOWEGO=" & ID_Ost_Dokumentu
                            ' For documents without a currency symbol, the currency totals are
                            ' zeroed after approval.
                            _Form.Tab_Wyk_Pol_Mes(Polecenie_SQL, Wiersz("NR_SYSTEM"), "0")
                        End If
                    End If
                Else
                    If Not _Form.Form_Status.Visible Then
                        _Form.Form_Status = New Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If
                    ' A header row whose NR_FK matches no existing document is only reported, and
                    ' no correction is created for it.
                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem dokumentu do skorygowania!  pozycja NR_SYSTEM = " & Wiersz("NR_SYSTEM"))
                End If
                ' The shared progress counter is updated for every header row, whether or not it
                ' was imported.
                _Form.Odswiez_Licznik("Import dokumentów KF", Licznik, LimitWierszy)
            Next
            _Form.TSL_Status.Text = "Zakończono import dokumentów KF (" & Licznik & ")"
            _Form.TS_Lewy.Refresh()

        End If
        ' This line also runs after the demo limit ends the loop early, so later commands use the
        ' fixed 1800-second timeout rather than the registry value.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 1800
    End Sub

End Module
