Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class Funcion

    ''' <summary>
    ''' Computes the weighted average cost of a product up to HastaFecha. A first query reads the
    ''' product's branch data: starting stock, closing cost, last cost, currency and decimals. A
    ''' second query lists sales, purchases, adjustments and returns from each branch's last
    ''' inventory date to HastaFecha, in date order. The average is seeded from the starting stock
    ''' and recomputed after each movement. The candecimal argument is overwritten from the
    ''' currency's decimals, and any error shows a message and returns 0.
    ''' </summary>
    Public Function CostoPromedio(ByVal EmpCodigo As Long, ByVal HastaFecha As String, ByVal codproducto As Long, ByVal candecimal As Integer) As Decimal
        Dim costopro1 As Decimal = 0
        Dim costo As Decimal = 0
        Dim cant As Decimal = 0
        Dim dr1 As SqlClient.SqlDataReader
        Dim dr2 As SqlClient.SqlDataReader
        Dim dr3 As SqlClient.SqlDataReader
        Dim codmone As Long = 0
        Dim base1 As New BD.ABD
        Dim base2 As New BD.ABD
        Dim base3 As New BD.ABD
        ' Three connections are used because the movement reader stays open while the fallback
        ' purchase query runs. A connection carries only one open reader at a time unless multiple
        ' active result sets are enabled.
        Dim cnn1 As New SqlConnection
        Dim cnn2 As New SqlConnection
        Dim cnn3 As New SqlConnection
        Dim consulta As String = ""
        consulta = "DECLARE @HASTA DATETIME, @PRODUCTO numeric(9), @DESSUCURSAL VARCHAR(5), @HASSUCURSAL VARCHAR(5), @empre numeric(9) " & _
              "SET @EMPRE  = " & EmpCodigo & " " & _
              "SET @HASTA  = @FECHAHASTA " & _
              "SET @PRODUCTO = '" & codproducto & "' " & _
             "SELECT PS.CODSUCURSAL, PS.CODPRODUCTO, PS.STOCKINICIAL, P.ULTIMOCOSTO, P.CODMONEDA, " & _
             "PS.ULTIMOINVENTARIO, PS.CANTIDAD, isnull(PS.COSTOPPALCIERRE,0) as COSTOPPALCIERRE, M.DECIMALES " & _
             "FROM PRODUCTOSUCURSAL PS, SUCURSAL S, PRODUCTOS P, MONEDA M " & _
             "WHERE PS.CODSUCURSAL = S.CODSUCURSAL AND " & _
             " P.CODPRODUCTO = PS.CODPRODUCTO AND P.CODPRODUCTO = @PRODUCTO " & _
             "AND P.CODMONEDA = M.CODMONEDA "

        cnn2 = base2.Abrir
        cmd = New SqlCommand(consulta, cnn2)
        ' HastaFecha goes in as a parameter, while the numeric company and product codes are
        ' concatenated into the text.
        cmd.Parameters.AddWithValue("@FECHAHASTA", If(HastaFecha, ""))
        dr1 = cmd.ExecuteReader
        Dim StockInicial As Decimal = 0
        Dim UltCosto As Decimal = 0
        Dim totalCant As Decimal = 0
        Dim totalImpo As Decimal = 0
        Dim total As Decimal = 0
        Dim Costo1 As Decimal = 0
        Dim CostoPPALCIERRE As Decimal = 0
        ' There is one row per branch of the product, and each row overwrites the values, so with
        ' several branches the last row read supplies them. NULL columns become 0.
        Do While dr1.Read
            If IsDBNull(dr1("STOCKINICIAL")) Then
                StockInicial = 0
            Else
                StockInicial = CDec(dr1("STOCKINICIAL"))
            End If
            If IsDBNull(dr1("COSTOPPALCIERRE")) Then
                CostoPPALCIERRE = 0
            Else
                CostoPPALCIERRE = CDec(dr1("COSTOPPALCIERRE"))
            End If
            If IsDBNull(dr1("ULTIMOCOSTO")) Then
                UltCosto = 0
            Else
                UltCosto = CDec(dr1("ULTIMOCOSTO"))
            End If
            If IsDBNull(dr1("CODMONEDA")) Then
                codmone = 0
            Else
                codmone = CLng(dr1("CODMONEDA"))
            End If
            ' A currency with 0 decimals rounds averages to whole units; any other value, such as
            ' 2, rounds to 5 places.
            If dr1("DECIMALES") = 0 Then
                candecimal = 0
            Else
                candecimal = 5
            End If
        Loop
        dr1.Close()

        sql = ""
        ' Each part of the UNION ALL yields the same columns. TIPOMOVIMIENTO 1 adds stock in the
        ' loop below and any other value subtracts: sales use 0, purchases and returns use 1, and
        ' adjustments pass TIPOAJUSTE through. Only purchases carry a cost: unit cost times
        ' COTIZACION1, divided by FACTORVENTA of the latest COTIZACION on or before the purchase
        ' date, or by 1 if none exists. For example, 10 at 7000 with factor 7000 gives 10. Dates
        ' are cut to the day and must fall between ULTIMOINVENTARIO and @HASTA, and sales count
        ' only with ESTADO 0 or 9.
        sql = "DECLARE @HASTA DATETIME, @PRODUCTO NUMERIC(9), @DESSUCURSAL VARCHAR(5), @HASSUCURSAL VARCHAR(5), @EMPRE NUMERIC(9), " & _
        "@MONE NUMERIC(9) " & _
        "SET @EMPRE  = " & EmpCodigo & " " & _
        "SET @HASTA  = @FECHAHASTA " & _
        "SET @PRODUCTO = '" & codproducto & "' " & _
        "SET @MONE = '" & codmone & "'  " & _
       "SELECT T.DESCOMPROBANTE AS DESCOMPROBANTE, V.NUMVENTA AS NUMMOVIMIENTO, V.FECHAVENTA AS FECHAMOVIMIENTO, " & _
       " VD.CANTIDADVENTA AS CANTIDADMOVIMIENTO, 0 AS TIPOMOVIMIENTO, 'VENTA' AS TIPOMOV, " & _
       " 0.00 AS COSTO, 0.00 AS COSTOPRO " & _
       " FROM VENTAS V, VENTASDETALLE VD, TIPOCOMPROBANTE T, PRODUCTOSUCURSAL PS  " & _
       " WHERE VD.CODPRODUCTO = @PRODUCTO AND V.CODEMPRESA = @EMPRE " & _
       " AND V.CODVENTA = VD.CODVENTA AND V.CODCOMPROBANTE = T.CODCOMPROBANTE  " & _
       " AND (V.ESTADO = 0 OR V.ESTADO = 9) " & _
       " AND VD.CODPRODUCTO = PS.CODPRODUCTO AND V.CODSUCURSAL = PS.CODSUCURSAL " & _
       " AND CAST(CONVERT(CHAR(10), V.FECHAVENTA,103) AS DATETIME)" & _
       " >= CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
       " AND CAST(CONVERT(CHAR(10), V.FECHAVENTA,103) AS DATETIME)" & _
       " <= (CAST(@HASTA AS DATETIME)) " & _
       " UNION ALL " & _
       " SELECT T.DESCOMPROBANTE AS DESCOMPROBANTE, C.NUMCOMPRA AS NUMMOVIMIENTO, C.FECHACOMPRA AS FECHAMOVIMIENTO, " & _
       " CD.CANTIDADCOMPRA AS CANTIDADMOVIMIENTO, 1 AS TIPOMOVIMIENTO, 'COMPRA' AS TIPOMOV, " & _
       " (CD.COSTOUNITARIO*C.COTIZACION1) /  " & _
       "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
       "(SELECT MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = @EMPRE AND CODMONEDA = @MONE " & _
       " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = @EMPRE AND CODMONEDA = @MONE),1) " & _
       " AS COSTO, 0.00 AS COSTOPRO " & _
       " FROM COMPRAS C, COMPRASDETALLE CD, TIPOCOMPROBANTE T, PRODUCTOSUCURSAL PS  " & _
       " WHERE CD.CODPRODUCTO = @PRODUCTO AND C.CODEMPRESA = @EMPRE " & _
       " AND C.CODCOMPRA = CD.CODCOMPRA AND C.CODCOMPROBANTE = T. CODCOMPROBANTE  " & _
       " AND CD.CODPRODUCTO = PS.CODPRODUCTO AND C.CODSUCURSAL = PS.CODSUCURSAL " & _
       " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME)" & _
       " >= CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
       " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME)" & _
       " <= (CAST(@HASTA AS DATETIME)) " & _
       " UNION ALL " & _
       " SELECT T.DESCOMPROBANTE AS DESCOMPROBANTE, A.NUMAJUSTE AS  NUMMOVIMIENTO, " & _
       " A.FECHAAJUSTE AS FECHAMOVIMIENTO, " & _
       " AD.CANTIDADAJUSTE AS CANTIDADMOVIMIENTO, A.TIPOAJUSTE AS TIPOMOVIMIENTO, " & _
       "'AJUSTE' AS TIPOMOV, " & _
       " 0.00 AS COSTO, 0.00 AS COSTOPRO " & _
       " FROM AJUSTE A, AJUSTEDETALLE AD, TIPOCOMPROBANTE T, PRODUCTOSUCURSAL PS  " & _
       " WHERE AD.CODPRODUCTO = @PRODUCTO AND A.CODEMPRESA = @EMPRE " & _
       " AND A.CODAJUSTE = AD.CODAJUSTE  " & _
       " AND A.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
       " AND AD.CODPRODUCTO = PS.CODPRODUCTO AND A.CODSUCURSAL = PS.CODSUCURSAL " & _
       " AND CAST(CONVERT(CHAR(10), A.FECHAAJUSTE,103) AS DATETIME) >= CAST(CONVERT(CHAR(10)," & _
       " PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
       " AND CAST(CONVERT(CHAR(10), A.FECHAAJUSTE,103) AS DATETIME)" & _
       " <= (CAST(@HASTA AS DATETIME)) " & _
       " UNION ALL " & _
       " SELECT T.DESCOMPROBANTE AS DESCOMPROBANTE, D.NUMDEVOLUCION AS NUMMOVIMIENTO," & _
       " D.FECHADEVOLUCION AS FECHAMOVIMIENTO, " & _
       " DD.CANTIDADDEVUELTA AS CANTIDADMOVIMIENTO, 1 AS TIPOMOVIMIENTO, 'DEVOLUCION' AS TIPOMOV, " & _
       " 0.00 AS COSTO, 0.00 AS COSTOPRO " & _
       " FROM DEVOLUCION D, DEVOLUCIONDETALLE DD, TIPOCOMPROBANTE T, PRODUCTOSUCURSAL PS  " & _
       " WHERE DD.CODPRODUCTO = @PRODUCTO AND D.CODEMPRESA = @EMPRE " & _
       " AND D.CODDEVOLUCION = DD.CODDEVOLUCION AND D.CODCOMPROBANTE = T. CODCOMPROBANTE  " & _
       " AND DD.CODPRODUCTO = PS.CODPRODUCTO AND D.CODSUCURSAL = PS.CODSUCURSAL " & _
       " AND CAST(CONVERT(CHAR(10), D.FECHADEVOLUCION,103) AS DATETIME)" & _
       " >= CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
       " AND CAST(CONVERT(CHAR(10), D.FECHADEVOLUCION,103) AS DATETIME)" & _
       " <= (CAST(@HASTA AS DATETIME)) ORDER BY FECHAMOVIMIENTO"

        Try
            cnn1 = base1.Abrir
            cmd = New SqlCommand(sql, cnn1)
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(HastaFecha, ""))
            dr2 = cmd.ExecuteReader
            'primera operacion.......
            totalCant = totalCant + StockInicial
            ' The seed values the starting stock at the closing cost; for example, 10 units at 5
            ' give totalCant 10, totalImpo 50 and an average of 5.
            totalImpo = totalImpo + (StockInicial * CostoPPALCIERRE)
            costopro1 = CostoPPALCIERRE

            ' When the seed gives no value, the cost of the earliest purchase in the window is
            ' used instead. That day's purchases are ordered by NUMCOMPRA descending and the loop
            ' keeps the last row, so the lowest NUMCOMPRA wins. With no purchase, Costo1 stays 0.
            If totalImpo = 0 Then
                'calculamos costo inicial
                consulta = ""
                consulta = "DECLARE @HASTA DATETIME, @PRODUCTO numeric(9), @DESSUCURSAL VARCHAR(5), @HASSUCURSAL VARCHAR(5), @empre numeric(9), @mone numeric(9) " & _
                      "SET @EMPRE  = " & EmpCodigo & " " & _
                      "SET @HASTA  = @FECHAHASTA " & _
                      "SET @PRODUCTO = '" & codproducto & "' " & _
                      "SET @MONE = '" & codmone & "' " & _
                "SELECT  (CD.COSTOUNITARIO*C.COTIZACION1) /  " & _
                "ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
                "(SELECT MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = @EMPRE AND CODMONEDA = @MONE " & _
                " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = @EMPRE AND CODMONEDA = @MONE),1)" & _
                " AS COSTOUNITARIO  " & _
                " FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS WHERE " & _
                "C.FECHACOMPRA = " & _
                " (SELECT MIN(C.FECHACOMPRA) AS MINIMO FROM COMPRASDETALLE CD, COMPRAS C, PRODUCTOSUCURSAL PS WHERE " & _
                " CD.CODPRODUCTO = @PRODUCTO AND " & _
                " C.CODEMPRESA = @EMPRE " & _
                " AND C.CODCOMPRA = CD.CODCOMPRA " & _
                " AND CD.CODPRODUCTO = PS.CODPRODUCTO " & _
                " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME) >= " & _
                 "CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
                " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME)" & _
                " <= (CAST(@HASTA AS DATETIME))) " & _
                " AND CD.CODPRODUCTO = @PRODUCTO AND " & _
                " C.CODEMPRESA = @EMPRE " & _
                " AND C.CODCOMPRA = CD.CODCOMPRA " & _
                " AND CD.CODPRODUCTO = PS.CODPRODUCTO " & _
                " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME) >= " & _
                 "CAST(CONVERT(CHAR(10), PS.ULTIMOINVENTARIO,103) AS DATETIME) " & _
                " AND CAST(CONVERT(CHAR(10), C.FECHACOMPRA,103) AS DATETIME)" & _
                " <= (CAST(@HASTA AS DATETIME)) " & _
                " ORDER BY NUMCOMPRA DESC "
                cnn3 = base3.Abrir
                cmd = New SqlCommand(consulta, cnn3)
                cmd.Parameters.AddWithValue("@FECHAHASTA", If(HastaFecha, ""))
                dr3 = cmd.ExecuteReader
                Do While dr3.Read
                    Costo1 = CDec(dr3("COSTOUNITARIO"))
                Loop
                dr3.Close()
                ' Only positive starting stock is valued. Otherwise totalImpo stays 0 while the
                ' average still takes the purchase cost.
                If StockInicial > 0 Then
                    totalImpo = StockInicial * Costo1
                End If
                costopro1 = Costo1
            End If

            ' si la operacion inicial da un costo "0" tomamos el ult costo que tiene el producto
            If totalImpo = 0 And UltCosto > 0 And costopro1 = 0 Then
                costopro1 = UltCosto
                If StockInicial > 0 Then
                    totalImpo = StockInicial * UltCosto
                    totalImpo = Math.Round(totalImpo, candecimal)
                End If
            End If

            ' Purchases enter at their own converted cost, while every other movement is valued at
            ' the running average, so it changes the totals without moving the average. Example:
            ' 10 at 5 gives 50; buying 10 at 7 gives 20 units and 120, average 6; selling 5 at 6
            ' gives 15 and 90, still 6. When totalCant reaches 0, the previous average is kept and
            ' no division is done.
            If dr2.HasRows = True Then
                Do While dr2.Read
                    cant = CDec(dr2("CANTIDADMOVIMIENTO"))
                    If dr2("TIPOMOV") = "COMPRA" Then
                        costo = CDec(dr2("COSTO"))
                    Else
                        costo = costopro1
                    End If
                    If dr2("TIPOMOVIMIENTO") = 1 Then
                        totalCant = totalCant + cant
                        totalImpo = totalImpo + (costo * cant)
                    Else
                        totalCant = totalCant - cant
                        totalImpo = totalImpo - (costo * cant)
                    End If
                    If totalCant <> 0 Then
                        costopro1 = Math.Round(totalImpo / totalCant, candecimal)
                    End If
                Loop
            Else
                ' Without movements, the average is recomputed from the seed only when both totals
                ' are nonzero; for example, 10 units and 80 give 8.
                If totalCant <> 0 And totalImpo <> 0 Then
                    costopro1 = Math.Round(totalImpo / totalCant, candecimal)
                End If
            End If
            Return costopro1
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        Finally
            ' dr2 and dr3 are checked for Nothing because they are assigned only on some paths.
            ' dr1 was opened before this Try, so it always exists here. All three connections are
            ' closed whether or not they were opened.
            dr1.Close()
            If dr3 IsNot Nothing Then dr3.Close()
            If dr2 IsNot Nothing Then dr2.Close()
            cnn1.Close()
            cnn2.Close()
            cnn3.Close()
            base1.Cerrar(cnn1)
            base2.Cerrar(cnn2)
            base3.Cerrar(cnn3)
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the company's currencies, highest PRIORIDAD first.
    ''' CommandBehavior.CloseConnection ties the connection to the reader, so the caller must close
    ''' the reader to release it. If executing fails, the connection is closed and the error
    ''' rethrown.
    ''' </summary>
    Public Function lista_moneda(ByVal codigo_empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT CODMONEDA, " & _
                "NUMMONEDA, " & _
                "RTRIM(DESMONEDA) AS DESMONEDA, " & _
                "PRIORIDAD " & _
                "FROM MONEDA " & _
                "WHERE CODEMPRESA = '" & codigo_empresa & "' " & _
                "ORDER BY PRIORIDAD DESC"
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
    ''' Follows the same pattern as lista_moneda for customer types. There is no ORDER BY, so rows
    ''' come back in whatever order the server returns.
    ''' </summary>
    Public Function lista_TipoCliente(ByVal codigo_empresa As Long) As SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT CODTIPOCLIENTE, " & _
                "NUMTIPOCLIENTE, " & _
                "RTRIM(DESTIPOCLIENTE) AS TIPOCLIENTE " & _
                "FROM TIPOCLIENTE " & _
                "WHERE CODEMPRESA = '" & codigo_empresa & "' "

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

    ' VALIDACION DE DATOS DE INFORME....
    Public Function validated_rango_informe(ByRef textbox_desde As TextBox, ByRef textbox_hasta As TextBox) As Boolean
        ' Both codes are left-padded with zeros to 10 characters before a string comparison, so
        ' numeric codes compare by value. For example, "9" and "10" become "0000000009" and
        ' "0000000010", which passes. Math.Max leaves codes longer than 10 unpadded. When desde is
        ' greater, the hasta text is selected and focused and False is returned; an empty side
        ' skips the check.
        Dim Srelleno As String = "0000000000" 'Cantidad de Caracteres de relleno.... (Generalmente Codigos)
        If Not textbox_desde.Text.Trim.Length = 0 And Not textbox_hasta.Text.Trim.Length = 0 Then
            If Microsoft.VisualBasic.Left(Srelleno, Math.Max(0, Len(Srelleno) - Len(textbox_desde.Text.Trim))) + textbox_desde.Text.Trim > Microsoft.VisualBasic.Left(Srelleno, Math.Max(0, Len(Srelleno) - Len(textbox_hasta.Text.Trim))) + textbox_hasta.Text.Trim Then
                textbox_hasta.SelectionStart = 0
                textbox_hasta.SelectionLength = Len(textbox_hasta.Text)
                textbox_hasta.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    'ARMA LAS CONDICIONES DE SQL PARA EL INFORME....
    Public Function armar_condiciones_informe(ByVal condiciones As String, ByVal tabla_num_or_des As String, ByRef objeto_desde As Control, ByRef objeto_hasta As Control, Optional ByVal cantidad_ceros As Integer = 10, Optional ByVal control As Integer = 0) As String
        ' Retorna la condicion definitiva
        Dim sDesde As String = objeto_desde.Text.Trim.Replace("'", "''")
        ' Appends range conditions for a report to condiciones, which must already hold a complete
        ' condition because each addition starts with AND. Single quotes are doubled so the typed
        ' text stays inside the SQL literal; for example, O'Hara becomes O''Hara. control chooses
        ' code or name comparison, and any other value leaves the result as Nothing.
        Dim sHasta As String = objeto_hasta.Text.Trim.Replace("'", "''")

        'SI ES CERO HACE BUSQUEDA POR CODIGO
        If control = 0 Then
            If Not objeto_desde.Text.Trim.Length = 0 And Not objeto_hasta.Text.Trim.Length = 0 Then
                ' For codes, both the column and the typed bound are left-padded with zeros to
                ' cantidad_ceros through replicate and compared as strings. With 10, column 25 and
                ' bound 3 compare as 0000000025 >= 0000000003. Each bound is added only when its
                ' box is not empty, and ltrim removes the space placed before the typed text.
                condiciones = condiciones & " AND replicate('0'," & cantidad_ceros & "-len(" & tabla_num_or_des & "))+ltrim(rtrim(" & tabla_num_or_des & ")) >= replicate('0'," & cantidad_ceros & "-len('" & sDesde & "'))+ltrim(rtrim(' " & sDesde & "')) AND replicate('0'," & cantidad_ceros & "-len(" & tabla_num_or_des & "))+ltrim(rtrim(" & tabla_num_or_des & ")) <= replicate('0'," & cantidad_ceros & "-len('" & sHasta & "'))+ltrim(rtrim(' " & sHasta & "'))"
            End If
            If Not objeto_desde.Text.Trim.Length = 0 And objeto_hasta.Text.Trim.Length = 0 Then
                condiciones = condiciones & " AND replicate('0'," & cantidad_ceros & "-len(" & tabla_num_or_des & "))+ltrim(rtrim(" & tabla_num_or_des & ")) >= replicate('0'," & cantidad_ceros & "-len('" & sDesde & "'))+ltrim(rtrim(' " & sDesde & "'))"
            End If
            If objeto_desde.Text.Trim.Length = 0 And Not objeto_hasta.Text.Trim.Length = 0 Then
                condiciones = condiciones & " AND replicate('0'," & cantidad_ceros & "-len(" & tabla_num_or_des & "))+ltrim(rtrim(" & tabla_num_or_des & ")) <= replicate('0'," & cantidad_ceros & "-len('" & sHasta & "'))+ltrim(rtrim(' " & sHasta & "'))"
            End If
            armar_condiciones_informe = condiciones
        End If

        'SI ES UNO HACE BUSQUEDA POR NOMBRE
        If control = 1 Then
            If Not objeto_desde.Text.Trim.Length = 0 And Not objeto_hasta.Text.Trim.Length = 0 Then
                ' For names, the column is compared directly with the quoted bounds, using the
                ' database's string ordering.
                condiciones = condiciones & " AND " & tabla_num_or_des & " >= '" & sDesde & "' AND " & tabla_num_or_des & " <= '" & sHasta & "'"
            End If
            If Not objeto_desde.Text.Trim.Length = 0 And objeto_hasta.Text.Trim.Length = 0 Then
                condiciones = condiciones & " AND " & tabla_num_or_des & " >= '" & sDesde & "'"
            End If
            If objeto_desde.Text.Trim.Length = 0 And Not objeto_hasta.Text.Trim.Length = 0 Then
                condiciones = condiciones & " AND " & tabla_num_or_des & " <= '" & sHasta & "'"
            End If
            armar_condiciones_informe = condiciones
        End If
    End Function

    ''' <summary>
    ''' Compares the numeric Tags that codigo_rango stores in the two boxes. It returns "0" when the
    ''' range is valid, when either box is empty or when either Tag is not numeric. When desde
    ''' exceeds hasta, it clears and focuses the hasta box and returns the message text instead.
    ''' </summary>
    Public Function validacion_rango_informe_por_COD(ByRef textbox_rango_desde As TextBox, ByRef textbox_rango_hasta As TextBox) As String
        Dim sDescripcion As String = "0"
        If Not textbox_rango_desde.Text.Trim.Length = 0 And Not textbox_rango_hasta.Text.Trim.Length = 0 Then
            If IsNumeric(textbox_rango_desde.Tag) And IsNumeric(textbox_rango_hasta.Tag) Then
                If Val(textbox_rango_desde.Tag) > Val(textbox_rango_hasta.Tag) Then
                    sDescripcion = "El Hasta no puede ser menor al desde. Favor Verifique...."
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            End If
        End If
        validacion_rango_informe_por_COD = sDescripcion
    End Function

    ''' <summary>
    ''' Stores in the box's Tag whatever Descripcion_Tabla returns for the typed number, called on a
    ''' separate Funcion instance so this instance's fields are untouched. The return value is
    ''' always "0".
    ''' </summary>
    Public Function codigo_rango(ByRef textbox_rango As TextBox, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim info As New Funcion
        Dim sDescripcion As String = "0"
        If textbox_rango.Text.Trim <> "" Then
            textbox_rango.Tag = info.Descripcion_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_rango.Text, codigo_empresa)
        End If
        codigo_rango = sDescripcion
    End Function

    ''' <summary>
    ''' Reads one column of the first row matching campo_buscado and the company, as Decimal. Table
    ''' and column names are pasted into the SQL, while the values are parameters. No row, NULL or a
    ''' non-numeric value makes the read or CDec throw inside the inner Try, giving 0. Errors
    ''' executing the query reach the caller.
    ''' </summary>
    Public Function TraeImporte(nombre_campo As String, nombre_tabla As String, campo_buscado As String, variable_ingresada As String, codigo_empresa As String) As Decimal
        Dim importe_retorno As Decimal = 0
        ser = New BD.ABD
        cnn = ser.Abrir()
        sql = ""
        sql = "SELECT " & nombre_campo & " AS importe" & _
              " FROM " & nombre_tabla & _
              " where " & campo_buscado & " = @VALOR" & _
              " and codempresa = @EMPRESA "
        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@VALOR", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@EMPRESA", If(codigo_empresa, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                importe_retorno = CDec(dr("importe"))
            Catch
                importe_retorno = 0
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ser.Cerrar(cnn)
        End Try
        TraeImporte = importe_retorno
    End Function

    ''' <summary>
    ''' Math.Round rounds to even by default, so 2.5 to 0 places would give 2. Adding 0.01 when the
    ''' fraction is exactly .5 makes it 2.51, which rounds to 3. With decimals above 0 the default
    ''' rule applies unchanged; for example, 1.125 to 2 places gives 1.12.
    ''' </summary>
    Function Ajuste(ByVal importe As Decimal, ByVal candecimales As Integer)
        If importe - Int(importe) = 0.5 And candecimales = 0 Then
            importe = importe + 0.01
        End If
        importe = Math.Round(importe, candecimales)
        Ajuste = importe
    End Function

    ''' <summary>
    ''' Maps 1 to 12 to Spanish month names. The array has 13 slots, so 0 returns Nothing and any
    ''' value outside 0 to 12 throws IndexOutOfRangeException.
    ''' </summary>
    Function textomes(ByRef mes As Integer) As String
        Dim text(12) As String
        text(1) = "Enero"
        text(2) = "Febrero"
        text(3) = "Marzo"
        text(4) = "Abril"
        text(5) = "Mayo"
        text(6) = "Junio"
        text(7) = "Julio"
        text(8) = "Agosto"
        text(9) = "Setiembre"
        text(10) = "Octubre"
        text(11) = "Noviembre"
        text(12) = "Diciembre"
        textomes = text(mes)
        Return textomes
    End Function

    ''' <summary>
    ''' Returns the company's payroll settings, with defaults for missing values: 8 working hours,
    ''' 30 working days and 0 for each MOVI column. Each MOVI column is renamed to a descriptive
    ''' alias. The Catch is empty and Sueldo is assigned only after the fill, so on any error the
    ''' caller receives Nothing.
    ''' </summary>
    Function Sueldo(ByRef empresa As Long) As DataTable
        Dim dt As New DataTable("SUELDOS")
        dt.Rows.Clear()

        ser = New BD.ABD
        cnn = ser.Abrir()
        Try
            sql = ""
            sql = "SELECT ISNULL(HORASLABORALES, 8) AS HORASLABORALES, ISNULL(DIASLABORALES, 30) AS DIASLABORALES, ISNULL(MOVI1, 0) AS AUSENCIAS, " & _
                  "ISNULL(MOVI2, 0) AS HORASEXTRASNORMALES, ISNULL(MOVI3, 0) AS HORASEXTRASNOCTURNAS, ISNULL(MOVI4, 0) AS BONIFICACIONFAMILIAR, " & _
                  "ISNULL(MOVI5, 0) AS VACACIONES, ISNULL(MOVI6, 0) AS AGUINALDO, ISNULL(MOVI7, 0) AS SUELDO, ISNULL(MOVI8, 0) AS IPS, " & _
                  "ISNULL(MOVI9, 0) AS MASCULINO, ISNULL(MOVI10, 0) AS FEMENINO, ISNULL(MOVI11, 0) AS SUPERVISOR, " & _
                  "ISNULL(MOVI12, 0) AS EMPLEADOS, ISNULL(MOVI13, 0) AS OBRERO, ISNULL(MOVI14, 0) AS MENOR " & _
                  "FROM SUELDOCONFIG WHERE CODEMPRESA = " & empresa & ""
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Sueldo = dt
        Catch ex As Exception
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
End Class
