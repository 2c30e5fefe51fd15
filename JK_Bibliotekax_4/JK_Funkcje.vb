Public Module JK_Funkcje

    Public _Nazwa_Programu As String = If(Reflection.Assembly.GetEntryAssembly() Is Nothing, "JK", Reflection.Assembly.GetEntryAssembly().GetName.Name)

    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class

    Public pImageByteArray_Zapisano As Byte()

    Public _Bledy_Do_Logu As Boolean
    Public _Bledy_Do_Komunikatu As Boolean
    Public _Bledy_Do_Statusu As Boolean

    Dim _pPlik_JPK_MAG_Class As JK_Struktury.Plik_JPK_MAG_Class

    ' Get gives an empty file when none is loaded; Set Nothing drops the loaded data.
    Public Property pPlik_JPK_MAG_Class As JK_Struktury.Plik_JPK_MAG_Class
        Get
            If _pPlik_JPK_MAG_Class Is Nothing Then _pPlik_JPK_MAG_Class = New JK_Struktury.Plik_JPK_MAG_Class
            Return _pPlik_JPK_MAG_Class
        End Get
        Set(value As JK_Struktury.Plik_JPK_MAG_Class)
            _pPlik_JPK_MAG_Class = value
        End Set
    End Property

    ' Reports the error that Err holds (inside a Catch block) to the log, a message and the status window, then clears it.
    Public Sub oo()

        If Err.Number = 0 Then Exit Sub

        Dim Opis As String = "Błąd " & Err.Number & ": " & Err.Description
        Err.Clear()

        If _Bledy_Do_Logu Then IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JK_Bledy.log"), Now.ToString("yyyy-MM-dd HH:mm:ss ") & Opis & vbCrLf)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis("#C" & Opis, False, "", False, False)
        If _Bledy_Do_Komunikatu Then JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "", Opis)

    End Sub

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    '--- Licencja: no licence can be had here, so the program always runs as the demo.

    Public _Licencja_Ile_Pozycji_DEMO As Integer

    Public Property _Czy_Wersja_Demo As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ' True once the demo has saved its 10 documents.
    Public Function _Czy_Wersja_Ograniczona_Przekroczona(Pokaz As Boolean) As Boolean
        If _Czy_Wersja_Demo And _Licencja_Ile_Pozycji_DEMO >= 10 Then
            If Pokaz Then Form_Status_Dodaj_Opis("#CWersja DEMO: wykorzystano limit 10 dokumentów.", False, "", False, False)
            Return True
        End If
        Return False
    End Function

    ' True when an import may start.
    Public Function _Czy_Wersja_Ograniczona(Pokaz As Boolean) As Boolean
        Return Not _Czy_Wersja_Ograniczona_Przekroczona(True)
    End Function

    Public Sub JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(Typ As Integer, Ilosc As Integer)
        Polecenie("INSERT INTO JK_STAT (Program, Typ, Ilosc, Data) VALUES (@Program, @Typ, @Ilosc, CURRENT_TIMESTAMP)", "@Typ", Typ, "@Ilosc", Ilosc).ExecuteNonQuery()
    End Sub

    '--- Optima

    Public JK_OPT_Login As CDNBase.ILogin
    Public JK_OPT_Sesja As CDNBase.AdoSession
    Public JK_OPT_Czy_Wymagany_Klucz_Partnerski As Boolean

    ' Fills the company list from CDN.Bazy and selects the first company.
    Public Sub JK_OPT_Wielofirmowosc(F As Form_Pusta, Pokaz As Boolean)

        If Not _Wspolpraca_Z_Optima Then Exit Sub

        F.TSCB_Wielofirmowosc.Items.Clear()
        Using Czytnik = Polecenie("SELECT Baz_Nazwa, Baz_NazwaBazy FROM CDN.Bazy").ExecuteReader
            While Czytnik.Read
                F.TSCB_Wielofirmowosc.Items.Add(New Element_Listy With {.Tekst = Czytnik(0).ToString, .Value = Czytnik(1).ToString})
            End While
        End Using
        F.TSCB_Wielofirmowosc.Visible = Pokaz
        If F.TSCB_Wielofirmowosc.Items.Count > 0 Then F.TSCB_Wielofirmowosc.SelectedIndex = 0

    End Sub

    Public Class Element_Listy
        Public Tekst As String
        Public Value As String

        Public Overrides Function ToString() As String
            Return Tekst
        End Function
    End Class

    ' Logs the operator from the parameters in to the company selected in the list.
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, TSCB As ToolStripComboBox, Aplikacja As CDNBase.Application, ByRef Login As CDNBase.ILogin, Pokaz As Boolean, Klucz As Object, Cicho As Boolean) As Boolean
        Try
            Login = Aplikacja.Login(Rejestr_Odczytaj("Operator Optima", False), Rejestr_Odczytaj("Hasło operatora Optima", False), TSCB.Text, Moduly)
            Return True
        Catch ex As Exception
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "", "|Błąd logowania do Optimy!||" & ex.Message)
            Form_Status_Dodaj_Opis("#CBłąd logowania do Optimy! " & ex.Message, False, "", False, False)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(F As Form, Pokaz As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub

End Module
