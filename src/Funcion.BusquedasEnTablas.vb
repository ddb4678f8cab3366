Imports System.Data.SqlClient
Partial Public Class Funcion


    ''' <summary>
    ''' Esta funcion devolverá un dtreader con la consulta pedida para rellenar combos 
    ''' individuales devolvera solo codigo | descripcion
    ''' </summary>
    ''' <param name="nombre_campo_codigo">ej:CODPLANCUENTAS</param>
    ''' <param name="nombre_campo_numcodigo">ej:NUMPLANCUENTAS</param>
    ''' <param name="nombre_campo_descripcion">ej:DESPLANCUENTAS</param>
    ''' <param name="nombre_tabla">ej:PLANCUENTAS</param>
    ''' <param name="cod_empresa">ej:"4"</param>
    ''' <param name="Orden">ORDEN POR 0=CODIGO | 1=DESCRIPCION | 2=NUMERO CODIGO</param>
    ''' <returns>Devuelve un SqlClient.SqlDataReader</returns>
    Public Function Buscar(ByVal nombre_campo_codigo As String, _
    ByVal nombre_campo_numcodigo As String, _
    ByVal nombre_campo_descripcion As String, _
    ByVal nombre_tabla As String, _
    ByVal cod_empresa As String, _
    Optional ByVal Orden As Integer = 0) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""
        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & _
                      nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " WHERE CODEMPRESA = @codempresa" & _
                      " ORDER BY " & nombre_campo_codigo & ""

            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & _
                      nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " WHERE CODEMPRESA = @codempresa" & _
                      " ORDER BY " & nombre_campo_descripcion & ""

            Case 2
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & _
                      nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " WHERE CODEMPRESA = @codempresa" & _
                      " ORDER BY " & nombre_campo_numcodigo & ""
        End Select


        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codempresa", cod_empresa)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Esta funcion devolvera un DsReader con las cuentas para rellenar combos
    ''' internos
    ''' </summary>
    ''' <param name="codigo_empresa">ej: "4"</param>
    ''' <param name="orden">Orden por 1 = descripcion | 2 = numero | 3 = subcuenta </param>
    ''' <param name="nombre_campo_CodCuenta">El codigo de plancuenta en la base de datos</param>
    ''' <param name="nombre_campo_NumCuenta">El numero de cuenta en la base de datos</param>
    ''' <param name="nombre_campo_DesCuenta">la descripcion de cuenta en la base de datos</param>
    ''' <param name="nombre_campo_SubCuenta">Campo de subcuenta en la base de datos </param>
    ''' <param name="nombre_campo_empresa">Campo empresa en la base de datos</param>
    ''' <param name="nombre_tabla">Tabla PlanCuentas en la base de datos</param>
    ''' <returns>Un SqlDataReader con la consulta de plancuentas</returns>
    Public Function BuscarCuenta(ByVal codigo_empresa As String, _
    ByVal orden As Integer, _
    Optional ByVal nombre_campo_CodCuenta As String = "CODPLANCUENTA", _
    Optional ByVal nombre_campo_NumCuenta As String = "NUMPLANCUENTA", _
    Optional ByVal nombre_campo_DesCuenta As String = "DESPLANCUENTA", _
    Optional ByVal nombre_campo_SubCuenta As String = "SUBCUENTA", _
    Optional ByVal nombre_tabla As String = "PLANCUENTAS", _
    Optional ByVal nombre_campo_empresa As String = "CODEMPRESA") As SqlClient.SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""
        Select Case orden
            Case 1
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta  FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= @codempresa ORDER BY " & nombre_campo_DesCuenta & ""
            Case 2
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta  FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= @codempresa ORDER BY " & nombre_campo_NumCuenta & ""
            Case 3
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta  FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= @codempresa ORDER BY " & nombre_campo_SubCuenta & ""
        End Select

        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Esta funcion devuelve todas las empresas existentes Por Codigo / Nombre 
    ''' </summary>
    ''' <returns>Devuelve un DataSet</returns>
    Public Function Empresa() As DataSet
        ser = New BD.ABD
        cnn = New SqlClient.SqlConnection
        'Objeto para consultar   
        Try
            cnn = ser.Abrir()
            sql = ""
            sql = "SELECT CODEMPRESA AS CODIGO, RTRIM(NOMFANTASIA) AS NOMBRE FROM EMPRESA ORDER BY NOMFANTASIA"
            da = New SqlClient.SqlDataAdapter(sql, cnn)
            ds = New DataSet
            da.Fill(ds)
        Catch ex As Exception
            MsgBox("No se pudo realizar la Conexión." & vbCrLf & "Verifique el Servidor.", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Acceso")
            ds = Nothing
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Esta funcion devuelve todas las sucursales de una empresa seleccionada
    ''' </summary>
    ''' <param name="empresa">Identificador de la empresa</param>
    ''' <returns>Devuelve un DataSet con los datos de SUCURSAL</returns>
    Public Function Sucursal(ByVal empresa As Long) As DataSet
        cnn = ser.Abrir()
        sql = ""
        sql = "select rtrim(numsucursal) + ' ' + rtrim(dessucursal) as Nombre, codsucursal as Codigo from sucursal where codempresa = '" & empresa & "'AND CODSUCURSALPERTENECE IS NULL ORDER BY NUMSUCURSAL"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Devuelve un DataSet con los datos del elemento mas prioritario
    ''' de una determinada tabla
    ''' </summary>
    ''' <param name="campo_Cod">Campo Codigo de la Tabla</param>
    ''' <param name="campo_Num">Campo NumCodigo de la Tabla</param>
    ''' <param name="campo_Des">Campo Descripcion de la Tabla</param>
    ''' <param name="nombre_tabla">Nombre de la Tabla</param>
    ''' <param name="valor_empresa">Valor de empresa Vigente</param>
    ''' <param name="Nombre_Campo_Prioridad">Campo de prioridad en la Tabla (""Prioridad"" - valor por defecto -)</param>
    ''' <returns>DataSet</returns>
    Public Function Predeterminado(ByVal campo_Cod As String, _
    ByVal campo_Num As String, _
    ByVal campo_Des As String, _
    ByVal nombre_tabla As String, _
    ByVal valor_empresa As Long, _
    Optional ByVal Nombre_Campo_Prioridad As String = "PRIORIDAD") As DataSet


        cnn = ser.Abrir()
        sql = ""

        sql = "SELECT  " & campo_Cod & " , rtrim(" & campo_Num & ") as " & campo_Num & " , rtrim(" & campo_Des & ") as  " & campo_Des & "  FROM " & nombre_tabla & "  WHERE CODEMPRESA = " & valor_empresa & "  AND " & _
        Nombre_Campo_Prioridad & " = 1"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds

    End Function


    ''' <summary>
    ''' Determina la Existencia de al menos un elemento de una tabla que se determine como Predeterminado (prioridad = 1)
    ''' </summary>
    ''' <param name="nombre_tabla">Nombre de la tabla a consultar</param>
    ''' <param name="nombre_campo">Nombre del campo a Actualizar o revisar</param>
    ''' <param name="codigo_empresa">Valor de empresa Vigente</param>
    ''' <param name="nombre_campo_empresa">Nombre del Campo empresa (CodEmpresa = por defecto)</param>
    ''' <param name="campo_prioridad">Nombre del Campo prioridad (Prioridad = por defecto)</param>
    ''' <returns>Returna un valor boolean True=Por Defecto | False=Si no lo hay</returns>
    Public Function ExistePrioridad(ByVal nombre_tabla As String, _
    ByVal nombre_campo As String, _
    ByVal codigo_empresa As Integer, _
    Optional ByVal nombre_campo_empresa As String = "codempresa", _
    Optional ByVal campo_prioridad As String = "prioridad") As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "select case when (select count(*) from " & nombre_tabla & " where " & _
        nombre_campo_empresa & " = " & codigo_empresa & " and " & campo_prioridad & _
        " = 1) <= 0  then 'False' when (select count(*) from " & nombre_tabla & " where " & _
         nombre_campo_empresa & " = " & codigo_empresa & " and " & campo_prioridad & _
        " = 1) > 0  then 'True' end as Existe "

        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch
                Exit Try

            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Esta funcion actualiza el primer o segundo campo de una determinada tabla
    ''' para Establecer una Prioridad (Prioridad = 0)
    ''' </summary>
    ''' <param name="nombre_tabla">Nombre de la tabla</param>
    ''' <param name="codigo_usuario">Valor de codigo de Usuario Activo</param>
    ''' <param name="codigo_empresa">Valor de empresa Vigente</param>
    ''' <param name="nombre_campo_usuario">Nombre del campo Usuario (CodUsuario = por defecto)</param>
    ''' <param name="nombre_campo_fecha_de_grabacion">Nombre del Campo fecha de Grabacion (FecGra = por defecto)</param>
    ''' <param name="nombre_campo_empresa">Nombre del Campo empresa (CodEmpresa = por defecto)</param>
    ''' <param name="nombre_campo_prioridad">Nombre del Campo prioridad (Prioridad = por defecto)</param>
    ''' <param name="Valor_de_prioridad">Nombre del Campo codigo de Prioridad (Por Defecto = 0)</param>
    ''' <returns>booleano True | False</returns>
    ''' <description>
    ''' Esta funcion actualiza el primer campo que sirve para identificar cual
    ''' tabla, es seleccionada para Establecer una Prioridad
    ''' </description>
    Public Function EstablerPrioridad(ByVal nombre_tabla As String, _
    ByVal codigo_usuario As Integer, _
    ByVal codigo_empresa As String, _
    Optional ByVal nombre_campo_usuario As String = "CODUSUARIO", _
    Optional ByVal nombre_campo_fecha_de_grabacion As String = "FECGRA", _
    Optional ByVal nombre_campo_empresa As String = "codempresa", _
    Optional ByVal nombre_campo_prioridad As String = "prioridad", _
    Optional ByVal Valor_de_prioridad As Integer = 0) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   


        strFecha = CStr(Now)
        Try
            sql = ""

            sql = "UPDATE " & nombre_tabla & " SET " & nombre_campo_usuario & " = " & _
            codigo_usuario & ", " & nombre_campo_fecha_de_grabacion & " = '" & _
            strFecha & "', " & nombre_campo_prioridad & " = @prioridad WHERE " & _
            nombre_campo_empresa & " = @codempresa "
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)
            cmd.Parameters.AddWithValue("@prioridad", Valor_de_prioridad)
            cmd.ExecuteNonQuery()

            Return True

        Catch
            Return False

        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Obtiene un valor peudos secuencial de una tabla buscada
    ''' </summary>
    ''' <param name="nombre_campo_devuelto">Nombre del campo a buscar</param>
    ''' <param name="nombre_tabla">Nombre de la tabla a buscar</param>
    ''' <param name="campo_buscado">Nombre del campo que estamos buscando</param>
    ''' <param name="variable_buscada">Valor por el que buscamos</param>
    ''' <param name="codigo_empresa">Valor del codigo de empresa</param>
    ''' <returns>Un dataset</returns>
    Public Function DsRecorrerTabla(ByVal nombre_campo_devuelto As String, _
    ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, _
    ByVal variable_buscada As String, _
    ByVal codigo_empresa As Long) As DataSet


        cnn = ser.Abrir()
        sql = ""

        sql = "SELECT rtrim(" & nombre_campo_devuelto & ") AS NUMCODIGO " & _
              "FROM " & nombre_tabla & " where " & campo_buscado & " = @valor" & _
              " and codempresa = '" & codigo_empresa & "' "

        da = New SqlClient.SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@valor", If(variable_buscada, ""))
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Esta funcion me confirma la existencia de una empresa consultada
    ''' </summary>
    ''' <param name="nombre_tabla">Nombre de la Tabla en la Base de Datos</param>
    ''' <param name="codigo_empresa">Codigo de empresa activo</param>
    ''' <param name="campo_de_empresa">Nombre del campo de empresa en la base de datos "CodEmpresa Predeterminado"</param>
    ''' <returns>Retorna un booleano true si existe alguna empresa</returns>
    Public Function ExisteResgistroParaMiEmpresa(ByVal nombre_tabla As String, _
    ByVal codigo_empresa As Long, _
    Optional ByVal campo_de_empresa As String = "CODEMPRESA") _
    As Boolean
        Dim existe As Long = -1
        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "SELECT MAX(" & campo_de_empresa & ") AS maximo FROM " & nombre_tabla & " where " & _
        campo_de_empresa & " = " & codigo_empresa & " "
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                existe = CLng(dr("maximo"))
                Return True
            Catch
                Return False
            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un valor peudos secuencial de una tabla buscada
    ''' </summary>
    ''' <param name="nombre_campo">Nombre del campo a buscar</param>
    ''' <param name="nombre_tabla">Nombre de la tabla a buscar</param>
    ''' <param name="campo_buscado">Nombre del campo que estamos buscando</param>
    ''' <param name="variable_ingresada">Valor por el que buscamos</param>
    ''' <param name="codigo_empresa">Valor del codigo de empresa</param>
    ''' <returns>Un Long</returns>
    Public Function Validar_Tabla(ByVal nombre_campo As String, _
    ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, _
    ByVal variable_ingresada As String, _
    ByVal codigo_empresa As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "SELECT MAX(" & nombre_campo & ") AS maximo FROM " & nombre_tabla & _
        "  where " & campo_buscado & " = @valor and codempresa = @codempresa "
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()

                Return dr("maximo")

            Catch
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function


    Public Function Validar_Tabla_Con_Rangos(ByVal nombre_campo As String, _
    ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, _
    ByVal variable_ingresada As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "SELECT (" & nombre_campo & ") AS maximo FROM " & nombre_tabla & _
        " where " & campo_buscado & " between @desde and @hasta "
        Dim rango() As String = Split(variable_ingresada, " and ", 2, CompareMethod.Text)
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@desde", rango(0).Trim.Trim("'"c))
            cmd.Parameters.AddWithValue("@hasta", rango(1).Trim.Trim("'"c))

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()

                Return dr("maximo")

            Catch
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function

    Public Function BUSCAR_CODRANGO(ByVal nombre_campo As String, _
ByVal nombre_tabla As String, _
ByVal campo_buscado As String, _
ByVal variable_ingresada As String, _
ByVal codigo_empresa As String) As Long



        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "SELECT MAX(CODRANGO) AS maximo FROM RANGOSACTIVOS where codempresa = @codempresa "
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()

                Return dr("maximo")

            Catch
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
    ''' <summary>
    ''' Devuelve un DataSet con la moneda predeterminada activa de la tabla de MONEDA
    ''' </summary>
    ''' <param name="codigo_empresa">El valor de empresa activo</param>
    ''' <returns>Un DataSet con la moneda predeterminada de la tabla de MONEDA</returns>
    Public Function Moneda_Predeterminada(ByVal codigo_empresa As Long) As DataSet
        cnn = ser.Abrir()

        sql = ""
        sql = "SELECT  CODMONEDA, CODUSUARIO, CODEMPRESA, rtrim(NUMMONEDA) as NUMMONEDA, rtrim(DESMONEDA) as DESMONEDA, FECGRA, PRIORIDAD, rtrim(SIMBOLO) as SIMBOLO FROM MONEDA WHERE codempresa = " & codigo_empresa & " AND prioridad = 1"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function
    Public Function Moneda_Cotizacion(ByVal codigo_empresa As Long, _
    ByVal codigo_moneda As Long, _
    Optional ByVal fecha As String = "no hay") As DataSet

        cnn = ser.Abrir()
        If fecha = "no hay" Then
            fecha = CStr(Now)
        End If
        sql = ""
        sql = "DECLARE @mone numeric(9), @mone2 numeric(9), @empre numeric(9), @fecha char(30) " & _
        "set @empre = " & codigo_empresa & _
        " set @mone =  " & codigo_moneda & _
        " /*(select codmoneda from moneda WHERE CODEMPRESA = @empre AND PRIORIDAD = 1)*/ " & _
        "set @mone2 = (SELECT moneda2 FROM CONFIGURACION WHERE CODEMPRESA = @empre) " & _
        "set @fecha = @fechaconsulta " & _
        "select C.Moneda1, (SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS DesMoneda1, " & _
        " (SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS NumMoneda1," & _
        " (SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS SimMoneda1," & _
        " C.Moneda2, (SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) as Desmoneda2," & _
        " (SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS NumMoneda2," & _
        " (SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS SimMoneda2," & _
        " ISNULL((select factorventa from cotizacion where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
        "where codempresa = @empre and codmoneda = @mone and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Venta," & _
        " ISNULL((select factorCobro from cotizacion where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
        "where codempresa = @empre and codmoneda = @mone and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Compra," & _
        " ISNULL((select factorventa from cotizacion where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
        "where codempresa = @empre and codmoneda = @mone2 and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Venta," & _
        " ISNULL((select factorCobro from cotizacion where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
        "where codempresa = @empre and codmoneda = @mone2 and fechamovimiento <= @fecha)" & _
        " AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Compra" & _
        " FROM Configuracion C WHERE C.CODEMPRESA = @empre "

        da = New SqlClient.SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@fechaconsulta", If(fecha, ""))
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Obtiene un valor peudos secuencial de una tabla buscada
    ''' </summary>
    ''' <param name="nombre_campo">Nombre del campo a buscar</param>
    ''' <param name="nombre_tabla">Nombre de la tabla a buscar</param>
    ''' <param name="campo_buscado">Nombre del campo que estamos buscando</param>
    ''' <param name="variable_ingresada">Valor por el que buscamos</param>
    ''' <param name="codigo_empresa">Valor del codigo de empresa</param>
    ''' <returns>Un String con la Descripcion Buscada</returns>
    Public Function Descripcion_Tabla(ByVal nombre_campo As String, _
    ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, _
    ByVal variable_ingresada As String, _
    ByVal codigo_empresa As String) As String

        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""

        sql = "SELECT RTRIM(" & nombre_campo & ") AS DESCRIPCION FROM " & nombre_tabla & _
        "  WHERE " & campo_buscado & " = @valor AND CODEMPRESA = @codempresa "
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try


                While dr.Read()


                    Return dr("DESCRIPCION")

                End While

            Catch
                Return 0
            Finally
                dr.Close()
                ser.Cerrar(cnn)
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
    ''' Esta funcion me devuelve un dataReader con los codigos y descripciones 
    ''' de cada tabla existente en la base de datos, filtrando por empresa
    ''' </summary>
    ''' <param name="nombre_campo_codigo">CODIGO PRIMARIO DE LA TABLA</param>
    ''' <param name="nombre_campo_numcodigo">CODIGO SECUNDARIO DE LA TABLA</param>
    ''' <param name="nombre_campo_descripcion">NOMBRE DE LA TABLA</param>
    ''' <param name="nombre_tabla">NOMBRE DE LA TABLA EN LA BASE DE DATOS</param>
    ''' <param name="sentencia_where">CLAUSULA WHERE PARA ENVIAR EXTRAS "PRINCIPAL =  1 y todos los datos buscados"</param>
    ''' <param name="codigo_empresa">EMPRESA ACTIVA</param>
    ''' <param name="Orden">OREDEN DE LECTURA CODIGO O DESCRIPCION</param>
    ''' <returns>DATAREADER</returns>
    Public Function Buscar_Tabla(ByVal nombre_campo_codigo As String, _
    ByVal nombre_campo_numcodigo As String, _
    ByVal nombre_campo_descripcion As String, _
    ByVal nombre_tabla As String, _
    ByVal sentencia_where As String, _
    ByVal codigo_empresa As Long, _
    Optional ByVal Orden As Integer = 0) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = ""
        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & _
                      nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " where " & _
                      sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_numcodigo & " "

            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & _
                      nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " where " & _
                      sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_descripcion & " "

        End Select


        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Esta funcion Consulta por la existencia de la tabla sistemas y sus espacios vacios
    ''' </summary>
    ''' <param name="Nombre_Del_Sistema_A_Buscar">Nombre expreso del sistema a buscar (que va a buscar en la tabla de sistemas)</param>
    ''' <param name="Codigo_De_Empresa">El codigo de la empresa activa</param>
    ''' <returns>Si existe en la tabla Sistemas devuelve True | si no existe en la tabla Sistemas devuelve False</returns>
    ''' <remarks>Esta funcion puede ser usada para cualquier proceso</remarks>
    Public Function SistemasExiste(ByVal Nombre_Del_Sistema_A_Buscar As String, _
    ByVal Codigo_De_Empresa As Long) As Boolean

        ser = New BD.ABD
        cnn = ser.Abrir()
        'Objeto para consultar   
        sql = "SELECT CODSISTEMAS AS CODIGO FROM SISTEMAS WHERE Dessistemas Like(@nombre) AND CODEMPRESA = " & _
        Codigo_De_Empresa & " "
        Try
            'Definimos la propiedad del comando que retornara 
            'el resultado de la consulta
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@nombre", If(Nombre_Del_Sistema_A_Buscar, ""))

            'definimos la propiedad para la lista de datos
            dr = cmd.ExecuteReader
            Try
                dr.Read()

                If dr("Codigo") > 0 Then
                    Return True
                Else
                    Return False
                End If


            Catch
                Exit Try

            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

End Class
