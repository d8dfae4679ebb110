' SQL Server stand-in: TDS packet framing and the little byte readers/writers the tokens need.
Imports System.IO
Imports System.Text

' A TDS message (one or more packets) received from the client.
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte      ' status of the first packet (reset-connection flags live here)
    Public Data As Byte()
End Class

' Reads and writes whole messages as TDS packets on the client's stream.
Public Class TdsPacketStream
    Private ReadOnly _stream As Stream
    Public PacketSize As Integer = 4096
    Public Spid As Integer

    Public Sub New(stream As Stream)
        _stream = stream
    End Sub

    ' Returns Nothing when the client has closed the connection.
    Public Function ReadMessage() As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExact(header, 8) Then Return Nothing
            Dim length = header(2) * 256 + header(3)
            If length < 8 Then Throw New InvalidDataException("bad TDS packet length")
            Dim data(length - 9) As Byte
            If Not ReadExact(data, data.Length) Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = header(0), .Status = header(1)}
            body.Write(data, 0, data.Length)
            If (header(1) And 1) <> 0 Then Exit Do   ' end of message
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function

    Private Function ReadExact(buffer As Byte(), count As Integer) As Boolean
        Dim done = 0
        While done < count
            Dim n = _stream.Read(buffer, done, count - done)
            If n <= 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ' Sends a server response (type 4, tabular result), split into packets of PacketSize.
    Public Sub WriteMessage(data As Byte())
        Dim room = PacketSize - 8
        Dim offset = 0
        Dim packetId = 1
        Do
            Dim n = Math.Min(room, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And &HFF)
            packet(4) = CByte((Spid >> 8) And &HFF)
            packet(5) = CByte(Spid And &HFF)
            packet(6) = CByte(packetId And &HFF)
            Buffer.BlockCopy(data, offset, packet, 8, n)
            _stream.Write(packet, 0, packet.Length)
            offset += n
            packetId += 1
            If last Then Exit Do
        Loop
        _stream.Flush()
    End Sub
End Class

' Little-endian reader over a message body.
Public Class TdsReader
    Private ReadOnly _b As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional start As Integer = 0)
        _b = data
        Pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= _b.Length
        End Get
    End Property

    Public Function U8() As Byte
        Pos += 1
        Return _b(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(_b, Pos - 2)
    End Function

    Public Function I16() As Short
        Pos += 2
        Return BitConverter.ToInt16(_b, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(_b, Pos - 4)
    End Function

    Public Function U32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(_b, Pos - 4)
    End Function

    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(_b, Pos - 8)
    End Function

    Public Function Bytes(count As Integer) As Byte()
        Dim r(count - 1) As Byte
        Buffer.BlockCopy(_b, Pos, r, 0, count)
        Pos += count
        Return r
    End Function

    ' UCS-2 text of the given number of characters.
    Public Function Chars(count As Integer) As String
        Dim s = Encoding.Unicode.GetString(_b, Pos, count * 2)
        Pos += count * 2
        Return s
    End Function

    ' B_VARCHAR: one-byte character count, then UCS-2.
    Public Function BVarChar() As String
        Return Chars(U8())
    End Function
End Class

' Builds the token stream of one response.
Public Class TdsWriter
    Private ReadOnly _ms As New MemoryStream()

    Public Property Position As Long
        Get
            Return _ms.Position
        End Get
        Set(value As Long)
            _ms.SetLength(value)
            _ms.Position = value
        End Set
    End Property

    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function

    Public Sub U8(v As Integer)
        _ms.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub U32(v As UInteger)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub F64(v As Double)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bytes(b As Byte())
        _ms.Write(b, 0, b.Length)
    End Sub

    Public Sub Ucs2(s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ' B_VARCHAR: one-byte character count, then UCS-2.
    Public Sub BVarChar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length)
        Ucs2(s)
    End Sub

    ' US_VARCHAR: two-byte character count, then UCS-2.
    Public Sub UsVarChar(s As String)
        If s.Length > 32000 Then s = s.Substring(0, 32000)
        U16(s.Length)
        Ucs2(s)
    End Sub
End Class
