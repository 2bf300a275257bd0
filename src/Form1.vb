Imports JK_Biblioteka_1.Module_JK_Tabele
Imports JK_Biblioteka_1.Module_JK_Funkcje
Imports JK_Biblioteka_1.JK_Rejestry
Imports JK_Biblioteka_1.JK_Module1
Imports JK_Biblioteka_1.Module_JK_Update
Imports JK_DBF_WFMAG.Module1
Imports JK_DBF_WFMAG.ModuleTowary
Imports JK_DBF_WFMAG.Module_PZ
Imports JK_DBF_WFMAG.ModuleFS_PA
Imports JK_DBF_WFMAG.Module_KF
Imports JK_DBF_WFMAG.Module_OF_ZK
Imports JK_DBF_WFMAG.Module_Rozl_Odb
Imports JK_DBF_WFMAG.Module_Rozl_dos
Imports System.IO

''' <summary>
''' Moves data from DBF files, and from a semicolon-separated text file, into the target SQL
''' database, driven by checkboxes on the form. The migrate button calls the selected importers in a
''' fixed order. The contractor importers read each DBF through Tabela_Select_DBFIV, build INSERT
''' and UPDATE statements as text and send them one at a time through Tab_Wyk_Pol_Mes, which writes
''' any server error into the shared Form_Status window. The opening-balance importers instead
''' create warehouse documents with server procedures, add one position per article and close a
''' document every 100 positions. File names, the DBF folder and the demo flag come from the
''' registry and JK_Czy_Demo, and Odswiez_Licznik keeps the form responsive during these long
''' synchronous loops.
''' </summary>
Public Class Form1
    Inherits JK_Biblioteka_1.Form_Pusta
    ''' <summary>
    ''' Shared log window for every method in this form. When it has been closed or hidden, the
    ''' method that wants to write replaces it with a new instance and shows it before adding its
    ''' line, so messages from one run can land in a fresh window.
    ''' </summary>
    Public Form_Status As New JK_Biblioteka_1.Form_Status
    ''' <summary>
    ''' Starts True and is overwritten in Form1_Load from JK_Czy_Demo. While it is True, each import
    ''' loop in this form stops at its 51st row, so at most 50 rows are processed per import.
    ''' </summary>
    Public demo As Boolean = True
    Public message_ok As String = "" ' komunikaty pośrednie
    ''' <summary>
    ''' Holds the text returned by the last command run through Tab_Wyk_Pol_Mes; an empty string
    ''' there means that command reported no error.
    ''' </summary>
    Public message_bad As String = "" ' komunikaty z błędem
    ''' <summary>
    ''' Fixed firm, warehouse and user identifiers that the PW importers put into every server
    ''' procedure call and into the document type and employee lookups; they are not read from the
    ''' database or the registry.
    ''' </summary>
    Public pom_idfirmy As Integer = 1
    Public pom_IdMagazynu As Integer = 1
    ''' <summary>
    ''' Also the key for finding the matching row in pracownik; when none exists, the employee id
    ''' passed to the closing procedure is 0.
    ''' </summary>
    Public pom_IdUzytkownika As Integer = 3000001
    ''' <summary>
    ''' sender is used late-bound, so this works only for controls that expose BackgroundImage; the
    ''' orange gradient marks the hovered button.
    ''' </summary>
    Public Sub JK_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Migruj.MouseEnter
        sender.BackgroundImage = My.Resources.Grad_pomaranczowy
    End Sub
    ''' <summary>
    ''' On leaving, a button whose Tag is True returns to the red gradient and any other button
    ''' returns to light blue, so Tag acts as a per-button highlight flag that survives hovering.
    ''' </summary>
    Public Sub JK_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Migruj.MouseLeave
        If sender.tag <> True Then
            sender.BackgroundImage = My.Resources.Grad_niebieski_Jasny2
        Else
            sender.BackgroundImage = My.Resources.Grad_czerwony
        End If
    End Sub
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        JK_Status_Bar.Visible = True
        ' Every importer in this form reads this field, not JK_Czy_Demo, to decide whether to stop
        ' at 50 rows.
        demo = JK_Czy_Demo()
        ' Writes under the registry key Parametry2 a value derived from the current time joined
        ' with 12345 and passed twice through JK_Kr; this happens on every start.
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True), True))
        ' The title carries the assembly version and, in demo mode, a suffix saying so.
        Me.Text = "Migrator DBF => WF-MAG [ver." & My.Application.Info.Version.ToString & "]" & IIf(demo = True, "  wersja demo", "")
        ' Displays the registry's DBF folder; the importers read that key again themselves rather
        ' than using this label.
        Label_FolderDBF.Text = Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim()
    End Sub
    ''' <summary>
    ''' Builds the list of extra parameters with their defaults before the connection is set up.
    ''' Several names match keys this form later passes to Rejestr_Odczytaj, such as Katalog z
    ''' plikami DBF with default c:\Pliki DBF and the Plik ... DBF entries, so keep them identical
    ''' when editing either side.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Each entry is a two-element array of a parameter name and its default value. Object()
        ' arrays are used where the default is numeric, such as TimeOut 30, so those defaults keep
        ' their numeric type, while String() arrays carry text defaults.
        DGV_Par_Dodatkowe = New ArrayList
        DGV_Par_Dodatkowe.Add(New Object() {"TimeOut", 30})
        DGV_Par_Dodatkowe.Add(New String() {"Sortowanie", "NR_REK"})
        DGV_Par_Dodatkowe.Add(New Object() {"0 – standardowa pozycja dok. Fin 1- zaliczka 2 - Rozliczenie innego rozrach.", 0})
        DGV_Par_Dodatkowe.Add(New String() {"Dane z DBF <Tak/Nie>", "Tak"})
        DGV_Par_Dodatkowe.Add(New String() {"Katalog z plikami DBF", "c:\Pliki DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _DOSTAW.DBF", "_DOSTAW.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik z PZ _DOSTAW.DBF", "_DOSTAW_PZ.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _ODBIOR.DBF", "_ODBIOR.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _PZ.DBF", "_PZ.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _PZ_LIST.DBF", "_PZ_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _PZ_VAT.DBF", "_PZ_VAT.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _INDEKSY.DBF", "_INDEKSY.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _RS.DBF", "_RS.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _RS_LIST.DBF", "_RS_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _RS_VAT.DBF", "_RS_VAT.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _FK.DBF", "_FK.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _FK_LIST.DBF", "_FK_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _FK_VAT.DBF", "_FK_VAT.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _OF.DBF", "_OF.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _OF_LIST.DBF", "_OF_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _ZK.DBF", "_ZK.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _ZK_LIST.DBF", "_ZK_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _ZAPL_ODB.DBF", "ZAPL_ODB.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _ZAPL_DOS.DBF", "ZAPL_DOS.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _KF.DBF", "_KF.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _KF_LIST.DBF", "_KF_LIST.DBF"})
        DGV_Par_Dodatkowe.Add(New String() {"Plik _KF_VAT.DBF", "_KF_VAT.DBF"})

        ' Both Module_JK_Tabele flags are set before Ustal_Connection runs, so the connection
        ' setup sees these values.
        JK_Biblioteka_1.Module_JK_Tabele._Wspolpraca_Z_Optima = False
        JK_Biblioteka_1.Module_JK_Tabele._Sprawdzac_Wersje = True
        Ustal_Connection(Me) 'Ustalanie zmiennycj polaczeniowych przez metode TAG=FALSE gdy blad
        ' End terminates the whole application at once, so no form is shown when the connection
        ' setup reports failure through Tag.
        If Me.Tag = False Then End

    End Sub
    ''' <summary>
    ''' Runs every checked import synchronously on the UI thread in a fixed order: contractors
    ''' first, then goods, then trade documents, offers, orders and settlements. Each importer's
    ''' checkbox is cleared after it returns, so a second click does not import the same data again.
    ''' </summary>
    Private Sub Button_Migruj_Click(sender As System.Object, e As System.EventArgs) Handles Button_Migruj.Click
        ' GroupBox3 stays disabled for the whole run; because the importers call DoEvents, this
        ' keeps its controls from starting another import in the middle of one.
        GroupBox3.Enabled = False
        ' The group checkbox gates its three sub-imports; sub-checkboxes left checked under an
        ' unchecked group are skipped and stay checked.
        If CheckBox_Kontrahenci.Checked = True Then
            If CheckBox_Odbiorcy.Checked = True Then
                ' Recipients are imported before suppliers. Both importers take new ids from
                ' max(id_kontrahenta)+1 at the moment of each insert, so the supplier ids continue
                ' from where the recipient import stopped.
                Importuj_ODBIOR()
                CheckBox_Odbiorcy.Checked = False
            End If
            ' Repaints the form so the cleared checkbox and the status text appear before the next
            ' long import starts.
            Me.Refresh()
            If CheckBox_Dostawcy.Checked = True Then
                Importuj_DOSTAW()
                CheckBox_Dostawcy.Checked = False
            End If
            Me.Refresh()
            If CheckBox_Dost_Z_PZ.Checked = True Then
                Importuj_DOSTAW_PZ()
                CheckBox_Dost_Z_PZ.Checked = False
            End If
            Me.Refresh()
            CheckBox_Kontrahenci.Checked = False
        End If
        ' Goods are imported before the document section, so Importuj_PW and Importuj_PW_plik,
        ' which read ARTYKUL, already see articles added in the same run.
        If CheckBox_Towary.Checked = True Then
            Importuj_Towary(Me) 'dla WF-Mag
            CheckBox_Towary.Checked = False
        End If
        If CheckBox_DokHandlowe.Checked = True Then
            If CheckBox_PW.Checked = True Then
                Importuj_PW()
                CheckBox_PW.Checked = False
            End If
            If CheckBox_PZ.Checked = True Then
                Importuj_PZSQL(Me)
                CheckBox_PZ.Checked = False
            End If
            If CheckBox_FV.Checked = True Then
                ' The same importer serves two checkboxes and is told which set to import by the
                ' prefix passed in: FK here, RS for the PA checkbox below.
                Importuj_FS_PASQL("FK", Me)
                CheckBox_FV.Checked = False
            End If
            If CheckBox_PA.Checked = True Then
                Importuj_FS_PASQL("RS", Me)
                CheckBox_PA.Checked = False
            End If
            If CheckBox_FVK.Checked = True Then
                Importuj_KF(Me)
                CheckBox_FVK.Checked = False
            End If
            If CheckBox_PW_plik.Checked = True Then
                Importuj_PW_plik()
                CheckBox_PW_plik.Checked = False
            End If
            ' The group checkbox is cleared only after all of its checked sub-imports have run.
            CheckBox_DokHandlowe.Checked = False
        End If
        If CheckBox_OF.Checked = True Then
            Importuj_OF(Me)
            CheckBox_OF.Checked = False
        End If
        If CheckBox_ZA.Checked = True Then
            Importuj_ZK(Me)
            CheckBox_ZA.Checked = False
        End If
        ' The two settlement checkboxes are not unchecked afterwards, so these imports run again
        ' on every later click until they are cleared by hand.
        If CheckBox_Rozl_odb.Checked = True Then
            Importuj_RozlOdbSQL(Me)
        End If
        If CheckBox_Rozl_dos.Checked = True Then
            Importuj_RozlDosSQL(Me)
        End If
        ' Called once after all selected imports have finished, before the group box is enabled
        ' again.
        JK_Powiedz(False)
        GroupBox3.Enabled = True
    End Sub
    ''' <summary>
    ''' Returns the id of the contractor whose pole10 equals the given index, transformed exactly as
    ''' the contractor importers store INDEKS in POLE10. When the index is DBNull, blank or not
    ''' found, it falls back to the contractor with pole10 '1' if _czy_rs is True and '99999'
    ''' otherwise, logs the substitution with _Nr_system and sets Brak_KNT. If that fallback row is
    ''' missing too, it logs the absence and returns 0.
    ''' </summary>
    Public Function oddaj_Kontrahenta(_Indeks_Knt, _Nr_system, Optional _czy_rs = False) As Integer
        Dim i As Integer = 0
        Brak_KNT_Uwagi = "" ' uwagi brakującego kontrahenta należą tylko do dokumentu tego wyszukania
        ' Three branches share the same fallback: DBNull, a value that trims to empty, and a
        ' lookup that finds no rows. Only the message text differs, and the DBNull and not-found
        ' branches use the same Null wording.
        If IsDBNull(_Indeks_Knt) = False Then
            If _Indeks_Knt.ToString.Trim <> "" Then
                ' Apostrophes are doubled and commas become dots, e.g. O'Neil,1 is looked up as
                ' pole10 = 'O''Neil.1'. If several contractors share the value, only the first
                ' returned row is used.
                Dim TB As DataTable = Tabela_Select("id_kontrahenta", "KONTRAHENT", "pole10 = '" & Replace(Replace(_Indeks_Knt, "'", "''"), ",", ".") & "'", "", False)
                If TB.Rows.Count > 0 Then
                    i = TB.Rows(0)("id_kontrahenta")
                Else
                    ' The status window is recreated when hidden so the substitution message is
                    ' visible to the user.
                    If Form_Status.Visible = False Then
                        Form_Status = New JK_Biblioteka_1.Form_Status()
                        Form_Status.Show()
                        Form_Status.Button_Zamknij.Enabled = True
                    End If
                    ' IIf yields 1 or 99999, which is joined into the text, giving pole10 = '1' or
                    ' pole10 = '99999'.
                    Dim TB_pusty As DataTable = Tabela_Select(" id_kontrahenta", "KONTRAHENT", "pole10 = '" & IIf(_czy_rs, 1, 99999) & "'", "", False)
                    If TB_pusty.Rows.Count > 0 Then
                        Form_Status.Dodaj_Opis("#PINDEKS_KON jest Null!  podstawiam kontrahenta (pole10 = '" & IIf(_czy_rs, 1, 99999) & "') o ID = " & TB_pusty.Rows(0)("id_kontrahenta") & " z tabeli KONTRAHENT, NR_SYSTEM=" & _Nr_system)
                        i = TB_pusty.Rows(0)("id_kontrahenta")
                        ' This method only ever sets Brak_KNT to True, never back to False, so the
                        ' flag stays True after any substitution until code elsewhere clears it.
                        Brak_KNT = True
                    Else
                        Form_Status.Dodaj_Opis("#CBrak kontrahentów!")
                    End If
                End If
            Else
                If Form_Status.Visible = False Then
                    Form_Status = New JK_Biblioteka_1.Form_Status()
                    Form_Status.Show()
                    Form_Status.Button_Zamknij.Enabled = True
                End If
                Dim TB_pusty As DataTable = Tabela_Select("id_kontrahenta", "KONTRAHENT", "pole10 = '" & IIf(_czy_rs, 1, 99999) & "'", "", False)
                If TB_pusty.Rows.Count > 0 Then
                    Form_Status.Dodaj_Opis("#PINDEKS_KON jest pustym ciągiem!  podstawiam kontrahenta (pole10 = '" & IIf(_czy_rs, 1, 99999) & "') o ID = " & TB_pusty.Rows(0)("id_kontrahenta") & " z tabeli KONTRAHENT, NR_SYSTEM=" & _Nr_system)
                    i = TB_pusty.Rows(0)("id_kontrahenta")
                    Brak_KNT = True
                Else
                    Form_Status.Dodaj_Opis("#CBrak kontrahentów!")
                End If
            End If
        Else
            If Form_Status.Visible = False Then
                Form_Status = New JK_Biblioteka_1.Form_Status()
                Form_Status.Show()
                Form_Status.Button_Zamknij.Enabled = True
            End If
            Dim TB_pusty As DataTable = Tabela_Select(" id_kontrahenta", "KONTRAHENT", "pole10 = '" & IIf(_czy_rs, 1, 99999) & "'", "", False)
            If TB_pusty.Rows.Count > 0 Then
                Form_Status.Dodaj_Opis("#PINDEKS_KON jest Null!  podstawiam kontrahenta (pole10 = '" & IIf(_czy_rs, 1, 99999) & "') o ID = " & TB_pusty.Rows(0)("id_kontrahenta") & " z tabeli KONTRAHENT, NR_SYSTEM=" & _Nr_system)
                i = TB_pusty.Rows(0)("id_kontrahenta")
                Brak_KNT = True
            Else
                Form_Status.Dodaj_Opis("#CBrak kontrahentów!")
            End If
        End If
        ' i stays 0 when neither the contractor nor the fallback row exists, so callers receive 0
        ' rather than an exception.
        Return i
    End Function
    ''' <summary>
    ''' Repaints the status bar only on multiples of 100 to keep the cost low, but pumps messages on
    ''' every call. The test compares integer and floating division: 300 gives 3 and 3.0, which are
    ''' equal, so it repaints; 250 gives 2 and 2.5, so it does not. A count of 0 also repaints.
    ''' </summary>
    Public Sub Odswiez_Licznik(_co As String, _Licznik As Integer, _Licznik2 As Integer)
        If _Licznik \ 100 = _Licznik / 100 Then
            TSL_Status.Text = _co & " (" & _Licznik & " z " & _Licznik2 & ")..."
            TS_Lewy.Refresh()
            Me.Refresh()
        End If
        ' DoEvents lets the form process clicks and paints during a long loop, which is why
        ' GroupBox3 is disabled while imports run.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Imports every row of the supplier DBF as a new KONTRAHENT with ODBIORCA 0 and DOSTAWCA 1,
    ''' then runs inne and limit_kupiecki on it and adds a bank account when the account's bank is
    ''' known. Apart from the source file, those two flags and the status texts, this is the same
    ''' code as Importuj_DOSTAW_PZ and Importuj_ODBIOR, so a change to the column mapping has to be
    ''' made in all three.
    ''' </summary>
    Private Sub Importuj_DOSTAW()
        TSL_Status.Text = "Wczytywanie pliku " & Rejestr_Odczytaj("Plik _DOSTAW.DBF").ToString.Trim & "  ..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()

        ' The file name and the folder are both read from the registry on each call; an empty
        ' table skips the whole import and leaves only the loading message in the status bar.
        Dim Tabela_dostawcow As DataTable = Tabela_Select_DBFIV("*", Rejestr_Odczytaj("Plik _DOSTAW.DBF").ToString.Trim, "", "", Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim)
        If Tabela_dostawcow.Rows.Count > 0 Then
            Dim ile As Integer = Tabela_dostawcow.Rows.Count
            Dim licz As Integer = 0
            TSL_Status.Text = "Import dostawców (0 z " & ile & ")..."
            TSL_Status.Visible = True
            TS_Lewy.Refresh()

            Dim pom_Nazwa, pom_Nazwa_1, pom_NR_IDENT, pom_UWAGI, pom_Adres_1, pom_Adres_kod, pom_Adres_2, pom_kraj As String
            Dim id_banku As Integer
            Dim TB_MAX_ID As DataTable

            ' Column list for the contractor insert; its order must match the value list built in
            ' pom_zapytanie one for one.
            Dim pola_ins As String = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
            " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
            " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
            " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
            " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
            "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
            "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"
            Dim pom_zapytanie As String = ""
            For Each DataRow_ITEM As DataRow In Tabela_dostawcow.Rows
                licz += 1

                ' The check runs before the row is processed, so the 51st row causes the exit and
                ' only 50 contractors are inserted.
                If demo Then
                    If licz > 50 Then
                        JK_Czy_Demo()
                        TSL_Status.Text = "Zakończono import dostawców (" & licz & ")"
                        TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                TSL_Status.Text = "Import dostawców (" & licz & " z " & ile & ")..."
                TS_Lewy.Refresh()
                ' The next id is read for every row from max(id_kontrahenta), with 0 passed to
                ' JK_Null as the fallback, so the first contractor in an empty table gets id 1 and
                ' each insert has to be finished before the next lookup. The same value is also
                ' used as the contractor's ID_PLATNIKA, which makes each contractor its own payer.
                TB_MAX_ID = Tabela_Select("max(id_kontrahenta) as max_ID", "KONTRAHENT", "", "", False)
                Dim max_ID As Integer = JK_Null(TB_MAX_ID.Rows(0)("max_ID"), 0)
                ' Apostrophes are replaced by spaces rather than doubled in every free-text field,
                ' so O'Brien is stored as O Brien; only INDEKS keeps its apostrophes, doubled.
                pom_Nazwa = Replace(JK_Null(DataRow_ITEM("NAZWA"), ""), "'", " ")
                ' The full name is NAZWA and NAZWA1 on two lines separated by CR LF; these two
                ' fields are joined directly, without JK_Null.
                pom_Nazwa_1 = Replace(DataRow_ITEM("NAZWA") & Chr(13) & Chr(10) & DataRow_ITEM("NAZWA1"), "'", " ")
                pom_NR_IDENT = Replace(JK_Null(DataRow_ITEM("NR_IDENT"), ""), "'", " ")
                ' UWAGI collects remarks, phone, fax, four description fields, bank, two persons,
                ' e-mail and DYR_WL in that order, one per line, with CR LF between them and none
                ' after the last.
                pom_UWAGI = Replace(JK_Null(DataRow_ITEM("UWAGI"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("TEL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("FAX"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS3"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS4"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("BANK"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("EMAIL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("DYR_WL"), ""), "'", " ")

                ' ADRES1 is split by position: its first six characters become the postal code and
                ' everything from the seventh character on becomes MIEJSCOWOSC. For 12-345 Town,
                ' the code is 12-345 and the town is ' Town', keeping the separating space.
                pom_Adres_1 = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 7)
                pom_Adres_2 = Replace(JK_Null(DataRow_ITEM("ADRES2"), ""), "'", " ")
                pom_Adres_kod = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 1, 6)

                ' The country is PL for both SYM_KRAJU and SYM_KRAJU_KOR; the KRAJ_ZAGR column
                ' only affects the KontrahentUE flag set in inne.
                pom_kraj = "PL"
                ' Values in column order: the new id, group, firm and classification 1
                ' (classification is later overwritten by inne), name, PL, the own id as payer,
                ' full name, ODBIORCA 0, DOSTAWCA 1, NIP, VAT payer 1, limit 0, payment form
                ' gotówka, terms 0, priority 2, UWAGI, the address parts, an import note with the
                ' current timestamp, POCHODZ, PROFIL and PROFIL1 in POLE1 to POLE3, six empty POLE
                ' fields, INDEKS in POLE10, and KLUCZ built from name, NIP, postal code and both
                ' address lines.
                pom_zapytanie = (max_ID + 1) & ",1,1,1,'" & pom_Nazwa & "','PL'," & (max_ID + 1) & ",'" & pom_Nazwa_1 & "',0,1,'" & pom_NR_IDENT & " '," & _
                "1,0.0000,'gotówka',0,0,2,'" & pom_UWAGI & "', '" & pom_Adres_kod & "','" & pom_Adres_1 & "','" & _
                pom_Adres_2 & "',0,'" & pom_NR_IDENT & "','automatyczny import z E-M-S " & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & _
                Replace(JK_Null(DataRow_ITEM("POCHODZ"), ""), "'", " ") & "','" & Replace(JK_Null(DataRow_ITEM("PROFIL"), ""), "'", " ") & "','" & _
                Replace(JK_Null(DataRow_ITEM("PROFIL1"), ""), "'", " ") & "','','','','','','','" & _
                Replace(Replace(JK_Null(DataRow_ITEM("INDEKS"), ""), "'", "''"), ",", ".") & "',0,'" & pom_Nazwa & " " & pom_NR_IDENT & " " & pom_Adres_kod & " " & pom_Adres_1 & " " & pom_Adres_2 & "',0,'" & pom_kraj & "','','Dowód osobisty','',0,0,0,0,0,0,0.0000,0,1,0,0,0,0,'',0,'',0,1,0.00,0"

                ' The new id is passed so a failure is logged with the contractor id; NR_REK is
                ' logged as 0 because no DBF row number is passed. The following inne,
                ' limit_kupiecki and bank steps still run for the same id whatever this insert
                ' returns.
                Tab_Wyk_Pol_Mes("insert into kontrahent (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")

                ' inne fills the fields the insert leaves at defaults: the payment term from
                ' termin, the salesperson from HANDLOWIEC, KOD_KONTRAHENTA from KONTO and the
                ' classification from GRUPA.
                inne(max_ID + 1, JK_Null(DataRow_ITEM("HANDLOWIEC"), ""), Replace(JK_Null(DataRow_ITEM("KONTO"), ""), "'", " ").Trim, JK_Null(DataRow_ITEM("GRUPA"), ""), JK_Null(DataRow_ITEM("KRAJ_ZAGR"), ""), JK_Null(DataRow_ITEM("termin"), 0))
                ' A nonzero KREDYT switches the contractor to a credit limit with transfer
                ' payment.
                limit_kupiecki(max_ID + 1, JK_Null(DataRow_ITEM("KREDYT"), 0))

                ' The bank is identified by characters 3 to 10 of KONTO_BANK, looked up in
                ' BANKI.NUMER_BANKU; with no match, no account row is created.
                id_banku = 1
                Dim Tabela_banki As DataTable = Tabela_Select("ID_BANKU", "BANKI", "(NUMER_BANKU = '" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "')", "", False)
                If Tabela_banki.Rows.Count > 0 Then

                    pola_ins = "ID_KONTRAHENTA, NUMER_RACHUNKU, SYM_WALUTY, ID_BANKU, LK, AKTYWNY, NAZWA"
                    id_banku = Tabela_banki.Rows(0)("ID_BANKU")
                    ' For a 26-character account 12345678901234567890123456: LK is 12,
                    ' NUMER_RACHUNKU is 345678901234567890123456, ID_BANKU is the found bank and
                    ' NAZWA is 34567890-1234567890123456. The currency is always PLN and the
                    ' account is stored as active.
                    pom_zapytanie = (max_ID + 1) & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3), "'", "''") & "','PLN'," & id_banku & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 1, 2), "'", "''") & "',1,'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "-" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 11), "'", "''") & "'"

                    Tab_Wyk_Pol_Mes("insert into RACHUNEK_KONTRAHENTA (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")
                    ' pola_ins is shared by both inserts: it was switched to the account columns
                    ' above and must be restored here, otherwise the next row's contractor insert
                    ' would be sent with the account column list. Restoring inside this If is
                    ' enough because the list is changed only inside it.
                    pola_ins = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
                    " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
                    " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
                    " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
                    " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
                    "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
                    "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"

                End If
                Odswiez_Licznik("Import dostawców", licz, ile)

            Next
            TSL_Status.Text = "Zakończono import dostawców (" & licz & ")"
            TS_Lewy.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Same contractor import as Importuj_DOSTAW, but reading the file configured under Plik z PZ
    ''' _DOSTAW.DBF; rows are inserted as suppliers with the same id, address, bank and POLE10
    ''' rules.
    ''' </summary>
    Private Sub Importuj_DOSTAW_PZ()
        TSL_Status.Text = "Wczytywanie pliku " & Rejestr_Odczytaj("Plik z PZ _DOSTAW.DBF").ToString.Trim & "  ..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()

        Dim Tabela_dostawcow As DataTable = Tabela_Select_DBFIV("*", Rejestr_Odczytaj("Plik z PZ _DOSTAW.DBF").ToString.Trim, "", "", Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim)
        If Tabela_dostawcow.Rows.Count > 0 Then
            Dim ile As Integer = Tabela_dostawcow.Rows.Count
            Dim licz As Integer = 0
            TSL_Status.Text = "Import dostawców (0 z " & ile & ")..."
            TSL_Status.Visible = True
            TS_Lewy.Refresh()
            Dim pom_Nazwa, pom_Nazwa_1, pom_NR_IDENT, pom_UWAGI, pom_Adres_1, pom_Adres_kod, pom_Adres_2, pom_kraj As String
            Dim id_banku As Integer
            Dim TB_MAX_ID As DataTable

            Dim pola_ins As String = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
            " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
            " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
            " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
            " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
            "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
            "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"
            Dim pom_zapytanie As String = ""
            For Each DataRow_ITEM As DataRow In Tabela_dostawcow.Rows
                licz += 1

                If demo Then
                    If licz > 50 Then
                        JK_Czy_Demo()
                        TSL_Status.Text = "Zakończono import dostawców (" & licz & ")"
                        TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                TSL_Status.Text = "Import dostawców (" & licz & " z " & ile & ")..."
                TS_Lewy.Refresh()
                ' No check against existing KONTRAHENT rows is made before the insert, so a
                ' contractor present in both supplier files is not filtered out here.
                TB_MAX_ID = Tabela_Select("max(id_kontrahenta) as max_ID", "KONTRAHENT", "", "", False)
                Dim max_ID As Integer = JK_Null(TB_MAX_ID.Rows(0)("max_ID"), 0)
                pom_Nazwa = Replace(JK_Null(DataRow_ITEM("NAZWA"), ""), "'", " ")
                pom_Nazwa_1 = Replace(DataRow_ITEM("NAZWA") & Chr(13) & Chr(10) & DataRow_ITEM("NAZWA1"), "'", " ")
                pom_NR_IDENT = Replace(JK_Null(DataRow_ITEM("NR_IDENT"), ""), "'", " ")
                pom_UWAGI = Replace(JK_Null(DataRow_ITEM("UWAGI"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("TEL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("FAX"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS3"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS4"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("BANK"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("EMAIL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("DYR_WL"), ""), "'", " ")

                pom_Adres_1 = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 7)
                pom_Adres_2 = Replace(JK_Null(DataRow_ITEM("ADRES2"), ""), "'", " ")
                pom_Adres_kod = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 1, 6)

                pom_kraj = "PL"
                ' Identical to the supplier value list in Importuj_DOSTAW, including the 0,1
                ' recipient and supplier flags after the full name.
                pom_zapytanie = (max_ID + 1) & ",1,1,1,'" & pom_Nazwa & "','PL'," & (max_ID + 1) & ",'" & pom_Nazwa_1 & "',0,1,'" & pom_NR_IDENT & " '," & _
                "1,0.0000,'gotówka',0,0,2,'" & pom_UWAGI & "', '" & pom_Adres_kod & "','" & pom_Adres_1 & "','" & _
                pom_Adres_2 & "',0,'" & pom_NR_IDENT & "','automatyczny import z E-M-S " & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & _
                Replace(JK_Null(DataRow_ITEM("POCHODZ"), ""), "'", " ") & "','" & Replace(JK_Null(DataRow_ITEM("PROFIL"), ""), "'", " ") & "','" & _
                Replace(JK_Null(DataRow_ITEM("PROFIL1"), ""), "'", " ") & "','','','','','','','" & _
                Replace(Replace(JK_Null(DataRow_ITEM("INDEKS"), ""), "'", "''"), ",", ".") & "',0,'" & pom_Nazwa & " " & pom_NR_IDENT & " " & pom_Adres_kod & " " & pom_Adres_1 & " " & pom_Adres_2 & "',0,'" & pom_kraj & "','','Dowód osobisty','',0,0,0,0,0,0,0.0000,0,1,0,0,0,0,'',0,'',0,1,0.00,0"

                Tab_Wyk_Pol_Mes("insert into kontrahent (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")

                inne(max_ID + 1, JK_Null(DataRow_ITEM("HANDLOWIEC"), ""), Replace(JK_Null(DataRow_ITEM("KONTO"), ""), "'", " ").Trim, JK_Null(DataRow_ITEM("GRUPA"), ""), JK_Null(DataRow_ITEM("KRAJ_ZAGR"), ""), JK_Null(DataRow_ITEM("termin"), 0))
                limit_kupiecki(max_ID + 1, JK_Null(DataRow_ITEM("KREDYT"), 0))

                id_banku = 1
                Dim Tabela_banki As DataTable = Tabela_Select("ID_BANKU", "BANKI", "(NUMER_BANKU = '" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "')", "", False)
                If Tabela_banki.Rows.Count > 0 Then

                    pola_ins = "ID_KONTRAHENTA, NUMER_RACHUNKU, SYM_WALUTY, ID_BANKU, LK, AKTYWNY, NAZWA"
                    id_banku = Tabela_banki.Rows(0)("ID_BANKU")
                    pom_zapytanie = (max_ID + 1) & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3), "'", "''") & "','PLN'," & id_banku & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 1, 2), "'", "''") & "',1,'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "-" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 11), "'", "''") & "'"

                    Tab_Wyk_Pol_Mes("insert into RACHUNEK_KONTRAHENTA (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")
                    ' Restores the contractor column list after the account insert, for the same
                    ' reason as in Importuj_DOSTAW.
                    pola_ins = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
                    " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
                    " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
                    " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
                    " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
                    "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
                    "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"

                End If
                Odswiez_Licznik("Import dostawców", licz, ile)

            Next
            TSL_Status.Text = "Zakończono import dostawców (" & licz & ")"
            TS_Lewy.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Imports the recipient DBF with the same mapping as the supplier importers, except that
    ''' ODBIORCA is 1 and DOSTAWCA is 0; it runs first when several contractor checkboxes are set.
    ''' </summary>
    Private Sub Importuj_ODBIOR()
        TSL_Status.Text = "Wczytywanie pliku " & Rejestr_Odczytaj("Plik _ODBIOR.DBF").ToString.Trim & "  ..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()
        Dim Tabela_odbiorcow As DataTable = Tabela_Select_DBFIV("*", Rejestr_Odczytaj("Plik _ODBIOR.DBF").ToString.Trim, "", "", Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim)
        If Tabela_odbiorcow.Rows.Count > 0 Then
            Dim ile As Integer = Tabela_odbiorcow.Rows.Count
            Dim licz As Integer = 0
            TSL_Status.Text = "Import odbiorców (0 z " & ile & ")..."
            TSL_Status.Visible = True
            TS_Lewy.Refresh()

            Dim pom_Nazwa, pom_Nazwa_1, pom_NR_IDENT, pom_UWAGI, pom_Adres_1, pom_Adres_kod, pom_Adres_2, pom_kraj As String
            Dim id_banku As Integer
            Dim TB_MAX_ID As DataTable

            Dim pom_zapytanie As String = ""
            Dim pola_ins As String = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
            " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
            " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
            " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
            " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
            "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
            "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"
            For Each DataRow_ITEM As DataRow In Tabela_odbiorcow.Rows
                licz += 1

                If demo Then
                    If licz > 50 Then
                        JK_Czy_Demo()
                        TSL_Status.Text = "Zakończono import odbiorców (" & licz & ")"
                        TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                TSL_Status.Text = "Import dostawców (" & licz & " z " & ile & ")..."
                TS_Lewy.Refresh()
                ' Ids again come from the current maximum per row, so recipients and suppliers
                ' imported in one run share one growing id sequence.
                TB_MAX_ID = Tabela_Select("max(id_kontrahenta) as max_ID", "KONTRAHENT", "", "", False)
                Dim max_ID As Integer = JK_Null(TB_MAX_ID.Rows(0)("max_ID"), 0)
                pom_Nazwa = Replace(JK_Null(DataRow_ITEM("NAZWA"), ""), "'", " ")
                pom_Nazwa_1 = Replace(DataRow_ITEM("NAZWA") & Chr(13) & Chr(10) & DataRow_ITEM("NAZWA1"), "'", " ")
                pom_NR_IDENT = Replace(JK_Null(DataRow_ITEM("NR_IDENT"), ""), "'", " ")
                pom_UWAGI = Replace(JK_Null(DataRow_ITEM("UWAGI"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("TEL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("FAX"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS3"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OPIS4"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("BANK"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA1"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("OSOBA2"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("EMAIL"), ""), "'", " ") & Chr(13) & Chr(10)
                pom_UWAGI &= Replace(JK_Null(DataRow_ITEM("DYR_WL"), ""), "'", " ")

                pom_Adres_1 = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 7)
                pom_Adres_2 = Replace(JK_Null(DataRow_ITEM("ADRES2"), ""), "'", " ")
                pom_Adres_kod = Mid(Replace(JK_Null(DataRow_ITEM("ADRES1"), ""), "'", " "), 1, 6)

                pom_kraj = "PL"
                ' The only value that differs from the supplier lists is here: 1,0 after the full
                ' name marks the row as a recipient, not a supplier.
                pom_zapytanie = (max_ID + 1) & ",1,1,1,'" & pom_Nazwa & "','PL'," & (max_ID + 1) & ",'" & pom_Nazwa_1 & "',1,0,'" & pom_NR_IDENT & " '," & _
                "1,0.0000,'gotówka',0,0,2,'" & pom_UWAGI & "', '" & pom_Adres_kod & "','" & pom_Adres_1 & "','" & _
                pom_Adres_2 & "',0,'" & pom_NR_IDENT & "','automatyczny import z E-M-S " & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & _
                Replace(JK_Null(DataRow_ITEM("POCHODZ"), ""), "'", " ") & "','" & Replace(JK_Null(DataRow_ITEM("PROFIL"), ""), "'", " ") & "','" & _
                Replace(JK_Null(DataRow_ITEM("PROFIL1"), ""), "'", " ") & "','','','','','','','" & _
                Replace(Replace(JK_Null(DataRow_ITEM("INDEKS"), ""), "'", "''"), ",", ".") & "',0,'" & pom_Nazwa & " " & pom_NR_IDENT & " " & pom_Adres_kod & " " & pom_Adres_1 & " " & pom_Adres_2 & "',0,'" & pom_kraj & "','','Dowód osobisty','',0,0,0,0,0,0,0.0000,0,1,0,0,0,0,'',0,'',0,1,0.00,0"

                Tab_Wyk_Pol_Mes("insert into kontrahent (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")

                inne(max_ID + 1, JK_Null(DataRow_ITEM("HANDLOWIEC"), ""), Replace(JK_Null(DataRow_ITEM("KONTO"), ""), "'", " ").Trim, JK_Null(DataRow_ITEM("GRUPA"), ""), JK_Null(DataRow_ITEM("KRAJ_ZAGR"), ""), JK_Null(DataRow_ITEM("termin"), 0))
                limit_kupiecki(max_ID + 1, JK_Null(DataRow_ITEM("KREDYT"), 0))

                id_banku = 1
                Dim Tabela_banki As DataTable = Tabela_Select("ID_BANKU", "BANKI", "(NUMER_BANKU = '" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "')", "", False)
                If Tabela_banki.Rows.Count > 0 Then

                    pola_ins = "ID_KONTRAHENTA, NUMER_RACHUNKU, SYM_WALUTY, ID_BANKU, LK, AKTYWNY, NAZWA"
                    id_banku = Tabela_banki.Rows(0)("ID_BANKU")
                    pom_zapytanie = (max_ID + 1) & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3), "'", "''") & "','PLN'," & id_banku & ",'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 1, 2), "'", "''") & "',1,'" & _
                   Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 3, 8), "'", "''") & "-" & Replace(Mid(JK_Null(DataRow_ITEM("KONTO_BANK"), ""), 11), "'", "''") & "'"

                    Tab_Wyk_Pol_Mes("insert into RACHUNEK_KONTRAHENTA (" & pola_ins & ") values (" & pom_zapytanie & ")", max_ID + 1, "0")
                    ' Restores the contractor column list so the next row's insert uses the
                    ' KONTRAHENT columns again.
                    pola_ins = "ID_KONTRAHENTA, ID_GRUPY, ID_FIRMY, ID_KLASYFIKACJI, NAZWA, SYM_KRAJU, ID_PLATNIKA, NAZWA_PELNA, ODBIORCA, DOSTAWCA, NIP, PLATNIK_VAT, LIMIT_KUPIECKI, FORMA_PLATNOSCI, TERMIN_NALEZNOSCI, TERMIN_ZOBOWIAZAN, PRIORYTET, UWAGI, " & _
                    " KOD_POCZTOWY, MIEJSCOWOSC, ULICA_LOKAL, FLAGA_STANU, NIPL, KTO_WPISAL, POLE1, " & _
                    " POLE2,  POLE3,  POLE4,  POLE5,  POLE6,  POLE7,  POLE8,  POLE9,  POLE10,     KontrahentUE,   KLUCZ, " & _
                    " UTWORZONY_W_SYSTEMIE_ZEWNETRZNYM,   SYM_KRAJU_KOR,  PESEL,          DOKUMENT_TOZSAMOSCI_NAZWA, " & _
                    " RAKS_KOD_KONTRAHENTA,   BLOKOWANIE,     Incydentalny,   ZABLOKOWANY,    AUTOFISKALIZACJA," & _
                    "   ZBIORCZE_PLATNOSCI,     LOJAL_PKT,  LOJAL_WARTOSC,      MP,     PODLEGA_PROMOCJI,   WEWNETRZNY,     OPERATOR_PLATNOSCI,     " & _
                    "ZGODA_NA_FAKTURY_ELEKTRONICZNE, ID_ETYKIETY, NR_AKCYZOWY, AKCYZA_ZWOLNIONY, DOM_SYM_WAL, VAT_CZYNNY, PRG_LOJAL, PRG_LOJAL_KWOTA, DNI_PO_TERMINIE"

                End If
                Odswiez_Licznik("Import odbiorców", licz, ile)

            Next

            TSL_Status.Text = "Zakończono import odbiorców (" & licz & ")"
            TS_Lewy.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Completes a just-inserted contractor with one UPDATE: payment term, salesperson id,
    ''' KOD_KONTRAHENTA, classification and, when it applies, the EU flag. _Index is written between
    ''' quotes as given; the callers have already replaced apostrophes in KONTO with spaces and
    ''' trimmed it.
    ''' </summary>
    Private Sub inne(_MaxID As Integer, _Handl As String, _Index As String, KLAS As String, KRAJ_ZAGR As String, _termin As Integer)
        Dim id_klasyfikacji As Integer
        Dim pom_UE As String

        ' The salesperson code is passed as it is to Module1.Oddaj_Handlowca, and its result is
        ' written as ID_HANDLOWCA.
        Dim id_handlowca As Integer = Module1.Oddaj_Handlowca(_Handl)

        ' Classification defaults to 1, the same id as NIEPRZYPISANY, so any GRUPA text not listed
        ' below, including an empty one, ends up as 1. The group is trimmed before matching, so '
        ' HANDEL ' gives 9.
        id_klasyfikacji = 1
        Select Case KLAS.Trim
            Case "NIEPRZYPISANY" : id_klasyfikacji = 1
            Case "ADMINISTRA" : id_klasyfikacji = 2
            Case "ALFAREX" : id_klasyfikacji = 3
            Case "ARCHITEKCI" : id_klasyfikacji = 4
            Case "DEVELOPER" : id_klasyfikacji = 5
            Case "EKSPORT UE" : id_klasyfikacji = 6
            Case "GOSP.ROLNE" : id_klasyfikacji = 7
            Case "GRUPA" : id_klasyfikacji = 8
            Case "HANDEL" : id_klasyfikacji = 9
            Case "INSTAL GD" : id_klasyfikacji = 10
            Case "INSTAL TB" : id_klasyfikacji = 11
            Case "INSTALATOR" : id_klasyfikacji = 12
            Case "INSTYTUCJA" : id_klasyfikacji = 13
            Case "KL.INDYWID" : id_klasyfikacji = 14
            Case "KONTRAKTOR" : id_klasyfikacji = 15
            Case "OEM" : id_klasyfikacji = 16
            Case "PEC" : id_klasyfikacji = 17
            Case "PRODUCENT" : id_klasyfikacji = 18
            Case "PROJEKTANT" : id_klasyfikacji = 19
            Case "PRZEMYSŁ" : id_klasyfikacji = 20
            Case "SERWISPALN" : id_klasyfikacji = 21
            Case "SP.MIESZK." : id_klasyfikacji = 22
            Case "UZDAT WODY" : id_klasyfikacji = 23
            Case "WODOCIĄGI" : id_klasyfikacji = 24
        End Select

        pom_UE = ""
        ' KRAJ_ZAGR of exactly U or E adds KontrahentUE=1 to the SET list; any other value leaves
        ' the column at the 0 written by the insert.
        If KRAJ_ZAGR = "U" Or KRAJ_ZAGR = "E" Then pom_UE = " , KontrahentUE=1 "
        ' _termin is written without quotes, so it must be numeric; the termin DBF column falls
        ' back to 0 through JK_Null.
        Tab_Wyk_Pol_Mes("Update kontrahent  set  TERMIN_NALEZNOSCI= " & _termin & ", ID_HANDLOWCA= " & id_handlowca & " , KOD_KONTRAHENTA='" & _Index & "',  ID_KLASYFIKACJI= " & id_klasyfikacji & " " & pom_UE & "  where ID_KONTRAHENTA=" & _MaxID, _MaxID, "0")

    End Sub
    ''' <summary>
    ''' Sets LIMIT_KUPIECKI, payment form przelew and BLOKOWANIE 4 only for a nonzero KREDYT; zero
    ''' leaves the insert defaults of 0.0000 and gotówka.
    ''' </summary>
    Private Sub limit_kupiecki(_maxID As Integer, KREDYT As Double)
        If KREDYT = 0 Then
        Else
            ' KREDYT is turned into text with the current culture and any comma is replaced by a
            ' dot so SQL reads it as a decimal: 2500,5 under a comma culture becomes 2500.5.
            Tab_Wyk_Pol_Mes("Update kontrahent  set   LIMIT_KUPIECKI= " & Replace(KREDYT, ",", ".") & " , FORMA_PLATNOSCI='przelew' , BLOKOWANIE=4  where ID_KONTRAHENTA=" & _maxID, _maxID, "0")
        End If
    End Sub
    ''' <summary>
    ''' Runs one SQL text through Tabela_WykonajPolecenie_Message_Ex and treats any non-empty
    ''' returned string as an error. Errors are not thrown: they are appended to Form_Status with
    ''' the given id and record number, and the caller goes on with its next statement.
    ''' </summary>
    Public Sub Tab_Wyk_Pol_Mes(pom_zapytanie As String, _ID As Object, _Nr_rek As Object)
        message_bad = Tabela_WykonajPolecenie_Message_Ex(pom_zapytanie, False)
        If message_bad <> "" Then

            ' The window is recreated when hidden, so the first error of a run, or one after the
            ' user closed the window, opens a new window.
            If Form_Status.Visible = False Then
                Form_Status = New JK_Biblioteka_1.Form_Status()
                Form_Status.Show()
                Form_Status.Button_Zamknij.Enabled = True
            End If
            Form_Status.Dodaj_Opis("#CBłąd dodawania pozycji (" & _ID & " NR_REK=" & _Nr_rek & ")  " & message_bad)
        End If
    End Sub
    ''' <summary>
    ''' Creates opening-balance warehouse documents covering every article in ARTYKUL, each position
    ''' with quantity 0.01 and purchase price 100000. Documents are opened when needed, filled with
    ''' up to 100 positions and closed when the article counter reaches a multiple of 100; a last,
    ''' partly filled document is closed after the loop.
    ''' </summary>
    Private Sub Importuj_PW()
        TSL_Status.Text = "Generowanie PW - BO..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()
        Dim DT_Artykuly As DataTable = Tabela_Select("ID_ARTYKULU", "ARTYKUL", "", "", False)
        If DT_Artykuly.Rows.Count > 0 Then
            Dim ArrL_VAT As New ArrayList
            Dim ile As Integer = DT_Artykuly.Rows.Count
            Dim lp As Integer = 0
            TSL_Status.Text = "Generowanie PW (0 z " & ile & ")..."
            TSL_Status.Visible = True
            TS_Lewy.Refresh()
            ' Employee id for the closing call; it stays 0 when the fixed user has no row in
            ' pracownik.
            Dim DT_ID_PRACOWNIKA As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & pom_IdUzytkownika, "", False)
            Dim pom_ID_PRACOWNIKA As Integer = 0
            If DT_ID_PRACOWNIKA.Rows.Count > 0 Then pom_ID_PRACOWNIKA = DT_ID_PRACOWNIKA.Rows(0)("id_pracownika")
            ' Rows(0) requires a document type with signature PW for the firm; without one this
            ' line throws and nothing is generated.
            Dim id_typu As Integer = Tabela_Select("id_typu", "typ_dokumentu_magazynowego", "sygnatura = 'PW' and ID_FIRMY = " & pom_idfirmy, "", False).Rows(0)("id_typu")

            Dim czy_jest_PW As Boolean = False
            Dim id_powst_dokumentu As Integer
            ' An empty index always takes the blank-string branch of oddaj_Kontrahenta, so the
            ' document contractor is the one with pole10 '99999' and the status window opens with
            ' a substitution note.
            Dim id_kontrahenta As Integer = oddaj_Kontrahenta("", "", False)
            ' A fixed number is passed as the document date to every procedure call; it is the
            ' same on every run and does not depend on today's date.
            Dim DATA_MSS As Double = CDate("1996-01-01").ToOADate + 36163

            ' zmiana means the next article must open a new document; czy_jest_PW means a document
            ' is open and not yet closed. zmiana starts True so the first article opens one.
            Dim zmiana As Boolean = True
            Dim suma_netto As Double = 0
            Dim suma_VAT As Double = 0
            For Each DataRow_ITEM_2 As DataRow In DT_Artykuly.Rows
                lp += 1
                ' The 51st article stops the loop before any work on it, and the open document is
                ' then closed after the loop.
                If demo Then
                    If lp > 50 Then
                        JK_Czy_Demo()
                        TSL_Status.Text = "Zakończono generowanie PW (" & lp & ")"
                        TS_Lewy.Refresh()
                        Exit For
                    End If
                End If
                Dim pom_komendy As String = ""
                ' AP_DodajWTleDokMag_Server returns the new document id through an OUTPUT
                ' variable, which the trailing select turns into a one-row result read here; every
                ' position until the next close goes to this id.
                If zmiana = True Then
                    suma_netto = 0
                    suma_VAT = 0
                    TSL_Status.Text = "Generowanie PW (" & lp & " z " & ile & ")..."
                    TS_Lewy.Refresh()
                    pom_komendy = "Declare @id_powst_dokumentu numeric" & Chr(13) & Chr(10)
                    pom_komendy &= "exec AP_DodajWTleDokMag_Server " & pom_idfirmy & ", 0, " & pom_IdMagazynu & ", " & DATA_MSS & ", " & id_typu & ", " & id_kontrahenta & ", 1, 0, 'PZ', 'Z', 'Netto', " & pom_IdUzytkownika & ", @id_powst_dokumentu OUTPUT" & Chr(13) & Chr(10)
                    pom_komendy &= "select  @id_powst_dokumentu as id_powst_dokumentu" & Chr(13) & Chr(10)
                    Dim DT_wynik As DataTable = Tabela_WykonajPolecenie_ExecuteReader(pom_komendy, False)
                    id_powst_dokumentu = DT_wynik.Rows(0)("id_powst_dokumentu")
                    zmiana = False
                    czy_jest_PW = True
                End If

                ' Re-reads the article by id to get its purchase VAT; the inner loop runs once for
                ' each returned row.
                Dim DT_STAN_TOWARU As DataTable = Tabela_Select("ID_ARTYKULU,VAT_ZAKUPU", "ARTYKUL", "ID_ARTYKULU=" & DataRow_ITEM_2("ID_ARTYKULU"), "", False)
                For Each DataRow_ITEM_3 As DataRow In DT_STAN_TOWARU.Rows
                    TSL_Status.Text = "Generowanie PW (" & lp & " z " & ile & ") "
                    TS_Lewy.Refresh()
                    Dim ID_ARTYKULU As Object = DataRow_ITEM_3("ID_ARTYKULU")
                    Dim ILOSC As String = "0.01"
                    Dim vat_ = 0
                    ' Any failure converting VAT_ZAKUPU, such as a database null, falls back to a
                    ' rate of 0.
                    Try
                        vat_ = DataRow_ITEM_3("VAT_ZAKUPU")
                    Catch ex As Exception
                        vat_ = 0
                    End Try
                    Dim CENA_DETAL As String = "0.01"
                    Dim CENA_NABYCIA As String = "100000"
                    ' The strings go through VB's implicit conversion, which uses the current
                    ' culture, hence the dot-to-comma swap. 0,01 times 100000 adds 1000 to
                    ' suma_netto per article, so a full document of 100 positions totals 100000.
                    suma_netto += Replace(ILOSC, ".", ",") * Replace(CENA_NABYCIA, ".", ",")
                    suma_VAT += Replace(CENA_DETAL, ".", ",") * Replace(CENA_NABYCIA, ".", ",")
                    ' The position's net value and its VAT rate go into ArrL_VAT; the closing call
                    ' takes its totals from podsumuj_pozycje_do_pom_tab_VAT over the same list.
                    Call dodaj_pozycje_do_pom_tab_VAT(ArrL_VAT, Replace(ILOSC, ".", ",") * CENA_NABYCIA, vat_)
                    ' One batch per position: the declared variables live only for this batch, so
                    ' the exec and the following Update must stay in the same string for
                    ' @r_id_poz_dok to reach the Update.
                    pom_komendy = "Declare  @r_id_poz_dok numeric, @skrot_jedn varchar(5), @przelicznik int, @KodVatZakupu varchar(5), @CenaNettoZakupu decimal(16,2), @CenaBruttoZakupu decimal(16,2), @wartosc_pozycji_netto decimal(14,2), @wartosc_pozycji_brutto decimal(14,2), @err_cichy varchar(255), @ret tinyint" & Chr(13) & Chr(10)
                    pom_komendy &= "select @skrot_jedn = j.skrot from ARTYKUL a inner join jednostka j on a.id_jednostki = j.id_jednostki inner join pozycja_zamowienia pz on pz.id_artykulu = a.id_artykulu where a.id_artykulu = " & ID_ARTYKULU & Chr(13) & Chr(10)
                    pom_komendy &= "exec  JL_ZatwierdzPozycje_Server " & id_powst_dokumentu & ", null, " & ID_ARTYKULU & ", 'P', 'T', 'szt.', 1, " & CENA_NABYCIA & ", '" & vat_ & "', " & ILOSC & ", " & CENA_DETAL & ", 0, 0, 0, 2, 0, 2, 'FIFO', 1, " & DATA_MSS & ", 'Z', 0, 0, '', '', 0, 0, 0, @wartosc_pozycji_netto OUTPUT, @wartosc_pozycji_brutto OUTPUT, @r_id_poz_dok OUTPUT, 0, @err_cichy OUTPUT, 'k',0" & Chr(13) & Chr(10)
                    ' Points the new position's original, corrected and correction links at itself
                    ' and sets its FLAGA_STANU to 0.
                    pom_komendy &= "Update POZYCJA_DOKUMENTU_MAGAZYNOWEGO set ID_POZ_ORYGINALNEJ = @r_id_poz_dok, ID_OST_KOREKTY = @r_id_poz_dok, ID_POZ_KORYGOWANEJ = @r_id_poz_dok, ID_POW_KOREKTY = @r_id_poz_dok, FLAGA_STANU = 0 from pozycja_dokumentu_magazynowego p where p.id_poz_dok_mag = @r_id_poz_dok" & Chr(13) & Chr(10)
                    ' Failures are logged with ids 0 and 0, so a failing position can only be
                    ' matched to its article by its order in the log.
                    Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Closes the current document after every hundredth article, at lp 100, 200 and so
                ' on. With 250 articles, three documents result, holding 100, 100 and 50
                ' positions.
                If lp \ 100 = lp / 100 Then
                    pom_komendy = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & Chr(13) & Chr(10)
                    pom_komendy &= "exec JL_PobierzFormatNumeracji_Server " & pom_idfirmy & ", 1, " & id_typu & ", " & pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & Chr(13) & Chr(10)
                    ' JL_PobierzFormatNumeracji_Server fills the numbering variables in the same
                    ' batch; the close then numbers the document automatically with <auto> and
                    ' stores the description PW - BO.
                    pom_komendy &= "exec JL_ZatwierdzDokumentMagazynowy_Server " & id_powst_dokumentu & ", " & id_typu & ", 'PZ', " & DATA_MSS & ", " & id_kontrahenta & "," & pom_IdMagazynu & ", 1, 0," & Replace(suma_netto, ",", ".") & ", " & podsumuj_pozycje_do_pom_tab_VAT(ArrL_VAT, "Netto") & ", null, '<auto>', @num_format, @okresnumeracji, @parametr1, @parametr2, " & pom_idfirmy & ", " & pom_IdMagazynu & ", 'Netto', " & Replace(suma_netto, ",", ".") & ", " & podsumuj_pozycje_do_pom_tab_VAT(ArrL_VAT, "Netto") & ", 0, 0, 0, 0, 0, 0, " & pom_IdUzytkownika & ", " & pom_ID_PRACOWNIKA & ", 'PW - BO', 0, '', 0, @errmsg OUTPUT " & Chr(13) & Chr(10)
                    Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
                    zmiana = True
                    ' A fresh list per document keeps the VAT totals of one document out of the
                    ' next.
                    ArrL_VAT = New ArrayList
                    czy_jest_PW = False
                End If

                Odswiez_Licznik("Generowanie PW", lp, ile)
            Next
            ' Closes the last document when the article count is not a multiple of 100 or the demo
            ' cap stopped the loop; with exactly 100 or 200 articles, czy_jest_PW is already False
            ' and nothing is sent.
            If czy_jest_PW = True Then
                Dim pom_komendy As String = ""
                pom_komendy = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & Chr(13) & Chr(10)
                pom_komendy &= "exec JL_PobierzFormatNumeracji_Server " & pom_idfirmy & ", 1, " & id_typu & ", " & pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & Chr(13) & Chr(10)
                pom_komendy &= "exec JL_ZatwierdzDokumentMagazynowy_Server " & id_powst_dokumentu & ", " & id_typu & ", 'PZ', " & DATA_MSS & ", " & id_kontrahenta & "," & pom_IdMagazynu & ", 1, 0," & Replace(suma_netto, ",", ".") & ", " & podsumuj_pozycje_do_pom_tab_VAT(ArrL_VAT, "Netto") & ", null, '<auto>', @num_format, @okresnumeracji, @parametr1, @parametr2, " & pom_idfirmy & ", " & pom_IdMagazynu & ", 'Netto', " & Replace(suma_netto, ",", ".") & ", " & podsumuj_pozycje_do_pom_tab_VAT(ArrL_VAT, "Netto") & ", 0, 0, 0, 0, 0, 0, " & pom_IdUzytkownika & ", " & pom_ID_PRACOWNIKA & ", 'PW - BO', 0, '', 0, @errmsg OUTPUT " & Chr(13) & Chr(10)
                Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
            End If
            TSL_Status.Text = "Zakończono generowanie PW (" & lp & ")"
            TS_Lewy.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Builds opening-balance documents from pw.txt in the DBF folder instead of from all articles.
    ''' Each line is split on semicolons: field 0 is the catalogue index looked up in
    ''' ARTYKUL.INDEKS_KATALOGOWY, field 1 the purchase price and field 2 the quantity. Opening,
    ''' batching and closing follow Importuj_PW, with the totals taken from suma_netto and suma_VAT.
    ''' </summary>
    Private Sub Importuj_PW_plik()
        TSL_Status.Text = "Generowanie PW z pliku..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()
        Dim a_Lines As New ArrayList()
        Dim separator As String = ";"
        ' A backslash is appended unless the folder's last backslash is at position 1; with
        ' c:\Pliki DBF the file read is c:\Pliki DBF\pw.txt.
        Dim file As String = Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & IIf(InStrRev(Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim, "\") <> 1, "\", "") & "pw.txt"
        Try
            ' The whole file is read into memory first, each line becoming a string array from
            ' Split; a line with fewer than three fields makes the later reads of fields 1 or 2
            ' throw.
            Dim re As StreamReader = New StreamReader(file)
            Do While re.Peek >= 0
                Dim zd As String = re.ReadLine()
                a_Lines.Add(zd.Split(separator.ToCharArray()))
            Loop
            re.Close()
        Catch ex As Exception
            If Form_Status.Visible = False Then
                Form_Status = New JK_Biblioteka_1.Form_Status()
                Form_Status.Show()
                Form_Status.Button_Zamknij.Enabled = True
            End If
            Form_Status.Dodaj_Opis("#CBłąd odczytu pliku PW.TXT - przerywam import PW z pliku! " + ex.Message)
            Return
        Finally
        End Try

        ' ile counts all lines, while lp counts only lines whose index matched an article, so the
        ' final counter can end below ile.
        Dim ile As Integer = a_Lines.Count
        Dim lp As Integer = 0
        TSL_Status.Text = "Generowanie PW (0 z " & ile & ")..."
        TSL_Status.Visible = True
        TS_Lewy.Refresh()
        Dim DT_ID_PRACOWNIKA As DataTable = Tabela_Select("isnull(id_pracownika,0) as id_pracownika", "pracownik", "id_uzytkownika = " & pom_IdUzytkownika, "", False)
        Dim pom_ID_PRACOWNIKA As Integer = 0
        If DT_ID_PRACOWNIKA.Rows.Count > 0 Then pom_ID_PRACOWNIKA = DT_ID_PRACOWNIKA.Rows(0)("id_pracownika")
        Dim id_typu As Integer = Tabela_Select("id_typu", "typ_dokumentu_magazynowego", "sygnatura = 'PW' and ID_FIRMY = " & pom_idfirmy, "", False).Rows(0)("id_typu")

        ' Same contractor fallback as Importuj_PW: the empty index leads to the pole10 '99999'
        ' contractor.
        Dim id_kontrahenta As Integer = oddaj_Kontrahenta("", "", False)
        Dim DATA_MSS As Double = CDate("1996-01-01").ToOADate + 36163
        Dim zmiana As Boolean = True
        Dim suma_netto As Double = 0
        Dim suma_VAT As Double = 0
        Dim czy_jest_PW As Boolean = False
        Dim id_powst_dokumentu As Integer
        ' Pola_Wiersza is used late-bound, so indexing it as an array relies on each element added
        ' above being a String array.
        For Each Pola_Wiersza In a_Lines
            ' The index is matched exactly, with apostrophes doubled; lines with no matching
            ' article are skipped without a log entry.
            Dim DT_Artykuly As DataTable = Tabela_Select("ID_ARTYKULU", "ARTYKUL", "INDEKS_KATALOGOWY='" & Replace(Pola_Wiersza(0), "'", "''") & "'", "", False)
            If DT_Artykuly.Rows.Count > 0 Then
                lp += 1

                For Each DataRow_ITEM_3 As DataRow In DT_Artykuly.Rows
                    ' Exit For here leaves only the loop over the articles matched by the current
                    ' line; the loop over file lines goes on, and each later matching line raises
                    ' lp again and exits at this check.
                    If demo Then
                        If lp > 50 Then
                            JK_Czy_Demo()
                            TSL_Status.Text = "Zakończono generowanie PW (" & lp & ")"
                            TS_Lewy.Refresh()
                            Exit For
                        End If
                    End If
                    Dim pom_komendy As String = ""
                    If zmiana = True Then
                        suma_netto = 0
                        suma_VAT = 0
                        TSL_Status.Text = "Generowanie PW (" & lp & " z " & ile & ")..."
                        TS_Lewy.Refresh()
                        pom_komendy = "Declare @id_powst_dokumentu numeric" & Chr(13) & Chr(10)
                        pom_komendy &= "exec AP_DodajWTleDokMag_Server " & pom_idfirmy & ", 0, " & pom_IdMagazynu & ", " & DATA_MSS & ", " & id_typu & ", " & id_kontrahenta & ", 1, 0, 'PZ', 'Z', 'Netto', " & pom_IdUzytkownika & ", @id_powst_dokumentu OUTPUT" & Chr(13) & Chr(10)
                        pom_komendy &= "select  @id_powst_dokumentu as id_powst_dokumentu" & Chr(13) & Chr(10)
                        Dim DT_wynik As DataTable = Tabela_WykonajPolecenie_ExecuteReader(pom_komendy, False)
                        id_powst_dokumentu = DT_wynik.Rows(0)("id_powst_dokumentu")
                        zmiana = False
                        czy_jest_PW = True
                    End If

                    Dim DT_STAN_TOWARU As DataTable = Tabela_Select("ID_ARTYKULU,VAT_ZAKUPU,INDEKS_KATALOGOWY", "ARTYKUL", "ID_ARTYKULU=" & DataRow_ITEM_3("ID_ARTYKULU"), "", False)
                    For Each DataRow_ITEM_4 As DataRow In DT_STAN_TOWARU.Rows
                        TSL_Status.Text = "Generowanie PW (" & lp & " z " & ile & ") "
                        TS_Lewy.Refresh()
                        Dim ID_ARTYKULU As Object = DataRow_ITEM_4("ID_ARTYKULU")
                        ' The quantity in field 2 is parsed in the current culture after swapping
                        ' dots for commas, then written back in invariant culture for the SQL
                        ' text: 2.5 becomes 2,5, the number 2.5, and the text 2.5.
                        Dim ILOSC As String = CDbl(Replace(Pola_Wiersza(2), ".", ",")).ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Dim vat_ = 0
                        Try
                            vat_ = DataRow_ITEM_4("VAT_ZAKUPU")
                        Catch ex As Exception
                            vat_ = 0
                        End Try
                        ' CENA_DETAL is field 2 multiplied by 1 plus the VAT rate: with field 2
                        ' equal to 3 and VAT 23 it is 3.69, written with a dot.
                        Dim CENA_DETAL As String = Replace(Replace(Pola_Wiersza(2), ".", ",") * (1 + (vat_ / 100)), ",", ".")
                        ' Field 1 is normalised the same way, so 12,50 becomes 12.5.
                        Dim CENA_NABYCIA As String = CDbl(Replace(Pola_Wiersza(1), ".", ",")).ToString(System.Globalization.CultureInfo.InvariantCulture)
                        ' suma_netto adds quantity times price and suma_VAT adds CENA_DETAL times
                        ' price; both are reset only when a new document is opened.
                        suma_netto += Replace(ILOSC, ".", ",") * Replace(CENA_NABYCIA, ".", ",")
                        suma_VAT += Replace(CENA_DETAL, ".", ",") * Replace(CENA_NABYCIA, ".", ",")
                        pom_komendy = "Declare  @r_id_poz_dok numeric, @skrot_jedn varchar(5), @przelicznik int, @KodVatZakupu varchar(5), @CenaNettoZakupu decimal(16,2), @CenaBruttoZakupu decimal(16,2), @wartosc_pozycji_netto decimal(14,2), @wartosc_pozycji_brutto decimal(14,2), @err_cichy varchar(255), @ret tinyint" & Chr(13) & Chr(10)
                        pom_komendy &= "select @skrot_jedn = j.skrot from ARTYKUL a inner join jednostka j on a.id_jednostki = j.id_jednostki inner join pozycja_zamowienia pz on pz.id_artykulu = a.id_artykulu where a.id_artykulu = " & ID_ARTYKULU & Chr(13) & Chr(10)
                        pom_komendy &= "exec  JL_ZatwierdzPozycje_Server " & id_powst_dokumentu & ", null, " & ID_ARTYKULU & ", 'P', 'T', 'szt.', 1, " & CENA_NABYCIA & ", '" & vat_ & "', " & ILOSC & ", " & CENA_DETAL & ", 0, 0, 0, 2, 0, 2, 'FIFO', 1, " & DATA_MSS & ", 'Z', 0, 0, '', '', 0, 0, 0, @wartosc_pozycji_netto OUTPUT, @wartosc_pozycji_brutto OUTPUT, @r_id_poz_dok OUTPUT, 0, @err_cichy OUTPUT, 'k',0" & Chr(13) & Chr(10)
                        pom_komendy &= "Update POZYCJA_DOKUMENTU_MAGAZYNOWEGO set ID_POZ_ORYGINALNEJ = @r_id_poz_dok, ID_OST_KOREKTY = @r_id_poz_dok, ID_POZ_KORYGOWANEJ = @r_id_poz_dok, ID_POW_KOREKTY = @r_id_poz_dok, FLAGA_STANU = 0 from pozycja_dokumentu_magazynowego p where p.id_poz_dok_mag = @r_id_poz_dok" & Chr(13) & Chr(10)
                        Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    ' Same 100-line batching as Importuj_PW, but counted by matched lines rather
                    ' than by articles.
                    If lp \ 100 = lp / 100 Then
                        pom_komendy = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & Chr(13) & Chr(10)
                        pom_komendy &= "exec JL_PobierzFormatNumeracji_Server " & pom_idfirmy & ", 1, " & id_typu & ", " & pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & Chr(13) & Chr(10)
                        ' Unlike Importuj_PW, the totals passed are the running suma_netto and
                        ' suma_VAT, and the description is PW z pliku.
                        pom_komendy &= "exec JL_ZatwierdzDokumentMagazynowy_Server " & id_powst_dokumentu & ", " & id_typu & ", 'PZ', " & DATA_MSS & ", " & id_kontrahenta & "," & pom_IdMagazynu & ", 1, 0," & Replace(suma_netto, ",", ".") & ", " & Replace(suma_VAT, ",", ".") & ", null, '<auto>', @num_format, @okresnumeracji, @parametr1, @parametr2, " & pom_idfirmy & ", " & pom_IdMagazynu & ", 'Netto', 0, 0, 0, 0, 0, 0, 0, 0, " & pom_IdUzytkownika & ", " & pom_ID_PRACOWNIKA & ", 'PW z pliku', 0, '', 0, @errmsg OUTPUT " & Chr(13) & Chr(10)
                        Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
                        zmiana = True
                        czy_jest_PW = False
                    End If

                    Odswiez_Licznik("Generowanie PW", lp, ile)
                Next
            End If
        Next
        ' Closes the last document when it is still open, as after a demo stop or a matched-line
        ' count that is not a multiple of 100.
        If czy_jest_PW = True Then
            Dim pom_komendy As String = ""
            pom_komendy = "Declare @Wynik1 varchar(255), @suma_netto decimal(16,2), @suma_brutto decimal(16,2), @errmsg varchar(255), @num_format varchar(50), @okresnumeracji tinyint, @parametr1 tinyint, @parametr2 tinyint" & Chr(13) & Chr(10)
            pom_komendy &= "exec JL_PobierzFormatNumeracji_Server " & pom_idfirmy & ", 1, " & id_typu & ", " & pom_IdMagazynu & ", @num_format OUTPUT, @okresnumeracji OUTPUT, @parametr1 OUTPUT, @parametr2 OUTPUT " & Chr(13) & Chr(10)
            pom_komendy &= "exec JL_ZatwierdzDokumentMagazynowy_Server " & id_powst_dokumentu & ", " & id_typu & ", 'PZ', " & DATA_MSS & ", " & id_kontrahenta & "," & pom_IdMagazynu & ", 1, 0," & Replace(suma_netto, ",", ".") & ", " & Replace(suma_VAT, ",", ".") & ", null, '<auto>', @num_format, @okresnumeracji, @parametr1, @parametr2, " & pom_idfirmy & ", " & pom_IdMagazynu & ", 'Netto', 0, 0, 0, 0, 0, 0, 0, 0, " & pom_IdUzytkownika & ", " & pom_ID_PRACOWNIKA & ", 'PW z pliku', 0, '', 0, @errmsg OUTPUT " & Chr(13) & Chr(10)
            Tab_Wyk_Pol_Mes(pom_komendy, 0, 0)
        End If
        ' This final call repaints when lp is a multiple of 100, including 0, and pumps messages
        ' once more before the end status is shown.
        Odswiez_Licznik("Generowanie PW", lp, ile)
        TSL_Status.Text = "Zakończono generowanie PW (" & lp & ")"
        TS_Lewy.Refresh()


    End Sub
    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
