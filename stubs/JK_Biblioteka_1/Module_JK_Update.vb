' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): kontrola licencji.
' Zastępstwo zawsze odpowiada "wersja demo"; żaden klucz, ustawienie ani data tego nie zmienia.
Public Module Module_JK_Update
    Public Function JK_Czy_Demo() As Boolean
        Return True
    End Function
End Module
