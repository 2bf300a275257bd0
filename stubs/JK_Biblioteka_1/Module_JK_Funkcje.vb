' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): funkcje pomocnicze.
Public Module Module_JK_Funkcje
    Public Function JK_Null(ByVal wartosc As Object, Optional ByVal domyslna As Object = "") As Object
        If wartosc Is Nothing OrElse IsDBNull(wartosc) Then Return domyslna
        Return wartosc
    End Function

    ' Część mechanizmu licencji; zastępstwo zwraca tekst bez zmian (bez szyfru i bez dekodera).
    Public Function JK_Kr(ByVal tekst As String, ByVal flaga As Boolean) As String
        Return tekst
    End Function
End Module
