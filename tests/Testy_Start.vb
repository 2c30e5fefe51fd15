''' <summary>
''' Checks that Form1 connects at start and fills the company list from the five rows of Bazy. A
''' server with no listener must leave Tag False. Choosing a company must open its database, create
''' its tables and show an unread message only once.
''' </summary>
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
        ' Nothing listens on the next port, so the connection fails; the right port is written
        ' back before the assert.
        Rejestr_Zapisz("Serwer SQL", "127.0.0.1," & (Port + 1), False)
        Dim F As New Form
        Ustal_Connection(F, False, "", False)
        Rejestr_Zapisz("Serwer SQL", "127.0.0.1," & Port, False)
        Assert.Equal(False, F.Tag)
    End Sub

End Class

Public Class Testy_Firmy

    <Fact>
    Sub Wybor_firmy_laczy_z_jej_baza_i_przygotowuje_tabele()
        Using F = Nowy_Form1(2)
            Assert.Equal("CDN_FIRMA_2", Module_JK_Tabele.Connection_Baza.Database)
            Assert.True(File.Exists(Path.Combine(Folder, "CDN_FIRMA_2.db")))
            ' The query fails unless both tables exist; on a new database it counts 0.
            Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT COUNT(*) FROM JK_STAT WHERE Typ IN (SELECT Przeczytany FROM JK_Komunikaty)"
            Assert.Equal(0, CInt(Tabela_WykonajPolecenie_Baza_Command.ExecuteScalar))
        End Using
    End Sub

    <Fact>
    Sub Nieprzeczytany_komunikat_pokazany_raz()
        Using F = Nowy_Form1(2)
            Tabeal_Komunikaty("Nowa wersja programu")
            Dim Przed As Integer = Dialogi
            F.TSCB_Wielofirmowosc.SelectedIndex = 0
            F.TSCB_Wielofirmowosc.SelectedIndex = 1
            ' Only the first switch back to company 2 shows the message.
            Assert.Equal(Przed + 1, Dialogi)
            F.TSCB_Wielofirmowosc.SelectedIndex = 0
            F.TSCB_Wielofirmowosc.SelectedIndex = 1
            Assert.Equal(Przed + 1, Dialogi)
        End Using
    End Sub

End Class
