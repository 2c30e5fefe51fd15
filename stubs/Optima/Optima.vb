' Stand-in for Optima's COM API (CDNBase, CDNRVAT, CDNHeal), with only what the program calls: Optima is the
' host program and is not on these machines. A company is the DataSet XML file "<company>.xml" in the current
' folder (contractors, categories, additional records and their additional amounts); Save() appends the
' session's new additional records (EDK) to it.
Imports System.IO

Namespace CDNBase

    Public Class Application

        ''' <summary>
        ''' Operator_, Haslo and Moduly are ignored in this stub, and any company with a data file
        ''' logs in. Optima's Login checks the operator and password.
        ''' </summary>
        Public Function Login(Operator_ As String, Haslo As String, Firma As String, Moduly As String) As ILogin
            Dim Plik As String = Path.Combine(Directory.GetCurrentDirectory, Firma & ".xml")
            If Not File.Exists(Plik) Then Throw New FileNotFoundException("Brak pliku danych firmy " & Firma, Plik)
            Return New Login_Firmy(Plik)
        End Function

    End Class

    Public Interface ILogin
        Function CreateSession() As AdoSession
    End Interface

    Friend Class Login_Firmy
        Implements ILogin

        Dim Plik As String

        Sub New(Plik_ As String)
            Plik = Plik_
        End Sub

        Public Function CreateSession() As AdoSession Implements ILogin.CreateSession
            Return New AdoSession(Plik)
        End Function

    End Class

    Public Class AdoSession

        Dim Plik As String
        Friend Dane As New DataSet
        Dim Ewidencje As ClientCollectionClass

        Friend Sub New(Plik_ As String)
            Plik = Plik_
            Dane.ReadXml(Plik)
            Ewidencje = New ClientCollectionClass(Function() New CDNRVAT.EwidencjaDodatkowa With {.Sesja = Me})
        End Sub

        Public Function CreateObject(Nazwa As String) As Object
            Select Case Nazwa
                Case "CDN.EwidencjeDodatkowe"
                    Return Ewidencje
                Case "CDN.Kontrahenci"
                    Return New ClientCollectionClass(Nothing, Dane.Tables("Kontrahenci"), Function(R) New CDNHeal.Kontrahent With {.ID = R("Knt_KntID"), .NipE = R("Knt_NipE").ToString})
                Case "CDN.Kategorie"
                    Return New ClientCollectionClass(Nothing, Dane.Tables("Kategorie"), Function(R) New CDNHeal.Kategoria With {.ID = R("Kat_KatID"), .KodSzczegol = R("Kat_KodSzczegol")})
            End Select
            Throw New ArgumentException("Nieznany obiekt " & Nazwa)
        End Function

        Public Sub Save()
            Dim T As DataTable = Dane.Tables("EwidencjeDodatkowe")
            For Each E As CDNRVAT.EwidencjaDodatkowa In Ewidencje.Lista
                Dim R As DataRow = T.NewRow
                R("EDK_ID") = T.Rows.Count + 1
                For Each C As DataColumn In T.Columns
                    If C.Ordinal = 0 Then Continue For
                    Dim V As Object = CallByName(E, C.ColumnName, CallType.Get)
                    R(C) = If(V Is Nothing, DBNull.Value, If(TypeOf V Is CDNHeal.Kategoria, V.ToString, V))
                Next
                T.Rows.Add(R)
                For Each K As CDNRVAT.KwotaDodatkowaClass In E.KwotyDodatkowe.Lista
                    Dane.Tables("KwotyDodatkowe").Rows.Add(R("EDK_ID"), K.KwotaWal, K.Opis, K.Opis2)
                Next
            Next
            Ewidencje.Lista.Clear()
            Dane.WriteXml(Plik, XmlWriteMode.WriteSchema)
        End Sub

    End Class

    Public Class ClientCollectionClass

        Friend Lista As New List(Of Object)
        Dim Tworz As Func(Of Object)
        Dim Tabela As DataTable
        Dim Obiekt As Func(Of DataRow, Object)

        Public Sub New(Optional Tworz_ As Func(Of Object) = Nothing, Optional Tabela_ As DataTable = Nothing, Optional Obiekt_ As Func(Of DataRow, Object) = Nothing)
            Tworz = Tworz_
            Tabela = Tabela_
            Obiekt = Obiekt_
        End Sub

        Public Function AddNew() As Object
            Lista.Add(Tworz())
            Return Lista(Lista.Count - 1)
        End Function

        Public Function Item(Filtr As String) As Object
            Dim W() As DataRow = Tabela.Select(Filtr)
            If W.Length = 0 Then Throw New ArgumentException("Nie znaleziono obiektu: " & Filtr)
            Return Obiekt(W(0))
        End Function

    End Class

End Namespace

Namespace CDNRVAT

    Public Class EwidencjaDodatkowa
        Friend Sesja As CDNBase.AdoSession
        Public Podmiot, Kategoria As Object
        Public PodmiotTyp, PodmiotID, Typ, Platnosci As Integer
        Public NipE, Nazwa1, Nazwa2, Nazwa3, NumerObcy, MagazynZrodlowy, MagazynDocelowy, Rejestr, DodatkowyOpis As String
        Public DataDok, DataOpe As Date
        Public KwotaRazem As Decimal
        Public ReadOnly KwotyDodatkowe As New CDNBase.ClientCollectionClass(Function() New KwotaDodatkowaClass)

        ' Lists the IDs of the saved records with the same foreign number.
        Public Function SprawdzDuplikatEwidencji(Tryb As Integer) As String
            Return String.Join(",", Sesja.Dane.Tables("EwidencjeDodatkowe").Select("NumerObcy = '" & NumerObcy.Replace("'", "''") & "'").Select(Function(R) R("EDK_ID").ToString))
        End Function
    End Class

    Public Class KwotaDodatkowaClass
        Public KwotaWal As Decimal
        Public Opis, Opis2 As String
    End Class

End Namespace

Namespace CDNHeal

    Public Class Kontrahent
        Public ID As Integer
        Public PodmiotTyp As Integer = 1
        Public NipE As String
    End Class

    Public Class Kategoria
        Public ID As Integer
        Public KodSzczegol As String

        Public Overrides Function ToString() As String
            Return KodSzczegol
        End Function
    End Class

End Namespace
