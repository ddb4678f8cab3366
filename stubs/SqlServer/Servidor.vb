' Stand-in for Microsoft SQL Server: listens on 127.0.0.1, speaks the TDS 7.4 messages that Mono's
' SqlClient sends and hands each statement, rewritten by Traductor, to PostgreSQL (one PostgreSQL
' connection per client connection, in the database named by the login's catalog).
' Usage: SqlServer <port> <PostgreSQL connection string without Database>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Module Servidor
    Sub Main(ByVal args As String())
        Dim escucha As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        escucha.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim sesion As New Sesion(escucha.AcceptTcpClient(), args(1))
            Call New Threading.Thread(AddressOf sesion.Atender).Start()
        Loop
    End Sub
End Module

Public Class Sesion
    Private ReadOnly Cliente As TcpClient
    Private ReadOnly Flujo As NetworkStream
    Private ReadOnly CadenaPostgres As String
    Private Pg As NpgsqlConnection
    Private Transaccion As NpgsqlTransaction
    Private NumeroTransaccion As Long

    Public Sub New(ByVal cliente As TcpClient, ByVal cadena_postgres As String)
        Me.Cliente = cliente
        cliente.NoDelay = True
        Flujo = cliente.GetStream()
        CadenaPostgres = cadena_postgres
    End Sub

    Public Sub Atender()
        Try
            Do
                Dim tipo As Byte, estado As Byte
                Dim datos() As Byte = LeerMensaje(tipo, estado)
                If datos Is Nothing Then Exit Do
                If (estado And &H8) <> 0 Then Reiniciar()
                Select Case tipo
                    Case &H12 : Enviar(RespuestaPrelogin())
                    Case &H10 : Enviar(Login(datos))
                    Case &H1
                        Dim inicio As Integer = SaltarCabeceras(datos)
                        Enviar(Ejecutar(Encoding.Unicode.GetString(datos, inicio, datos.Length - inicio), New List(Of Object())))
                    Case &H3 : Enviar(Rpc(datos))
                    Case &HE : Enviar(GestorTransacciones(datos))
                End Select
            Loop
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            Reiniciar()
            If Pg IsNot Nothing Then Pg.Dispose()
            Cliente.Close()
        End Try
    End Sub

    Private Sub Reiniciar()
        If Transaccion IsNot Nothing Then
            Try
                Transaccion.Rollback()
            Catch
            End Try
            Transaccion = Nothing
        End If
    End Sub

    Private Function LeerMensaje(ByRef tipo As Byte, ByRef estado As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Dim primero As Boolean = True
        Do
            Dim cabecera() As Byte = LeerBytes(8)
            If cabecera Is Nothing Then Return Nothing
            If primero Then tipo = cabecera(0) : estado = cabecera(1)
            primero = False
            Dim cuerpo() As Byte = LeerBytes(cabecera(2) * 256 + cabecera(3) - 8)
            If cuerpo Is Nothing Then Return Nothing
            mensaje.Write(cuerpo, 0, cuerpo.Length)
            If (cabecera(1) And 1) <> 0 Then Return mensaje.ToArray()
        Loop
    End Function

    Private Function LeerBytes(ByVal cantidad As Integer) As Byte()
        Dim buffer(cantidad - 1) As Byte
        Dim leidos As Integer = 0
        While leidos < cantidad
            Dim n As Integer = Flujo.Read(buffer, leidos, cantidad - leidos)
            If n = 0 Then Return Nothing
            leidos += n
        End While
        Return buffer
    End Function

    Private Sub Enviar(ByVal respuesta As MemoryStream)
        Dim datos() As Byte = respuesta.ToArray()
        Dim salida As New MemoryStream
        Dim posicion As Integer = 0, paquete As Byte = 1
        Do
            Dim largo As Integer = Math.Min(4088, datos.Length - posicion)
            Dim ultimo As Boolean = posicion + largo >= datos.Length
            Dim cabecera() As Byte = {4, CByte(If(ultimo, 1, 0)), CByte((largo + 8) >> 8), CByte((largo + 8) And 255), 0, 0, paquete, 0}
            salida.Write(cabecera, 0, 8)
            salida.Write(datos, posicion, largo)
            posicion += largo
            paquete = CByte((paquete + 1) And 255)
            If ultimo Then Exit Do
        Loop
        salida.WriteTo(Flujo)
    End Sub

    Private Shared Function SaltarCabeceras(ByVal datos() As Byte) As Integer
        Return BitConverter.ToInt32(datos, 0)
    End Function

#Region "Log-in"
    Private Shared Function RespuestaPrelogin() As MemoryStream
        Dim r As New MemoryStream
        Dim opciones(,) As Integer = {{0, 26, 6}, {1, 32, 1}, {2, 33, 1}, {3, 34, 0}, {4, 34, 1}}
        For i As Integer = 0 To 4
            r.Write({CByte(opciones(i, 0)), 0, CByte(opciones(i, 1)), 0, CByte(opciones(i, 2))}, 0, 5)
        Next
        r.WriteByte(&HFF)
        r.Write({12, 0, 7, &HD0, 0, 0, 2, 0, 0}, 0, 9)
        Return r
    End Function

    ''' <summary>
    ''' Accepts any login. Only the catalog is read, never the user name or password, unlike SQL
    ''' Server, which rejects credentials it cannot verify.
    ''' </summary>
    Private Function Login(ByVal datos() As Byte) As MemoryStream
        Dim catalogo As String = Encoding.Unicode.GetString(datos, BitConverter.ToUInt16(datos, 68), BitConverter.ToUInt16(datos, 70) * 2)
        Pg = New NpgsqlConnection(CadenaPostgres & ";Database=" & catalogo.ToLowerInvariant())
        Pg.Open()
        Using cmd As New NpgsqlCommand("SET DateStyle = 'ISO, DMY'", Pg)
            cmd.ExecuteNonQuery()
        End Using
        Dim r As New MemoryStream, w As New BinaryWriter(r)
        EscribirEnvChange(w, 7, {9, 4, &HD0, 0, &H34}, {})
        Dim programa As String = "SqlServer stand-in"
        w.Write(CByte(&HAD)) : w.Write(CUShort(1 + 4 + 1 + programa.Length * 2 + 4))
        w.Write(New Byte() {1, &H74, 0, 0, 4})
        EscribirBVarchar(w, programa)
        w.Write(New Byte() {12, 0, 7, &HD0})
        EscribirDone(w, 0, 0, 0)
        Return r
    End Function
#End Region

#Region "Transacciones"
    Private Function GestorTransacciones(ByVal datos() As Byte) As MemoryStream
        Dim tipo As Integer = BitConverter.ToUInt16(datos, SaltarCabeceras(datos))
        Dim r As New MemoryStream, w As New BinaryWriter(r)
        Dim descriptor() As Byte = BitConverter.GetBytes(NumeroTransaccion)
        ' Only begin, commit and rollback are told apart. A begin ignores the requested isolation
        ' level, and with a transaction open any request other than commit rolls back. SQL Server,
        ' by contrast, also honours isolation levels and savepoints.
        If tipo = 5 Then
            Transaccion = Pg.BeginTransaction()
            NumeroTransaccion += 1
            descriptor = BitConverter.GetBytes(NumeroTransaccion)
            EscribirEnvChange(w, 8, descriptor, {})
        ElseIf Transaccion IsNot Nothing Then
            If tipo = 7 Then Transaccion.Commit() Else Transaccion.Rollback()
            Transaccion = Nothing
            EscribirEnvChange(w, CByte(If(tipo = 7, 9, 10)), {}, descriptor)
        End If
        EscribirDone(w, 0, 0, 0)
        Return r
    End Function
#End Region

#Region "RPC sp_executesql"
    ''' <summary>
    ''' Runs every RPC as sp_executesql. The procedure name or number is skipped, the first
    ''' parameter is taken as the statement, and the second (the declarations) is dropped, whereas
    ''' SQL Server runs whichever procedure the request names.
    ''' </summary>
    Private Function Rpc(ByVal datos() As Byte) As MemoryStream
        Dim p As Integer = SaltarCabeceras(datos)
        p += If(BitConverter.ToUInt16(datos, p) = &HFFFF, 4, 2 + BitConverter.ToUInt16(datos, p) * 2)
        p += 2
        Dim parametros As New List(Of Object())
        While p < datos.Length
            Dim nombre As String = Encoding.Unicode.GetString(datos, p + 1, datos(p) * 2)
            p += 1 + datos(p) * 2 + 1
            parametros.Add({nombre, LeerValor(datos, p)})
        End While
        Return Ejecutar(CStr(parametros(0)(1)), parametros.Skip(2).ToList())
    End Function

    ' The parameter values src sends: String (NVARCHAR, PLP past 4000 characters; NTEXT for a long
    ' statement), Long and Integer (INTN), Decimal (NUMERICN).
    Private Shared Function LeerValor(ByVal d() As Byte, ByRef p As Integer) As Object
        Dim tipo As Byte = d(p)
        p += 1
        Select Case tipo
            Case &HE7
                Dim maximo As Integer = BitConverter.ToUInt16(d, p)
                p += 7
                Dim texto As New MemoryStream
                If maximo = &HFFFF Then
                    Dim total As ULong = BitConverter.ToUInt64(d, p)
                    p += 8
                    If total = ULong.MaxValue Then Return DBNull.Value
                    Do
                        Dim trozo As Integer = BitConverter.ToInt32(d, p)
                        p += 4
                        If trozo = 0 Then Exit Do
                        texto.Write(d, p, trozo)
                        p += trozo
                    Loop
                Else
                    Dim largo As Integer = BitConverter.ToUInt16(d, p)
                    p += 2
                    If largo = &HFFFF Then Return DBNull.Value
                    texto.Write(d, p, largo)
                    p += largo
                End If
                Return Encoding.Unicode.GetString(texto.ToArray())
            Case &H63
                p += 9
                Dim largo As Integer = BitConverter.ToInt32(d, p)
                p += 4 + largo
                Return Encoding.Unicode.GetString(d, p - largo, largo)
            Case &H26
                Dim largo As Integer = d(p + 1)
                p += 2 + largo
                If largo = 0 Then Return DBNull.Value
                Return If(largo = 8, BitConverter.ToInt64(d, p - 8), CLng(BitConverter.ToInt32(d, p - 4)))
            Case &H6C
                Dim escala As Integer = d(p + 2)
                Dim largo As Integer = d(p + 3)
                p += 4 + largo
                If largo = 0 Then Return DBNull.Value
                Dim magnitud As New BigInteger(d.Skip(p - largo + 1).Take(largo - 1).Concat({CByte(0)}).ToArray())
                Dim valor As Decimal = CDec(magnitud) / CDec(BigInteger.Pow(10, escala))
                Return If(d(p - largo) = 1, valor, -valor)
        End Select
        ' Any other parameter type throws, which ends the whole session through Atender's Catch,
        ' whereas SQL Server accepts every TDS parameter type.
        Throw New NotSupportedException("parameter type 0x" & tipo.ToString("X2"))
    End Function
#End Region

#Region "Ejecución"
    Private Function Ejecutar(ByVal sql As String, ByVal parametros As List(Of Object())) As MemoryStream
        Dim r As New MemoryStream, w As New BinaryWriter(r)
        Try
            Dim usados As New List(Of Object())
            Dim texto As String = Traductor.Traducir(sql, parametros, usados)
            Using cmd As New NpgsqlCommand(texto, Pg)
                For Each parametro As Object() In usados
                    Dim valor As Object = parametro(1)
                    cmd.Parameters.Add(If(TypeOf valor Is String, New NpgsqlParameter With {.Value = valor, .NpgsqlDbType = NpgsqlDbType.Unknown}, New NpgsqlParameter With {.Value = valor}))
                Next
                Dim conjuntos As Integer = 0
                Using lector As NpgsqlDataReader = cmd.ExecuteReader()
                    Do
                        If lector.FieldCount > 0 Then
                            EscribirResultado(w, lector)
                            conjuntos += 1
                        End If
                    Loop While lector.NextResult()
                    Dim comando As Integer = Comandos.IndexOf(sql.TrimStart().Split(" "c, "("c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)(0).ToUpperInvariant())
                    EscribirDone(w, If(conjuntos > 0, 0, &H10), If(comando < 0, 0, &HC1 + comando), Math.Max(lector.RecordsAffected, 0))
                End Using
            End Using
        Catch ex As Exception
            r.SetLength(0)
            Dim mensaje As String = If(TypeOf ex Is PostgresException, CType(ex, PostgresException).MessageText, ex.Message)
            Dim error_ As New MemoryStream, e As New BinaryWriter(error_)
            ' Every failure is reported as error 50000, state 1, severity 16, with PostgreSQL's
            ' message text, instead of SQL Server's own error number for that failure.
            e.Write(50000) : e.Write(CByte(1)) : e.Write(CByte(16))
            e.Write(CUShort(mensaje.Length)) : e.Write(Encoding.Unicode.GetBytes(mensaje))
            EscribirBVarchar(e, "SqlServer stand-in") : e.Write(CByte(0)) : e.Write(1)
            w.Write(CByte(&HAA)) : w.Write(CUShort(error_.Length)) : w.Write(error_.ToArray())
            EscribirDone(w, 2, 0, 0)
        End Try
        Return r
    End Function

    ' SQL Server's DONE command numbers: SELECT = 0xC1, INSERT = 0xC3, DELETE = 0xC4, UPDATE = 0xC5.
    Private Shared ReadOnly Comandos As New List(Of String) From {"SELECT", "?", "INSERT", "DELETE", "UPDATE"}

    Private Shared Sub EscribirResultado(ByVal w As BinaryWriter, ByVal lector As NpgsqlDataReader)
        Dim filas As New List(Of Object())
        While lector.Read()
            Dim fila(lector.FieldCount - 1) As Object
            lector.GetValues(fila)
            filas.Add(fila)
        End While
        w.Write(CByte(&H81)) : w.Write(CUShort(lector.FieldCount))
        Dim tipos(lector.FieldCount - 1) As Type
        Dim escalas(lector.FieldCount - 1) As Byte
        For i As Integer = 0 To lector.FieldCount - 1
            tipos(i) = lector.GetFieldType(i)
            w.Write(0) : w.Write(CUShort(9))
            Select Case tipos(i)
                Case GetType(Short), GetType(Integer) : w.Write(New Byte() {&H26, 4})
                Case GetType(Long) : w.Write(New Byte() {&H26, 8})
                Case GetType(Decimal)
                    For Each fila As Object() In filas
                        If TypeOf fila(i) Is Decimal Then escalas(i) = Math.Max(escalas(i), Math.Min(CByte((Decimal.GetBits(CDec(fila(i)))(3) >> 16) And 255), CByte(12)))
                    Next
                    ' Decimal columns are declared with precision 38 and with the largest scale
                    ' among the returned values, capped at 12. SQL Server instead sends the
                    ' column's declared precision and scale.
                    w.Write(New Byte() {&H6C, 17, 38, escalas(i)})
                ' DATE values are sent in the same days-since-1900 form as DATETIME, so the client
                ' reads them as DateTime values at midnight. SQL Server sends a DATE column as its
                ' own type.
                Case GetType(DateTime), GetType(DateOnly) : w.Write(New Byte() {&H6F, 8})
                Case GetType(Byte()) : w.Write(New Byte() {&HA5, &H40, &H1F})
                Case Else
                    ' Every other PostgreSQL type, such as boolean or double, is sent as text from
                    ' ToString (e.g. True), where SQL Server would send bit or float.
                    tipos(i) = GetType(String)
                    w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End Select
            EscribirBVarchar(w, lector.GetName(i))
        Next
        For Each fila As Object() In filas
            w.Write(CByte(&HD1))
            For i As Integer = 0 To fila.Length - 1
                EscribirValor(w, tipos(i), escalas(i), fila(i))
            Next
        Next
        EscribirDone(w, &H11, &HC1, filas.Count)
    End Sub

    Private Shared Sub EscribirValor(ByVal w As BinaryWriter, ByVal tipo As Type, ByVal escala As Byte, ByVal valor As Object)
        Dim nulo As Boolean = valor Is Nothing OrElse TypeOf valor Is DBNull
        Select Case tipo
            Case GetType(String), GetType(Byte())
                If nulo Then w.Write(CUShort(&HFFFF)) : Return
                Dim bytes() As Byte = If(TypeOf valor Is Byte(), CType(valor, Byte()), Encoding.Unicode.GetBytes(valor.ToString()))
                w.Write(CUShort(bytes.Length)) : w.Write(bytes)
            Case Else
                If nulo Then w.Write(CByte(0)) : Return
                Select Case tipo
                    Case GetType(Short), GetType(Integer) : w.Write(CByte(4)) : w.Write(Convert.ToInt32(valor))
                    Case GetType(Long) : w.Write(CByte(8)) : w.Write(CLng(valor))
                    Case GetType(Decimal)
                        Dim numero As Decimal = Math.Round(CDec(valor), escala)
                        Dim magnitud As BigInteger = BigInteger.Abs(New BigInteger(numero * CDec(BigInteger.Pow(10, escala))))
                        Dim bytes(15) As Byte
                        magnitud.ToByteArray().Take(16).ToArray().CopyTo(bytes, 0)
                        w.Write(CByte(17)) : w.Write(CByte(If(numero < 0, 0, 1))) : w.Write(bytes)
                    Case Else
                        Dim fecha As DateTime = If(TypeOf valor Is DateOnly, CType(valor, DateOnly).ToDateTime(TimeOnly.MinValue), CDate(valor))
                        w.Write(CByte(8)) : w.Write(CInt((fecha.Date - New DateTime(1900, 1, 1)).TotalDays))
                        w.Write(CUInt(Math.Round(fecha.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond)))
                End Select
        End Select
    End Sub

    Private Shared Sub EscribirDone(ByVal w As BinaryWriter, ByVal estado As Integer, ByVal comando As Integer, ByVal filas As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(estado)) : w.Write(CUShort(comando)) : w.Write(filas)
    End Sub

    ' ENVCHANGE: the type, then the new and the old value, each with its length in one byte.
    Private Shared Sub EscribirEnvChange(ByVal w As BinaryWriter, ByVal tipo As Byte, ByVal nuevo() As Byte, ByVal viejo() As Byte)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + nuevo.Length + viejo.Length)) : w.Write(tipo)
        w.Write(CByte(nuevo.Length)) : w.Write(nuevo) : w.Write(CByte(viejo.Length)) : w.Write(viejo)
    End Sub

    Private Shared Sub EscribirBVarchar(ByVal w As BinaryWriter, ByVal texto As String)
        w.Write(CByte(texto.Length)) : w.Write(Encoding.Unicode.GetBytes(texto))
    End Sub
#End Region
End Class
