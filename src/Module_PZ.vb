Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1.JK_Rejestry
Imports System.Globalization

Module Module_PZ

    ''' <summary>
    ''' Formats a numeric value for an SQL literal by converting it to Decimal and printing it with
    ''' the invariant culture. The decimal separator is therefore always a dot and no group
    ''' separators appear: 1234,5 read under a comma culture becomes "1234.5". A value that cannot
    ''' convert to Decimal, such as DBNull, throws.
    ''' </summary>
    Private Function Liczba_SQL(ByVal wartosc As Object) As String
        Return CDec(wartosc).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Copies the three PZ dBASE files into JK_PZ, JK_PZ_LIST and JK_PZ_VAT, then walks JK_PZ. For
    ''' each document it creates a warehouse document header, adds one line per matching JK_PZ_LIST
    ''' row and confirms the document. Missing contractors, articles, lines or VAT rates are
    ''' reported in the status window and do not stop the import.
    ''' </summary>
    Sub Importuj_PZSQL(ByVal _Form As Form1)
        Dim sql As String = ""


        ' A CommandTimeout of zero removes the time limit, so a long OPENROWSET copy of a large
        ' DBF file is not cut off.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0

        _Form.TSL_Status.Text = "Wczytywanie pliku " + Rejestr_Odczytaj("Plik _PZ.DBF").ToString.Trim + "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' OPENROWSET with a provider string needs 'Ad Hoc Distributed Queries' enabled. That
        ' option is only visible after 'show advanced options' is set, so the two RECONFIGURE
        ' steps must run in this order.
        sql = "exec sp_configure 'show advanced options', 1;" + vbCrLf
        sql = sql + "RECONFIGURE;" + vbCrLf
        sql = sql + "exec sp_configure 'Ad Hoc Distributed Queries', 1;" + vbCrLf
        sql = sql + "RECONFIGURE;" + vbCrLf
        Tabela_WykonajPolecenie(sql, False)


        ' Drops any existing JK_PZ table and rebuilds it with SELECT INTO from the DBF file
        ' through MSDASQL. Each run therefore starts from a fresh copy of the file. The directory,
        ' file name and sort column come from Rejestr_Odczytaj, and the same sort column is used
        ' for all three files, so each file must contain it.
        sql = "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_PZ]') AND type in (N'U'))" + vbCrLf
        sql = sql + "drop table dbo.JK_PZ;" + vbCrLf


        sql = sql + "SELECT * into JK_PZ FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" + Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim + "','SELECT * FROM " + Rejestr_Odczytaj("Plik _PZ.DBF").ToString.Trim + " order by " + Rejestr_Odczytaj("Sortowanie").ToString.Trim + " ASC');" + vbCrLf
        Tabela_WykonajPolecenie(sql, False)


        _Form.TSL_Status.Text = "Wczytywanie pliku " + Rejestr_Odczytaj("Plik _PZ_LIST.DBF").ToString.Trim + "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        sql = "SET ANSI_NULLS ON;" + vbCrLf
        sql = sql + "SET QUOTED_IDENTIFIER ON;" + vbCrLf
        sql = sql + "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_PZ_LIST]') AND type in (N'U'))" + vbCrLf
        sql = sql + "drop table dbo.JK_PZ_LIST;" + vbCrLf
        sql = sql + "SELECT * into JK_PZ_LIST FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" + Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim + "','SELECT * FROM " + Rejestr_Odczytaj("Plik _PZ_LIST.DBF").ToString.Trim + " order by " + Rejestr_Odczytaj("Sortowanie").ToString.Trim + " ASC');" + vbCrLf
        Tabela_WykonajPolecenie(sql, False)

        _Form.TSL_Status.Text = "Wczytywanie pliku " + Rejestr_Odczytaj("Plik _PZ_VAT.DBF").ToString.Trim + "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        sql = "SET ANSI_NULLS ON;" + vbCrLf
        sql = sql + "SET QUOTED_IDENTIFIER ON;" + vbCrLf
        sql = sql + "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_PZ_VAT]') AND type in (N'U'))" + vbCrLf
        sql = sql + "drop table dbo.JK_PZ_VAT;" + vbCrLf
        sql = sql + "SELECT * into JK_PZ_VAT FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" + Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim + "','SELECT * FROM " + Rejestr_Odczytaj("Plik _PZ_VAT.DBF").ToString.Trim + " order by " + Rejestr_Odczytaj("Sortowanie").ToString.Trim + " ASC');" + vbCrLf
        Tabela_WykonajPolecenie(sql, False)


        ' Reads the imported headers back in the same configured order, so documents are processed
        ' in that order.
        Dim tab_PZ As DataTable = Tabela_Select("*", "JK_PZ", "", Rejestr_Odczytaj("Sortowanie").ToString.Trim, False)
        Dim tab_PZ_L As DataTable

        ' Hold per-line numbers already formatted as SQL text; they are overwritten on every
        ' article line.
        Dim cena_netto As String = ""
        Dim ilosc As String = ""
        Dim cena_brutto As String = ""

        If tab_PZ.Rows.Count > 0 Then

            Dim licznikow As Integer = tab_PZ.Rows.Count
            Dim rekord As Integer = 0

            _Form.TSL_Status.Text = "Import dokumentów PZ (0 z " & licznikow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            Dim Tabela_Pracownikow As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika, "", False)
            Dim IdPracownika As Integer = 0
            If Tabela_Pracownikow.Rows.Count > 0 Then
                IdPracownika = Tabela_Pracownikow.Rows(0).Item("id_pracownika")
            End If

            Dim Forma_Platnosci_pom As String = Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0).Item("wartosc")
            ' Rows(0) assumes a 'PZ' document type exists for the firm; if none does, this line
            ' throws before any document is imported.
            Dim id_typu As Integer = Tabela_Select("id_typu", "typ_dokumentu_magazynowego", "sygnatura = 'PZ' and ID_FIRMY = " & _Form.pom_idfirmy, "", False).Rows(0).Item("id_typu")

            Dim IdOkrTotalu As Integer = 1
            Dim Tabela_Pol_Okr As DataTable = Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)

            If Tabela_Pol_Okr.Rows.Count > 0 Then
                IdOkrTotalu = Tabela_Pol_Okr.Rows(0).Item(0)
            End If


            Dim wartosc_typu As String = "Netto"
            Dim idczasoweFaktur As Integer = 0

            For Each Pozycja_PZ As DataRow In tab_PZ.Rows
                ' Created anew for each document so VAT totals never mix between documents. Each
                ' article line adds its net value under its rate, and the totals are summarised
                ' when the document is confirmed.
                Dim pom_tab_VAT As New ArrayList
                rekord = rekord + 1

                ' The counter is incremented before this check, so the 51st record ends the loop.
                ' In demo mode at most 50 documents are imported, and the final message reports
                ' 51.
                If _Form.demo Then
                    If rekord > 50 Then
                        JK_Biblioteka_1.Module_JK_Update.JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów PZ (" & rekord & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If

                _Form.TSL_Status.Text = "Import dokumentów PZ (" & rekord & " z " & licznikow & ")..."
                _Form.TS_Lewy.Refresh()

                ' Resolves the contractor from INDEKS_KON (null becomes an empty string) and
                ' NR_SYSTEM; 0 means no contractor was found.
                Dim ID_Kontrahenta As Integer = _Form.oddaj_Kontrahenta(JK_Null(Pozycja_PZ.Item("INDEKS_KON"), ""), Pozycja_PZ.Item("NR_SYSTEM"), False)


                ' When Brak_KNT is set, the payer, address and remark fields are gathered into
                ' Brak_KNT_Uwagi and the flag is cleared. That text is appended to the note of the
                ' next confirmed document and is emptied only after a confirmation.
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = Pozycja_PZ.Item("PLATNIK") & vbCrLf & Pozycja_PZ.Item("ADRES1") & vbCrLf & Pozycja_PZ.Item("ADRES2") & vbCrLf & Pozycja_PZ.Item("UWAGI") & vbCrLf & Pozycja_PZ.Item("UWAGI1")
                    Brak_KNT = False
                End If

                If ID_Kontrahenta = 0 Then

                    ' The status window is recreated only when it is hidden, so all messages from
                    ' one run accumulate in the same window.
                    If _Form.Form_Status.Visible = False Then

                        _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If

                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem kontrahenta = " & JK_Null(Pozycja_PZ.Item("INDEKS_KON"), "") & "   NR_SYSTEM=" & Pozycja_PZ.Item("NR_SYSTEM"))
                Else

                    Dim Data_Dokumentu As Date = Pozycja_PZ.Item("data")
                    ' DATA_MSS is the OLE Automation value of the date two days earlier plus
                    ' 36163. For a date whose ToOADate is 45000, this gives 45000 - 2 + 36163 =
                    ' 81161. The same value is passed to the header, every line and the
                    ' confirmation.
                    Dim DATA_MSS As Double = Data_Dokumentu.AddDays(-2).ToOADate + 36163

                    ' The OUTPUT id is selected in the same batch so ExecuteReader returns it as a
                    ' one-row table.
                    sql = "Declare @id_powst_dokumentu numeric" & vbCrLf
                    sql = sql + "exec AP_DodajWTleDokMag_Server " & _Form.pom_idfirmy & ", Null, " & _Form.pom_IdMagazynu & ", " & DATA_MSS & ", " & id_typu & ", " & ID_Kontrahenta & ", 1, 0, 'PZ', 'Z', 'Netto', " & _Form.pom_IdUzytkownika & ", @id_powst_dokumentu OUTPUT" & vbCrLf
                    sql = sql + "select  @id_powst_dokumentu as id_powst_dokumentu" & vbCrLf

                    Dim tabela_wynik As DataTable = Tabela_WykonajPolecenie_ExecuteReader(sql, False)
                    ' When the reader returns Nothing, the document is skipped without a message.
                    If Not (IsNothing(tabela_wynik) = True) Then

                        Dim id_powst_dokumentu As Integer = tabela_wynik.Rows(0).Item("id_powst_dokumentu")

                        ' NR_SYSTEM is formatted through Liczba_SQL so that a comma culture cannot
                        ' break the numeric literal in the filter.
                        tab_PZ_L = Tabela_Select("*", "JK_PZ_LIST", " NR_SYSTEM = " & Liczba_SQL(Pozycja_PZ.Item("NR_SYSTEM")), "", False)

                        If tab_PZ_L.Rows.Count > 0 Then
                            Dim suma_netto As Double = 0
                            Dim suma_brutto As Double = 0

                            For Each Pozycja_PZ_L As DataRow In tab_PZ_L.Rows

                                ' The index text is escaped the same way everywhere: quotes are
                                ' doubled and commas replaced by dots. The status text, the lookup
                                ' and the messages therefore all show the same string.
                                _Form.TSL_Status.Text = "Import dokumentów PZ (" & rekord & " z " & licznikow & ") pozycja towarowa " + Replace(Replace(JK_Null(Pozycja_PZ_L.Item("INDEKS"), ""), "'", "''"), ",", ".")
                                _Form.TS_Lewy.Refresh()

                                ' Finds the article by catalogue index within the current
                                ' warehouse; when several match, only the first row is used.
                                Dim tab_ID As DataTable = Tabela_Select(" a.id_artykulu as IdArtykulu ", "ARTYKUL AS a INNER JOIN JEDNOSTKA AS j ON a.ID_JEDNOSTKI = j.ID_JEDNOSTKI", "isnull(a.INDEKS_KATALOGOWY,'') = '" & Replace(Replace(JK_Null(Pozycja_PZ_L.Item("INDEKS"), ""), "'", "''"), ",", ".") & "' and ID_MAGAZYNU = " & _Form.pom_IdMagazynu, "", False)

                                If tab_ID.Rows.Count > 0 Then

                                    Dim Id_Artykulu As Object = tab_ID.Rows(0).Item("IdArtykulu")

                                    cena_netto = Liczba_SQL(Pozycja_PZ_L.Item("CENA_PRZ"))

                                    ' The net sum uses the unrounded price times quantity, while
                                    ' the gross sum below uses the rounded unit gross price.
                                    suma_netto = suma_netto + (Pozycja_PZ_L.Item("CENA_PRZ") * Pozycja_PZ_L.Item("ilosc"))

                                    Dim temp_VAT As String = ""
                                    ' An empty line VAT falls back to the first VAT row of the
                                    ' document in JK_PZ_VAT, with commas turned into dots.
                                    If JK_Null(Pozycja_PZ_L.Item("VAT"), "") = "" Then

                                        Dim proba_VAT As DataTable = Tabela_Select("VAT", "JK_PZ_VAT", " NR_SYSTEM = " & Liczba_SQL(Pozycja_PZ.Item("NR_SYSTEM")), "", False)
                                        If proba_VAT.Rows.Count > 0 Then
                                            temp_VAT = Replace(JK_Null(proba_VAT.Rows(0).Item("vat"), ""), ",", ".")
                                        End If

                                    Else
                                        temp_VAT = Pozycja_PZ_L.Item("VAT")
                                    End If


                                    ' With no rate in either table, the line is still imported at
                                    ' rate 0 and the case is logged.
                                    If temp_VAT = "" Then
                                        If _Form.Form_Status.Visible = False Then
                                            _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                            _Form.Form_Status.Show()
                                            _Form.Form_Status.Button_Zamknij.Enabled = True
                                        End If

                                        _Form.Form_Status.Dodaj_Opis("#PBrak stawki VAT dla towaru  : " + Replace(Replace(JK_Null(Pozycja_PZ_L.Item("INDEKS"), ""), "'", "''"), ",", ".") + " ustawiam stawkę '0'!" & "  pozycja NR_SYSTEM = " & Pozycja_PZ.Item("NR_SYSTEM") & " NR_REK=" & JK_Null(Pozycja_PZ_L.Item("NR_REK"), ""))
                                    End If

                                    Dim do_dodania_vat As Integer
                                    ' "ZW", "WN" and an empty rate all become 0. Any other text is
                                    ' converted to Integer, so "23" gives 23.
                                    do_dodania_vat = IIf(temp_VAT = "ZW" Or temp_VAT = "WN" Or temp_VAT = "", 0, temp_VAT)

                                    ' Unit gross is net times (1 + rate/100) rounded to 2 places.
                                    ' For example, 10.555 at 8 gives 11.3994, which rounds to 11.4
                                    ' and becomes the text "11.4" after the comma replacement.
                                    cena_brutto = Replace(Math.Round(Pozycja_PZ_L.Item("CENA_PRZ") * (1 + do_dodania_vat / 100), 2), ",", ".")

                                    ' Multiplies the rounded unit gross by the quantity: 11.4 × 3
                                    ' adds 34.2.
                                    suma_brutto = suma_brutto + (Math.Round(Pozycja_PZ_L.Item("CENA_PRZ") * (1 + do_dodania_vat / 100), 2) * Pozycja_PZ_L.Item("ilosc"))

                                    ' cena_netto is converted back by turning the dot into a comma
                                    ' before CDbl. This depends on the current culture using a
                                    ' comma as its decimal separator.
                                    Module1.dodaj_pozycje_do_pom_tab_VAT(pom_tab_VAT, CDbl(Replace(cena_netto, ".", ",")) * Pozycja_PZ_L.Item("ilosc"), do_dodania_vat)

                                    ilosc = Liczba_SQL(Pozycja_PZ_L.Item("ilosc"))
                                    ' Commas in the unit name become dots here, and quotes are
                                    ' doubled when the name is placed in the SQL text.
                                    Dim Jednostka As String = Replace(Pozycja_PZ_L.Item("NAZWA_J_M"), ",", ".")

                                    sql = "Declare @r_id_poz_dok numeric, @skrot_jedn varchar(5), @przelicznik int, @KodVatZakupu varchar(5), @CenaNettoZakupu decimal(16,2), @CenaBruttoZakupu decimal(16,2), @wartosc_pozycji_netto decimal(14,2), @wartosc_pozycji_brutto decimal(14,2), @err_cichy varchar(255), @ret tinyint" & vbCrLf
                                    ' Adds the line to the new document and returns its id in
                                    ' @r_id_poz_dok. The VAT rate is passed as quoted text, and
                                    ' the same DATA_MSS is used as for the header.
                                    sql = sql + "exec  JL_ZatwierdzPozycje_Server " & id_powst_dokumentu & ", null, " & Id_Artykulu & ", 'P', 'T', '" & Replace(Jednostka, "'", "''") & "', 1, " & ilosc & ", '" & do_dodania_vat & "', " & cena_netto & ", " & cena_brutto & ", 0, 0, 0, 2, 0, 2, 'FIFO', 1, " & DATA_MSS & ", 'Z', 0, 0, '', '', 0, 0, 0, @wartosc_pozycji_netto OUTPUT, @wartosc_pozycji_brutto OUTPUT, @r_id_poz_dok OUTPUT, 0, @err_cichy OUTPUT, 'k',0" & vbCrLf

                                    ' Runs in the same batch so @r_id_poz_dok is still in scope.
                                    ' It points all four correction links of the new line at the
                                    ' line itself and sets FLAGA_STANU to 0.
                                    sql = sql + "Update POZYCJA_DOKUMENTU_MAGAZYNOWEGO set ID_POZ_ORYGINALNEJ = @r_id_poz_dok, ID_OST_KOREKTY = @r_id_poz_dok, ID_POZ_KORYGOWANEJ = @r_id_poz_dok, ID_POW_KOREKTY = @r_id_poz_dok, FLAGA_STANU = 0 from pozycja_dokumentu_magazynowego p where p.id_poz_dok_mag = @r_id_poz_dok" & vbCrLf

                                    ' Executes the batch, passing the line's NR_SYSTEM and Nr_rek
                                    ' (null becomes the text "NULL") alongside it.
                                    _Form.Tab_Wyk_Pol_Mes(sql, Pozycja_PZ_L.Item("NR_SYSTEM"), JK_Null(Pozycja_PZ_L.Item("Nr_rek"), "NULL"))

                                Else

                                    If _Form.Form_Status.Visible = False Then
                                        _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                        _Form.Form_Status.Show()
                                        _Form.Form_Status.Button_Zamknij.Enabled = True

                                    End If


                                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem towaru INDEKS = " & Replace(Replace(JK_Null(Pozycja_PZ_L.Item("INDEKS"), ""), "'", "''"), ",", ".") & "  pozycja NR_SYSTEM = " & Pozycja_PZ.Item("NR_SYSTEM") & " NR_REK=" & JK_Null(Pozycja_PZ_L.Item("NR_REK"), ""))

                                End If

                                ' Lets the form process messages between lines so the status bar
                                ' stays responsive during long imports.
                                Application.DoEvents()

                            Next

                            ' Fetches the numbering format and feeds its four OUTPUT values
                            ' directly into the confirmation in the same batch. The document
                            ' number is requested as '<auto>'.
                            Dim sql_1 As String = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" + vbCrLf
                            sql_1 = sql_1 + "exec JL_PobierzFormatNumeracji_Server " & _Form.pom_idfirmy & ", 1, " & id_typu & ", " & _Form.pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & vbCrLf


                            ' Passes the net sum (Double text with the comma replaced), the net
                            ' VAT summary from pom_tab_VAT and the operator mapped by
                            ' Oddaj_Handlowca. The note is NR_FK, a line break, then
                            ' Brak_KNT_Uwagi, with quotes doubled.
                            sql_1 = sql_1 + "exec  JL_ZatwierdzDokumentMagazynowy_Server " & id_powst_dokumentu & ", " & id_typu & ", 'PZ', " & DATA_MSS & "," & ID_Kontrahenta & "," & _Form.pom_IdMagazynu & ", 1, 0, " & Replace(suma_netto, ",", ".") & ", " & Module1.podsumuj_pozycje_do_pom_tab_VAT(pom_tab_VAT, "Netto") & ", null, '<auto>', @num_format, @okresnumeracji, @parametr1, @parametr2, " & _Form.pom_idfirmy & ", " & _Form.pom_IdMagazynu & ", 'Netto', 0, 0, 0, 0, 0, 0, 0, 0, " & _Form.pom_IdUzytkownika & ", " & Oddaj_Handlowca(JK_Null(Pozycja_PZ.Item("OPERATOR"), "")) & ", '" & Replace(JK_Null(Pozycja_PZ.Item("NR_FK"), "").ToString.Trim, "'", "''") & vbCrLf & Replace(Brak_KNT_Uwagi, "'", "''") & "', 0, '', 0, @errmsg OUTPUT " & vbCrLf
                            Brak_KNT_Uwagi = ""
                            ' Only documents that reach this point clear Brak_KNT_Uwagi. The "0"
                            ' key marks the call as a header confirmation rather than a line.
                            _Form.Tab_Wyk_Pol_Mes(sql_1, Pozycja_PZ.Item("NR_SYSTEM"), "0")
                        Else
                            If _Form.Form_Status.Visible = False Then

                                _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                _Form.Form_Status.Show()
                                _Form.Form_Status.Button_Zamknij.Enabled = True
                            End If


                            ' The header created for this document stays unconfirmed when it has
                            ' no JK_PZ_LIST lines; only the message is logged.
                            _Form.Form_Status.Dodaj_Opis("#CNie znalazłem pozycji _PZ_LIST dla NR_SYSTEM = " & Pozycja_PZ.Item("NR_SYSTEM"))
                        End If

                    End If

                End If


                ' Runs for every record, including skipped ones, so the counter always reaches the
                ' record number.
                _Form.Odswiez_Licznik("Import dokumentów PZ", rekord, licznikow)

            Next

            _Form.TSL_Status.Text = "Zakończono import dokumentów PZ (" & rekord & ")"
            _Form.TS_Lewy.Refresh()

        End If
    End Sub

End Module
