' Stand-in (stubs/) de la instancia de SQL Server .\SQLEXPRESS que usa el programa, que no existe en esta
' máquina. Habla la parte de TDS que manda System.Data.SqlClient para el programa: PRELOGIN sin cifrado,
' LOGIN7 (acepta cualquier usuario: no guarda cuentas), lotes SQL, RPC sp_executesql con parámetros y
' begin/commit/rollback del administrador de transacciones. Responde a SQL Browser (UDP 1434) el puerto
' de SQLEXPRESS. Cada catálogo (Initial Catalog) es un archivo SQLite en la carpeta de datos, creado la
' primera vez con el script del esquema de SIGA.
'   mono SqlServer.exe <carpeta de datos> <script del esquema> [puerto TCP, 1433 si falta]
Imports System.Net
Imports System.Net.Sockets
Imports Mono.Data.Sqlite

Module SqlServer

    Private _carpeta As String
    Private _esquema As String
    Private _transacciones As Long = 0

    Sub Main(ByVal args() As String)
        _carpeta = Path.GetFullPath(args(0))
        _esquema = Path.GetFullPath(args(1))
        Dim puerto As Integer = If(args.Length > 2, Integer.Parse(args(2)), 1433)
        Directory.CreateDirectory(_carpeta)
        Dim escucha As New TcpListener(IPAddress.Loopback, puerto)
        escucha.Start()
        Dim hiloNavegador As New Threading.Thread(Sub() Navegador(puerto)) With {.IsBackground = True}
        hiloNavegador.Start()
        Console.WriteLine("SQLEXPRESS (stand-in) en 127.0.0.1:" & puerto)
        Do
            Dim cliente As TcpClient = escucha.AcceptTcpClient()
            Dim hilo As New Threading.Thread(Sub() Atender(cliente)) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Sub

    ' SQL Browser: a "instancia?" (&H03 o &H04 + nombre) contesta &H05, largo y la lista con el puerto tcp.
    Private Sub Navegador(ByVal puerto As Integer)
        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Do
            Dim remoto As New IPEndPoint(IPAddress.Any, 0)
            Dim pedido() As Byte = udp.Receive(remoto)
            If pedido.Length = 0 OrElse (pedido(0) <> 3 AndAlso pedido(0) <> 4) Then Continue Do
            ' Any instance name in the request is ignored: the reply always names SQLEXPRESS with
            ' a fixed version, whereas SQL Browser answers for the instance asked about and
            ' reports its real version.
            Dim texto() As Byte = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName & ";InstanceName;SQLEXPRESS;IsClustered;No;Version;15.0.2000.5;tcp;" & puerto & ";;")
            Dim respuesta As New List(Of Byte) From {5}
            respuesta.AddRange(BitConverter.GetBytes(CUShort(texto.Length)))
            respuesta.AddRange(texto)
            udp.Send(respuesta.ToArray, respuesta.Count, remoto)
        Loop
    End Sub

    Private Sub Atender(ByVal cliente As TcpClient)
        Dim sesion As New Sesion(cliente.GetStream)
        Try
            sesion.Correr()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            sesion.Cerrar()
            cliente.Close()
        End Try
    End Sub

    Friend Function NuevaTransaccion() As Long
        Return Threading.Interlocked.Increment(_transacciones)
    End Function

    Friend Function AbrirCatalogo(ByVal catalogo As String) As SqliteConnection
        ' A catalog with no file in the data folder is created here from the schema script,
        ' whereas SQL Server refuses a login to a database that does not exist.
        Dim archivo As String = Path.Combine(_carpeta, If(catalogo = "", "master", catalogo) & ".db")
        Dim nuevo As Boolean = Not File.Exists(archivo)
        Dim conexion As New SqliteConnection("Data Source=" & archivo & ";Version=3;Default Timeout=30")
        conexion.Open()
        If nuevo Then
            Using crear As SqliteCommand = conexion.CreateCommand()
                crear.CommandText = File.ReadAllText(_esquema)
                crear.ExecuteNonQuery()
            End Using
        End If
        Return conexion
    End Function

End Module

