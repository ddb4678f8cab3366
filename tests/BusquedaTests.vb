Imports System.Data.SqlClient

' Jobs 12-16, 18-20 and 33: maximums and counts, code checks, descriptions, combo lists, search grids,
' default rows, the fiscal period, movement and voucher lookups, duplicates.
Public Class BusquedaTests
    ''' <summary>
    ''' xUnit builds a new BusquedaTests for every Fact, so each test gets its own Funcion;
    ''' GrillasDeBusqueda calls several grid methods on this one instance in a row.
    ''' </summary>
    Private ReadOnly f As New Funcion.Funcion

    ''' <summary>
    ''' Gives the named column of every row as trimmed text, in the table's own row order; CStr
    ''' throws on a DBNull cell, so it suits only columns the test fills.
    ''' </summary>
    Private Shared Function Columna(ByVal tabla As DataTable, ByVal nombre As String) As String()
        Return tabla.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(nombre)).Trim()).ToArray()
    End Function

    <Fact>
    Sub MaximosYCantidades()
        ' Every test here keeps to its own company number (1200 here, 1300 next, and so on), so
        ' filters on CODEMPRESA see only its rows; the codes go in out of order, so 1205, the
        ' highest, is not the last row written.
        Sql("INSERT INTO RANGOSACTIVOS VALUES (1201, 1200), (1205, 1200), (1203, 1200)")
        Sql("INSERT INTO CONCOMPRAS (CODCONCOMPRA, CODEMPRESA, CODASIENTO, FECCOMPROBANTE) VALUES (1201, 1200, 7, '01/01/1990'), (1202, 1200, 9, '02/01/1990')")
        ' Company 1299 has no ranges, and the expected answer is then 0, not Nothing.
        Assert.Equal(1205, f.Maximo("CODRANGO", "RANGOSACTIVOS WHERE CODEMPRESA = 1200"))
        Assert.Equal(0, f.Maximo("CODRANGO", "RANGOSACTIVOS WHERE CODEMPRESA = 1299"))
        Using cnn As SqlConnection = New Funcion.BD.ABD().Abrir()
            ' MaximoMas1 works on the caller's open connection: 1205 + 1 = 1206, and a company
            ' with no rows gives 1.
            Assert.Equal(1206, f.MaximoMas1("CODRANGO", "RANGOSACTIVOS WHERE CODEMPRESA = 1200", cnn))
            Assert.Equal(1, f.MaximoMas1("CODRANGO", "RANGOSACTIVOS WHERE CODEMPRESA = 1299", cnn))
            ' The caller's connection is already in the session count taken after the first call,
            ' so this fails only if MaximoMas1 opens connections of its own and leaves them open.
            SinConexionesAbiertas(Sub() f.MaximoMas1("CODRANGO", "RANGOSACTIVOS", cnn))
        End Using
        ' CODASIENTO 7 and 9 were written for company 1200, so the last one is "9", as text; a
        ' company with none gives "0".
        Assert.Equal("9", f.UltimoAsiento("CODASIENTO", "CONCOMPRAS", "1200"))
        Assert.Equal("0", f.UltimoAsiento("CODASIENTO", "CONCOMPRAS", "1299"))
        Assert.Equal(3, f.Cantidad_De_Registros("RANGOSACTIVOS WHERE CODEMPRESA = 1200"))
        ' Counted before and after one SISTEMAS insert, so rows other tests add don't change the
        ' outcome; the count comes back as text, hence the CStr.
        Dim sistemas As Long = f.Cantidad_De_Registros_Sin_Empresa("CODSISTEMAS")
        Sql("INSERT INTO SISTEMAS (CODSISTEMAS, CODEMPRESA) VALUES (1201, 1200)")
        Assert.Equal(CStr(sistemas + 1), f.Cantidad_De_Registros_Sin_Empresa("CODSISTEMAS"))
        ' MinimoFecha takes no company, so these 1990 dates (day first, as every literal here)
        ' must be older than the other CONCOMPRAS rows these tests write, which date from 2025 and
        ' 2026.
        Assert.Equal(#1/1/1990#, CDate(f.MinimoFecha("FECCOMPROBANTE", "CONCOMPRAS")))
        Assert.Equal(1205, f.BUSCAR_CODRANGO("", "", "", "", "1200"))
        Assert.Equal(0, f.BUSCAR_CODRANGO("", "", "", "", "1299"))
    End Sub

    <Fact>
    Sub ValidacionesDeCodigo()
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, DECIMALES) VALUES (1301, 1300, 'M1301', 'Dólar', 2), (1302, 1300, 'M1302', 'Euro', NULL)")
        Assert.Equal(1301, f.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", "M1301", "1300"))
        Assert.Equal(1302, f.Validar_Tabla_Sin_Empresa("CODMONEDA", "MONEDA", "NUMMONEDA", "M1302"))
        ' The last argument is a range: between 1300 and 1301 only CODMONEDA 1301 qualifies.
        Assert.Equal(1301, f.Validar_Tabla_Con_Rangos("CODMONEDA", "MONEDA", "CODMONEDA", "1300 and 1301"))
        ' Text bounds are expected to work both bare, as here, and already quoted, as on the next
        ' line.
        Assert.Equal(1301, f.Validar_Tabla_Con_Rangos("CODMONEDA", "MONEDA", "NUMMONEDA", "M1301 AND M1301"))
        Assert.Equal(1301, f.Validar_Tabla_Con_Rangos("CODMONEDA", "MONEDA", "NUMMONEDA", "'M1301' AND 'M1301'"))
        Assert.True(f.Validar_Tabla_cod_string("CODMONEDA", "MONEDA", "NUMMONEDA", "M1301", "1300"))
        ' The condition ends in its operator and the company number goes in separately, the same
        ' pattern Buscar_Tabla, Buscar_Where and the grids use.
        Assert.True(f.Validar_NumCodigo("CODMONEDA", "MONEDA", "CODEMPRESA =", 1300))
        Assert.Equal(2, f.Validar_Tabla_Null("DECIMALES", "MONEDA", "NUMMONEDA", "M1301", "1300"))
        Assert.Equal("Euro", f.Validar_Tabla_Sin_Empresa_TEX("DESMONEDA", "MONEDA", "NUMMONEDA", "M1302").TrimEnd())
        Assert.True(f.ExisteResgistroParaMiEmpresa("MONEDA", 1300))
        ' The result column is named NUMCODIGO, not NUMMONEDA.
        Assert.Equal({"M1302"}, Columna(f.DsRecorrerTabla("NUMMONEDA", "MONEDA", "DESMONEDA", "Euro", 1300).Tables(0), "NUMCODIGO"))
        Sql("INSERT INTO SISTEMAS (CODSISTEMAS, CODEMPRESA, DESSISTEMAS) VALUES (1301, 1300, 'Ventas 1300')")
        Sql("INSERT INTO MODULOS (CODMODULO, CODSISTEMAS, CODEMPRESA) VALUES (1301, 1301, 1300)")
        ' The name works as a LIKE pattern: "Ventas 13%" matches "Ventas 1300", and the plain name
        ' matches too.
        Assert.True(f.SistemasExiste("Ventas 13%", 1300))
        Assert.True(f.SistemasExiste("Ventas 1300", 1300))
        Assert.True(f.ModulosExiste(1301, 1301, 1300))
    End Sub

    ''' <summary>
    ''' Each lookup names a value or company no test writes ("NADA", 1399, codes 1390 to 1399), so
    ''' this passes whether or not ValidacionesDeCodigo ran first; not found gives 0, "0" as text,
    ''' False or an empty table.
    ''' </summary>
    <Fact>
    Sub ValidacionesDeCodigoQueNoExiste()
        Assert.Equal(0, f.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", "NADA", "1300"))
        Assert.Equal(0, f.Validar_Tabla_Sin_Empresa("CODMONEDA", "MONEDA", "NUMMONEDA", "NADA"))
        Assert.Equal(0, f.Validar_Tabla_Con_Rangos("CODMONEDA", "MONEDA", "CODMONEDA", "1390 and 1399"))
        Assert.False(f.Validar_Tabla_cod_string("CODMONEDA", "MONEDA", "NUMMONEDA", "NADA", "1300"))
        Assert.False(f.Validar_NumCodigo("CODMONEDA", "MONEDA", "CODEMPRESA =", 1399))
        Assert.Equal(0, f.Validar_Tabla_Null("DECIMALES", "MONEDA", "NUMMONEDA", "NADA", "1300"))
        Assert.Equal("0", f.Validar_Tabla_Sin_Empresa_TEX("DESMONEDA", "MONEDA", "NUMMONEDA", "NADA"))
        Assert.False(f.ExisteResgistroParaMiEmpresa("MONEDA", 1399))
        Assert.Empty(f.DsRecorrerTabla("NUMMONEDA", "MONEDA", "DESMONEDA", "Nada", 1300).Tables(0).Rows)
        Assert.False(f.SistemasExiste("Nada", 1300))
        Assert.False(f.ModulosExiste(1399, 1301, 1300))
    End Sub

    <Fact>
    Sub DescripcionesEImportes()
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA) VALUES (1401, 1400, 'M1401', 'Real')")
        ' Filled by position; 1350.25 is the value TraeImporte reads back below as FACTORVENTA.
        Sql("INSERT INTO COTIZACION VALUES (1401, 1400, '01/02/2026', 1350.25, 1340)")
        Assert.Equal("Real", f.Descripcion_Tabla("DESMONEDA", "MONEDA", "NUMMONEDA", "M1401", "1400"))
        Assert.Equal("0", f.Descripcion_Tabla("DESMONEDA", "MONEDA", "NUMMONEDA", "M1401", "1499"))
        Assert.Equal("Real", f.Descripcion_TablaOtro("DESMONEDA", "MONEDA", "CODMONEDA", "1401", 0))
        Assert.Equal("0", f.Descripcion_TablaOtro("DESMONEDA", "MONEDA", "CODMONEDA", "1499", 0))
        Assert.Equal("Real", f.Descripcion_Tabla_sin_Empresa("DESMONEDA", "MONEDA", "NUMMONEDA", "M1401"))
        Assert.Equal("0", f.Descripcion_Tabla_sin_Empresa("DESMONEDA", "MONEDA", "NUMMONEDA", "NADA"))
        Assert.Equal(1350.25D, f.TraeImporte("FACTORVENTA", "COTIZACION", "CODMONEDA", "1401", "1400"))
        Assert.Equal(0D, f.TraeImporte("FACTORVENTA", "COTIZACION", "CODMONEDA", "1401", "1499"))
    End Sub

    <Fact>
    Sub ListasParaCombos()
        ' NUMMONEDA is text, so '10', '9' and '30' sort '10' < '30' < '9' as plain text but 9, 10,
        ' 30 by value; the calls below differ on exactly that.
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD) VALUES (1501, 1500, '10', 'Zloty', 0), (1502, 1500, '9', 'Austral', 1), (1503, 1500, '30', 'Marco', 0)")
        ' Order 0 sorts by CODMONEDA, order 1 by DESMONEDA (Austral 1502, Marco 1503, Zloty 1501),
        ' order 2 by NUMMONEDA as plain text (1501 '10', 1503 '30', 1502 '9').
        Assert.Equal({"1501", "1502", "1503"}, Filas(f.Buscar("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "1500", 0)))
        Assert.Equal({"1502", "1503", "1501"}, Filas(f.Buscar("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "1500", 1)))
        Assert.Equal({"1501", "1503", "1502"}, Filas(f.Buscar("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "1500", 2)))
        Assert.Equal({"10", "30", "9"}, Filas(f.Buscar_Tabla("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "CODEMPRESA =", 1500, 0), "NumCodigo"))
        Assert.Equal({"Austral", "Marco", "Zloty"}, Filas(f.Buscar_Tabla("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "CODEMPRESA =", 1500, 1), "Descripcion"))
        ' numbers as text order by their value once padded with zeros
        Assert.Equal({"9", "10", "30"}, Filas(f.Buscar_Where("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "", 1500, 0), "NumCodigo"))
        Assert.Equal({"9", "10", "30"}, Filas(f.Buscar_Where("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "CODEMPRESA =", 1500, 0), "NumCodigo"))
        Assert.Equal({"Austral", "Marco", "Zloty"}, Filas(f.Buscar_Where("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "", 1500, 1), "Descripcion"))
        ' Austral, the only currency with PRIORIDAD 1, comes first; Zloty then Marco is both their
        ' CODMONEDA and their NUMMONEDA text order, so this line doesn't tell which of those
        ' breaks the tie.
        Assert.Equal({"Austral", "Zloty", "Marco"}, Filas(f.lista_moneda(1500), "DESMONEDA"))

        ' The third, fourth and fifth values sort differently ('3','1','2'; Caja, Bancos,
        ' Deudores; B, C, A), so each BuscarCuenta order shows its key: 1 by name, 2 by number
        ' text, 3 by letter.
        Sql("INSERT INTO PLANCUENTAS VALUES (1501, 1500, '3', 'Caja', 'B'), (1502, 1500, '1', 'Bancos', 'C'), (1503, 1500, '2', 'Deudores', 'A')")
        Assert.Equal({"1502", "1501", "1503"}, Filas(f.BuscarCuenta("1500", 1)))
        Assert.Equal({"1502", "1503", "1501"}, Filas(f.BuscarCuenta("1500", 2)))
        Assert.Equal({"1503", "1501", "1502"}, Filas(f.BuscarCuenta("1500", 3)))

        ' 1502 goes in first, so order 0 giving 1501, 1502 shows a sort by code rather than
        ' insertion order; order 1 sorts by description, Mayorista before Particular.
        Sql("INSERT INTO TIPOCLIENTE VALUES (1502, 1500, '2', 'Mayorista'), (1501, 1500, '1', 'Particular')")
        Assert.Equal({"1501", "1502"}, Filas(f.ConBuscar("CODTIPOCLIENTE", "DESTIPOCLIENTE", "TIPOCLIENTE", 0)))
        Assert.Equal({"1502", "1501"}, Filas(f.ConBuscar("CODTIPOCLIENTE", "DESTIPOCLIENTE", "TIPOCLIENTE", 1)))
        Assert.Equal({"Mayorista", "Particular"}, Filas(f.lista_TipoCliente(1500), "TIPOCLIENTE"))

        ' closing a list closes its connection, and so does an error
        SinConexionesAbiertas(
            Sub()
                Filas(f.Buscar("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "1500"))
                Filas(f.BuscarCuenta("1500", 1))
                Filas(f.Buscar_Tabla("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "CODEMPRESA =", 1500))
                Filas(f.Buscar_Where("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "", 1500))
                ' Order 2 is expected to make Buscar_Where throw, though Buscar accepts order 2.
                Assert.Throws(Of InvalidOperationException)(Function() f.Buscar_Where("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "", 1500, 2))
                Filas(f.lista_moneda(1500))
                Filas(f.ConBuscar("CODTIPOCLIENTE", "DESTIPOCLIENTE", "TIPOCLIENTE"))
                Filas(f.lista_TipoCliente(1500))
            End Sub)
    End Sub

    <Fact>
    Sub GrillasDeBusqueda()
        ' Codes '10', '2', '30' again differ between text and number order, and PRIORIDAD splits
        ' the rows 0, 0, 1 for the grouped grid below.
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD, SIMBOLO) VALUES (1601, 1600, '10', 'Zloty', 0, 'zl'), (1602, 1600, '2', 'Austral', 0, 'A'), (1603, 1600, '30', 'Marco', 1, 'M')")
        Assert.Equal({"2", "10", "30"}, Columna(f.Buscar_Datos("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "", 1600, 0), "NUMCODIGO"))
        Assert.Equal({"Austral", "Marco", "Zloty"}, Columna(f.Buscar_Datos("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", "CODEMPRESA =", 1600, 1), "DESCRIPCION"))

        ' a caller's range from two text boxes, as armar_condiciones_informe writes it
        Dim condicion As String = f.armar_condiciones_informe("1 = 1", "NUMMONEDA", New TextBox With {.Text = "2"}, New TextBox With {.Text = "10"}) & " AND CODEMPRESA ="
        Dim grilla As DataTable = f.CargarBuscadorGrilla("MONEDA", "CODMONEDA", "NUMMONEDA", "DESMONEDA", "1600", 0, condicion, , , , "SIMBOLO")
        ' Both columns are sorted in the test before comparing, so the grid's row order isn't
        ' checked; ordinal comparison puts "A" before "zl" whatever the culture.
        Assert.Equal({"1601", "1602"}, Columna(grilla, "CODIGO").OrderBy(Function(c) c))
        Assert.Equal({"A", "zl"}, Columna(grilla, "CAMPO1").OrderBy(Function(c) c, StringComparer.Ordinal))
        ' Grouped by PRIORIDAD with COUNT(*) > 1: group 0 holds Zloty and Austral (2 rows), group
        ' 1 only Marco (1 row), so one row is kept, with MAX(DESMONEDA) = Zloty; it is checked
        ' only after the _Dig grid has run.
        Dim grupos As DataTable = f.CargarBuscadorGrilla("MONEDA", "PRIORIDAD", "COUNT(*)", "MAX(DESMONEDA)", "1600", 0, , "PRIORIDAD", "COUNT(*) > 1")

        ' the _Dig grid on the same Funcion, right after a grid of counts: both keep their own rows
        Sql("INSERT INTO TIPOCOMPROBANTE VALUES (1601, 'FC', 'Factura contado')")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCOMPROBANTE, NUMVENTA) VALUES (1601, 1600, 1601, '001-0001')")
        ' The join condition ends in "V.CODEMPRESA =" for the company number, as the other
        ' conditions do.
        Dim dig As DataTable = f.CargarBuscadorGrilla_Dig("VENTAS V, TIPOCOMPROBANTE TC", "V.CODVENTA", "V.NUMVENTA", "TC.DESCOMPROBANTE", "1600", 0, "V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODEMPRESA =")
        Assert.Equal({"001-0001"}, Columna(dig, "NUMCODIGO"))
        Assert.Equal({"FC"}, Columna(dig, "CAMPO5"))
        Assert.Equal({"Zloty"}, Columna(grupos, "DESCRIPCION"))

        Assert.Equal({"Austral", "Marco", "Zloty"}, Columna(f.CargarBuscadorGrillaCOPIA("MONEDA", "CODMONEDA", "NUMMONEDA", "DESMONEDA", "1600", 1), "DESCRIPCION"))
        ' CAMPO1 comes back A, M, zl, which is NUMMONEDA order neither as text ('10','2','30') nor
        ' by value (2, 10, 30).
        Assert.Equal({"A", "M", "zl"}, Columna(f.CargarBuscadorGrillaCOPIA("MONEDA", "CODMONEDA", "NUMMONEDA", "DESMONEDA", "1600", 2, , , , , "SIMBOLO"), "CAMPO1"))
        SinConexionesAbiertas(
            Sub()
                f.CargarBuscadorGrilla("MONEDA", "CODMONEDA", "NUMMONEDA", "DESMONEDA", "1600", 0)
                f.CargarBuscadorGrillaCOPIA("MONEDA", "CODMONEDA", "NUMMONEDA", "DESMONEDA", "1600", 0)
                f.CargarBuscadorGrilla_Dig("VENTAS V, TIPOCOMPROBANTE TC", "V.CODVENTA", "V.NUMVENTA", "TC.DESCOMPROBANTE", "1600", 0, "V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODEMPRESA =")
            End Sub)
    End Sub

    <Fact>
    Sub FilasPredeterminadas()
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD, SIMBOLO) VALUES (1801, 1800, 'GS', 'Guaraní', 1, 'Gs.'), (1802, 1800, 'USD', 'Dólar', 0, 'US$')")
        ' Guaraní is the only row with PRIORIDAD 1, so it is the default, and "Gs." is its symbol.
        Assert.Equal({"Guaraní"}, Columna(f.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", 1800).Tables(0), "DESMONEDA"))
        Assert.Equal({"Gs."}, Columna(f.Moneda_Predeterminada(1800).Tables(0), "SIMBOLO"))
        Assert.True(f.ExistePrioridad("MONEDA", "CODMONEDA", 1800))
        ' Afterwards no MONEDA row of company 1800 is expected to keep a priority, so the default
        ' comes back empty.
        Assert.True(f.EstablerPrioridad("MONEDA", 7, "1800"))
        Assert.False(f.ExistePrioridad("MONEDA", "CODMONEDA", 1800))
        Assert.Empty(f.Moneda_Predeterminada(1800).Tables(0).Rows)
        ' Both currencies, not only the one with the priority, must carry user 7 and a FECGRA of
        ' today or later; f.ExecuteScalar gives the count as text.
        Assert.Equal("2", f.ExecuteScalar("SELECT COUNT(*) FROM MONEDA WHERE CODEMPRESA = 1800 AND CODUSUARIO = 7 AND FECGRA >= '" & Today.ToString("dd/MM/yyyy") & "'"))
    End Sub

    <Fact>
    Sub PeriodoFiscal()
        Sql("INSERT INTO CONPARAMETRO VALUES (1900, '01/07/2025', '30/06/2026')")
        Assert.Equal(#7/1/2025#, CDate(f.Periodo_Fecha_Inicio(1900)))
        Assert.Equal(#6/30/2026#, CDate(f.Periodo_Fecha_Fin(1900)))
        ' One date inside, then the day after the end and the day before the start, so each limit
        ' is tested one day beyond it.
        Assert.True(f.FechaEnPeriodo("15/01/2026", 1900))
        Assert.False(f.FechaEnPeriodo("01/07/2026", 1900))
        Assert.False(f.FechaEnPeriodo("30/06/2025", 1900))
    End Sub

    <Fact>
    Sub MovimientosYComprobantes()
        ' Company 2000's period is all of 2026, so rows dated 2025 and 2024 below fall outside it.
        Sql("INSERT INTO CONPARAMETRO VALUES (2000, '01/01/2026', '31/12/2026')")
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, APELLIDO, NOMBRE) VALUES (2001, 2000, 'Benítez', 'Ana'), (2002, 2000, 'Acosta', 'Luis'), (2003, 2000, 'Cabral', 'Eva')")
        Sql("INSERT INTO CONCOMPRAS VALUES (2001, 2000, 21, 2001, '10/02/2026'), (2002, 2000, 22, 2002, '05/03/2025')")
        ' BuscarMovimiento is not limited to the period: both purchases come back, the 2025 one
        ' included.
        Assert.Equal({"2002", "2001"}, Filas(f.BuscarMovimiento(2000, 1)))
        ' With the columns named, order 2 lists CODASIENTO values, 21 then 22, under NumCodigo.
        Assert.Equal({"21", "22"}, Filas(f.BuscarMovimiento(2000, 2, "CODCONCOMPRA", "CODASIENTO", "CODPROVEEDOR", "FECCOMPROBANTE", "CONCOMPRAS", "CODEMPRESA"), "NumCodigo"))
        Assert.Equal(2, Filas(f.BuscarMovimiento(2000, 3)).Count)
        ' within the fiscal period only
        Assert.Equal({"2001"}, Filas(f.BuscarMovimientoCompra(2000, 1)))
        Assert.Equal({"21"}, Filas(f.BuscarMovimientoCompra(2000, 2, "LC.CODCONCOMPRA", "LC.CODASIENTO", "LC.CODPROVEEDOR", "LC.FECCOMPROBANTE", "CONCOMPRAS LC", "LC.CODEMPRESA"), "NumCodigo"))
        Assert.Equal({#2/10/2026#}, Filas(f.BuscarMovimientoCompra(2000, 3)).Select(Function(d) CDate(d)))

        Sql("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, APELLIDO, NOMBRE) VALUES (2001, 2000, 'Duarte', 'Ana'), (2002, 2000, 'Aquino', 'Juan')")
        ' Sale 2002 is dated 2024, so only 2001 (asiento 31, 20 April 2026) comes back below.
        Sql("INSERT INTO CONVENTAS VALUES (2001, 2000, 31, 2001, '20/04/2026'), (2002, 2000, 32, 2002, '20/04/2024')")
        Assert.Equal({"2001"}, Filas(f.BuscarMovimientoVenta(2000, 1)))
        Assert.Equal({"31"}, Filas(f.BuscarMovimientoVenta(2000, 2, "LC.CODCONVENTA", "LC.CODASIENTO", "LC.CODCLIENTE", "LC.FECCOMPROBANTE", "CONVENTAS LC", "LC.CODEMPRESA"), "NumCodigo"))
        Assert.Equal({#4/20/2026#}, Filas(f.BuscarMovimientoVenta(2000, 3)).Select(Function(d) CDate(d)))

        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODCLIENTE, FECHAVENTA) VALUES (2001, 2000, 2002, '03/05/2026'), (2002, 2000, 2002, '01/05/2026')")
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODEMPRESA, CODPROVEEDOR, FECHACOMPRA) VALUES (2001, 2000, 2003, '07/05/2026')")
        ' Two sales of client 2002 give a single row, described as surname, comma, name.
        Assert.Equal({"2002"}, Filas(f.BuscarComprobanteVenta(2000, 1)))
        Assert.Equal({"Aquino, Juan"}, Filas(f.BuscarComprobanteVenta(2000, 1), "Descripcion"))
        ' With the CLIENTES columns named, every client of company 2000 is listed, 2001 included
        ' though it has no sale.
        Assert.Equal({"2001", "2002"}, Filas(f.BuscarComprobanteVenta(2000, 2, "CODCLIENTE", "CODCLIENTE", "APELLIDO", "NOMBRE", "CLIENTES", "CODEMPRESA"), "Codigo"))
        ' Earliest first: 1 May before 3 May, though 3 May was inserted first.
        Assert.Equal({#5/1/2026#, #5/3/2026#}, Filas(f.BuscarComprobanteVenta(2000, 3)).Select(Function(d) CDate(d)))
        Assert.Equal({"Cabral, Eva"}, Filas(f.BuscarComprobanteCompra(2000, 1), "Descripcion"))
        Assert.Equal({"2001", "2002", "2003"}, Filas(f.BuscarComprobanteCompra(2000, 2, "CODPROVEEDOR", "CODPROVEEDOR", "APELLIDO", "NOMBRE", "PROVEEDOR", "CODEMPRESA"), "Codigo"))
        Assert.Equal({#5/7/2026#}, Filas(f.BuscarComprobanteCompra(2000, 3)).Select(Function(d) CDate(d)))
        SinConexionesAbiertas(
            Sub()
                Filas(f.BuscarMovimiento(2000, 1))
                Filas(f.BuscarMovimientoCompra(2000, 1))
                Filas(f.BuscarMovimientoVenta(2000, 1))
                Filas(f.BuscarComprobanteVenta(2000, 1))
                Filas(f.BuscarComprobanteCompra(2000, 1))
            End Sub)
    End Sub

    <Fact>
    Sub ProveedoresYClientesDuplicados()
        ' P1 and P2 share NUMEROTOL T3301 while P3 has T3303 alone; both values have a
        ' COMIBANDETALLE row, so only the shared one makes duplicates.
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NUMPROVEEDOR, APELLIDO, NUMEROTOL) VALUES (3301, 3300, 'P1', 'Uno', 'T3301'), (3302, 3300, 'P2', 'Dos', 'T3301'), (3303, 3300, 'P3', 'Tres', 'T3303')")
        Sql("INSERT INTO COMIBANDETALLE VALUES ('T3301', 1, 0), ('T3303', 1, 0)")
        Assert.Equal({"P1", "P2"}, Filas(f.VerificaDuplicadosProveedores(3300), "NUMPROVEEDOR").OrderBy(Function(p) p))
        Assert.Empty(Filas(f.VerificaDuplicadosProveedores(3399)))

        Sql("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, NUMCLIENTE, APELLIDO, NOMBRE, CODPROVEEDOR) VALUES (3301, 3300, 'C1', 'Ruiz', 'Ana', 3303), (3302, 3300, 'C2', 'Ruiz', 'Eva', 3303), (3303, 3300, 'C3', 'Sosa', 'Leo', 3301), (3304, 3399, 'C4', 'Ruiz', 'Ivo', 3303)")
        ' the company's own customers only
        Assert.Equal({"Ruiz Ana", "Ruiz Eva"}, Filas(f.VerificaDuplicadosClientes(3300), "APELLIDO").OrderBy(Function(a) a))
        SinConexionesAbiertas(
            Sub()
                Filas(f.VerificaDuplicadosProveedores(3300))
                Filas(f.VerificaDuplicadosClientes(3300))
            End Sub)
    End Sub
End Class
