' STAND-IN for SQL Server: a small TDS 7.4 server on 127.0.0.1, enough for Mono's SqlClient.
' Pre-login without encryption, any login accepted, SQL batches run on a SQLite database
' (Mono.Data.Sqlite); rows go back as typed columns (nvarchar, bigint, float, datetime, NULL),
' a command gives its row count, a failing statement an error message.
' Use: mono TdsServer.exe <port> <SQLite file>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module TdsServer
    Private database As String
    ' Collation Latin1_General_CI_AS, sent with each nvarchar column.
    Private ReadOnly collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(ByVal args As String())
        database = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("TdsServer in ascolto su 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Servi(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Servi(ByVal client As TcpClient)
        Using conn As New SqliteConnection("Data Source=" & database)
            conn.Open()
            Dim stream As NetworkStream = client.GetStream()
            Do
                Dim tipo As Byte
                Dim dati As Byte() = LeggiMessaggio(stream, tipo)
                If dati Is Nothing Then Exit Do
                Dim risposta As New MemoryStream
                Select Case tipo
                    Case &H12 : PreLogin(risposta)
                    Case &H10 : Login(risposta)
                    Case &H1 ' ALL_HEADERS (its length first), then the SQL text
                        Dim intestazioni As Integer = BitConverter.ToInt32(dati, 0)
                        Batch(conn, Encoding.Unicode.GetString(dati, intestazioni, dati.Length - intestazioni), risposta)
                    ' Any other message type, including RPC requests and attention, gets only an
                    ' empty DONE here. SQL Server runs an RPC's procedure and acknowledges an
                    ' attention with a DONE that carries the attention bit.
                    Case Else : Fatto(risposta, 0, 0, 0)
                End Select
                Invia(stream, risposta.ToArray())
            Loop
        End Using
        client.Close()
    End Sub

    ' A message is one or more packets: an 8-byte header (type, status, length big-endian, ...);
    ' status bit 1 marks the last packet.
    Private Function LeggiMessaggio(ByVal stream As Stream, ByRef tipo As Byte) As Byte()
        Dim dati As New MemoryStream
        Dim testa(7) As Byte
        Do
            If Not Leggi(stream, testa, 8) Then Return Nothing
            tipo = testa(0)
            Dim corpo(testa(2) * 256 + testa(3) - 9) As Byte
            If Not Leggi(stream, corpo, corpo.Length) Then Return Nothing
            dati.Write(corpo, 0, corpo.Length)
            If (testa(1) And 1) = 1 Then Return dati.ToArray()
        Loop
    End Function

    Private Function Leggi(ByVal stream As Stream, ByVal buffer As Byte(), ByVal quanti As Integer) As Boolean
        Dim letti As Integer = 0
        Do While letti < quanti
            Dim n As Integer = stream.Read(buffer, letti, quanti - letti)
            If n = 0 Then Return False
            letti += n
        Loop
        Return True
    End Function

    ' Tabular result packets of at most 4096 bytes, the packet size sent at login.
    Private Sub Invia(ByVal stream As Stream, ByVal dati As Byte())
        Dim pos As Integer = 0, numero As Byte = 1
        Do
            Dim n As Integer = Math.Min(4088, dati.Length - pos)
            Dim ultimo As Boolean = pos + n >= dati.Length
            stream.Write(New Byte() {4, CByte(If(ultimo, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, numero, 0}, 0, 8)
            stream.Write(dati, pos, n)
            pos += n
            numero = CByte((numero + 1) And 255)
            If ultimo Then Exit Do
        Loop
    End Sub

    Private Sub PreLogin(ByVal r As MemoryStream)
        ' VERSION (6 bytes), ENCRYPTION = NOT_SUP, INSTOPT = 0, MARS = 0; option headers of 5 bytes
        Dim opzioni As Byte()() = {New Byte() {0, 16, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim codici As Byte() = {0, 1, 2, 4}
        Dim offset As Integer = codici.Length * 5 + 1
        For i As Integer = 0 To codici.Length - 1
            r.Write(New Byte() {codici(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(opzioni(i).Length)}, 0, 5)
            offset += opzioni(i).Length
        Next
        r.WriteByte(&HFF)
        For Each o As Byte() In opzioni
            r.Write(o, 0, o.Length)
        Next
    End Sub

    Private Sub Login(ByVal r As MemoryStream)
        Dim w As New BinaryWriter(r)
        ' The login reply always reports database master and packet size 4096 and never reads the
        ' LOGIN7 request. SQL Server answers with the database and packet size the client asked
        ' for, when it can grant them.
        EnvChange(w, 1, BVarChar("master"), BVarChar(""))
        EnvChange(w, 7, Concat(New Byte() {5}, collation), New Byte() {0})
        EnvChange(w, 4, BVarChar("4096"), BVarChar("4096"))
        Dim nome As Byte() = BVarChar("TdsServer")
        w.Write(CByte(&HAD))
        w.Write(CUShort(1 + 4 + nome.Length + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4})
        w.Write(nome)
        w.Write(New Byte() {16, 0, 0, 0})
        Fatto(r, 0, 0, 0)
    End Sub

    Private Sub EnvChange(ByVal w As BinaryWriter, ByVal tipo As Byte, ByVal nuovo As Byte(), ByVal vecchio As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + nuovo.Length + vecchio.Length))
        w.Write(tipo)
        w.Write(nuovo)
        w.Write(vecchio)
    End Sub

    Private Function BVarChar(ByVal s As String) As Byte()
        Return Concat(New Byte() {CByte(s.Length)}, Encoding.Unicode.GetBytes(s))
    End Function

    Private Function Concat(ByVal a As Byte(), ByVal b As Byte()) As Byte()
        Dim c(a.Length + b.Length - 1) As Byte
        a.CopyTo(c, 0)
        b.CopyTo(c, a.Length)
        Return c
    End Function

    ' DONE: status (0x10 row count valid, 0x02 error), current command, row count (8 bytes).
    Private Sub Fatto(ByVal r As MemoryStream, ByVal stato As UShort, ByVal comando As UShort, ByVal righe As Long)
        Dim w As New BinaryWriter(r)
        w.Write(CByte(&HFD))
        w.Write(stato)
        w.Write(comando)
        w.Write(righe)
    End Sub

    Private Sub Batch(ByVal conn As SqliteConnection, ByVal sql As String, ByVal r As MemoryStream)
        Dim w As New BinaryWriter(r)
        Try
            ' Only the reader's first result set is sent back, with a single final DONE. SQL
            ' Server returns each statement's result and marks the intermediate ones with the
            ' DONE_MORE bit.
            Using cmd As New SqliteCommand(sql, conn), dr As SqliteDataReader = cmd.ExecuteReader()
                If dr.FieldCount = 0 Then
                    Fatto(r, &H10, 0, Math.Max(dr.RecordsAffected, 0))
                    Return
                End If
                Dim tipi(dr.FieldCount - 1) As Byte
                w.Write(CByte(&H81))
                w.Write(CUShort(dr.FieldCount))
                For i As Integer = 0 To dr.FieldCount - 1
                    tipi(i) = TipoTds(dr.GetFieldType(i))
                    w.Write(0UI)
                    w.Write(CUShort(1))
                    w.Write(tipi(i))
                    If tipi(i) = &HE7 Then
                        w.Write(CUShort(8000))
                        w.Write(collation)
                    Else
                        w.Write(CByte(8))
                    End If
                    w.Write(BVarChar(dr.GetName(i)))
                Next
                Dim righe As Long = 0
                Do While dr.Read()
                    w.Write(CByte(&HD1))
                    For i As Integer = 0 To dr.FieldCount - 1
                        Valore(w, tipi(i), dr.GetValue(i))
                    Next
                    righe += 1
                Loop
                Fatto(r, &H10, &HC1, righe)
            End Using
        Catch ex As Exception
            ' Anything already written for this batch, such as column metadata or rows, is
            ' discarded, so the client gets only the error. SQL Server can send rows produced
            ' before the failure.
            r.SetLength(0)
            Errore(w, ex.Message)
            Fatto(r, &H2, 0, 0)
        End Try
    End Sub

    Private Function TipoTds(ByVal t As Type) As Byte
        Select Case Type.GetTypeCode(t)
            Case TypeCode.Int64, TypeCode.Int32, TypeCode.Int16, TypeCode.Byte, TypeCode.Boolean : Return &H26
            Case TypeCode.Double, TypeCode.Single, TypeCode.Decimal : Return &H6D
            Case TypeCode.DateTime : Return &H6F
            Case Else : Return &HE7
        End Select
    End Function

    Private Sub Valore(ByVal w As BinaryWriter, ByVal tipo As Byte, ByVal v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then
            If tipo = &HE7 Then w.Write(&HFFFFUS) Else w.Write(CByte(0))
            Return
        End If
        Select Case tipo
            Case &H26
                w.Write(CByte(8))
                w.Write(Convert.ToInt64(v))
            Case &H6D
                w.Write(CByte(8))
                w.Write(Convert.ToDouble(v))
            Case &H6F
                ' days from 1 Jan 1900, then 1/300 s from midnight
                Dim d As DateTime = Convert.ToDateTime(v)
                w.Write(CByte(8))
                w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim s As String = Convert.ToString(v)
                If s.Length > 4000 Then s = s.Substring(0, 4000)
                w.Write(CUShort(s.Length * 2))
                w.Write(Encoding.Unicode.GetBytes(s))
        End Select
    End Sub

    ' ERROR: number, state, class 16, message, server, procedure, line.
    Private Sub Errore(ByVal w As BinaryWriter, ByVal messaggio As String)
        Dim testo As Byte() = Encoding.Unicode.GetBytes(messaggio)
        Dim server As Byte() = BVarChar("TdsServer")
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + testo.Length + server.Length + 1 + 4))
        w.Write(50000)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(messaggio.Length))
        w.Write(testo)
        w.Write(server)
        w.Write(CByte(0))
        w.Write(1)
    End Sub
End Module
