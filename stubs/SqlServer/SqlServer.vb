' Stand-in for Microsoft SQL Server (TDS in front of SQLite) for running and testing the program on machines without SQL Server.
Public Module SqlServer
    Dim Folder As String
    Dim U As Encoding = Encoding.Unicode

    ' SqlServer.exe [port] [folder]: a file <folder>/<database>.db per database, attached also as CDN
    Public Sub Main(Args As String())
        Folder = Path.GetFullPath(If(Args.Length > 1, Args(1), "."))
        Dim L As New TcpListener(IPAddress.Loopback, If(Args.Length > 0, CInt(Args(0)), 1433))
        L.Start()
        Do
            Call New Threading.Thread(AddressOf Obsluz) With {.IsBackground = True}.Start(L.AcceptTcpClient())
        Loop
    End Sub

    Sub Obsluz(Klient As Object)
        Dim S As Stream = Klient.GetStream(), Db As SqliteConnection = Nothing, Typ As Integer, M As Byte()
        Try
            Do
                M = Czytaj(S, Typ)
                If M Is Nothing Then Exit Do
                Wyslij(S, Odpowiedz(M, Typ, Db))
            Loop
        Catch
        Finally
            Klient.Close()
            If Db IsNot Nothing Then Db.Close()
        End Try
    End Sub

    Function Odpowiedz(M As Byte(), Typ As Integer, ByRef Db As SqliteConnection) As Byte()
        Dim O As New MemoryStream, W As New BinaryWriter(O)
        Try
            Select Case Typ
                Case &H12 ' PRELOGIN: version, encryption not supported
                    W.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 255, 14, 0, 0, 0, 0, 0, 2})
                Case &H10 ' LOGIN7: database name at offsets 68/70
                    ' User name and password are never read, so every login succeeds here, whereas
                    ' SQL Server checks them.
                    Dim Baza = U.GetString(M, BitConverter.ToUInt16(M, 68), 2 * BitConverter.ToUInt16(M, 70))
                    Dim Plik = Path.Combine(Folder, If(Baza = "", "master", Baza) & ".db")
                    ' SQLite creates a missing file when it opens one, so a login to a database
                    ' that does not exist succeeds here and creates the database, where SQL Server
                    ' refuses the login.
                    Db = New SqliteConnection("Data Source=" & Plik)
                    Db.Open()
                    Dim C As New SqliteCommand("ATTACH @F AS CDN", Db)
                    C.Parameters.AddWithValue("@F", Plik)
                    C.ExecuteNonQuery()
                    ' ENVCHANGE collation, LOGINACK TDS 7.4, DONE
                    W.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0, &HAD, 10, 0, 1, &H74, 0, 0, 4, 0, 14, 0, 0, 0})
                    Done(W, 0, 0, 0)
                Case 1 ' SQL batch
                    Dim P = BitConverter.ToInt32(M, 0)
                    ' The batch runs as SQLite SQL without translation, so T-SQL that SQLite does
                    ' not accept fails here although SQL Server would run it.
                    Wykonaj(New SqliteCommand(U.GetString(M, P, M.Length - P), Db), W)
                Case 3 ' RPC sp_executesql
                    Wykonaj(Rpc(M, New SqliteCommand("", Db)), W)
                Case Else
                    Throw New Exception("TDS message type " & Typ & " is not supported")
            End Select
        Catch E As Exception ' ERROR token, DONE with the error bit
            O.SetLength(0)
            Dim T = U.GetBytes(E.Message.Replace("SQLite error" & vbCrLf, ""))
            W.Write(CByte(&HAA))
            W.Write(CShort(T.Length + 14))
            ' Every error is sent as number 50000, state 1, severity 16, whereas SQL Server sends
            ' the number and severity of the actual error.
            W.Write(50000)
            W.Write(New Byte() {1, 16})
            W.Write(CShort(T.Length / 2))
            W.Write(T)
            W.Write(CShort(0))
            W.Write(0)
            Done(W, 2, 0, 0)
        End Try
        Return O.ToArray()
    End Function

    ' Text, declarations, then the parameters: nvarchar (also max) and int
    Function Rpc(M As Byte(), C As SqliteCommand) As SqliteCommand
        Dim P = BitConverter.ToInt32(M, 0), I = 0, N As Integer
        If BitConverter.ToInt32(M, P) <> &HAFFFF Then Throw New Exception("Only sp_executesql is supported")
        P += 6
        While P < M.Length
            Dim Nazwa = U.GetString(M, P + 1, 2 * M(P)), V As Object = DBNull.Value
            P += 2 * M(P) + 2
            If M(P) = &HE7 Then
                N = BitConverter.ToUInt16(M, P + 1)
                P += 8
                If N < &HFFFF Then
                    N = BitConverter.ToUInt16(M, P)
                    P += 2
                    If N < &HFFFF Then V = U.GetString(M, P, N) : P += N
                ElseIf BitConverter.ToInt64(M, P) = -1 Then
                    P += 8
                Else
                    Dim B As New MemoryStream
                    P += 8
                    Do
                        N = BitConverter.ToInt32(M, P)
                        B.Write(M, P + 4, N)
                        P += 4 + N
                    Loop Until N = 0
                    V = U.GetString(B.ToArray())
                End If
            ElseIf M(P) = &H26 Then
                N = M(P + 2)
                P += 3
                If N > 0 Then V = If(N = 8, BitConverter.ToInt64(M, P), If(N = 4, BitConverter.ToInt32(M, P), If(N = 2, BitConverter.ToInt16(M, P), M(P))))
                P += N
            Else
                Throw New Exception("Parameter type " & M(P) & " is not supported")
            End If
            If I = 0 Then C.CommandText = V Else If I > 1 Then C.Parameters.AddWithValue(Nazwa, V)
            I += 1
        End While
        Return C
    End Function

    ' All rows first, then each column: int or bigint when all its values are integers, else nvarchar
    Sub Wykonaj(C As SqliteCommand, W As BinaryWriter)
        Using R = C.ExecuteReader()
            Dim N = R.FieldCount, Wiersze As New List(Of Object()), Typy(N - 1) As Byte
            While R.Read()
                Dim V(N - 1) As Object
                R.GetValues(V)
                Wiersze.Add(V)
            End While
            If N = 0 Then
                Done(W, If(R.RecordsAffected < 0, 0, &H10), 0, R.RecordsAffected)
                Return
            End If
            W.Write(CByte(&H81))
            W.Write(CShort(N))
            For I = 0 To N - 1
                Dim J = I, Vs = Wiersze.Select(Function(X) X(J)).Where(Function(X) X IsNot DBNull.Value)
                If Vs.Any() AndAlso Vs.All(Function(X) Type.GetTypeCode(X.GetType()) >= TypeCode.SByte AndAlso Type.GetTypeCode(X.GetType()) <= TypeCode.Int64) Then
                    Typy(I) = If(Vs.All(Function(X) CLng(X) >= Integer.MinValue AndAlso CLng(X) <= Integer.MaxValue), 4, 8)
                End If
                W.Write(0)
                W.Write(CShort(1))
                W.Write(If(Typy(I) = 0, New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}, New Byte() {&H26, Typy(I)}))
                W.Write(CByte(R.GetName(I).Length))
                W.Write(U.GetBytes(R.GetName(I)))
            Next
            For Each V In Wiersze
                W.Write(CByte(&HD1))
                For I = 0 To N - 1
                    If V(I) Is DBNull.Value AndAlso Typy(I) = 0 Then
                        W.Write(&HFFFFUS)
                    ElseIf V(I) Is DBNull.Value Then
                        W.Write(CByte(0))
                    ElseIf Typy(I) = 0 Then
                        ' Non-integer values such as SQLite reals reach the client as nvarchar
                        ' text, unlike SQL Server, which returns a column in its declared type.
                        Dim T = U.GetBytes(Convert.ToString(V(I), Globalization.CultureInfo.InvariantCulture))
                        W.Write(CUShort(T.Length))
                        W.Write(T)
                    ElseIf Typy(I) = 4 Then
                        W.Write(CByte(4))
                        W.Write(CInt(V(I)))
                    Else
                        W.Write(CByte(8))
                        W.Write(CLng(V(I)))
                    End If
                Next
            Next
            Done(W, &H10, &HC1, Wiersze.Count)
        End Using
    End Sub

    Sub Done(W As BinaryWriter, Status As Short, Polecenie As Short, Ile As Long)
        W.Write(CByte(&HFD))
        W.Write(Status)
        W.Write(Polecenie)
        W.Write(Ile)
    End Sub

    ' A message: packets up to the end-of-message bit
    Function Czytaj(S As Stream, ByRef Typ As Integer) As Byte()
        Dim M As New MemoryStream, R As New BinaryReader(S), H As Byte(), D As Byte()
        Do
            H = R.ReadBytes(8)
            If H.Length < 8 Then Return Nothing
            Typ = H(0)
            D = R.ReadBytes(H(2) * 256 + H(3) - 8)
            If D.Length < H(2) * 256 + H(3) - 8 Then Return Nothing
            M.Write(D, 0, D.Length)
        Loop Until (H(1) And 1) = 1
        Return M.ToArray()
    End Function

    ' Reply packets (type 4) of at most 4096 bytes, sent in one write
    Sub Wyslij(S As Stream, D As Byte())
        Dim O As New MemoryStream, P = 0, N As Integer
        Do
            N = Math.Min(4088, D.Length - P)
            O.Write(New Byte() {4, If(P + N = D.Length, 1, 0), (N + 8) >> 8, (N + 8) And 255, 0, 0, 1, 0}, 0, 8)
            O.Write(D, P, N)
            P += N
        Loop While P < D.Length
        S.Write(O.ToArray(), 0, O.Length)
    End Sub
End Module
