Public Class Testy_Start

    <Fact>
    Sub Start_laczy_z_serwerem_i_wypelnia_liste_firm()
        Using F = Nowy_Form1(1)
            Assert.Equal(True, F.Tag)
            Assert.Equal(5, F.TSCB_Wielofirmowosc.Items.Count)
            Assert.Equal("CDN_FIRMA_1", Module_JK_Tabele.Connection_Baza.Database)
        End Using
    End Sub

    <Fact>
    Sub Brak_serwera_zostawia_Tag_False()
        Przygotuj()
        Rejestr_Zapisz("Serwer SQL", "127.0.0.1," & (Port + 1), False)
        Dim F As New Form
        Ustal_Connection(F, False, "", False)
        Rejestr_Zapisz("Serwer SQL", "127.0.0.1," & Port, False)
        Assert.Equal(False, F.Tag)
    End Sub

End Class
