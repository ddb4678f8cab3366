' Jobs 21-27: entry origin, exchange rates and prices, stock, average cost, commission, balance and
' bonuses, payroll settings. Each expected figure is worked out by hand from the code's own rule.
Public Class CifrasTests
    Private ReadOnly f As New Funcion.Funcion

    <Fact>
    Sub OrigenDelAsiento()
        Sql("INSERT INTO CONCOMPRAS (CODCONCOMPRA, CODEMPRESA, CODASIENTO) VALUES (2101, 2100, 5)")
        Sql("INSERT INTO CONVENTAS (CODCONVENTA, CODEMPRESA, CODASIENTO) VALUES (2101, 2100, 6)")
        Assert.Equal(" Compras", f.AsientoDeDonde(2100, 5))
        Assert.Equal(" Ventas", f.AsientoDeDonde(2100, 6))
        Assert.Null(f.AsientoDeDonde(2100, 7))
    End Sub

    <Fact>
    Sub CotizacionesYPrecios()
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, SIMBOLO, DECIMALES) VALUES (2201, 2200, 'GS', 'Guaraní', 'Gs.', 0), (2202, 2200, 'USD', 'Dólar', 'US$', 2)")
        Sql("INSERT INTO CONFIGURACION VALUES (2200, 2201, 2202), (2210, 2202, 2201)")
        Sql("INSERT INTO COTIZACION VALUES (2201, 2200, '01/01/2026', 1, 1), (2202, 2200, '01/03/2026', 7000, 6900), (2202, 2200, '10/03/2026 12:00', 7100, 7050), (2202, 2200, '20/03/2026', 7200, 7150)")
        Dim fila As DataRow = f.Moneda_Cotizacion(2200, 2201, "15/03/2026").Tables(0).Rows(0)
        Assert.Equal("Guaraní|GS|Gs.|Dólar|USD|US$", String.Join("|", fila("DesMoneda1"), fila("NumMoneda1"), fila("SimMoneda1"), fila("DesMoneda2"), fila("NumMoneda2"), fila("SimMoneda2")))
        Assert.Equal({1D, 1D, 7100D, 7050D}, {fila("Cotizacion1Venta"), fila("Cotizacion1Compra"), fila("Cotizacion2Venta"), fila("Cotizacion2Compra")})
        ' no rate on or before the date gives 0; no date means now
        Assert.Equal(0D, CDec(f.Moneda_Cotizacion(2200, 2201, "28/02/2026").Tables(0).Rows(0)("Cotizacion2Venta")))
        Assert.Equal(7200D, CDec(f.Moneda_Cotizacion(2200, 2201).Tables(0).Rows(0)("Cotizacion2Venta")))

        ' by the latest FACTORVENTA of each currency: 100 USD * 7200 / 1
        Assert.Equal(720000D, f.calcular_precio("100", 2202, 2201, "2200"))
        Assert.Equal(100D, f.calcular_precio("720000", 2201, 2202, "2200"))
        Assert.Equal(90000D, f.calcular_precio_moneda_principal("12.5", 2202, "2200"))
        Assert.False(f.DecimalPrincipal(2200))
        Assert.True(f.DecimalPrincipal(2210))
    End Sub

    <Fact>
    Sub StockActual()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL) VALUES (2301, 2300, '001'), (2302, 2300, '002'), (2303, 2300, '003')")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODIGOBARRA, DESPRODUCTO) VALUES (2301, '7842301', 'Yerba')")
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODSUCURSAL, CODPRODUCTO, STOCKINICIAL, ULTIMOINVENTARIO) VALUES (2301, 2301, 10, '01/03/2026'), (2302, 2301, 6, '01/03/2026'), (2303, 2301, 100, '01/03/2026')")
        ' purchases: one counted, one before the last inventory, one after the date asked
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODEMPRESA, CODSUCURSAL, FECHACOMPRA) VALUES (2301, 2300, 2301, '10/03/2026'), (2302, 2300, 2301, '01/02/2026'), (2303, 2300, 2301, '20/12/2026')")
        Sql("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO, CANTIDADCOMPRA) VALUES (2301, 2301, 5), (2302, 2301, 100), (2303, 2301, 7)")
        ' sales of ESTADO 0 and 9 count, an annulled one (1) doesn't
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODSUCURSAL, ESTADO, FECHAVENTA) VALUES (2301, 2300, 2301, 0, '15/03/2026'), (2302, 2300, 2301, 9, '16/03/2026 15:30'), (2303, 2300, 2301, 1, '16/03/2026')")
        Sql("INSERT INTO VENTASDETALLE VALUES (2301, 2301, 3), (2302, 2301, 2), (2303, 2301, 50)")
        Sql("INSERT INTO AJUSTE (CODAJUSTE, CODEMPRESA, CODSUCURSAL, TIPOAJUSTE, FECHAAJUSTE) VALUES (2301, 2300, 2301, 1, '17/03/2026'), (2302, 2300, 2301, 0, '17/03/2026')")
        Sql("INSERT INTO AJUSTEDETALLE VALUES (2301, 2301, 4), (2302, 2301, 1)")
        Sql("INSERT INTO DEVOLUCION (CODDEVOLUCION, CODEMPRESA, CODSUCURSAL, FECHADEVOLUCION) VALUES (2301, 2300, 2301, '18/03/2026')")
        Sql("INSERT INTO DEVOLUCIONDETALLE VALUES (2301, 2301, 2)")
        ' 10 + 5 - 3 - 2 + 4 - 1 + 2
        Assert.Equal(15D, f.StockActual(2300, "001", "001", "30/11/2026", "7842301"))
        ' plus branch 002's 6; branch 003 is outside the range
        Assert.Equal(21D, f.StockActual(2300, "001", "002", "30/11/2026", "7842301"))
        ' up to the day of the second sale: 10 + 5 - 3 - 2
        Assert.Equal(10D, f.StockActual(2300, "001", "001", "16/03/2026", "7842301"))
        ' a date the server can't read gives 0, and leaves no connection open
        SinConexionesAbiertas(Sub() Assert.Equal(0D, New Funcion.Funcion().StockActual(2300, "001", "001", "31/02/2026", "7842301")))
    End Sub

    ' A product with 10 units in stock at the start of the year in its own currency (rate 4 from
    ' 01/01/2026), bought on 05/01 at COTIZACION1 2 (unit costs given), less 4 units adjusted on 06/01.
    Private Sub Producto(ByVal codigo As Integer, ByVal decimales As Integer, ByVal cierre As String, ByVal ultimo As Integer, ByVal compras As String)
        Sql(String.Format("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, DECIMALES) VALUES ({0}, 2400, {1})", codigo, decimales))
        Sql(String.Format("INSERT INTO COTIZACION (CODMONEDA, CODEMPRESA, FECHAMOVIMIENTO, FACTORVENTA) VALUES ({0}, 2400, '01/01/2026', 4)", codigo))
        Sql(String.Format("INSERT INTO PRODUCTOS (CODPRODUCTO, ULTIMOCOSTO, CODMONEDA) VALUES ({0}, {1}, {0})", codigo, ultimo))
        Sql(String.Format("INSERT INTO PRODUCTOSUCURSAL (CODSUCURSAL, CODPRODUCTO, STOCKINICIAL, ULTIMOINVENTARIO, COSTOPPALCIERRE) VALUES (2401, {0}, 10, '01/01/2026', {1})", codigo, cierre))
        Dim i As Integer = 0
        For Each costo As String In compras.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            i += 1
            Sql(String.Format("INSERT INTO COMPRAS (CODCOMPRA, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, NUMCOMPRA, FECHACOMPRA, COTIZACION1) VALUES ({0}, 2400, 2401, 2401, '{1}', '0{1}/01/2026', 2)", codigo * 10 + i, 4 + i))
            Sql(String.Format("INSERT INTO COMPRASDETALLE VALUES ({0}, {1}, 10, {2})", codigo * 10 + i, codigo, costo))
        Next
    End Sub

    <Fact>
    Sub CostoPromedio()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA) VALUES (2401, 2400)")
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE) VALUES (2401)")
        Producto(2401, 2, "100", 0, "130")
        Sql("INSERT INTO AJUSTE (CODAJUSTE, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, NUMAJUSTE, FECHAAJUSTE, TIPOAJUSTE) VALUES (2401, 2400, 2401, 2401, '1', '06/01/2026', 0)")
        Sql("INSERT INTO AJUSTEDETALLE VALUES (2401, 2401, 4)")
        ' purchase at 130 * 2 / 4 = 65: (10 * 100 + 10 * 65) / 20 = 82.5; the adjustment takes 4 at 82.5
        Assert.Equal(82.5D, f.CostoPromedio(2400, "31/12/2026", 2401, 2))
        ' a currency with no decimals rounds to 0 places; a sale of 2 on 03/01 leaves at the closing
        ' cost: (10 * 100 - 2 * 100 + 10 * 65) / 18 = 80.56
        Producto(2402, 0, "100", 0, "130")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, ESTADO, FECHAVENTA) VALUES (2402, 2400, 2401, 2401, 0, '03/01/2026')")
        Sql("INSERT INTO VENTASDETALLE VALUES (2402, 2402, 2)")
        Assert.Equal(81D, f.CostoPromedio(2400, "31/12/2026", 2402, 2))
        ' no closing cost: the stock is valued at the first purchase's cost (65), then 65 and 100 come in
        Producto(2403, 2, "NULL", 0, "130 200")
        Assert.Equal(76.66667D, f.CostoPromedio(2400, "31/12/2026", 2403, 2))
        ' nor any purchase: the product's last cost
        Producto(2404, 2, "NULL", 55, "")
        Assert.Equal(55D, f.CostoPromedio(2400, "31/12/2026", 2404, 2))
        ' purchases after the date asked are left out
        Assert.Equal(100D, f.CostoPromedio(2400, "04/01/2026", 2402, 2))
        ' a product kept in a second branch too, sold on 07/01 after its purchase: each movement counts
        ' once, in date order: (10 * 100 + 10 * 65) / 20 = 82.5, and the sale of 2 leaves it there
        Producto(2405, 2, "100", 0, "130")
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA) VALUES (2402, 2400)")
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODSUCURSAL, CODPRODUCTO, STOCKINICIAL, ULTIMOINVENTARIO, COSTOPPALCIERRE) VALUES (2402, 2405, 10, '01/01/2026', 100)")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, ESTADO, FECHAVENTA) VALUES (2405, 2400, 2401, 2401, 0, '07/01/2026')")
        Sql("INSERT INTO VENTASDETALLE VALUES (2405, 2405, 2)")
        Assert.Equal(82.5D, f.CostoPromedio(2400, "31/12/2026", 2405, 2))
        ' no rate of the product's currency on the purchase date: the purchase costs 130 * 2 / 1 = 260,
        ' (10 * 100 + 10 * 260) / 20 = 180
        Producto(2406, 2, "100", 0, "130")
        Sql("DELETE FROM COTIZACION WHERE CODMONEDA = 2406")
        Assert.Equal(180D, f.CostoPromedio(2400, "31/12/2026", 2406, 2))
    End Sub

    <Fact>
    Sub ComisionPorEscala()
        Sql("INSERT INTO ESCALATARJETAS VALUES (2501, 2500, 10, 20, 30, 40, 50, 100, 200, 300, 400, 500, 600)")
        Dim importe = Function(porcentaje As String) f.TraeImporteComisión(2501, porcentaje, "2500")
        Assert.Equal({100D, 200D, 200D, 300D, 400D, 500D, 600D, 600D},
                     {importe("9,99"), importe("10"), importe("19,5"), importe("20"), importe("30"), importe("45"), importe("50"), importe("1.000,5")})
        Assert.Equal(0D, f.TraeImporteComisión(2599, "10", "2500"))
    End Sub

    <Fact>
    Sub SaldoYBonificaciones()
        Sql("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA) VALUES (2601, 2600)")
        Sql("INSERT INTO CHEQUESCLIENTES VALUES (2601, 2600, '01/03/2026', 500), (2601, 2600, '10/03/2026', 250), (2601, 2600, '20/03/2026', 1000), (2601, 2699, '01/03/2026', 9)")
        Assert.Equal(750D, f.TraeSaldoCliente(2601, "2600", "15/03/2026"))
        Assert.Equal(0D, f.TraeSaldoCliente(2602, "2600", "15/03/2026"))

        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO) VALUES (2601), (2602)")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODSUCURSAL, FECHAVENTA) VALUES (2601, 2600, 2601, '05/03/2026'), (2602, 2600, 2601, '31/03/2026 18:00'), (2603, 2600, 2601, '10/04/2026'), (2604, 2600, 2601, '12/03/2026'), (2605, 2600, 2602, '12/03/2026')")
        Sql("INSERT INTO VENTASDETALLE VALUES (2601, 2601, 6), (2601, 2602, 2), (2602, 2601, 3), (2602, 2602, 1), (2603, 2601, 3), (2603, 2602, 1), (2604, 2602, 5), (2605, 2601, 1), (2605, 2602, 1)")
        ' promotion units given in March at branch 2601 with sales of product 2601: 2 + 1
        Assert.Equal(3D, f.TraeTotalBonificado(2601, 2601, "2600", "01/03/2026", "31/03/2026", 2602))
        Assert.Equal(3D, f.TraeTotalBonificado_SubCat(2601, 2601, "2600", "01/03/2026", "31/03/2026", 2602))
    End Sub

    <Fact>
    Sub ConfiguracionDeSueldos()
        Sql("INSERT INTO SUELDOCONFIG (CODEMPRESA, DIASLABORALES, MOVI1, MOVI7) VALUES (2700, 26, 11, 17)")
        Dim fila As DataRow = f.Sueldo(2700).Rows(0)
        Assert.Equal({8D, 26D, 11D, 17D, 0D}, {fila("HORASLABORALES"), fila("DIASLABORALES"), fila("AUSENCIAS"), fila("SUELDO"), fila("IPS")})
        Assert.Empty(f.Sueldo(2799).Rows)
    End Sub
End Class
