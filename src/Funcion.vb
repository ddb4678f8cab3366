Imports System.Data.SqlClient
Partial Public Class Funcion
#Region "Variables Globales"

    Private ser As New BD.ABD
    Private sql As String
    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As New SqlConnection

    Dim strFechaActual As String
    Dim strHoraActual As String
    Dim strFechaHora As String
    Private serDig As New BD.BDDIG
    Dim strFecha As String
#End Region
    ''' <summary>
    ''' Runs the caller's SQL text as one non-query command inside a ReadCommitted transaction named
    ''' "InsertarGlobal". Returns True only after the commit succeeds. On any error it shows the
    ''' exception text in a message box, tries to roll back and returns False. The Finally block
    ''' hands the connection to ser.Cerrar whichever way the method exits.
    ''' </summary>
    Public Function Insertar(ByVal String_Global As String) As Boolean

        ' Unlike the query methods below, Insertar reuses the current ser instance instead of
        ' creating a new one first.
        cnn = ser.Abrir


        Dim micomando As SqlCommand = cnn.CreateCommand()

        Dim miTransaccion As SqlTransaction

        ' BeginTransaction needs an open connection, so this relies on ser.Abrir returning one
        ' already opened. The transaction name given here is passed again to Rollback, so the two
        ' strings must match.
        miTransaccion = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarGlobal")

        micomando.Connection = cnn

        ' A command on a connection with a pending transaction must be enlisted in it; without
        ' this line ExecuteNonQuery throws InvalidOperationException.
        micomando.Transaction = miTransaccion


        Try

            sql = ""
            sql = String_Global
            micomando.CommandText = sql
            micomando.ExecuteNonQuery()

            ' The commit happens only after ExecuteNonQuery succeeds, so a failing statement never
            ' leaves partial work committed.
            miTransaccion.Commit()
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)

            Try
                ' Rollback can fail on its own, for example when the connection has already
                ' broken. That SqlException is swallowed, and both branches end by returning
                ' False.
                miTransaccion.Rollback("InsertarGlobal")
            Catch ex2 As SqlException
                If miTransaccion.Connection IsNot Nothing Then
                    Return False

                End If
            End Try
            Return False


        Finally

            ser.Cerrar(cnn)

        End Try

    End Function
    ''' <summary>
    ''' Parses the text with CDate under the current culture and rebuilds it as month/day/year, each
    ''' part zero-padded. For example, a culture that reads "5/3/2024" as 5 March gives
    ''' "03/05/2024". Unparseable text makes CDate throw, and nothing here catches it.
    ''' </summary>
    Public Function MMddyyyy(ByVal fecha_como_string As String) As String
        Dim Resultado_string As String
        Resultado_string = Format(CDate(fecha_como_string), "MM")
        Resultado_string = Resultado_string & "/" & Format(CDate(fecha_como_string), "dd")
        Resultado_string = Resultado_string & "/" & Format(CDate(fecha_como_string), "yyyy")
        Return Resultado_string
    End Function
    ''' <summary>
    ''' Same as MMddyyyy but with the day first. A date read as 5 March 2024 gives "05/03/2024".
    ''' </summary>
    Public Function ddMMyyyy(ByVal fecha_como_string As String) As String
        Dim Resultado_Como_String As String
        Resultado_Como_String = Format(CDate(fecha_como_string), "dd")
        Resultado_Como_String = Resultado_Como_String & "/" & Format(CDate(fecha_como_string), "MM")
        Resultado_Como_String = Resultado_Como_String & "/" & Format(CDate(fecha_como_string), "yyyy")
        Return Resultado_Como_String
    End Function
    ''' <summary>
    ''' Builds "d/M/yyyy H:m:s" without zero padding, so 07:05:09 on 3 February 2024 gives "3/2/2024
    ''' 7:5:9". The parts are also stored in the shared str fields.
    ''' </summary>
    Public Function fechahora() As String
        'Retorna String 
        strHoraActual = _
            Now.Hour() & ":" & Now.Minute() & ":" & Now.Second()

        strFechaActual = _
            Now.Day() & "/" & Now.Month() & "/" & Now.Year()


        strFechaHora = strFechaActual & " " & strHoraActual
        Return strFechaHora
    End Function
    ''' <summary>
    ''' Builds "SELECT MAX(field) AS MAXIMO FROM table" with the names concatenated into the text.
    ''' Returns the first row's value as a Long. On an empty table MAX yields NULL, CLng fails, and
    ''' the inner Catch returns 0. Other errors, such as an unknown table, show a message box and
    ''' fall through to return 0.
    ''' </summary>
    Public Function Maximo(ByVal nombre_campo As String, ByVal nombre_tabla As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ")" & " AS MAXIMO FROM " & nombre_tabla & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader

            Try
                While dr.Read
                    Return CLng(dr.Item("MAXIMO"))
                End While
            Catch

                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(cnn)
        End Try
        Return 0

    End Function
    ''' <summary>
    ''' Returns, as text, the highest value of a column among the rows whose company column equals
    ''' codigo_empresa. The company column defaults to CODEMPRESA. The company value is sent as a
    ''' string parameter and compared by SQL Server with implicit conversion. When no row matches,
    ''' CStr of the NULL fails and the Catch's 0 comes back as "0". Errors while opening or
    ''' executing propagate to the caller.
    ''' </summary>
    Public Function UltimoAsiento(ByVal nombre_campo_a_buscar_maximo As String, ByVal nombre_tabla As String, ByVal codigo_empresa As String, Optional ByVal nombre_campo_empresa As String = "CODEMPRESA") As String

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo_a_buscar_maximo & ")" & " AS maximo FROM " & nombre_tabla & " WHERE  " & nombre_campo_empresa & " = " & "@codigo_empresa"
        Try
            cmd = New SqlCommand(sql, cnn)
            ' Nothing is replaced with an empty string so the parameter always carries a value.
            cmd.Parameters.AddWithValue("@codigo_empresa", If(codigo_empresa, ""))
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                Return CStr(dr.Item("maximo"))
            Catch

                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Reads the company's period start and end through two separate lookups, each on its own
    ''' connection. It converts those and the given date with CDate and tests the range inclusively
    ''' at both ends. For example, with a period 1/1/2024–31/12/2024, the date 31/12/2024 gives
    ''' True. A given date that carries a time later than the stored end on the last day falls
    ''' outside.
    ''' </summary>
    Public Function FechaEnPeriodo(ByVal Fecha_A_Analizar As String, ByVal Codgio_Empresa As Long) As Boolean
        Dim Fecha_Evaluada As Date
        Dim Fecha_Inicio_Periodo As Date
        Dim Fecha_Fin_Periodo As Date

        Fecha_Inicio_Periodo = CDate(Periodo_Fecha_Inicio(Codgio_Empresa))
        Fecha_Fin_Periodo = CDate(Periodo_Fecha_Fin(Codgio_Empresa))
        Fecha_Evaluada = CDate(Fecha_A_Analizar)

        If Fecha_Evaluada >= Fecha_Inicio_Periodo And Fecha_Evaluada <= Fecha_Fin_Periodo Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Uses the caller's connection and neither opens nor closes it, so the caller owns its
    ''' lifetime. Returns MAX+1, for example 42 when the maximum is 41. Any failure while reading or
    ''' adding gives the starting value of 1.
    ''' </summary>
    Public Function MaximoMas1(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal numcnn As SqlConnection) As Long

        Dim resultado As Long
        resultado = 1
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ")" & " AS maximo FROM " & nombre_tabla & ""
        Try
            cmd = New SqlCommand(sql, numcnn)
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                resultado = dr.Item("maximo") + 1
                Return resultado

            Catch
                Return resultado
            Finally
                ' The reader is closed here so the caller's connection is free for its next
                ' command.
                dr.Close()

            End Try
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Finds where an accounting entry came from. It first checks CONCOMPRAS for the company and
    ''' entry and returns " Compras" when the linked code is nonzero. Otherwise it checks CONVENTAS
    ''' and returns " Ventas". Both results start with a space. An exception outside the inner
    ''' handlers gives " ". When neither table matches, the function reaches its end and returns
    ''' Nothing.
    ''' </summary>
    Public Function AsientoDeDonde(ByVal Codigo_De_Empresa As Long, ByVal Codigo_De_Asiento As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir

        Try
            sql = ""
            sql = "select isnull(COM.CODconCOMPRA, 0) AS Resultado from concompras com where  com.codempresa = " & Codigo_De_Empresa & " AND com.CODASIENTO = " & Codigo_De_Asiento & ""

            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Dim resultado As String
            Dim esTrue As Boolean
            Try
                dr.Read()
                ' ISNULL turns a missing link into 0. Item then comes back as text, and VB
                ' converts it to a number for the <> 0 test. For example, a code of 15 gives "15",
                ' which passes both tests.
                resultado = dr.Item("Resultado")
                esTrue = resultado <> "" And resultado <> 0
                If esTrue Then
                    Return " Compras"
                End If
            Catch
                ' With no matching row, Item throws; the reader is closed and the search continues
                ' with the sales table.
                dr.Close()

            Finally
                dr.Close()
            End Try

            sql = ""
            sql = "select isnull(CON.CODCONVENTA, 0) AS Resultado from CONVENTAS CON where  CON.CODEMPRESA = " & Codigo_De_Empresa & " AND CON.CODASIENTO = " & Codigo_De_Asiento & ""

            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                resultado = dr.Item("Resultado")
                esTrue = resultado <> "" And resultado <> 0
                If esTrue Then
                    Return " Ventas"
                End If
            Catch
                dr.Close()

            Finally

            End Try


        Catch
            Return " "
        Finally
            ser.Cerrar(cnn)

        End Try


    End Function
    ''' <summary>
    ''' Looks up a user by name, password and company, all passed as parameters, with the company
    ''' code sent as text. Returns the open reader with columns codigo, empresa, usuario, password
    ''' and nivel, the text columns trimmed on the right.
    ''' </summary>
    Public Function usuario(ByVal nombre_usuario As String, ByVal password As String, ByVal codigo_empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CODUSUARIO AS codigo, CODEMPRESA AS empresa, rtrim(DESUSUARIO) AS usuario, rtrim(PASSUSUARIO) as password, NIVELCUENTA as nivel FROM USUARIO WHERE DESUSUARIO = @nombre_usuario AND PASSUSUARIO = @password AND CODEMPRESA = @codigo_empresa"
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@nombre_usuario", If(nombre_usuario, ""))
            cmd.Parameters.AddWithValue("@password", If(password, ""))
            cmd.Parameters.AddWithValue("@codigo_empresa", CStr(codigo_empresa))
            ' CloseConnection ties the connection to the reader, so the caller must close the
            ' reader to release the connection. On failure the connection goes to ser.Cerrar and
            ' the exception is rethrown.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try


    End Function
    ''' <summary>
    ''' Returns the highest nombre_campo among the rows where campo_buscado equals the entered
    ''' value, with no company filter. When nothing matches, MAX is NULL, CLng fails, and the result
    ''' is 0.
    ''' </summary>
    Public Function Validar_Tabla_Sin_Empresa(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ")" & " AS maximo FROM " & nombre_tabla & " where " & campo_buscado & " = @variable_ingresada"
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@variable_ingresada", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                Return CLng(dr.Item("maximo"))
            Catch

                Return 0

            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Returns the INICIO value of CONPARAMETRO for the company, converted to text. The company
    ''' code is a Long, so only numeric text is concatenated into the query. With no row, Read
    ''' returns False, Item throws, and the result is "0".
    ''' </summary>
    Public Function Periodo_Fecha_Inicio(ByVal Codigo_de_Empresa As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""

        sql = "SELECT INICIO AS valor FROM CONPARAMETRO WHERE CODEMPRESA = " & Codigo_de_Empresa & ""

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("valor")

            Catch

                Return 0

            Finally
                dr.Close()
                ser.Cerrar(cnn)

            End Try

        Finally
            ser.Cerrar(cnn)
        End Try


    End Function
    ''' <summary>
    ''' Same as Periodo_Fecha_Inicio but reads the Fin column.
    ''' </summary>
    Public Function Periodo_Fecha_Fin(ByVal Codigo_de_Empresa As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""

        sql = "SELECT Fin AS valor FROM CONPARAMETRO WHERE CODEMPRESA = " & Codigo_de_Empresa & ""

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("valor")

            Catch

                Return 0

            Finally

                dr.Close()
                ser.Cerrar(cnn)

            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
    ''' <summary>
    ''' COUNT(column) counts only the non-null values of that column in SISTEMAS; the count comes
    ''' back as text, and any failure gives "0".
    ''' </summary>
    Public Function Cantidad_De_Registros_Sin_Empresa(ByVal Campo_a_Buscar_Cantidad As String) As String
        'Obtiene la cantidad de registros para una tabla como ser terminal.
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT COUNT(" & Campo_a_Buscar_Cantidad & ")" & " as CANTIDAD FROM SISTEMAS"

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("CANTIDAD")

            Catch
                Return 0
            Finally

                dr.Close()
                ser.Cerrar(cnn)

            End Try

        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' The parameter is used as the table name, for example "PROVEEDOR". COUNT(*) counts every row,
    ''' nulls included, and any failure gives 0.
    ''' </summary>
    Public Function Cantidad_De_Registros(ByVal Campo_a_Buscar_Cantidad As String) As Long
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT COUNT(*)" & " as CANTIDAD FROM " & Campo_a_Buscar_Cantidad & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                Return dr.Item("CANTIDAD")

            Catch

                Return 0

            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
#Region "Funciones Especiales"
    ''' <summary>
    ''' Shared by the three Color functions: cual tracks which component is being collected (1 red,
    ''' 2 green, 3 blue, 0 done), and temp is their loop index.
    ''' </summary>
    Dim Rojo, Verde, Azul, cual As Integer

    Dim cargando As String
    Private temp As Integer
    ''' <summary>
    ''' Parses "R,G,B" text and returns the red part; each Color function reparses the whole string.
    ''' For example, "255,128,0" sets Rojo 255, Verde 128 and Azul 0, and this returns 255. An empty
    ''' string skips the loop and gives 0. Any conversion or index error is swallowed, so the parts
    ''' set before the error are what is returned.
    ''' </summary>
    Public Function ColorRed(ByVal objeto As String) As Integer
        Try
            Rojo = 0
            Verde = 0
            Azul = 0
            cual = 1
            cargando = ""
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 1
                            Rojo = cargando
                            cargando = ""
                            cual = 2
                            ' Advancing temp past the comma lets the line below append the next
                            ' character at once; the For step then moves on from there.
                            temp = temp + 1
                        Case 2
                            Verde = cargando
                            cargando = ""
                            cual = 3
                            temp = temp + 1
                    End Select
                End If
                cargando = cargando & objeto.Substring(temp, 1)

                ' The last character closes the blue part, so text without commas such as "12"
                ' lands entirely in Azul.
                If temp = Len(objeto) - 1 Then
                    Azul = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If

            Next

        Catch
        Finally

        End Try
        Return Rojo
    End Function
    ''' <summary>
    ''' Same parse as ColorRed, returning the green part; "255,128,0" gives 128.
    ''' </summary>
    Public Function ColorGreen(ByVal objeto As String) As Integer
        Try
            Rojo = 0
            Verde = 0
            Azul = 0
            cual = 1
            cargando = ""
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 1
                            Rojo = cargando
                            cargando = ""
                            cual = 2
                            temp = temp + 1
                        Case 2
                            Verde = cargando
                            cargando = ""
                            cual = 3
                            temp = temp + 1
                    End Select
                End If
                cargando = cargando & objeto.Substring(temp, 1)

                If temp = Len(objeto) - 1 Then
                    Azul = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If

            Next

        Catch
        Finally

        End Try
        Return Verde

    End Function
    ''' <summary>
    ''' Same parse as ColorRed, returning the blue part; "255,128,0" gives 0.
    ''' </summary>
    Public Function ColorBlue(ByVal objeto As String) As Integer
        Try
            Rojo = 0
            Verde = 0
            Azul = 0
            cual = 1
            cargando = ""
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 1
                            Rojo = cargando
                            cargando = ""
                            cual = 2
                            temp = temp + 1
                        Case 2
                            Verde = cargando
                            cargando = ""
                            cual = 3
                            temp = temp + 1
                    End Select
                End If
                cargando = cargando & objeto.Substring(temp, 1)

                If temp = Len(objeto) - 1 Then
                    Azul = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If
            Next

        Catch

        Finally

        End Try
        Return Azul

    End Function

#End Region
#Region "Funciones De Busqueda"
    ''' <summary>
    ''' Returns an open reader whose connection closes along with it. Any other orden leaves sql
    ''' empty, so ExecuteReader fails, the connection goes to Cerrar, and the exception is rethrown.
    ''' </summary>
    Public Function BuscarMovimiento(ByVal codigo_empresa As Long, ByVal orden As Integer, Optional ByVal nombre_campo_Codigo As String = "", Optional ByVal nombre_campo_NumCodigo As String = "", Optional ByVal nombre_campo_Descripcion As String = "", Optional ByVal nombre_campo_Order As String = "", Optional ByVal nombre_tabla As String = "", Optional ByVal nombre_campo_empresa As String = "") As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case orden
            Case 1
                ' Orden 1 lists each supplier of the company that has at least one purchase, with
                ' "surname, name", ordered by surname and then name.
                sql = "SELECT CODPROVEEDOR AS Codigo, RTRIM(APELLIDO)+', '+ RTRIM(NOMBRE) AS Descripcion FROM PROVEEDOR WHERE EXISTS(SELECT * FROM CONCOMPRAS WHERE CONCOMPRAS.CODPROVEEDOR = PROVEEDOR.CODPROVEEDOR AND CONCOMPRAS.CODEMPRESA = '" & codigo_empresa & "') AND CODEMPRESA = '" & codigo_empresa & "' GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE"

            Case 2
                ' Orden 2 needs every optional column and table name filled in, because they are
                ' concatenated directly. The company code is compared as a quoted literal.
                sql = "SELECT " & nombre_campo_Codigo & " AS Codigo, " & nombre_campo_NumCodigo & " AS NumCodigo," & nombre_campo_Descripcion & " as Descripcion, " & nombre_campo_Order & " AS Orden " & " FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= " & "'" & codigo_empresa & "' ORDER BY " & nombre_campo_NumCodigo & ""

            Case 3
                ' Orden 3 returns each distinct voucher date of the company's purchases in
                ' ascending order.
                sql = "SELECT FECCOMPROBANTE " & " FROM CONCOMPRAS WHERE codempresa = '" & codigo_empresa & "' GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE"


        End Select
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Lists code and description from any table, ordered by code for Orden 0 and by description
    ''' for 1. Other values leave sql empty and fail the same way as in BuscarMovimiento. The reader
    ''' closes its connection when the caller closes it.
    ''' </summary>
    Public Function ConBuscar(ByVal nombre_campo_codigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, Optional ByVal Orden As Integer = 0) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""

        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & "  " & " ORDER BY  " & nombre_campo_codigo & ""
            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " ORDER BY " & nombre_campo_descripcion & ""
        End Select
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function
#End Region

    Dim dt As New DataTable("dtResultado")
End Class
