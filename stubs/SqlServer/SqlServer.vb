' Stand-in for Microsoft SQL Server holding the BibliotecaDigital database, as ObdeTec reaches it
' through System.Data.SqlClient (Mono's managed TDS 7.4 client). A TcpListener on 127.0.0.1 answers
' PRELOGIN (encryption not supported), LOGIN7, SQL batches, RPC calls (stored procedures by name and
' sp_executesql) and transaction-manager requests, and runs the SQL in a SQLite database
' (Mono.Data.Sqlite) that it builds at start from the T-SQL schema file. Only the T-SQL pieces the
' schema uses are translated: IDENTITY, GETDATE(), SCOPE_IDENTITY(), @@ROWCOUNT and RETURN.
' Usage: SqlServer.exe [port=14330] [schema=BibliotecaDigital.sql]; the database file is written to
' the working directory.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.Data.Sqlite

Module Programa
    Public Procedimientos As New Dictionary(Of String, Procedimiento)(StringComparer.OrdinalIgnoreCase)
    Public CadenaBD As String

    Sub Main(args As String())
        Dim puerto As Integer = If(args.Length > 0, Integer.Parse(args(0)), 14330)
        Dim esquema As String = If(args.Length > 1, args(1), "BibliotecaDigital.sql")
        Dim archivo As String = Path.GetFullPath("BibliotecaDigital.db")
        ' The database file is deleted and rebuilt from the schema at every start, so no rows
        ' survive a restart, unlike SQL Server, which keeps its databases between restarts.
        If File.Exists(archivo) Then File.Delete(archivo)
        CadenaBD = "Data Source=" & archivo
        Using cn As New SqliteConnection(CadenaBD)
            cn.Open()
            For Each lote In Regex.Split(File.ReadAllText(esquema), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Dim m = Regex.Match(SinComentarios(lote), "^\s*CREATE\s+PROC(?:EDURE)?\s+(?:dbo\.)?(\w+)(.*?)\bAS\s+BEGIN\b(.*)\bEND\s*;?\s*$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                If m.Success Then
                    Procedimientos(m.Groups(1).Value) = New Procedimiento With {
                        .Parametros = New HashSet(Of String)(Regex.Matches(m.Groups(2).Value, "@(\w+)").Cast(Of Match).Select(Function(p) p.Groups(1).Value), StringComparer.OrdinalIgnoreCase),
                        .Sentencias = Sentencias(m.Groups(3).Value)}
                Else
                    For Each s In Sentencias(lote)
                        Using cmd As New SqliteCommand(s, cn)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                End If
            Next
        End Using
        Dim oyente As New TcpListener(IPAddress.Loopback, puerto)
        oyente.Start()
        Console.WriteLine("SqlServer: TDS en 127.0.0.1:{0}, {1} procedimientos de {2}", puerto, Procedimientos.Count, esquema)
        Do
            Dim cliente = oyente.AcceptTcpClient()
            Dim hilo As New Thread(Sub() Call New Sesion(cliente).Atender())
            hilo.IsBackground = True
            hilo.Start()
        Loop
    End Sub

    Function SinComentarios(sql As String) As String
        Return Regex.Replace(sql, "--[^\r\n]*", "")
    End Function

    ''' <summary>Translates the T-SQL pieces and splits on ';' outside quotes.</summary>
    Function Sentencias(sql As String) As List(Of String)
        sql = SinComentarios(sql)
        sql = Regex.Replace(sql, "\bINT\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", RegexOptions.IgnoreCase)
        ' changes() counts only rows changed by the latest INSERT, UPDATE or DELETE, so a SELECT
        ' leaves it as it was, whereas in SQL Server a SELECT also sets @@ROWCOUNT.
        sql = Regex.Replace(sql, "@@ROWCOUNT\b", "changes()", RegexOptions.IgnoreCase)
        Dim lista As New List(Of String), actual As New StringBuilder, comillas As Boolean
        For Each c In sql
            If c = "'"c Then comillas = Not comillas
            If c = ";"c AndAlso Not comillas Then
                lista.Add(actual.ToString())
                actual.Clear()
            Else
                actual.Append(c)
            End If
        Next
        lista.Add(actual.ToString())
        Return lista.Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
    End Function
End Module

Class Procedimiento
    Public Parametros As HashSet(Of String)
    Public Sentencias As List(Of String)
End Class

''' <summary>One client connection: its own SQLite connection and transaction state.</summary>
Class Sesion
    Private Shared ReadOnly Colacion As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared contador As Long
    Private ReadOnly red As NetworkStream
    Private ReadOnly bd As SqliteConnection
    Private ReadOnly salida As New MemoryStream
    Private ReadOnly w As New BinaryWriter(salida)
    Private ReadOnly spid As Integer
    Private tamano As Integer = 4096
    Private transaccion As Long

    Sub New(cliente As TcpClient)
        red = cliente.GetStream()
        bd = New SqliteConnection(CadenaBD)
        bd.Open()
        Lite("PRAGMA busy_timeout = 10000")
        spid = 51 + CInt(Interlocked.Increment(contador) Mod 1000)
    End Sub

    Sub Atender()
        Try
            Do
                Dim tipo, estado As Byte
                Dim datos = Leer(tipo, estado)
                If datos Is Nothing Then Exit Do
                Try
                    If (estado And &H8) <> 0 AndAlso transaccion <> 0 Then Rollback()
                    If (estado And &H18) <> 0 Then EnvBin(18, {}, {})
                    Select Case tipo
                        Case &H12 : PreLogin()
                        Case &H10 : Login(datos)
                        Case 1 : Lote(datos)
                        Case 3 : Rpc(datos)
                        Case &HE : PeticionTransaccion(datos)
                        Case 6 : Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New NotSupportedException("Tipo de paquete TDS no soportado: " & tipo)
                    End Select
                Catch ex As Exception
                    Console.WriteLine("SqlServer: " & ex.Message)
                    ' Every failure goes out as error number 50000, severity 16, whereas SQL
                    ' Server gives each error its own number, so client code that tests
                    ' SqlException.Number sees 50000 for all of them here.
                    Err(50000, ex.Message)
                    Done(If(tipo = 3, &HFE, &HFD), 2, 0, 0)
                End Try
                Enviar()
            Loop
        Catch ex As IOException
        Finally
            bd.Dispose()
            red.Dispose()
        End Try
    End Sub

    Private Function Leer(ByRef tipo As Byte, ByRef estado As Byte) As Byte()
        Dim datos As New MemoryStream, cab(7) As Byte, primero As Boolean = True
        Do
            If Not LeerExacto(cab) Then Return Nothing
            If primero Then tipo = cab(0) : estado = cab(1) : primero = False
            Dim cuerpo(((CInt(cab(2)) << 8) Or cab(3)) - 9) As Byte
            If Not LeerExacto(cuerpo) Then Return Nothing
            datos.Write(cuerpo, 0, cuerpo.Length)
            If (cab(1) And 1) <> 0 Then Return datos.ToArray()
        Loop
    End Function

    Private Function LeerExacto(b As Byte()) As Boolean
        Dim pos As Integer = 0
        While pos < b.Length
            Dim n = red.Read(b, pos, b.Length - pos)
            If n <= 0 Then Return False
            pos += n
        End While
        Return True
    End Function

    ''' <summary>Sends what was written as tabular-result packets of the negotiated size.</summary>
    Private Sub Enviar()
        w.Flush()
        Dim datos = salida.ToArray(), pos As Integer = 0, id As Integer = 1
        salida.SetLength(0)
        Do
            Dim n = Math.Min(tamano - 8, datos.Length - pos)
            Dim paquete(n + 7) As Byte
            paquete(0) = 4
            paquete(1) = CByte(If(pos + n >= datos.Length, 1, 0))
            paquete(2) = CByte((n + 8) >> 8) : paquete(3) = CByte((n + 8) And 255)
            paquete(4) = CByte(spid >> 8) : paquete(5) = CByte(spid And 255)
            paquete(6) = CByte(id And 255)
            Buffer.BlockCopy(datos, pos, paquete, 8, n)
            red.Write(paquete, 0, paquete.Length)
            pos += n : id += 1
        Loop While pos < datos.Length
    End Sub

    Private Sub PreLogin()
        ' Options VERSION, ENCRYPTION, INSTOPT, THREADID, MARS (offsets big-endian), then the data:
        ' version 12.0.2000, encryption 2 = not supported, no instance, thread 0, no MARS.
        w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                            12, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
    End Sub

    Private Sub Login(d As Byte())
        ' Only the packet size and database name are read from LOGIN7, so user name and password
        ' are never checked and any database name is accepted as is, unlike SQL Server, which
        ' rejects bad credentials and unknown databases.
        Dim pedido = BitConverter.ToInt32(d, 8)
        Dim base = Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, 68), BitConverter.ToUInt16(d, 70) * 2)
        EnvTexto(1, If(base = "", "BibliotecaDigital", base), "master")
        EnvBin(7, Colacion, {})
        Dim prog = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + prog.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) ' interface T-SQL, TDS 7.4
        BVarchar(prog)
        w.Write(New Byte() {12, 0, 7, &HD0})
        If pedido >= 512 AndAlso pedido <= 32767 Then tamano = pedido
        EnvTexto(4, tamano.ToString(Inv), "4096")
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub Lote(d As Byte())
        Dim inicio = BitConverter.ToInt32(d, 0) ' ALL_HEADERS
        Dim retorno As Integer
        Dim ok = Ejecutar(Sentencias(Encoding.Unicode.GetString(d, inicio, d.Length - inicio)), Nothing, &HFD, retorno)
        Done(&HFD, If(ok, 0, 2), 0, 0)
    End Sub

    Private Sub Rpc(d As Byte())
        Dim r As New BinaryReader(New MemoryStream(d))
        r.BaseStream.Position = r.ReadInt32() ' ALL_HEADERS
        Dim largo = r.ReadUInt16()
        ' A procedure sent by ID is named only when the ID is 10 (sp_executesql); any other ID,
        ' such as sp_prepare's, becomes "?" and fails as an unknown procedure, though SQL Server
        ' runs those.
        Dim nombre = If(largo = &HFFFF, If(r.ReadUInt16() = 10, "sp_executesql", "?"), Texto(r, largo))
        nombre = Regex.Replace(nombre, "^(\[?dbo\]?\.)|[\[\]]", "", RegexOptions.IgnoreCase)
        r.ReadUInt16() ' option flags
        Dim nombres As New List(Of String), valores As New List(Of Object)
        While r.BaseStream.Position < d.Length
            Dim nombreParametro = Texto(r, r.ReadByte()).TrimStart("@"c)
            Dim omitido = (r.ReadByte() And 2) <> 0 ' status: default value, i.e. not supplied
            Dim dato = Valor(r)
            If Not omitido Then nombres.Add(nombreParametro) : valores.Add(dato)
        End While
        Dim parametros As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim sentencias As List(Of String)
        If nombre.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ' The second value, the parameter declaration list, is skipped, so declared types are
            ' never checked and each value is bound as it was sent.
            sentencias = Programa.Sentencias(CStr(valores(0)))
            For i = 2 To nombres.Count - 1
                parametros(nombres(i)) = valores(i)
            Next
        Else
            Dim proc As Procedimiento = Nothing
            If Not Procedimientos.TryGetValue(nombre, proc) Then Throw New Exception("Could not find stored procedure '" & nombre & "'.")
            For i = 0 To nombres.Count - 1
                If Not proc.Parametros.Contains(nombres(i)) Then Throw New Exception("Procedure or function " & nombre & " has too many arguments specified.")
                parametros(nombres(i)) = valores(i)
            Next
            Dim falta = proc.Parametros.FirstOrDefault(Function(p) Not parametros.ContainsKey(p))
            If falta IsNot Nothing Then Throw New Exception("Procedure or function '" & nombre & "' expects parameter '@" & falta & "', which was not supplied.")
            sentencias = proc.Sentencias
        End If
        Dim retorno As Integer
        Dim ok = Ejecutar(sentencias, parametros, &HFF, retorno)
        If ok Then w.Write(CByte(&H79)) : w.Write(retorno) ' RETURNSTATUS
        Done(&HFE, If(ok, 0, 2), 0, 0)
    End Sub

    Private Shared Function Texto(r As BinaryReader, caracteres As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(caracteres * 2))
    End Function

    ''' <summary>Reads one RPC parameter (TYPE_INFO and value) into what SQLite binds.</summary>
    Private Shared Function Valor(r As BinaryReader) As Object
        Dim tipo = r.ReadByte()
        Select Case tipo
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim maximo = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim cod As Encoding = If(tipo >= &HE7, Encoding.Unicode, Encoding.GetEncoding(1252))
                If maximo = &HFFFF Then ' PLP: total length, then chunks up to a zero terminator
                    If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                    Dim partes As New MemoryStream
                    Do
                        Dim n = r.ReadInt32()
                        If n = 0 Then Exit Do
                        partes.Write(r.ReadBytes(n), 0, n)
                    Loop
                    Return cod.GetString(partes.ToArray())
                End If
                Dim largo = r.ReadUInt16()
                Return If(largo = &HFFFF, DBNull.Value, CObj(cod.GetString(r.ReadBytes(largo))))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadBytes(2) ' max length, precision
                Dim escala = r.ReadByte(), largo = r.ReadByte()
                If largo = 0 Then Return DBNull.Value
                Dim negativo = r.ReadByte() = 0
                Dim b(15) As Byte
                r.Read(b, 0, largo - 1)
                Return CDbl(New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), negativo, escala))
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim largo = r.ReadByte()
                If largo = 0 Then Return DBNull.Value
                Dim b = r.ReadBytes(largo)
                Select Case tipo
                    Case &H26 : Return If(largo = 8, BitConverter.ToInt64(b, 0), If(largo = 4, BitConverter.ToInt32(b, 0), If(largo = 2, BitConverter.ToInt16(b, 0), b(0))))
                    Case &H68 : Return CLng(b(0))
                    Case &H6D : Return If(largo = 8, BitConverter.ToDouble(b, 0), BitConverter.ToSingle(b, 0))
                    Case Else
                        Dim f = If(largo = 8, New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)),
                                   New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)))
                        Return f.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
                End Select
        End Select
        Throw New NotSupportedException("Tipo de parámetro TDS no soportado: " & tipo)
    End Function

    Private Sub PeticionTransaccion(d As Byte())
        Select Case BitConverter.ToUInt16(d, BitConverter.ToInt32(d, 0))
            Case 5 ' begin
                Lite("BEGIN")
                transaccion = Interlocked.Increment(contador)
                EnvBin(8, BitConverter.GetBytes(transaccion), {})
            Case 7 ' commit
                Lite("COMMIT")
                EnvBin(9, {}, BitConverter.GetBytes(transaccion))
                transaccion = 0
            Case 8 ' rollback
                Rollback()
            Case Else
                Throw New NotSupportedException("Petición de transacción no soportada")
        End Select
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub Rollback()
        Try
            Lite("ROLLBACK")
        Catch ex As SqliteException ' nothing left to undo
        End Try
        EnvBin(10, {}, BitConverter.GetBytes(transaccion))
        transaccion = 0
    End Sub

    Private Sub Lite(sql As String)
        Using cmd As New SqliteCommand(sql, bd)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the statements as one unit (a savepoint), answering each with its rows and a DONE (or
    ''' DONEINPROC) token. RETURN ends the run with its value. A failure undoes the unit and answers
    ''' with an ERROR token.
    ''' </summary>
    Private Function Ejecutar(sentencias As List(Of String), parametros As Dictionary(Of String, Object), token As Byte, ByRef retorno As Integer) As Boolean
        ' All the statements share one savepoint, so a failure in any of them also undoes the
        ' earlier ones, while SQL Server by default undoes only the failing statement for most
        ' errors and carries on unless XACT_ABORT is on.
        Lite("SAVEPOINT tds")
        w.Flush()
        Dim marca = salida.Length
        Try
            For Each s In sentencias
                w.Flush()
                marca = salida.Length
                Dim ret = Regex.Match(s, "^RETURN\b(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                If ret.Success AndAlso ret.Groups(1).Value.Trim() = "" Then Exit For
                Using cmd As New SqliteCommand(If(ret.Success, "SELECT " & ret.Groups(1).Value, s), bd)
                    For Each nombre In Regex.Matches(cmd.CommandText, "@(\w+)").Cast(Of Match).Select(Function(x) x.Groups(1).Value).Distinct(StringComparer.OrdinalIgnoreCase)
                        Dim v As Object = Nothing
                        If parametros Is Nothing OrElse Not parametros.TryGetValue(nombre, v) Then Throw New Exception("Must declare the scalar variable ""@" & nombre & """.")
                        cmd.Parameters.Add(New SqliteParameter("@" & nombre, If(v, DBNull.Value)))
                    Next
                    If ret.Success Then
                        retorno = Convert.ToInt32(cmd.ExecuteScalar())
                        Exit For
                    End If
                    Using rd = cmd.ExecuteReader()
                        If rd.FieldCount > 0 Then
                            Done(token, &H11, &HC1, Filas(rd))
                        ElseIf rd.RecordsAffected >= 0 Then
                            Done(token, &H11, &HC5, rd.RecordsAffected)
                        Else
                            Done(token, 1, 0, 0)
                        End If
                    End Using
                End Using
            Next
            Lite("RELEASE tds")
            Return True
        Catch ex As Exception
            w.Flush()
            salida.SetLength(marca)
            Lite("ROLLBACK TO tds")
            Lite("RELEASE tds")
            Dim mensaje = ex.Message.Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Last() ' past "SQLite error"
            Console.WriteLine("SqlServer: " & mensaje)
            Err(50000, mensaje)
            Return False
        End Try
    End Function

    ''' <summary>COLMETADATA and ROW tokens for a result; returns the row count.</summary>
    Private Function Filas(rd As SqliteDataReader) As Integer
        Dim n = rd.FieldCount
        Dim lista As New List(Of Object())
        While rd.Read()
            Dim fila(n - 1) As Object
            For i = 0 To n - 1
                fila(i) = rd.GetValue(i)
            Next
            lista.Add(fila)
        End While
        Dim clases(n - 1) As String
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i = 0 To n - 1
            Dim k = i
            clases(i) = Clase(rd.GetDataTypeName(i), lista.Select(Function(f) f(k)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList())
            w.Write(0) ' user type
            w.Write(CUShort(1)) ' nullable
            Select Case clases(i)(0)
                Case "T"c : w.Write(CByte(&HE7)) : w.Write(CUShort(Math.Min(4000, Integer.Parse(clases(i).Substring(1))) * 2)) : w.Write(Colacion)
                Case "I"c : w.Write(New Byte() {&H26, 4})
                Case "L"c : w.Write(New Byte() {&H26, 8})
                Case "B"c : w.Write(New Byte() {&H68, 1})
                Case "R"c : w.Write(New Byte() {&H6D, 8})
                Case "F"c : w.Write(New Byte() {&H6F, 8})
                Case "D"c
                    Dim ps = clases(i).Substring(1).Split(","c)
                    w.Write(New Byte() {&H6C, 17, Byte.Parse(ps(0)), Byte.Parse(ps(1))})
            End Select
            BVarchar(rd.GetName(i))
        Next
        For Each fila In lista
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                Escribir(clases(i), fila(i))
            Next
        Next
        Return lista.Count
    End Function

    ''' <summary>The TDS type for a column: from its declared type, else from its values.</summary>
    Private Shared Function Clase(declarado As String, valores As List(Of Object)) As String
        Dim d = If(declarado, "").ToUpperInvariant()
        Dim m = Regex.Match(d, "\((\d+)(?:\s*,\s*(\d+))?\)")
        If d.Contains("CHAR") OrElse d.Contains("TEXT") Then Return "T" & If(m.Success, m.Groups(1).Value, "4000")
        If d.Contains("BIGINT") Then Return "L"
        ' An INT column goes out as int only when every returned value fits in 32 bits, else as
        ' bigint, so its type can change from one result to the next, whereas SQL Server reports
        ' the declared type.
        If d.Contains("INT") Then Return If(valores.All(Function(v) Convert.ToInt64(v) = CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, Convert.ToInt64(v))))), "I", "L")
        If d.Contains("BIT") OrElse d.Contains("BOOL") Then Return "B"
        ' Every declared type containing DATE, such as date, datetime2 or smalldatetime, goes out
        ' as datetime, so values are cut to datetime's 1/300-second steps, unlike SQL Server,
        ' which keeps each type.
        If d.Contains("DATE") Then Return "F"
        If d.Contains("DEC") OrElse d.Contains("NUMERIC") Then Return "D" & If(m.Success, m.Groups(1).Value & "," & If(m.Groups(2).Success, m.Groups(2).Value, "0"), "38,10")
        If d.Contains("FLOA") OrElse d.Contains("REAL") OrElse d.Contains("DOUB") Then Return "R"
        Dim primero = valores.FirstOrDefault()
        If TypeOf primero Is Long OrElse TypeOf primero Is Integer Then Return Clase("INT", valores)
        If TypeOf primero Is Double Then Return "R"
        If TypeOf primero Is Decimal Then Return "D38,10"
        If TypeOf primero Is DateTime Then Return "F"
        If TypeOf primero Is Boolean Then Return "B"
        Return "T4000"
    End Function

    Private Sub Escribir(clase As String, v As Object)
        Dim nulo = v Is Nothing OrElse IsDBNull(v)
        Select Case clase(0)
            Case "T"c
                If nulo Then
                    w.Write(UShort.MaxValue)
                Else
                    Dim b = Encoding.Unicode.GetBytes(Convert.ToString(v, Inv))
                    w.Write(CUShort(b.Length)) : w.Write(b)
                End If
            Case "D"c
                If nulo Then w.Write(CByte(0)) : Return
                Dim escala = Integer.Parse(clase.Split(","c)(1))
                Dim valor = Math.Round(Convert.ToDecimal(v, Inv), escala)
                Dim entero = Math.Abs(valor)
                For k = 1 To escala
                    entero *= 10
                Next
                Dim bits = Decimal.GetBits(Decimal.Truncate(entero))
                w.Write(CByte(17)) : w.Write(CByte(If(valor < 0, 0, 1)))
                w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
            Case Else
                If nulo Then w.Write(CByte(0)) : Return
                Select Case clase(0)
                    Case "I"c : w.Write(CByte(4)) : w.Write(Convert.ToInt32(v, Inv))
                    Case "L"c : w.Write(CByte(8)) : w.Write(Convert.ToInt64(v, Inv))
                    Case "B"c : w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v, Inv), 1, 0)))
                    Case "R"c : w.Write(CByte(8)) : w.Write(Convert.ToDouble(v, Inv))
                    Case "F"c
                        Dim f = If(TypeOf v Is DateTime, CDate(v), DateTime.Parse(CStr(v), Inv))
                        w.Write(CByte(8)) : w.Write((f.Date - New DateTime(1900, 1, 1)).Days)
                        w.Write(CInt(Math.Min(25919999, Math.Round(f.TimeOfDay.TotalMilliseconds * 0.3))))
                End Select
        End Select
    End Sub

    Private Sub BVarchar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub Done(token As Byte, estado As Integer, comando As Integer, filas As Long)
        w.Write(token) : w.Write(CUShort(estado)) : w.Write(CUShort(comando)) : w.Write(filas)
    End Sub

    Private Sub EnvTexto(tipo As Byte, nuevo As String, viejo As String)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + (nuevo.Length + viejo.Length) * 2)) : w.Write(tipo)
        BVarchar(nuevo) : BVarchar(viejo)
    End Sub

    Private Sub EnvBin(tipo As Byte, nuevo As Byte(), viejo As Byte())
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + nuevo.Length + viejo.Length)) : w.Write(tipo)
        w.Write(CByte(nuevo.Length)) : w.Write(nuevo) : w.Write(CByte(viejo.Length)) : w.Write(viejo)
    End Sub

    Private Sub Err(numero As Integer, mensaje As String)
        Dim servidor = "SqlServer"
        w.Write(CByte(&HAA)) : w.Write(CUShort(14 + (mensaje.Length + servidor.Length) * 2))
        w.Write(numero) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(mensaje.Length)) : w.Write(Encoding.Unicode.GetBytes(mensaje))
        BVarchar(servidor) : BVarchar("") : w.Write(1)
    End Sub
End Class
