' Zastępstwo biblioteki JK_Biblioteka_1 (biblioteka autora, niedostępna): ustawienia programu w kluczu
' rejestru bieżącego użytkownika (pod Mono w pliku).
Public Module JK_Rejestry
    Private Function Klucz() As Microsoft.Win32.RegistryKey
        Dim program As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\JK\" & If(program Is Nothing, "JK", program.GetName().Name))
    End Function

    ' Nothing, gdy parametr nie był zapisany.
    Public Function Rejestr_Odczytaj(ByVal nazwa As String) As Object
        Using k As Microsoft.Win32.RegistryKey = Klucz()
            Return k.GetValue(nazwa)
        End Using
    End Function

    Public Sub Rejestr_Zapisz(ByVal nazwa As String, ByVal wartosc As Object)
        Using k As Microsoft.Win32.RegistryKey = Klucz()
            k.SetValue(nazwa, CStr(wartosc))
        End Using
    End Sub
End Module
