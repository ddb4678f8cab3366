Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class Funcion

    ''' <summary>
    ''' Builds one of three lookup queries for sales in the company's current period, chosen by
    ''' Orden. Orden 1 lists customers with at least one CONVENTAS row in the period, 2 runs a
    ''' caller-described code/description query, and 3 lists the distinct voucher dates. The reader
    ''' comes back open, and the caller owns it. An Orden outside 1 to 3 leaves the text empty, so
    ''' ExecuteReader throws; the Catch then closes the connection and rethrows.
    ''' </summary>
    Public Function BuscarMovimientoVenta(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", Optional ByVal Nombre_Campo_NumCodigo As String = "", Optional ByVal Nombre_Campo_Descripcion As String = "", Optional ByVal Nombre_Campo_Order As String = "", Optional ByVal Nombre_Tabla As String = "", Optional ByVal Nombre_Campo_Empresa As String = "") As SqlClient.SqlDataReader
        ' Each call replaces the shared ser and reuses the class's sql, cmd and dr fields. dr only
        ' holds the latest reader, so callers should keep the reference they are given rather than
        ' rely on the field.
        ser = New BD.ABD()
        Dim cnn As SqlConnection = ser.Abrir

        sql = ""
        ' Both bounds come from the company's period and are pasted in as quoted text. BETWEEN
        ' therefore includes both end dates, and SQL Server has to read whatever text format these
        ' functions return.
        Dim fecha_inicial As String = Periodo_Fecha_Inicio(Codigo_De_Empresa)
        Dim fecha_final As String = Periodo_Fecha_Fin(Codigo_De_Empresa)

        Select Case Orden
            Case 1 'Cliente
                sql = "SELECT CODCLIENTE AS Codigo, RTRIM(APELLIDO)+', '+ RTRIM(NOMBRE) AS Descripcion FROM CLIENTES WHERE EXISTS(SELECT * FROM CONVENTAS WHERE CONVENTAS.CODCLIENTE = CLIENTES.CODCLIENTE AND CONVENTAS.CODEMPRESA = " & Codigo_De_Empresa & " AND CONVENTAS.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "') AND CODEMPRESA = " & Codigo_De_Empresa & "  GROUP BY CODCLIENTE, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE"

            Case 2 'Vendedor
                ' The table text must define the alias LC with a FECCOMPROBANTE column, because
                ' the period filter names LC directly. The other names go in verbatim as column
                ' expressions, and results are sorted by the NumCodigo expression.
                sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden  FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & " = " & Codigo_De_Empresa & "  AND LC.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "'  ORDER BY " & Nombre_Campo_NumCodigo & ""

            Case 3
                ' GROUP BY collapses vouchers that share a date, so each date in the period
                ' appears once, in ascending order.
                sql = "SELECT FECCOMPROBANTE  FROM CONVENTAS WHERE CODEMPRESA = " & Codigo_De_Empresa & " AND CONVENTAS.FECCOMPROBANTE BETWEEN '" & fecha_inicial & "' AND '" & fecha_final & "'  GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE"

        End Select

        Try
            cmd = New SqlCommand(sql, cnn)
            ' CommandBehavior.CloseConnection ties the connection to the returned reader: closing
            ' the reader is what releases the connection.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            'error 01/10/2009 se saco el reader, ver mas info en mail con la subject.... Desplazamiento capturado movimientor venta.....
            Return dr
        Catch
            ' The connection is closed here only on failure; on success it must stay open for the
            ' caller's reader.
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try
    End Function

    'BUSCAR COMPROBANTE DE LA FACTURA VENTAS
    '-----------------------------------------------------------------
    Public Function BuscarComprobanteVenta(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", Optional ByVal Nombre_Campo_NumCodigo As String = "", Optional ByVal Nombre_Campo_Descripcion As String = "", Optional ByVal Nombre_Campo_Order As String = "", Optional ByVal Nombre_Tabla As String = "", Optional ByVal Nombre_Campo_Empresa As String = "") As SqlClient.SqlDataReader
        ' Same three lookups as BuscarMovimientoVenta, but over VENTAS and with no period filter,
        ' so every sale of the company counts regardless of date. The same reader ownership and
        ' failure handling apply.
        ser = New BD.ABD()
        Dim cnn As SqlConnection = ser.Abrir

        sql = ""
        Select Case Orden
            Case 1 'Cliente
                sql = "SELECT CODCLIENTE AS Codigo, RTRIM(APELLIDO)+', '+ RTRIM(NOMBRE) AS Descripcion FROM CLIENTES WHERE EXISTS(SELECT * FROM VENTAS WHERE VENTAS.CODCLIENTE = CLIENTES.CODCLIENTE AND VENTAS.CODEMPRESA = " & Codigo_De_Empresa & ") AND CODEMPRESA = " & Codigo_De_Empresa & "  GROUP BY CODCLIENTE, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE"

            Case 2 'Nombre_Tabla
                sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden  FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & " = " & Codigo_De_Empresa & "  ORDER BY " & Nombre_Campo_NumCodigo & ""

            Case 3
                ' Joining CLIENTES keeps only sales whose customer row exists. The alias
                ' FECCOMPROBANTE lets callers read the date under the same column name the
                ' movement lookup uses.
                sql = "SELECT V.FECHAVENTA AS FECCOMPROBANTE FROM VENTAS V, CLIENTES C WHERE V.CODCLIENTE = C.CODCLIENTE AND V.CODEMPRESA = " & Codigo_De_Empresa & "  GROUP BY V.FECHAVENTA ORDER BY V.FECHAVENTA"
        End Select

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            'error 01/10/2009 se saco el reader, ver mas info en mail con la subject.... Desplazamiento capturado movimientor venta.....
            Return dr
        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Purchase-side counterpart. Orden 1 lists suppliers with at least one purchase in the
    ''' company, 2 runs the caller-described query, and 3 lists distinct purchase dates under the
    ''' alias FECCOMPROBANTE. The caller must close the returned reader to free the connection;
    ''' failures close it and rethrow.
    ''' </summary>
    Public Function BuscarComprobanteCompra(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", Optional ByVal Nombre_Campo_NumCodigo As String = "", Optional ByVal Nombre_Campo_Descripcion As String = "", Optional ByVal Nombre_Campo_Order As String = "", Optional ByVal Nombre_Tabla As String = "", Optional ByVal Nombre_Campo_Empresa As String = "") As SqlClient.SqlDataReader
        ser = New BD.ABD()
        Dim cnn As SqlConnection = ser.Abrir

        sql = ""
        Select Case Orden
            Case 1 'Proveedor
                sql = "SELECT CODPROVEEDOR AS Codigo, RTRIM(APELLIDO)+', '+ RTRIM(NOMBRE) AS Descripcion FROM PROVEEDOR WHERE EXISTS(SELECT * FROM COMPRAS WHERE COMPRAS.CODPROVEEDOR = PROVEEDOR.CODPROVEEDOR AND COMPRAS.CODEMPRESA = " & Codigo_De_Empresa & ") AND CODEMPRESA = " & Codigo_De_Empresa & "  GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE"

            Case 2
                sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden  FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & "= " & Codigo_De_Empresa & " ORDER BY " & Nombre_Campo_NumCodigo & ""

            Case 3
                sql = "SELECT FECHACOMPRA AS FECCOMPROBANTE FROM COMPRAS WHERE CODEMPRESA = " & Codigo_De_Empresa & " GROUP BY FECHACOMPRA ORDER BY FECHACOMPRA"
        End Select

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)

            'error 01/10/2009 se saco el reader, ver mas info en mail con la subject.... Desplazamiento capturado movimientor venta.....
            Return dr
        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns "0" when the range is acceptable or either box is blank, otherwise the error text.
    ''' On error it also clears the Hasta box and moves focus there so the user retypes only that
    ''' bound.
    ''' </summary>
    Public Function validacion_rango_informe(ByRef textbox_rango_desde As Control, ByRef textbox_rango_hasta As Control) As String
        'funcion para validar que compare los rangos del informe
        'por ej del --> 1234 al --> 0001... rango mal cargado
        'siempre debe ir de menor a mayor
        Dim valor As String
        'validaciones
        valor = "0"
        'NO CONTINUAR SI ALGUNO ESTA VACIO
        If textbox_rango_desde.Text.Trim.Length <> 0 And textbox_rango_hasta.Text.Trim.Length <> 0 Then
            ' Numeric pairs are compared by value because text comparison misorders them. Desde
            ' "10" with Hasta "9" is rejected here since 10 > 9, but as text "10" sorts before "9"
            ' and would pass. Desde "9" with Hasta "10" is accepted by value but would be rejected
            ' as text.
            If IsNumeric(textbox_rango_desde.Text) = True And IsNumeric(textbox_rango_hasta.Text) = True Then
                If Val(textbox_rango_desde.Text) > Val(textbox_rango_hasta.Text) Then
                    valor = "El Hasta no puede ser menor al desde. Favor Verifique...."
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            Else
                ' Non-numeric codes, or a numeric value paired with a non-numeric one, fall back
                ' to string comparison: "B" to "A" is rejected, while "A" to "B" passes.
                If textbox_rango_desde.Text > textbox_rango_hasta.Text Then
                    valor = "El Hasta no puede ser menor al desde. Favor Verifique...."
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            End If
        End If

        Return valor
    End Function

    ''' <summary>
    ''' Converts the article's last cost into the company's main currency. It multiplies the cost by
    ''' the FACTORVENTA of the most recent COTIZACION row for the article's currency; for example,
    ''' cost "100" with a latest factor of 1.2 returns 120. A failure, such as an unparsable cost,
    ''' no quotation for the currency, or several quotations on the latest date, is shown in a
    ''' message box, and the function returns 0.
    ''' </summary>
    Public Function calcular_precio_moneda_principal(ByVal ultimo_costo_articulo As String, ByVal codigo_de_moneda_del_articulo As Long, ByVal codigo_empresa As String) As Decimal
        'esta funcion se utiliza para calcular el precio en la moneda principal 
        'cuando el articulo esta cargado con una moneda
        'en este caso procedemos a hacer la conversion a la principal de la empresa
        'factor de venta con respecto a la cotizacion del dia de la carga en concepto de que pueda tener var analisis

        Dim cadena_precio_venta As String
        ' Stays at Decimal's default of 0 unless the read succeeds, which is where the 0 returned
        ' after a failure comes from.
        Dim precio_venta As Decimal

        ser = New BD.ABD()
        cnn = ser.Abrir

        ' ISNULL turns a missing factor on the latest row into 0, giving a price of 0. If the
        ' currency has no rows at all, the subquery yields NULL, the product is NULL, and reading
        ' it below fails.
        sql = " SELECT @COSTO *  (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & codigo_de_moneda_del_articulo & "  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & codigo_de_moneda_del_articulo & ")) AS PRECIO "

        Try
            cmd = New SqlCommand(sql, cnn)
            ' The cost text is parsed with the invariant culture, so "12.50" is 12.5.
            ' NumberStyles.Float has no AllowThousands, so "12,50" throws FormatException, which
            ' lands in the outer Catch.
            cmd.Parameters.AddWithValue("@COSTO", Decimal.Parse(ultimo_costo_articulo, NumberStyles.Float, CultureInfo.InvariantCulture))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' Assigning a NULL price to the String throws before precio_venta is set. A NULL
                ' result therefore ends in the message box and a return of 0.
                cadena_precio_venta = dr("Precio")
                precio_venta = dr("Precio")
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                dr.Close()
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return precio_venta
    End Function

    ''' <summary>
    ''' Sums the stock of every product-branch row whose branch number and barcode fall inside the
    ''' bounds, up to HastaFecha, and returns one grand total. Each row adds initial stock +
    ''' purchases - sales + TIPOAJUSTE 1 adjustments - TIPOAJUSTE 0 adjustments + returns. For
    ''' example, initial 10, purchases 5, sales 3, adjustments +2 and -1, and returns 1 give 14. Any
    ''' error returns 0, which callers cannot tell apart from real zero stock.
    ''' </summary>
    Public Function StockActual(ByVal EmpCodigo As Long, ByVal DesNumSucursal As String, ByVal HasNumSucursal As String, ByVal HastaFecha As String, ByVal DesCodBarraProducto As String) As Decimal

        ser = New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir
        Dim ValorStock As Decimal
        ValorStock = 0

        ' Every movement subquery counts only rows of the same product, branch and company, from
        ' the row's ULTIMOINVENTARIO day through @HASTA. CONVERT with style 103 and the CAST back
        ' drop the time of day, so movements on the inventory day itself are included. Sales count
        ' only with ESTADO 0 or 9, and each subquery is wrapped in ISNULL so a product without
        ' movements contributes 0.
        sql = ""

        ' The company code is inlined, while the date, barcode and branch bounds arrive as
        ' parameters and are copied into local variables. The VARCHAR(5) and VARCHAR(25)
        ' declarations cut longer values to those lengths before the BETWEEN comparisons.
        sql = "DECLARE @HASTA DATETIME, @DESPRODUCTO VARCHAR(25), @HASPRODUCTO VARCHAR(25), @DESSUCURSAL VARCHAR(5), @HASSUCURSAL VARCHAR(5), @empre numeric(9) " & _
         "SET @EMPRE  = " & EmpCodigo & " " & _
         "SET @HASTA  = @P_HASTA " & _
         "SET @DESPRODUCTO = @P_DESPRODUCTO " & _
         "SET @HASPRODUCTO = @P_HASPRODUCTO " & _
         "SET @DESSUCURSAL = @P_DESSUCURSAL " & _
         "SET @HASSUCURSAL = @P_HASSUCURSAL " & _
         "SELECT PS.CODSUCURSAL, PS.CODPRODUCTO, PS.STOCKINICIAL, PS.ULTIMOINVENTARIO, PS.CANTIDAD, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
         "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
         "isnull((select sum(CD.CANTIDADCOMPRA) from COMPRASDETALLE cd, COMPRAS C where C.codempresa = @empre and C.codcompra = cd.codcompra AND p.codproducto = cd.codproducto AND P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = C.CODSUCURSAL  AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA, 103) AS DATETIME) >= CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO, 103) AS DATETIME)  AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA, 103) AS DATETIME) <= (CAST(@HASTA AS DATETIME))), 0) as cantidadcom, " & _
         "isnull((select sum(VD.CANTIDADVENTA) from VENTASDETALLE Vd, VENTAS V where (V.ESTADO = 0 OR V.ESTADO = 9) and V.codempresa = @empre and V.codventa = Vd.codventa AND p.codproducto = vd.codproducto AND P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = v.CODSUCURSAL " &
         " AND CAST(CONVERT(CHAR(10), v.FECHAVENTA,103) AS DATETIME) >= CAST(CONVERT(CHAR(10),PS.ULTIMOINVENTARIO,103) AS DATETIME) " &
         "AND CAST(CONVERT(CHAR(10), v.fechaventa,103) AS DATETIME) <= (CAST(@HASTA AS DATETIME))), 0) as cantidadven, " &
         "isnull((select sum(AD.CANTIDADAJUSTE) from AJUSTEDETALLE Ad, AJUSTE A where A.TIPOAJUSTE = 1 and A.codempresa = @empre and A.codajuste = Ad.codajuste AND p.codproducto = ad.codproducto AND P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = a.CODSUCURSAL " &
         " AND CAST(CONVERT(CHAR(10), a.FECHAAJUSTE,103) AS DATETIME) >= CAST(CONVERT(CHAR(10),PS.ULTIMOINVENTARIO, 103) AS DATETIME) " &
         "AND CAST(CONVERT(CHAR(10), a.fechaajuste,103) AS DATETIME) <= (CAST(@HASTA AS DATETIME))), 0) as cantidadmas, " &
         "isnull((select sum(AD.CANTIDADAJUSTE) from AJUSTEDETALLE Ad, AJUSTE A where A.TIPOAJUSTE = 0 and A.codempresa = @empre and A.codajuste = Ad.codajuste AND p.codproducto = ad.codproducto AND P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = a.CODSUCURSAL " &
         " AND CAST(CONVERT(CHAR(10), a.FECHAAJUSTE,103) AS DATETIME) >= CAST(CONVERT(CHAR(10),PS.ULTIMOINVENTARIO, 103) AS DATETIME) " &
         "AND CAST(CONVERT(CHAR(10), a.fechaajuste,103) AS DATETIME) <= (CAST(@HASTA AS DATETIME))), 0) as cantidadmenos, " &
         "isnull((select sum(DD.CANTIDADDEVUELTA) from DEVOLUCIONDETALLE Dd, DEVOLUCION D where D.codempresa = @empre and D.coddevolucion = dd.coddevolucion AND p.codproducto = dd.codproducto AND P.CODPRODUCTO = PS.CODPRODUCTO AND PS.CODSUCURSAL = D.CODSUCURSAL " &
         " AND CAST(CONVERT(CHAR(10), D.FECHADEVOLUCION,103) AS DATETIME) >= CAST(CONVERT(CHAR(10),PS.ULTIMOINVENTARIO, 103) AS DATETIME) " &
         "AND CAST(CONVERT(CHAR(10), D.fechadevolucion, 103) AS DATETIME) <= (CAST(@HASTA AS DATETIME))), 0) as cantidaddev " &
         "FROM PRODUCTOSUCURSAL PS, SUCURSAL S, PRODUCTOS P " &
         "WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND  P.CODPRODUCTO = PS.CODPRODUCTO AND " &
         "S.NUMSUCURSAL BETWEEN @DESSUCURSAL AND @HASSUCURSAL AND P.CODIGOBARRA BETWEEN @DESPRODUCTO AND @HASPRODUCTO order by s.numsucursal, p.codigobarra"

        dr = Nothing
        Try
            cmd = New SqlCommand(sql, cnn)
            ' If() turns a Nothing argument into an empty string so that AddWithValue always
            ' receives a value.
            cmd.Parameters.AddWithValue("@P_HASTA", If(HastaFecha, ""))
            cmd.Parameters.AddWithValue("@P_DESPRODUCTO", If(DesCodBarraProducto, ""))
            cmd.Parameters.AddWithValue("@P_HASPRODUCTO", If(DesCodBarraProducto, ""))
            cmd.Parameters.AddWithValue("@P_DESSUCURSAL", If(DesNumSucursal, ""))
            cmd.Parameters.AddWithValue("@P_HASSUCURSAL", If(HasNumSucursal, ""))
            dr = cmd.ExecuteReader

            ' The movement columns are never NULL because of ISNULL, but a NULL STOCKINICIAL fails
            ' the conversion here, and the Catch then turns the whole result into 0.
            Do While dr.Read
                ValorStock += dr("stockinicial")
                ValorStock += dr("cantidadcom")
                ValorStock -= dr("cantidadven")
                ValorStock += dr("cantidadmas")
                ValorStock -= dr("cantidadmenos")
                ValorStock += dr("cantidaddev")
            Loop

            ' Returning inside Try still runs the Finally, which closes the reader and the
            ' connection.
            Return (ValorStock)
        Catch ex As Exception
            Return 0
        Finally
            If dr IsNot Nothing Then dr.Close()
            cnn.Close()
            ser.Cerrar(cnn)
        End Try

    End Function

    ''' <summary>
    ''' Returns the smallest value of the given column in the given table as text, with both names
    ''' pasted into the query. Dates become text in the current culture's format. An empty table
    ''' (MIN gives NULL) or an error while reading returns 0, which the String return type turns
    ''' into "0". Errors while opening the connection or running the query are not caught here and
    ''' reach the caller.
    ''' </summary>
    Public Function MinimoFecha(ByVal nombre_campo As String, ByVal nombre_tabla As String) As String
        ser = New BD.ABD()
        cnn = ser.Abrir

        sql = ""
        sql = "SELECT MIN(" & nombre_campo & ") AS minimo FROM " & nombre_tabla & ""


        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr("minimo")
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
    ''' Returns an open reader with code, trimmed number and description for a lookup over the given
    ''' table; closing it also closes the connection. Orden 0 adds NumCodigoOrden and sorts by it,
    ''' while Orden 1 sorts by the description column. An empty filter limits rows by CODEMPRESA. A
    ''' non-empty filter replaces that and is followed directly by the company code, so it must end
    ''' in an operator: "ACTIVO = 1 AND CODEMPRESA =" with company 5 yields "ACTIVO = 1 AND
    ''' CODEMPRESA = 5".
    ''' </summary>
    Public Function Buscar_Where(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long, Optional ByVal Orden As Integer = 0) As SqlDataReader
        ser = New BD.ABD()
        cnn = ser.Abrir

        sql = ""

        ' Orden values other than 0 or 1 leave sql empty, so ExecuteReader throws into the general
        ' Catch below.
        Select Case Orden
            Case 0
                If sentencia_where.Trim = "" Then
                    ' Left-pads the number with zeros to ten characters so that text ordering
                    ' matches numeric ordering: "42" becomes "0000000042" and sorts before
                    ' "0000000100". A value longer than ten characters makes REPLICATE's count
                    ' negative, which gives NULL, and those rows sort first.
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion, " & _
                         "/*Para ordene correctamente by mgarcia 16/03/2006*/replicate('0',10-len(" & nombre_campo_numcodigo & "))+ltrim(rtrim(" & nombre_campo_numcodigo & ")) as NumCodigoOrden FROM " & _
                        nombre_tabla & " where CODEMPRESA = " & codigo_empresa & " " & sentencia_where & " ORDER BY NumCodigoOrden /*end orden*/"
                Else
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion, " & _
                                         "/*Para ordene correctamente by mgarcia 16/03/2006*/replicate('0',10-len(" & nombre_campo_numcodigo & "))+ltrim(rtrim(" & nombre_campo_numcodigo & ")) as NumCodigoOrden FROM " & _
                            nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & "  ORDER BY NumCodigoOrden /*end orden*/"
                End If
            Case 1
                If sentencia_where.Trim = "" Then
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " & _
                        nombre_tabla & " where CODEMPRESA = " & codigo_empresa & " " & sentencia_where & " ORDER BY " & nombre_campo_descripcion & " "
                Else
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_descripcion & " "
                End If

        End Select

        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch ex As SqlClient.SqlException
            ser.Cerrar(cnn)
            MsgBox(ex.Message)
        Catch
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try
    End Function

End Class
