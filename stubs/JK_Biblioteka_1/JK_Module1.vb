' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): sygnał końca migracji.
Public Module JK_Module1
    Public Sub JK_Powiedz(ByVal flaga As Boolean)
        Beep()
    End Sub
End Module
