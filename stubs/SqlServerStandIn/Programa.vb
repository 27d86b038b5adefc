' Stand-in for SQL Server, for trying the program here: it speaks TDS 7.4 to Mono's
' System.Data.SqlClient on 127.0.0.1:1433 (no encryption) and hands each statement to MariaDB
' (MySql.Data), translating only the T-SQL that the program in src/ sends (see Traductor.vb).
' This file: listener, TDS packets, PRELOGIN, LOGIN7, SQL batches, RPC sp_executesql, tokens sent back.
' Run: mono SqlServerStandIn.exe [port 1433] [MariaDB port 3306]
Module Programa
    Public PuertoMaria As Integer = 3306

    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, CInt(args(0)), 1433)
        If args.Length > 1 Then PuertoMaria = CInt(args(1))
        Dim l As New TcpListener(IPAddress.Loopback, puerto)
        l.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & puerto & ", MariaDB on " & PuertoMaria)
        Do
            Dim c = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Sesion(c).Atender())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module

''' <summary>One client connection, served by its own thread, with its own MariaDB connection.</summary>
Partial Class Sesion
    Private cli As TcpClient, ns As NetworkStream, my As MySqlConnection
    Private baseInicial As String, usuario As String, tam As Integer = 4096
    Private o As New MemoryStream, w As New BinaryWriter(o, Encoding.Unicode)
    Private Shared ReadOnly Colacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub New(c As TcpClient)
        cli = c
    End Sub

    Sub Atender()
        Try
            ns = cli.GetStream()
            Dim tipo As Byte, reset As Boolean
            Do
                Dim d = Leer(tipo, reset)
                If d Is Nothing Then Exit Do
                Select Case tipo
                    Case &H12 ' PRELOGIN: version 16.0, encryption not supported, no instance, no MARS
                        ' The client's PRELOGIN options are not read, and the same reply always
                        ' goes back; SQL Server can instead negotiate encryption when the client
                        ' asks for it.
                        w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                                            16, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
                        Enviar()
                    Case &H10
                        If Not Login(d) Then Exit Do
                    Case 1, 3
                        If reset Then Reiniciar()
                        Lote(d, tipo = 3)
                    Case Else ' attention and anything else: acknowledge
                        ' SQL Server cancels the running request on an attention; here each batch
                        ' has already finished, so only a DONE with the attention flag goes back,
                        ' and any other type gets a plain DONE.
                        Done(&HFD, If(tipo = 6, &H20, 0), 0, 0)
                        Enviar()
                End Select
            Loop
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If my IsNot Nothing Then my.Close()
            cli.Close()
        End Try
    End Sub

    ''' <summary>Reads one message (all packets up to end-of-message); reset tells the pool's reset flag.</summary>
    Function Leer(ByRef tipo As Byte, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte
        reset = False
        Do
            If Not LeerN(h, 8) Then Return Nothing
            tipo = h(0)
            If (h(1) And &H18) <> 0 Then reset = True
            Dim n = h(2) * 256 + h(3) - 8
            Dim b(Math.Max(n, 1) - 1) As Byte
            If n > 0 AndAlso Not LeerN(b, n) Then Return Nothing
            ms.Write(b, 0, Math.Max(n, 0))
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Function LeerN(b As Byte(), n As Integer) As Boolean
        Dim p = 0
        While p < n
            Dim r = ns.Read(b, p, n - p)
            If r <= 0 Then Return False
            p += r
        End While
        Return True
    End Function

    ''' <summary>Sends the tokens written so far as one tabular-result message in packets of the agreed size.</summary>
    Sub Enviar()
        w.Flush()
        Dim d = o.ToArray(), p = 0, id = 1
        o.SetLength(0)
        Do
            Dim n = Math.Min(tam - 8, d.Length - p)
            Dim h As Byte() = {4, If(p + n >= d.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, id And 255, 0}
            ns.Write(h, 0, 8)
            ns.Write(d, p, n)
            p += n : id += 1
        Loop While p < d.Length
    End Sub

    Function Login(d As Byte()) As Boolean
        Dim u16 = Function(off As Integer) CInt(BitConverter.ToUInt16(d, off))
        Dim txt = Function(off As Integer) Encoding.Unicode.GetString(d, u16(off), u16(off + 2) * 2)
        tam = BitConverter.ToInt32(d, 8)
        If tam < 512 OrElse tam > 32767 Then tam = 4096
        usuario = txt(40)
        Dim pw(u16(46) * 2 - 1) As Byte
        For i = 0 To pw.Length - 1 ' TDS password obfuscation: xor A5, then swap the nibbles
            Dim b = d(u16(44) + i) Xor &HA5
            pw(i) = ((b << 4) Or (b >> 4)) And &HFF
        Next
        baseInicial = txt(68)
        If baseInicial = "" Then baseInicial = "master"
        Try
            Dim cs As New MySqlConnectionStringBuilder()
            ' No SQL Server login is checked: the user name, password and database are handed on
            ' to MariaDB, and its refusal becomes error 18456.
            cs("server") = "127.0.0.1" : cs("port") = PuertoMaria : cs("user id") = usuario
            cs("password") = Encoding.Unicode.GetString(pw) : cs("database") = baseInicial
            cs("allow user variables") = True : cs("character set") = "utf8mb4" : cs("ssl mode") = "None"
            cs("pooling") = False : cs("convert zero datetime") = True : cs("default command timeout") = 0
            my = New MySqlConnection(cs.ConnectionString)
            my.Open()
        Catch ex As Exception
            Errores(18456, 14, "Login failed for user '" & usuario & "'. " & ex.Message)
            Done(&HFD, 2, 0, 0)
            Enviar()
            Return False
        End Try
        Tok(&HAD, Sub(b)
                      b.Write(New Byte() {1, &H74, 0, 0, 4})
                      BVar(b, "SQL Server stand-in")
                      b.Write(New Byte() {16, 0, 0, 0})
                  End Sub)
        EnvCambio(1, baseInicial, "master")
        Tok(&HE3, Sub(b)
                      b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(Colacion) : b.Write(CByte(0))
                  End Sub)
        EnvCambio(4, tam.ToString(), "4096")
        Done(&HFD, 0, 0, 0)
        Enviar()
        Return True
    End Function

    ''' <summary>Reset of a pooled connection: an open transaction is rolled back and the login's database comes back.</summary>
    Sub Reiniciar()
        ' SQL Server's connection reset also clears session settings and temporary tables; here
        ' only the transaction is rolled back and the login's database restored.
        Mi("ROLLBACK")
        Mi("USE `" & baseInicial & "`")
    End Sub

    ''' <summary>A SQL batch, or an RPC (sp_executesql: statement, declarations, then the parameters).</summary>
    Sub Lote(d As Byte(), rpc As Boolean)
        Dim p = BitConverter.ToInt32(d, 0), sql As String
        hayError = False
        tokDone = If(rpc, &HFF, &HFD)
        If Not rpc Then
            sql = Encoding.Unicode.GetString(d, p, d.Length - p)
        Else
            ' The procedure name or id is skipped unread, so any RPC is run as sp_executesql:
            ' parameter 0 is the statement, parameter 1 (the declarations) is ignored, and each
            ' later one is set as a MariaDB user variable of the same name.
            Dim nl = BitConverter.ToUInt16(d, p)
            p += If(nl = &HFFFF, 4, 2 + nl * 2) + 2
            Dim vals As New List(Of Object), nombres As New List(Of String)
            While p < d.Length
                nombres.Add(Encoding.Unicode.GetString(d, p + 1, d(p) * 2))
                p += 2 + d(p) * 2
                vals.Add(Valor(d, p))
            End While
            sql = vals(0)
            For i = 2 To vals.Count - 1
                Mi("SET " & nombres(i) & " = @v__", vals(i))
            Next
        End If
        Ejecutar(sql)
        ' The return status is always 0, whatever the statement did.
        If rpc Then Tok(&H79, Nothing, 0) : tokDone = &HFE
        Done(tokDone, If(hayError, 2, 0), 0, 0)
        Enviar()
    End Sub

    ''' <summary>Reads one RPC parameter value by its TYPE_INFO (the types SqlClient sends for AddWithValue).</summary>
    Function Valor(d As Byte(), ByRef p As Integer) As Object
        Dim t = d(p), n As Integer
        p += 1
        Select Case t
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim max = BitConverter.ToUInt16(d, p)
                p += 2 + If(t = &HA5 OrElse t = &HAD, 0, 5)
                Dim b As Byte()
                If max = &HFFFF Then
                    If BitConverter.ToInt64(d, p) = -1 Then p += 8 : Return Nothing
                    p += 8
                    Dim ms As New MemoryStream
                    n = BitConverter.ToInt32(d, p)
                    While n > 0
                        ms.Write(d, p + 4, n) : p += 4 + n
                        n = BitConverter.ToInt32(d, p)
                    End While
                    p += 4 : b = ms.ToArray()
                Else
                    n = BitConverter.ToUInt16(d, p)
                    p += 2
                    If n = &HFFFF Then Return Nothing
                    b = d.Skip(p).Take(n).ToArray() : p += n
                End If
                If t = &HA5 OrElse t = &HAD Then Return b
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Encoding.GetEncoding(28591)).GetString(b)
            Case &H6A, &H6C ' decimal: max, precision, scale, then sign and magnitude
                Dim esc = d(p + 2)
                n = d(p + 3) : p += 4
                If n = 0 Then Return Nothing
                Dim v As New Decimal(BitConverter.ToInt32(d, p + 1), BitConverter.ToInt32(d, p + 5),
                                     BitConverter.ToInt32(d, p + 9), d(p) = 0, esc)
                p += n : Return v
            Case Else ' INTN, BITN, FLTN, DATETIMEN: max length, then length and value
                n = d(p + 1) : p += 2
                If n = 0 Then Return Nothing
                Dim v As Object
                Select Case t
                    Case &H6D : v = If(n = 4, CDbl(BitConverter.ToSingle(d, p)), BitConverter.ToDouble(d, p))
                    Case &H6F : v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, p)).AddMilliseconds(BitConverter.ToUInt32(d, p + 4) / 0.3)
                    Case Else : v = If(n = 8, BitConverter.ToInt64(d, p), If(n = 4, BitConverter.ToInt32(d, p), If(n = 2, BitConverter.ToInt16(d, p), CInt(d(p)))))
                End Select
                p += n : Return v
        End Select
    End Function

    ' --- tokens ---
    Shared Sub BVar(b As BinaryWriter, s As String)
        b.Write(CByte(s.Length)) : b.Write(s.ToCharArray())
    End Sub

    ''' <summary>Writes a token with a two-byte length (or, with fijo, a four-byte value such as RETURNSTATUS).</summary>
    Sub Tok(tipo As Byte, cuerpo As Action(Of BinaryWriter), Optional fijo As Integer? = Nothing)
        w.Write(tipo)
        If fijo.HasValue Then w.Write(fijo.Value) : Return
        Dim ms As New MemoryStream, b As New BinaryWriter(ms, Encoding.Unicode)
        cuerpo(b) : b.Flush()
        w.Write(CShort(ms.Length)) : w.Write(ms.ToArray())
    End Sub

    Sub EnvCambio(tipo As Byte, nuevo As String, viejo As String)
        Tok(&HE3, Sub(b)
                      b.Write(tipo) : BVar(b, nuevo) : BVar(b, viejo)
                  End Sub)
    End Sub

    Sub Errores(num As Integer, clase As Byte, msg As String)
        Tok(&HAA, Sub(b)
                      b.Write(num) : b.Write(CByte(1)) : b.Write(clase)
                      b.Write(CShort(msg.Length)) : b.Write(msg.ToCharArray())
                      BVar(b, "127.0.0.1") : BVar(b, "") : b.Write(1)
                  End Sub)
    End Sub

    ''' <summary>DONE (FD), DONEPROC (FE) or DONEINPROC (FF): status, current command, row count.</summary>
    Sub Done(tipo As Byte, estado As Integer, cmd As Integer, filas As Long)
        w.Write(tipo) : w.Write(CShort(estado)) : w.Write(CShort(cmd)) : w.Write(filas)
    End Sub

    ''' <summary>COLMETADATA and ROW tokens for a MariaDB result, typed by what MariaDB gives.</summary>
    Sub Filas(r As MySqlDataReader)
        Dim n = r.FieldCount, tipos(n - 1) As Integer, escs(n - 1) As Integer
        Dim sch = r.GetSchemaTable()
        w.Write(CByte(&H81)) : w.Write(CShort(n))
        For i = 0 To n - 1
            ' Every column is reported nullable with user type 0, whatever MariaDB says of it.
            w.Write(0) : w.Write(CShort(1))
            Dim ft = r.GetFieldType(i)
            Select Case Type.GetTypeCode(ft)
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                    tipos(i) = 4 : w.Write(New Byte() {&H26, 4})
                Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    tipos(i) = 8 : w.Write(New Byte() {&H26, 8})
                Case TypeCode.Decimal
                    ' Decimal columns are declared with precision 38 and a scale cut to 0..20 (4
                    ' when MariaDB gives none), not with their own precision.
                    escs(i) = Math.Max(0, Math.Min(20, CInt(If(IsDBNull(sch.Rows(i)("NumericScale")), 4, sch.Rows(i)("NumericScale")))))
                    tipos(i) = 17 : w.Write(New Byte() {&H6A, 17, 38, escs(i)})
                Case TypeCode.Double, TypeCode.Single
                    tipos(i) = 1 : w.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime
                    tipos(i) = 2 : w.Write(New Byte() {&H6F, 8})
                ' Every other type goes out as nvarchar(max), or varbinary(max) for byte arrays,
                ' so the column's own type and length are lost; SQL Server reports them.
                Case Else ' varbinary(max) or nvarchar(max), both sent as PLP
                    tipos(i) = If(ft Is GetType(Byte()), 3, 0)
                    w.Write(CByte(If(tipos(i) = 3, &HA5, &HE7))) : w.Write(CUShort(&HFFFF))
                    If tipos(i) = 0 Then w.Write(Colacion)
            End Select
            BVar(w, r.GetName(i))
        Next
        While r.Read()
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                Dim v = r.GetValue(i)
                If IsDBNull(v) Then
                    If tipos(i) = 0 OrElse tipos(i) = 3 Then w.Write(-1L) Else w.Write(CByte(0))
                    Continue For
                End If
                Select Case tipos(i)
                    Case 4 : w.Write(CByte(4)) : w.Write(Convert.ToInt32(v))
                    Case 8 : w.Write(CByte(8)) : w.Write(Convert.ToInt64(v))
                    Case 1 : w.Write(CByte(8)) : w.Write(Convert.ToDouble(v))
                    Case 17
                        Dim m = Math.Round(Math.Abs(CDec(v)), escs(i))
                        For k = 1 To escs(i) : m *= 10 : Next
                        Dim bits = Decimal.GetBits(Decimal.Truncate(m))
                        w.Write(CByte(17)) : w.Write(CByte(If(CDec(v) < 0, 0, 1)))
                        w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
                    Case 2
                        Dim f As DateTime = v
                        w.Write(CByte(8)) : w.Write((f.Date - New DateTime(1900, 1, 1)).Days)
                        w.Write(CUInt(Math.Min(25919999, Math.Round((f - f.Date).TotalMilliseconds * 0.3))))
                    Case Else
                        Dim b As Byte() = If(tipos(i) = 3, v, Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                        w.Write(CLng(b.Length))
                        If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                        w.Write(0)
                End Select
            Next
        End While
    End Sub
End Class
