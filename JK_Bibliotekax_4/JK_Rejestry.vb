Imports Microsoft.Win32

' Parameters live in HKCU\Software\JK_Bibliotekax_4\<program name>; Wspolny = True is the library-wide key.
Public Module JK_Rejestry

    Friend Function Rejestr_Klucz(Wspolny As Boolean) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_4" & If(Wspolny, "", "\" & _Nazwa_Programu))
    End Function

    ' Returns "" when the value is absent.
    Public Function Rejestr_Odczytaj(Nazwa As String, Wspolny As Boolean) As Object
        Using Klucz = Rejestr_Klucz(Wspolny)
            Return Klucz.GetValue(Nazwa, "")
        End Using
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As Object, Wspolny As Boolean)
        Using Klucz = Rejestr_Klucz(Wspolny)
            Klucz.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

End Module
