' One client socket: TDS packet framing, PRELOGIN, LOGIN7 and MARS (SMP multiplexing). Requests are
' handed to the Session, which returns a whole token stream; it is cut into packets here.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class TdsConnection
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private mars As Boolean
    Private session As Session

    Private Class SmpStream
        Public SeqOut As UInteger
        Public ClientWindow As UInteger = 4
        Public LastRecv As UInteger
        Public ReadOnly Pending As New Queue(Of Byte())
        Public Request As New MemoryStream()
        Public RequestType As Integer
        Public RequestStatus As Integer
    End Class
    Private ReadOnly streams As New Dictionary(Of Integer, SmpStream)

    Public Sub New(client As TcpClient, spid As Integer)
        Me.client = client : Me.spid = spid
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Dim msg = ReadMessage()
            If msg Is Nothing Then Return
            If msg.Item1 = &H12 Then
                HandlePrelogin(msg.Item3)
                msg = ReadMessage()
                If msg Is Nothing Then Return
            End If
            If msg.Item1 <> &H10 Then Return
            If Not HandleLogin(msg.Item3) Then Return
            If mars Then
                RunSmp()
            Else
                While True
                    msg = ReadMessage()
                    If msg Is Nothing Then Exit While
                    If msg.Item1 = 6 Then
                        SendMessage(AttentionAck())
                        Continue While
                    End If
                    SendMessage(session.Handle(msg.Item1, msg.Item2, msg.Item3))
                End While
            End If
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.WriteLine($"spid {spid}: {ex}")
        Finally
            If session IsNot Nothing Then session.Close()
            client.Close()
        End Try
    End Sub

    Private Shared Function AttentionAck() As Byte()
        Dim w As New TdsWriter()
        w.Done(&HFD, &H20, 0, 0)
        Return w.ToArray()
    End Function

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf = New Byte(n - 1) {}
        Dim got = 0
        While got < n
            Dim r = stream.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    ''' <summary>Reads one TDS message (all packets up to EOM): type, status of the first packet, payload.</summary>
    Private Function ReadMessage() As Tuple(Of Integer, Integer, Byte())
        Dim ms As New MemoryStream()
        Dim type = -1, firstStatus = -1
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body = ReadExact(len - 8)
            If body Is Nothing Then Return Nothing
            If type < 0 Then type = h(0) : firstStatus = h(1)
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        Return Tuple.Create(type, firstStatus, ms.ToArray())
    End Function

    Private Iterator Function Packets(payload As Byte()) As IEnumerable(Of Byte())
        Dim max = packetSize - 8
        Dim off = 0, id = 1
        Do
            Dim n = Math.Min(max, payload.Length - off)
            Dim last = off + n >= payload.Length
            Dim p = New Byte(n + 7) {}
            p(0) = 4 : p(1) = If(last, CByte(1), CByte(0))
            p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And &HFF)
            p(4) = CByte(spid >> 8) : p(5) = CByte(spid And &HFF) : p(6) = CByte(id And &HFF)
            Array.Copy(payload, off, p, 8, n)
            Yield p
            off += n : id += 1
            If last Then Exit Do
        Loop
    End Function

    Private Sub SendMessage(payload As Byte())
        For Each p In Packets(payload)
            stream.Write(p, 0, p.Length)
        Next
        stream.Flush()
    End Sub

    Private Sub HandlePrelogin(data As Byte())
        Dim clientMars = False
        Dim i = 0
        While i < data.Length AndAlso data(i) <> &HFF
            Dim tok = data(i), off = (CInt(data(i + 1)) << 8) Or data(i + 2), len = (CInt(data(i + 3)) << 8) Or data(i + 4)
            If tok = 4 AndAlso len >= 1 Then clientMars = data(off) = 1
            i += 5
        End While
        mars = clientMars
        Dim opts As New List(Of Tuple(Of Integer, Byte()))
        opts.Add(Tuple.Create(0, New Byte() {16, 0, &H10, 0, 0, 0}))
        opts.Add(Tuple.Create(1, New Byte() {2}))
        opts.Add(Tuple.Create(2, New Byte() {0}))
        opts.Add(Tuple.Create(3, New Byte() {}))
        opts.Add(Tuple.Create(4, New Byte() {If(mars, CByte(1), CByte(0))}))
        Dim headerLen = opts.Count * 5 + 1
        Dim ms As New MemoryStream()
        Dim offset = headerLen
        For Each o In opts
            ms.WriteByte(CByte(o.Item1)) : ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(CByte(o.Item2.Length >> 8)) : ms.WriteByte(CByte(o.Item2.Length And &HFF))
            offset += o.Item2.Length
        Next
        ms.WriteByte(&HFF)
        For Each o In opts : ms.Write(o.Item2, 0, o.Item2.Length) : Next
        SendMessage(ms.ToArray())
    End Sub

    Private Shared Function LoginString(d As Byte(), at As Integer) As String
        Dim off = BitConverter.ToUInt16(d, at), len = BitConverter.ToUInt16(d, at + 2)
        If len = 0 OrElse off + len * 2 > d.Length Then Return ""
        Return Encoding.Unicode.GetString(d, off, len * 2)
    End Function

    Private Function HandleLogin(d As Byte()) As Boolean
        ' The user name and the decoded password are never checked, so any login is accepted once
        ' the database resolves, unlike SQL Server, which authenticates them.
        Dim requested = BitConverter.ToInt32(d, 8)
        If requested >= 512 AndAlso requested <= 32767 Then packetSize = requested
        Dim flags2 = d(25)
        Dim user = LoginString(d, 40)
        Dim pwOff = BitConverter.ToUInt16(d, 44), pwLen = BitConverter.ToUInt16(d, 46)
        Dim pw = New Byte(pwLen * 2 - 1) {}
        For i = 0 To pw.Length - 1
            Dim b = d(pwOff + i) Xor &HA5
            pw(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim app = LoginString(d, 48)
        Dim host = LoginString(d, 36)
        Dim db = LoginString(d, 68)
        Dim sspiLen = BitConverter.ToUInt16(d, 80)
        Dim w As New TdsWriter()
        ' Integrated (SSPI) login is always refused here, whereas SQL Server can accept it.
        If (flags2 And &H80) <> 0 OrElse sspiLen > 0 Then
            w.Message(True, 18452, 1, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.", ServerName, "", 0)
            w.Done(&HFD, 2, 0, 0)
            SendMessage(w.ToArray())
            Return False
        End If
        ' An empty database name always falls back to master here, while SQL Server uses the
        ' login's default database.
        If db = "" Then db = "master"
        Dim path = Databases.PathOf(db)
        If path Is Nothing Then
            w.Message(True, 4060, 1, 11, $"Cannot open database ""{db}"" requested by the login. The login failed.", ServerName, "", 0)
            w.Message(True, 18456, 1, 14, $"Login failed for user '{user}'.", ServerName, "", 0)
            w.Done(&HFD, 2, 0, 0)
            SendMessage(w.ToArray())
            Return False
        End If
        session = New Session(spid, user, app, host, Databases.CanonicalName(db))
        Log($"spid {spid} login user={user} app={app} db={db} mars={mars}")
        w.EnvChange(1, session.Database, "master")
        w.EnvChangeBin(7, TdsWriter.Collation, Nothing)
        w.EnvChange(2, "us_english", "")
        w.EnvChange(4, packetSize.ToString(), packetSize.ToString())
        w.Message(False, 5701, 2, 0, $"Changed database context to '{session.Database}'.", ServerName, "", 0)
        Dim prog = "Microsoft SQL Server"
        w.B(&HAD) : w.U16(1 + 4 + 1 + prog.Length * 2 + 4)
        w.B(1) : w.Bytes(New Byte() {&H74, 0, 0, 4}) : w.BVarChar(prog) : w.Bytes(New Byte() {16, 0, &H10, 0})
        w.Done(&HFD, 0, 0, 0)
        SendMessage(w.ToArray())
        Return True
    End Function

    ' ---- MARS: SMP framing ----

    Private Sub RunSmp()
        While True
            Dim h = ReadExact(16)
            If h Is Nothing Then Return
            If h(0) <> &H53 Then Throw New IOException("not an SMP packet")
            Dim flags = h(1)
            Dim sid = BitConverter.ToUInt16(h, 2)
            Dim len = BitConverter.ToInt32(h, 4)
            Dim seq = BitConverter.ToUInt32(h, 8)
            Dim wnd = BitConverter.ToUInt32(h, 12)
            Dim body = If(len > 16, ReadExact(len - 16), New Byte() {})
            If body Is Nothing Then Return
            Dim st As SmpStream = Nothing
            streams.TryGetValue(sid, st)
            If (flags And 1) <> 0 Then ' SYN
                st = New SmpStream With {.ClientWindow = wnd}
                streams(sid) = st
                Continue While
            End If
            If st Is Nothing Then Continue While
            If (flags And 4) <> 0 Then ' FIN
                SendSmp(4, sid, st, Nothing)
                streams.Remove(sid)
                Continue While
            End If
            st.ClientWindow = wnd
            If (flags And 8) <> 0 Then ' DATA: one TDS packet
                st.LastRecv = seq
                SendSmp(2, sid, st, Nothing)
                If body.Length >= 8 Then
                    If st.Request.Length = 0 Then st.RequestType = body(0) : st.RequestStatus = body(1)
                    st.Request.Write(body, 8, body.Length - 8)
                    If (body(1) And 1) <> 0 Then
                        Dim payload = st.Request.ToArray()
                        st.Request = New MemoryStream()
                        Dim reply As Byte()
                        If st.RequestType = 6 Then
                            st.Pending.Clear()
                            reply = AttentionAck()
                        Else
                            reply = session.Handle(st.RequestType, st.RequestStatus, payload)
                        End If
                        For Each p In Packets(reply) : st.Pending.Enqueue(p) : Next
                    End If
                End If
            End If
            Flush(sid, st)
        End While
    End Sub

    Private Sub Flush(sid As Integer, st As SmpStream)
        While st.Pending.Count > 0 AndAlso st.SeqOut < st.ClientWindow
            st.SeqOut += 1UI
            SendSmp(8, sid, st, st.Pending.Dequeue())
        End While
        stream.Flush()
    End Sub

    Private Sub SendSmp(flags As Integer, sid As Integer, st As SmpStream, data As Byte())
        Dim n = If(data Is Nothing, 0, data.Length)
        Dim h = New Byte(15 + n) {}
        h(0) = &H53 : h(1) = CByte(flags)
        BitConverter.GetBytes(CUShort(sid)).CopyTo(h, 2)
        BitConverter.GetBytes(16 + n).CopyTo(h, 4)
        BitConverter.GetBytes(st.SeqOut).CopyTo(h, 8)
        BitConverter.GetBytes(st.LastRecv + 4UI).CopyTo(h, 12)
        If n > 0 Then Array.Copy(data, 0, h, 16, n)
        stream.Write(h, 0, h.Length)
    End Sub
End Class
