' The one short example: loads Funcion as a caller does, puts in a company, a branch, a currency
' and its exchange rate through the library's own calls, and prints what a few jobs give back.
Module Programa
    Sub Main()
        Dim f As New Funcion.Funcion
        f.Insertar("INSERT INTO EMPRESA (CODEMPRESA, NOMFANTASIA) VALUES (1, 'Comercial Asunción')")
        f.Insertar("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (1, 1, '001', 'Casa Central')")
        f.Insertar("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD, SIMBOLO, DECIMALES) VALUES (1, 1, 'GS', 'Guaraníes', 1, 'Gs.', 0)")
        f.Insertar("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD, SIMBOLO, DECIMALES) VALUES (2, 1, 'USD', 'Dólares', 0, 'US$', 2)")
        f.Insertar("INSERT INTO CONFIGURACION (CODEMPRESA, MONEDA1, MONEDA2) VALUES (1, 1, 2)")
        f.Insertar("INSERT INTO COTIZACION (CODMONEDA, CODEMPRESA, FECHAMOVIMIENTO, FACTORVENTA, FACTORCOBRO) VALUES (2, 1, '" & f.ddMMyyyy(CStr(Today)) & "', 7350, 7300)")

        For Each fila As DataRow In f.Empresa().Tables(0).Rows
            Console.WriteLine("Empresa {0}: {1}", fila("CODIGO"), fila("NOMBRE"))
        Next
        For Each fila As DataRow In f.Sucursal(1).Tables(0).Rows
            Console.WriteLine("Sucursal {0}: {1}", fila("Codigo"), fila("Nombre"))
        Next
        Console.WriteLine("Máximo CODMONEDA: {0}", f.Maximo("CODMONEDA", "MONEDA"))
        Dim cotizacion As DataRow = f.Moneda_Cotizacion(1, 1).Tables(0).Rows(0)
        Console.WriteLine("Cotización de {0} ({1}): venta {2}, cobro {3}", cotizacion("Desmoneda2"), cotizacion("SimMoneda2"), cotizacion("Cotizacion2Venta"), cotizacion("Cotizacion2Compra"))
        Console.WriteLine("En letras: {0}", Funcion.Funcion.NumeroaLetras(CDec(cotizacion("Cotizacion2Venta")) * 100.5D))
    End Sub
End Module
