' Zastępstwo biblioteki JK_Biblioteka_1 i serwera SQL Server (niedostępnych): wsady T-SQL programu
' wykonane na bazie SQLite. Zmienne (Declare), wywołania procedur (exec ... OUTPUT), przypisania
' "select @v = ..." i wynik "select @a as nazwa"; formy T-SQL, których SQLite nie zna, są zamieniane
' na to, co znaczą. Podany w programie SQL pozostaje bez zmian.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module Module_JK_TSQL
    Private Const Opcje As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Const Tekst As String = "(?<!\w)N'(?:[^']|'')*'|'(?:[^']|'')*'"

    ' Wykonuje wsad; zwraca tabelę ostatniego wyniku albo Nothing.
    Friend Function Wykonaj_Wsad(ByVal wsad As String) As DataTable
        Dim zmienne As New Dictionary(Of String, Object)
        Dim wynik As DataTable = Nothing
        ' Any semicolon, CR or LF outside apostrophes ends a statement in this stub, so each
        ' statement must fit on one line, unlike T-SQL, where a statement may span several lines.
        For Each polecenie As String In Podziel(wsad, ";" & vbCr & vbLf, False)
            Dim s As String = polecenie.Trim
            Dim m As Match
            ' These server settings and any IF EXISTS line are skipped with no effect here, unlike
            ' SQL Server, which applies the setting or evaluates the condition; the statement on
            ' the following line therefore runs unconditionally.
            If s = "" OrElse Regex.IsMatch(s, "^(exec(ute)?\s+sp_configure\b|reconfigure\b|set\s+(ansi_nulls|quoted_identifier)\b|if\s+exists\b)", Opcje) Then
                ' ustawienia serwera i warunek przed "drop table": nic do zrobienia
            ElseIf Regex.IsMatch(s, "^declare\s", Opcje) Then
                For Each zm As String In Podziel(s.Substring(8), ",", True)
                    zmienne(zm.Trim.Split(" "c, vbTab)(0).ToLower) = DBNull.Value
                Next
            ElseIf Regex.IsMatch(s, "^exec(ute)?\s", Opcje) Then
                m = Regex.Match(s, "^exec(?:ute)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*(.*)$", Opcje)
                Dim argumenty As List(Of String) = Podziel(m.Groups(2).Value, ",", True)
                argumenty.RemoveAll(Function(a) a.Trim = "")
                Dim wartosci(argumenty.Count - 1) As Object
                For i As Integer = 0 To argumenty.Count - 1
                    wartosci(i) = Wartosc_Argumentu(Regex.Replace(argumenty(i).Trim, "\s+output$", "", Opcje), zmienne)
                Next
                Wywolaj_Procedure(m.Groups(1).Value, wartosci)
                For i As Integer = 0 To argumenty.Count - 1
                    m = Regex.Match(argumenty(i).Trim, "^(@\w+)\s+output$", Opcje)
                    If m.Success Then zmienne(m.Groups(1).Value.ToLower) = wartosci(i)
                Next
            ElseIf Regex.IsMatch(s, "^select\s+@\w+\s*=", Opcje) Then
                ' select @a = wyrażenie[, @b = ...] from ...: przypisanie z pierwszego wiersza
                m = Regex.Match(s, "^select\s+(.*?)\s+(from\s.*)$", Opcje)
                Dim nazwy As New List(Of String), wyrazenia As New List(Of String)
                For Each p As String In Podziel(m.Groups(1).Value, ",", True)
                    Dim przypisanie As Match = Regex.Match(p.Trim, "^(@\w+)\s*=\s*(.*)$", Opcje)
                    nazwy.Add(przypisanie.Groups(1).Value.ToLower)
                    wyrazenia.Add(przypisanie.Groups(2).Value)
                Next
                Dim t As DataTable = Tabela_Z_Bazy(Tlumacz("select " & String.Join(", ", wyrazenia) & " " & m.Groups(2).Value), zmienne)
                If t.Rows.Count > 0 Then
                    For i As Integer = 0 To nazwy.Count - 1
                        ' Variables take their values from the first row in this stub, whereas SQL
                        ' Server leaves them holding the values from the last row when the query
                        ' returns several rows.
                        zmienne(nazwy(i)) = t.Rows(0)(i)
                    Next
                End If
            ElseIf Regex.IsMatch(s, "^select\s+@", Opcje) Then
                ' select @a as nazwa[, @b as N'nazwa']: jeden wiersz wyniku
                wynik = New DataTable
                Dim wiersz As New List(Of Object)
                For Each p As String In Podziel(s.Substring(6), ",", True)
                    m = Regex.Match(p.Trim, "^(@\w+)(?:\s+as\s+(?:N?'(.*)'|\[?(\w+)\]?))?$", Opcje)
                    Dim wartosc As Object = Wartosc_Argumentu(m.Groups(1).Value, zmienne)
                    wynik.Columns.Add(If(m.Groups(2).Success, m.Groups(2).Value, If(m.Groups(3).Success, m.Groups(3).Value, m.Groups(1).Value)), If(IsDBNull(wartosc), GetType(Object), wartosc.GetType))
                    wiersz.Add(wartosc)
                Next
                wynik.Rows.Add(wiersz.ToArray)
            Else
                m = Regex.Match(s, "^select\s+\*\s+into\s+\[?(\w+)\]?\s+from\s+openrowset\s*\(\s*'[^']*'\s*,\s*'[^']*DBQ=([^';]*)[^']*'\s*,\s*'select\s+\*\s+from\s+(\S+?)(?:\s+order\s+by\s+(.+?))?\s*'\s*\)$", Opcje)
                If m.Success Then
                    Tabela_Z_DBF(m.Groups(1).Value, m.Groups(2).Value.Trim, m.Groups(3).Value, m.Groups(4).Value)
                Else
                    Dim t As DataTable = Tabela_Z_Bazy(Tlumacz(s), zmienne)
                    If t.Columns.Count > 0 Then wynik = t
                End If
            End If
        Next
        Return wynik
    End Function

    ' Dzieli tekst w miejscach znaków rozdzielających poza tekstem w apostrofach (i poza nawiasami).
    Friend Function Podziel(ByVal tekst As String, ByVal rozdzielniki As String, ByVal nawiasy As Boolean) As List(Of String)
        Dim czesci As New List(Of String)
        Dim w_tekscie As Boolean = False, poziom As Integer = 0, poczatek As Integer = 0
        For i As Integer = 0 To tekst.Length - 1
            Dim z As Char = tekst(i)
            If z = "'"c Then
                w_tekscie = Not w_tekscie
            ElseIf Not w_tekscie Then
                If nawiasy And z = "("c Then poziom += 1
                If nawiasy And z = ")"c Then poziom -= 1
                If poziom = 0 AndAlso rozdzielniki.IndexOf(z) >= 0 Then
                    czesci.Add(tekst.Substring(poczatek, i - poczatek))
                    poczatek = i + 1
                End If
            End If
        Next
        czesci.Add(tekst.Substring(poczatek))
        Return czesci
    End Function

    ' Tekst polecenia z pustymi literałami (do wyszukiwania nazw zmiennych).
    Friend Function Bez_Tekstow(ByVal sql As String) As String
        Return Regex.Replace(sql, Tekst, "''")
    End Function

    ' Formy T-SQL zamienione na SQLite; literały tekstowe zostają nietknięte (poza przedrostkiem N).
    Friend Function Tlumacz(ByVal sql As String) As String
        sql = Regex.Replace(sql, Tekst & "|\[dbo\]\.|\bdbo\.|\bwith\s*\(\s*nolock\s*\)|\bisnull\s*\(|\bconvert\s*\(\s*int\s*,\s*([^()]*)\)", _
            Function(m As Match)
                Dim t As String = m.Value.ToLower
                If t.StartsWith("n'") Then Return m.Value.Substring(1)
                If t.StartsWith("'") Then Return m.Value
                If t.StartsWith("isnull") Then Return "ifnull("
                If t.StartsWith("convert") Then Return "CAST(" & m.Groups(1).Value & " AS INTEGER)"
                Return ""
            End Function, Opcje)
        ' A missing table is ignored here, unlike SQL Server, where a plain DROP TABLE of a table
        ' that does not exist raises an error.
        sql = Regex.Replace(sql, "^drop\s+table\s+", "DROP TABLE IF EXISTS ", Opcje)
        ' UPDATE T SET ... FROM T alias WHERE ...: ta sama tabela pod aliasem
        Dim m2 As Match = Regex.Match(sql, "^update\s+(\w+)\s+set\s+(.*?)\s+from\s+(\w+)\s+(\w+)\s+where\s+(.*)$", Opcje)
        If m2.Success AndAlso String.Equals(m2.Groups(1).Value, m2.Groups(3).Value, StringComparison.OrdinalIgnoreCase) Then
            sql = "update " & m2.Groups(1).Value & " as " & m2.Groups(4).Value & " set " & m2.Groups(2).Value & " where " & m2.Groups(5).Value
        End If
        Return sql
    End Function

    Private Function Wartosc_Argumentu(ByVal argument As String, ByVal zmienne As Dictionary(Of String, Object)) As Object
        If argument.StartsWith("@") Then
            If zmienne.ContainsKey(argument.ToLower) Then Return zmienne(argument.ToLower)
            For Each p As SqliteParameter In Tabela_WykonajPolecenie_Baza_Command.Parameters
                If String.Equals(p.ParameterName.TrimStart("@"c), argument.Substring(1), StringComparison.OrdinalIgnoreCase) Then Return p.Value
            Next
            Throw New ArgumentException("Nie zadeklarowano zmiennej " & argument)
        End If
        Dim m As Match = Regex.Match(argument, "^N?'(.*)'$", Opcje)
        If m.Success Then Return m.Groups(1).Value.Replace("''", "'")
        If argument.ToLower = "null" Then Return DBNull.Value
        Dim liczba As Double = Double.Parse(argument, Globalization.CultureInfo.InvariantCulture)
        If liczba = Math.Floor(liczba) AndAlso Not argument.Contains(".") Then Return CLng(liczba)
        Return liczba
    End Function

    ' SELECT * INTO tabela FROM OPENROWSET(... DBQ=katalog ..., 'SELECT * FROM plik [order by ...]')
    Private Sub Tabela_Z_DBF(ByVal tabela As String, ByVal katalog As String, ByVal plik As String, ByVal sortowanie As String)
        Dim dane As DataTable = Czytaj_DBF(katalog, plik, "", sortowanie)
        Dim kolumny As New List(Of String), parametry As New List(Of String)
        For Each k As DataColumn In dane.Columns
            Dim typ As String = "TEXT"
            If k.DataType Is GetType(Double) Then typ = "DOUBLE"
            If k.DataType Is GetType(Date) Then typ = "DATETIME"
            If k.DataType Is GetType(Boolean) Then typ = "BOOLEAN"
            kolumny.Add("[" & k.ColumnName & "] " & typ)
            parametry.Add("@p" & k.Ordinal)
        Next
        Using t As SqliteTransaction = Polaczenie.BeginTransaction
            Using k As New SqliteCommand("CREATE TABLE [" & tabela & "] (" & String.Join(", ", kolumny) & ")", Polaczenie, t)
                k.ExecuteNonQuery()
            End Using
            Using k As New SqliteCommand("INSERT INTO [" & tabela & "] VALUES (" & String.Join(", ", parametry) & ")", Polaczenie, t)
                For Each w As DataRow In dane.Rows
                    k.Parameters.Clear()
                    For i As Integer = 0 To dane.Columns.Count - 1
                        k.Parameters.AddWithValue("@p" & i, w(i))
                    Next
                    k.ExecuteNonQuery()
                Next
            End Using
            t.Commit()
        End Using
    End Sub
End Module
