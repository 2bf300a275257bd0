Imports JK_Biblioteka_1

''' <summary>
''' Copies the goods index from a dBASE file into the SQL Server database and turns each entry into
''' an article with its price rows. Importuj_Towary enables ad hoc distributed queries, rebuilds the
''' staging table JK_INDEKSY from the DBF file with OPENROWSET, and reads it back. For each staged
''' row it inserts one ARTYKUL record and three CENA_ARTYKULU records under the next free article
''' id. Progress is shown on the form's status label, and the form's demo flag caps the run. Each
''' row's id comes from the current maximum in ARTYKUL, so a row's article insert must finish before
''' the next row reads that maximum.
''' </summary>
Public Module ModuleTowary
    Public Sub Importuj_Towary(ByVal _Form As Form1)
        Dim Tabela As DataTable
        Dim SQL As String = ""

        ' The file name shown here comes from the same JK_Rejestry.Rejestr_Odczytaj key that the
        ' OPENROWSET query below uses, so the status names the file actually read.
        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _INDEKSY.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' In ADO.NET a command timeout of 0 means no time limit, so the import of a large DBF file
        ' into SQL Server is not cut off partway.
        Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 0

        _Form.TSL_Status.Text = "Wczytywanie pliku " & JK_Rejestry.Rejestr_Odczytaj("Plik _INDEKSY.DBF").ToString.Trim & "  ..."
        _Form.TSL_Status.Visible = True
        _Form.TS_Lewy.Refresh()

        ' OPENROWSET with an ad hoc connection string is refused by SQL Server unless 'Ad Hoc
        ' Distributed Queries' is on, and that option can only be set after 'show advanced
        ' options' is enabled; each sp_configure needs its own RECONFIGURE to take effect.
        SQL = "exec sp_configure 'show advanced options', 1;" & vbNewLine
        SQL &= "RECONFIGURE;" & vbNewLine
        SQL &= "exec sp_configure 'Ad Hoc Distributed Queries', 1;" & vbNewLine
        SQL &= "RECONFIGURE;" & vbNewLine
        Module_JK_Tabele.Tabela_WykonajPolecenie(SQL, False)
        ' Dropping JK_INDEKSY first lets SELECT INTO recreate it, because SELECT INTO fails when
        ' the target table already exists. The table's columns then follow whatever the DBF file
        ' holds on this run.
        SQL = "IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_INDEKSY]') AND type in (N'U'))" & vbNewLine
        SQL &= "drop table dbo.JK_INDEKSY;" & vbNewLine
        ' The folder and the file name come from JK_Rejestry.Rejestr_Odczytaj and are read by the
        ' server through the MSDASQL provider with the dBASE driver. The path is therefore
        ' resolved on the machine running SQL Server.
        SQL &= "SELECT * into JK_INDEKSY FROM OPENROWSET('MSDASQL','Driver={Microsoft dBASE Driver (*.dbf)};DBQ=" & JK_Rejestry.Rejestr_Odczytaj("Katalog z plikami DBF").ToString.Trim & "','SELECT * FROM " & JK_Rejestry.Rejestr_Odczytaj("Plik _INDEKSY.DBF").ToString.Trim & "');" & vbNewLine
        Module_JK_Tabele.Tabela_WykonajPolecenie(SQL, False)

        Tabela = Module_JK_Tabele.Tabela_Select("*", "JK_INDEKSY", "", "", False)
        ' An empty staging table skips the whole loop and leaves the earlier "Wczytywanie pliku"
        ' text in the status label.
        If Tabela.Rows.Count > 0 Then

            Dim Ile_Towarow As Integer = Tabela.Rows.Count
            Dim Licznik As Integer = 0

            _Form.TSL_Status.Text = "Import towarów (0 z " & Ile_Towarow & ")..."
            _Form.TSL_Status.Visible = True
            _Form.TS_Lewy.Refresh()

            Dim Wartosci_Pol As String = ""
            Dim Max_ID_Towaru, ID_Kategorii As Integer, Indeks_Producenta, Nazwa_Towaru, Grupa_Towarow As String
            Dim Kurs_Dnia_Przed, Data_Kursu_Liczbowa As Double, Data_Kursu As DateTime
            ' The order of these columns must match the order of the values built into
            ' Wartosci_Pol below, one to one.
            Dim Pola_Artykulu As String = "ID_ARTYKULU, ID_MAGAZYNU, ID_KATEGORII, ID_CENY_DOM, ID_JEDNOSTKI, VAT_ZAKUPU, VAT_SPRZEDAZY, NAZWA,NAZWA2,       NAZWA_ORYG, INDEKS_KATALOGOWY, INDEKS_HANDLOWY, RODZAJ, CENA_ZAKUPU_BRUTTO, CENA_ZAKUPU_NETTO, SEMAFOR, SWWKU, WAGA, uwagi"
            Dim Pola_Ceny As String

            For Each dr As DataRow In Tabela.Rows
                Licznik += 1
                ' In demo mode the 51st row calls Module_JK_Update.JK_Czy_Demo and ends the loop
                ' before inserting anything, so at most 50 articles are created.
                If _Form.demo Then
                    If Licznik > 50 Then
                        Module_JK_Update.JK_Czy_Demo()
                        _Form.TSL_Status.Text = "Zakończono import towarów (" & Licznik & ")"
                        _Form.TS_Lewy.Refresh()
                        Exit For
                    End If
                End If

                _Form.TSL_Status.Text = "Import towarów (" & Licznik & " z " & Ile_Towarow & ")..."
                _Form.TS_Lewy.Refresh()

                ' The maximum is read again for every row because the previous row's insert raised
                ' it. With an empty ARTYKUL the max is null, JK_Null falls back to 0, and the
                ' first article gets id 1.
                Max_ID_Towaru = JK_Null(Module_JK_Tabele.Tabela_Select("max(id_artykulu) as max_ID", "ARTYKUL", "", "", False).Rows(0)("max_ID"), 0)
                ' Single quotes are doubled so the value can sit inside a SQL string literal, and
                ' commas become dots. NAZWA only has its commas replaced here; its quotes are
                ' doubled when Wartosci_Pol is built.
                Indeks_Producenta = Replace(Replace(JK_Null(dr("INDEKS"), ""), "'", "''"), ",", ".")
                Nazwa_Towaru = Replace(JK_Null(dr("NAZWA"), ""), ",", ".")
                ' Any group name that matches no Case below keeps category 1, the same id that
                ' "OGÓLNA" gets.
                ID_Kategorii = 1
                Grupa_Towarow = Replace(Replace(JK_Null(dr("GRUPA_KS"), ""), "'", "''"), ",", ".")

                ' The cases compare against the group name after the replacements above, so a name
                ' holding a comma in the file must be written here with a dot, as in "PL
                ' PODPIONÓWKA. TCV".
                Select Case Grupa_Towarow
                    Case "OGÓLNA"
                        ID_Kategorii = 1
                    Case "ALFA LAVAL SERWIS"
                        ID_Kategorii = 2
                    Case "ALFA LAVAL SPOŻYWCZE"
                        ID_Kategorii = 3
                    Case "ALFA LAVAL WYMIENNI"
                        ID_Kategorii = 4
                    Case "APATOR"
                        ID_Kategorii = 5
                    Case "APV SERWIS"
                        ID_Kategorii = 6
                    Case "ARI"
                        ID_Kategorii = 7
                    Case "ARMAK"
                        ID_Kategorii = 8
                    Case "ASCO NUMATICS"
                        ID_Kategorii = 9
                    Case "ASCO/JOUCOMATIC"
                        ID_Kategorii = 10
                    Case "BELIMO"
                        ID_Kategorii = 11
                    Case "BRUGMAN"
                        ID_Kategorii = 12
                    Case "BURKERT"
                        ID_Kategorii = 13
                    Case "CETETHERM"
                        ID_Kategorii = 14
                    Case "CIBET"
                        ID_Kategorii = 15
                    Case "CRANE"
                        ID_Kategorii = 16
                    Case "DAN-PROG"
                        ID_Kategorii = 17
                    Case "DEVI"
                        ID_Kategorii = 18
                    Case "DUNGS"
                        ID_Kategorii = 19
                    Case "DZT"
                        ID_Kategorii = 20
                    Case "EBARA"
                        ID_Kategorii = 21
                    Case "EBRO"
                        ID_Kategorii = 22
                    Case "ESCO"
                        ID_Kategorii = 23
                    Case "FS-1"
                        ID_Kategorii = 24
                    Case "GESTRA"
                        ID_Kategorii = 25
                    Case "GIERSCH"
                        ID_Kategorii = 26
                    Case "GRUNDFOS"
                        ID_Kategorii = 27
                    Case "GRUNDFOS CR"
                        ID_Kategorii = 28
                    Case "GRUNDFOS DOSING"
                        ID_Kategorii = 29
                    Case "GRUNDFOS HILGE"
                        ID_Kategorii = 30
                    Case "GRUNDFOS PR"
                        ID_Kategorii = 31
                    Case "GRUNDFOS S"
                        ID_Kategorii = 32
                    Case "GRZEJNIKI GD"
                        ID_Kategorii = 33
                    Case "HONEYWELL"
                        ID_Kategorii = 34
                    Case "inne"
                        ID_Kategorii = 35
                    Case "INNE AK"
                        ID_Kategorii = 36
                    Case "INNE GD"
                        ID_Kategorii = 37
                    Case "INNE J.B."
                        ID_Kategorii = 38
                    Case "INNE JW"
                        ID_Kategorii = 39
                    Case "INNE JZ"
                        ID_Kategorii = 40
                    Case "INNE KM"
                        ID_Kategorii = 41
                    Case "INNE LN"
                        ID_Kategorii = 42
                    Case "INNE MS"
                        ID_Kategorii = 43
                    Case "INNE MZ"
                        ID_Kategorii = 44
                    Case "INNE PG"
                        ID_Kategorii = 45
                    Case "INNE RW"
                        ID_Kategorii = 46
                    Case "INNE SM"
                        ID_Kategorii = 47
                    Case "INNE T.B."
                        ID_Kategorii = 48
                    Case "INNE_AA"
                        ID_Kategorii = 49
                    Case "INOXPA"
                        ID_Kategorii = 50
                    Case "INSTALMET"
                        ID_Kategorii = 51
                    Case "ITAP"
                        ID_Kategorii = 52
                    Case "JAGA"
                        ID_Kategorii = 53
                    Case "JEREMIAS"
                        ID_Kategorii = 54
                    Case "KAMSTRUP"
                        ID_Kategorii = 55
                    Case "KSB"
                        ID_Kategorii = 56
                    Case "LFP LESZNO"
                        ID_Kategorii = 57
                    Case "MEIBES"
                        ID_Kategorii = 58
                    Case "METRON"
                        ID_Kategorii = 59
                    Case "METRON WODOMIERZE"
                        ID_Kategorii = 60
                    Case "NAGRZEWNICE"
                        ID_Kategorii = 61
                    Case "OVENTROP"
                        ID_Kategorii = 62
                    Case "OVENTROP JZ"
                        ID_Kategorii = 63
                    Case "PIUSI"
                        ID_Kategorii = 64
                    Case "PL PODPIONÓWKA. TCV" ' w pliku "PL PODPIONÓWKA, TCV": przecinek zamieniony wyżej na kropkę
                        ID_Kategorii = 65
                    Case "PL01 CHŁODNICTWO"
                        ID_Kategorii = 66
                    Case "PL02 KOMP.PALNIKOWE"
                        ID_Kategorii = 67
                    Case "PL03 RTD RANDALL"
                        ID_Kategorii = 68
                    Case "PL04 AUT. PRZEMYSŁ."
                        ID_Kategorii = 69
                    Case "PL08 AUTOMATYKA"
                        ID_Kategorii = 70
                    Case "PL09 PRZETWORNICE"
                        ID_Kategorii = 71
                    Case "PL12 WENTYLATORY"
                        ID_Kategorii = 72
                    Case "PL16 SOCLA"
                        ID_Kategorii = 73
                    Case "POMPY INNE RW"
                        ID_Kategorii = 74
                    Case "RADSON"
                        ID_Kategorii = 75
                    Case "REFLEX"
                        ID_Kategorii = 76
                    Case "REHAU"
                        ID_Kategorii = 77
                    Case "RIELLO"
                        ID_Kategorii = 78
                    Case "ROTH"
                        ID_Kategorii = 79
                    Case "SAMSON"
                        ID_Kategorii = 80
                    Case "SAMSON A.P."
                        ID_Kategorii = 81
                    Case "SCHLUMBERGER"
                        ID_Kategorii = 82
                    Case "SCHUTZ"
                        ID_Kategorii = 83
                    Case "SECES-POL"
                        ID_Kategorii = 84
                    Case "SIEMENS"
                        ID_Kategorii = 85
                    Case "SIEMENS A&D"
                        ID_Kategorii = 86
                    Case "SPAW-TEST"
                        ID_Kategorii = 87
                    Case "SPIRAX SARCO"
                        ID_Kategorii = 88
                    Case "STANDARD"
                        ID_Kategorii = 89
                    Case "STAR PIPE"
                        ID_Kategorii = 90
                    Case "STARE"
                        ID_Kategorii = 91
                    Case "STERLING"
                        ID_Kategorii = 92
                    Case "SYR"
                        ID_Kategorii = 93
                    Case "TACO"
                        ID_Kategorii = 94
                    Case "TACO SETTER"
                        ID_Kategorii = 95
                    Case "TASTA"
                        ID_Kategorii = 96
                    Case "TERMO/MANO"
                        ID_Kategorii = 97
                    Case "THERMAFLEX"
                        ID_Kategorii = 98
                    Case "TUR & ANDERSON"
                        ID_Kategorii = 99
                    Case "VEXVE"
                        ID_Kategorii = 100
                    Case "VIESSMANN"
                        ID_Kategorii = 101
                    Case "VIESSMANN GRZEJNIKI"
                        ID_Kategorii = 102
                    Case "VIESSMANN SERWIS"
                        ID_Kategorii = 103
                    Case "WEISHAUPT"
                        ID_Kategorii = 104
                    Case "WĘŻE PRZEMYSŁOWE"
                        ID_Kategorii = 105
                    Case "WIKA"
                        ID_Kategorii = 106
                    Case "WIKA PRZETWORNIKI"
                        ID_Kategorii = 107
                    Case "WILO"
                        ID_Kategorii = 108
                    Case "WODOMIERZE MAŁE"
                        ID_Kategorii = 109
                    Case "WYMIENNIKI INNE JZ"
                        ID_Kategorii = 110
                    Case "ZEHNDER"
                        ID_Kategorii = 111
                    Case "ZEHNDER REKUPERACJA"
                        ID_Kategorii = 112
                    Case "INNE PK"
                        ID_Kategorii = 113
                    Case "AUMA"
                        ID_Kategorii = 114
                    Case "HECO"
                        ID_Kategorii = 115
                End Select

                ' NAZWA gets characters 1 to 40 of the name and NAZWA2 characters 41 to 80, while
                ' NAZWA_ORYG holds all of it. For a 95-character name, characters 81 to 95 appear
                ' only in NAZWA_ORYG; a name of 40 characters or fewer leaves NAZWA2 empty.
                ' INDEKS_HANDLOWY is "HAN" plus the new id padded to eight digits, so a previous
                ' maximum of 122 gives "HAN00000123". The weight is converted with CDbl, and any
                ' decimal comma in its text is swapped for a dot so SQL reads it as a number, so
                ' 1,5 becomes 1.5. VAT_ZAKUPU and VAT_SPRZEDAZY both take the file's VAT value.
                Wartosci_Pol = (Max_ID_Towaru + 1) & ",1," & ID_Kategorii & ",2,1,'" & Replace(JK_Null(dr("VAT"), ""), "'", "''") & "','" & Replace(JK_Null(dr("VAT"), ""), "'", "''") & "',N'" & Replace(Mid(Nazwa_Towaru, 1, 40), "'", "''") & "',N'" & Replace(Mid(Nazwa_Towaru, 41, 40), "'", "''") & "',N'" & Replace(Nazwa_Towaru, "'", "''") & "',N'" & Indeks_Producenta.Trim & "','HAN" & Format(Max_ID_Towaru + 1, "00000000") & "','Towar',0.0000,0.0000, Null,'" & Replace(JK_Null(dr("sww"), ""), "'", "''") & "'," & Replace(CDbl(JK_Null(dr("waga"), 0)), ",", ".") & ",N'" & Replace(JK_Null(dr("Uwagi"), ""), "'", "''") & "'"

                ' The new article id is passed along with the statement to Tab_Wyk_Pol_Mes.
                _Form.Tab_Wyk_Pol_Mes("insert into ARTYKUL (" & Pola_Artykulu & ") values (" & Wartosci_Pol & ")", Max_ID_Towaru + 1, "0")

                Pola_Ceny = "ID_ARTYKULU, ID_CENY, SYM_WAL, PRZELICZNIK_WAL, OBL_WG_CEN_ZAK, CENA_NETTO, CENA_BRUTTO, UWAGI, AKT_CEN_PRZY_DOSTAWIE"
                ' The rate date is two days before now. It is turned into an OLE Automation date
                ' number, and 36163 is added before it is passed with the row's currency symbol to
                ' Module1.Oddaj_Kurs.
                Data_Kursu = Now.AddDays(-2)
                Data_Kursu_Liczbowa = Data_Kursu.ToOADate + 36163
                Kurs_Dnia_Przed = Module1.Oddaj_Kurs(JK_Null(dr("SYM_WAL"), ""), Data_Kursu_Liczbowa)

                ' Price 1 is a placeholder row with an empty currency symbol, a factor of 1 and
                ' zero prices.
                Wartosci_Pol = (Max_ID_Towaru + 1) & ",1,'',1,0,0,0,'',1"

                _Form.Tab_Wyk_Pol_Mes("insert into CENA_ARTYKULU (" & Pola_Ceny & ") values (" & Wartosci_Pol & ")", Max_ID_Towaru + 1, "0")

                ' Only price 2 carries the file's currency symbol, the looked-up rate and the net
                ' and gross prices. As with the weight, each number is turned into text and any
                ' decimal comma is replaced by a dot before it goes into the SQL.
                Wartosci_Pol = (Max_ID_Towaru + 1) & ",2,'" & Replace(JK_Null(dr("SYM_WAL"), ""), "'", "''") & "'," & Replace(Kurs_Dnia_Przed, ",", ".") & ",0," & Replace(CDbl(JK_Null(dr("CENA_NETTO"), 0)), ",", ".") & "," & Replace(CDbl(JK_Null(dr("CENA_BRUT"), 0)), ",", ".") & ",'',1"

                _Form.Tab_Wyk_Pol_Mes("insert into CENA_ARTYKULU (" & Pola_Ceny & ") values (" & Wartosci_Pol & ")", Max_ID_Towaru + 1, "0")

                ' Price 3 is another zero placeholder with the same values as price 1, so every
                ' imported article ends up with price ids 1, 2 and 3.
                Wartosci_Pol = (Max_ID_Towaru + 1) & ",3,'',1,0,0,0,'',1"

                _Form.Tab_Wyk_Pol_Mes("insert into CENA_ARTYKULU (" & Pola_Ceny & ") values (" & Wartosci_Pol & ")", Max_ID_Towaru + 1, "0")

                _Form.Odswiez_Licznik("Import towarów", Licznik, Ile_Towarow)
            Next
            ' This line also runs after the demo limit ends the loop.
            _Form.TSL_Status.Text = "Zakończono import towarów (" & Licznik & ")"
            _Form.TS_Lewy.Refresh()
        End If
    End Sub
End Module
