Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Path
Imports System.Reflection.Assembly
Imports System.Management

Imports CrystalDecisions.[Shared]
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class Funcion
 
    ''' <summary>
    ''' Loads the user's permission flags for one module, system number and company, then shows or
    ''' hides the navigation, search, new, modify and delete controls to match. It returns False
    ''' only when the select, insert, update and delete flags all come back as zero. That includes
    ''' the case where no permission row matches, so False means no access to the module at all.
    ''' </summary>
    Public Function Otorgarpermisos_PICTURE(ByVal Descripcion_De_Modulo As String,
                                            ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long,
                                            ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String,
                                            ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String,
                                            ByRef BotonAnterior As Button, ByRef BotonPrimero As Button,
                                            ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button,
                                            ByRef BotonEliminar As Button, ByRef BotonBorrar As PictureBox,
                                            ByRef BotonBuscar As Button, ByRef BotonNuevo As PictureBox,
                                            ByRef BotonModificar As PictureBox, ByVal Codigo_De_Empresa As Long) As Boolean

        ' ser is not created here as it is in the other methods, so this call relies on ser
        ' already holding a value from an earlier call on the same instance.
        cnn = ser.Abrir


        Dim cmd As SqlCommand = cnn.CreateCommand

        cmd.Connection = cnn
        Dim Dr_Select As Integer
        Dim Dr_Insert As Integer
        Dim Dr_Update As Integer
        Dim Dr_Delete As Integer
        Dim Dr_Print As Integer
        Dim Dr_Vencidas As Integer
        Dim Dr_LimiteDeCredito As Integer
        Dim Dr_Desc As Integer
        Dim Dr_Anular As Integer

        '   Cargar los permisos del usuario de nuestro sistema
        '   en el modulo y empresa que se encuentra operando
        Try


            ' The three tables are joined through WHERE conditions. The module is picked by its
            ' description and tied to its system by CODSISTEMAS. It is tied to the user's rows by
            ' CODMODULO, and the company also filters MODULOUSUARIO. Each permission column gets a
            ' one-letter alias that the read loop uses to fetch it.
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, " &
            "(MU.[SELECT])AS S, " &
            "(MU.[INSERT])AS I , " &
            "(MU.[UPDATE])AS U, " &
            "(MU.[DELETE]) AS D, " &
            "(MU.[PRINT])AS P, " &
            "(MU.VENCIDAS)AS V, " &
            "(MU.LIMITECREDITO)AS L, " &
            "(MU.[DESC])AS D,(MU.ANULAR)AS A" &
            " FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU" &
            " WHERE S.NUMSISTEMAS = @NUMSISTEMAS AND MU.CODUSUARIO = @CODUSUARIO" &
            " AND M.DESMODULO = @DESMODULO AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CODEMPRESA "
            ' If(x, "") turns a Nothing argument into an empty string, so the parameter always
            ' carries a value; an empty description or system number simply matches no row.
            cmd.Parameters.AddWithValue("@NUMSISTEMAS", If(Num_De_Sistemas, ""))
            cmd.Parameters.AddWithValue("@CODUSUARIO", Codigo_De_Usuario)
            cmd.Parameters.AddWithValue("@DESMODULO", If(Descripcion_De_Modulo, ""))
            cmd.Parameters.AddWithValue("@CODEMPRESA", Codigo_De_Empresa)

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            ' On a failure while preparing the query, the error is shown, the connection is closed
            ' and the same exception is rethrown so the caller still sees it.
            MsgBox("Error" & vbCrLf & ex.Message)
            ser.Cerrar(cnn)
            Throw
        End Try

        ''''PROGRAMA PRINCIPAL

        dr = cmd.ExecuteReader()
        Try
            ' Every flag starts at zero so that, when no row matches, all controls end up hidden
            ' and the method returns False.
            Dr_Select = 0
            Dr_Insert = 0
            Dr_Update = 0
            Dr_Delete = 0
            Dr_Print = 0
            Dr_Vencidas = 0
            Dr_LimiteDeCredito = 0
            Dr_Desc = 0
            Dr_Anular = 0
            ' If more than one row matches, each row overwrites the flags, so the values of the
            ' last row read are the ones applied.
            While dr.Read
                Dr_Select = dr.Item("S")
                Dr_Insert = dr.Item("I")
                Dr_Update = dr.Item("U")
                Dr_Delete = dr.Item("D")
                Dr_Print = dr.Item("P")
                Dr_Vencidas = dr.Item("V")
                Dr_LimiteDeCredito = dr.Item("L")
                Dr_Desc = dr.Item("D")
                Dr_Anular = dr.Item("A")
            End While
            ' With Option Strict Off, False converts to 0 for this comparison. A flag of 0 hides
            ' the controls and any other value, such as 1, shows them.
            If Dr_Select = False Then
                BotonPrimero.Visible = False
                BotonAnterior.Visible = False
                BotonSiguiente.Visible = False
                BotonUltimo.Visible = False
                BotonBuscar.Visible = False
            Else
                BotonPrimero.Visible = True
                BotonAnterior.Visible = True
                BotonSiguiente.Visible = True
                BotonUltimo.Visible = True
                BotonBuscar.Visible = True

            End If
            '----------------------------------------------
            If Dr_Insert = False Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If
            '----------------------------------------------
            If Dr_Update = False Then
                BotonModificar.Visible = False
            Else
                BotonModificar.Visible = True
            End If
            '----------------------------------------------
            If Dr_Delete = False Then
                BotonBorrar.Visible = False
                BotonEliminar.Visible = False
            Else
                BotonBorrar.Visible = True
                BotonEliminar.Visible = True
            End If
            '----------------------------------------------
            '''''FINALIZA EL PROGRAMA PRINCIPAL
            If Dr_Select = False And Dr_Insert = False And Dr_Update = False And Dr_Delete = False Then
                Return False
            End If
            Return True

        Finally
            ' This Finally runs after either Return, so the reader and connection are closed on
            ' both outcomes and also when reading throws.
            dr.Close()
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)    ''''''''termina la conexion
        End Try

    End Function

    ''' <summary>
    ''' Builds a lookup query returning CODIGO, NUMCODIGO and DESCRIPCION plus up to five extra
    ''' columns, and returns the rows as a DataTable. Table, column and filter arguments are pasted
    ''' into the SQL as text, so callers must pass valid SQL fragments. On an error the message is
    ''' shown and the function ends without a Return, so the caller receives Nothing.
    ''' </summary>
    Public Function CargarBuscadorGrillaCOPIA(ByVal nombre_tabla As String, ByVal nombre_codigo As String, ByVal nombre_numcodigo As String, ByVal nombre_descripcion As String, ByVal EmpCodigo As String, ByVal Orden As Integer, Optional ByVal sentencia_where As String = "", Optional ByVal groupby As String = "", Optional ByVal having As String = "", Optional ByVal ordenby As String = "", Optional ByVal Campo1 As String = "", Optional ByVal Campo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Campo4 As String = "", Optional ByVal Campo5 As String = "") As DataTable
        dt = New DataTable("dtResultado")
        Try
            dt.Rows.Clear()

            ser = New BD.ABD()
            cnn = ser.Abrir()
            sql = ""
            ' RTRIM removes trailing spaces from the description, so fixed-width values come back
            ' without padding.
            sql = "SELECT " & nombre_codigo & " AS CODIGO, " & nombre_numcodigo & " AS NUMCODIGO,  RTRIM(" & nombre_descripcion & ") AS DESCRIPCION"

            ' Each extra column is added only when its argument is not blank after trimming.
            ' Campo5 is aliased CAMPO6, and that is the alias Orden 6 sorts on.
            If Not Campo1.Trim = "" Then
                sql = sql & ", " & Campo1.Trim & " AS CAMPO1 "
            End If
            If Not Campo2.Trim = "" Then
                sql = sql & ", " & Campo2.Trim & " AS CAMPO2 "
            End If
            If Not Campo3.Trim = "" Then
                sql = sql & ", " & Campo3.Trim & " AS CAMPO3 "
            End If
            If Not Campo4.Trim = "" Then
                sql = sql & ", " & Campo4.Trim & " AS CAMPO4 "
            End If
            If Not Campo5.Trim = "" Then
                sql = sql & ", " & Campo5.Trim & " AS CAMPO6 "
            End If

            sql = sql & " FROM " & nombre_tabla & " "

            ' With no filter, rows are limited to CODEMPRESA equal to EmpCodigo. Otherwise
            ' EmpCodigo is appended right after the filter, so the filter must end with a
            ' comparison waiting for the company code. For example, "ACTIVO = 1 AND CODEMPRESA ="
            ' with EmpCodigo 5 gives "WHERE ACTIVO = 1 AND CODEMPRESA = 5".
            If sentencia_where.Trim = "" Then
                sql = sql & " WHERE CODEMPRESA =" & EmpCodigo & " "
            Else
                sql = sql & " WHERE " & sentencia_where & " " & EmpCodigo & " "
            End If

            If Not groupby.Trim = "" Then
                sql = sql & " GROUP BY " & groupby
            End If

            If Not having.Trim = "" Then
                sql = sql & " HAVING " & having
            End If

            ' Orden 0 and 1 sort by the fixed aliases. Values 2 to 6 sort by an extra column
            ' alias, so the matching extra column must have been added or the query fails. Any
            ' other value adds no ORDER BY.
            Select Case Orden
                Case 0
                    sql = sql & " ORDER BY NUMCODIGO "
                Case 1
                    sql = sql & " ORDER BY DESCRIPCION "
                Case 2
                    sql = sql & " ORDER BY CAMPO1 "
                Case 3
                    sql = sql & " ORDER BY CAMPO2 "
                Case 4
                    sql = sql & " ORDER BY CAMPO3 "
                Case 5
                    sql = sql & " ORDER BY CAMPO4 "
                Case 6
                    sql = sql & " ORDER BY CAMPO6 "
            End Select

            da = New SqlDataAdapter(sql, cnn)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            dt.Dispose()
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Returns the value of the database function FN_SALDOCLIENTECHEQUES for the client, company
    ''' and date, selected through the client's CLIENTES row. When the client does not exist for
    ''' that company, no row comes back and reading SALDO throws inside the inner Try, giving 0. A
    ''' NULL result also gives 0, because its conversion to Decimal fails inside the same Try.
    ''' </summary>
    Public Function TraeSaldoCliente(ByVal codcliente As Long, ByVal codigo_empresa As String, ByVal fecha As String) As Decimal

        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT dbo.FN_SALDOCLIENTECHEQUES(@CODCLIENTE,@CODEMPRESA,@FECHA) AS SALDO " & _
        " FROM CLIENTES where codcliente = @CODCLIENTE and codempresa = @CODEMPRESA "

        ' This outer block has no Catch, so an error from ExecuteReader reaches the caller after
        ' the Finally closes the connection. Opening the connection happens before this block, so
        ' failures there also go straight to the caller.
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODCLIENTE", codcliente)
            cmd.Parameters.AddWithValue("@CODEMPRESA", If(codigo_empresa, ""))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Return dr.Item("SALDO")
            Catch mierror As Exception
                Return 0
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns FN_TOTALBONIFICADO for the product, branch, company, date range and promotion
    ''' product, evaluated once through the product's PRODUCTOS row. When that product code has no
    ''' row, or the result cannot be converted to Decimal, the inner Catch returns 0. Errors while
    ''' executing the command propagate to the caller.
    ''' </summary>
    Public Function TraeTotalBonificado(ByVal codProducto As Long, ByVal codSucursal As Long, ByVal codigo_empresa As String, ByVal fechadesde As String, ByVal fechahasta As String, ByVal codProductoPromocion As Long) As Decimal

        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT dbo.FN_TOTALBONIFICADO(@CODPRODUCTO,@CODSUCURSAL,@CODEMPRESA,@FECHADESDE,@FECHAHASTA,@CODPRODUCTOPROMOCION) AS TOTALBONIFICADO FROM PRODUCTOS PO " & _
        "  WHERE PO.CODPRODUCTO = @CODPRODUCTO "

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODPRODUCTO", codProducto)
            cmd.Parameters.AddWithValue("@CODSUCURSAL", codSucursal)
            cmd.Parameters.AddWithValue("@CODEMPRESA", If(codigo_empresa, ""))
            cmd.Parameters.AddWithValue("@FECHADESDE", If(fechadesde, ""))
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(fechahasta, ""))
            cmd.Parameters.AddWithValue("@CODPRODUCTOPROMOCION", codProductoPromocion)
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Return dr.Item("TOTALBONIFICADO")
            Catch mierror As Exception
                Return 0
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query with the same parameters as TraeTotalBonificado and returns 0 in the
    ''' same cases.
    ''' </summary>
    Public Function TraeTotalBonificado_SubCat(ByVal codProducto As Long, ByVal codSucursal As Long, ByVal codigo_empresa As String, ByVal fechadesde As String, ByVal fechahasta As String, ByVal codProductoPromocion As Long) As Decimal

        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT dbo.FN_TOTALBONIFICADO(@CODPRODUCTO,@CODSUCURSAL,@CODEMPRESA,@FECHADESDE,@FECHAHASTA,@CODPRODUCTOPROMOCION) AS TOTALBONIFICADO FROM PRODUCTOS PO " &
        "  WHERE PO.CODPRODUCTO = @CODPRODUCTO "

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODPRODUCTO", codProducto)
            cmd.Parameters.AddWithValue("@CODSUCURSAL", codSucursal)
            cmd.Parameters.AddWithValue("@CODEMPRESA", If(codigo_empresa, ""))
            cmd.Parameters.AddWithValue("@FECHADESDE", If(fechadesde, ""))
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(fechahasta, ""))
            cmd.Parameters.AddWithValue("@CODPRODUCTOPROMOCION", codProductoPromocion)
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Return dr.Item("TOTALBONIFICADO")
            Catch mierror As Exception
                Return 0
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Looks in AUDITORIALOGIN for a row of this user that has at least one listed module column
    ''' set to 1 and a MAC different from the one passed. The return type is String and Option
    ''' Strict is Off, so a match returns "True" while no match or a read error returns "0". Both
    ''' untyped arguments are converted with CStr after Nothing is replaced by an empty string.
    ''' </summary>
    Public Function IngresoSistemas(ByVal MAC, ByVal USUARIO) As String


        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""

        sql = "SELECT USUARIO FROM AUDITORIALOGIN WHERE USUARIO =  @USUARIO" & _
        " AND(STOCK = 1 OR CONTABILIDAD = 1 " & _
        " OR CLIENTES = 1 OR BANCOS = 1 OR SERVICIOS = 1 OR PROVEEDORES = 1 OR CAJA = 1 OR INTEGRACION =1 OR RRHH =1  " & _
         " OR BANDAANCHA = 1 OR TARJETAS = 1 OR TALLER = 1 OR RELOJ = 1 OR ACTIVACIONES = 1 OR INFORMES = 1 OR SEGURIDAD = 1) " & _
        " AND MAC <>  @MAC "


        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@USUARIO", CStr(If(USUARIO, "")))
            cmd.Parameters.AddWithValue("@MAC", CStr(If(MAC, "")))
            dr = cmd.ExecuteReader()
            Try
                If dr.HasRows Then
                    Return True
                Else
                    Return 0
                End If

            Catch ex As Exception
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
    ''' Asks WMI for the configurations of IP-enabled adapters and returns the MacAddress of the
    ''' first one that reports a value, in WMI's enumeration order. An empty string is returned when
    ''' no adapter has one.
    ''' </summary>
    Public Function GetMacAddress() As String
        Dim Query As String = "SELECT * FROM Win32_NetworkAdapterConfiguration where IPEnabled = true"

        For Each nic As ManagementObject In New ManagementObjectSearcher(Query).Get()

            Dim macAddress As String = nic("MacAddress")

            If macAddress IsNot Nothing Then
                Return macAddress
            End If

        Next
        Return ""

    End Function


    ''' <summary>
    ''' Runs the given SQL text as it is, with no parameters, so the caller must already format and
    ''' quote any values in it. The connection is closed even when the command throws, and the
    ''' exception then reaches the caller.
    ''' </summary>
    Public Sub ExecuteNonQuery(ByVal _consulta As String)
        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = _consulta


        Try
            cmd = New SqlCommand(sql, cnn)
            Try
                cmd.ExecuteNonQuery()
            Finally
                ser.Cerrar(cnn)

            End Try

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row as a String. An error while executing or
    ''' converting yields an empty string. When the query returns no rows, ExecuteScalar gives
    ''' Nothing, which is passed back as Nothing. Debug.WriteLine writes only in builds where DEBUG
    ''' is defined.
    ''' </summary>
    Public Function ExecuteScalar(ByVal _consulta As String) As String
        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = _consulta
        Debug.WriteLine(sql)
        Try
            cmd = New SqlCommand(sql, cnn)
            Try
                Return cmd.ExecuteScalar()
            Catch
                Return ""
            Finally
                ser.Cerrar(cnn)

            End Try

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Exports the report as a PDF to the folder DIRECCION under the name NombreArchivo and returns
    ''' the path written. The parts are joined with one backslash, so "Informes" and "venta.pdf"
    ''' give "Informes\venta.pdf". Export errors are rethrown to the caller.
    ''' </summary>
    Function ExportToPDF(ByVal rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal NombreArchivo As String, ByVal DIRECCION As String) As String
        Dim FilePath As String = Nothing
        Dim destinationOption As New DiskFileDestinationOptions()
        Try
            rpt.ExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
            rpt.ExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
            FilePath = DIRECCION & "\" & NombreArchivo

            destinationOption.DiskFileName = FilePath
            rpt.ExportOptions.DestinationOptions = destinationOption
            rpt.Export()
        Catch ex As Exception
            Throw ex
        End Try
        Return FilePath
    End Function
    ''' <summary>
    ''' Behaves like ExecuteScalar, but the connection comes from BD.BDDIG and is closed through
    ''' serDig; errors return an empty string.
    ''' </summary>
    Public Function ExecuteScalar_Dig(ByVal _consulta) As String
        serDig = New BD.BDDIG()
        cnn = serDig.Abrir()
        sql = ""
        sql = _consulta
        Try
            cmd = New SqlCommand(sql, cnn)
            Try
                Return cmd.ExecuteScalar()
            Catch ex As Exception
                Return ""
            Finally
                serDig.Cerrar(cnn)

            End Try

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the trimmed nombre_campo of the first row whose campo_buscado equals the given
    ''' value, with no company filter. Table and column names are pasted into the SQL, while the
    ''' value is a parameter. The Return inside the loop stops at the first row. With no row, or on
    ''' a read error, the result is 0 converted to "0".
    ''' </summary>
    Public Function Descripcion_Tabla_sin_Empresa(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String) As String

        '   Cargar una descripcion de la tabla que se necesita la variable
        '   de busqueda y el campo de donde obtendre la descripcion
        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT RTRIM(" & nombre_campo & ") AS DESCRIPCION FROM " & nombre_tabla & " WHERE " & campo_buscado & " = @VARIABLE_INGRESADA"
        Try


            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@VARIABLE_INGRESADA", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader()
            Try
                While dr.Read
                    Return dr.Item("DESCRIPCION")
                End While
            Catch

                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception
            ' Errors while executing the query are shown here, and the method then falls through
            ' to return "0".
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Builds a lookup query like CargarBuscadorGrillaCOPIA, but with up to four optional extra
    ''' columns and one fixed fifth column. It sorts by the free text in ordenby rather than by
    ''' Orden. On an error the message is shown and Nothing is returned.
    ''' </summary>
    Public Function CargarBuscadorGrilla_Dig(ByVal nombre_tabla As String, ByVal nombre_codigo As String, ByVal nombre_numcodigo As String, ByVal nombre_descripcion As String, ByVal EmpCodigo As String, ByVal Orden As Integer, Optional ByVal sentencia_where As String = "", Optional ByVal groupby As String = "", Optional ByVal having As String = "", Optional ByVal ordenby As String = "", Optional ByVal Campo1 As String = "", Optional ByVal Campo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Campo4 As String = "") As DataTable
        dt = New DataTable("dtResultado")
        Try
            dt.Rows.Clear()
            ser = New BD.ABD()
            cnn = ser.Abrir()
            sql = ""
            sql = "SELECT " & nombre_codigo & " AS CODIGO, " & nombre_numcodigo & " AS NUMCODIGO,  RTRIM(" & nombre_descripcion & ") AS DESCRIPCION"

            If Not Campo1.Trim = "" Then
                sql = sql & ", " & Campo1.Trim & " AS CAMPO1 "
            End If
            If Not Campo2.Trim = "" Then
                sql = sql & ", " & Campo2.Trim & " AS CAMPO2 "
            End If
            If Not Campo3.Trim = "" Then
                sql = sql & ", " & Campo3.Trim & " AS CAMPO3 "
            End If
            If Not Campo4.Trim = "" Then
                sql = sql & ", " & Campo4.Trim & " AS CAMPO4 "
            End If
            ' CAMPO5 is always selected from TC, so nombre_tabla must include a source aliased TC
            ' that has a NUMTIPOCOMPRO column.
            sql = sql & ", TC.NUMTIPOCOMPRO AS CAMPO5 "
            sql = sql & " FROM " & nombre_tabla & " "

            If sentencia_where.Trim = "" Then
                sql = sql & " WHERE CODEMPRESA =" & EmpCodigo & " "
            Else
                sql = sql & " WHERE " & sentencia_where & " " & EmpCodigo & " "
            End If

            If Not groupby.Trim = "" Then
                sql = sql & " GROUP BY " & groupby
            End If

            If Not having.Trim = "" Then
                sql = sql & " HAVING " & having
            End If
            If Not ordenby.Trim = "" Then
                sql = sql & " ORDER BY " & ordenby
            End If

            da = New SqlDataAdapter(sql, cnn)
            ' CommandTimeout is in seconds, so 100000000 allows roughly three years before the
            ' fill times out.
            da.SelectCommand.CommandTimeout = 100000000
            da.Fill(dt)
            Return dt

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Sets the column named by SISTEMA to 0 on the user's AUDITORIALOGIN row with the highest
    ''' CODIGO among rows where that column is 1. SISTEMA is pasted in as a column name, so it must
    ''' match a column of the table. If no row has the flag set, the subquery yields NULL and
    ''' nothing changes, yet "True" is still returned. "0" comes back only if the read fails.
    ''' </summary>
    Public Function SalirSistemas(ByVal SISTEMA, ByVal USUARIO) As String

        ser = New BD.ABD()
        cnn = ser.Abrir()
        sql = ""

        sql = "UPDATE AUDITORIALOGIN SET " & SISTEMA & " = 0 WHERE USUARIO = @USUARIO " & _
        "AND CODIGO = (SELECT MAX(CODIGO) FROM AUDITORIALOGIN WHERE " & SISTEMA & " = 1 AND USUARIO = @USUARIO)"

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@USUARIO", CStr(If(USUARIO, "")))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                Return True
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
End Class


' Clases que definen paths para todos los recursos de nuestra
' aplicacion (c:\carpeta\, %system%\).
Public Class Sistema
    ''' <summary>
    ''' Returns the folder of the assembly that called AppPath, which need not be the one containing
    ''' Sistema. backSlash adds a trailing separator, turning "app" into "app\".
    ''' </summary>
    Function AppPath(Optional ByVal backSlash As Boolean = False) As String

        ' Carpeta principal de la aplicacion
        Dim ret As String = GetDirectoryName(GetCallingAssembly.Location)
        If backSlash Then
            ret &= "\"
        End If
        Return ret

    End Function
    '   Nombre del programa
    Function AppExeName(Optional ByVal fullPath As Boolean = False) As String
        ' Location is the calling assembly's file path. With fullPath it is returned whole through
        ' FileInfo; otherwise only the file name with its extension is returned.
        Dim ret As String = GetCallingAssembly.Location
        Dim f As New FileInfo(ret)
        If fullPath Then
            ret = f.FullName
        Else
            ret = f.Name
        End If
        Return ret
    End Function
    '   Direccion de la Dll
    Function DLLPath(Optional ByVal backSlash As Boolean = False) As String

        ' Carpeta de la libreria
        Dim ret As String = GetDirectoryName(GetExecutingAssembly.Location)
        ' GetExecutingAssembly is the assembly that holds this class, so DLLPath differs from
        ' AppPath whenever Sistema lives in a library loaded by another program.
        If backSlash Then
            ret &= "\"
        End If
        Return ret

    End Function
    '   Nombre de la Dll
    Function DLLName(Optional ByVal fullPath As Boolean = False) As String

        ' Nombre de la libreria
        Dim ret As String = GetExecutingAssembly.Location
        ' Works like AppExeName, but for the assembly containing this code rather than the caller.
        Dim f As New FileInfo(ret)
        If fullPath Then
            ret = f.FullName
        Else
            ret = f.Name
        End If
        Return ret

    End Function

End Class