''' <summary>Una conexión TDS: lee mensajes (paquetes hasta EOM) y contesta con tokens.</summary>
Friend Class Sesion

    Private Const Respuesta As Byte = 4
    Private ReadOnly _red As Stream
    Private _base As SqliteConnection
    Private _transaccion As Long = 0
    Private _salida As New MemoryStream
    Private ReadOnly _colacion() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(ByVal red As Stream)
        _red = red
    End Sub

    Public Sub Cerrar()
        If _base IsNot Nothing Then _base.Dispose()
    End Sub

    Public Sub Correr()
        Do
            Dim tipo As Byte
            Dim reinicio As Boolean
            Dim mensaje() As Byte = LeerMensaje(tipo, reinicio)
            ' On a reset flag, only an open transaction is rolled back here; SQL Server also
            ' resets the rest of the session's state.
            If reinicio AndAlso _transaccion <> 0 Then Ejecutar("ROLLBACK") : _transaccion = 0
            Select Case tipo
                Case &H12 : PreLogin()
                Case &H10 : Login(mensaje)
                Case &H1 : Lote(mensaje)
                Case &H3 : Rpc(mensaje)
                Case &HE : Transaccion(mensaje)
                ' Requests are handled one at a time, so nothing is still running when an
                ' attention arrives: nothing is cancelled and only the acknowledging DONE with
                ' status &H20 is sent.
                Case &H6 : Hecho(&HFD, &H20, 0, 0)
                Case Else : Hecho(&HFD, 0, 0, 0)
            End Select
            Enviar()
        Loop
    End Sub

    Private Function LeerMensaje(ByRef tipo As Byte, ByRef reinicio As Boolean) As Byte()
        Dim mensaje As New MemoryStream
        Dim cabecera(7) As Byte
        reinicio = False
        Do
            LeerExacto(cabecera)
            tipo = cabecera(0)
            reinicio = reinicio OrElse (cabecera(1) And &H18) <> 0
            Dim cuerpo((cabecera(2) * 256 + cabecera(3)) - 9) As Byte
            LeerExacto(cuerpo)
            mensaje.Write(cuerpo, 0, cuerpo.Length)
            If (cabecera(1) And 1) <> 0 Then Return mensaje.ToArray
        Loop
    End Function

    Private Sub LeerExacto(ByVal destino() As Byte)
        Dim leidos As Integer = 0
        While leidos < destino.Length
            Dim n As Integer = _red.Read(destino, leidos, destino.Length - leidos)
            If n = 0 Then Throw New EndOfStreamException
            leidos += n
        End While
    End Sub

    ' Manda lo escrito en _salida como respuesta (tipo 4) en paquetes de hasta 4096 bytes.
    Private Sub Enviar()
        Dim datos() As Byte = _salida.ToArray
        Dim desde As Integer = 0
        Dim numero As Byte = 1
        Do
            Dim n As Integer = Math.Min(4088, datos.Length - desde)
            Dim ultimo As Boolean = desde + n >= datos.Length
            _red.Write({Respuesta, CByte(If(ultimo, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, numero, 0}, 0, 8)
            _red.Write(datos, desde, n)
            desde += n
            numero = CByte((numero + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
        _red.Flush()
        _salida = New MemoryStream
    End Sub

#Region "Escritura de tokens"

    Private Sub Escribir(ByVal ParamArray bytes() As Byte)
        _salida.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub U16(ByVal v As Integer)
        Escribir(BitConverter.GetBytes(CUShort(v)))
    End Sub

    Private Sub I32(ByVal v As Integer)
        Escribir(BitConverter.GetBytes(v))
    End Sub

    Private Sub I64(ByVal v As Long)
        Escribir(BitConverter.GetBytes(v))
    End Sub

    Private Sub BVarchar(ByVal s As String)
        Escribir(CByte(s.Length))
        Escribir(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub UsVarchar(ByVal s As String)
        U16(s.Length)
        Escribir(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub Hecho(ByVal token As Byte, ByVal estado As Integer, ByVal comando As Integer, ByVal filas As Long)
        Escribir(token)
        U16(estado)
        U16(comando)
        I64(filas)
    End Sub

    Private Sub CambioEntorno(ByVal tipo As Byte, ByVal nuevo() As Byte, ByVal viejo() As Byte)
        Escribir(&HE3)
        U16(3 + nuevo.Length + viejo.Length)
        ' El nombre de la base (tipo 1) va en caracteres; los demás valores, en bytes.
        Dim unidad As Integer = If(tipo = 1, 2, 1)
        Escribir(tipo, CByte(nuevo.Length \ unidad))
        Escribir(nuevo)
        Escribir(CByte(viejo.Length \ unidad))
        Escribir(viejo)
    End Sub

    Private Sub Errores(ByVal numero As Integer, ByVal texto As String)
        Dim servidor As String = "SQLEXPRESS"
        Escribir(&HAA)
        U16(4 + 1 + 1 + 2 + texto.Length * 2 + 1 + servidor.Length * 2 + 1 + 4)
        I32(numero)
        Escribir(1, CByte(If(numero = 2627, 14, 16)))
        UsVarchar(texto)
        BVarchar(servidor)
        BVarchar("")
        I32(1)
    End Sub

#End Region

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (2 = no soportado), INSTOPT, THREADID, MARS; datos tras el terminador &HFF.
        Dim opciones = {(0, New Byte() {15, 0, 7, &HD0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {0, 0, 0, 0}), (4, New Byte() {0})}
        Dim desplazamiento As Integer = opciones.Length * 5 + 1
        For Each o In opciones
            Escribir(CByte(o.Item1), CByte(desplazamiento >> 8), CByte(desplazamiento And 255), 0, CByte(o.Item2.Length))
            desplazamiento += o.Item2.Length
        Next
        Escribir(&HFF)
        For Each o In opciones
            Escribir(o.Item2)
        Next
    End Sub

    Private Sub Login(ByVal mensaje() As Byte)
        Dim catalogo As String = Encoding.Unicode.GetString(mensaje, BitConverter.ToUInt16(mensaje, 68), BitConverter.ToUInt16(mensaje, 70) * 2)
        _base = AbrirCatalogo(catalogo)
        CambioEntorno(1, EnUnicode(catalogo), EnUnicode("master"))
        CambioEntorno(7, _colacion, New Byte() {})
        Dim programa As String = "Microsoft SQL Server"
        Escribir(&HAD)
        U16(1 + 4 + 1 + programa.Length * 2 + 4)
        Escribir(1, &H74, 0, 0, 4)
        BVarchar(programa)
        Escribir(15, 0, 7, &HD0)
        Hecho(&HFD, 0, 0, 0)
    End Sub

    Private Shared Function EnUnicode(ByVal s As String) As Byte()
        Return Encoding.Unicode.GetBytes(s)
    End Function

    Private Shared Function SaltarEncabezados(ByVal mensaje() As Byte) As Integer
        Return BitConverter.ToInt32(mensaje, 0)
    End Function

    Private Sub Lote(ByVal mensaje() As Byte)
        Dim desde As Integer = SaltarEncabezados(mensaje)
        Consultar(Encoding.Unicode.GetString(mensaje, desde, mensaje.Length - desde), New List(Of KeyValuePair(Of String, Object)), &HFD)
    End Sub

    Private Sub Transaccion(ByVal mensaje() As Byte)
        Dim pedido As Integer = BitConverter.ToUInt16(mensaje, SaltarEncabezados(mensaje))
        Dim actual() As Byte = BitConverter.GetBytes(_transaccion)
        Select Case pedido
            Case 5
                Ejecutar("BEGIN")
                _transaccion = NuevaTransaccion()
                CambioEntorno(8, BitConverter.GetBytes(_transaccion), New Byte() {})
            Case 7, 8
                If _transaccion <> 0 Then Ejecutar(If(pedido = 7, "COMMIT", "ROLLBACK"))
                _transaccion = 0
                CambioEntorno(CByte(If(pedido = 7, 9, 10)), New Byte() {}, actual)
        End Select
        Hecho(&HFD, 0, 0, 0)
    End Sub

    Private Sub Ejecutar(ByVal sql As String)
        Using cmd As SqliteCommand = _base.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' RPC: solo sp_executesql (id 10 o por nombre): sentencia, declaración y los valores con su nombre.
    Private Sub Rpc(ByVal mensaje() As Byte)
        Dim pedido As New Lector(mensaje, SaltarEncabezados(mensaje))
        Dim procedimiento As Integer = pedido.U16()
        ' The procedure id or name is read and dropped, so every RPC runs as sp_executesql, where
        ' SQL Server would run the procedure named. Parameter 1 is the statement, and parameter 2,
        ' the declaration, is not used.
        If procedimiento = &HFFFF Then pedido.U16() Else pedido.Texto(procedimiento)
        pedido.U16()
        Dim valores As New List(Of KeyValuePair(Of String, Object))
        While pedido.Pos < mensaje.Length
            Dim nombre As String = pedido.Texto(pedido.U8())
            pedido.U8()
            valores.Add(New KeyValuePair(Of String, Object)(nombre, pedido.Valor()))
        End While
        Consultar(CStr(valores(0).Value), valores.Skip(2).ToList, &HFF)
        Escribir(&H79)
        I32(0)
        Hecho(&HFE, 0, &HE0, 0)
    End Sub

    Private Sub Consultar(ByVal sql As String, ByVal parametros As List(Of KeyValuePair(Of String, Object)), ByVal token As Byte)
        Try
            Using cmd As SqliteCommand = _base.CreateCommand()
                cmd.CommandText = sql
                For Each par In parametros
                    ' Decimal parameters reach SQLite as Double, so they lose the exact decimal
                    ' precision that SQL Server keeps.
                    cmd.Parameters.AddWithValue(par.Key, If(TypeOf par.Value Is Decimal, CDbl(par.Value), If(par.Value, DBNull.Value)))
                Next
                ' Only text that starts with SELECT returns a result set. A batch that starts
                ' otherwise, such as a WITH query or a DECLARE followed by a SELECT, gets just a
                ' row count, unlike on SQL Server.
                If sql.TrimStart.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                    Using lector As SqliteDataReader = cmd.ExecuteReader()
                        Hecho(token, &H10, &HC1, EnviarFilas(lector))
                    End Using
                Else
                    Hecho(token, &H10, &HC3, cmd.ExecuteNonQuery())
                End If
            End Using
        Catch ex As SqliteException
            ' Any UNIQUE failure, even on a column that is not a key, is reported as error 2627 on
            ' a constraint named PK_ plus the table; SQL Server names the real constraint. Any
            ' SQLite error not matched below goes out as 102 with SQLite's own text.
            If ex.Message.Contains("UNIQUE constraint failed") Then
                Dim tabla As String = ex.Message.Split(":"c).Last.Trim.Split("."c)(0)
                Errores(2627, "Infracción de la restricción PRIMARY KEY 'PK_" & tabla & "'. No se puede insertar una clave duplicada en el objeto 'dbo." & tabla & "'.")
            ElseIf ex.Message.Contains("no such table") Then
                Errores(208, "El nombre de objeto '" & ex.Message.Split(":"c).Last.Trim & "' no es válido.")
            ElseIf ex.Message.Contains("no such column") OrElse ex.Message.Contains("has no column") Then
                Errores(207, "El nombre de columna '" & ex.Message.Split(" "c).Last.Trim & "' no es válido.")
            Else
                Errores(102, ex.Message)
            End If
            Hecho(token, 2, 0, 0)
        End Try
    End Sub

    ' Tipo TDS de cada columna según el tipo declarado en el esquema, o según los valores si no lo tiene.
    Private Function EnviarFilas(ByVal lector As SqliteDataReader) As Long
        Dim filas As New List(Of Object())
        While lector.Read()
            Dim fila(lector.FieldCount - 1) As Object
            For i As Integer = 0 To lector.FieldCount - 1
                Try
                    fila(i) = lector.GetValue(i)
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
                    fila(i) = lector.GetString(i)
                End Try
            Next
            filas.Add(fila)
        End While
        Dim tipos(lector.FieldCount - 1) As String
        Escribir(&H81)
        U16(lector.FieldCount)
        For i As Integer = 0 To lector.FieldCount - 1
            Dim declarado As String = lector.GetDataTypeName(i).ToLowerInvariant
            Dim ejemplo As Object = filas.Select(Function(f) f(i)).FirstOrDefault(Function(v) v IsNot DBNull.Value)
            ' The type is chosen by a substring of the declared name, tested in this order, rather
            ' than sent exactly as SQL Server does. For example, 'nvarchar(50)' contains 'char'
            ' and becomes nvarchar, and 'datetime2' contains 'date' and becomes datetime. With no
            ' declared type, the first non-null value decides.
            tipos(i) = If(declarado.Contains("bigint"), "bigint", If(declarado.Contains("smallint"), "smallint", If(declarado.Contains("int"), "int",
                       If(declarado.Contains("bit"), "bit", If(declarado.Contains("decimal") OrElse declarado.Contains("numeric"), "decimal",
                       If(declarado.Contains("float") OrElse declarado.Contains("real"), "float", If(declarado.Contains("date"), "datetime",
                       If(declarado.Contains("char") OrElse declarado.Contains("text"), "nvarchar",
                       If(TypeOf ejemplo Is Long OrElse TypeOf ejemplo Is Integer, "int", If(TypeOf ejemplo Is Double, "float", "nvarchar"))))))))))
            I32(0)
            U16(1)
            Select Case tipos(i)
                Case "bigint" : Escribir(&H26, 8)
                Case "int" : Escribir(&H26, 4)
                Case "smallint" : Escribir(&H26, 2)
                Case "bit" : Escribir(&H68, 1)
                ' Every decimal column is announced with precision 38 and scale 4, whatever its
                ' declared precision and scale. EscribirValor scales by 10000 to match, so 12.5
                ' goes out as 125000.
                Case "decimal" : Escribir(&H6A, 17, 38, 4)
                Case "float" : Escribir(&H6D, 8)
                Case "datetime" : Escribir(&H6F, 8)
                Case Else
                    Escribir(&HE7)
                    ' Every text column is announced as 8000 bytes with the fixed collation,
                    ' whatever its declared length.
                    U16(8000)
                    Escribir(_colacion)
            End Select
            BVarchar(lector.GetName(i))
        Next
        For Each fila In filas
            Escribir(&HD1)
            For i As Integer = 0 To fila.Length - 1
                EscribirValor(tipos(i), fila(i))
            Next
        Next
        Return filas.Count
    End Function

    Private Sub EscribirValor(ByVal tipo As String, ByVal v As Object)
        If v Is DBNull.Value OrElse v Is Nothing Then
            If tipo = "nvarchar" Then U16(&HFFFF) Else Escribir(0)
            Return
        End If
        Select Case tipo
            Case "bigint" : Escribir(8) : I64(Convert.ToInt64(v))
            Case "int" : Escribir(4) : I32(CInt(Convert.ToInt64(v)))
            Case "smallint" : Escribir(2) : Escribir(BitConverter.GetBytes(CShort(Convert.ToInt64(v))))
            Case "bit" : Escribir(1, CByte(If(Convert.ToBoolean(v), 1, 0)))
            Case "float" : Escribir(8) : Escribir(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case "decimal"
                Dim escalado As Decimal = Decimal.Round(Convert.ToDecimal(v) * 10000D)
                Dim partes() As Integer = Decimal.GetBits(escalado)
                Escribir(17, CByte(If(escalado < 0, 0, 1)))
                I32(partes(0)) : I32(partes(1)) : I32(partes(2)) : I32(0)
            Case "datetime"
                ' Como SQL Server, una cadena vacía en una columna datetime vale 1900-01-01.
                Dim fecha As Date = If(TypeOf v Is Date, CDate(v), If(CStr(v).Trim = "", #1/1/1900#, Date.Parse(CStr(v), Globalization.CultureInfo.InvariantCulture)))
                Escribir(8)
                I32((fecha.Date - #1/1/1900#).Days)
                I32(CInt(Math.Round(fecha.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim texto() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                U16(texto.Length)
                Escribir(texto)
        End Select
    End Sub

End Class

''' <summary>Lee los valores de un pedido RPC: TYPE_INFO y valor de cada parámetro.</summary>
Friend Class Lector

    Private ReadOnly _mensaje() As Byte
    Public Pos As Integer

    Public Sub New(ByVal mensaje() As Byte, ByVal desde As Integer)
        _mensaje = mensaje
        Pos = desde
    End Sub

    Public Function U8() As Integer
        Pos += 1
        Return _mensaje(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(_mensaje, Pos - 2)
    End Function

    Public Function Bytes(ByVal n As Integer) As Byte()
        Pos += n
        Return _mensaje.Skip(Pos - n).Take(n).ToArray
    End Function

    Public Function Texto(ByVal caracteres As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(caracteres * 2))
    End Function

    Public Function Valor() As Object
        Dim tipo As Integer = U8()
        Select Case tipo
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN, BITN, FLTN, DATETIMN, MONEYN, GUID
                U8()
                Dim n As Integer = U8()
                If n = 0 Then Return Nothing
                Dim d() As Byte = Bytes(n)
                Select Case tipo
                    Case &H26 : Return If(n = 1, CLng(d(0)), If(n = 2, CLng(BitConverter.ToInt16(d, 0)), If(n = 4, CLng(BitConverter.ToInt32(d, 0)), BitConverter.ToInt64(d, 0))))
                    Case &H68 : Return d(0) <> 0
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
                    Case &H6F
                        Dim dias As Integer = If(n = 4, BitConverter.ToUInt16(d, 0), BitConverter.ToInt32(d, 0))
                        Dim hora As Double = If(n = 4, BitConverter.ToUInt16(d, 2) * 60000.0, BitConverter.ToUInt32(d, 4) / 0.3)
                        Return #1/1/1900#.AddDays(dias).AddMilliseconds(Math.Round(hora))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(d, 0), (CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4)) / 10000D
                    Case Else : Return New Guid(d).ToString
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                U8()
                U8()
                Dim escala As Integer = U8()
                Dim n As Integer = U8()
                If n = 0 Then Return Nothing
                Dim d() As Byte = Bytes(n)
                Dim magnitud(3) As Integer
                For i As Integer = 0 To Math.Min(3, (n - 1) \ 4) - 1
                    magnitud(i) = BitConverter.ToInt32(d, 1 + i * 4)
                Next
                Return New Decimal(magnitud(0), magnitud(1), magnitud(2), d(0) = 0, CByte(escala))
            Case &H2A, &H28 ' DATETIME2N, DATEN
                Dim escala As Integer = If(tipo = &H2A, U8(), 0)
                Dim n As Integer = U8()
                If n = 0 Then Return Nothing
                Dim d() As Byte = Bytes(n)
                Dim dias As Integer = d(n - 3) Or (d(n - 2) << 8) Or (d(n - 1) << 16)
                Dim unidades As Long = 0
                For i As Integer = n - 4 To 0 Step -1
                    unidades = (unidades << 8) Or d(i)
                Next
                Return New Date(1, 1, 1).AddDays(dias).AddTicks(unidades * CLng(10 ^ (7 - escala)))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' NVARCHAR, VARCHAR, NCHAR, CHAR, VARBINARY, BINARY
                Dim largo As Integer = U16()
                If tipo <> &HA5 AndAlso tipo <> &HAD Then Bytes(5)
                Dim d() As Byte
                If largo = &HFFFF Then
                    Dim total As Long = BitConverter.ToInt64(Bytes(8), 0)
                    If total = -1 Then Return Nothing
                    Dim partes As New List(Of Byte)
                    Do
                        Dim trozo As Integer = BitConverter.ToInt32(Bytes(4), 0)
                        If trozo = 0 Then Exit Do
                        partes.AddRange(Bytes(trozo))
                    Loop
                    d = partes.ToArray
                Else
                    Dim n As Integer = U16()
                    If n = &HFFFF Then Return Nothing
                    d = Bytes(n)
                End If
                If tipo = &HA5 OrElse tipo = &HAD Then Return d
                ' The five collation bytes skipped above are not used: VARCHAR and CHAR are always
                ' decoded as code page 1252, where SQL Server uses the collation that was sent.
                Return If(tipo = &HE7 OrElse tipo = &HEF, Encoding.Unicode.GetString(d), Encoding.GetEncoding(1252).GetString(d))
            Case Else
                Throw New NotSupportedException("Tipo TDS &H" & tipo.ToString("X2"))
        End Select
    End Function

End Class
