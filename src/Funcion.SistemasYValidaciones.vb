Imports System.Windows.Forms

Partial Public Class Funcion

#Region "Funciones de Validaciones"
    Public Function InsertarSistemas(ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long,
                               ByVal Num_Sistemas As String, ByVal Descripcion_De_Sistemas As String) As Boolean

        ser = New BD.ABD
        cnn = ser.Abrir

        Dim CodigoSistemas As Long = MaximoMas1("CODSISTEMAS", "SISTEMAS", cnn)

        ' A zero result from MaximoMas1 is replaced by 1, so the key written is never 0.
        If CodigoSistemas = 0 Then
            CodigoSistemas = 1
        End If

        Dim cmm As New SqlClient.SqlCommand

        cmm.Connection = cnn

        Dim miTransaccion As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Sistemas")

        cmm.Transaction = miTransaccion

        ' On success the insert is committed and True is returned. Any exception triggers a
        ' rollback and a False result. In the failure path, a rollback that throws while the
        ' transaction still has a connection returns False with no message. Otherwise the rollback
        ' error, if any, is shown, then the original error, and False is returned.
        Try
            sql = ""

            ' CODSISTEMAS, user and company are Long values concatenated as numeric literals. The
            ' number and description are bound as parameters, and FECGRA is stamped by the
            ' server's GETDATE().
            sql = "INSERT INTO SISTEMAS(CODSISTEMAS, CODUSUARIO, CODEMPRESA, NUMSISTEMAS, " & _
                  "DESSISTEMAS, FECGRA)  VALUES (" _
                  & CodigoSistemas & ", " _
                  & Codigo_De_Usuario & ", " _
                  & Codigo_De_Empresa & ", " _
                  & "@NumSistemas,  " _
                  & "@DesSistemas, GETDATE())"


            cmm.CommandText = sql
            ' If(x, "") turns a Nothing argument into an empty string, so the column receives ''
            ' rather than NULL.
            cmm.Parameters.AddWithValue("@NumSistemas", If(Num_Sistemas, ""))
            cmm.Parameters.AddWithValue("@DesSistemas", If(Descripcion_De_Sistemas, ""))
            cmm.ExecuteNonQuery()
            miTransaccion.Commit()
            Return True
        Catch ex As Exception
            Try
                miTransaccion.Rollback("Sistemas")
            Catch ex2 As SqlClient.SqlException
                If miTransaccion.Connection IsNot Nothing Then
                    Return False
                Else
                    MsgBox(ex2.ToString)
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' The Finally block runs on every Return above, so the connection is handed to
            ' ser.Cerrar whether the insert committed or failed.
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the first row's CODMODULO is greater than 0. With no matching row,
    ''' dr("Codigo") throws and the empty Catch swallows it. Execution then leaves the function
    ''' without a Return, so the Boolean default False is the result.
    ''' </summary>
    Public Function ModulosExiste(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = "SELECT CODMODULO AS CODIGO FROM MODULOS WHERE CODMODULO = " & Codigo_De_Modulo & " AND CODSISTEMAS = " & Codigo_De_Sistemas & " AND CODEMPRESA = " & Codigo_De_Empresa & ""

        Try

            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' dr("Codigo") is an Object, so the comparison with 0 relies on late binding.
                If dr("Codigo") > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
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
    ''' Follows the same transaction pattern as InsertarSistemas, but the module code is supplied by
    ''' the caller instead of computed. No failure path shows a message; every error ends in False.
    ''' </summary>
    Public Function InsertarModulo(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Descripcion_De_Modulo As String, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long) As Boolean

        ser = New BD.ABD
        cnn = ser.Abrir

        Dim cmm As SqlClient.SqlCommand
        cmm = cnn.CreateCommand
        Dim miTransaccion As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModulos")
        cmm.Connection = cnn
        cmm.Transaction = miTransaccion
        Try

            Try

                sql = ""
                ' The user goes into the USUARIO column. ModificarModulos later matches rows on
                ' CODMODULO, CODSISTEMAS and USUARIO, so it only updates rows written with the
                ' same user code.
                sql = "INSERT INTO MODULOS(CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO, USUARIO, FECGRA)  VALUES (" _
                & Codigo_De_Modulo & ", " _
                & Codigo_De_Sistemas & ", " _
                & Codigo_De_Empresa & ", " _
                & "@DesModulo, " _
                & Codigo_De_Usuario & ", GETDATE())"
                cmm.CommandText = sql
                cmm.Parameters.AddWithValue("@DesModulo", If(Descripcion_De_Modulo, ""))
                cmm.ExecuteNonQuery()
                miTransaccion.Commit()
                Return True
            Catch ex As Exception
                Try
                    miTransaccion.Rollback("InsertarModulos")
                Catch ex2 As SqlClient.SqlException
                    If miTransaccion.Connection IsNot Nothing Then

                        Return False
                    End If
                End Try
                Return False
            End Try
        Finally
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' ser is not recreated here, so it must already hold an instance from an earlier call on this
    ''' object. Each permission flag is an Integer written as a numeric literal, and the update runs
    ''' in a transaction named "UpdateModulo".
    ''' </summary>
    Public Function ModificarModulos(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Usuario As Long, ByVal ModSelect As Integer, ByVal ModInsert As Integer, ByVal ModUpdate As Integer, ByVal ModDelete As Integer, ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, ByVal ModDesc As Integer, ByVal ModAnular As Integer, ByVal Codigo_De_Empresa As Long) As Boolean

        cnn = ser.Abrir

        Dim cmm As SqlClient.SqlCommand
        cmm = cnn.CreateCommand

        ' FECGRA is set from the client clock through CStr(Now). Its text therefore follows the
        ' current culture's date format, which the server must be able to parse inside the quoted
        ' literal.
        strFecha = CStr(Now)

        Dim miTransaccion As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "UpdateModulo")
        cmm.Connection = cnn
        cmm.Transaction = miTransaccion
        Try

            Try

                ' SELECT, INSERT, UPDATE, DELETE, PRINT and DESC are T-SQL reserved words, so
                ' these column names must stay in brackets.
                sql = "UPDATE MODULOS SET [SELECT] = " & ModSelect & _
                      ", [INSERT] = " & ModInsert & _
                      ", [UPDATE] = " & ModUpdate & _
                      ", [DELETE] = " & ModDelete & _
                      ", [PRINT] = " & ModPrint & _
                      ", VENCIDAS = " & ModVencidas & _
                      ", LIMITECREDITO = " & ModLimiteCredito & _
                      ", [DESC] = " & ModDesc & _
                      ", ANULAR = " & ModAnular & _
                      ", FECGRA = '" & strFecha & "' WHERE CODMODULO = " & Codigo_De_Modulo & _
                      " AND CODSISTEMAS = " & Codigo_De_Sistemas & _
                      " AND USUARIO = " & Codigo_De_Usuario & ""

                cmm.CommandText = sql
                cmm.ExecuteNonQuery()
                miTransaccion.Commit()
                Return True
            Catch ex As Exception
                Try
                    miTransaccion.Rollback("UpdateModulo")
                Catch ex2 As SqlClient.SqlException
                    If miTransaccion.Connection IsNot Nothing Then
                        Return False
                    End If
                End Try
                Return False
            End Try
        Finally
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Table and column names are concatenated because SQL identifiers cannot be parameters; only
    ''' the searched value and the company are bound. The CASE yields 'False' for a count of 0 and
    ''' 'True' for any positive count, so 3 matching rows give 'True'. Any error is swallowed by the
    ''' empty Catch, and the function then returns the default False.
    ''' </summary>
    Public Function Validar_Tabla_cod_string(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As String) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""


        sql = "select case" & _
              " when (select count(*) from " & nombre_tabla & " where " & campo_buscado & " = @valor AND codempresa = @empresa ) <= 0 " & _
              " then 'False' when (select count(*) from " & nombre_tabla & " where " & campo_buscado & " = @valor AND codempresa = @empresa ) > 0 " & _
              " then 'True' end as Existe"


        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@empresa", If(codigo_empresa, ""))
            dr = cmd.ExecuteReader

            Try
                dr.Read()
                If dr("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If

            Catch

            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' The company code is appended directly after sentencia_where, so that text must end in a
    ''' comparison. For example, "CODEMPRESA =" with company 5 produces "WHERE CODEMPRESA = 5".
    ''' </summary>
    Public Function Validar_NumCodigo(ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = "SELECT RTRIM(" & nombre_campo_codigo & ") AS CODIGO  FROM " & nombre_tabla & " WHERE " & sentencia_where & " " & codigo_empresa & ""

        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                ' Only the first row is examined, because both branches return. With no rows the
                ' loop body never runs and False is returned. The trimmed code is compared with 0
                ' through late binding, so a non-numeric code throws and is shown in a message
                ' box.
                While dr.Read()
                    If dr("CODIGO") > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End While


            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function


#End Region
#Region "CREAR VALIDACIONES PARA LOS TEXTBOX "
    ''' <summary>
    ''' Acts only when the save button is enabled, the code box is not blank and the button caption
    ''' is "&amp;Grabar". A Validar_Tabla result of 0 means the code is unused, and focus moves to
    ''' the next box. Any other result clears the code and refocuses it. The return is "0" when
    ''' there is nothing to report, so callers must test for "0" before showing the text.
    ''' </summary>
    Public Function crear_validated_codigo(ByRef BotonGrabar As Button, ByRef textbox_codigo As TextBox, ByRef textbox_siguiente As TextBox, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim nueva_funcion As New Funcion
        Dim mensaje As String = "0"
        If BotonGrabar.Enabled And textbox_codigo.Text.Trim <> "" Then
            If BotonGrabar.Text = "&Grabar" Then
                If nueva_funcion.Validar_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa) = 0 Then
                    mensaje = ("Código Nuevo!!!")
                    textbox_siguiente.Focus()
                Else
                    mensaje = ("Código Existe..!!!")
                    textbox_codigo.Text = ""
                    textbox_codigo.Focus()
                End If
            End If
        End If
        Return mensaje
    End Function

    Public Function validacion_codigo_tabla_dependiente(ByRef BotonGrabar As Button, ByRef textbox_codigo As TextBox, ByRef label_descripcion As Label, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim nueva_funcion As New Funcion
        Dim mensaje As String = "0"
        If BotonGrabar.Enabled Then
            If textbox_codigo.Text.Trim <> "" Then
                ' The Validar_Tabla result is kept in the TextBox Tag for later checks. A blank
                ' box resets the Tag to 0 and clears the label. When the button is disabled
                ' nothing is touched and "0" is returned.
                textbox_codigo.Tag = nueva_funcion.Validar_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa)
                If textbox_codigo.Tag = 0 Then
                    mensaje = "Codigo No Existe!!!"
                    textbox_codigo.Text = ""
                    label_descripcion.Text = ""
                    textbox_codigo.Focus()
                Else
                    label_descripcion.Text = nueva_funcion.Descripcion_Tabla(nombre_campo_descripcion, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa)
                End If
            Else
                label_descripcion.Text = ""
                textbox_codigo.Tag = 0
            End If
        End If
        Return mensaje
    End Function

    ''' <summary>
    ''' Same lookup as validacion_codigo_tabla_dependiente, without the save-button condition.
    ''' </summary>
    Public Function validacion_SUCURSAL_RANGOSACTIVOS(ByRef textbox_codigo As TextBox, ByRef label_descripcion As Label, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim nueva_funcion As New Funcion
        Dim mensaje As String = "0"
        If textbox_codigo.Text.Trim <> "" Then
            textbox_codigo.Tag = nueva_funcion.Validar_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa)
            If textbox_codigo.Tag = 0 Then
                mensaje = "Codigo No Existe!!!"
                textbox_codigo.Text = ""
                label_descripcion.Text = ""
                textbox_codigo.Focus()
            Else
                label_descripcion.Text = nueva_funcion.Descripcion_Tabla(nombre_campo_descripcion, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa)
            End If
        Else
            label_descripcion.Text = ""
            textbox_codigo.Tag = 0
        End If
        Return mensaje
    End Function

    ''' <summary>
    ''' The parameter order here puts nombre_campo_numcodigo before nombre_tabla, unlike the
    ''' neighbouring methods, yet the call below passes them in the usual order to
    ''' Descripcion_Tabla. A description of "0" is treated as "not found".
    ''' </summary>
    Public Function descripcion_rango(ByRef textbox_rango As TextBox, ByRef label_descripcion As Label, ByVal nombre_campo_numcodigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal codigo_empresa As String) As String
        Dim nueva_funcion As New Funcion
        Dim mensaje As String = "0"
        If textbox_rango.Text.Trim.Length > 0 Then
            label_descripcion.Text = nueva_funcion.Descripcion_Tabla(nombre_campo_descripcion, nombre_tabla, nombre_campo_numcodigo, textbox_rango.Text, codigo_empresa)
            If label_descripcion.Text = "0" Then
                label_descripcion.Text = ""
                mensaje = "Codigo no existe...Verifique!!!"
            End If
        Else
            label_descripcion.Text = ""
        End If
        Return mensaje
    End Function

    ''' <summary>
    ''' Both boxes must be non-blank before anything is compared. The result is "0" when the range
    ''' is valid or incomplete; otherwise the error text is returned and Hasta is cleared and
    ''' refocused.
    ''' </summary>
    Public Function validacion_rango_informe(ByRef textbox_rango_desde As TextBox, ByRef textbox_rango_hasta As TextBox) As String
        Dim mensaje As String = "0"
        If textbox_rango_desde.Text.Trim.Length <> 0 And textbox_rango_hasta.Text.Trim.Length <> 0 Then
            ' Numeric input is compared with Val because a text comparison would rank "9" above
            ' "10". If either box is non-numeric, both are compared as strings, so "B" against "A"
            ' reports an error.
            If IsNumeric(textbox_rango_desde.Text) And IsNumeric(textbox_rango_hasta.Text) Then
                If Val(textbox_rango_desde.Text) > Val(textbox_rango_hasta.Text) Then
                    mensaje = ("El Hasta no puede ser menor al desde. Favor Verifique....")
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            Else
                If textbox_rango_desde.Text > textbox_rango_hasta.Text Then
                    mensaje = ("El Hasta no puede ser menor al desde. Favor Verifique....")
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            End If
        End If
        Return mensaje
    End Function
