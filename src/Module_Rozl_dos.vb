' Imports payment rows from a DBF file and books each one as an approved financial document of
' settlement type 2. Importuj_RozlDosSQL turns on ad hoc distributed queries, recreates the
' staging table JK_ZAPL_DOS from the file with OPENROWSET, then reads it into memory. Employee id
' and total-period id are fetched once per run. Each row's contractor is found from INDEKS, and a
' single T-SQL batch creates the document, adds its position, gets a number format and approves
' it. Unmatched contractors and failed batches are written to the status window without stopping
' the import.
Imports System.Data.SqlClient
Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1
Imports JK_Biblioteka_1.Module_JK_Update


Module Module_Rozl_dos

    ''' <summary>
    ''' Normalizes an amount to invariant decimal text by swapping a comma for a dot before parsing.
    ''' "250,75" becomes "250.75" and is returned as "250.75". Text with both a thousands dot and a
    ''' decimal comma ends up with two dots, fails to parse, and that row is logged by the caller.
    ''' </summary>
    Private Function Kwota_Sql(ByVal oKwota As Object) As String
        Dim dKwota As Decimal = Decimal.Parse(Replace(oKwota, ",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        Return dKwota.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Sub Importuj_RozlDosSQL(ByVal _Form As Form1)
        Dim sSQL As String = ""
        Dim dtZaplaty As DataTable
        ' No command timeout, so a large file or a slow batch doesn't abort midway.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZAPL_DOS.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' The advanced-options switch must come before 'Ad Hoc Distributed Queries'; OPENROWSET
        ' below depends on the latter being on.
        sSQL = "exec sp_configure 'show advanced options', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf

        sSQL = sSQL & "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        Tabela_WykonajPolecenie(sSQL, False)

        sSQL = "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_ZAPL_DOS]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_ZAPL_DOS;" & vbCrLf
        ' The staging table is dropped if present, because SELECT INTO creates the table itself.
        ' Each run then reflects only the current file, sorted by the column named in the
        ' settings.
        sSQL = sSQL & "SELECT * into JK_ZAPL_DOS FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZAPL_DOS.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf
        Tabela_WykonajPolecenie(sSQL, False)

        dtZaplaty = Tabela_Select("*", "JK_ZAPL_DOS", "", "", False)

        If dtZaplaty.Rows.Count > 0 Then
            Dim iIleRekordow As Integer = dtZaplaty.Rows.Count
            Dim iRecCounter As Integer = 0


            _Form.TSL_Status.Text = "Import dokumentów ZAPL_DOS (0 z " & iIleRekordow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            '' szukamy pracownika na podstawie tego, który jest podpięty pod użytkownika, bo nie ma takiej daty na pliku
            '' bez tego nie zaksięguje się rachunek
            Dim iIdPracownika As Integer = 0
            Dim dtPrac As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika, "", False)
            If dtPrac.Rows.Count > 0 Then
                iIdPracownika = dtPrac.Rows(0).Item("id_pracownika")
            End If
            ' Throws if the company lacks a position 7 entry, ending the import before the loop.
            Dim sFormaPlatnosci As String = Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0).Item("wartosc")

            ' Defaults to 1 when the user has no position 200 entry; the value feeds every
            ' approval call.
            Dim dtOkrTotalu As DataTable = Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)
            Dim iIdOkrTotalu As Integer = 1
            If dtOkrTotalu.Rows.Count > 0 Then
                iIdOkrTotalu = dtOkrTotalu.Rows(0).Item(0)
            End If

            Dim lp As Integer = 0

            For Each rowDok As DataRow In dtZaplaty.Rows

                iRecCounter = iRecCounter + 1

                If _Form.demo = True Then
                    ' Checked before handling the row, so demo mode imports rows 1 to 50 and stops
                    ' on the 51st, reporting 51.
                    If iRecCounter > 50 Then
                        JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów ZAPL_DOS (" & iRecCounter & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If

                _Form.TSL_Status.Text = "Import dokumentów ZAPL_DOS (" & iRecCounter & " z " & iIleRekordow & ")..."
                _Form.TS_Lewy.Refresh()

                '' szukam i oddaję odpowiedniego kontrahenta
                Dim iKNT As Integer = _Form.oddaj_Kontrahenta(JK_Null(rowDok("INDEKS"), ""), rowDok("INDEKS"), False)
                ' When Brak_KNT is set, the approval call for this row gets an empty remark, and
                ' the flag is cleared for the next row.
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = ""
                    Brak_KNT = False
                End If
                ' A zero id means INDEKS matched no contractor. The row is only logged, and a
                ' closed status window is first replaced by a new one.
                If iKNT = 0 Then
                    '' nie macie konta
                    ' spr czy form_status jest zainicjalizowane
                    If _Form.Form_Status.Visible = False Then
                        _Form.Form_Status = New Form_Status
                        _Form.Form_Status.Show()
                        _Form.Form_Status.Button_Zamknij.Enabled = True
                    End If
                    _Form.Form_Status.Dodaj_Opis("#C" & "Nie znalazłem kontrahenta = " & rowDok("INDEKS"))
                Else
                    Try
                        Dim dDataDok As Date = rowDok("data")
                        Dim dDataZap As Date = dDataDok.AddDays(-2)
                        ' Two days are subtracted before conversion; OADate 45010 becomes 45008,
                        ' and adding 36163 gives 81171.
                        Dim Data_Jul_Zap As Double = dDataZap.ToOADate + 36163
                        Dim sSQLdok As String
                        ' The DECLAREd variables live only within this one batch, which is why
                        ' create, position, numbering and approval are sent together in that
                        ' order.
                        sSQLdok = "DECLARE  @id_dok_fin NUMERIC, @num_format VARCHAR(50), @okresnumeracji TINYINT, @num_auto TINYINT, @num_niezalezny TINYINT " & vbCrLf

                        ''' dla roz_dos id_rozrach =2
                        sSQLdok = sSQLdok & "EXEC AP_DodajDokumentFinansowy_Server 1,2," & iKNT & ",'k'," & _Form.pom_IdUzytkownika & ",@id_dok_fin OUTPUT" & vbCrLf

                        Dim sKwota As String = Kwota_Sql(rowDok("KWOTA"))
                        ' Position marker 'Y' here, next to the quote-escaped OPIS and the numeric
                        ' position type taken from settings.
                        sSQLdok = sSQLdok & "EXEC AP_DodajPozycjeDlaDokFin @id_dok_fin," & sKwota & ",0,0,'" & Replace(JK_Null(rowDok("OPIS"), ""), "'", "''") & "'," & JK_Rejestry.Rejestr_Odczytaj("0 – standardowa pozycja dok. Fin 1- zaliczka 2 - Rozliczenie innego rozrach.") & ",'Y',''" & vbCrLf

                        ' zatwierdzenie dokumentu finansowego

                        sSQLdok = sSQLdok & "EXEC JL_PobierzFormatNumeracji_Server 1,3,2,0,@num_format OUTPUT,@okresnumeracji OUTPUT,@num_auto OUTPUT,@num_niezalezny OUTPUT" & vbCrLf
                        sSQLdok = sSQLdok & "EXEC AP_ZatwierdzDokFin @num_auto,@num_niezalezny,@id_dok_fin,2," & Data_Jul_Zap & "," & iKNT & ",'k'," & sKwota & "," & _Form.pom_idfirmy & "," & iIdOkrTotalu & ",@okresnumeracji,@num_format,'','','','" & Replace(JK_Null(rowDok("OPIS"), ""), "'", "''") & "'," & iIdPracownika & ",'" & Brak_KNT_Uwagi & "',''," & sKwota & ",1,'',0" & vbCrLf

                        ' Reset after use so the next row starts with no remark.
                        Brak_KNT_Uwagi = ""
                        _Form.Tab_Wyk_Pol_Mes(sSQLdok, rowDok("INDEKS"), "0")
                    Catch ex As Exception
                        If _Form.Form_Status.Visible = False Then
                            _Form.Form_Status = New Form_Status
                            _Form.Form_Status.Show()
                            _Form.Form_Status.Button_Zamknij.Enabled = True
                        End If
                        _Form.Form_Status.Dodaj_Opis("#C" & "Błąd w INDEKS-ie = " & rowDok("INDEKS") & "  " & ex.Message)
                    End Try
                End If
                ' Updated for every row, whether imported, skipped or failed.
                _Form.Odswiez_Licznik("Import dokumentów ZAPL_DOS", iRecCounter, iIleRekordow)
            Next

            _Form.TSL_Status.Text = "Zakończono import dokumentów ZAPL_DOS (" & iRecCounter & ")"
            _Form.TS_Lewy.Refresh()
        End If

    End Sub


End Module
