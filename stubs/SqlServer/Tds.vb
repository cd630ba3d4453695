' Stand-in for Microsoft SQL Server (part of the SQL Server stand-in, see Program.vb): the TDS 7.2 wire
' format as Mono's System.Data.SqlClient speaks it. Messages in packets, the login records, the tokens
' the server sends (ENVCHANGE, LOGINACK, COLMETADATA, ROW, DONE, ERROR, RETURNSTATUS, RETURNVALUE) and
' the typed values a client sends in RPC parameters.

Namespace SqlServerStandIn

    ''' <summary>One column of a result set as SQL Server types it.</summary>
    Public Class ColInfo
        Public Name As String = ""
        Public SqlType As String = "nvarchar"   ' int, bigint, smallint, tinyint, bit, float, real, decimal, datetime, uniqueidentifier, nvarchar, varbinary
        Public Size As Integer = -1             ' characters for nvarchar, bytes for varbinary; -1 = max
        Public Prec As Integer = 38
        Public Scale As Integer = 0
        Public PgType As String = "text"
    End Class

    ''' <summary>A value of a T-SQL variable or RPC parameter with its SQL Server type name.</summary>
    Public Class SqlValue
        Public SqlType As String
        Public Value As Object
        Public Sub New(t As String, v As Object)
            SqlType = t : Value = v
        End Sub
    End Class

    ''' <summary>Reads whole TDS messages from the socket and writes token streams as packets.</summary>
    Public Class TdsStream
        Private ReadOnly s As NetworkStream
        Public PacketSize As Integer = 4096
        Private ReadOnly outBuf As New MemoryStream()
        Public ReadOnly W As BinaryWriter

        Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}  ' SQL_Latin1_General_CP1_CI_AS

        Public Sub New(stream As NetworkStream)
            s = stream
            W = New BinaryWriter(outBuf, Encoding.Unicode)
        End Sub

        Private Function ReadFull(n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Dim got = 0
            While got < n
                Dim r = s.Read(b, got, n - got)
                If r <= 0 Then Return Nothing
                got += r
            End While
            Return b
        End Function

        ''' <summary>Returns the payload of one message (all its packets), or Nothing when the client closed.</summary>
        Public Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
            Dim ms As New MemoryStream()
            Dim first = True
            Do
                Dim h = ReadFull(8)
                If h Is Nothing Then Return Nothing
                If first Then type = h(0) : status = h(1) : first = False
                Dim len = (CInt(h(2)) << 8) Or h(3)
                Dim body = ReadFull(len - 8)
                If body Is Nothing Then Return Nothing
                ms.Write(body, 0, body.Length)
                If (h(1) And 1) = 1 Then Exit Do
            Loop
            Return ms.ToArray()
        End Function

        ''' <summary>Sends what the token writers collected as one message of the given packet type.</summary>
        Public Sub Flush(Optional type As Byte = 4)
            W.Flush()
            Dim data = outBuf.ToArray()
            outBuf.SetLength(0)
            Dim max = PacketSize - 8, pos = 0, id As Byte = 1
            Do
                Dim n = Math.Min(max, data.Length - pos)
                Dim last = pos + n >= data.Length
                Dim total = n + 8
                ' The header's SPID bytes are always zero in this stub, unlike SQL Server, which
                ' puts the session's SPID there.
                Dim h As Byte() = {type, CByte(If(last, 1, 0)), CByte(total >> 8), CByte(total And 255), 0, 0, id, 0}
                s.Write(h, 0, 8)
                s.Write(data, pos, n)
                pos += n : id = CByte((id + 1) And 255)
            Loop Until pos >= data.Length
            s.Flush()
        End Sub

        ' ---- token writers ----
        Public Sub BVarChar(t As String)
            W.Write(CByte(t.Length)) : W.Write(Encoding.Unicode.GetBytes(t))
        End Sub
        Public Sub UsVarChar(t As String)
            W.Write(CUShort(t.Length)) : W.Write(Encoding.Unicode.GetBytes(t))
        End Sub

        Private Sub WithLength(body As Action(Of BinaryWriter))
            Dim ms As New MemoryStream(), bw As New BinaryWriter(ms, Encoding.Unicode)
            body(bw) : bw.Flush()
            W.Write(CUShort(ms.Length)) : W.Write(ms.ToArray())
        End Sub

        Public Sub EnvChange(kind As Byte, newVal As String, oldVal As String)
            W.Write(CByte(&HE3))
            WithLength(Sub(b)
                           b.Write(kind)
                           b.Write(CByte(newVal.Length)) : b.Write(Encoding.Unicode.GetBytes(newVal))
                           b.Write(CByte(oldVal.Length)) : b.Write(Encoding.Unicode.GetBytes(oldVal))
                       End Sub)
        End Sub

        Public Sub EnvChangeBytes(kind As Byte, newVal As Byte(), oldVal As Byte())
            W.Write(CByte(&HE3))
            WithLength(Sub(b)
                           b.Write(kind)
                           b.Write(CByte(newVal.Length)) : b.Write(newVal)
                           b.Write(CByte(oldVal.Length)) : b.Write(oldVal)
                       End Sub)
        End Sub

        Public Sub LoginAck(progName As String, major As Byte, minor As Byte, build As Integer)
            W.Write(CByte(&HAD))
            WithLength(Sub(b)
                           b.Write(CByte(1))
                           b.Write(New Byte() {&H72, &H9, &H0, &H2})   ' TDS 7.2
                           b.Write(CByte(progName.Length)) : b.Write(Encoding.Unicode.GetBytes(progName))
                           b.Write(New Byte() {major, minor, CByte(build >> 8), CByte(build And 255)})
                       End Sub)
        End Sub

        Public Sub ErrorToken(number As Integer, cls As Byte, msg As String, server As String)
            W.Write(CByte(&HAA))
            WithLength(Sub(b)
                           ' The error state is always 1 here, and the trailing procedure name and
                           ' line number are always empty and 1. SQL Server instead sends the
                           ' raised error's own state, procedure and line.
                           b.Write(number) : b.Write(CByte(1)) : b.Write(cls)
                           b.Write(CUShort(msg.Length)) : b.Write(Encoding.Unicode.GetBytes(msg))
                           b.Write(CByte(server.Length)) : b.Write(Encoding.Unicode.GetBytes(server))
                           b.Write(CByte(0)) : b.Write(1)
                       End Sub)
        End Sub

        ''' <summary>DONE (&HFD), DONEPROC (&HFE) or DONEINPROC (&HFF).</summary>
        Public Sub Done(token As Byte, status As Integer, curCmd As Integer, rows As Long)
            W.Write(token) : W.Write(CUShort(status)) : W.Write(CUShort(curCmd)) : W.Write(rows)
        End Sub

        Public Sub ReturnStatus(v As Integer)
            W.Write(CByte(&H79)) : W.Write(v)
        End Sub

        Public Sub ReturnValueInt(ordinal As Integer, name As String, v As Integer)
            W.Write(CByte(&HAC)) : W.Write(CUShort(ordinal)) : BVarChar(name)
            W.Write(CByte(1)) : W.Write(0) : W.Write(CUShort(1))
            W.Write(CByte(&H26)) : W.Write(CByte(4)) : W.Write(CByte(4)) : W.Write(v)
        End Sub

        Public Sub ColMetadata(cols As List(Of ColInfo))
            W.Write(CByte(&H81)) : W.Write(CUShort(cols.Count))
            For Each c In cols
                ' Every column gets the same flags here: nullable, with updatability unknown. SQL
                ' Server sets the flags per column, for example clearing the nullable bit for a
                ' NOT NULL column.
                W.Write(0) : W.Write(CUShort(&H9))
                Select Case c.SqlType
                    Case "tinyint" : W.Write(CByte(&H26)) : W.Write(CByte(1))
                    Case "smallint" : W.Write(CByte(&H26)) : W.Write(CByte(2))
                    Case "int" : W.Write(CByte(&H26)) : W.Write(CByte(4))
                    Case "bigint" : W.Write(CByte(&H26)) : W.Write(CByte(8))
                    Case "bit" : W.Write(CByte(&H68)) : W.Write(CByte(1))
                    Case "float" : W.Write(CByte(&H6D)) : W.Write(CByte(8))
                    Case "real" : W.Write(CByte(&H6D)) : W.Write(CByte(4))
                    ' Decimal columns are always declared 17 bytes long here, whatever their
                    ' precision. SQL Server declares 5, 9, 13 or 17 bytes for precisions up to 9,
                    ' 19, 28 and 38.
                    Case "decimal" : W.Write(CByte(&H6A)) : W.Write(CByte(17)) : W.Write(CByte(c.Prec)) : W.Write(CByte(c.Scale))
                    Case "datetime" : W.Write(CByte(&H6F)) : W.Write(CByte(8))
                    Case "uniqueidentifier" : W.Write(CByte(&H24)) : W.Write(CByte(16))
                    Case "varbinary"
                        W.Write(CByte(&HA5)) : W.Write(CUShort(If(c.Size < 0, &HFFFF, c.Size)))
                    Case Else
                        ' Every text column carries the same fixed collation here, unlike SQL
                        ' Server, which sends each column's own collation.
                        W.Write(CByte(&HE7)) : W.Write(CUShort(If(c.Size < 0, &HFFFF, c.Size * 2))) : W.Write(Collation)
                End Select
                BVarChar(c.Name)
            Next
        End Sub

        Public Sub Row(cols As List(Of ColInfo), vals As Object())
            W.Write(CByte(&HD1))
            For i = 0 To cols.Count - 1
                Dim c = cols(i), v = vals(i)
                Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
                Select Case c.SqlType
                    Case "tinyint", "smallint", "int", "bigint"
                        Dim n = If(c.SqlType = "tinyint", 1, If(c.SqlType = "smallint", 2, If(c.SqlType = "int", 4, 8)))
                        If isNull Then W.Write(CByte(0)) : Continue For
                        W.Write(CByte(n))
                        Dim l = Convert.ToInt64(v)
                        If n = 1 Then W.Write(CByte(l)) Else If n = 2 Then W.Write(CShort(l)) Else If n = 4 Then W.Write(CInt(l)) Else W.Write(l)
                    Case "bit"
                        If isNull Then W.Write(CByte(0)) Else W.Write(CByte(1)) : W.Write(CByte(If(Convert.ToBoolean(v), 1, 0)))
                    Case "float"
                        If isNull Then W.Write(CByte(0)) Else W.Write(CByte(8)) : W.Write(Convert.ToDouble(v))
                    Case "real"
                        If isNull Then W.Write(CByte(0)) Else W.Write(CByte(4)) : W.Write(Convert.ToSingle(v))
                    Case "decimal"
                        If isNull Then W.Write(CByte(0)) : Continue For
                        Dim d = Decimal.Round(Convert.ToDecimal(v), c.Scale)
                        Dim m = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, c.Scale)))
                        Dim bits = Decimal.GetBits(m)
                        W.Write(CByte(17)) : W.Write(CByte(If(d < 0, 0, 1)))
                        W.Write(bits(0)) : W.Write(bits(1)) : W.Write(bits(2)) : W.Write(0)
                    Case "datetime"
                        If isNull Then W.Write(CByte(0)) : Continue For
                        Dim dt = Convert.ToDateTime(v)
                        Dim days = CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)
                        Dim ticks = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                        If ticks >= 25920000 Then days += 1 : ticks = 0
                        W.Write(CByte(8)) : W.Write(days) : W.Write(CUInt(ticks))
                    Case "uniqueidentifier"
                        If isNull Then W.Write(CByte(0)) : Continue For
                        Dim g = If(TypeOf v Is Guid, DirectCast(v, Guid), New Guid(v.ToString()))
                        W.Write(CByte(16)) : W.Write(g.ToByteArray())
                    Case "varbinary"
                        WriteBytes(If(isNull, Nothing, DirectCast(v, Byte())), c.Size < 0)
                    Case Else
                        WriteBytes(If(isNull, Nothing, Encoding.Unicode.GetBytes(TextOf(v))), c.Size < 0)
                End Select
            Next
        End Sub

        Public Shared Function TextOf(v As Object) As String
            If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff")
            If TypeOf v Is Byte() Then Return BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "")
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Sub WriteBytes(b As Byte(), plp As Boolean)
            If plp Then
                If b Is Nothing Then W.Write(ULong.MaxValue) : Return
                W.Write(CULng(b.Length))
                If b.Length > 0 Then W.Write(b.Length) : W.Write(b)
                W.Write(0)
            Else
                If b Is Nothing Then W.Write(CUShort(&HFFFF)) : Return
                W.Write(CUShort(b.Length)) : W.Write(b)
            End If
        End Sub
    End Class

    ''' <summary>Reads the fields of a client message (little-endian, UCS-2 strings).</summary>
    Public Class TdsReader
        Public ReadOnly B As Byte()
        Public Pos As Integer
        Public Sub New(data As Byte())
            B = data
        End Sub
        Public ReadOnly Property AtEnd As Boolean
            Get
                Return Pos >= B.Length
            End Get
        End Property
        Public Function U8() As Byte
            Pos += 1 : Return B(Pos - 1)
        End Function
        Public Function U16() As Integer
            Pos += 2 : Return BitConverter.ToUInt16(B, Pos - 2)
        End Function
        Public Function I32() As Integer
            Pos += 4 : Return BitConverter.ToInt32(B, Pos - 4)
        End Function
        Public Function U32() As UInteger
            Pos += 4 : Return BitConverter.ToUInt32(B, Pos - 4)
        End Function
        Public Function U64() As ULong
            Pos += 8 : Return BitConverter.ToUInt64(B, Pos - 8)
        End Function
        Public Function Bytes(n As Integer) As Byte()
            Dim r(n - 1) As Byte
            Array.Copy(B, Pos, r, 0, n) : Pos += n
            Return r
        End Function
        Public Function Chars(n As Integer) As String
            Pos += n * 2 : Return Encoding.Unicode.GetString(B, Pos - n * 2, n * 2)
        End Function
        Public Function BVarChar() As String
            Return Chars(U8())
        End Function
        ''' <summary>Skips the ALL_HEADERS block that starts every request of TDS 7.2.</summary>
        Public Sub SkipAllHeaders()
            Dim total = I32() : Pos += total - 4
        End Sub

        ''' <summary>Reads a partially length-prefixed value; Nothing for NULL.</summary>
        Private Function Plp() As Byte()
            Dim total = U64()
            If total = ULong.MaxValue Then Return Nothing
            Dim ms As New MemoryStream()
            Do
                Dim n = CInt(U32())
                If n = 0 Then Exit Do
                ms.Write(B, Pos, n) : Pos += n
            Loop
            Return ms.ToArray()
        End Function

        ''' <summary>Reads TYPE_INFO and the value of one RPC parameter.</summary>
        Public Function TypedValue() As SqlValue
            Dim t = U8()
            Select Case t
                Case &H26, &H68, &H6D, &H6F, &H6E, &H24, &H30, &H34, &H38, &H7F, &H32, &H3E, &H3B, &H3D, &H3A, &H3C, &H7A
                    Dim fixedLen = 0
                    Select Case t
                        Case &H30, &H32 : fixedLen = 1
                        Case &H34 : fixedLen = 2
                        Case &H38, &H3B, &H3A, &H7A : fixedLen = 4
                        Case &H7F, &H3E, &H3D, &H3C : fixedLen = 8
                        Case Else : U8()   ' declared length of the N type
                    End Select
                    Dim n = If(fixedLen > 0, fixedLen, CInt(U8()))
                    ' tinyint and smallint parameters come out typed int, smalldatetime as
                    ' datetime, and money and smallmoney as decimal. SQL Server keeps the declared
                    ' type of each parameter.
                    Dim name = If(t = &H26 OrElse t = &H30 OrElse t = &H34 OrElse t = &H38 OrElse t = &H7F, "int",
                               If(t = &H68 OrElse t = &H32, "bit", If(t = &H6D OrElse t = &H3E OrElse t = &H3B, "float",
                               If(t = &H6F OrElse t = &H3D OrElse t = &H3A, "datetime", If(t = &H24, "uniqueidentifier", "money")))))
                    If n = 0 Then Return New SqlValue(name, Nothing)
                    Dim p = Pos : Pos += n
                    Select Case name
                        Case "int"
                            Dim v As Long = If(n = 1, CLng(B(p)), If(n = 2, BitConverter.ToInt16(B, p), If(n = 4, BitConverter.ToInt32(B, p), BitConverter.ToInt64(B, p))))
                            Return New SqlValue(If(n = 8, "bigint", "int"), v)
                        Case "bit" : Return New SqlValue(name, B(p) <> 0)
                        Case "float" : Return New SqlValue(name, If(n = 4, CDbl(BitConverter.ToSingle(B, p)), BitConverter.ToDouble(B, p)))
                        Case "uniqueidentifier"
                            Dim g(15) As Byte : Array.Copy(B, p, g, 0, 16)
                            Return New SqlValue(name, New Guid(g))
                        Case "money"
                            Dim raw = If(n = 4, CLng(BitConverter.ToInt32(B, p)), (CLng(BitConverter.ToInt32(B, p)) << 32) Or BitConverter.ToUInt32(B, p + 4))
                            Return New SqlValue("decimal", CDec(raw) / 10000D)
                        Case Else
                            Dim days = If(n = 4, CInt(BitConverter.ToUInt16(B, p)), BitConverter.ToInt32(B, p))
                            Dim d = New DateTime(1900, 1, 1).AddDays(days)
                            If n = 4 Then Return New SqlValue(name, d.AddMinutes(BitConverter.ToUInt16(B, p + 2)))
                            Return New SqlValue(name, d.AddMilliseconds(Math.Round(BitConverter.ToUInt32(B, p + 4) / 0.3)))
                    End Select
                Case &H6A, &H6C
                    U8() : U8() : Dim scale = U8()
                    Dim n = U8()
                    If n = 0 Then Return New SqlValue("decimal", Nothing)
                    Dim sign = U8()
                    Dim parts(3) As Integer
                    ' Only the low 12 bytes of the magnitude are read and any further bytes are
                    ' skipped, so a value that needs all 16 bytes of a 38-digit decimal loses its
                    ' high part here. SQL Server keeps all 38 digits.
                    For i = 0 To Math.Min(3, (n - 1) \ 4) - 1 : parts(i) = I32() : Next
                    Pos += (n - 1) - Math.Min(3, (n - 1) \ 4) * 4
                    Return New SqlValue("decimal", New Decimal(parts(0), parts(1), parts(2), sign = 0, CByte(scale)))
                Case &HE7, &HEF, &HA7, &HAF
                    Dim max = U16() : Pos += 5
                    Dim raw = If(max = &HFFFF, Plp(), ShortLen())
                    If raw Is Nothing Then Return New SqlValue("nvarchar", Nothing)
                    Dim txt = If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(raw), Encoding.GetEncoding(1252).GetString(raw))
                    Return New SqlValue("nvarchar", txt)
                Case &HA5, &HAD
                    Dim max = U16()
                    Return New SqlValue("varbinary", If(max = &HFFFF, Plp(), ShortLen()))
                Case &H63, &H23, &H22
                    U32()
                    If t <> &H22 Then Pos += 5
                    Dim n = I32()
                    If n = -1 Then Return New SqlValue(If(t = &H22, "varbinary", "nvarchar"), Nothing)
                    Dim raw = Bytes(n)
                    If t = &H22 Then Return New SqlValue("varbinary", raw)
                    Return New SqlValue("nvarchar", If(t = &H63, Encoding.Unicode.GetString(raw), Encoding.GetEncoding(1252).GetString(raw)))
                Case &H1F
                    Return New SqlValue("int", Nothing)
            End Select
            ' Any other type, such as sql_variant or xml, ends the call with this error in this
            ' stub, where SQL Server accepts it.
            Throw New TSqlError(8009, "The stand-in cannot read parameters of TDS type 0x" & t.ToString("X2") & ".")
        End Function

        Private Function ShortLen() As Byte()
            Dim n = U16()
            If n = &HFFFF Then Return Nothing
            Return Bytes(n)
        End Function
    End Class

    ''' <summary>An error that goes back to the client as an ERROR token.</summary>
    Public Class TSqlError
        Inherits Exception
        Public Number As Integer
        Public State As String = ""
        Public Sub New(num As Integer, msg As String)
            MyBase.New(msg)
            Number = num
        End Sub
    End Class

End Namespace
