''' <summary>
''' SqlServerStandIn.exe: the stand-in for Microsoft SQL Server that CometEMailClient talks to on this
''' machine. A small TDS 7.4 server on 127.0.0.1 that keeps its tables in a SQLite file and answers what
''' Mono's System.Data.SqlClient sends: PRELOGIN (no encryption), LOGIN7 with the one SQL login it was
''' started with or with an SSPI token (the Windows sign-in: an NTLM NEGOTIATE gets a CHALLENGE and the
''' AUTHENTICATE is accepted unchecked), SQL batches and RPC sp_executesql. Statements run on SQLite;
''' CONVERT(DATETIME, 'text', 102) becomes datetime('text') first. One thread per connection.
''' Usage: SqlServerStandIn.exe sqlite-file login password [port]   (port 1433 by default)
''' A new sqlite-file gets the tables of CometEMail.sql (CometEMailClient, copied beside this exe).
''' </summary>
Public Module modSqlServerStandIn

    Public msDatabaseFile As String
    Public msLogin As String
    Public msPassword As String

    Public Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage: SqlServerStandIn.exe sqlite-file login password [port]")
            Return 1
        End If
        msDatabaseFile = Path.GetFullPath(args(0))
        msLogin = args(1)
        msPassword = args(2)
        Dim iPort As Integer = If(args.Length > 3, CInt(args(3)), 1433)

        If Not File.Exists(msDatabaseFile) Then
            Using cn As SqliteConnection = OpenDatabase(), cmd As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CometEMail.sql")), cn)
                cmd.ExecuteNonQuery()
            End Using
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, iPort)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & iPort & ", database " & msDatabaseFile)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim t As New Thread(AddressOf session.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Public Function OpenDatabase() As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & msDatabaseFile & ";Default Timeout=30")
        cn.Open()
        Return cn
    End Function

End Module

