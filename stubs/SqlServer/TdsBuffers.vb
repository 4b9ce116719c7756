' Stand-in for Microsoft SQL Server (see README.md): byte-level reading and writing of TDS
' messages and tokens (little-endian integers, UCS-2 strings, packet framing).

''' <summary>Reads a request message (the payload of one or more packets).</summary>
Friend Class TdsReader
    Private ReadOnly m_b() As Byte
    Public Pos As Integer

    Public Sub New(b() As Byte)
        m_b = b
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return m_b.Length
        End Get
    End Property

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= m_b.Length
        End Get
    End Property

    Public Function Peek() As Integer
        Return m_b(Pos)
    End Function

    Public Function U8() As Integer
        Pos += 1
        Return m_b(Pos - 1)
    End Function

    Public Function U16() As Integer
        Dim v As Integer = m_b(Pos) Or (CInt(m_b(Pos + 1)) << 8)
        Pos += 2
        Return v
    End Function

    Public Function I16() As Short
        Dim v As Short = BitConverter.ToInt16(m_b, Pos)
        Pos += 2
        Return v
    End Function

    Public Function I32() As Integer
        Dim v As Integer = BitConverter.ToInt32(m_b, Pos)
        Pos += 4
        Return v
    End Function

    Public Function U32() As UInteger
        Dim v As UInteger = BitConverter.ToUInt32(m_b, Pos)
        Pos += 4
        Return v
    End Function

    Public Function I64() As Long
        Dim v As Long = BitConverter.ToInt64(m_b, Pos)
        Pos += 8
        Return v
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(m_b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function Ucs2(nChars As Integer) As String
        Dim s As String = Encoding.Unicode.GetString(m_b, Pos, nChars * 2)
        Pos += nChars * 2
        Return s
    End Function

    Public Function BVarchar() As String
        Return Ucs2(U8())
    End Function

    Public Function UsVarchar() As String
        Return Ucs2(U16())
    End Function

    ''' <summary>Skips the ALL_HEADERS block that starts batch, RPC and transaction requests.</summary>
    Public Sub SkipAllHeaders()
        ' The whole ALL_HEADERS block is skipped unread, including any transaction descriptor in
        ' it. SQL Server uses that descriptor to tie the request to a transaction, while here the
        ' session's own open PostgreSQL transaction decides.
        Dim total As Integer = BitConverter.ToInt32(m_b, Pos)
        Pos += total
    End Sub
End Class

''' <summary>Builds a response token stream.</summary>
Friend Class TdsWriter
    Private ReadOnly m_ms As New MemoryStream

    Public Sub U8(b As Integer)
        m_ms.WriteByte(CByte(b And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        U8(v)
        U8(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        m_ms.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub

    Public Sub I64(v As Long)
        m_ms.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub

    Public Sub Bytes(b() As Byte)
        m_ms.Write(b, 0, b.Length)
    End Sub

    Public Sub Ucs2(s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub BVarchar(s As String)
        U8(s.Length)
        Ucs2(s)
    End Sub

    Public Sub UsVarchar(s As String)
        U16(s.Length)
        Ucs2(s)
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(m_ms.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return m_ms.ToArray()
    End Function

    Public Sub Append(other As TdsWriter)
        Bytes(other.ToArray())
    End Sub

    ' ---- tokens ----

    Public Const DONE_FINAL As Integer = 0
    Public Const DONE_MORE As Integer = 1
    Public Const DONE_ERROR As Integer = 2
    Public Const DONE_COUNT As Integer = &H10
    Public Const DONE_ATTN As Integer = &H20
    Public Const TOKEN_DONE As Integer = &HFD
    Public Const TOKEN_DONEPROC As Integer = &HFE
    Public Const TOKEN_DONEINPROC As Integer = &HFF
    Public Const CMD_SELECT As Integer = &HC1

    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, rows As Long)
        U8(token)
        U16(status)
        U16(curCmd)
        I64(rows)
    End Sub

    Public Sub ErrorToken(number As Integer, cls As Integer, message As String, proc As String)
        ' State and line number are always 1 and the server name is a constant, where SQL Server
        ' reports the real state, line and server name.
        Dim body As New TdsWriter
        body.I32(number)
        body.U8(1)          ' state
        body.U8(cls)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        body.UsVarchar(message)
        body.BVarchar("EFT")
        body.BVarchar(If(proc, ""))
        body.I32(1)         ' line number
        U8(&HAA)
        U16(body.Length)
        Append(body)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim body As New TdsWriter
        body.U8(type)
        body.BVarchar(newValue)
        body.BVarchar(oldValue)
        U8(&HE3)
        U16(body.Length)
        Append(body)
    End Sub

    Public Sub EnvChangeBinary(type As Integer, newValue() As Byte, oldValue() As Byte)
        Dim body As New TdsWriter
        body.U8(type)
        body.U8(newValue.Length)
        body.Bytes(newValue)
        body.U8(oldValue.Length)
        body.Bytes(oldValue)
        U8(&HE3)
        U16(body.Length)
        Append(body)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        U8(&H79)
        I32(value)
    End Sub
End Class

''' <summary>Packet framing on the socket: 8-byte header, messages split at the packet size.</summary>
Friend Class TdsStream
    Private ReadOnly m_s As Stream
    Public PacketSize As Integer = 4096

    Public Sub New(s As Stream)
        m_s = s
    End Sub

    Private Function ReadExact(buf() As Byte, n As Integer) As Boolean
        Dim got As Integer = 0
        While got < n
            Dim k As Integer = m_s.Read(buf, got, n - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    ''' <summary>Reads one whole message; Nothing when the client has gone.</summary>
    Public Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream
        Dim first As Boolean = True
        Do
            Dim hdr(7) As Byte
            If Not ReadExact(hdr, 8) Then Return Nothing
            If first Then
                type = hdr(0)
                status = hdr(1)
                first = False
            End If
            Dim len As Integer = (CInt(hdr(2)) << 8) Or hdr(3)
            If len > 8 Then
                Dim body(len - 9) As Byte
                If Not ReadExact(body, len - 8) Then Return Nothing
                ms.Write(body, 0, body.Length)
            End If
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Public Sub WriteMessage(type As Integer, data() As Byte)
        Dim maxBody As Integer = PacketSize - 8
        Dim pos As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim n As Integer = Math.Min(maxBody, data.Length - pos)
            Dim last As Boolean = (pos + n >= data.Length)
            Dim pkt(n + 7) As Byte
            pkt(0) = CByte(type)
            pkt(1) = CByte(If(last, 1, 0))
            pkt(2) = CByte(((n + 8) >> 8) And &HFF)
            pkt(3) = CByte((n + 8) And &HFF)
            ' Header bytes 4-5 stay zero, whereas SQL Server puts the session's process id there.
            pkt(6) = CByte(packetId And &HFF)
            Array.Copy(data, pos, pkt, 8, n)
            m_s.Write(pkt, 0, pkt.Length)
            pos += n
            packetId += 1
            If last Then Exit Do
        Loop
        m_s.Flush()
    End Sub
End Class

