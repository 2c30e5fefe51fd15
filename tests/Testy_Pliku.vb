Imports JK_Bibliotekax_4.JK_Struktury

''' <summary>
''' Checks loading of a JPK_MAG file, both through Form1's grids and directly through
''' Plik_JPK_MAG_Class. The form tests count the dialogs closed by the test timer to tell how many
''' messages a failure shows. The class tests check the fields of each document type, the items of
''' each document and how the namespace prefixes are used.
''' </summary>
Public Class Testy_Pliku

    <Fact>
    Sub Wczytany_plik_pokazuje_dokumenty_a_wybrany_wiersz_jego_pozycje()
        Using F = Nowy_Form1(1)
            Wczytaj(Przyklad)
            Assert.True(F.DGV_Dokumenty.Visible)
            Assert.Equal(5, F.DGV_Dokumenty.Rows.Count)
            ' Row 2 is the WZ, whose only item is T001; row 0 is the first PZ, with two items.
            F.DGV_Dokumenty.CurrentCell = F.DGV_Dokumenty(1, 2)
            Assert.Equal("T001", F.DGV_Pozycje.Rows.Cast(Of DataGridViewRow).Single.Cells("KodTowaru").Value)
            F.DGV_Dokumenty.CurrentCell = F.DGV_Dokumenty(1, 0)
            Assert.Equal({"T001", "T002"}, F.DGV_Pozycje.Rows.Cast(Of DataGridViewRow).Select(Function(R) R.Cells("KodTowaru").Value))
        End Using
    End Sub

    <Fact>
    Sub Plik_ktory_nie_jest_JPK_MAG_konczy_sie_bledem_i_ukrytymi_siatkami()
        Using F = Nowy_Form1(1)
            Dim Przed As Integer = Dialogi
            Wczytaj(Przyklad.Replace(">JPK_MAG<", ">JPK_FA<"))
            ' A file of another JPK kind shows two dialogs, and the document list is left empty.
            Assert.Equal(Przed + 2, Dialogi)
            Assert.False(F.DGV_Dokumenty.Visible)
            Assert.Empty(pPlik_JPK_MAG_Class.Dokumenty_v01)
        End Using
    End Sub

    <Fact>
    Sub Bez_pliku_danych_firmy_logowanie_do_Optimy_zawodzi()
        Using F = Nowy_Form1(2)
            File.Move("FIRMA_2.xml", "FIRMA_2.bak")
            Dim Przed As Integer = Dialogi
            Wczytaj(Przyklad)
            ' The file goes back before the asserts, so a failed assert does not leave company 2
            ' without its data file.
            File.Move("FIRMA_2.bak", "FIRMA_2.xml")
            Assert.Equal(Przed + 1, Dialogi)
            Assert.Contains("Błąd logowania do Optimy!", _Form_Status.RichTextBox_Opis.Text)
            Assert.False(F.DGV_Dokumenty.Visible)
        End Using
    End Sub

    <Fact>
    Sub Pola_kazdego_typu_i_pozycje_wedlug_numeru()
        Dim P As New Plik_JPK_MAG_Class
        Assert.Equal("OK", P.Wczytaj_JPK_MAG(Przyklad, "tns", "etd"))
        Dim D = P.Dokumenty_v01
        Assert.Equal({"PZ", "PZ", "WZ", "RW", "MM"}, D.Select(Function(X) X.Typ_Dokumentu))
        Assert.Equal({"Dostawca Alfa", "", "MAG1", "FV 12/2024", "2024-03-05", "2024-03-03", "350.00"}, {D(0).Podmiot, D(0).MagZrodlowy, D(0).MagDocelowy, D(0).DokumentPowiazany, D(0).DataOperacji.ToString("yyyy-MM-dd"), D(0).DokumentPowiazanyData.Value.ToString("yyyy-MM-dd"), D(0).Wartosc.ToString(Globalization.CultureInfo.InvariantCulture)})
        Assert.Equal({"Odbiorca Gamma", "MAG1", "", "FS 7/2024", "2024-03-16"}, {D(2).Podmiot, D(2).MagZrodlowy, D(2).MagDocelowy, D(2).DokumentPowiazany, D(2).DataOperacji.ToString("yyyy-MM-dd")})
        Assert.Equal({"MAG1", "PRODUKCJA", "MAG1", "MAG2"}, {D(3).MagZrodlowy, D(3).MagDocelowy, D(4).MagZrodlowy, D(4).MagDocelowy})
        Assert.False(D(3).DokumentPowiazanyData.HasValue)
        Assert.Equal({2, 1, 1, 1, 1}, D.Select(Function(X) X.Pozycje.Count))
        Assert.Equal(2.5D, D(0).Pozycje(1).Ilosc)
        ' Nothing gives the items of every document: 2 + 1 + 1 + 1 + 1 = 6.
        Assert.Equal(6, P.Pozycje_v01(Nothing).Count)
        ' Same checks identity: the list for a document's GUID is that document's own Pozycje
        ' object.
        Assert.Same(D(1).Pozycje, P.Pozycje_v01(D(1).GUID))
    End Sub

    <Fact>
    Sub Przedrostki_z_ustawien_i_bledy_wczytywania()
        Dim P As New Plik_JPK_MAG_Class
        Assert.Equal("OK", P.Wczytaj_JPK_MAG(Przyklad.Replace("tns:", "").Replace("etd:", ""), "", ""))
        Assert.Equal(5, P.Dokumenty_v01.Count)
        ' A prefix the file does not use fails the load and clears the documents of the earlier
        ' load.
        Assert.NotEqual("OK", P.Wczytaj_JPK_MAG(Przyklad, "jpk", "etd"))
        Assert.Empty(P.Dokumenty_v01)
        ' Without the closing root tag the XML does not parse.
        Assert.NotEqual("OK", P.Wczytaj_JPK_MAG(Przyklad.Replace("</tns:JPK>", ""), "tns", "etd"))
    End Sub

End Class
