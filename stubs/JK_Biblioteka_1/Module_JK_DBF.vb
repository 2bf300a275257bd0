' Zastępstwo biblioteki JK_Biblioteka_1 i sterownika dBASE (niedostępnych): odczyt tabel dBASE III/IV.
' Tabela przefiltrowana (np. " NR_SYSTEM = 12") i posortowana jak w DataView.
' Pola C, N, F, D i L (M jako puste); tekst w stronie kodowej z bajtu sterownika języka nagłówka
' (0x64 -> 852, 0xC8 -> 1250, inaczej 1250); puste liczby i daty jako DBNull; usunięte rekordy pominięte.
Friend Module Module_JK_DBF
    Friend Function Czytaj_DBF(ByVal katalog As String, ByVal plik As String, ByVal warunek As String, ByVal sortowanie As String) As DataTable
        Dim dane() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(katalog, plik))
        Dim liczba_rekordow As Integer = BitConverter.ToInt32(dane, 4)
        Dim dl_naglowka As Integer = BitConverter.ToUInt16(dane, 8)
        Dim dl_rekordu As Integer = BitConverter.ToUInt16(dane, 10)
        Dim kodowanie As Text.Encoding = Text.Encoding.GetEncoding(If(dane(29) = &H64, 852, 1250))
        Dim tabela As New DataTable(plik)
        Dim typy As New List(Of Char), dlugosci As New List(Of Integer)
        Dim poz As Integer = 32
        While poz + 32 <= dl_naglowka AndAlso dane(poz) <> &HD
            Dim nazwa As String = Text.Encoding.ASCII.GetString(dane, poz, 11).Split(Chr(0))(0).Trim
            Dim typ As Char = Chr(dane(poz + 11))
            typy.Add(typ)
            dlugosci.Add(dane(poz + 16))
            Select Case typ
                Case "N"c, "F"c : tabela.Columns.Add(nazwa, GetType(Double))
                Case "D"c : tabela.Columns.Add(nazwa, GetType(Date))
                Case "L"c : tabela.Columns.Add(nazwa, GetType(Boolean))
                Case Else : tabela.Columns.Add(nazwa, GetType(String))
            End Select
            poz += 32
        End While
        For r As Integer = 0 To liczba_rekordow - 1
            Dim start As Integer = dl_naglowka + r * dl_rekordu
            If start + dl_rekordu > dane.Length Then Exit For
            If dane(start) = Asc("*") Then Continue For
            Dim wiersz As DataRow = tabela.NewRow
            Dim o As Integer = start + 1
            For i As Integer = 0 To typy.Count - 1
                Dim tekst As String = kodowanie.GetString(dane, o, dlugosci(i)).TrimEnd(" "c, Chr(0))
                o += dlugosci(i)
                Dim liczba As Double
                Select Case typy(i)
                    Case "N"c, "F"c
                        If Double.TryParse(tekst.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, liczba) Then wiersz(i) = liczba
                    Case "D"c
                        If tekst.Trim <> "" Then wiersz(i) = Date.ParseExact(tekst.Trim, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
                    Case "L"c
                        If "TtYy".Contains(tekst.Trim) And tekst.Trim <> "" Then wiersz(i) = True
                        If "FfNn".Contains(tekst.Trim) And tekst.Trim <> "" Then wiersz(i) = False
                    ' Memo fields come back as empty strings here, while the dBASE driver reads
                    ' their text from the memo file.
                    Case "M"c
                        wiersz(i) = ""
                    Case Else
                        wiersz(i) = tekst
                End Select
            Next
            tabela.Rows.Add(wiersz)
        Next
        ' The filter and sort are read as DataView expressions, not passed as SQL to the dBASE
        ' driver, so only syntax that DataColumn expressions accept works.
        Return New DataView(tabela, warunek, sortowanie, DataViewRowState.CurrentRows).ToTable
    End Function
End Module