#End Region
#Region "Funcion que devuelve los precios de compra o venta en la moneda seleccionada"
    ''' <summary>
    ''' The cost is multiplied by the latest FACTORVENTA of the article's currency, then divided by
    ''' the latest FACTORVENTA of the report currency. For example, a cost of 100 with factors 7000
    ''' and 1 gives 700000; swapping the factors gives 100/7000. The cost text is concatenated into
    ''' the SQL, so it must be a valid SQL numeric literal.
    ''' </summary>
    Public Function calcular_precio(ByVal ultimo_costo_articulo As String, ByVal codigo_de_moneda_del_articulo As Long, _
                               ByVal moneda_seleccionada_para_informe As Long, ByVal codigo_empresa As String) As Decimal
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = "SELECT (SELECT isnull(FACTORVENTA,0)*" & ultimo_costo_articulo & " FROM COTIZACION WHERE" & _
                     " CODMONEDA = " & codigo_de_moneda_del_articulo & " AND CODEMPRESA = @empresa AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODEMPRESA = @empresa AND CODMONEDA = " & codigo_de_moneda_del_articulo & " ))/isnull(FACTORVENTA,0) AS PRECIO FROM COTIZACION" & _
                     " WHERE CODMONEDA = " & moneda_seleccionada_para_informe & " AND CODEMPRESA = @empresa AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODEMPRESA = @empresa AND CODMONEDA = " & moneda_seleccionada_para_informe & ")"

        Dim precio As String
        Dim precio_dec As Decimal
        ' A missing or NULL price makes the read throw, and a zero report factor makes the server
        ' raise a division error. Either way a message is shown and precio_dec keeps its default,
        ' so 0 is returned.
        Try

            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@empresa", If(codigo_empresa, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                precio = dr("Precio")
                precio_dec = dr("Precio")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR VISUAL")
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ser.Cerrar(cnn)
        End Try

        Return precio_dec
    End Function
