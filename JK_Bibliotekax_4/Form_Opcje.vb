' The parameters registered with MyApp_Par_Dodatkowe (of one group, or all); a changed value goes to the registry at once.
Public Class Form_Opcje
    Inherits UserControl

    ''' <summary>
    ''' Column 0 holds the group, column 1 the parameter name (also the registry value name) and
    ''' column 2 the value. Only column 2 is left editable.
    ''' </summary>
    Public WithEvents DGV_Parametry As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False,
                                                              .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Dim WithEvents Button_Zamknij As New Button With {.Text = "Zamknij", .Dock = DockStyle.Bottom}
    Dim Grupa As String

    ''' <summary>
    ''' An empty Grupa_ lists every registered parameter and adds the close button. A group name,
    ''' such as "Połączenie" from Pokaz_Ustawienia_Polaczenia, lists only that group and adds no
    ''' button, because the host dialog closes itself.
    ''' </summary>
    Sub New(Optional Grupa_ As String = "")
        Grupa = Grupa_
        Size = New Size(800, 400)
        BorderStyle = BorderStyle.FixedSingle
        DGV_Parametry.Columns.Add("Grupa", "Grupa")
        DGV_Parametry.Columns.Add("Nazwa", "Nazwa")
        DGV_Parametry.Columns.Add("Wartosc", "Wartość")
        DGV_Parametry.Columns(0).ReadOnly = True
        DGV_Parametry.Columns(1).ReadOnly = True
        Controls.Add(DGV_Parametry)
        If Grupa = "" Then Controls.Add(Button_Zamknij)
        Odswiez()
    End Sub

    ''' <summary>
    ''' Rebuilds every row from MyApp_Par_Dodatkowe and the current registry values. Parameters
    ''' registered after the panel was created therefore appear on the next call.
    ''' </summary>
    Public Sub Odswiez()
        DGV_Parametry.Rows.Clear()
        For Each P In MyApp_Par_Dodatkowe.Values
            If Grupa <> "" And P.Grupa <> Grupa Then Continue For
            Dim I As Integer = DGV_Parametry.Rows.Add(P.Grupa, P.Nazwa, Rejestr_Odczytaj(P.Nazwa, False))
            ' A choice-list parameter swaps its text cell for a combo cell that keeps the stored
            ' value selected. For example, "Logowanie Windows" offers "Tak" and "Nie".
            If P.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Lista_Wyboru Then
                Dim Lista As New DataGridViewComboBoxCell
                Lista.Items.AddRange(P.Lista)
                Lista.Value = DGV_Parametry(2, I).Value
                DGV_Parametry(2, I) = Lista
            End If
        Next
    End Sub

    Private Sub DGV_Parametry_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Parametry.CellValueChanged
        ' The name from column 1 is the key. An empty cell (Nothing) is written as "".
        If e.RowIndex >= 0 And e.ColumnIndex = 2 Then Rejestr_Zapisz(DGV_Parametry(1, e.RowIndex).Value, If(DGV_Parametry(2, e.RowIndex).Value, "").ToString, False)
    End Sub

    Private Sub DGV_Parametry_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DGV_Parametry.CurrentCellDirtyStateChanged
        ' A combo choice stays an uncommitted edit until the cell is left. Committing it here
        ' raises CellValueChanged at once, so the choice reaches the registry immediately.
        If TypeOf DGV_Parametry.CurrentCell Is DataGridViewComboBoxCell Then DGV_Parametry.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        ' Hides the panel instead of disposing it, so Form_Pusta can show the same instance again.
        Visible = False
    End Sub

End Class
