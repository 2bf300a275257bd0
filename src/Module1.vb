' Helpers for invoice totals and lookups. One pair of routines collects net amounts per VAT rate
' in a caller-owned ArrayList and then totals them, so the list must be filled before it is
' summed. A third routine reads an exchange rate from the database, and a fourth maps a trimmed
' code to an integer.
Imports JK_Biblioteka_1.Module_JK_Tabele

Module Module1
    Sub dodaj_pozycje_do_pom_tab_VAT(ByRef pom_tab_VAT As ArrayList, ByVal wartosc_netto As Double, ByVal pom_vat As Integer)
        Dim i As Object
        For Each i In pom_tab_VAT
            ' Each entry is a two-element array of rate and net. A matching rate adds to the
            ' existing net, so each rate appears only once.
            If i(0) = pom_vat Then
                i(1) = i(1) + wartosc_netto
                Exit Sub
            End If
        Next
        pom_tab_VAT.Add({pom_vat, wartosc_netto})
    End Sub

    Function podsumuj_pozycje_do_pom_tab_VAT(ByRef pom_tab_VAT As ArrayList, ByVal _CO As String) As String
        Dim i As Object
        Dim wartosc_VAT As Double = 0
        For Each i In pom_tab_VAT
            ' "RS" sums the nets unchanged. Any other value sums the gross of each rate, each
            ' rounded separately: for example, net 100 at rate 23 gives 123.00.
            wartosc_VAT = wartosc_VAT + IIf(_CO = "RS", i(1), Math.Round(i(1) * (1 + i(0) / 100), 2, MidpointRounding.AwayFromZero))
        Next
        ' The Double becomes a string in the current culture, and commas are then changed to dots.
        Return Replace(wartosc_VAT, ",", ".")
    End Function
    Function Oddaj_Kurs(ByVal _waluta As String, ByVal _data As Integer) As Double
        ' Returns 1 when no rate row is found.
        Oddaj_Kurs = 1
        ' Sorting by DATA_NOT descending with top (1) picks the latest rate dated on or before
        ' _data. Apostrophes in the currency symbol are doubled.
        Dim _tabela As DataTable = Tabela_Select("top (1) KURS_SREDNI", "KURSY_WALUT INNER JOIN DATY_KURSOW ON KURSY_WALUT.ID_DATY = DATY_KURSOW.ID_DATY", "(KURSY_WALUT.SYM_WALUTY = '" & Replace(_waluta, "'", "''") & "') AND (DATY_KURSOW.DATA_NOT <= " & _data & ")", "DATA_NOT DESC", False)
        If _tabela.Rows.Count > 0 Then
            Oddaj_Kurs = _tabela.Rows(0)("KURS_SREDNI")
        End If
    End Function

    Function Oddaj_Handlowca(ByVal _Handl As String) As Integer
        ' Unmatched codes return 1, the same as "ADM1". Trimming makes " GD " give 3.
        Oddaj_Handlowca = 1
        Select Case _Handl.Trim
            Case "ADM1"
                Return 1
            Case "ADM2"
                Return 2
            Case "GD"
                Return 3
            Case "TB"
                Return 4
            Case "RW"
                Return 5
            Case "JZ"
                Return 6
            Case "JB"
                Return 7
            Case "LN"
                Return 8
            Case "MS"
                Return 9
            Case "SM"
                Return 10
            Case "PG"
                Return 11
            Case "M.Z."
                Return 12
            Case "MM"
                Return 13
            Case "WAWY"
                Return 14
            Case "JN"
                Return 15
            Case "MW"
                Return 16
            Case "DW"
                Return 17
            Case "JW"
                Return 18
            Case "KM"
                Return 19
            Case "PK"
                Return 20
            Case "PF"
                Return 21
            Case "SZ"
                Return 22
            Case "WI"
                Return 23
        End Select
    End Function
End Module
