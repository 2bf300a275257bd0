' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): dostęp do bazy danych.
' Bazę SQL Server systemu magazynowego zastępuje plik SQLite (Mono.Data.Sqlite), którego ścieżkę
' podaje zmienna środowiskowa JK_BAZA. Polecenia T-SQL programu wykonuje Module_JK_TSQL.
Imports Mono.Data.Sqlite

Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = True
    Public Tabela_WykonajPolecenie_Baza_Command As New SqliteCommand
    Friend Polaczenie As SqliteConnection
    Private Form_Bledy As Form_Status

    ' Otwiera bazę (tworzy schemat w nowej) i ustawia _Form.Tag: True, albo False z komunikatem.
    Public Sub Ustal_Connection(ByVal _Form As Form)
        Try
            Dim plik As String = Environment.GetEnvironmentVariable("JK_BAZA")
            If String.IsNullOrEmpty(plik) Then plik = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WFMAG.sqlite")
            If Polaczenie IsNot Nothing Then Polaczenie.Close()
            Polaczenie = New SqliteConnection("Data Source=" & plik)
            Polaczenie.Open()
            Tabela_WykonajPolecenie_Baza_Command.Connection = Polaczenie
            Using k As New SqliteCommand("PRAGMA synchronous = OFF", Polaczenie)
                k.ExecuteNonQuery()
            End Using
            If Tabela_Z_Bazy("select name from sqlite_master where type = 'table' and name = 'KONTRAHENT'", Nothing).Rows.Count = 0 Then
                Using s As IO.Stream = GetType(Module_JK_Tabele).Assembly.GetManifestResourceStream("Schemat.sql"), r As New IO.StreamReader(s)
                    Using k As New SqliteCommand(r.ReadToEnd, Polaczenie)
                        k.ExecuteNonQuery()
                    End Using
                End Using
            End If
            _Form.Tag = True
        Catch ex As Exception
            MessageBox.Show("Nie mogę połączyć się z bazą danych: " & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Error)
            _Form.Tag = False
        End Try
    End Sub

    Public Function Tabela_Select(ByVal pola As String, ByVal tabela As String, ByVal warunek As String, Optional ByVal sortowanie As String = "", Optional ByVal flaga As Boolean = False) As DataTable
        Try
            ' "top (N)" i "top(N) PERCENT": pierwsze N wierszy albo N procent (w górę).
            Dim top As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(pola, "^\s*top\s*\(\s*(\d+)\s*\)\s*(percent\b)?", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If top.Success Then pola = pola.Substring(top.Length)
            Dim sql As String = "select " & pola & " from " & tabela
            If JK_Null(warunek, "").Trim <> "" Then sql &= " where " & warunek
            If JK_Null(sortowanie, "").Trim <> "" Then sql &= " order by " & sortowanie
            Dim wynik As DataTable = Wykonaj_Wsad(sql)
            If top.Success Then
                Dim ile As Integer = top.Groups(1).Value
                If top.Groups(2).Success Then ile = Math.Ceiling(wynik.Rows.Count * ile / 100)
                While wynik.Rows.Count > ile
                    wynik.Rows.RemoveAt(wynik.Rows.Count - 1)
                End While
            End If
            Return wynik
        Catch ex As Exception
            Pokaz_Blad(ex.Message)
            Return New DataTable
        End Try
    End Function

    Public Sub Tabela_WykonajPolecenie(ByVal sql As String, Optional ByVal flaga As Boolean = False)
        Try
            Wykonaj_Wsad(sql)
        Catch ex As Exception
            Pokaz_Blad(ex.Message)
        End Try
    End Sub

    ' Tekst błędu albo "", gdy polecenie się wykonało.
    Public Function Tabela_WykonajPolecenie_Message_Ex(ByVal sql As String, Optional ByVal flaga As Boolean = False) As String
        Try
            Wykonaj_Wsad(sql)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ' Wynik wsadu, Nothing przy błędzie.
    Public Function Tabela_WykonajPolecenie_ExecuteReader(ByVal sql As String, Optional ByVal flaga As Boolean = False) As DataTable
        Try
            Return Wykonaj_Wsad(sql)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Plik DBF jako tabela, przefiltrowana (np. " NR_SYSTEM = 12") i posortowana.
    Public Function Tabela_Select_DBFIV(ByVal pola As String, ByVal plik As String, ByVal warunek As String, ByVal sortowanie As String, ByVal katalog As String) As DataTable
        Try
            Return Czytaj_DBF(katalog, plik, warunek, sortowanie)
        Catch ex As Exception
            Pokaz_Blad(ex.Message)
            Return New DataTable
        End Try
    End Function

    Private Sub Pokaz_Blad(ByVal tekst As String)
        If Form_Bledy Is Nothing OrElse Form_Bledy.IsDisposed OrElse Not Form_Bledy.Visible Then
            Form_Bledy = New Form_Status
            Form_Bledy.Show()
            Form_Bledy.Button_Zamknij.Enabled = True
        End If
        Form_Bledy.Dodaj_Opis("#C" & tekst)
    End Sub

    ' Wykonuje zapytanie SQLite z parametrami polecenia i podanymi zmiennymi; wiersze jako tabela.
    Friend Function Tabela_Z_Bazy(ByVal sql As String, ByVal zmienne As Dictionary(Of String, Object)) As DataTable
        Using k As New SqliteCommand(sql, Polaczenie)
            For Each p As SqliteParameter In Tabela_WykonajPolecenie_Baza_Command.Parameters
                k.Parameters.AddWithValue(If(p.ParameterName.StartsWith("@"), "", "@") & p.ParameterName, p.Value)
            Next
            If zmienne IsNot Nothing Then
                For Each nazwa As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Bez_Tekstow(sql), "@\w+")
                    If zmienne.ContainsKey(nazwa.Value.ToLower) AndAlso Not k.Parameters.Contains(nazwa.Value) Then k.Parameters.AddWithValue(nazwa.Value, zmienne(nazwa.Value.ToLower))
                Next
            End If
            Using r As SqliteDataReader = k.ExecuteReader()
                Dim wynik As New DataTable
                Dim wiersze As New List(Of Object())
                While r.Read()
                    Dim w(r.FieldCount - 1) As Object
                    r.GetValues(w)
                    wiersze.Add(w)
                End While
                For i As Integer = 0 To r.FieldCount - 1
                    ' Typ kolumny: wspólny typ wartości (liczby całkowite i rzeczywiste -> Double).
                    Dim typ As Type = Nothing
                    For Each w As Object() In wiersze
                        If Not IsDBNull(w(i)) Then
                            If typ Is Nothing Then
                                typ = w(i).GetType
                            ElseIf typ IsNot w(i).GetType Then
                                typ = If(IsNumeric(w(i)) AndAlso (typ Is GetType(Long) Or typ Is GetType(Double)), GetType(Double), GetType(Object))
                            End If
                        End If
                    Next
                    Dim nazwa As String = r.GetName(i)
                    While wynik.Columns.Contains(nazwa)
                        nazwa &= "1"
                    End While
                    wynik.Columns.Add(nazwa, If(typ, GetType(Object)))
                Next
                For Each w As Object() In wiersze
                    wynik.Rows.Add(w)
                Next
                Return wynik
            End Using
        End Using
    End Function
End Module
