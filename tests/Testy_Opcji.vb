''' <summary>
''' Checks that options reach the registry: a value edited in the options grid, the auto-search box
''' kept for the next start of Form1, and a default written by AddNew.
''' </summary>
Public Class Testy_Opcji

    <Fact>
    Sub Wartosc_zmieniona_w_panelu_Opcje_trafia_do_rejestru()
        Using F = Nowy_Form1(1)
            F.TSB_Opcje.PerformClick()
            Dim Wiersze = F._Form_Opcje.DGV_Parametry.Rows.Cast(Of DataGridViewRow).ToList
            Assert.Contains(Wiersze, Function(R) R.Cells(1).Value = "Serwer SQL")
            Dim Wiersz = Wiersze.Single(Function(R) R.Cells(1).Value = "Kod kategorii dla dokumentów PZ")
            ' Only the cell value is set, so the grid's own change handling must write the
            ' registry.
            Wiersz.Cells(2).Value = "TOWARY"
            Assert.Equal("TOWARY", Rejestr_Odczytaj("Kod kategorii dla dokumentów PZ", False))
        End Using
    End Sub

    <Fact>
    Sub Auto_szukanie_zapamietane_do_nastepnego_startu()
        Using F = Nowy_Form1(1)
            F.CheckBox_AutoSzukanie.Checked = False
        End Using
        Using F = Nowy_Form1(1)
            Assert.False(F.CheckBox_AutoSzukanie.Checked)
            F.CheckBox_AutoSzukanie.Checked = True
            Assert.Equal("1", Rejestr_Odczytaj("Auto szukanie", False))
        End Using
    End Sub

    <Fact>
    Sub AddNew_zapisuje_domyslna_tylko_gdy_brak_wartosci()
        Przygotuj()
        MyApp_Par_Dodatkowe.AddNew("Test AddNew", "domyślna", "Testy")
        Assert.Equal("domyślna", Rejestr_Odczytaj("Test AddNew", False))
        Rejestr_Zapisz("Test AddNew", "", False)
        MyApp_Par_Dodatkowe.AddNew("Test AddNew", "domyślna", "Testy")
        ' An empty value counts as present, so the second AddNew leaves it empty.
        Assert.Equal("", Rejestr_Odczytaj("Test AddNew", False))
    End Sub

End Class
