' Imports order documents from dBASE files into SQL Server, once for the OF file pair and once for
' the ZK file pair. Each import first copies the header file and its line file into staging tables
' through OPENROWSET. It then walks the headers in the configured sort order and resolves the
' customer for each one. For each resolved header it creates an order through a stored procedure,
' adds one position per matched article, and then fetches a numbering format and confirms the
' order in a single batch. Unknown customers, unknown articles and missing VAT rates are written
' to a status window that is created when first needed, while Liczba_SQL supplies
' culture-independent numbers for the generated SQL.
Imports JK_Biblioteka_1
Imports System.Globalization
Module Module_OF_ZK
    ''' <summary>
    ''' Public flag shared with code outside this module. Right after each customer lookup, both
    ''' import loops clear it together with Brak_KNT_Uwagi when it is True, so a value raised while
    ''' resolving one document is not seen while handling the next one.
    ''' </summary>
    Public Brak_KNT As Boolean = False
    ''' <summary>
    ''' Text that goes with Brak_KNT; it is emptied whenever the import loops reset the flag.
    ''' </summary>
    Public Brak_KNT_Uwagi As String = ""

    ''' <summary>
    ''' Turns a number held as Object into text that SQL Server parses as a numeric literal. The
    ''' value is read with the current culture and written with the invariant culture, so the
    ''' separator is a dot and no grouping appears. For example, under a culture with a comma
    ''' separator the string "12,5" becomes 12.5 and comes back as "12.5". A DBNull argument makes
    ''' Convert.ToDecimal throw InvalidCastException, so callers must pass a non-null field.
    ''' </summary>
    Private Function Liczba_SQL(ByVal wartosc As Object) As String
        Return Convert.ToDecimal(wartosc, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
    End Function


    ''' <summary>
    ''' Imports the OF header file and its line file, creating and confirming one order per header
    ''' row that has a known customer and at least one line row. Progress is shown in TSL_Status and
    ''' per-document problems go to _Form.Form_Status. When the staged header table is empty, the
    ''' method ends after building the staging tables.
    ''' </summary>
    Public Sub Importuj_OF(ByVal _Form As Form1)
        Dim DV_OF As DataTable

        Dim sSQL As String = ""

        ' In ADO.NET a CommandTimeout of 0 means waiting without a limit, so the long OPENROWSET
        ' copies below are not cut off.
        Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0
        ' Each Refresh on TS_Lewy makes the new status text paint at once, because the work below
        ' holds the calling thread until it finishes.
        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _OF.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' OPENROWSET with an ad hoc provider string is accepted only while the server option 'Ad
        ' Hoc Distributed Queries' is on. That option can be changed only after 'show advanced
        ' options' is set, and each sp_configure needs its RECONFIGURE to take effect. Changing
        ' these options needs server-level permission for the login in use.
        sSQL = "exec sp_configure 'show advanced options', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        sSQL = sSQL & "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' Rebuilds the staging table JK_OF from scratch: an existing user table of that name is
        ' dropped, then SELECT INTO creates it with the columns the dBASE driver reports. The
        ' directory, file name and ORDER BY column are settings read through Rejestr_Odczytaj and
        ' pasted into the quoted provider query, so they must not contain a single quote.
        sSQL = "SET ANSI_NULLS ON;" & vbCrLf
        sSQL = sSQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        sSQL = sSQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_OF]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_OF;" & vbCrLf
        sSQL = sSQL & ("SELECT * into JK_OF FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _OF.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf)
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' Same rebuild for the line table JK_OF_LIST, sorted by the same setting. It is read below
        ' only when line items are not taken straight from the DBF file.
        sSQL = "SET ANSI_NULLS ON;" & vbCrLf
        sSQL = sSQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        sSQL = sSQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_OF_LIST]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_OF_LIST;" & vbCrLf
        sSQL = sSQL & ("SELECT * into JK_OF_LIST FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _OF_LIST.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf)
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' Reads the staged headers back ordered by the Sortowanie setting, which fixes the order
        ' in which orders are created and confirmed.
        DV_OF = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("*", "JK_OF", "", JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim, False)
        If DV_OF.Rows.Count > 0 Then
            Dim iloscDokumentow As Integer = DV_OF.Rows.Count
            Dim IdKtr As Integer = 0
            Dim nrKolejny As Integer = 0
            _Form.TSL_Status.Text = "Import dokumentów OF (0 z " & iloscDokumentow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            Dim DV_Opiekun As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika, "", False)
            Dim Id_pracownika As Integer = 0
            If DV_Opiekun.Rows.Count > 0 Then Id_pracownika = DV_Opiekun.Rows(0)("id_pracownika")
            ' Rows(0) needs a row with id_pozycji 7 for the current firm; without one,
            ' IndexOutOfRangeException stops the import before any document is handled.
            Dim Forma_Platnosci_pom As String = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0)("wartosc")


            ' Both imports confirm their orders with this 'ZO' document type of the current firm.
            ' Rows(0) makes such a type a precondition, and with none the import stops with an
            ' exception.
            Dim DV_IdTypuDokumentu As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("id_typu", "typ_dokumentu_magazynowego", "sygnatura = 'ZO' and ID_FIRMY = " & _Form.pom_idfirmy, "", False)
            Dim Id_Typu_Dokument_ZO As Integer = DV_IdTypuDokumentu.Rows(0)("id_typu")
            Dim DV_Pol_Okr As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)
            Dim IdOkrTotalu As Integer = 1
            If DV_Pol_Okr.Rows.Count > 0 Then IdOkrTotalu = DV_Pol_Okr.Rows(0)(0)
            Dim pom_RodzajCeny As String = "Brutto"
            Dim pom_RodzCeny As Integer = 0

            ' Each header row is one document. nrKolejny counts every row visited, including rows
            ' skipped for errors, and drives both the status text and the demo cut-off.
            For Each R_ZO As DataRow In DV_OF.Rows
                nrKolejny = nrKolejny + 1
                ' In demo mode only 50 documents are processed. The counter is increased before
                ' this check, so the 51st row calls JK_Czy_Demo and leaves the loop, and the final
                ' status then reports 51.
                If _Form.demo = True Then
                    If nrKolejny > 50 Then
                        Module_JK_Update.JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów OF (" & nrKolejny & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                _Form.TSL_Status.Text = "Import dokumentów OF (" & nrKolejny & " z " & iloscDokumentow & ")..."
                _Form.TS_Lewy.Refresh()
                ' Resolves the customer from INDEKS_KON (a null is read as empty) and NR_SYSTEM. A
                ' result of 0 is treated below as not found.
                IdKtr = _Form.oddaj_Kontrahenta(Module_JK_Funkcje.JK_Null(R_ZO("INDEKS_KON"), ""), R_ZO("NR_SYSTEM"), False)
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = ""
                    Brak_KNT = False
                End If
                If IdKtr = 0 Then
                    ' A hidden status window is replaced by a new instance rather than shown
                    ' again, so after the user closes it only messages from this point on appear.
                    ' Enabling Button_Zamknij lets the user close it while the import continues.
                    If _Form.Form_Status.Visible = False Then
                        _Form.Form_Status = New Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If
                    ' A document without a customer gets only this message; no order header is
                    ' created and the loop goes on to the progress update.
                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem kontrahenta = " & Module_JK_Funkcje.JK_Null(R_ZO("INDEKS_KON"), "") & "   NR_SYSTEM=" & R_ZO("NR_SYSTEM"))
                Else
                    ' The document date is moved back two days, turned into an OLE Automation day
                    ' count (a Double) and raised by the fixed offset 36163. This number is the
                    ' date form passed to every stored procedure and to Oddaj_Kurs for this
                    ' document; for example, a shifted date whose ToOADate is 40000 yields 76163.
                    ' A date without a time part gives a whole number, which concatenates into SQL
                    ' without a separator. CDate throws if the field is DBNull or not a date.
                    Dim pom_Data As Date = CDate(R_ZO("data")).AddDays(-2)
                    Dim DataInt As Double = pom_Data.ToOADate + 36163
                    ' Creates the order header and returns its id in one batch. The id comes back
                    ' through the OUTPUT variable, and the trailing SELECT turns it into a result
                    ' row that Tabela_WykonajPolecenie_ExecuteReader returns as a table. The
                    ' header is created with 'Netto' and with 10 as the seventh argument, where
                    ' the ZK import passes 0.
                    sSQL = "Declare @Id_zamowienia numeric" & vbCrLf
                    sSQL = sSQL & "exec RM_DodajZamowienie_Server " & _Form.pom_idfirmy & "," & IdKtr & "," & _Form.pom_IdMagazynu & ",1," & DataInt & "," & _Form.pom_IdUzytkownika & ",10,'Netto',1 , @Id_zamowienia OUTPUT" & vbCrLf
                    sSQL = sSQL & "select  @Id_zamowienia as Id_zamowienia" & vbCrLf
                    Dim DV_IdZamowienia As DataTable = Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader(sSQL, False)
                    ' When the reader call returns Nothing, the document is skipped without a
                    ' status message. A returned table with no rows would instead throw on
                    ' Rows(0).
                    If Not IsNothing(DV_IdZamowienia) Then
                        Dim Id_ZK As Integer = DV_IdZamowienia.Rows(0).Item("Id_zamowienia")
                        Dim Dv_zamowienie_LIST As DataTable
                        ' Chooses the source of line items. The setting is compared after ToUpper,
                        ' so "tak" or "Tak" selects reading the DBF file directly through
                        ' Tabela_Select_DBFIV; any other value, including one with surrounding
                        ' spaces, uses the JK_OF_LIST staging table. Either way, lines are matched
                        ' to the header by NR_SYSTEM written through Liczba_SQL.
                        If JK_Rejestry.Rejestr_Odczytaj("Dane z DBF <Tak/Nie>").ToString.ToUpper = "TAK" Then
                            Dv_zamowienie_LIST = Module_JK_Tabele.Tabela_Select_DBFIV("*", JK_Rejestry.Rejestr_Odczytaj("Plik _OF_LIST.DBF").ToString.Trim, " NR_SYSTEM = " & Liczba_SQL(R_ZO("NR_SYSTEM")), "", JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim)
                        Else
                            Dv_zamowienie_LIST = Module_JK_Tabele.Tabela_Select("*", "JK_OF_LIST", " NR_SYSTEM = " & Liczba_SQL(R_ZO("NR_SYSTEM")), "", False)
                        End If
                        ' With no line rows, only a message is written below, and the header
                        ' created above is not confirmed.
                        If Dv_zamowienie_LIST.Rows.Count > 0 Then
                            Dim suma_Netto As Double = 0.0
                            Dim suma_Brutto As Double = 0.0
                            For Each r_ZO_LIST As DataRow In Dv_zamowienie_LIST.Rows
                                Dim ArrayList_VAT As New ArrayList
                                ' In the status text and in the article lookup, the index has
                                ' apostrophes doubled and commas turned into dots, so an index
                                ' written A,1 is searched for as A.1.
                                _Form.TSL_Status.Text = "Import dokumentów OF (" & nrKolejny & " z " & iloscDokumentow & ") pozycja towarowa " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".")
                                _Form.TS_Lewy.Refresh()
                                ' An article matches when its catalogue index equals the adjusted
                                ' INDEKS (a null catalogue index compares as an empty string)
                                ' within the current warehouse. The inner join keeps only articles
                                ' whose unit row exists, and when several match, the first
                                ' returned row is used.
                                Dim DV_Towar As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select(" a.id_artykulu as IdArtykulu ", "ARTYKUL AS a INNER JOIN JEDNOSTKA AS j ON a.ID_JEDNOSTKI = j.ID_JEDNOSTKI", "isnull(a.INDEKS_KATALOGOWY,'') = '" & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & "' and ID_MAGAZYNU = " & _Form.pom_IdMagazynu, "", False)
                                If DV_Towar.Rows.Count > 0 Then
                                    Dim IdArt As Object = DV_Towar.Rows(0)("IdArtykulu")
                                    Dim pom_cen_zakupu As String
                                    Dim pom_cen_ewid As String
                                    ' When the header has a currency, the purchase price is the
                                    ' line price converted with Oddaj_Kurs for the document's date
                                    ' number and rounded to 2 places away from zero, while the
                                    ' register price stays in the original currency. Without a
                                    ' currency, both are the unconverted price. For example, price
                                    ' 10 at rate 4.2 gives purchase price 42 and register price
                                    ' 10.
                                    If (Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), "")) <> "" Then
                                        ' VB turns the Math.Round result into a string using the
                                        ' current culture, and the comma is then replaced so SQL
                                        ' receives a dot. For example, 12.35 printed as "12,35"
                                        ' becomes "12.35".
                                        pom_cen_zakupu = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), ""), DataInt), 2, MidpointRounding.AwayFromZero), ",", ".")
                                        pom_cen_ewid = Liczba_SQL(r_ZO_LIST("CENA_SPRZ"))
                                        suma_Netto = suma_Netto + r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc")
                                    Else
                                        pom_cen_zakupu = Liczba_SQL(r_ZO_LIST("CENA_SPRZ"))
                                        pom_cen_ewid = pom_cen_zakupu
                                        suma_Netto = suma_Netto + r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc")
                                    End If

                                    ' A missing VAT field is reported here and treated as rate 0
                                    ' below.
                                    Dim pom_Wartosc_Vat As String = ""
                                    pom_Wartosc_Vat = Module_JK_Funkcje.JK_Null(r_ZO_LIST("VAT"), "")
                                    If pom_Wartosc_Vat = "" Then
                                        If _Form.Form_Status.Visible = False Then
                                            _Form.Form_Status = New Form_Status
                                            _Form.Form_Status.Show()
                                            _Form.Form_Status.Button_Zamknij.Enabled = True
                                        End If
                                        _Form.Form_Status.Dodaj_Opis("#PBrak stawki VAT dla towaru  : " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & " ustawiam stawkę '0'!" & "  pozycja NR_SYSTEM = " & R_ZO("NR_SYSTEM"))
                                    End If
                                    ' "ZW", "WN" and an empty value map to 0. Any other text is
                                    ' converted to Integer on assignment, so "23" gives 23, and
                                    ' text that is not a number throws InvalidCastException.
                                    Dim Stawka_Vat As Integer = IIf(pom_Wartosc_Vat = "ZW" Or pom_Wartosc_Vat = "WN" Or pom_Wartosc_Vat = "", 0, pom_Wartosc_Vat)

                                    ' Gross prices are the net price times (1 + rate/100), where /
                                    ' on two Integers yields a Double, rounded to 2 places with
                                    ' Math.Round's default to-even rule. For example, price 10 at
                                    ' 23% gives 12.3. With a currency at rate 4.2, the warehouse
                                    ' price is Round(42 × 1.23, 2) = 51.66, while the sale price
                                    ' stays in the currency at 12.3.
                                    Dim pom_CenaMag As String = 0
                                    Dim pom_CenaSpr As String = 0
                                    If (Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), "")) <> "" Then
                                        pom_CenaMag = Replace(Math.Round((Math.Round(r_ZO_LIST("CENA_SPRZ") * Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), ""), DataInt), 2, MidpointRounding.AwayFromZero)) * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        pom_CenaSpr = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        suma_Brutto = suma_Brutto + (Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2) * r_ZO_LIST("ilosc"))
                                    Else
                                        pom_CenaMag = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        pom_CenaSpr = pom_CenaMag
                                        suma_Brutto = suma_Brutto + (Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2) * r_ZO_LIST("ilosc"))
                                    End If

                                    ' Passes the line's net value (price times quantity) and its
                                    ' rate to dodaj_pozycje_do_pom_tab_VAT, together with the list
                                    ' created for this line.
                                    dodaj_pozycje_do_pom_tab_VAT(ArrayList_VAT, r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc"), Stawka_Vat)
                                    ' The quantity goes through Liczba_SQL and is passed three
                                    ' times to the position procedure. The unit name has commas
                                    ' turned into dots here and apostrophes doubled in the
                                    ' statement.
                                    Dim Ilosc As String = Liczba_SQL(r_ZO_LIST("ilosc"))
                                    Dim NazwaJM As String = Replace(r_ZO_LIST("NAZWA_J_M"), ",", ".")
                                    sSQL = ""
                                    ' Adds one position to order Id_ZK with the article, the rate
                                    ' as a quoted string, the quantity, and the four prices in the
                                    ' order purchase, warehouse, register, sale. It also passes
                                    ' the unit name and the line's uwagi text, with commas turned
                                    ' into dots and apostrophes doubled. Tab_Wyk_Pol_Mes runs it
                                    ' with the line's NR_SYSTEM and "NULL".
                                    sSQL = sSQL & "exec  RM_DodajPozycjeZamowienia_Server 0," & Id_ZK & "," & IdArt & ",'" & Stawka_Vat & "'," & Ilosc & ",0," & Ilosc & "," & Ilosc & "," & pom_cen_zakupu & "," & pom_CenaMag & "," & pom_cen_ewid & ", " & pom_CenaSpr & ",1,'" & Replace(NazwaJM, "'", "''") & "',0,'" & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("uwagi"), ""), ",", "."), "'", "''") & "',0,10,0,0" & vbCrLf
                                    _Form.Tab_Wyk_Pol_Mes(sSQL, r_ZO_LIST("NR_SYSTEM"), "NULL")
                                Else
                                    If _Form.Form_Status.Visible = False Then
                                        _Form.Form_Status = New Form_Status
                                        _Form.Form_Status.Show()
                                        _Form.Form_Status.Button_Zamknij.Enabled = True
                                    End If
                                    ' A line whose article is not found is reported and skipped,
                                    ' and the order is still confirmed later with the positions
                                    ' that were added.
                                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem towaru INDEKS = >> " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & " << pozycja NR_SYSTEM = " & R_ZO("NR_SYSTEM"))
                                End If
                                ' Lets the window process pending messages between lines so the
                                ' status text and status window stay responsive. Event handlers
                                ' can run at this point while the import is still in progress.
                                Application.DoEvents()
                            Next
                            ' The alert date from DATA_ALERT gets the same two-day shift and
                            ' offset as the document date, and CDate throws on a null value.
                            Dim pom_Data_Alert As Date = CDate(R_ZO("DATA_ALERT")).AddDays(-2)
                            Dim DataAlert_Int As Double = pom_Data_Alert.ToOADate + 36163

                            'Pobieraneie Formatu numeracji
                            sSQL = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & vbCrLf
                            ' The numbering format and the confirmation run in one batch so that
                            ' the OUTPUT variables declared at its start, filled by
                            ' JL_PobierzFormatNumeracji_Server, go straight into
                            ' RM_ZatwierdzZamowienie_Server. Sending them as separate commands
                            ' would lose those variables.
                            sSQL = sSQL & "exec JL_PobierzFormatNumeracji_Server " & _Form.pom_idfirmy & ", 2, " & Id_Typu_Dokument_ZO & ", " & _Form.pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & vbCrLf
                            ' OPIS1 to OPIS10 are joined with line breaks below, with nulls
                            ' counted as empty, so ten empty fields still give nine line breaks.
                            Dim pom_Uwagi As String = ""
                            'OPIS1
                            'OPIS2
                            'OPIS3
                            'OPIS4
                            'OPIS5
                            'OPIS6
                            'OPIS7
                            'OPIS8
                            'OPIS9
                            'OPIS10
                            pom_Uwagi = Module_JK_Funkcje.JK_Null(R_ZO("OPIS1"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS2"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS3"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS4"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS5"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS6"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS7"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS8"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS9"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZO("OPIS10"), "")
                            ' Confirms the order with the '<auto>' number, the document and alert
                            ' date numbers, NR_OF as quoted text and the value Oddaj_Handlowca
                            ' returns for OPERATOR. With a currency it passes the rate (comma
                            ' turned into a dot), the date number, the code and 1; without one it
                            ' passes 1, 0, an empty code and 0. IIf evaluates both arms, so
                            ' Oddaj_Kurs is called even for an empty code. UWAGI1 and UWAGI2 form
                            ' one literal split by a line break, followed by the joined OPIS text.
                            sSQL = sSQL & "exec RM_ZatwierdzZamowienie_Server " & Id_ZK & "," & IdKtr & "," & Id_Typu_Dokument_ZO & ",'<auto>', @num_format ,@okresnumeracji,@parametr1,@parametr2,0," & _Form.pom_idfirmy & "," & _Form.pom_IdMagazynu & "," & DataInt & "," & DataAlert_Int & ",0,1,1,'" & Replace(Module_JK_Funkcje.JK_Null(R_ZO("NR_OF"), ""), "'", "''") & "',1," & Oddaj_Handlowca(Module_JK_Funkcje.JK_Null(R_ZO("OPERATOR"), "")) & "," & Replace(IIf(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), "") <> "", Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), ""), DataInt), 1), ",", ".") & "," & IIf(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), "") <> "", DataInt, 0) & ",'" & Replace(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), ""), "'", "''") & "'," & IIf(Module_JK_Funkcje.JK_Null(R_ZO("WALUTA"), "") <> "", 1, 0) & ",1,10,0,0,'" & Replace(Module_JK_Funkcje.JK_Null(R_ZO("UWAGI1"), ""), "'", "''") & vbCrLf & Replace(Module_JK_Funkcje.JK_Null(R_ZO("UWAGI2"), ""), "'", "''") & "','" & Replace(pom_Uwagi, "'", "''") & "'" & vbCrLf
                            ' Runs the numbering and confirmation batch with the header's
                            ' NR_SYSTEM and "0".
                            _Form.Tab_Wyk_Pol_Mes(sSQL, R_ZO("NR_SYSTEM"), "0")
                        Else
                            If _Form.Form_Status.Visible = False Then
                                _Form.Form_Status = New Form_Status
                                _Form.Form_Status.Show()
                                _Form.Form_Status.Button_Zamknij.Enabled = True
                            End If
                            ' Reports a header whose NR_SYSTEM has no line rows in the chosen
                            ' source.
                            _Form.Form_Status.Dodaj_Opis("#CNie znalazłem pozycji _OF_LIST dla NR_SYSTEM = " & R_ZO("NR_SYSTEM"))
                        End If
                    End If
                End If
                ' The progress counter is updated after every visited row, whether it was
                ' imported, skipped or reported.
                _Form.Odswiez_Licznik("Import dokumentów OF", nrKolejny, iloscDokumentow)
            Next
            ' Also runs after a demo cut-off, so the final text shows the count at which the loop
            ' stopped.
            _Form.TSL_Status.Text = "Zakończono import dokumentów OF (" & nrKolejny & ")"
            _Form.TS_Lewy.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Follows the same flow as Importuj_OF for the ZK file pair and the staging tables JK_ZK and
    ''' JK_ZK_LIST, and also confirms with the 'ZO' type. It passes 0 where the OF import passes 10
    ''' in the header, position and confirmation calls, sends an empty position text, and gives 0 to
    ''' Tab_Wyk_Pol_Mes for positions. It uses NR_ZK as the number text and reuses the document date
    ''' as the alert date.
    ''' </summary>
    Public Sub Importuj_ZK(ByVal _Form As Form1)
        Dim DV_ZK As DataTable
        Dim sSQL As String = ""
        ' A timeout of 0 removes the command time limit for the copies and calls below.
        Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0
        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZK.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' Turns on the server options that OPENROWSET needs, as in the OF import, which requires
        ' server-level permission.
        sSQL = "exec sp_configure 'show advanced options', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        sSQL = sSQL & "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' Drops and recreates JK_ZK from the configured ZK header file, sorted by the Sortowanie
        ' column; the setting values must not contain a single quote.
        sSQL = "SET ANSI_NULLS ON;" & vbCrLf
        sSQL = sSQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        sSQL = sSQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_ZK]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_ZK;" & vbCrLf
        sSQL = sSQL & ("        SELECT * into JK_ZK FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZK.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf)
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' Drops and recreates JK_ZK_LIST from the configured ZK line file, using the same sort
        ' setting.
        sSQL = "SET ANSI_NULLS ON;" & vbCrLf
        sSQL = sSQL & "SET QUOTED_IDENTIFIER ON;" & vbCrLf
        sSQL = sSQL & "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_ZK_LIST]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_ZK_LIST;" & vbCrLf
        sSQL = sSQL & ("SELECT * into JK_ZK_LIST FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZK_LIST.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf)
        Module_JK_Tabele.Tabela_WykonajPolecenie(sSQL, False)
        ' The Sortowanie order read here is the order in which ZK orders are created and
        ' confirmed.
        DV_ZK = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("*", "JK_ZK", "", JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim, False)
        If DV_ZK.Rows.Count > 0 Then
            Dim iloscDokumentow As Integer = DV_ZK.Rows.Count
            Dim IdKtr As Integer = 0
            Dim nrKolejny As Integer = 0
            _Form.TSL_Status.Text = "Import dokumentów ZK (0 z " & iloscDokumentow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            Dim DV_Opiekun As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika, "", False)
            Dim Id_pracownika As Integer = 0
            If DV_Opiekun.Rows.Count > 0 Then Id_pracownika = DV_Opiekun.Rows(0)("id_pracownika")
            Dim Forma_Platnosci_pom As String = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0)("wartosc")


            ' Rows(0) requires a 'ZO' document type for the current firm; without one an exception
            ' ends the import.
            Dim DV_IdTypuDokumentu As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("id_typu", "typ_dokumentu_magazynowego", "sygnatura = 'ZO' and ID_FIRMY = " & _Form.pom_idfirmy, "", False)
            Dim Id_Typu_Dokument_ZO As Integer = DV_IdTypuDokumentu.Rows(0)("id_typu")
            Dim DV_Pol_Okr As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)
            Dim IdOkrTotalu As Integer = 1
            If DV_Pol_Okr.Rows.Count > 0 Then IdOkrTotalu = DV_Pol_Okr.Rows(0)(0)
            Dim pom_RodzajCeny As String = "Brutto"
            Dim pom_RodzCeny As Integer = 0

            For Each R_ZK As DataRow In DV_ZK.Rows
                nrKolejny = nrKolejny + 1
                ' The demo limit works as in the OF import: 50 documents are processed and the
                ' 51st row stops the loop.
                If _Form.demo = True Then
                    If nrKolejny > 50 Then
                        Module_JK_Update.JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów ZK (" & nrKolejny & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                _Form.TSL_Status.Text = "Import dokumentów ZK (" & nrKolejny & " z " & iloscDokumentow & ")..."
                _Form.TS_Lewy.Refresh()
                IdKtr = _Form.oddaj_Kontrahenta(Module_JK_Funkcje.JK_Null(R_ZK("INDEKS_KON"), ""), R_ZK("NR_SYSTEM"), False)
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = ""
                    Brak_KNT = False
                End If
                If IdKtr = 0 Then
                    If _Form.Form_Status.Visible = False Then
                        _Form.Form_Status = New Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If
                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem kontrahenta = " & Module_JK_Funkcje.JK_Null(R_ZK("INDEKS_KON"), "") & "   NR_SYSTEM=" & R_ZK("NR_SYSTEM"))
                Else
                    ' Builds the date number as in the OF import: two days back, ToOADate, plus
                    ' 36163.
                    Dim pom_Data As Date = CDate(R_ZK("data")).AddDays(-2)
                    Dim DataInt As Double = pom_Data.ToOADate + 36163
                    sSQL = "Declare @Id_zamowienia numeric" & vbCrLf
                    ' The seventh argument is 0 here, in contrast to 10 in the OF import.
                    sSQL = sSQL & "exec RM_DodajZamowienie_Server " & _Form.pom_idfirmy & "," & IdKtr & "," & _Form.pom_IdMagazynu & ",1," & DataInt & "," & _Form.pom_IdUzytkownika & ",0,'Netto',1 , @Id_zamowienia OUTPUT" & vbCrLf
                    sSQL = sSQL & "select  @Id_zamowienia as Id_zamowienia" & vbCrLf
                    Dim DV_IdZamowienia As DataTable = Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader(sSQL, False)
                    If Not IsNothing(DV_IdZamowienia) Then
                        Dim Id_ZK As Integer = DV_IdZamowienia.Rows(0).Item("Id_zamowienia")
                        Dim Dv_zamowienie_LIST As DataTable
                        ' "TAK" in any letter case reads lines from the ZK line DBF file;
                        ' otherwise the JK_ZK_LIST staging table is used, filtered by the
                        ' invariant NR_SYSTEM text.
                        If JK_Rejestry.Rejestr_Odczytaj("Dane z DBF <Tak/Nie>").ToString.ToUpper = "TAK" Then
                            Dv_zamowienie_LIST = Module_JK_Tabele.Tabela_Select_DBFIV("*", JK_Rejestry.Rejestr_Odczytaj("Plik _ZK_LIST.DBF").ToString.Trim, " NR_SYSTEM = " & Liczba_SQL(R_ZK("NR_SYSTEM")), "", JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim)
                        Else
                            Dv_zamowienie_LIST = Module_JK_Tabele.Tabela_Select("*", "JK_ZK_LIST", " NR_SYSTEM = " & Liczba_SQL(R_ZK("NR_SYSTEM")), "", False)
                        End If
                        If Dv_zamowienie_LIST.Rows.Count > 0 Then
                            Dim suma_Netto As Double = 0.0
                            Dim suma_Brutto As Double = 0.0
                            For Each r_ZO_LIST As DataRow In Dv_zamowienie_LIST.Rows
                                Dim ArrayList_VAT As New ArrayList
                                _Form.TSL_Status.Text = "Import dokumentów ZK (" & nrKolejny & " z " & iloscDokumentow & ") pozycja towarowa " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".")
                                _Form.TS_Lewy.Refresh()
                                ' Same article match as in the OF import: adjusted index, current
                                ' warehouse, first row taken.
                                Dim DV_Towar As DataTable = JK_Biblioteka_1.Module_JK_Tabele.Tabela_Select(" a.id_artykulu as IdArtykulu ", "ARTYKUL AS a INNER JOIN JEDNOSTKA AS j ON a.ID_JEDNOSTKI = j.ID_JEDNOSTKI", "isnull(a.INDEKS_KATALOGOWY,'') = '" & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & "' and ID_MAGAZYNU = " & _Form.pom_IdMagazynu, "", False)
                                If DV_Towar.Rows.Count > 0 Then
                                    Dim IdArt As Object = DV_Towar.Rows(0)("IdArtykulu")
                                    Dim pom_cen_zakupu As String
                                    Dim pom_cen_ewid As String
                                    If (Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), "")) <> "" Then
                                        pom_cen_zakupu = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), ""), DataInt), 2, MidpointRounding.AwayFromZero), ",", ".")
                                        pom_cen_ewid = Liczba_SQL(r_ZO_LIST("CENA_SPRZ"))
                                        suma_Netto = suma_Netto + r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc")
                                    Else
                                        pom_cen_zakupu = Liczba_SQL(r_ZO_LIST("CENA_SPRZ"))
                                        pom_cen_ewid = pom_cen_zakupu
                                        suma_Netto = suma_Netto + r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc")
                                    End If
                                    Dim pom_Wartosc_Vat As String = ""
                                    pom_Wartosc_Vat = Module_JK_Funkcje.JK_Null(r_ZO_LIST("VAT"), "")
                                    If pom_Wartosc_Vat = "" Then
                                        If _Form.Form_Status.Visible = False Then
                                            _Form.Form_Status = New Form_Status
                                            _Form.Form_Status.Show()
                                            _Form.Form_Status.Button_Zamknij.Enabled = True
                                        End If
                                        _Form.Form_Status.Dodaj_Opis("#PBrak stawki VAT dla towaru  : " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & " ustawiam stawkę '0'!" & "  pozycja NR_SYSTEM = " & R_ZK("NR_SYSTEM"))
                                    End If
                                    ' ZW, WN and empty map to 0; other text must convert to
                                    ' Integer or the assignment throws.
                                    Dim Stawka_Vat As Integer = IIf(pom_Wartosc_Vat = "ZW" Or pom_Wartosc_Vat = "WN" Or pom_Wartosc_Vat = "", 0, pom_Wartosc_Vat)

                                    Dim pom_CenaMag As String = 0
                                    Dim pom_CenaSpr As String = 0
                                    If (Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), "")) <> "" Then
                                        pom_CenaMag = Replace(Math.Round((Math.Round(r_ZO_LIST("CENA_SPRZ") * Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), ""), DataInt), 2, MidpointRounding.AwayFromZero)) * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        pom_CenaSpr = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        suma_Brutto = suma_Brutto + (Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2) * r_ZO_LIST("ilosc"))
                                    Else
                                        pom_CenaMag = Replace(Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2), ",", ".")
                                        pom_CenaSpr = pom_CenaMag
                                        suma_Brutto = suma_Brutto + (Math.Round(r_ZO_LIST("CENA_SPRZ") * (1 + (Stawka_Vat / 100)), 2) * r_ZO_LIST("ilosc"))
                                    End If

                                    dodaj_pozycje_do_pom_tab_VAT(ArrayList_VAT, r_ZO_LIST("CENA_SPRZ") * r_ZO_LIST("ilosc"), Stawka_Vat)
                                    Dim Ilosc As String = Liczba_SQL(r_ZO_LIST("ilosc"))
                                    Dim NazwaJM As String = Replace(r_ZO_LIST("NAZWA_J_M"), ",", ".")
                                    sSQL = ""
                                    ' Unlike the OF import, the position text is always empty and
                                    ' the trailing arguments are 0,0,0,0.
                                    sSQL = sSQL & "exec  RM_DodajPozycjeZamowienia_Server 0," & Id_ZK & "," & IdArt & ",'" & Stawka_Vat & "'," & Ilosc & ",0," & Ilosc & "," & Ilosc & "," & pom_cen_zakupu & "," & pom_CenaMag & "," & pom_cen_ewid & ", " & pom_CenaSpr & ",1,'" & Replace(NazwaJM, "'", "''") & "',0,'',0,0,0,0" & vbCrLf
                                    ' The third argument is the Integer 0 here, where the OF
                                    ' import passes the string "NULL".
                                    _Form.Tab_Wyk_Pol_Mes(sSQL, r_ZO_LIST("NR_SYSTEM"), 0)
                                Else
                                    If _Form.Form_Status.Visible = False Then
                                        _Form.Form_Status = New Form_Status
                                        _Form.Form_Status.Show()
                                        _Form.Form_Status.Button_Zamknij.Enabled = True
                                    End If
                                    _Form.Form_Status.Dodaj_Opis("#CNie znalazłem towaru INDEKS = >> " & Replace(Replace(Module_JK_Funkcje.JK_Null(r_ZO_LIST("INDEKS"), ""), "'", "''"), ",", ".") & " << pozycja NR_SYSTEM = " & R_ZK("NR_SYSTEM"))
                                End If
                                Application.DoEvents()
                            Next
                            ' ZK headers have no separate alert field read, so the confirmation
                            ' gets the document date number twice.
                            Dim DataAlert_Int As Double = DataInt

                            'Pobieraneie Formatu numeracji
                            sSQL = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & vbCrLf
                            ' Numbering and confirmation share one batch so the OUTPUT variables
                            ' reach the confirmation call.
                            sSQL = sSQL & "exec JL_PobierzFormatNumeracji_Server " & _Form.pom_idfirmy & ", 2, " & Id_Typu_Dokument_ZO & ", " & _Form.pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & vbCrLf
                            Dim pom_Uwagi As String
                            'OPIS1
                            'OPIS2
                            'OPIS3
                            'OPIS4
                            'OPIS5
                            'OPIS6
                            'OPIS7
                            'OPIS8
                            'OPIS9
                            'OPIS10
                            pom_Uwagi = Module_JK_Funkcje.JK_Null(R_ZK("OPIS1"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS2"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS3"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS4"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS5"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS6"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS7"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS8"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS9"), "") & vbCrLf & _
                                        Module_JK_Funkcje.JK_Null(R_ZK("OPIS10"), "")
                            ' Same confirmation as in the OF import, with NR_ZK as the number text
                            ' and 0 in place of 10 after the currency flag.
                            sSQL = sSQL & "exec RM_ZatwierdzZamowienie_Server " & Id_ZK & "," & IdKtr & "," & Id_Typu_Dokument_ZO & ",'<auto>', @num_format ,@okresnumeracji,@parametr1,@parametr2,0," & _Form.pom_idfirmy & "," & _Form.pom_IdMagazynu & "," & DataInt & "," & DataAlert_Int & ",0,1,1,'" & Replace(Module_JK_Funkcje.JK_Null(R_ZK("NR_ZK"), ""), "'", "''") & "',1," & Oddaj_Handlowca(Module_JK_Funkcje.JK_Null(R_ZK("OPERATOR"), "")) & "," & Replace(IIf(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), "") <> "", Oddaj_Kurs(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), ""), DataInt), 1), ",", ".") & "," & IIf(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), "") <> "", DataInt, 0) & ",'" & Replace(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), ""), "'", "''") & "'," & IIf(Module_JK_Funkcje.JK_Null(R_ZK("WALUTA"), "") <> "", 1, 0) & ",1,0,0,0,'" & Replace(Module_JK_Funkcje.JK_Null(R_ZK("UWAGI1"), ""), "'", "''") & vbCrLf & Replace(Module_JK_Funkcje.JK_Null(R_ZK("UWAGI2"), ""), "'", "''") & "','" & Replace(pom_Uwagi, "'", "''") & "'" & vbCrLf
                            _Form.Tab_Wyk_Pol_Mes(sSQL, R_ZK("NR_SYSTEM"), "0")
                        Else
                            If _Form.Form_Status.Visible = False Then
                                _Form.Form_Status = New Form_Status
                                _Form.Form_Status.Show()
                                _Form.Form_Status.Button_Zamknij.Enabled = True
                            End If
                            _Form.Form_Status.Dodaj_Opis("#CNie znalazłem pozycji _ZK_LIST dla NR_SYSTEM = " & R_ZK("NR_SYSTEM"))
                        End If
                    End If
                End If
                ' Progress is counted for every ZK header visited, including skipped ones.
                _Form.Odswiez_Licznik("Import dokumentów ZK", nrKolejny, iloscDokumentow)
            Next
            _Form.TSL_Status.Text = "Zakończono import dokumentów ZK (" & nrKolejny & ")"
            _Form.TS_Lewy.Refresh()

        End If
    End Sub

End Module
