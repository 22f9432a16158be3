' The TDS side of the SQL Server stand-in: packets in and out, prelogin, login, batches, RPC
' calls of sp_executesql, transaction requests, and results written as SqlClient reads them.
Public Class TdsSession
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly outBuf As New MemoryStream
    Private ReadOnly bw As New BinaryWriter(outBuf, Encoding.Unicode)
    Private tsql As TSqlSession

    Public Sub New(ByVal client As TcpClient)
        Me.client = client
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim nType As Integer
                Dim data() As Byte = ReadMessage(nType)
                If data Is Nothing Then Exit Do
                Select Case nType
                    Case &H12 : Prelogin()
                    Case &H10 : If Not Login(data) Then Exit Do
                    Case &H1 : SqlBatch(data)
                    Case &H3 : Rpc(data)
                    Case &HE : Transaction(data)
                    Case &H6 : DoneToken(&H20, 0)   ' attention
                End Select
                Send()
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            If tsql IsNot Nothing Then tsql.Close()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef nType As Integer) As Byte()
        Dim ms As New MemoryStream
        Dim head(7) As Byte
        Do
            If Not ReadExact(head, 8) Then Return Nothing
            nType = head(0)
            Dim nLen As Integer = head(2) * 256 + head(3) - 8
            Dim body(nLen - 1) As Byte
            If Not ReadExact(body, nLen) Then Return Nothing
            ms.Write(body, 0, nLen)
            If (head(1) And 1) = 1 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Function ReadExact(ByVal buf() As Byte, ByVal n As Integer) As Boolean
        Dim nRead As Integer = 0
        While nRead < n
            Dim k As Integer = stream.Read(buf, nRead, n - nRead)
            If k = 0 Then Return False
            nRead += k
        End While
        Return True
    End Function

    Private Sub Send()
        Dim data() As Byte = outBuf.ToArray()
        outBuf.SetLength(0)
        Dim nPos As Integer = 0, nPacket As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, data.Length - nPos)
            Dim head() As Byte = {4, If(nPos + n >= data.Length, 1, 0), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(nPacket And 255), 0}
            stream.Write(head, 0, 8)
            stream.Write(data, nPos, n)
            nPos += n
            nPacket += 1
        Loop While nPos < data.Length
    End Sub

    Private Sub Prelogin()
        ' VERSION, ENCRYPTION = not supported, INSTOPT, THREADID, MARS, terminator.
        Dim opts()() As Byte = {New Byte() {12, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim nOffset As Integer = opts.Length * 5 + 1
        For i As Integer = 0 To opts.Length - 1
            bw.Write(CByte(i))
            bw.Write(New Byte() {CByte(nOffset >> 8), CByte(nOffset And 255), 0, CByte(opts(i).Length)})
            nOffset += opts(i).Length
        Next
        bw.Write(CByte(&HFF))
        For Each opt In opts
            bw.Write(opt)
        Next
    End Sub

    Private Function UcsAt(ByVal data() As Byte, ByVal nPos As Integer) As String
        Dim ib As Integer = BitConverter.ToUInt16(data, nPos), cch As Integer = BitConverter.ToUInt16(data, nPos + 2)
        Return Encoding.Unicode.GetString(data, ib, cch * 2)
    End Function

    Private Function Login(ByVal data() As Byte) As Boolean
        Dim strUser As String = UcsAt(data, 40)
        Dim ib As Integer = BitConverter.ToUInt16(data, 44), cch As Integer = BitConverter.ToUInt16(data, 46)
        Dim pwd(cch * 2 - 1) As Byte
        For i As Integer = 0 To pwd.Length - 1
            Dim b As Integer = data(ib + i) Xor &HA5
            pwd(i) = CByte(((b << 4) Or (b >> 4)) And 255)
        Next
        Dim strDb As String = UcsAt(data, 68)
        ' An empty database name falls back to master here, whereas SQL Server would use the
        ' login's default database.
        If strDb = "" Then strDb = "master"
        Try
            tsql = New TSqlSession(strDb, strUser, Encoding.Unicode.GetString(pwd))
        Catch ex As Exception
            ErrorToken(18456, 14, ex.Message)
            DoneToken(2, 0)
            Send()
            Return False
        End Try
        EnvChange(1, strDb, "master")
        ' Packet size is announced as 4096 whatever the client's login asked for, and Send always
        ' splits replies at that size, whereas SQL Server honors the requested packet size within
        ' its limits.
        EnvChange(4, "4096", "4096")
        bw.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})   ' collation
        Dim prog() As Byte = Encoding.Unicode.GetBytes("SQL Server stand-in")
        bw.Write(CByte(&HAD))
        bw.Write(CUShort(1 + 4 + 1 + prog.Length + 4))
        bw.Write(New Byte() {1, &H74, 0, 0, 4, CByte(prog.Length / 2)})
        bw.Write(prog)
        bw.Write(New Byte() {12, 0, 0, 0})
        DoneToken(0, 0)
        Return True
    End Function

    Private Sub EnvChange(ByVal nType As Integer, ByVal strNew As String, ByVal strOld As String)
        bw.Write(CByte(&HE3))
        bw.Write(CUShort(3 + 2 * (strNew.Length + strOld.Length)))
        bw.Write(CByte(nType))
        BVarchar(strNew)
        BVarchar(strOld)
    End Sub

    Private Sub BVarchar(ByVal s As String)
        bw.Write(CByte(s.Length))
        bw.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub ErrorToken(ByVal nNumber As Integer, ByVal nClass As Integer, ByVal strMessage As String)
        bw.Write(CByte(&HAA))
        bw.Write(CUShort(4 + 1 + 1 + 2 + strMessage.Length * 2 + 1 + 1 + 4))
        bw.Write(nNumber)
        bw.Write(New Byte() {1, CByte(nClass)})
        bw.Write(CUShort(strMessage.Length))
        bw.Write(Encoding.Unicode.GetBytes(strMessage))
        bw.Write(New Byte() {0, 0})
        bw.Write(1)
    End Sub

    Private Sub DoneToken(ByVal nStatus As Integer, ByVal nCount As Long)
        bw.Write(CByte(&HFD))
        bw.Write(CUShort(nStatus))
        bw.Write(CUShort(0))
        bw.Write(nCount)
    End Sub

    Private Function SkipHeaders(ByVal data() As Byte) As Integer
        Return BitConverter.ToInt32(data, 0)
    End Function

    Private Sub SqlBatch(ByVal data() As Byte)
        Dim nStart As Integer = SkipHeaders(data)
        Execute(Encoding.Unicode.GetString(data, nStart, data.Length - nStart), New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
    End Sub

    ''' <summary>
    ''' The procedure name or id is skipped, and every call is run as sp_executesql would run it:
    ''' the first parameter is the statement, the second (parameter definitions) is dropped, and the
    ''' rest become parameters. SQL Server would run whichever procedure is named.
    ''' </summary>
    Private Sub Rpc(ByVal data() As Byte)
        Dim br As New BinaryReader(New MemoryStream(data), Encoding.Unicode)
        br.BaseStream.Position = SkipHeaders(data)
        Dim nNameLen As Integer = br.ReadUInt16()
        If nNameLen = &HFFFF Then br.ReadUInt16() Else br.ReadBytes(nNameLen * 2)
        br.ReadUInt16()
        Dim lstValues As New List(Of KeyValuePair(Of String, Object))
        While br.BaseStream.Position < data.Length
            Dim strName As String = Encoding.Unicode.GetString(br.ReadBytes(br.ReadByte() * 2))
            br.ReadByte()
            lstValues.Add(New KeyValuePair(Of String, Object)(strName, ReadValue(br)))
        End While
        Dim dicParams As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each kv In lstValues.Skip(2)
            dicParams(kv.Key) = kv.Value
        Next
        Execute(CStr(lstValues(0).Value), dicParams)
    End Sub

    ' Reads TYPE_INFO and the value after it, for the types SqlClient's AddWithValue sends.
    Private Function ReadValue(ByVal br As BinaryReader) As Object
        Dim nType As Integer = br.ReadByte()
        Select Case nType
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24   ' INTN, BITN, FLTN, MONEYN, DATETIMN, GUID
                br.ReadByte()
                Dim n As Integer = br.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b() As Byte = br.ReadBytes(n)
                Select Case nType
                    Case &H26 : Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : Return CLng(b(0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                    Case &H6F : Return TSqlSession.IsoDate(New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) * 10 / 3))
                    Case Else : Return New Guid(b).ToString().ToUpper()
                End Select
            Case &H6A, &H6C   ' DECIMALN, NUMERICN
                br.ReadByte() : br.ReadByte()
                Dim nScale As Integer = br.ReadByte()
                Dim n As Integer = br.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim nSign As Integer = br.ReadByte()
                Dim b() As Byte = br.ReadBytes(n - 1)
                Dim v As New Numerics.BigInteger(b.Concat(New Byte() {0}).ToArray())
                Return If(nSign = 1, 1, -1) * CDbl(v) / Math.Pow(10, nScale)
            Case &H2A   ' DATETIME2N
                Dim nScale As Integer = br.ReadByte()
                Dim n As Integer = br.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b() As Byte = br.ReadBytes(n)
                Dim nTime As Long = 0
                For i As Integer = n - 4 To 0 Step -1
                    nTime = nTime * 256 + b(i)
                Next
                Dim nDays As Integer = b(n - 3) + b(n - 2) * 256 + b(n - 1) * 65536
                Return TSqlSession.IsoDate(New Date(1, 1, 1).AddDays(nDays).AddTicks(nTime * CLng(Math.Pow(10, 7 - nScale))))
            Case &HE7, &HA7, &HA5, &HAD, &HAF, &HEF   ' NVARCHAR, VARCHAR, VARBINARY, BINARY, CHAR, NCHAR
                Dim nMax As Integer = br.ReadUInt16()
                If nType <> &HA5 And nType <> &HAD Then br.ReadBytes(5)
                Dim b() As Byte
                If nMax = &HFFFF Then
                    If br.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim nChunk As Integer = br.ReadInt32()
                        If nChunk = 0 Then Exit Do
                        ms.Write(br.ReadBytes(nChunk), 0, nChunk)
                    Loop
                    b = ms.ToArray()
                Else
                    Dim n As Integer = br.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    b = br.ReadBytes(n)
                End If
                If nType = &HE7 Or nType = &HEF Then Return Encoding.Unicode.GetString(b)
                If nType = &HA7 Or nType = &HAF Then Return Encoding.Default.GetString(b)
                Return b
        End Select
        Throw New NotSupportedException("TDS type " & nType)
    End Function

    Private Sub Transaction(ByVal data() As Byte)
        Dim nRequest As Integer = BitConverter.ToUInt16(data, SkipHeaders(data))
        Dim descriptor() As Byte = BitConverter.GetBytes(1L)
        bw.Write(CByte(&HE3))
        ' Only begin (5) is handled on its own terms and commit (7) picked out from the rest; any
        ' other request, a save point included, is run as ROLLBACK. The transaction descriptor is
        ' always 1, whereas SQL Server hands out a distinct descriptor per transaction.
        Select Case nRequest
            Case 5
                tsql.Run("BEGIN")
                bw.Write(CUShort(11)) : bw.Write(CByte(8)) : bw.Write(CByte(8)) : bw.Write(descriptor) : bw.Write(CByte(0))
            Case Else
                tsql.Run(If(nRequest = 7, "COMMIT", "ROLLBACK"))
                bw.Write(CUShort(11)) : bw.Write(CByte(If(nRequest = 7, 9, 10))) : bw.Write(CByte(0)) : bw.Write(CByte(8)) : bw.Write(descriptor)
        End Select
        DoneToken(0, 0)
    End Sub

    Private Sub Execute(ByVal strSql As String, ByVal dicParams As Dictionary(Of String, Object))
        Dim lstResults As List(Of Object) = Nothing
        Dim strError As String = Nothing
        Try
            lstResults = tsql.Execute(strSql, dicParams)
        Catch ex As Exception
            strError = ex.Message
            lstResults = tsql.Results
        End Try
        For Each r In lstResults
            If TypeOf r Is DataTable Then WriteTable(r) Else DoneToken(&H11, r)
        Next
        If strError IsNot Nothing Then
            ErrorToken(50000, 16, strError)
            DoneToken(2, 0)
        Else
            DoneToken(0, 0)
        End If
    End Sub

    Private Sub WriteTable(ByVal tbl As DataTable)
        bw.Write(CByte(&H81))
        bw.Write(CUShort(tbl.Columns.Count))
        For Each col As DataColumn In tbl.Columns
            bw.Write(0)
            bw.Write(CUShort(1))
            If col.DataType Is GetType(Long) Then
                bw.Write(New Byte() {&H26, 8})
            ElseIf col.DataType Is GetType(Double) Then
                bw.Write(New Byte() {&H6D, 8})
            ElseIf col.DataType Is GetType(Date) Then
                bw.Write(New Byte() {&H6F, 8})
            Else
                bw.Write(New Byte() {&HE7, &HFF, &HFF, 9, 4, &HD0, 0, &H34})
            End If
            BVarchar(col.ColumnName)
        Next
        For Each row As DataRow In tbl.Rows
            bw.Write(CByte(&HD1))
            For Each col As DataColumn In tbl.Columns
                Dim v As Object = row(col)
                If col.DataType Is GetType(String) Then
                    If IsDBNull(v) Then
                        bw.Write(&HFFFFFFFFFFFFFFFFUL)
                    Else
                        Dim b() As Byte = Encoding.Unicode.GetBytes(CStr(v))
                        bw.Write(CULng(b.Length))
                        If b.Length > 0 Then bw.Write(b.Length) : bw.Write(b)
                        bw.Write(0)
                    End If
                ElseIf IsDBNull(v) Then
                    bw.Write(CByte(0))
                ElseIf col.DataType Is GetType(Date) Then
                    Dim d As Date = v
                    bw.Write(CByte(8))
                    bw.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                    bw.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                Else
                    bw.Write(CByte(8))
                    bw.Write(v)
                End If
            Next
        Next
        DoneToken(&H11, tbl.Rows.Count)
    End Sub
End Class