''' <summary>One client connection: reads its TDS messages and answers each.</summary>
Public Class TdsSession

    Private Const PacketSize As Integer = 4096
    ' Latin1_General_CI_AS, sent in the login reply and in every nvarchar column.
    Private Shared ReadOnly mCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly mClient As TcpClient
    Private ReadOnly mStream As NetworkStream
    Private mDb As SqliteConnection
    Private mLoginUser As String = ""
    Private mDatabaseName As String = ""
    Private ReadOnly mOut As New MemoryStream
    Private ReadOnly mW As BinaryWriter

    Public Sub New(client As TcpClient)
        mClient = client
        mStream = client.GetStream()
        mW = New BinaryWriter(mOut, Encoding.Unicode)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim iType As Integer
                Dim data As Byte() = ReadMessage(iType)
                If data Is Nothing Then Exit Do
                Select Case iType
                    Case &H12 : Prelogin()
                    Case &H10 : Login7(data)
                    Case &H11 : LoggedIn()
                    Case &H1 : Execute(Encoding.Unicode.GetString(data, SkipAllHeaders(data), data.Length - SkipAllHeaders(data)), New List(Of SqliteParameter), False)
                    Case &H3 : Rpc(data)
                    Case &H6 : Done(&HFD, &H20, 0, 0) : Send()
                End Select
            Loop
        Catch ex As Exception
            ' A lost client or a message this stand-in can't read ends only this connection.
            Console.Error.WriteLine("Connection closed: " & ex.Message)
        Finally
            If mDb IsNot Nothing Then mDb.Close()
            mClient.Close()
        End Try
    End Sub

    ''' <summary>One whole message (its packets joined), or Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef piType As Integer) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            piType = header(0)
            Dim payload((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(payload) Then Return Nothing
            message.Write(payload, 0, payload.Length)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(buffer As Byte()) As Boolean
        Dim iRead As Integer = 0
        While iRead < buffer.Length
            Dim n As Integer = mStream.Read(buffer, iRead, buffer.Length - iRead)
            If n = 0 Then Return False
            iRead += n
        End While
        Return True
    End Function

    ''' <summary>Sends the tokens written so far as one reply (type 4), in packets of PacketSize.</summary>
    Private Sub Send()
        Dim data As Byte() = mOut.ToArray()
        mOut.SetLength(0)
        Dim iPos As Integer = 0
        Dim iPacket As Integer = 1
        Do
            Dim n As Integer = Math.Min(PacketSize - 8, data.Length - iPos)
            Dim fLast As Boolean = iPos + n >= data.Length
            Dim header As Byte() = {4, CByte(If(fLast, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(iPacket And 255), 0}
            mStream.Write(header, 0, 8)
            mStream.Write(data, iPos, n)
            iPos += n
            iPacket += 1
            If fLast Then Exit Do
        Loop
    End Sub

    Private Sub Prelogin()
        ' Options VERSION, ENCRYPTION (2 = not supported), INSTOPT and MARS, then their data.
        Dim reply As Byte() = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                               15, 0, 0, 0, 0, 0, 2, 0, 0}
        mW.Write(reply)
        Send()
    End Sub

    Private Function LoginText(data As Byte(), piOffset As Integer) As String
        Return Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, piOffset), BitConverter.ToUInt16(data, piOffset + 2) * 2)
    End Function

    Private Sub Login7(data As Byte())
        mLoginUser = LoginText(data, 40)
        mDatabaseName = LoginText(data, 68)
        If (data(25) And &H80) <> 0 Then
            ' Integrated Security: answer the NTLM NEGOTIATE with a CHALLENGE; the AUTHENTICATE
            ' that follows (message type 0x11) ends the login.
            Dim iLength As Integer = BitConverter.ToUInt16(data, 80)
            If iLength = &HFFFF Then iLength = BitConverter.ToInt32(data, 90)
            Dim token(iLength - 1) As Byte
            Array.Copy(data, BitConverter.ToUInt16(data, 78), token, 0, iLength)
            ' The NEGOTIATE comes inside a SPNEGO NegTokenInit; the CHALLENGE goes back inside a
            ' NegTokenResp (accept-incomplete, mechanism NTLMSSP).
            Dim challenge As Byte() = NtlmChallenge(token, IndexOfNtlmMessage(token))
            If token(0) = &H60 Then
                Dim ntlmOid As Byte() = {6, 10, &H2B, 6, 1, 4, 1, &H82, &H37, 2, 2, 10}
                challenge = Der(&HA1, Der(&H30, New Byte() {&HA0, 3, 10, 1, 1}.Concat(Der(&HA1, ntlmOid)).Concat(Der(&HA2, Der(4, challenge))).ToArray()))
            End If
            mW.Write(CByte(&HED))
            mW.Write(CUShort(challenge.Length))
            mW.Write(challenge)
            Send()
            Return
        End If

        ' The password is sent with each byte's halves swapped and XORed with A5.
        Dim iStart As Integer = BitConverter.ToUInt16(data, 44)
        Dim password(BitConverter.ToUInt16(data, 46) * 2 - 1) As Byte
        For i As Integer = 0 To password.Length - 1
            Dim b As Integer = data(iStart + i) Xor &HA5
            password(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        If mLoginUser <> msLogin OrElse Encoding.Unicode.GetString(password) <> msPassword Then
            ErrorToken(18456, 14, "Login failed for user '" & mLoginUser & "'.")
            Done(&HFD, 2, 0, 0)
            Send()
            Return
        End If
        LoggedIn()
    End Sub

    Private Function IndexOfNtlmMessage(token As Byte()) As Integer
        Dim signature As Byte() = Encoding.ASCII.GetBytes("NTLMSSP" & vbNullChar)
        For i As Integer = 0 To token.Length - 12
            If token.Skip(i).Take(8).SequenceEqual(signature) Then Return i
        Next
        Throw New InvalidDataException("no NTLM message in the SSPI token")
    End Function

    ''' <summary>A DER element: tag, length, content.</summary>
    Private Function Der(iTag As Integer, content As Byte()) As Byte()
        Dim n As Integer = content.Length
        Dim length As Byte() = If(n < 128, {CByte(n)}, If(n < 256, New Byte() {&H81, CByte(n)}, New Byte() {&H82, CByte(n >> 8), CByte(n And 255)}))
        Return {CByte(iTag)}.Concat(length).Concat(content).ToArray()
    End Function

    ''' <summary>An NTLM CHALLENGE message for the client's NEGOTIATE (MS-NLMP 2.2.1.2).</summary>
    Private Function NtlmChallenge(token As Byte(), iNegotiate As Integer) As Byte()
        Dim flags As UInteger = (BitConverter.ToUInt32(token, iNegotiate + 12) And &HE2088235UI) Or &H810000UI
        Dim target As Byte() = Encoding.Unicode.GetBytes("COMET")
        Dim info As New MemoryStream
        Dim wi As New BinaryWriter(info)
        wi.Write(CUShort(2)) : wi.Write(CUShort(target.Length)) : wi.Write(target)
        wi.Write(CUShort(1)) : wi.Write(CUShort(target.Length)) : wi.Write(target)
        wi.Write(CUShort(7)) : wi.Write(CUShort(8)) : wi.Write(DateTime.UtcNow.ToFileTimeUtc())
        wi.Write(CUShort(0)) : wi.Write(CUShort(0))
        Dim challenge(7) As Byte
        Call New Random().NextBytes(challenge)

        Dim result As New MemoryStream
        Dim w As New BinaryWriter(result)
        w.Write(Encoding.ASCII.GetBytes("NTLMSSP" & vbNullChar))
        w.Write(2)
        w.Write(CUShort(target.Length)) : w.Write(CUShort(target.Length)) : w.Write(56)
        w.Write(flags)
        w.Write(challenge)
        w.Write(0L)
        w.Write(CUShort(info.Length)) : w.Write(CUShort(info.Length)) : w.Write(56 + target.Length)
        w.Write(New Byte() {6, 1, &HB1, &H1D, 0, 0, 0, 15})
        w.Write(target)
        w.Write(info.ToArray())
        Return result.ToArray()
    End Function

    Private Sub LoggedIn()
        ' Every login opens the one SQLite file whatever database the client named, and the
        ' ENVCHANGE then reports that name as current; SQL Server would switch to that database or
        ' refuse the login.
        mDb = OpenDatabase()
        EnvChange(1, mDatabaseName, "master")
        mW.Write(CByte(&HE3)) : mW.Write(CUShort(8)) : mW.Write(CByte(7)) : mW.Write(CByte(5)) : mW.Write(mCollation) : mW.Write(CByte(0))
        EnvChange(2, "us_english", "")
        ' The packet size is always reported as 4096, whatever size the client asked for in
        ' LOGIN7; SQL Server confirms the requested size within its limits.
        EnvChange(4, PacketSize.ToString(), "4096")
        Dim sProgram As String = "SQL Server stand-in"
        mW.Write(CByte(&HAD))
        mW.Write(CUShort(1 + 4 + 1 + sProgram.Length * 2 + 4))
        mW.Write(CByte(1))
        mW.Write(New Byte() {&H74, 0, 0, 4})
        BVarChar(sProgram)
        mW.Write(New Byte() {15, 0, 0, 0})
        Done(&HFD, 0, 0, 0)
        Send()
    End Sub

    Private Sub BVarChar(s As String)
        mW.Write(CByte(s.Length))
        mW.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(iType As Integer, sNew As String, sOld As String)
        mW.Write(CByte(&HE3))
        mW.Write(CUShort(3 + (sNew.Length + sOld.Length) * 2))
        mW.Write(CByte(iType))
        BVarChar(sNew)
        BVarChar(sOld)
    End Sub

    Private Sub Done(iToken As Integer, iStatus As Integer, iCommand As Integer, lCount As Long)
        mW.Write(CByte(iToken))
        mW.Write(CUShort(iStatus))
        mW.Write(CUShort(iCommand))
        mW.Write(lCount)
    End Sub

    Private Sub ErrorToken(iNumber As Integer, iClass As Integer, sMessage As String)
        Dim sServer As String = "SqlServerStandIn"
        mW.Write(CByte(&HAA))
        mW.Write(CUShort(4 + 1 + 1 + 2 + sMessage.Length * 2 + 1 + sServer.Length * 2 + 1 + 4))
        mW.Write(iNumber)
        mW.Write(CByte(1))
        mW.Write(CByte(iClass))
        mW.Write(CUShort(sMessage.Length))
        mW.Write(Encoding.Unicode.GetBytes(sMessage))
        BVarChar(sServer)
        BVarChar("")
        mW.Write(1)
    End Sub

    ''' <summary>Where the statement starts after the ALL_HEADERS block of a batch or RPC.</summary>
    Private Function SkipAllHeaders(data As Byte()) As Integer
        Return BitConverter.ToInt32(data, 0)
    End Function

    ''' <summary>RPC: sp_executesql (ProcID 10) with the statement, its declarations and the values.</summary>
    Private Sub Rpc(data As Byte())
        Dim r As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        r.BaseStream.Position = SkipAllHeaders(data)
        Dim iNameLength As Integer = r.ReadUInt16()
        Dim sProc As String = If(iNameLength = &HFFFF, "#" & r.ReadUInt16(), Encoding.Unicode.GetString(r.ReadBytes(iNameLength * 2)))
        r.ReadUInt16()
        Dim values As New List(Of SqliteParameter)
        While r.BaseStream.Position < data.Length
            Dim sName As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            values.Add(New SqliteParameter(sName, ReadValue(r)))
        End While
        ' Only sp_executesql runs here; any other procedure name gets error 2812, which SQL Server
        ' gives only for a procedure that does not exist.
        If (sProc <> "#10" AndAlso sProc <> "sp_executesql") OrElse values.Count < 1 Then
            ErrorToken(2812, 16, "Could not find stored procedure '" & sProc & "'.")
            Done(&HFE, 2, 0, 0)
            Send()
            Return
        End If
        ' The declaration string in the second parameter is skipped, and the values are bound by
        ' name alone; SQL Server parses the declarations and checks the values against them.
        Execute(CStr(values(0).Value), values.Skip(2).ToList(), True)
    End Sub

    ''' <summary>A parameter's TYPE_INFO and value: int (INTN) or nvarchar, nvarchar(max) in PLP chunks.</summary>
    Private Function ReadValue(r As BinaryReader) As Object
        Dim iType As Integer = r.ReadByte()
        Select Case iType
            Case &H26
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CInt(r.ReadByte())
                    Case 2 : Return CInt(r.ReadInt16())
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HE7, &HEF
                Dim iMax As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                If iMax <> &HFFFF Then
                    Dim iLength As Integer = r.ReadUInt16()
                    Return If(iLength = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(iLength))))
                End If
                If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
                Dim text As New MemoryStream
                Do
                    Dim iChunk As Integer = r.ReadInt32()
                    If iChunk = 0 Then Exit Do
                    text.Write(r.ReadBytes(iChunk), 0, iChunk)
                Loop
                Return Encoding.Unicode.GetString(text.ToArray())
            Case Else
                ' Any other parameter type ends the whole connection, because the exception
                ' reaches the catch in Run; SQL Server accepts every parameter type.
                Throw New NotSupportedException("parameter type 0x" & Hex(iType))
        End Select
    End Function

    ''' <summary>
    ''' Runs the statement on SQLite and writes its result sets and row count, or its error. The rows
    ''' are read to the end before any is sent, so no SQLite lock is held while the client reads.
    ''' </summary>
    Private Sub Execute(sSql As String, values As List(Of SqliteParameter), fRpc As Boolean)
        Dim iDone As Integer = If(fRpc, &HFF, &HFD)
        ' Any style number is dropped, not only 102, and SQLite's datetime() parses the text; in
        ' SQL Server the style decides how the text is read.
        sSql = Regex.Replace(sSql, "CONVERT\s*\(\s*DATETIME\s*,\s*('[^']*')\s*,\s*\d+\s*\)", "datetime($1)", RegexOptions.IgnoreCase)
        Try
            Dim iResultSets As Integer = 0
            Dim lAffected As Long
            Using cmd As New SqliteCommand(sSql, mDb)
                cmd.Parameters.AddRange(values.ToArray())
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If rdr.FieldCount > 0 Then
                            ResultSet(rdr, iDone)
                            iResultSets += 1
                        End If
                    Loop While rdr.NextResult()
                    lAffected = rdr.RecordsAffected
                End Using
            End Using
            If iResultSets = 0 Then Done(iDone, &H10 Or If(fRpc, 1, 0), 0, Math.Max(lAffected, 0))
            If fRpc Then
                mW.Write(CByte(&H79)) : mW.Write(0)
                Done(&HFE, 0, 0, 0)
            ElseIf iResultSets > 0 Then
                Done(&HFD, 0, 0, 0)
            End If
        Catch ex As Exception
            mOut.SetLength(0)
            ' Every statement error is sent as number 50000, class 16, with SQLite's message; SQL
            ' Server sends its own error number and severity for each kind of failure.
            ErrorToken(50000, 16, ex.Message)
            Done(If(fRpc, &HFE, &HFD), 2, 0, 0)
        End Try
        Send()
    End Sub

    ''' <summary>COLMETADATA, ROWs and DONE for one result set: int columns as int, all else as nvarchar.</summary>
    Private Sub ResultSet(rdr As SqliteDataReader, iDone As Integer)
        Dim iColumns As Integer = rdr.FieldCount
        Dim rows As New List(Of Object())
        While rdr.Read()
            Dim row(iColumns - 1) As Object
            rdr.GetValues(row)
            rows.Add(row)
        End While

        Dim fInt(iColumns - 1) As Boolean
        Dim iMaxBytes(iColumns - 1) As Integer
        mW.Write(CByte(&H81))
        mW.Write(CUShort(iColumns))
        For i As Integer = 0 To iColumns - 1
            Dim sDeclared As String = rdr.GetDataTypeName(i).ToUpperInvariant()
            Dim iCol As Integer = i
            fInt(i) = sDeclared.Contains("INT") OrElse (sDeclared = "" AndAlso rows.Count > 0 AndAlso rows.All(Function(row) TypeOf row(iCol) Is Long OrElse IsDBNull(row(iCol))))
            Dim mLength As Match = Regex.Match(sDeclared, "\((\d+)\)")
            ' A declared length up to 4000 becomes nvarchar(n), with n characters written as 2n
            ' bytes; a larger length or no length becomes nvarchar(max), sent as PLP. For example,
            ' VARCHAR(50) becomes a maximum of 100 bytes, and TEXT becomes 0xFFFF.
            iMaxBytes(i) = If(mLength.Success AndAlso CInt(mLength.Groups(1).Value) <= 4000, CInt(mLength.Groups(1).Value) * 2, &HFFFF)
            mW.Write(0)
            mW.Write(CUShort(1))
            If fInt(i) Then
                mW.Write(CByte(&H26)) : mW.Write(CByte(4))
            Else
                mW.Write(CByte(&HE7)) : mW.Write(CUShort(iMaxBytes(i))) : mW.Write(mCollation)
            End If
            BVarChar(rdr.GetName(i))
        Next

        For Each row As Object() In rows
            mW.Write(CByte(&HD1))
            For i As Integer = 0 To iColumns - 1
                If fInt(i) Then
                    If IsDBNull(row(i)) Then
                        mW.Write(CByte(0))
                    Else
                        mW.Write(CByte(4)) : mW.Write(CInt(row(i)))
                    End If
                    Continue For
                End If
                ' A date value reaches the client as nvarchar text such as "2024-01-01 10:00:00",
                ' not as a datetime column as SQL Server would send it.
                Dim text As Byte() = If(IsDBNull(row(i)), Nothing, Encoding.Unicode.GetBytes(If(TypeOf row(i) Is DateTime, CDate(row(i)).ToString("yyyy-MM-dd HH:mm:ss"), row(i).ToString())))
                If iMaxBytes(i) <> &HFFFF Then
                    mW.Write(CUShort(If(text Is Nothing, &HFFFF, text.Length)))
                ElseIf text Is Nothing Then
                    mW.Write(&HFFFFFFFFFFFFFFFFUL)
                Else
                    mW.Write(CLng(text.Length))
                    If text.Length > 0 Then mW.Write(text.Length) : mW.Write(text)
                    mW.Write(0)
                    Continue For
                End If
                If text IsNot Nothing Then mW.Write(text)
            Next
        Next
        Done(iDone, &H11, &HC1, rows.Count)
    End Sub

End Class
