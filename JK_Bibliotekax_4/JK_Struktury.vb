Imports System.Globalization
Imports System.Xml

Namespace JK_Struktury

    ''' <summary>
    ''' The dictionary is keyed by parameter name. Form_Opcje lists its entries.
    ''' </summary>
    Public Class MyApp_Par_Dodatkowe_Class
        Inherits Dictionary(Of String, Par_Dodatkowy)

        ''' <summary>
        ''' Lista is read only when Typ is Lista_Wyboru, where it fills the combo cell in
        ''' Form_Opcje.
        ''' </summary>
        Public Class Par_Dodatkowy

            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                Lista_Wyboru
            End Enum

            Public Nazwa As String
            Public Grupa As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Lista() As String

        End Class

        ' Registers the parameter; the default goes to the registry only when it holds no value yet.
        Public Sub AddNew(Nazwa As String, Wartosc_Domyslna As String, Grupa As String, Optional Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst, Optional Lista() As String = Nothing)

            ' The indexer replaces an existing entry instead of throwing. This matters because
            ' Ustal_Connection registers the same names on every call.
            Me(Nazwa) = New Par_Dodatkowy With {.Nazwa = Nazwa, .Grupa = Grupa, .Typ = Typ, .Lista = Lista}

            Using Klucz = JK_Rejestry.Rejestr_Klucz(False)
                ' Only a missing value gets the default. A value the user set to "" counts as
                ' present and is kept.
                If Klucz.GetValue(Nazwa) Is Nothing Then Klucz.SetValue(Nazwa, Wartosc_Domyslna)
            End Using

        End Sub

    End Class

    Public Class Plik_JPK_MAG_Class

        ''' <summary>
        ''' Cleared at the start of each load and again on failure, so it never mixes files or holds
        ''' a half-read file.
        ''' </summary>
        Public Dokumenty_v01 As New List(Of Dokument_v01_Class)

        Public Class Dokument_v01_Class

            ''' <summary>
            ''' Each instance gets a new GUID. The grid's "GUID" column carries it back to the
            ''' document, and GUIDs from an earlier load match nothing.
            ''' </summary>
            Public Property GUID As String = System.Guid.NewGuid.ToString
            Public Property Typ_Dokumentu As String
            Public Property NumerPelny As String
            Public Property Podmiot As String
            Public Property DataDokumentu As Date
            Public Property DataOperacji As Date
            Public Property Wartosc As Decimal
            Public Property MagZrodlowy As String
            Public Property MagDocelowy As String
            Public Property DokumentPowiazany As String
            Public Property DokumentPowiazanyData As Date?
            Public Property Pozycje As New List(Of Pozycja_Class)

            Public Class Pozycja_Class
                Public Property KodTowaru As String
                Public Property NazwaTowaru As String
                Public Property Ilosc As Decimal
                Public Property JM As String
                Public Property Cena As Decimal
                Public Property Wartosc As Decimal
            End Class

        End Class

        ' Per type: data operacji, podmiot, magazyn źródłowy, magazyn docelowy, dokument powiązany, jego data and
        ' the item quantity; "" = none, "*" = the file's Magazyn.
        Shared ReadOnly Pola As New Dictionary(Of String, String()) From {
            {"PZ", {"DataOtrzymaniaPZ", "Dostawca", "", "*", "NumerFaPZ", "DataFaPZ", "IloscPrzyjetaPZ"}},
            {"WZ", {"DataWydaniaWZ", "OdbiorcaWZ", "*", "", "NumerFaWZ", "DataFaWZ", "IloscWydanaWZ"}},
            {"RW", {"DataWydaniaRW", "", "SkadRW", "DokadRW", "", "", "IloscWydanaRW"}},
            {"MM", {"DataWydaniaMM", "", "SkadMM", "DokadMM", "", "", "IloscWydanaMM"}}}

        ''' <summary>
        ''' The tns prefix plus its colon, stored for Pole. Wczytaj_JPK_MAG sets it before any Pole
        ''' call.
        ''' </summary>
        Dim tns As String

        ' Returns "OK", or the reason why the file could not be read.
        Public Function Wczytaj_JPK_MAG(Xml As String, Przedrostek_tns As String, Przedrostek_etd As String) As String

            Try
                Dokumenty_v01.Clear()

                Dim Dokument_Xml As New XmlDocument
                Dokument_Xml.LoadXml(Xml)

                ' GetElementsByTagName matches the qualified name as written in the file, so the
                ' prefix must match the file. For example, "tns" and PZ give "tns:PZWartosc".
                tns = If(Przedrostek_tns = "", "", Przedrostek_tns & ":")
                Dim etd As String = If(Przedrostek_etd = "", "", Przedrostek_etd & ":")

                ' Wartosc reads the first matching element anywhere in the file.
                If Wartosc(Dokument_Xml, tns & "KodFormularza") <> "JPK_MAG" Then Return "Plik nie jest plikiem JPK_MAG (brak " & tns & "KodFormularza = JPK_MAG)."

                Form_Status_Dodaj_Opis("Firma: " & Wartosc(Dokument_Xml, etd & "PelnaNazwa") & " NIP: " & Wartosc(Dokument_Xml, etd & "NIP"), False, "", False, False)

                ' Used where Pola holds "*": the target warehouse for PZ and the source warehouse
                ' for WZ.
                Dim Magazyn As String = Wartosc(Dokument_Xml, tns & "Magazyn")

                For Each Typ As String In Pola.Keys

                    Dim P() As String = Pola(Typ)

                    ' Each header element becomes one document. For RW the empty Pola entries give
                    ' "" for Podmiot and the linked document. A missing or non yyyy-MM-dd date in
                    ' Data throws and ends the whole load with its message. Only the linked
                    ' document's date may be absent.
                    For Each E As XmlElement In Dokument_Xml.GetElementsByTagName(tns & Typ & "Wartosc")
                        Dokumenty_v01.Add(New Dokument_v01_Class With {.Typ_Dokumentu = Typ, .NumerPelny = Pole(E, "Numer" & Typ),
                            .DataDokumentu = Data(Pole(E, "Data" & Typ)), .Wartosc = Liczba(Pole(E, "Wartosc" & Typ)), .DataOperacji = Data(Pole(E, P(0))),
                            .Podmiot = Pole(E, P(1)), .MagZrodlowy = If(P(2) = "*", Magazyn, Pole(E, P(2))), .MagDocelowy = If(P(3) = "*", Magazyn, Pole(E, P(3))),
                            .DokumentPowiazany = Pole(E, P(4)), .DokumentPowiazanyData = If(Pole(E, P(5)) = "", CType(Nothing, Date?), Data(Pole(E, P(5))))})
                    Next

                    ' Rows attach to the first header with the same type and the number from
                    ' "Numer2"+Typ. A row whose number matches no header is dropped.
                    For Each E As XmlElement In Dokument_Xml.GetElementsByTagName(tns & Typ & "Wiersz")
                        Dim Numer As String = Pole(E, "Numer2" & Typ)
                        Dim Dokument = Dokumenty_v01.Find(Function(D) D.Typ_Dokumentu = Typ And D.NumerPelny = Numer)
                        If Dokument IsNot Nothing Then
                            Dokument.Pozycje.Add(New Dokument_v01_Class.Pozycja_Class With {.KodTowaru = Pole(E, "KodTowaru" & Typ), .NazwaTowaru = Pole(E, "NazwaTowaru" & Typ),
                                .Ilosc = Liczba(Pole(E, P(6))), .JM = Pole(E, "JednostkaMiary" & Typ), .Cena = Liczba(Pole(E, "CenaJedn" & Typ)), .Wartosc = Liczba(Pole(E, "WartoscPozycji" & Typ))})
                        End If
                    Next

                Next

                Form_Status_Dodaj_Opis("Wczytano dokumentów: " & Dokumenty_v01.Count, False, "", False, False)

                Return "OK"

            Catch ex As Exception
                ' Failure leaves an empty list and returns the exception text instead of "OK".
                Dokumenty_v01.Clear()
                Return ex.Message
            End Try

        End Function

        Private Function Wartosc(Dokument_Xml As XmlDocument, Nazwa As String) As String
            Dim L As XmlNodeList = Dokument_Xml.GetElementsByTagName(Nazwa)
            ' Returns "" when the element is absent. Otherwise it returns the first match,
            ' trimmed.
            Return If(L.Count = 0, "", L(0).InnerText.Trim)
        End Function

        Private Function Pole(E As XmlElement, Nazwa As String) As String
            ' The indexer looks only at E's direct child elements. An empty name, from the ""
            ' entries in Pola, gives "" at once.
            If Nazwa = "" OrElse E(tns & Nazwa) Is Nothing Then Return ""
            Return E(tns & Nazwa).InnerText.Trim
        End Function

        Private Function Liczba(Tekst As String) As Decimal
            ' Uses the invariant culture, so "1234.56" parses with a dot. An empty string is 0,
            ' and any other unparsable text throws.
            Return If(Tekst = "", 0D, Decimal.Parse(Tekst, CultureInfo.InvariantCulture))
        End Function

        Private Function Data(Tekst As String) As Date
            Return Date.ParseExact(Tekst, "yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

        ' The items of the document with this GUID; Nothing gives the items of all documents.
        Public Function Pozycje_v01(GUID As Object) As List(Of Dokument_v01_Class.Pozycja_Class)
            ' Nothing returns a new list of all items flattened. An unknown GUID returns Nothing,
            ' which differs from an empty list.
            If GUID Is Nothing Then Return Dokumenty_v01.SelectMany(Function(D) D.Pozycje).ToList
            Dim Dokument As Dokument_v01_Class = Oddaj_Dokument_v01_By_GUID(GUID)
            Return If(Dokument Is Nothing, Nothing, Dokument.Pozycje)
        End Function

        Public Function Oddaj_Dokument_v01_By_GUID(GUID As Object) As Dokument_v01_Class
            ' Compares through ToString, so a grid cell value of type Object can be passed.
            ' Nothing must be handled before this call, as Pozycje_v01 does.
            Return Dokumenty_v01.Find(Function(D) D.GUID = GUID.ToString)
        End Function

    End Class

End Namespace
