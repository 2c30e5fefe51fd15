' Drives a read-only grid: binds its source, a check column for documents (checked by a click), a context menu,
' controls that are enabled only while a row is checked, "Odśwież" and the "Auto szukanie" box.
Public Class JKDGV_Class

    ''' <summary>
    ''' Only Plik_JPK_MAG_Dokumenty gets the check column, so check-dependent features work only
    ''' with that type.
    ''' </summary>
    Public Enum DataSource_Type_Enum
        Plik_JPK_MAG_Dokumenty
        Plik_JPK_MAG_Pozycje
    End Enum

    Public Class JK_Dictionary_DataGridViewRow
        Public Class DataGridViewRow_DataRow_Class
            Public DataGridViewRow As DataGridViewRow
            ''' <summary>
            ''' The value of the row's "GUID" cell, used to find the document through
            ''' Oddaj_Dokument_v01_By_GUID.
            ''' </summary>
            Public Column_Guid_Value As Object
        End Class
    End Class

    ''' <summary>
    ''' The name under which every check lookup finds the unbound check column.
    ''' </summary>
    Const Kolumna_Zaznacz As String = "Zaznacz"

    Dim WithEvents DGV As DataGridView
    Dim WithEvents CheckBox_EditOnGrid As CheckBox
    Dim WithEvents Button_Odswiez As Button
    Dim BS As New BindingSource
    Dim Zrodlo As Object
    ''' <summary>
    ''' Controls that are enabled only while at least one row is checked. The state is recomputed
    ''' after each bind, click and select-all.
    ''' </summary>
    Dim EnabledAfterCheck As New List(Of Control)
    Dim TSMI_Edycja As New ToolStripMenuItem("Edycja na liście")

    Public Sub New(DGV_ As DataGridView, TextBox_Szukaj As TextBox, CheckBox_EditOnGrid_ As CheckBox, Button_Dodaj As Button, Button_Usun As Button, Button_Zapisz As Button,
                   CheckBox_AutoSzukanie As CheckBox, Button_Odswiez_ As Button, Czy_Autosize As Boolean, Label_Ilosc As Label, Tabela As Object, Zapytanie As Object,
                   Kolumny_Ukryte As Object, Kolumny_Edycja As Object, DataSource_Type As DataSource_Type_Enum, Form_Edycji As Object, Menu_Dodatkowe As Object,
                   Filtr As Object, Sortowanie As Object, Czy_Grupowanie As Boolean, Kolumna_Start As Integer, Tag As Object, Zrodlo_ As Object)

        DGV = DGV_
        CheckBox_EditOnGrid = CheckBox_EditOnGrid_
        Button_Odswiez = Button_Odswiez_

        ' Rows tall enough for their text: Mono draws none in a lower row.
        DGV.RowTemplate.Height = Math.Max(DGV.RowTemplate.Height, DGV.Font.Height + 6)

        ' A missing value reads as "", which is not "0", so auto search starts checked until "0"
        ' is stored.
        CheckBox_AutoSzukanie.Checked = (Rejestr_Odczytaj("Auto szukanie", False).ToString <> "0")

        ' The column is added before binding, so it stays unbound: its ticks live only in the grid
        ' rows and not in the source.
        If DataSource_Type = DataSource_Type_Enum.Plik_JPK_MAG_Dokumenty Then DGV.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = Kolumna_Zaznacz, .HeaderText = "", .Width = 25})

        DGV.ContextMenuStrip = New ContextMenuStrip
        DGV.ContextMenuStrip.Items.Add("Zaznacz wszystkie", Nothing, Sub() Zaznacz_Wszystkie(True))
        DGV.ContextMenuStrip.Items.Add("Odznacz wszystkie", Nothing, Sub() Zaznacz_Wszystkie(False))
        DGV.ContextMenuStrip.Items.Add(TSMI_Edycja)
        ' Only flips the checkbox. Its CheckedChanged handler is what switches DGV.ReadOnly.
        AddHandler TSMI_Edycja.Click, Sub() CheckBox_EditOnGrid.Checked = Not CheckBox_EditOnGrid.Checked

        Odswiez_DGV(True, Zrodlo_, False)

    End Sub

    Public Sub Odswiez_DGV(Zachowaj_Pozycje As Boolean, Zrodlo_ As Object, Czy_Filtr As Boolean)
        Zrodlo = Zrodlo_
        ' Clearing DataSource first makes the grid drop its old rows before the new source binds.
        ' The rows are recreated, so every check is lost, and Ustaw_EnabledAfterCheck then
        ' disables the dependent controls.
        DGV.DataSource = Nothing
        BS.DataSource = Zrodlo
        DGV.DataSource = BS
        ' Hides the items list, for example Dokument_v01_Class.Pozycje, which has no meaningful
        ' cell text.
        If DGV.Columns.Contains("Pozycje") Then DGV.Columns("Pozycje").Visible = False
        Ustaw_EnabledAfterCheck()
    End Sub

    Public Sub Usun_Filtry_DGV()
        BS.RemoveFilter()
    End Sub

    Public Sub Ukryj_Menu_Tylko_Odczyt_Danych()
        TSMI_Edycja.Visible = False
    End Sub

    Public Sub Dodaj_Control_Do_EnabledAfterCheck(C As Control)
        EnabledAfterCheck.Add(C)
        Ustaw_EnabledAfterCheck()
    End Sub

    ' Checked rows: row index -> the row and its GUID cell.
    Public Function GetChecked_Dictionary() As Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        ' Needs both the check column and a "GUID" column. Ustaw_EnabledAfterCheck tests for the
        ' check column before calling. An unticked cell holds Nothing, which compares as not True.
        Dim Wynik As New Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        For Each R As DataGridViewRow In DGV.Rows
            If R.Cells(Kolumna_Zaznacz).Value = True Then Wynik.Add(R.Index, New JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class With {.DataGridViewRow = R, .Column_Guid_Value = R.Cells("GUID").Value})
        Next
        Return Wynik
    End Function

    Private Sub Zaznacz_Wszystkie(Zaznacz As Boolean)
        ' Without the check column the menu items do nothing.
        If Not DGV.Columns.Contains(Kolumna_Zaznacz) Then Exit Sub
        For Each R As DataGridViewRow In DGV.Rows
            R.Cells(Kolumna_Zaznacz).Value = Zaznacz
        Next
        Ustaw_EnabledAfterCheck()
    End Sub

    Private Sub Ustaw_EnabledAfterCheck()
        Dim Czy_Zaznaczone As Boolean = DGV.Columns.Contains(Kolumna_Zaznacz) AndAlso GetChecked_Dictionary().Count > 0
        For Each C As Control In EnabledAfterCheck
            C.Enabled = Czy_Zaznaczone
        Next
    End Sub

    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        ' Header clicks give index -1 and are ignored, as are clicks on other columns.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse DGV.Columns(e.ColumnIndex).Name <> Kolumna_Zaznacz Then Exit Sub
        ' Toggles by code, so ticking works while the grid is read-only. A never-clicked cell
        ' (Nothing = True gives False) becomes True on the first click.
        DGV(e.ColumnIndex, e.RowIndex).Value = Not (DGV(e.ColumnIndex, e.RowIndex).Value = True)
        Ustaw_EnabledAfterCheck()
    End Sub

    Private Sub CheckBox_EditOnGrid_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_EditOnGrid.CheckedChanged
        DGV.ReadOnly = Not CheckBox_EditOnGrid.Checked
    End Sub

    Private Sub Button_Odswiez_Click(sender As Object, e As EventArgs) Handles Button_Odswiez.Click
        ' Rebinds the same source object kept from the last Odswiez_DGV.
        Odswiez_DGV(True, Zrodlo, False)
    End Sub

End Class
