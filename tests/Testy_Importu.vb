''' <summary>
''' Imports documents chosen from the example JPK_MAG file into a company's Optima data file and
''' checks the additional records and amounts written there. Each test sets options in the registry
''' and opens Form1 on a company of its own (3, 4 or 5). It then loads the file, ticks rows, imports
''' and reads that company's data file back.
''' </summary>
Public Class Testy_Importu

    ' The environment first: its start clears the registry that the tests below write.
    Sub New()
        Przygotuj()
    End Sub

    ''' <summary>
    ''' Reads the whole data file after the import, so the rows include anything written to that
    ''' company earlier.
    ''' </summary>
    Function Importuj(Firma As Integer) As DataSet
        Form.Button_Importuj_do_OPT.PerformClick()
        Return Zapisy(Firma)
    End Function

    <Fact>
    Sub Zaznaczone_dokumenty_zapisane_jako_EDK()
        Rejestr_Zapisz("Kod kategorii dla dokumentów PZ", "towary", False)
        Rejestr_Zapisz("Zapisz pozycje dokumentu do Kwot Dodatkowych", "Tak", False)
        Rejestr_Zapisz("Zapisz pozycje dokumentu do Notatki dokumentu", "Tak", False)
        Using F = Nowy_Form1(3)
            Wczytaj(Przyklad)
            Assert.False(F.Button_Importuj_do_OPT.Enabled)
            ' Rows 0, 2 and 4 are the file's first PZ, the WZ and the MM, which is the order of
            ' the records checked below.
            Zaznacz(0, 2, 4)
            Assert.True(F.Button_Importuj_do_OPT.Enabled)
            Dim D = Importuj(3)
            Dim E = D.Tables("EwidencjeDodatkowe").Rows
            Assert.Equal({"[PZ] PZ 1/2024", "[WZ] WZ 1/2024", "[MM] MM 1/2024"}, E.Cast(Of DataRow).Select(Function(R) R("NumerObcy")))
            Assert.Equal({102, 101, 101}, E.Cast(Of DataRow).Select(Function(R) R("Typ")))
            Assert.Equal({"KOSZTY", "PRZYCHODY", "PRZYCHODY"}, E.Cast(Of DataRow).Select(Function(R) R("Rejestr")))
            ' The category set as towary comes back upper-cased as TOWARY.
            Assert.Equal({"TOWARY", "Dostawca Alfa", "MAG1", "350"}, {E(0)("Kategoria"), E(0)("Nazwa1"), E(0)("MagazynDocelowy"), CInt(E(0)("KwotaRazem")).ToString})
            ' Replacing commas lets the check pass whether the culture writes 2,5 or 2.5.
            Assert.Contains("[T002] Nakrętka M6 ; ilość: 2.5 [kg] cena: 80.00", E(0)("DodatkowyOpis").Replace(",", "."))
            Dim K = D.Tables("KwotyDodatkowe").Select("EDK_ID = 1")
            Assert.Equal({"[T001] Śruba M6", " ilość: 100 [szt] cena: 1.50"}, {K(0)("Opis"), K(0)("Opis2").Replace(",", ".")})
            ' The first PZ has two items, T001 and T002, and each becomes one amount row of record
            ' 1.
            Assert.Equal(2, K.Length)
            Assert.EndsWith("Zakończono generowanie EDK.", _Form_Status.RichTextBox_Opis.Text.TrimEnd)
            Assert.Contains("(3 z 5)", _Form_Status.RichTextBox_Opis.Text)
        End Using
    End Sub

    <Fact>
    Sub Kategoria_nieznana_BRAK_lub_pusta_opcje_Nie_i_brak_numeru()
        Rejestr_Zapisz("Kod kategorii dla dokumentów PZ", "NIEMA", False)
        Rejestr_Zapisz("Kod kategorii dla dokumentów WZ", "BRAK", False)
        Rejestr_Zapisz("Kod kategorii dla dokumentów RW", "", False)
        Rejestr_Zapisz("Kod kategorii dla dokumentów MM", "sprzedaż", False)
        Rejestr_Zapisz("Zapisz pozycje dokumentu do Kwot Dodatkowych", "Nie", False)
        Rejestr_Zapisz("Zapisz pozycje dokumentu do Notatki dokumentu", "tak", False)
        Using F = Nowy_Form1(4)
            Wczytaj(Przyklad.Replace("RW 1/2024", " "))
            Zaznacz(0, 2, 3, 4)
            Dim D = Importuj(4)
            Dim E = D.Tables("EwidencjeDodatkowe").Rows.Cast(Of DataRow)
            ' Four rows are ticked but only three records are written. The PZ with the unknown
            ' code NIEMA fails, which gives the error below, and the blanked RW number becomes
            ' ***BRAK NUMERU***.
            Assert.Equal({"[WZ] WZ 1/2024", "[RW] ***BRAK NUMERU***", "[MM] MM 1/2024"}, E.Select(Function(R) R("NumerObcy")))
            Assert.Equal({"", "", "SPRZEDAŻ"}, E.Select(Function(R) R("Kategoria").ToString))
            ' With the note option in lower case, the description lacks the item lines that the
            ' first test finds, so only Tak turns the option on.
            Assert.Equal("FS 7/2024 2024-03-15", E(0)("DodatkowyOpis"))
            Assert.Empty(D.Tables("KwotyDodatkowe").Rows)
            Assert.Contains("Błąd generowania zapisu EDK!", _Form_Status.RichTextBox_Opis.Text)
        End Using
    End Sub

    <Fact>
    Sub Wersja_demo_zapisuje_10_dokumentow_a_potem_odmawia()
        Dim Xml As String = Przyklad()
        Dim Wartosc As Integer = Xml.IndexOf("<tns:PZWartosc>")
        For I As Integer = 3 To 12
            ' Ten more PZ documents, PZ 3 to PZ 12, go before the first PZ, giving 15 in all, over
            ' the limit of 10.
            Xml = Xml.Insert(Wartosc, "<tns:PZWartosc><tns:NumerPZ>PZ " & I & "</tns:NumerPZ><tns:DataPZ>2024-03-01</tns:DataPZ><tns:DataOtrzymaniaPZ>2024-03-01</tns:DataOtrzymaniaPZ></tns:PZWartosc>")
        Next
        Rejestr_Zapisz("Kod kategorii dla dokumentów PZ", "", False)
        Using F = Nowy_Form1(5)
            Wczytaj(Xml)
            F.DGV_Dokumenty.ContextMenuStrip.Items(0).PerformClick()
            Assert.Equal(10, Importuj(5).Tables("EwidencjeDodatkowe").Rows.Count)
            Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT SUM(Ilosc) FROM JK_STAT"
            Assert.Equal(10, CInt(Tabela_WykonajPolecenie_Baza_Command.ExecuteScalar))
            F.TSCB_Wielofirmowosc.SelectedIndex = 0
            F.TSCB_Wielofirmowosc.SelectedIndex = 4
            F.DGV_Dokumenty.ContextMenuStrip.Items(0).PerformClick()
            ' Still 10 after switching company and back: the count kept in JK_STAT stops the
            ' second import.
            Assert.Equal(10, Importuj(5).Tables("EwidencjeDodatkowe").Rows.Count)
            Assert.EndsWith("DEMO: wykorzystano limit 10 dokumentów.", _Form_Status.RichTextBox_Opis.Text.TrimEnd)
        End Using
    End Sub

End Class
