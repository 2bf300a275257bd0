' Imports payment rows from a DBF file and books each one as an approved financial document of
' settlement type 1. Importuj_RozlOdbSQL first enables ad hoc distributed queries on the server,
' rebuilds the staging table JK_ZAPL_ODB from the file through OPENROWSET, and reads it back into
' a DataTable. It looks up the user's employee id and total-period id once. For each row it
' resolves the contractor from INDEKS, builds one T-SQL batch that creates, fills, numbers and
' approves the document, and runs it through the form. Rows with no contractor or a failing batch
' are logged to the status window, and the loop goes on.
Imports System.Data.SqlClient
Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1
Imports JK_Biblioteka_1.Module_JK_Update

Module Module_Rozl_Odb

    ''' <summary>
    ''' Turns a DBF amount into decimal text with a dot, ready to be inlined in SQL. The value goes
    ''' through String first, so a numeric 12.5 shown as "12,5" under a comma culture becomes
    ''' "12.5". NumberStyles.Float allows no thousands separator, so "1.234,56" becomes "1.234.56"
    ''' and Decimal.Parse throws; the caller's Try logs that row.
    ''' </summary>
    Private Function Kwota_Sql(ByVal oKwota As Object) As String
        Dim dKwota As Decimal = Decimal.Parse(Replace(oKwota, ",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        Return dKwota.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Sub Importuj_RozlOdbSQL(ByVal _Form As Form1)
        Dim sSQL As String = ""
        Dim dtZaplaty As DataTable
        ' Zero disables the command timeout, so the staging import and the per-row batches may run
        ' as long as the server needs.
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZAPL_ODB.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' 'Ad Hoc Distributed Queries' is an advanced option, so 'show advanced options' has to be
        ' switched on first; without both, the OPENROWSET below is refused.
        sSQL = "exec sp_configure 'show advanced options', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf

        sSQL = sSQL & "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbCrLf
        sSQL = sSQL & "RECONFIGURE;" & vbCrLf
        Tabela_WykonajPolecenie(sSQL, False)

        sSQL = "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_ZAPL_ODB]') AND type in (N'U'))" & vbCrLf
        sSQL = sSQL & "drop table dbo.JK_ZAPL_ODB;" & vbCrLf
        ' SELECT INTO fails if the target table exists, hence the conditional drop. The staging
        ' table is rebuilt on every run, so rows from an earlier import never mix in. Directory,
        ' file name and ORDER BY column come from saved settings.
        sSQL = sSQL & "SELECT * into JK_ZAPL_ODB FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _ZAPL_ODB.DBF").ToString.Trim & " order by " & JK_Rejestry.Rejestr_Odczytaj("Sortowanie").ToString.Trim & " ASC');" & vbCrLf
        Tabela_WykonajPolecenie(sSQL, False)

        dtZaplaty = Tabela_Select("*", "JK_ZAPL_ODB", "", "", False)

        ' An empty file ends the import here and leaves the status counters untouched.
        If dtZaplaty.Rows.Count > 0 Then
            Dim iIleRekordow As Integer = dtZaplaty.Rows.Count
            Dim iRecCounter As Integer = 0


            _Form.TSL_Status.Text = "Import dokumentów ZAPL_ODB (0 z " & iIleRekordow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            '' szukamy pracownika na podstawie tego, który jest podpięty pod użytkownika, bo nie ma takiej daty na pliku
            '' bez tego nie zaksięguje się rachunek
            Dim iIdPracownika As Integer = 0
            Dim dtPrac As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & _Form.pom_IdUzytkownika, "", False)
            If dtPrac.Rows.Count > 0 Then
                iIdPracownika = dtPrac.Rows(0).Item("id_pracownika")
            End If
            ' Rows(0) assumes the company has a position 7 entry; with none, this throws out of
            ' the sub before any row is imported.
            Dim sFormaPlatnosci As String = Tabela_Select("wartosc", "dbo.interfirmapozycja WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and id_pozycji = 7", "", False).Rows(0).Item("wartosc")

            ' With no position 200 entry for the user, the total-period id stays 1 and goes into
            ' every AP_ZatwierdzDokFin call.
            Dim dtOkrTotalu As DataTable = Tabela_Select("convert(int, WARTOSC)", "dbo.INTERUZYTKOWNIKPOZYCJA WITH (NOLOCK)", "id_firmy = " & _Form.pom_idfirmy & " and ID_Uzytkownika = " & _Form.pom_IdUzytkownika & " and id_pozycji = 200", "", False)
            Dim iIdOkrTotalu As Integer = 1
            If dtOkrTotalu.Rows.Count > 0 Then
                iIdOkrTotalu = dtOkrTotalu.Rows(0).Item(0)
            End If
            Dim lp As Integer = 0

            For Each rowDok As DataRow In dtZaplaty.Rows

                iRecCounter = iRecCounter + 1

                If _Form.demo = True Then
                    ' The check runs before the row is handled, so in demo mode the 51st row stops
                    ' the loop: at most 50 rows are imported, though the counter shows 51.
                    If iRecCounter > 50 Then
                        JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import dokumentów ZAPL_ODB (" & iRecCounter & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If

                _Form.TSL_Status.Text = "Import dokumentów ZAPL_ODB (" & iRecCounter & " z " & iIleRekordow & ")..."
                _Form.TS_Lewy.Refresh()

                '' szukam i oddaję odpowiedniego kontrahenta
                Dim iKNT As Integer = _Form.oddaj_Kontrahenta(JK_Null(rowDok("INDEKS"), ""), rowDok("INDEKS"), False)
                ' A set Brak_KNT flag empties the remark that the approval call below receives for
                ' this row, and is reset for the next row.
                If Brak_KNT = True Then
                    Brak_KNT_Uwagi = ""
                    Brak_KNT = False
                End If
                ' Zero means no contractor matched INDEKS. The row is logged and skipped, and the
                ' status window is recreated if it was closed, so the message has somewhere to go.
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
                        ' The approval date is two days before the document date, as an OLE
                        ' Automation date plus 36163. A document at OADate 45002 gives 45000 +
                        ' 36163 = 81163.
                        Dim Data_Jul_Zap As Double = dDataZap.ToOADate + 36163
                        Dim sSQLdok As String
                        ' All four EXECs share one batch so these OUTPUT variables carry the new
                        ' document id and numbering values from call to call. The order create,
                        ' add position, fetch numbering, approve must stay.
                        sSQLdok = "DECLARE  @id_dok_fin NUMERIC, @num_format VARCHAR(50), @okresnumeracji TINYINT, @num_auto TINYINT, @num_niezalezny TINYINT " & vbCrLf

                        ''' dla roz_odb id_rozrach =1
                        sSQLdok = sSQLdok & "EXEC AP_DodajDokumentFinansowy_Server 1,1," & iKNT & ",'k'," & _Form.pom_IdUzytkownika & ",@id_dok_fin OUTPUT" & vbCrLf

                        Dim sKwota As String = Kwota_Sql(rowDok("KWOTA"))
                        ' Single quotes in OPIS are doubled so the text stays inside its literal.
                        ' The position type is read from a setting and inlined without quotes, so
                        ' it must hold a number.
                        sSQLdok = sSQLdok & "EXEC AP_DodajPozycjeDlaDokFin @id_dok_fin," & sKwota & ",0,0,'" & Replace(JK_Null(rowDok("OPIS"), ""), "'", "''") & "'," & JK_Rejestry.Rejestr_Odczytaj("0 – standardowa pozycja dok. Fin 1- zaliczka 2 - Rozliczenie innego rozrach.") & ",'W',''" & vbCrLf

                        ' zatwierdzenie dokumentu finansowego

                        sSQLdok = sSQLdok & "EXEC JL_PobierzFormatNumeracji_Server 1,3,1,0,@num_format OUTPUT,@okresnumeracji OUTPUT,@num_auto OUTPUT,@num_niezalezny OUTPUT" & vbCrLf
                        sSQLdok = sSQLdok & "EXEC AP_ZatwierdzDokFin @num_auto,@num_niezalezny,@id_dok_fin,1," & Data_Jul_Zap & "," & iKNT & ",'k'," & sKwota & "," & _Form.pom_idfirmy & "," & iIdOkrTotalu & ",@okresnumeracji,@num_format,'','','','" & Replace(JK_Null(rowDok("OPIS"), ""), "'", "''") & "'," & iIdPracownika & ",'" & Brak_KNT_Uwagi & "',''," & sKwota & ",1,'',0" & vbCrLf

                        ' Cleared once the batch is built, so this row's remark can't carry into
                        ' the next row.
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
                ' Runs for every row, skipped and failed ones included, so the counter reaches the
                ' total.
                _Form.Odswiez_Licznik("Import dokumentów ZAPL_ODB", iRecCounter, iIleRekordow)
            Next

            _Form.TSL_Status.Text = "Zakończono import dokumentów ZAPL_ODB (" & iRecCounter & ")"
            _Form.TS_Lewy.Refresh()
        End If

    End Sub

End Module
