' Zastępstwo procedur składowanych serwera SQL Server systemu magazynowego (niedostępnych): każda
' zapisuje to, co mówią jej argumenty, w tabelach bazy SQLite i oddaje wartości OUTPUT, które czytają
' jej wywołujący. Argumenty w kolejności wywołania; OUTPUT wpisywany w tablicę argumentów.
Imports Mono.Data.Sqlite

Friend Module Module_JK_Procedury
    Friend Sub Wywolaj_Procedure(ByVal nazwa As String, ByVal a() As Object)
        Select Case nazwa.ToUpper
            Case "SP_CONFIGURE"
                ' ustawienie serwera: nic do zapisania
            Case "AP_DODAJWTLEDOKMAG_SERVER"
                a(12) = Wstaw("insert into DOKUMENT_MAGAZYNOWY (ID_FIRMY, ID_MAGAZYNU, DATA, ID_TYPU, ID_KONTRAHENTA, ID_UZYTKOWNIKA) values (@p0, @p1, @p2, @p3, @p4, @p5)", a(0), a(2), a(3), a(4), a(5), a(11))
            Case "JL_ZATWIERDZPOZYCJE_SERVER"
                a(30) = Wstaw("insert into POZYCJA_DOKUMENTU_MAGAZYNOWEGO (ID_DOK_MAGAZYNOWEGO, ID_ARTYKULU, JEDNOSTKA, PRZELICZNIK, ILOSC, KOD_VAT, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p6, @p7)", a(0), a(2), a(5), a(6), a(7), a(8), a(9), a(10))
                a(28) = Math.Round(a(7) * a(9), 2, MidpointRounding.AwayFromZero)
                a(29) = Math.Round(a(7) * a(10), 2, MidpointRounding.AwayFromZero)
                a(32) = ""
            Case "JL_POBIERZFORMATNUMERACJI_SERVER"
                Dim sygnatura As Object = "DF" & a(2)
                If a(1) = 1 Or a(1) = 2 Then sygnatura = Zapytaj("select SYGNATURA from typ_dokumentu_magazynowego where ID_TYPU = @p0", a(2))
                If a(1) = 4 Then sygnatura = Zapytaj("select SYGNATURA from typ_dokumentu_handlowego where ID_TYPU = @p0", a(2))
                a(4) = sygnatura & "/#"
                a(5) = 0
                a(6) = 1
                a(7) = 0
            Case "JL_ZATWIERDZDOKUMENTMAGAZYNOWY_SERVER"
                Wykonaj("update DOKUMENT_MAGAZYNOWY set ID_TYPU = @p1, DATA = @p2, ID_KONTRAHENTA = @p3, WARTOSC_NETTO = @p4, WARTOSC_BRUTTO = @p5, NUMER = @p6, ID_PRACOWNIKA = @p7, UWAGI = @p8, ZATWIERDZONY = 1 where ID_DOK_MAGAZYNOWEGO = @p0", _
                        a(0), a(1), a(3), a(4), a(8), a(9), Numer(a(11), a(12), "DOKUMENT_MAGAZYNOWY", "ID_TYPU", a(1)), a(28), a(29))
                a(33) = ""
            Case "RM_DODAJZAMOWIENIE_SERVER"
                a(9) = Wstaw("insert into ZAMOWIENIE (ID_FIRMY, ID_KONTRAHENTA, ID_MAGAZYNU, DATA, ID_UZYTKOWNIKA, RODZAJ) values (@p0, @p1, @p2, @p3, @p4, @p5)", a(0), a(1), a(2), a(4), a(5), a(6))
            Case "RM_DODAJPOZYCJEZAMOWIENIA_SERVER"
                Wstaw("insert into pozycja_zamowienia (ID_ZAMOWIENIA, ID_ARTYKULU, KOD_VAT, ZAMOWIONO, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL, PRZELICZNIK, JEDNOSTKA, UWAGI) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", _
                      a(1), a(2), a(3), a(4), a(8), a(9), a(10), a(11), a(12), a(13), a(15))
            Case "RM_ZATWIERDZZAMOWIENIE_SERVER"
                Wykonaj("update ZAMOWIENIE set ID_KONTRAHENTA = @p1, ID_TYPU = @p2, NUMER = @p3, DATA = @p4, DATA_REALIZACJI = @p5, NR_ZAMOWIENIA_KLIENTA = @p6, ID_HANDLOWCA = @p7, KURS_WALUTY = @p8, DATA_KURSU = @p9, SYM_WAL = @p10, UWAGI = @p11, OPIS = @p12, ZATWIERDZONE = 1 where ID_ZAMOWIENIA = @p0", _
                        a(0), a(1), a(2), Numer(a(3), a(4), "ZAMOWIENIE", "ID_TYPU", a(2)), a(11), a(12), a(16), a(18), a(19), a(20), a(21), a(27), a(28))
            Case "JL_DODAJDOKUMENTHANDLOWY_SERVER"
                a(7) = Wstaw("insert into DOKUMENT_HANDLOWY (ID_FIRMY, ID_MAGAZYNU, ID_TYPU, DATA, ID_KONTRAHENTA, ID_PLATNIKA, ID_UZYTKOWNIKA, WYROZNIK) values (@p0, @p1, @p2, @p3, @p4, @p4, @p5, @p6)", a(0), a(1), a(2), a(3), a(4), a(5), a(6))
            Case "JL_DODAJDOKUMENTKOREKTY"
                ' korekta dokumentu a(0) (oryginał a(1)) z kopiami jego pozycji
                Dim id As Long = Wstaw("insert into DOKUMENT_HANDLOWY (ID_DOK_KORYGOWANEGO, ID_DOK_ORYGINALNEGO, DATA, ID_KONTRAHENTA, ID_PLATNIKA, ID_FIRMY, ID_MAGAZYNU, ID_TYPU, ID_UZYTKOWNIKA) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", a(0), a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8))
                Wykonaj("insert into POZYCJA_DOKUMENTU_MAGAZYNOWEGO (ID_DOK_MAGAZYNOWEGO, ID_DOK_HANDLOWEGO, ID_ARTYKULU, JEDNOSTKA, PRZELICZNIK, ILOSC, KOD_VAT, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL, ID_POZ_ORYGINALNEJ, ID_POZ_KORYGOWANEJ) " & _
                        "select ID_DOK_MAGAZYNOWEGO, @p1, ID_ARTYKULU, JEDNOSTKA, PRZELICZNIK, ILOSC, KOD_VAT, CENA_NETTO, CENA_BRUTTO, CENA_NETTO_WAL, CENA_BRUTTO_WAL, ifnull(ID_POZ_ORYGINALNEJ, ID_POZ_DOK_MAG), ID_POZ_DOK_MAG from POZYCJA_DOKUMENTU_MAGAZYNOWEGO where ID_DOK_HANDLOWEGO = @p0", a(0), id)
            Case "JL_SUMUJDOKUMENTKOREKTY_SERVER"
                ' sumy korekty: wartość pozycji po korekcie minus wartość pozycji korygowanych
                Dim sumy As DataTable = Tabela_Z_Bazy("select ifnull(sum(round(p.ILOSC * p.CENA_NETTO, 2) - round(k.ILOSC * k.CENA_NETTO, 2)), 0), ifnull(sum(round(p.ILOSC * p.CENA_BRUTTO, 2) - round(k.ILOSC * k.CENA_BRUTTO, 2)), 0), " & _
                    "ifnull(sum(round(p.ILOSC * p.CENA_NETTO_WAL, 2) - round(k.ILOSC * k.CENA_NETTO_WAL, 2)), 0), ifnull(sum(round(p.ILOSC * p.CENA_BRUTTO_WAL, 2) - round(k.ILOSC * k.CENA_BRUTTO_WAL, 2)), 0) " & _
                    "from POZYCJA_DOKUMENTU_MAGAZYNOWEGO p inner join POZYCJA_DOKUMENTU_MAGAZYNOWEGO k on k.ID_POZ_DOK_MAG = p.ID_POZ_KORYGOWANEJ where p.ID_DOK_HANDLOWEGO = @p0", New Dictionary(Of String, Object) From {{"@p0", a(0)}})
                For i As Integer = 0 To 3
                    a(4 + i) = sumy.Rows(0)(i)
                Next
            Case "JL_ZATWIERDZDOKUMENTHANDLOWY_SERVER"
                Wykonaj("update DOKUMENT_HANDLOWY set ID_TYPU = @p1, NUMER = @p2, FORMA_PLATNOSCI = @p3, DATA = @p4, ID_KONTRAHENTA = @p5, ID_PLATNIKA = @p6, UWAGI = @p7, TERMIN_PLATNOSCI = @p8, WARTOSC_NETTO = @p9, WARTOSC_BRUTTO = @p10, " & _
                        "WARTOSC_NETTO_WAL = @p9, WARTOSC_BRUTTO_WAL = @p10, SYM_WAL = @p11, KURS_WALUTY = @p12, ID_HANDLOWCA = @p13, ZATWIERDZONY = 1 where ID_DOKUMENTU_HANDLOWEGO = @p0", _
                        a(0), a(1), Numer(a(2), a(3), "DOKUMENT_HANDLOWY", "ID_TYPU", a(1)), a(9), a(11), a(14), a(15), a(17), a(20), a(24), a(26), a(28), a(29), a(40))
            Case "AP_DODAJDOKUMENTFINANSOWY_SERVER"
                a(5) = Wstaw("insert into DOKUMENT_FINANSOWY (ID_FIRMY, ID_ROZRACHUNKU, ID_KONTRAHENTA, STRONA, ID_UZYTKOWNIKA) values (@p0, @p1, @p2, @p3, @p4)", a(0), a(1), a(2), a(3), a(4))
            Case "AP_DODAJPOZYCJEDLADOKFIN"
                Wstaw("insert into POZYCJA_DOKUMENTU_FINANSOWEGO (ID_DOK_FIN, KWOTA, OPIS, RODZAJ, STRONA) values (@p0, @p1, @p2, @p3, @p4)", a(0), a(1), a(4), a(5), a(6))
            Case "AP_ZATWIERDZDOKFIN"
                Wykonaj("update DOKUMENT_FINANSOWY set NUMER = @p1, DATA = @p2, ID_KONTRAHENTA = @p3, KWOTA = @p4, OPIS = @p5, ID_PRACOWNIKA = @p6, UWAGI = @p7, ZATWIERDZONY = 1 where ID_DOK_FIN = @p0", _
                        a(2), Numer("<auto>", a(11), "DOKUMENT_FINANSOWY", "ID_ROZRACHUNKU", a(3)), a(4), a(5), a(7), a(15), a(16), a(17))
            Case Else
                ' An unknown name throws ArgumentException here, while SQL Server reports a
                ' missing stored procedure as a SqlException from SqlClient, so code catching
                ' SqlException will not see this error.
                Throw New ArgumentException("Nie znaleziono procedury składowanej '" & nazwa & "'.")
        End Select
    End Sub

    ' Numer podany albo ('<auto>', '') kolejny numer dokumentu tego typu według formatu numeracji.
    Private Function Numer(ByVal podany As Object, ByVal format As Object, ByVal tabela As String, ByVal kolumna As String, ByVal typ As Object) As String
        If Not IsDBNull(podany) AndAlso podany <> "<auto>" AndAlso podany <> "" Then Return podany
        Dim kolejny As Long = Zapytaj("select count(*) from " & tabela & " where NUMER is not null and " & kolumna & " = @p0", typ) + 1
        Return Replace(If(IsDBNull(format), "#", format), "#", kolejny)
    End Function

    Private Function Polecenie(ByVal sql As String, ByVal wartosci() As Object) As SqliteCommand
        Dim k As New SqliteCommand(sql, Polaczenie)
        For i As Integer = 0 To wartosci.Length - 1
            k.Parameters.AddWithValue("@p" & i, wartosci(i))
        Next
        Return k
    End Function

    Private Sub Wykonaj(ByVal sql As String, ByVal ParamArray wartosci() As Object)
        Using k As SqliteCommand = Polecenie(sql, wartosci)
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Wstaw(ByVal sql As String, ByVal ParamArray wartosci() As Object) As Long
        Wykonaj(sql, wartosci)
        Return Zapytaj("select last_insert_rowid()")
    End Function

    Private Function Zapytaj(ByVal sql As String, ByVal ParamArray wartosci() As Object) As Object
        Using k As SqliteCommand = Polecenie(sql, wartosci)
            Return k.ExecuteScalar()
        End Using
    End Function
End Module
