Imports System.Data.SqlClient

Public Module Module_JK_Tabele

    Public _Wspolpraca_Z_Optima As Boolean

    ''' <summary>
    ''' One connection and one command serve every query made through Polecenie.
    ''' </summary>
    Public Connection_Baza As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand

    Public _Serwer As String
    Public _Serwer_Integrated_Security As Boolean
    Public _Serwer_User As String
    Public _Serwer_Haslo As String
    ''' <summary>
    ''' Serves both as the connection timeout and as the command timeout.
    ''' </summary>
    Public _Serwer_SQL_CommandTimeout As Integer

    ' Opens Connection_Baza on Optima's configuration database and sets F.Tag = True; when it fails and
    ' Pokaz_Ustawienia, shows the connection parameters and tries again until the user gives up (F.Tag = False).
    Public Sub Ustal_Connection(F As Form, Pokaz_Ustawienia As Boolean, Moduly As String, Pokaz_Blad As Boolean)

        ' Registered on every call. AddNew writes these defaults only on first run, so the user's
        ' settings survive. The "Połączenie" group is what the settings dialog shows.
        MyApp_Par_Dodatkowe.AddNew("Serwer SQL", "localhost", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Logowanie Windows", "Nie", "Połączenie", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_Wyboru, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Użytkownik SQL", "sa", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Hasło SQL", "", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Timeout SQL", "15", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Operator Optima", "ADMIN", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Hasło operatora Optima", "", "Połączenie")

        ' Stays False unless Open succeeds.
        F.Tag = False

        Do
            ' Read again on every pass, so edits made in the settings dialog apply on the retry.
            _Serwer = Rejestr_Odczytaj("Serwer SQL", False).ToString.Trim
            _Serwer_Integrated_Security = (Rejestr_Odczytaj("Logowanie Windows", False).ToString.Trim = "Tak")
            _Serwer_User = Rejestr_Odczytaj("Użytkownik SQL", False).ToString
            _Serwer_Haslo = Rejestr_Odczytaj("Hasło SQL", False).ToString
            ' Val turns non-numeric text into 0. For example, "15" gives 15 and "" gives 0.
            _Serwer_SQL_CommandTimeout = Val(Rejestr_Odczytaj("Timeout SQL", False))

            Try
                ' With the defaults this gives "Data Source=localhost;Initial
                ' Catalog=CDN_KNF_Konfiguracja;user id=sa;password=…;Connection Timeout=15".
                Connection_Baza = New SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=CDN_KNF_Konfiguracja;" &
                                                    If(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo) &
                                                    ";Connection Timeout=" & _Serwer_SQL_CommandTimeout)
                Connection_Baza.Open()
                ' The command exists only after a successful Open. Polecenie depends on it.
                Tabela_WykonajPolecenie_Baza_Command = New SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = _Serwer_SQL_CommandTimeout}
                F.Tag = True
                Exit Sub
            Catch ex As Exception
                If Pokaz_Blad Then JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "", "|Brak połączenia z serwerem SQL!||" & ex.Message)
            End Try

        Loop While Pokaz_Ustawienia AndAlso Pokaz_Ustawienia_Polaczenia()

    End Sub

    ''' <summary>
    ''' Form_Opcje saves each edit to the registry at once, so "Połącz" only has to return OK for
    ''' the loop to retry. "Zakończ", or closing the window, returns Cancel and ends the attempts.
    ''' </summary>
    Private Function Pokaz_Ustawienia_Polaczenia() As Boolean
        Using F As New Form With {.Text = "Ustawienia połączenia", .Size = New Size(700, 330), .StartPosition = FormStartPosition.CenterScreen}
            F.Controls.AddRange({New Form_Opcje("Połączenie") With {.Dock = DockStyle.Fill},
                                 New Button With {.Text = "Połącz", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom},
                                 New Button With {.Text = "Zakończ", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}})
            Return F.ShowDialog() = DialogResult.OK
        End Using
    End Function

    ' The shared command with its SQL and parameters (@Program is always this program's name).
    Friend Function Polecenie(Sql As String, ParamArray Parametry() As Object) As SqlCommand
        ' Every call overwrites the one shared command's text and parameters. A reader from an
        ' earlier call must be closed before the next command runs on this connection.
        With Tabela_WykonajPolecenie_Baza_Command
            .CommandText = Sql
            .Parameters.Clear()
            If Sql.Contains("@Program") Then .Parameters.AddWithValue("@Program", _Nazwa_Programu)
            ' Parametry are name/value pairs, so their count must be even. For example, ("@Typ",
            ' 1, "@Ilosc", 5) adds two parameters.
            For I As Integer = 0 To Parametry.Length - 1 Step 2
                .Parameters.AddWithValue(Parametry(I), Parametry(I + 1))
            Next
        End With
        Return Tabela_WykonajPolecenie_Baza_Command
    End Function

    ' CREATE TABLE whose error, the table already existing, is ignored.
    Private Sub Utworz_Tabele(Sql As String)
        Try
            Polecenie(Sql).ExecuteNonQuery()
        Catch ex As SqlException
        End Try
    End Sub

    ' Makes sure JK_STAT exists and reads how many documents the demo has already saved.
    Public Sub Tabeal_STAT()
        Utworz_Tabele("CREATE TABLE JK_STAT (Program NVARCHAR(100), Typ INT, Ilosc INT, Data DATETIME)")
        ' COALESCE turns an empty sum into 0, so CInt never receives DBNull. For example, Typ 1
        ' rows with Ilosc 3 and 4 give 7.
        _Licencja_Ile_Pozycji_DEMO = CInt(Polecenie("SELECT COALESCE(SUM(Ilosc), 0) FROM JK_STAT WHERE Program = @Program AND Typ = 1").ExecuteScalar)
    End Sub

    ' Makes sure JK_Komunikaty exists; a non-empty Tresc is added as an unread message.
    Public Sub Tabeal_Komunikaty(Tresc As String)
        Utworz_Tabele("CREATE TABLE JK_Komunikaty (Program NVARCHAR(100), Tresc NVARCHAR(4000), Przeczytany INT, Data DATETIME)")
        ' An empty Tresc only makes sure the table exists.
        If Tresc <> "" Then Polecenie("INSERT INTO JK_Komunikaty (Program, Tresc, Przeczytany, Data) VALUES (@Program, @Tresc, 0, CURRENT_TIMESTAMP)", "@Tresc", Tresc).ExecuteNonQuery()
    End Sub

    ' Shows each unread message once and marks it read.
    Public Sub Sprawdz_Komunikaty(Pokaz_Brak As Boolean)

        Dim Tresci As New List(Of String)
        ' All texts are read and the reader is closed before any UPDATE runs, because the shared
        ' connection cannot run a command while a reader is open.
        Using Czytnik = Polecenie("SELECT Tresc FROM JK_Komunikaty WHERE Program = @Program AND Przeczytany = 0").ExecuteReader
            While Czytnik.Read
                Tresci.Add(Czytnik(0).ToString)
            End While
        End Using

        For Each Tresc As String In Tresci
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieskie, JK_Funkcje_Graficzne._Ikona.Informacja, "Komunikat", Tresc)
            ' Matches by text, so every unread row of this program with the same text is marked
            ' read.
            Polecenie("UPDATE JK_Komunikaty SET Przeczytany = 1 WHERE Program = @Program AND Tresc = @Tresc", "@Tresc", Tresc).ExecuteNonQuery()
        Next

        ' Shows the "no messages" box only when asked and nothing was found.
        If Tresci.Count = 0 And Pokaz_Brak Then JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieskie, JK_Funkcje_Graficzne._Ikona.Informacja, "Komunikat", "Brak nowych komunikatów.")

    End Sub

End Module
