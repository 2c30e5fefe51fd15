Imports System.Data.SqlClient
Imports JK_Import_JPK_MAG

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The SQL Server stand-in on a port of its own, five companies (FIRMA_1..5, each with the example Optima data file)
' and a timer that closes every modal dialog (counting them) and answers the file dialog with Plik.
Module Srodowisko

    Public Const Port As Integer = 14339
    Public Folder As String
    Public Dialogi As Integer
    Public Plik As String
    Public Form As Form1
    Dim Zegar As Timer

    Sub Przygotuj()
        If Folder IsNot Nothing Then Exit Sub
        Folder = Path.Combine(Path.GetTempPath, "JK_testy_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Call New Threading.Thread(Sub() SqlServer.Main({Port.ToString, Folder})) With {.IsBackground = True}.Start()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK_Bibliotekax_4\" & _Nazwa_Programu, False)
        Rejestr_Zapisz("Serwer SQL", "127.0.0.1," & Port, False)
        Rejestr_Zapisz("Timeout SQL", "3", False)
        Using C As New SqlConnection("Data Source=127.0.0.1," & Port & ";Initial Catalog=CDN_KNF_Konfiguracja;user id=sa;password=")
            C.Open()
            Call New SqlCommand("CREATE TABLE Bazy (Baz_Nazwa NVARCHAR(50), Baz_NazwaBazy NVARCHAR(50))", C).ExecuteNonQuery()
            For I As Integer = 1 To 5
                Call New SqlCommand("INSERT INTO Bazy VALUES ('FIRMA_" & I & "', 'CDN_FIRMA_" & I & "')", C).ExecuteNonQuery()
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DEMO.xml"), Path.Combine(Folder, "FIRMA_" & I & ".xml"))
            Next
        End Using
        Environment.CurrentDirectory = Folder
        Zegar = New Timer With {.Interval = 200, .Enabled = True}
        AddHandler Zegar.Tick, Sub()
                                   For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                       If Not F.Modal Then Continue For
                                       If Plik IsNot Nothing Then Form.OpenFileDialog1.FileName = Plik
                                       F.Close()
                                       Dialogi += 1
                                   Next
                               End Sub
    End Sub

    ' Form1 as the program starts it, switched to company Firma (1..5).
    Function Nowy_Form1(Firma As Integer) As Form1
        Przygotuj()
        Form = New Form1
        Form.Show()
        Application.DoEvents()
        Form.TSCB_Wielofirmowosc.SelectedIndex = Firma - 1
        Return Form
    End Function

    ' "Otwórz plik JPK_MAG" with this XML picked in the file dialog.
    Sub Wczytaj(Xml As String)
        Plik = Path.Combine(Folder, Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(Plik, Xml)
        Form.Button_Wczytaj.PerformClick()
        Plik = Nothing
    End Sub

    ' A click on the check cell of each row.
    Sub Zaznacz(ParamArray Wiersze() As Integer)
        For Each W As Integer In Wiersze
            GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form.DGV_Dokumenty, {New DataGridViewCellEventArgs(0, W)})
        Next
    End Sub

    ' The additional records in company Firma's Optima data file, with their additional amounts.
    Function Zapisy(Firma As Integer) As DataSet
        Dim D As New DataSet
        D.ReadXml(Path.Combine(Folder, "FIRMA_" & Firma & ".xml"))
        Return D
    End Function

    Function Przyklad() As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JPK_MAG_przyklad.xml"))
    End Function

End Module
