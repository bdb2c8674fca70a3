' One client connection: TDS packets in, PostgreSQL (one Npgsql connection per client) behind,
' TDS tokens out.

Imports System.Data
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Friend Class ResultSet
    Public Names As New List(Of String)
    Public Types As New List(Of TypeInfo)
    Public Rows As New List(Of Object())
End Class

Friend Class RpcParam
    Public Name As String
    Public Status As Byte
    Public Type As TypeInfo
    Public Value As Object
    Public Function IsOutput() As Boolean
        Return (Status And 1) <> 0
    End Function
End Class

Friend Class TdsSession
    ' packet types
    Private Const PT_BATCH As Byte = 1, PT_RPC As Byte = 3, PT_REPLY As Byte = 4, PT_ATTENTION As Byte = 6
    Private Const PT_TRANSACTION As Byte = 14, PT_LOGIN7 As Byte = 16, PT_PRELOGIN As Byte = 18
    ' tokens
    Private Const TK_COLMETADATA As Byte = &H81, TK_ROW As Byte = &HD1, TK_RETURNSTATUS As Byte = &H79
    Private Const TK_RETURNVALUE As Byte = &HAC, TK_ERROR As Byte = &HAA, TK_LOGINACK As Byte = &HAD, TK_ENVCHANGE As Byte = &HE3
    Private Const TK_DONE As Byte = &HFD, TK_DONEPROC As Byte = &HFE, TK_DONEINPROC As Byte = &HFF
    ' DONE status bits
    Private Const DONE_MORE As UShort = 1, DONE_ERROR As UShort = 2, DONE_COUNT As UShort = &H10, DONE_ATTN As UShort = &H20

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly pgConnString As String
    Private pg As NpgsqlConnection
    Private packetSize As Integer = 4096
    Private tdsVersion As UInteger = &H74000004UI
    Private database As String = "eleave"
    Private packetId As Byte
    Private tranId As Long
    Private inTran As Boolean
    Private resetRequested As Boolean

    Private ms As MemoryStream
    Private w As BinaryWriter
    Private lastDonePos As Long = -1

    Public Sub New(client As TcpClient, pgConnString As String)
        Me.client = client
        net = client.GetStream()
        Me.pgConnString = pgConnString
        Dim db = New NpgsqlConnectionStringBuilder(pgConnString).Database
        If Not String.IsNullOrEmpty(db) Then database = db
    End Sub

    Private ReadOnly Property Tds72 As Boolean
        Get
            Return tdsVersion >= &H72000000UI
        End Get
    End Property

    Public Sub Run()
        Try
            Dim type As Byte, payload As Byte() = Nothing
            While ReadMessage(type, payload)
                ms = New MemoryStream() : w = New BinaryWriter(ms, Encoding.Unicode) : lastDonePos = -1
                ' A reset here only rolls back an open transaction. SQL Server also resets the
                ' rest of the session, such as SET options and temporary tables.
                If resetRequested Then                 ' a pooled connection reused: drop an open transaction
                    resetRequested = False
                    If inTran Then
                        inTran = False
                        Try : RunSql("ROLLBACK") : Catch : End Try
                    End If
                End If
                Select Case type
                    Case PT_PRELOGIN : PreLogin()
                    Case PT_LOGIN7 : Login(payload)
                    Case PT_BATCH : Batch(payload)
                    Case PT_RPC : Rpc(payload)
                    Case PT_TRANSACTION : TransactionRequest(payload)
                    Case PT_ATTENTION
                        If LogSql Then Console.WriteLine("attention")
                        ' Each request is answered in full before the next packet is read, so an
                        ' attention only gets a DONE with the ATTN bit. Nothing is cancelled,
                        ' unlike SQL Server, which stops the batch that is running.
                        Done(TK_DONE, DONE_ATTN, 0, 0)
                    Case Else : Exit While
                End Select
                Send()
            End While
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine("SQL Server stand-in: " & ex.ToString())
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets

    Private Function ReadExact(count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = net.Read(buf, got, count - got)
            If n <= 0 Then Return Nothing
            got += n
        End While
        Return buf
    End Function

    Private Function ReadMessage(ByRef type As Byte, ByRef payload As Byte()) As Boolean
        Dim body As New MemoryStream()
        Dim first = True
        Do
            Dim hdr = ReadExact(8)
            If hdr Is Nothing Then Return False
            type = hdr(0)
            If first AndAlso (hdr(1) And &H18) <> 0 Then resetRequested = True
            first = False
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            If len > 8 Then
                Dim data = ReadExact(len - 8)
                If data Is Nothing Then Return False
                body.Write(data)
            End If
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        payload = body.ToArray()
        Return True
    End Function

    Private Sub Send()
        Dim data = ms.ToArray()
        Dim max = packetSize - 8
        Dim pos = 0
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = PT_REPLY : pkt(1) = CByte(If(last, 1, 0))
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = 0 : pkt(5) = &H34
            packetId = CByte((packetId + 1) And &HFF) : pkt(6) = packetId
            Array.Copy(data, pos, pkt, 8, n)
            net.Write(pkt, 0, pkt.Length)
            pos += n
            If last Then Exit Do
        Loop
        net.Flush()
    End Sub

    ' ---------------------------------------------------------------- tokens

    Private Sub BVarchar(s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Writes token, a USHORT length and what body writes.
    Private Sub WithLength(token As Byte, body As Action)
        w.Write(token)
        Dim at = ms.Position
        w.Write(CUShort(0))
        body()
        Dim endPos = ms.Position
        ms.Position = at : w.Write(CUShort(endPos - at - 2)) : ms.Position = endPos
    End Sub

    Private Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        w.Write(token)
        lastDonePos = ms.Position
        w.Write(status) : w.Write(curCmd)
        If Tds72 Then w.Write(count) Else w.Write(CInt(count))
    End Sub

    ' The last DONE written gets its MORE bit cleared: it ends the response.
    Private Sub FinishDone()
        If lastDonePos < 0 Then Done(TK_DONE, 0, 0, 0) : Return
        Dim endPos = ms.Position
        ms.Position = lastDonePos
        Dim b0 = ms.ReadByte()
        ms.Position = lastDonePos : w.Write(CByte(b0 And Not DONE_MORE))
        ms.Position = endPos
    End Sub

    Private Sub ErrorToken(number As Integer, cls As Byte, message As String)
        If LogSql Then Console.WriteLine("  error: " & message)
        WithLength(TK_ERROR, Sub()
                                 w.Write(number) : w.Write(CByte(1)) : w.Write(cls)
                                 w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
                                 BVarchar("SQLSTANDIN") : BVarchar("")
                                 If Tds72 Then w.Write(1) Else w.Write(CUShort(1))
                             End Sub)
    End Sub

    Private Sub EnvString(type As Byte, newValue As String, oldValue As String)
        WithLength(TK_ENVCHANGE, Sub()
                                     w.Write(type) : BVarchar(newValue) : BVarchar(oldValue)
                                 End Sub)
    End Sub

    Private Sub EnvBytes(type As Byte, newValue As Byte(), oldValue As Byte())
        WithLength(TK_ENVCHANGE, Sub()
                                     w.Write(type)
                                     w.Write(CByte(newValue.Length)) : w.Write(newValue)
                                     w.Write(CByte(oldValue.Length)) : w.Write(oldValue)
                                 End Sub)
    End Sub

    Private Sub UserTypeAndFlags()
        If Tds72 Then w.Write(0UI) Else w.Write(CUShort(0))
        w.Write(CUShort(1))     ' nullable
    End Sub

    Private Sub WriteResult(rs As ResultSet, doneToken As Byte)
        w.Write(TK_COLMETADATA)
        w.Write(CUShort(rs.Names.Count))
        For i = 0 To rs.Names.Count - 1
            UserTypeAndFlags()
            rs.Types(i).WriteInfo(w)
            BVarchar(rs.Names(i))
        Next
        For Each row In rs.Rows
            w.Write(TK_ROW)
            For i = 0 To rs.Names.Count - 1
                rs.Types(i).WriteValue(w, row(i))
            Next
        Next
        Done(doneToken, DONE_MORE Or DONE_COUNT, &HC1US, rs.Rows.Count)
    End Sub

    ' ---------------------------------------------------------------- login

    Private Sub PreLogin()
        ' options: VERSION, ENCRYPTION (not supported), INSTOPT (ok), THREADID, MARS (off)
        Dim opts As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim offset = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            w.Write(CByte(i))
            w.Write(CByte(offset >> 8)) : w.Write(CByte(offset And &HFF))
            w.Write(CByte(0)) : w.Write(CByte(opts(i).Length))
            offset += opts(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each o In opts
            w.Write(o)
        Next
    End Sub

    ''' <summary>
    ''' LOGIN7 gives only the TDS version, the packet size and the database here. The login name and
    ''' password are never read, so every login succeeds once PostgreSQL opens, whereas SQL Server
    ''' checks them.
    ''' </summary>
    Private Sub Login(p As Byte())
        tdsVersion = Math.Min(BitConverter.ToUInt32(p, 4), &H74000004UI)
        Dim requested = CInt(BitConverter.ToUInt32(p, 8))
        If requested >= 512 Then packetSize = Math.Min(requested, 32767)
        Dim ib = BitConverter.ToUInt16(p, 68), cch = BitConverter.ToUInt16(p, 70)
        Dim clientDb = If(cch > 0, Encoding.Unicode.GetString(p, ib, cch * 2), "")
        Try
            pg = New NpgsqlConnection(pgConnString)
            pg.Open()
        Catch ex As Exception
            ErrorToken(18456, 14, "Login failed: " & ex.Message)
            Done(TK_DONE, DONE_ERROR, 0, 0)
            Return
        End Try
        If clientDb <> "" Then database = clientDb
        EnvString(1, database, "master")
        EnvBytes(7, TypeInfo.DefaultCollation, New Byte() {})
        WithLength(TK_LOGINACK, Sub()
                                    w.Write(CByte(1))
                                    w.Write(CByte(tdsVersion >> 24)) : w.Write(CByte((tdsVersion >> 16) And &HFF))
                                    w.Write(CByte((tdsVersion >> 8) And &HFF)) : w.Write(CByte(tdsVersion And &HFF))
                                    BVarchar("Microsoft SQL Server")
                                    w.Write(New Byte() {15, 0, 7, &HD0})
                                End Sub)
        EnvString(4, packetSize.ToString(), "4096")
        Done(TK_DONE, 0, 0, 0)
    End Sub

    ' ---------------------------------------------------------------- requests

    Private Function SkipHeaders(p As Byte()) As Integer
        Return If(Tds72, CInt(BitConverter.ToUInt32(p, 0)), 0)
    End Function

    Private Sub Batch(p As Byte())
        Dim start = SkipHeaders(p)
        Dim sql = Encoding.Unicode.GetString(p, start, p.Length - start)
        RunStatements(sql, New Dictionary(Of String, Object), TK_DONE)
        FinishDone()
    End Sub

    ' Runs a T-SQL batch; results and counts are written with doneToken. False after an error.
    Private Function RunStatements(sql As String, values As Dictionary(Of String, Object), doneToken As Byte) As Boolean
        Try
            For Each st In TsqlRewriter.Rewrite(sql, values.Keys, database)
                Dim affected As Integer
                Dim sets = Execute(st, values, affected)
                For Each rs In sets
                    WriteResult(rs, doneToken)
                Next
                If st.CurCmd <> &HC1US Then
                    Done(doneToken, DONE_MORE Or If(affected >= 0, DONE_COUNT, 0US), st.CurCmd, Math.Max(affected, 0))
                ElseIf sets.Count = 0 Then
                    Done(doneToken, DONE_MORE, 0, 0)
                End If
            Next
            Return True
        Catch ex As Exception
            Failed(ex, doneToken)
            Return False
        End Try
    End Function

    Private Sub Failed(ex As Exception, doneToken As Byte)
        Dim pgEx = TryCast(ex, PostgresException)
        ErrorToken(50000, 16, If(pgEx IsNot Nothing, pgEx.MessageText, ex.Message))
        Done(doneToken, DONE_ERROR, 0, 0)
        If pg.State <> ConnectionState.Open Then
            Try
                pg.Dispose() : pg = New NpgsqlConnection(pgConnString) : pg.Open() : inTran = False
            Catch
            End Try
        End If
    End Sub

    Private Sub RunSql(sql As String)
        If LogSql Then Console.WriteLine("pg> " & sql)
        Using cmd As New NpgsqlCommand(sql, pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function MakeParam(v As Object) As NpgsqlParameter
        Dim p As New NpgsqlParameter()
        If TypeOf v Is Byte() Then
            p.NpgsqlDbType = NpgsqlDbType.Bytea : p.Value = v
        Else
            p.NpgsqlDbType = NpgsqlDbType.Unknown
            p.Value = If(v Is Nothing OrElse TypeOf v Is DBNull, DBNull.Value, CObj(TypeInfo.ToText(v)))
        End If
        Return p
    End Function

    ' Executes one statement and reads all its result sets.
    Private Function Execute(st As PgStatement, values As Dictionary(Of String, Object), ByRef affected As Integer) As List(Of ResultSet)
        If LogSql Then Console.WriteLine("pg> " & st.Sql)
        Dim sets As New List(Of ResultSet)
        Using cmd As New NpgsqlCommand(st.Sql, pg)
            For Each nm In st.ParamNames
                cmd.Parameters.Add(MakeParam(values(nm)))
            Next
            Using rd = cmd.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then
                        Dim rs = ReadResult(rd)
                        If rs IsNot Nothing Then sets.Add(rs)
                    End If
                Loop While rd.NextResult()
                rd.Close()
                affected = rd.RecordsAffected
            End Using
        End Using
        Return sets
    End Function

    ' Reads a PostgreSQL result and chooses the TDS type of each column. Nothing for a lone void column.
    Private Function ReadResult(rd As NpgsqlDataReader) As ResultSet
        Dim n = rd.FieldCount
        Dim pgTypes(n - 1) As String
        For i = 0 To n - 1
            Dim t = rd.GetPostgresType(i)
            Dim dom = TryCast(t, PostgresTypes.PostgresDomainType)
            If dom IsNot Nothing Then t = dom.BaseType
            pgTypes(i) = t.InternalName
        Next
        Dim rs As New ResultSet()
        While rd.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                If rd.IsDBNull(i) Then
                    row(i) = DBNull.Value
                Else
                    Try
                        row(i) = rd.GetValue(i)
                    Catch ex As InvalidCastException
                        row(i) = rd.GetFieldValue(Of String)(i)
                    End Try
                End If
            Next
            rs.Rows.Add(row)
        End While
        If n = 1 AndAlso pgTypes(0) = "void" Then Return Nothing
        Dim tds73 = tdsVersion >= &H730A0003UI
        For i = 0 To n - 1
            rs.Names.Add(rd.GetName(i))
            Dim ti As TypeInfo
            Select Case pgTypes(i)
                Case "int2" : ti = New TypeInfo(TypeInfo.INTN, 2)
                Case "int4" : ti = New TypeInfo(TypeInfo.INTN, 4)
                Case "int8" : ti = New TypeInfo(TypeInfo.INTN, 8)
                Case "bool" : ti = New TypeInfo(TypeInfo.BITN, 1)
                Case "float4" : ti = New TypeInfo(TypeInfo.FLTN, 4)
                Case "float8" : ti = New TypeInfo(TypeInfo.FLTN, 8)
                Case "money" : ti = New TypeInfo(TypeInfo.MONEYN, 8)
                Case "timestamp", "timestamptz" : ti = New TypeInfo(TypeInfo.DATETIMN, 8)
                Case "date" : ti = If(tds73, New TypeInfo(TypeInfo.DATEN, 3), New TypeInfo(TypeInfo.DATETIMN, 8))
                Case "time" : ti = If(tds73, New TypeInfo(TypeInfo.TIMEN, 0, 0, 7), Nothing)
                Case "bytea" : ti = New TypeInfo(TypeInfo.BIGVARBIN, &HFFFF)
                Case "uuid" : ti = New TypeInfo(TypeInfo.GUIDTYPE, 16)
                Case "numeric"
                    Dim scale = 0
                    For Each row In rs.Rows
                        If TypeOf row(i) Is Decimal Then scale = Math.Max(scale, (Decimal.GetBits(DirectCast(row(i), Decimal))(3) >> 16) And &HFF)
                    Next
                    ti = New TypeInfo(TypeInfo.DECIMALN, 17, 38, CByte(scale))
                Case Else : ti = Nothing
            End Select
            If ti Is Nothing Then
                Dim longest = 0
                For Each row In rs.Rows
                    If Not TypeOf row(i) Is DBNull Then
                        row(i) = TypeInfo.ToText(row(i))
                        longest = Math.Max(longest, DirectCast(row(i), String).Length)
                    End If
                Next
                ti = New TypeInfo(TypeInfo.NVARCHAR, If(longest <= 4000, 8000, &HFFFF))
            End If
            rs.Types.Add(ti)
        Next
        Return rs
    End Function

    Private Sub Rpc(p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p), Encoding.Unicode)
        r.BaseStream.Position = SkipHeaders(p)
        Dim nameLen = r.ReadUInt16()
        Dim procName As String
        If nameLen = &HFFFF Then
            Dim id = r.ReadUInt16()
            procName = If(id = 10, "sp_executesql", "#" & id)
        Else
            procName = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
        End If
        r.ReadUInt16()  ' option flags
        Dim prms As New List(Of RpcParam)
        Try
            While r.BaseStream.Position < p.Length
                Dim b = p(CInt(r.BaseStream.Position))
                If b = &H80 OrElse b >= &HFE Then Exit While   ' next RPC of a batch: not supported
                Dim prm As New RpcParam()
                prm.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                prm.Status = r.ReadByte()
                prm.Type = TypeInfo.Read(r)
                prm.Value = prm.Type.ReadValue(r)
                prms.Add(prm)
            End While
        Catch ex As Exception
            ErrorToken(50000, 16, "SQL Server stand-in: " & ex.Message)
            Done(TK_DONEPROC, DONE_ERROR, 0, 0)
            Return
        End Try

        If procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim values As New Dictionary(Of String, Object)
            ' Only the values from the third parameter on are used. The declaration list in the
            ' second parameter is never parsed, so values keep the types they were sent with,
            ' unlike SQL Server, which checks and converts them against it.
            For i = 2 To prms.Count - 1
                values(prms(i).Name.TrimStart("@"c).ToLowerInvariant()) = prms(i).Value
            Next
            If Not RunStatements(TypeInfo.ToText(prms(0).Value), values, TK_DONEINPROC) Then Return
            w.Write(TK_RETURNSTATUS) : w.Write(0)
            Done(TK_DONEPROC, 0, 0, 0)
        ElseIf procName.StartsWith("#") Then
            ' Only procedure id 10 (sp_executesql) is known here. SQL Server also accepts other
            ' system procedures by id, such as the prepare and cursor ones.
            ErrorToken(50000, 16, "SQL Server stand-in: RPC procedure id " & procName.Substring(1) & " is not supported")
            Done(TK_DONEPROC, DONE_ERROR, 0, 0)
        Else
            StoredProc(procName, prms)
        End If
    End Sub

    ' A procedure called by name: SELECT * FROM name("p1" => $1, ...) with the input parameters;
    ' output parameters take the values of the first row's columns of the same names.
    Private Sub StoredProc(name As String, prms As List(Of RpcParam))
        Dim st As New PgStatement()
        Dim args As New List(Of String)
        Dim values As New Dictionary(Of String, Object)
        For Each prm In prms
            ' Skipped parameters get no argument here: output parameters, including those that
            ' send a value in (ADO's adParamInputOutput), and those marked to take their default
            ' (status bit 2). SQL Server passes an input-output parameter's value to the
            ' procedure.
            If prm.IsOutput() OrElse (prm.Status And 2) <> 0 Then Continue For
            Dim key = "p" & values.Count
            values(key) = prm.Value
            st.ParamNames.Add(key)
            Dim nm = prm.Name.TrimStart("@"c).ToLowerInvariant()
            args.Add(If(nm = "", "", """" & nm.Replace("""", """""") & """ => ") & "$" & values.Count)
        Next
        st.Sql = "SELECT * FROM " & TsqlRewriter.ProcName(name, database) & "(" & String.Join(", ", args) & ")"
        st.CurCmd = &HC1US
        Dim sets As List(Of ResultSet)
        Try
            sets = Execute(st, values, 0)
        Catch ex As Exception
            Failed(ex, TK_DONEPROC)
            Return
        End Try
        Dim outs = prms.Where(Function(x) x.IsOutput()).ToList()
        Dim outValues As New List(Of Object)
        For Each o In outs
            outValues.Add(o.Value)
        Next
        If outs.Count > 0 AndAlso sets.Count > 0 Then
            Dim rs = sets(0)
            For k = 0 To outs.Count - 1
                Dim nm = outs(k).Name.TrimStart("@"c)
                Dim idx = rs.Names.FindIndex(Function(x) String.Equals(x, nm, StringComparison.OrdinalIgnoreCase))
                If idx < 0 Then Continue For
                outValues(k) = If(rs.Rows.Count > 0, rs.Rows(0)(idx), DBNull.Value)
                rs.Names.RemoveAt(idx) : rs.Types.RemoveAt(idx)
                For j = 0 To rs.Rows.Count - 1
                    Dim l = rs.Rows(j).ToList() : l.RemoveAt(idx)
                    rs.Rows(j) = l.ToArray()
                Next
            Next
            If rs.Names.Count = 0 Then sets.RemoveAt(0)
        End If
        For Each rs In sets
            WriteResult(rs, TK_DONEINPROC)
        Next
        ' The return status is always 0. SQL Server sends the value the procedure returned.
        w.Write(TK_RETURNSTATUS) : w.Write(0)
        For k = 0 To outs.Count - 1
            Dim o = outs(k)
            Dim ti = o.Type.ForOutput()
            w.Write(TK_RETURNVALUE)
            w.Write(CUShort(prms.IndexOf(o)))
            BVarchar(o.Name)
            w.Write(CByte(1))
            UserTypeAndFlags()
            ti.WriteInfo(w)
            ti.WriteValue(w, outValues(k))
        Next
        Done(TK_DONEPROC, 0, 0, 0)
    End Sub

    Private Sub TransactionRequest(p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p))
        r.BaseStream.Position = SkipHeaders(p)
        Dim request = r.ReadUInt16()
        Try
            ' Only begin (5), commit (7) and rollback (8) are carried out. Any other request, such
            ' as a save point, does nothing and gets a plain DONE. A commit's or rollback's
            ' request to begin a new transaction right after is not read.
            Select Case request
                Case 5  ' begin
                    Dim iso = r.ReadByte()
                    Dim levels = {"", " ISOLATION LEVEL READ UNCOMMITTED", " ISOLATION LEVEL READ COMMITTED", " ISOLATION LEVEL REPEATABLE READ", " ISOLATION LEVEL SERIALIZABLE", " ISOLATION LEVEL REPEATABLE READ"}
                    RunSql("BEGIN" & If(iso < levels.Length, levels(iso), ""))
                    tranId += 1 : inTran = True
                    EnvBytes(8, BitConverter.GetBytes(tranId), New Byte() {})
                Case 7  ' commit
                    inTran = False
                    RunSql("COMMIT")
                    EnvBytes(9, New Byte() {}, BitConverter.GetBytes(tranId))
                Case 8  ' rollback
                    inTran = False
                    RunSql("ROLLBACK")
                    EnvBytes(10, New Byte() {}, BitConverter.GetBytes(tranId))
            End Select
            Done(TK_DONE, 0, 0, 0)
        Catch ex As Exception
            Failed(ex, TK_DONE)
        End Try
    End Sub
End Class
