Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1.JK_Rejestry

''' <summary>
''' Imports sales invoices (_CO = "FK", documents FV) and retail receipts (_CO = "RS", documents PA)
''' from the _FK/_RS DBF files. Each header becomes one commercial document with its lines, confirmed
''' with automatic numbering; NR_FK is kept as its WYROZNIK, by which Module_KF finds it.
''' </summary>
Module ModuleFS_PA

    Sub Importuj_FS_PASQL(ByVal _CO As String, ByVal _Form As Form1)
        Dim sql As String = ""
        ' Parametry is the parameter collection of the shared command, so every query below clears
        ' it first and then adds only the @names it uses.
        Dim Parametry = Tabela_WykonajPolecenie_Baza_Command.Parameters

        ' A CommandTimeout of 0 lets a command run with no time limit, which the long SELECT INTO
        ' loads of DBF files need.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0

        ' The status bar shows the header file name, read from the registry key "Plik _FK.DBF" or
        ' "Plik _RS.DBF".
        _Form.TSL_Status.Text = "Wczytywanie pliku " + Rejestr_Odczytaj("Plik _" & _CO & ".DBF").ToString.Trim + "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' 'Ad Hoc Distributed Queries' is an advanced server option, so 'show advanced options'
        ' has to be enabled and applied first. Both must be in effect before the OPENROWSET loads
        ' below, which cannot run without them.
        sql = "exec sp_configure 'show advanced options', 1;" + vbCrLf
        sql = sql + "RECONFIGURE;" + vbCrLf
        sql = sql + "exec sp_configure 'Ad Hoc Distributed Queries', 1;" + vbCrLf
        sql = sql + "RECONFIGURE;" + vbCrLf
        Tabela_WykonajPolecenie(sql, False)

        ' There are three passes: the header file, its lines (_LIST) and its VAT rates (_VAT). For
        ' _CO = "FK" this builds the work tables JK_FK, JK_FK_LIST and JK_FK_VAT.
        For Each plik As String In New String() {"", "_LIST", "_VAT"}
            _Form.TSL_Status.Text = "Wczytywanie pliku " + Rejestr_Odczytaj("Plik _" & _CO & plik & ".DBF").ToString.Trim + "  ..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            sql = "SET ANSI_NULLS ON;" + vbCrLf
            sql = sql + "SET QUOTED_IDENTIFIER ON;" + vbCrLf
            ' An existing work table is dropped, so each import sees only the current DBF content
            ' and SELECT INTO does not fail on an existing name.
            sql = sql + "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_" & _CO & plik & "]') AND type in (N'U'))" + vbCrLf
            sql = sql + "drop table dbo.JK_" & _CO & plik & ";" + vbCrLf
            ' SELECT INTO creates the table with the DBF's own columns. The folder, the file name
            ' and the sort column all come from the registry, and the same "Sortowanie" key orders
            ' the header read below.
            sql = sql + "SELECT * into JK_" & _CO & plik & " FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" + Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim + "','SELECT * FROM " + Rejestr_Odczytaj("Plik _" & _CO & plik & ".DBF").ToString.Trim + " order by " + Rejestr_Odczytaj("Sortowanie").ToString.Trim + " ASC');" + vbCrLf
            Tabela_WykonajPolecenie(sql, False)
        Next

        Dim tab_FS As DataTable = Tabela_Select("*", "JK_" & _CO, "", Rejestr_Odczytaj("Sortowanie").ToString.Trim, False)

        If tab_FS.Rows.Count > 0 Then

            Dim licznikow As Integer = tab_FS.Rows.Count
            Dim rekord As Integer = 0

            _Form.TSL_Status.Text = "Import dokumentów " & _CO & " (0 z " & licznikow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            ' The company setting with id_pozycji 7 is passed, with its quotes doubled, as the
            ' last text argument when the document is confirmed.
            Dim Forma_Platnosci_pom As String = Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0).Item("wartosc")
            ' The document type is looked up by signature: "FV" for invoices (_CO = "FK") and "PA"
            ' for any other value, meaning receipts.
            Dim TypDokumentu_pom As Integer = Tabela_Select("id_typu", "dbo.typ_dokumentu_handlowego WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and sygnatura = '" & IIf(_CO = "FK", "FV", "PA") & "'", "", False).Rows(0).Item("id_typu")
            Dim IdOkrTotalu As Integer = 1
            ' The period id defaults to 1 and is replaced only when the current user has setting
            ' 200.
            Dim Tabela_Pol_Okr As DataTable = Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)
            If Tabela_Pol_Okr.Rows.Count > 0 Then IdOkrTotalu = Tabela_Pol_Okr.Rows(0).Item(0)
            ' The price type tells the confirm call which price was entered. Receipts carry gross
            ' prices and invoices carry net prices, matching the price split further down.
            Dim TypCeny As String = IIf(_CO = "RS", "Brutto", "Netto")

            For Each Pozycja_FS As DataRow In tab_FS.Rows
                Dim pom_tab_VAT As New ArrayList
                rekord = rekord + 1

                ' In demo mode the loop stops when rekord reaches 51, so at most 50 headers are
                ' imported.
                If _Form.demo Then
                    If rekord > 50 Then
                        JK_Biblioteka_1.Module_JK_Update.JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów " & _CO & " (" & rekord & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If

                _Form.TSL_Status.Text = "Import dokumentów " & _CO & " (" & rekord & " z " & licznikow & ")..."
                _Form.TS_Lewy.Refresh()

                ' The third argument is True only for receipts. A result of 0 means no contractor
                ' was found.
                Dim ID_Kontrahenta As Integer = _Form.oddaj_Kontrahenta(JK_Null(Pozycja_FS.Item("INDEKS_KON"), ""), Pozycja_FS.Item("NR_SYSTEM"), _CO = "RS")

                ' When Brak_KNT is raised, the payer, address and remark fields become the notes
                ' text later sent as @UWAGI. The flag is lowered so the next header does not
                ' rebuild the text unless it is raised again.
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = Pozycja_FS.Item("PLATNIK") & vbCrLf & Pozycja_FS.Item("ADRES1") & vbCrLf & Pozycja_FS.Item("ADRES2") & vbCrLf & Pozycja_FS.Item("UWAGI") & vbCrLf & Pozycja_FS.Item("UWAGI1")
                    Brak_KNT = False
                End If

                ' A header without a contractor is skipped with a "#C" line, shown in red by
                ' Form_Status. A new status window is created only when none is visible, so all
                ' messages of one run collect in the same window while it stays open.
                If ID_Kontrahenta = 0 Then

                    If _Form.Form_Status.Visible = False Then
                        _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If

                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem kontrahenta = " & JK_Null(Pozycja_FS.Item("INDEKS_KON"), "") & "   NR_SYSTEM=" & Pozycja_FS.Item("NR_SYSTEM"))
                Else

                    ' Both date values use the DBF date shifted back two days as an OLE Automation
                    ' day count plus the fixed constant. The payment due date first adds termin
                    ' days, so termin 14 puts it 14 days after the posting value, and an empty
                    ' termin makes the two equal.
                    Dim DataPrzeksiegowania_pom As Double = CDate(Pozycja_FS.Item("data")).AddDays(-2).ToOADate + 36163
                    Dim DataTerminuPlatnosci_pom As Double = CDate(Pozycja_FS.Item("data")).AddDays(JK_Null(Pozycja_FS.Item("termin"), 0)).AddDays(-2).ToOADate + 36163
                    ' Payment is "gotówka" only when PLAT_BIEZ is filled and SPOS_ZAP is empty.
                    ' For example, PLAT_BIEZ "T" with SPOS_ZAP "K" gives "przelew", as does an
                    ' empty PLAT_BIEZ.
                    Dim Forma_Platnosci_pom2 As String = IIf(JK_Null(Pozycja_FS.Item("PLAT_BIEZ"), "").ToString.Trim <> "" And JK_Null(Pozycja_FS.Item("SPOS_ZAP"), "").ToString.Trim = "", "gotówka", "przelew")

                    Parametry.Clear()
                    ' NR_FK is passed as a parameter, with commas turned into dots and spaces
                    ' trimmed.
                    Parametry.AddWithValue("@WYROZNIK", JK_Null(Pozycja_FS.Item("NR_FK"), "").ToString.Replace(",", ".").Trim)
                    sql = "Declare @id_dok_handlowego numeric" & vbCrLf
                    ' This step creates the header only and returns its id through the OUTPUT
                    ' variable, which the next line selects so the reader can return it as a row.
                    sql = sql + "exec JL_DodajDokumentHandlowy_Server " & _Form.pom_idfirmy & ", " & _Form.pom_IdMagazynu & ", " & TypDokumentu_pom & ", " & DataPrzeksiegowania_pom & ", " & ID_Kontrahenta & ", " & _Form.pom_IdUzytkownika & ", @WYROZNIK, @id_dok_handlowego OUTPUT" & vbCrLf
                    sql = sql + "select  @id_dok_handlowego as id_dok_handlowego" & vbCrLf

                    Dim tabela_wynik As DataTable = Tabela_WykonajPolecenie_ExecuteReader(sql, False)
                    ' When the reader returns Nothing, the header is skipped without a status
                    ' message.
                    If Not (IsNothing(tabela_wynik) = True) Then

                        Dim id_dok_handlowego As Integer = tabela_wynik.Rows(0).Item("id_dok_handlowego")

                        Parametry.Clear()
                        Parametry.AddWithValue("@NR_SYSTEM", Pozycja_FS.Item("NR_SYSTEM"))
                        ' Lines belong to a header through the same NR_SYSTEM value.
                        Dim tab_FS_L As DataTable = Tabela_Select("*", "JK_" & _CO & "_LIST", "NR_SYSTEM = @NR_SYSTEM", "", False)

                        If tab_FS_L.Rows.Count > 0 Then
                            Dim suma_netto As Double = 0

                            For Each Pozycja_FS_L As DataRow In tab_FS_L.Rows

                                _Form.TSL_Status.Text = "Import dokumentów " & _CO & " (" & rekord & " z " & licznikow & ") pozycja towarowa " + Replace(JK_Null(Pozycja_FS_L.Item("INDEKS"), ""), ",", ".")
                                _Form.TS_Lewy.Refresh()

                                Parametry.Clear()
                                Parametry.AddWithValue("@INDEKS", Replace(JK_Null(Pozycja_FS_L.Item("INDEKS"), ""), ",", "."))
                                ' The article is matched by catalog index, with commas turned into
                                ' dots, within the current warehouse only. When several rows
                                ' match, the first one is used.
                                Dim tab_ID As DataTable = Tabela_Select(" a.id_artykulu as IdArtykulu ", "ARTYKUL AS a INNER JOIN JEDNOSTKA AS j ON a.ID_JEDNOSTKI = j.ID_JEDNOSTKI", "isnull(a.INDEKS_KATALOGOWY,'') = @INDEKS and ID_MAGAZYNU = " & _Form.pom_IdMagazynu, "", False)

                                If tab_ID.Rows.Count > 0 Then

                                    Dim temp_VAT As String = ""
                                    ' An empty VAT on the line falls back to the first _VAT row
                                    ' with the header's NR_SYSTEM. Commas are turned into dots
                                    ' only in that fallback value.
                                    If JK_Null(Pozycja_FS_L.Item("VAT"), "") = "" Then
                                        Parametry.Clear()
                                        Parametry.AddWithValue("@NR_SYSTEM", Pozycja_FS.Item("NR_SYSTEM"))
                                        Dim proba_VAT As DataTable = Tabela_Select("VAT", "JK_" & _CO & "_VAT", "NR_SYSTEM = @NR_SYSTEM", "", False)
                                        If proba_VAT.Rows.Count > 0 Then
                                            temp_VAT = Replace(JK_Null(proba_VAT.Rows(0).Item("vat"), ""), ",", ".")
                                        End If
                                    Else
                                        temp_VAT = Pozycja_FS_L.Item("VAT")
                                    End If

                                    ' A rate that is still empty is reported with a "#P" line,
                                    ' shown in orange, and the line is then entered at rate 0.
                                    If temp_VAT = "" Then
                                        If _Form.Form_Status.Visible = False Then
                                            _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                            _Form.Form_Status.Show()
                                            _Form.Form_Status.Button_Zamknij.Enabled = True
                                        End If

                                        _Form.Form_Status.Dodaj_Opis("#PBrak stawki VAT dla towaru  : " + Replace(JK_Null(Pozycja_FS_L.Item("INDEKS"), ""), ",", ".") + " ustawiam stawkę '0'!" & "  pozycja NR_SYSTEM = " & Pozycja_FS.Item("NR_SYSTEM") & " NR_REK=" & JK_Null(Pozycja_FS_L.Item("NR_REK"), ""))
                                    End If

                                    ' "ZW", "WN" and an empty rate all become 0; any other text is
                                    ' converted to a whole number, so "23" gives 23.
                                    Dim do_dodania_vat As Integer = IIf(temp_VAT = "ZW" Or temp_VAT = "WN" Or temp_VAT = "", 0, temp_VAT)

                                    ' paragon (RS): CENA_SPRZ jest ceną brutto
                                    Dim Cena_Netto_pom As Double = IIf(_CO = "RS", Math.Round(Pozycja_FS_L.Item("CENA_SPRZ") / (1 + do_dodania_vat / 100), 2), Pozycja_FS_L.Item("CENA_SPRZ"))
                                    ' CENA_SPRZ is split by document kind. For a receipt with
                                    ' CENA_SPRZ 123.00 and rate 23, net is Round(123 / 1.23, 2) =
                                    ' 100.00 and gross stays 123.00. For an invoice with CENA_SPRZ
                                    ' 100.00, net stays 100.00 and gross is Round(100 × 1.23, 2) =
                                    ' 123.00.
                                    Dim Cena_Brutto_pom As Double = IIf(_CO = "RS", Pozycja_FS_L.Item("CENA_SPRZ"), Math.Round(Pozycja_FS_L.Item("CENA_SPRZ") * (1 + do_dodania_vat / 100), 2))
                                    ' The net total uses rounded unit prices times quantity;
                                    ' 100.00 × 3 adds 300.
                                    suma_netto = suma_netto + (Cena_Netto_pom * Pozycja_FS_L.Item("ilosc"))
                                    ' The VAT list receives the raw line value (gross for RS, net
                                    ' for FK) together with its rate.
                                    ' podsumuj_pozycje_do_pom_tab_VAT later turns that list into
                                    ' arguments of the confirm call.
                                    Module1.dodaj_pozycje_do_pom_tab_VAT(pom_tab_VAT, Pozycja_FS_L.Item("CENA_SPRZ") * Pozycja_FS_L.Item("ilosc"), do_dodania_vat)

                                    Parametry.Clear()
                                    Parametry.AddWithValue("@ID_ARTYKULU", tab_ID.Rows(0).Item("IdArtykulu"))
                                    Parametry.AddWithValue("@JEDNOSTKA", Replace(JK_Null(Pozycja_FS_L.Item("NAZWA_J_M"), ""), ",", "."))
                                    Parametry.AddWithValue("@ILOSC", Pozycja_FS_L.Item("ilosc"))
                                    Parametry.AddWithValue("@KOD_VAT", CStr(do_dodania_vat))
                                    Parametry.AddWithValue("@CENA_NETTO", Cena_Netto_pom)
                                    Parametry.AddWithValue("@CENA_BRUTTO", Cena_Brutto_pom)
                                    ' The line is tied to the commercial document id. The
                                    ' conversion factor is fixed at 1, and the currency prices
                                    ' repeat the base prices.
                                    sql = "insert into POZYCJA_DOKUMENTU_MAGAZYNOWEGO (ID_DOK_HANDLOWEGO, ID_ARTYKULU, JEDNOSTKA, PRZELICZNIK, ILOSC, KOD_VAT, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL) values (" & id_dok_handlowego & ", @ID_ARTYKULU, @JEDNOSTKA, 1, @ILOSC, @KOD_VAT, @CENA_NETTO, @CENA_BRUTTO, @CENA_NETTO, @CENA_BRUTTO)"
                                    ' The line's NR_SYSTEM and Nr_rek (the text "NULL" when
                                    ' missing) go along with the statement.
                                    _Form.Tab_Wyk_Pol_Mes(sql, Pozycja_FS_L.Item("NR_SYSTEM"), JK_Null(Pozycja_FS_L.Item("Nr_rek"), "NULL"))

                                Else

                                    If _Form.Form_Status.Visible = False Then
                                        _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                        _Form.Form_Status.Show()
                                        _Form.Form_Status.Button_Zamknij.Enabled = True
                                    End If

                                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem towaru INDEKS = " & Replace(JK_Null(Pozycja_FS_L.Item("INDEKS"), ""), ",", ".") & "  pozycja NR_SYSTEM = " & Pozycja_FS.Item("NR_SYSTEM") & " NR_REK=" & JK_Null(Pozycja_FS_L.Item("NR_REK"), ""))

                                End If

                                ' DoEvents lets the status bar and status window repaint during
                                ' long imports.
                                Application.DoEvents()

                            Next

                            Parametry.Clear()
                            Parametry.AddWithValue("@UWAGI", Brak_KNT_Uwagi)
                            Parametry.AddWithValue("@WALUTA", JK_Null(Pozycja_FS.Item("WALUTA"), "").ToString.Trim)
                            ' The exchange rate is 1 whenever WALUTA is empty. Otherwise kurs is
                            ' used, or 1 if kurs is missing.
                            Parametry.AddWithValue("@KURS", IIf(JK_Null(Pozycja_FS.Item("WALUTA"), "").ToString.Trim = "", 1, JK_Null(Pozycja_FS.Item("kurs"), 1)))
                            sql = "declare @num_format varchar(50), @num_okresnumeracji tinyint, @num_auto TinyInt, @num_niezalezna TinyInt" & vbCrLf
                            ' The numbering format for this type and warehouse is fetched into
                            ' variables that the confirm call on the next line consumes, so the
                            ' two EXECs must stay in one batch and in this order.
                            sql = sql + "EXEC dbo.JL_PobierzFormatNumeracji_Server " & _Form.pom_idfirmy & ",4," & TypDokumentu_pom & "," & _Form.pom_IdMagazynu & ",@num_format OUTPUT,@num_okresnumeracji OUTPUT,@num_auto OUTPUT,@num_niezalezna OUTPUT" & vbCrLf
                            ' Arguments are positional: the posting date fills three date slots
                            ' and the due date its own slot. suma_netto gets its comma turned into
                            ' a dot so the SQL literal stays valid under a comma-decimal culture,
                            ' and the currency flag is 1 only when WALUTA is filled.
                            sql = sql + "EXEC dbo.JL_ZatwierdzDokumentHandlowy_Server " & id_dok_handlowego & "," & TypDokumentu_pom & ",'',  @num_format,@num_okresnumeracji,@num_auto,@num_niezalezna," & _Form.pom_idfirmy & "," & _Form.pom_IdMagazynu & ",'" & Forma_Platnosci_pom2 & "','" & Replace(Forma_Platnosci_pom, "'", "''") & "'," & DataPrzeksiegowania_pom & "," & DataPrzeksiegowania_pom & "," & DataPrzeksiegowania_pom & "," & ID_Kontrahenta & "," & ID_Kontrahenta & ",'', @UWAGI,0,2," & DataTerminuPlatnosci_pom & ",0,0,0," & Replace(suma_netto, ",", ".") & ",2," & Module1.podsumuj_pozycje_do_pom_tab_VAT(pom_tab_VAT, _CO) & "," & IIf(JK_Null(Pozycja_FS.Item("WALUTA"), "").ToString.Trim = "", 0, 1) & ",@WALUTA,@KURS," & DataPrzeksiegowania_pom & ",0,0, 's', '" & TypCeny & "', 'FIFO',0,0,0," & IdOkrTotalu & "," & Oddaj_Handlowca(JK_Null(Pozycja_FS.Item("OPERATOR"), "")) & ",0,0,0,1,0,0,0" & vbCrLf
                            ' Header-level statements pass "0" as the record number.
                            _Form.Tab_Wyk_Pol_Mes(sql, Pozycja_FS.Item("NR_SYSTEM"), "0")

                            ' For documents without a currency symbol, the currency totals are
                            ' zeroed. This runs after confirmation so it is the last write to
                            ' those columns.
                            sql = "update DOKUMENT_HANDLOWY set  WARTOSC_NETTO_WAL=0, WARTOSC_BRUTTO_WAL=0 where LTRIM(RTRIM(SYM_WAL))='' and ID_DOKUMENTU_HANDLOWEGO=" & id_dok_handlowego
                            _Form.Tab_Wyk_Pol_Mes(sql, Pozycja_FS.Item("NR_SYSTEM"), "0")
                        Else
                            If _Form.Form_Status.Visible = False Then
                                _Form.Form_Status = New JK_Biblioteka_1.Form_Status
                                _Form.Form_Status.Show()
                                _Form.Form_Status.Button_Zamknij.Enabled = True
                            End If

                            ' Without lines, the header created above keeps its lines empty and is
                            ' not confirmed here.
                            _Form.Form_Status.Dodaj_Opis("#CNie znalazłem pozycji _" & _CO & "_LIST dla NR_SYSTEM = " & Pozycja_FS.Item("NR_SYSTEM"))
                        End If
                    End If
                    ' The parameters are cleared after each header so the next one starts from an
                    ' empty collection.
                    Parametry.Clear()

                End If

                _Form.Odswiez_Licznik("Import dokumentów " & _CO, rekord, licznikow)

            Next

            ' rekord counts the headers processed; after a demo stop it shows 51.
            _Form.TSL_Status.Text = "Zakończono import dokumentów " & _CO & " (" & rekord & ")"
            _Form.TS_Lewy.Refresh()

        End If
    End Sub

End Module