#End Region
#Region "Fucion de Buscar"

    ''' <summary>
    ''' Opens a connection through ser and hands it straight back to ser.Cerrar. The Function
    ''' declares no return type and returns Nothing.
    ''' </summary>
    Public Function Conectar()
        cnn = ser.Abrir
        ser.Cerrar(cnn)
    End Function
#End Region
#Region "FUNCIONES PARA LAS CONSULTAS "
    ''' <summary>
    ''' Builds one of three purchase queries limited to the company's period from
    ''' Periodo_Fecha_Inicio to Periodo_Fecha_Fin. The open reader is returned to the caller. Case 1
    ''' lists each supplier with at least one purchase in the period, case 2 reads caller-named
    ''' columns, and case 3 lists the distinct purchase dates.
    ''' </summary>
    Public Function BuscarMovimientoCompra(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", _
                                    Optional ByVal Nombre_Campo_NumCodigo As String = "", _
                                    Optional ByVal Nombre_Campo_Descripcion As String = "", _
                                    Optional ByVal Nombre_Campo_Order As String = "", _
                                    Optional ByVal Nombre_Tabla As String = "", _
                                     Optional ByVal Nombre_Campo_Empresa As String = "") As SqlClient.SqlDataReader

        ' A local connection is used because the returned reader keeps it open after this method
        ' ends. The shared cnn would be replaced by the next call to any method that reassigns it.
        ser = New BD.ABD
        'declarando nueva conexion y abriendo...
        Dim cns As SqlClient.SqlConnection = ser.Abrir
        'BORRAMOS LA VARIABLE SQL 
        sql = ""


        Dim fecha_inicial As String
        Dim fecha_final As String
        fecha_inicial = Periodo_Fecha_Inicio(Codigo_De_Empresa)
        fecha_final = Periodo_Fecha_Fin(Codigo_De_Empresa)

        Select Case Orden
            Case 1
                sql = "SELECT CODPROVEEDOR AS Codigo, RTRIM(APELLIDO)+', '+ RTRIM(NOMBRE) AS Descripcion FROM PROVEEDOR WHERE EXISTS(SELECT * FROM CONCOMPRAS WHERE CONCOMPRAS.CODPROVEEDOR = PROVEEDOR.CODPROVEEDOR" & _
                       " AND CONCOMPRAS.CODEMPRESA = " & Codigo_De_Empresa & " AND CONCOMPRAS.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "') AND CODEMPRESA = " & Codigo_De_Empresa & " " & _
                       " GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE"
            Case 2
                ' The WHERE clause uses the alias LC, so Nombre_Tabla must supply a source aliased
                ' LC that has FECCOMPROBANTE. Nombre_Campo_Empresa is followed directly by "=
                ' company".
                sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " & _
                      " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & "= " & Codigo_De_Empresa & " AND LC.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "' ORDER BY " & Nombre_Campo_NumCodigo & ""
            Case 3
                sql = "SELECT FECCOMPROBANTE " & _
                      " FROM CONCOMPRAS WHERE CODEMPRESA = " & Codigo_De_Empresa & _
                      " AND CONCOMPRAS.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "' " & _
                      " GROUP BY FECCOMPROBANTE" & _
                        " ORDER BY FECCOMPROBANTE"


        End Select

        ' With CommandBehavior.CloseConnection, closing the returned reader also closes cns, so
        ' the caller owns that close. An Orden outside 1 to 3 leaves sql empty and ExecuteReader
        ' throws. In that case the Catch releases the connection before rethrowing.
        Try
            'creando instancia de commando de sql
            cmd = New SqlClient.SqlCommand(sql, cns)
            'creando instancia del data reader y cargamos la consulta( ejecutamos cmd por ser tipo consulta)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch
            ser.Cerrar(cns)
            Throw
        Finally
        End Try

    End Function


#End Region
End Class
