' Implements a window that reads a JPK_MAG warehouse XML file into a documents grid and an items
' grid, then turns the checked documents into additional-record (EDK) entries through the CDN COM
' objects. The constructor registers the editable settings and opens the database connection, and
' Load wraps both grids around the shared parsed-file object pPlik_JPK_MAG_Class.
' Button_Wczytaj_Click logs in, parses the chosen file and refreshes both grids. Choosing a
' document row reloads the items grid for that document's GUID, with LastRow preventing repeat
' reloads. Button_Importuj_do_OPT_Click logs in again and calls Dodaj_EDK, which saves one record
' per checked row.
Imports System.IO
Imports System.IO.File
Imports System.Data.OleDb
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Rejestry

Public Class Form1
    Inherits Form_Pusta

    ''' <summary>
    ''' Stays True until the end of Form1_Load, so CheckBox_AutoSzukanie_CheckedChanged saves
    ''' nothing while the form is still being set up.
    ''' </summary>
    Dim _load As Boolean = True
    ''' <summary>
    ''' Row index of the document whose items are in DGV_Pozycje; -1 means none, so the next
    ''' selection always reloads the items grid.
    ''' </summary>
    Dim LastRow As Integer = -1

    Dim JKDGV_Dokumenty As JKDGV_Class
    Dim JKDGV_Pozycje As JKDGV_Class

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Parametry dodatkowe
        MyApp_Par_Dodatkowe.AddNew("Przedrostek tns", "tns", "Parametry")
        MyApp_Par_Dodatkowe.AddNew("Przedrostek etd", "etd", "Parametry")

        MyApp_Par_Dodatkowe.AddNew("Kod kategorii dla dokumentów PZ", "BRAK", "Parametry")
        MyApp_Par_Dodatkowe.AddNew("Kod kategorii dla dokumentów WZ", "BRAK", "Parametry")
        MyApp_Par_Dodatkowe.AddNew("Kod kategorii dla dokumentów RW", "BRAK", "Parametry")
        MyApp_Par_Dodatkowe.AddNew("Kod kategorii dla dokumentów MM", "BRAK", "Parametry")

        ' These two settings are pick lists limited to "Tak"/"Nie". Dodaj_EDK turns them into
        ' flags by comparing the value with "Tak".
        MyApp_Par_Dodatkowe.AddNew("Zapisz pozycje dokumentu do Kwot Dodatkowych", "Tak", "Parametry", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_Wyboru, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Zapisz pozycje dokumentu do Notatki dokumentu", "Tak", "Parametry", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_Wyboru, {"Tak", "Nie"})

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        Module_JK_Tabele._Wspolpraca_Z_Optima = True
        _Bledy_Do_Logu = True
        _Bledy_Do_Komunikatu = True
        _Bledy_Do_Statusu = True

        ' If the form's Tag is False after the connection setup, End stops the whole application,
        ' not just this form.
        Ustal_Connection(Me, True, "KB;KP", True)
        If Me.Tag = False Then
            End
        End If

        ' This handler is attached only after the connection is set up, so it does not fire during
        ' construction.
        AddHandler Me.TSCB_Wielofirmowosc.SelectedIndexChanged, AddressOf TSCB_WielofirmowoscSelectedIndexChanged

    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        _Czy_Wersja_Demo = _Czy_Wersja_Demo

        JK_OPT_Wielofirmowosc(Me, True)

        TSL_Status.Visible = True
        TSL_Status.Text = ""

        pPlik_JPK_MAG_Class = Nothing

        Button_Importuj_do_OPT.Enabled = False

        ' Binds the grid to the documents list of the shared parsed file. Button_Refresh and the
        ' edit and auto-search check boxes are shared with the items grid below.
        JKDGV_Dokumenty = New JKDGV_Class(DGV_Dokumenty, Nothing, CheckBox_EditOnGrid, Nothing, Nothing, Nothing, CheckBox_AutoSzukanie, Button_Odswiez, True,
                                            Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Plik_JPK_MAG_Dokumenty, Nothing, Nothing, Nothing, Nothing, False, -1, Nothing, pPlik_JPK_MAG_Class.Dokumenty_v01)

        JKDGV_Dokumenty.Ukryj_Menu_Tylko_Odczyt_Danych()

        ' The import button is handed to the documents grid wrapper, so its enabled state is
        ' governed there rather than in this form.
        JKDGV_Dokumenty.Dodaj_Control_Do_EnabledAfterCheck(Button_Importuj_do_OPT)

        ' Passing Nothing as the document key asks for the items list without a document filter.
        JKDGV_Pozycje = New JKDGV_Class(DGV_Pozycje, Nothing, CheckBox_EditOnGrid, Nothing, Nothing, Nothing, CheckBox_AutoSzukanie, Button_Odswiez, True,
                                        Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Plik_JPK_MAG_Pozycje, Nothing, Nothing, Nothing, Nothing, False, -1, Nothing, pPlik_JPK_MAG_Class.Pozycje_v01(Nothing))

        JKDGV_Pozycje.Ukryj_Menu_Tylko_Odczyt_Danych()

        _load = False

    End Sub

    Private Sub TSCB_WielofirmowoscSelectedIndexChanged(sender As Object, e As EventArgs)

        ' Builds a connection string for the database held in the chosen item's value. For
        ' example, with Integrated Security and item value Firma1, the string becomes "Data
        ' Source=<server>;Initial Catalog=Firma1;Integrated Security=True".
        Dim Connection_String As String = "Data Source=" + _Serwer + ";Initial Catalog=" +
                                          Me.TSCB_Wielofirmowosc.SelectedItem.value + ";" +
                                          IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString

        ' Any error while closing the old connection is swallowed, so switching companies goes on
        ' even if that connection was never open.
        Try
            Connection_Baza.Close()
        Catch ex As Exception

        End Try
        Connection_Baza = New SqlClient.SqlConnection(Connection_String)

        Connection_Baza.Open()

        ' The shared command object is rebound to the new connection with a 15-second timeout, so
        ' later commands run against the newly chosen database.
        Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand
        With Tabela_WykonajPolecenie_Baza_Command
            .Connection = Connection_Baza
            .CommandTimeout = 15
            .CommandType = CommandType.Text
        End With

        Tabeal_STAT()
        Tabeal_Komunikaty("")

        Sprawdz_Komunikaty(False)

    End Sub

    Private Sub Blokuj_Panele()

        GroupBox_Co_Importujesz.Enabled = False

    End Sub

    Private Sub Odblokuj_Panele()

        GroupBox_Co_Importujesz.Enabled = True

    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click

        TSL_Status.Text = "Wczytywanie danych..."

        Form_Status_Dodaj_Opis("#SWczytywanie danych...", False, "", True, False)

        Label_ZK_Wczytaj.Text = "Wczytywanie danych..."

        ' Only the import-options group is locked while loading; Odblokuj_Panele releases it at
        ' the end whatever the outcome.
        Blokuj_Panele()

        DGV_Dokumenty.Visible = False
        DGV_Pozycje.Visible = False

        TS_ProgressBar.Visible = True

        ' DoEvents lets the hidden grids and the status text repaint before the slower login and
        ' parsing.
        Application.DoEvents()

        Dim Par_Tns_Str As String
        Dim Par_Etd_Str As String

        JK_OPT_Czy_Wymagany_Klucz_Partnerski = False

        ' If this login fails, no file is read, but the grid refresh below still runs on whatever
        ' pPlik_JPK_MAG_Class holds.
        If JK_CDN_Logowanie_OPT("KB;KH;BIU", TSCB_Wielofirmowosc, New CDNBase.Application, JK_OPT_Login, False, Nothing, False) Then

            JK_OPT_Sesja = JK_OPT_Login.CreateSession

            pPlik_JPK_MAG_Class = Nothing

            ' The two namespace prefixes read from the settings are passed to the parser together
            ' with the file text.
            Par_Tns_Str = Rejestr_Odczytaj("Przedrostek tns", False).ToString.Trim

            Par_Etd_Str = Rejestr_Odczytaj("Przedrostek etd", False).ToString.Trim

            Dim myFileName As String = "*.xml"

            OpenFileDialog1.Filter = "Plik XML|*.xml"
            OpenFileDialog1.FileName = myFileName
            OpenFileDialog1.ShowDialog()

            Me.Refresh()

            ' Cancelling the dialog leaves FileName at the "*.xml" placeholder, so nothing is
            ' read. The grids then stay hidden and their panels collapse below.
            If OpenFileDialog1.FileName <> myFileName Then

                Form_Status_Dodaj_Opis("#SWczytywanie pliku danych...", False, "", False, False)

                ' The file is always decoded as UTF-8, whatever its XML declaration says.
                Dim myStreamReader As StreamReader = New StreamReader(OpenFileDialog1.FileName, System.Text.Encoding.UTF8)

                Dim jpk_mag_xml As String = myStreamReader.ReadToEnd()

                JK_Redukuj_Pamiec()

                ' Before parsing, every "&amp;" becomes a space and every apostrophe is doubled,
                ' so names and numbers taken from this text carry these changes.
                jpk_mag_xml = jpk_mag_xml.Replace("&amp;", " ").Replace("'", "''")

                myStreamReader.Close()

                Dim Wynik As String = pPlik_JPK_MAG_Class.Wczytaj_JPK_MAG(jpk_mag_xml, Par_Tns_Str, Par_Etd_Str)

                ' The parser reports success as the text "OK" (case and surrounding spaces
                ' ignored). Any other text is shown to the user as the error description.
                If Wynik.Trim.ToUpper = "OK" Then

                    GroupBox_Co_Importujesz.Enabled = True
                    Application.DoEvents()
                    DGV_Dokumenty.Visible = True
                    DGV_Pozycje.Visible = True
                    Application.DoEvents()

                    Me.Focus()

                Else
                    GroupBox_Co_Importujesz.Enabled = False
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "", "|Błąd wczytywania pliku JKP_MAG!|" & "|" & Wynik, "",
                                 JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form_Status_Dodaj_Opis("#CBłąd wczytywania pliku JKP_MAG! " & Wynik, False, "", False, False)
                End If

            End If

        End If

        TSL_Status.Text = ""

        ' A grid that stayed hidden after a failed or cancelled load collapses its split panel, so
        ' no empty area is shown.
        SplitContainer2.Panel1Collapsed = (DGV_Dokumenty.Visible = False)
        SplitContainer2.Panel2Collapsed = (DGV_Pozycje.Visible = False)

        JKDGV_Dokumenty.Usun_Filtry_DGV()

        JKDGV_Dokumenty.Odswiez_DGV(True, pPlik_JPK_MAG_Class.Dokumenty_v01, False)

        JKDGV_Pozycje.Usun_Filtry_DGV()
        JKDGV_Pozycje.Odswiez_DGV(True, pPlik_JPK_MAG_Class.Pozycje_v01(Nothing), False)
        ' All items are shown now, so the next row chosen reloads them, even the current one.
        LastRow = -1

        Odblokuj_Panele()

        My.Application.DoEvents()

    End Sub

    Private Sub Button_Importuj_do_OPT_Click(sender As Object, e As EventArgs) Handles Button_Importuj_do_OPT.Click

        Try

            ' The import runs only when _Czy_Wersja_Ograniczona(False) returns True; otherwise the
            ' click does nothing.
            If _Czy_Wersja_Ograniczona(False) = True Then

                Form_Status_Dodaj_Opis("#SGeneruję Zapisy EDK...", False, "", False, False)

                TSL_Status.Text = "Generuję Zapisy EDK..."

                TS_ProgressBar.Visible = True

                ' The result of this login is not checked. If it fails, CreateSession or Dodaj_EDK
                ' raises an error, and the Catch below hides the progress bar.
                JK_CDN_Logowanie_OPT("KB;KH;BIU", TSCB_Wielofirmowosc, New CDNBase.Application, JK_OPT_Login, False, Nothing, False)

                JK_OPT_Sesja = JK_OPT_Login.CreateSession

                Dodaj_EDK()

                ' Only the documents grid is refreshed after the import; the items grid keeps its
                ' current contents.
                JKDGV_Dokumenty.Odswiez_DGV(True, pPlik_JPK_MAG_Class.Dokumenty_v01, False)

                TS_ProgressBar.Visible = False

                Form_Status_Dodaj_Opis("#SZakończono generowanie EDK.", False, "", False, False)
                TSL_Status.Text = "Zakończono generowanie EDK."

            End If

        Catch ex As Exception

            TS_ProgressBar.Visible = False
            oo()

        End Try

    End Sub

    Sub Dodaj_EDK()

        Dim IL As Integer = 0
        ' Counts every loaded document, not only the checked ones. With 30 loaded and 5 checked,
        ' progress reads "(1 z 30)" up to "(5 z 30)".
        Dim Ile_kaz_raz As Integer = pPlik_JPK_MAG_Class.Dokumenty_v01.Count

        If Ile_kaz_raz > 0 Then

            Dim Par_MM_Str As String
            Dim Par_RW_Str As String
            Dim Par_PZ_Str As String
            Dim Par_WZ_Str As String

            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & Ile_kaz_raz.ToString, False, "", False, False)
            If _Czy_Wersja_Demo Then
                Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)
            End If

            ' Category codes are trimmed and upper-cased, so they match "BRAK" regardless of case.
            Par_PZ_Str = Rejestr_Odczytaj("Kod kategorii dla dokumentów PZ", False).ToString.Trim.ToUpper
            Par_WZ_Str = Rejestr_Odczytaj("Kod kategorii dla dokumentów WZ", False).ToString.Trim.ToUpper
            Par_RW_Str = Rejestr_Odczytaj("Kod kategorii dla dokumentów RW", False).ToString.Trim.ToUpper
            Par_MM_Str = Rejestr_Odczytaj("Kod kategorii dla dokumentów MM", False).ToString.Trim.ToUpper

            Dim Par_Zapisz_Pozycje_Dokumentu_Do_Kwot_Dodatkowych As Boolean = IIf(Rejestr_Odczytaj("Zapisz pozycje dokumentu do Kwot Dodatkowych", False).ToString.Trim = "Tak", True, False)
            Dim Par_Zapisz_Pozycje_Dokumentu_Do_Notatki_Dokumentu As Boolean = IIf(Rejestr_Odczytaj("Zapisz pozycje dokumentu do Notatki dokumentu", False).ToString.Trim = "Tak", True, False)

            Dim KwotyDodatkowe As New CDNBase.ClientCollectionClass
            Dim KwotaDodatkowa As New CDNRVAT.KwotaDodatkowaClass

            Dim Wersja_Ile_Edk As Integer = 0

            ' Walks only the rows checked in the documents grid. Each row is mapped back to its
            ' parsed document through the GUID column.
            For Each keyValue As KeyValuePair(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) In JKDGV_Dokumenty.GetChecked_Dictionary()
                If _Czy_Wersja_Ograniczona_Przekroczona(True) Then Exit For

                Dim eDokument_ As JK_Struktury.Plik_JPK_MAG_Class.Dokument_v01_Class = pPlik_JPK_MAG_Class.Oddaj_Dokument_v01_By_GUID(keyValue.Value.Column_Guid_Value)

                Try
                    IL += 1

                    Form_Status_Dodaj_Opis("Generuję zapisy EDK (" & IL.ToString & " z " & Ile_kaz_raz.ToString & ") dokument: " & eDokument_.NumerPelny & " " & eDokument_.Podmiot, False, "", False, False)

                    TSL_Status.Text = "(" & IL.ToString & " z " & Ile_kaz_raz.ToString & ") " & eDokument_.NumerPelny & " " & eDokument_.Podmiot

                    My.Application.DoEvents()

                    Try

                        ' A new session is created for each document before its record is built,
                        ' and Save below is called on that session.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession

                        Dim EwidencjaDodatkowa As CDNRVAT.EwidencjaDodatkowa = JK_OPT_Sesja.CreateObject("CDN.EwidencjeDodatkowe").AddNew

                        ' Every record is attached to the contractor with ID 1. The real
                        ' counterparty name from the file goes into Nazwa1 to Nazwa3 instead.
                        Dim Kontrahent As CDNHeal.Kontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1 ")

                        EwidencjaDodatkowa.PodmiotTyp = Kontrahent.PodmiotTyp
                        EwidencjaDodatkowa.PodmiotID = Kontrahent.ID

                        EwidencjaDodatkowa.Podmiot = Kontrahent
                        EwidencjaDodatkowa.NipE = Kontrahent.NipE

                        ' Mid is 1-based and clips at the end of the text. A 120-character name
                        ' gives Nazwa1 characters 1–50, Nazwa2 characters 51–100 and Nazwa3
                        ' characters 101–120.
                        EwidencjaDodatkowa.Nazwa1 = Mid(eDokument_.Podmiot, 1, 50)
                        EwidencjaDodatkowa.Nazwa2 = Mid(eDokument_.Podmiot, 51, 50)
                        EwidencjaDodatkowa.Nazwa3 = Mid(eDokument_.Podmiot, 101, 250)

                        ' The foreign number carries the document type. For example, a WZ document
                        ' numbered "WZ 5/01" becomes "[WZ] WZ 5/01", and an empty number becomes
                        ' "[WZ] ***BRAK NUMERU***".
                        EwidencjaDodatkowa.NumerObcy = "[" & eDokument_.Typ_Dokumentu & "] " & IIf(eDokument_.NumerPelny.Trim = "", "***BRAK NUMERU***", eDokument_.NumerPelny)

                        EwidencjaDodatkowa.MagazynZrodlowy = eDokument_.MagZrodlowy
                        EwidencjaDodatkowa.MagazynDocelowy = eDokument_.MagDocelowy

                        ' A category is looked up only when the setting for this document type is
                        ' neither empty nor "BRAK". Other types, and unconfigured ones, are saved
                        ' without a category.
                        Select Case eDokument_.Typ_Dokumentu
                            Case "PZ"
                                If Par_PZ_Str <> "" And Par_PZ_Str <> "BRAK" Then
                                    EwidencjaDodatkowa.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").item(" Kat_KodSzczegol = '" & Par_PZ_Str.Replace("'", "''") & "' ")
                                End If

                            Case "WZ"
                                If Par_WZ_Str <> "" And Par_WZ_Str <> "BRAK" Then
                                    EwidencjaDodatkowa.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").item(" Kat_KodSzczegol = '" & Par_WZ_Str.Replace("'", "''") & "' ")
                                End If

                            Case "RW"
                                If Par_RW_Str <> "" And Par_RW_Str <> "BRAK" Then
                                    EwidencjaDodatkowa.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").item(" Kat_KodSzczegol = '" & Par_RW_Str.Replace("'", "''") & "' ")
                                End If

                            Case "MM"
                                If Par_MM_Str <> "" And Par_MM_Str <> "BRAK" Then
                                    EwidencjaDodatkowa.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").item(" Kat_KodSzczegol = '" & Par_MM_Str.Replace("'", "''") & "' ")
                                End If
                        End Select

                        ' Only PZ goes to the KOSZTY register with type 102; WZ, RW, MM and any
                        ' other type go to PRZYCHODY with type 101.
                        If eDokument_.Typ_Dokumentu = "PZ" Then
                            EwidencjaDodatkowa.Typ = 102
                            EwidencjaDodatkowa.Rejestr = "KOSZTY"
                        Else
                            EwidencjaDodatkowa.Typ = 101
                            EwidencjaDodatkowa.Rejestr = "PRZYCHODY"
                        End If

                        ' A date that cannot be assigned is logged, and the record goes on without
                        ' it instead of the document being abandoned.
                        Try
                            EwidencjaDodatkowa.DataDok = eDokument_.DataDokumentu
                            EwidencjaDodatkowa.DataOpe = eDokument_.DataOperacji
                        Catch ex_DD As Exception
                            oo()
                            Form_Status_Dodaj_Opis("#CBłąd daty! => " & eDokument_.DataDokumentu, False, "", False, False)
                        End Try

                        KwotyDodatkowe = CType(EwidencjaDodatkowa.KwotyDodatkowe, CDNBase.ClientCollectionClass)

                        ' Each item line becomes one additional amount. Its value is the line
                        ' value, and its descriptions hold "[code] name" and the quantity, unit
                        ' and price.
                        If Par_Zapisz_Pozycje_Dokumentu_Do_Kwot_Dodatkowych Then

                            If Not IsNothing(eDokument_.Pozycje) Then

                                For Each Poz As JK_Struktury.Plik_JPK_MAG_Class.Dokument_v01_Class.Pozycja_Class In eDokument_.Pozycje

                                    KwotaDodatkowa = CType(KwotyDodatkowe.AddNew, CDNRVAT.KwotaDodatkowaClass)

                                    KwotaDodatkowa.KwotaWal = Poz.Wartosc

                                    KwotaDodatkowa.Opis = "[" & Poz.KodTowaru & "] " & Poz.NazwaTowaru
                                    ' Quantity keeps up to four decimals with no trailing zeros.
                                    ' The price always has two decimals, and the Trim removes
                                    ' blanks left in front by the spaced pattern.
                                    KwotaDodatkowa.Opis2 = " ilość: " & Format(Poz.Ilosc, "###########0.####").Trim & " [" & Poz.JM & "]" & " cena: " & Format(Poz.Cena, "### ### ##0.00").Trim

                                Next

                            End If

                        End If

                        ' Starts with the linked document and its date as yyyy-MM-dd. Trim drops
                        ' the separating space when the linked number is empty.
                        EwidencjaDodatkowa.DodatkowyOpis = (eDokument_.DokumentPowiazany & " " & Format(eDokument_.DokumentPowiazanyData, "yyyy-MM-dd")).Trim

                        If Par_Zapisz_Pozycje_Dokumentu_Do_Notatki_Dokumentu Then

                            If Not IsNothing(eDokument_.Pozycje) Then

                                ' The extra line break leaves one blank line between the
                                ' linked-document line and the first item line.
                                EwidencjaDodatkowa.DodatkowyOpis = EwidencjaDodatkowa.DodatkowyOpis & vbCrLf

                                For Each Poz As JK_Struktury.Plik_JPK_MAG_Class.Dokument_v01_Class.Pozycja_Class In eDokument_.Pozycje

                                    EwidencjaDodatkowa.DodatkowyOpis = EwidencjaDodatkowa.DodatkowyOpis & vbCrLf & "[" & Poz.KodTowaru & "] " & Poz.NazwaTowaru & " ; ilość: " & Format(Poz.Ilosc, "###########0.####").Trim & " [" & Poz.JM & "]" & " cena: " & Format(Poz.Cena, "### ### ##0.00").Trim

                                Next

                            End If

                        End If

                        EwidencjaDodatkowa.Platnosci = 0

                        EwidencjaDodatkowa.KwotaRazem = eDokument_.Wartosc

                        ' A non-empty result lists the records that already match this one.
                        ' Throwing here skips Save, and the inner Catch logs the message with the
                        ' document number.
                        Dim Duplikaty As String = EwidencjaDodatkowa.SprawdzDuplikatEwidencji(1)
                        If Duplikaty <> "" Then Throw New Exception("Dokument był już zaimportowany (EDK: " & Duplikaty & ")")

                        JK_OPT_Sesja.Save()

                        ' Both counters grow only after a successful Save; failed or duplicate
                        ' documents do not count.
                        _Licencja_Ile_Pozycji_DEMO = _Licencja_Ile_Pozycji_DEMO + 1
                        Wersja_Ile_Edk += 1

                        oo()

                    Catch ex As Exception

                        If Not IsNothing(ex.InnerException) Then
                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu EDK! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & eDokument_.NumerPelny, False, "", False, False)
                        Else
                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu EDK! " & vbCrLf & ex.Message & vbCrLf & eDokument_.NumerPelny, False, "", False, False)
                        End If

                    End Try

                    ' IL counts every checked document attempted, failures included. In demo mode
                    ' the loop therefore stops after the tenth attempt, even if fewer were saved.
                    If IL >= 10 And _Czy_Wersja_Demo Then
                        Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                        Exit For
                    End If

                Catch ex As Exception

                    Form_Status_Dodaj_Opis("#CBłąd! => " & eDokument_.NumerPelny, False, "", False, False)

                End Try

            Next

            ' The number of saved records is reported once, after the loop, and only if at least
            ' one was saved.
            If Wersja_Ile_Edk > 0 Then
                JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(1, Wersja_Ile_Edk)
            End If

            Wylogowanie(Nothing, False)

            My.Application.DoEvents()

        End If

        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    Private Sub CheckBox_AutoSzukanie_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_AutoSzukanie.CheckedChanged

        If _load Then Exit Sub

        Rejestr_Zapisz("Auto szukanie", IIf(CheckBox_AutoSzukanie.Checked, "1", "0"), False)

        If CheckBox_AutoSzukanie.Checked Then
            CheckBox_AutoSzukanie.Image = My.Resources.CheckBox_Checked_16x16
        Else
            CheckBox_AutoSzukanie.Image = My.Resources.CheckBox_UnChecked_16x16
        End If

    End Sub

    Private Sub ZapiszIkone(ByVal _Tabela As String, ByVal _ID As Integer)

        ' The table name and ID are joined into the SQL text; only the image bytes are sent as a
        ' parameter.
        Dim sqlQuery As String = "update " & _Tabela & " set Image = @photo where ID = " & _ID

        Dim connectionString As String = ""
        Dim Base As String = ""

        ' Takes the database name out of the open connection string. From "Data Source=S;Initial
        ' Catalog=Firma1;Integrated Security=True" it keeps "Firma1;Integrated Security=True" and
        ' then splits at ";" to get "Firma1". The string must contain "Initial Catalog=", or Mid
        ' is called with start 0 and raises an error.
        Base = Mid(Connection_Baza.ConnectionString, InStr(Connection_Baza.ConnectionString, "Initial Catalog=")).Replace("Initial Catalog=", "")
        Base = Base.Split(";")(0)

        connectionString = ("Data Source=" & _Serwer & ";Initial Catalog=" & Base & ";" & IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString & ";Connection Timeout=" & _Serwer_SQL_CommandTimeout)

        ' A separate connection is opened and closed by Using, so the shared Connection_Baza is
        ' left as it was.
        Using sqlConnection As New SqlClient.SqlConnection(connectionString)

            sqlConnection.Open()

            Dim cmd As New SqlClient.SqlCommand(sqlQuery, sqlConnection)
            Dim photoParam As New SqlClient.SqlParameter("@photo", SqlDbType.Image)

            ' The bytes come from the shared field pImageByteArray_Zapisano, which must be filled
            ' before this call.
            photoParam.Value = pImageByteArray_Zapisano

            cmd.Parameters.Add(photoParam)

            cmd.ExecuteScalar()

        End Using

    End Sub

    Private Sub DGV_Dokumenty_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Dokumenty.CellContentClick
    End Sub

    Private Sub DGV_Dokumenty_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_Dokumenty.SelectionChanged

        If DGV_Dokumenty.SelectedCells.Count > 0 Then
            ' Comparing with LastRow skips a reload when a click only moves the selection within
            ' the same row.
            If LastRow <> DGV_Dokumenty.SelectedCells(0).RowIndex Then

                JKDGV_Pozycje.Usun_Filtry_DGV()
                ' Reads the GUID cell of the first selected cell's row and loads only that
                ' document's items. Filters are cleared first, so the new list is not hidden by an
                ' earlier filter.
                JKDGV_Pozycje.Odswiez_DGV(True, pPlik_JPK_MAG_Class.Pozycje_v01(DGV_Dokumenty.Rows(DGV_Dokumenty.SelectedCells(0).RowIndex).Cells("GUID").Value), False)

                LastRow = DGV_Dokumenty.SelectedCells(0).RowIndex
            End If
        End If

    End Sub

    Private Sub DGV_Dokumenty_Sorted(sender As Object, e As EventArgs) Handles DGV_Dokumenty.Sorted

        ' Sorting moves other documents under the same row index.
        LastRow = -1
        ' Calling the handler directly reloads the items for the row now selected, because LastRow
        ' was just reset.
        DGV_Dokumenty_SelectionChanged(sender, e)

    End Sub

End Class
