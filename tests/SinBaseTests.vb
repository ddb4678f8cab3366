Imports System.IO
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

' Jobs 1-9 of shared/JOBS.md: the helpers that need no database.
Public Class SinBaseTests
    ''' <summary>
    ''' xUnit builds a new instance of the test class for each test, so every test gets its own
    ''' Funcion object and any connection state it holds.
    ''' </summary>
    Private ReadOnly f As New Funcion.Funcion

    <Fact>
    Sub FechasComoTexto()
        ' MMddyyyy swaps the day and month of a dd/MM/yyyy string, and ddMMyyyy pads day and month
        ' to two digits and drops the time part.
        Assert.Equal("12/16/2026", f.MMddyyyy("16/12/2026"))
        Assert.Equal("05/03/2026", f.ddMMyyyy("5/3/2026 9:05:00"))
        ' The pattern allows one-digit day, month, hour, minute and second, so fechahora must
        ' return the current time in that order. The -1 to 5 second window covers whole-second
        ' output and a slow run.
        Dim ahora As Date = Date.ParseExact(f.fechahora(), "d/M/yyyy H:m:s", Nothing)
        Assert.InRange((Now - ahora).TotalSeconds, -1, 5)
    End Sub

    <Fact>
    Sub ComponentesDeColor()
        ' Each colour component is read by position from a comma-separated R,G,B string.
        Assert.Equal(10, f.ColorRed("10,200,3"))
        Assert.Equal(200, f.ColorGreen("10,200,3"))
        Assert.Equal(3, f.ColorBlue("10,200,3"))
    End Sub

    <Fact>
    Sub ImporteEnLetras()
        ' Cents become "CON nn/100" after the words. The whole amounts below end with a trailing
        ' space instead, so that space is part of the expected text.
        Assert.Equal("UN MIL DOSCIENTOS TREINTA Y CUATRO CON 56/100", Funcion.Funcion.NumeroaLetras(1234.56D))
        Assert.Equal("CIEN ", Funcion.Funcion.NumeroaLetras(100D))
        ' 21 is spelled "VEINTE Y UNO", and the thousands group ("QUINCE MIL") sits between the
        ' millions and the units.
        Assert.Equal("DOS MILLONES QUINCE MIL VEINTE Y UNO ", Funcion.Funcion.NumeroaLetras(2015021D))
        Assert.Equal("UN MILLON ", Funcion.Funcion.NumeroaLetras(1000000D))
        Assert.Equal("CINCO MIL MILLONES DOSCIENTOS CINCUENTA MIL ", Funcion.Funcion.NumeroaLetras(5000250000D))
        Assert.Equal("x", Funcion.Funcion.AllTrim("  x "))
    End Sub

    <Fact>
    Sub DigitoVerificadorDelRuc()
        ' 7*2 + 6*3 + 5*4 + 4*5 + 3*6 + 2*7 + 1*8 = 112; 112 mod 11 = 2; 11 - 2 = 9
        Assert.Equal("9", f.getDV("1234567"))
        ' a letter counts as its ASCII code: "A1" -> "651"; 1*2 + 5*3 + 6*4 = 41; 41 mod 11 = 8 -> 3
        Assert.Equal("3", f.getDV("a1"))
        ' 6*2 = 12; 12 mod 11 = 1: a remainder of 0 or 1 gives 0
        Assert.Equal("0", f.calcular("6", 11))
    End Sub

    <Fact>
    Sub RedondeoYMeses()
        ' Both midpoint cases are pinned: 2.5 to 0 places gives 3, while 3.45 to 1 place gives
        ' 3.4. Any change in how Ajuste rounds must keep both.
        Assert.Equal(3D, CDec(f.Ajuste(2.5D, 0)))
        Assert.Equal(3.4D, CDec(f.Ajuste(3.45D, 1)))
        Assert.Equal("Setiembre", f.textomes(9))
    End Sub

    <Fact>
    Sub RangosDeInforme()
        ' A reversed range returns the message and empties the hasta box. "0" is the answer for an
        ' accepted range.
        Dim desde As New TextBox With {.Text = "10"}, hasta As New TextBox With {.Text = "9"}
        Assert.Equal("El Hasta no puede ser menor al desde. Favor Verifique....", f.validacion_rango_informe(desde, hasta))
        Assert.Equal("", hasta.Text)
        hasta.Text = "B"
        desde.Text = "A"
        Assert.Equal("0", f.validacion_rango_informe(desde, hasta))
        ' The same check runs through variables typed as Control. "Z" after "B" is rejected, and
        ' the hasta box is cleared here too.
        Dim cDesde As Control = New TextBox With {.Text = "Z"}, cHasta As Control = New TextBox With {.Text = "B"}
        Assert.NotEqual("0", f.validacion_rango_informe(cDesde, cHasta))
        Assert.Equal("", cHasta.Text)

        ' codes compare as numbers once padded with zeros
        Assert.True(f.validated_rango_informe(New TextBox With {.Text = "9"}, New TextBox With {.Text = "10"}))
        ' validated_rango_informe gives a Boolean instead of a message. "10" before "9" fails
        ' because the codes are compared as padded numbers, not as text.
        Assert.False(f.validated_rango_informe(New TextBox With {.Text = "10"}, New TextBox With {.Text = "9"}))

        ' This check reads the Tag, not the Text. Tags 7 and 3 fail, and 7 and 8 pass, while the
        ' Text stays non-numeric.
        desde = New TextBox With {.Text = "x", .Tag = "7"}
        hasta = New TextBox With {.Text = "y", .Tag = "3"}
        Assert.NotEqual("0", f.validacion_rango_informe_por_COD(desde, hasta))
        hasta.Text = "y"
        hasta.Tag = "8"
        Assert.Equal("0", f.validacion_rango_informe_por_COD(desde, hasta))
    End Sub

    <Fact>
    Sub CondicionesDeInforme()
        ' The final argument 1 makes plain quoted comparisons, and the apostrophe in O'Neil is
        ' doubled for SQL.
        Dim desde As Control = New TextBox With {.Text = "Ana"}, hasta As Control = New TextBox With {.Text = "O'Neil"}
        Assert.Equal("X AND NOMBRE >= 'Ana' AND NOMBRE <= 'O''Neil'", f.armar_condiciones_informe("X", "NOMBRE", desde, hasta, , 1))
        hasta.Text = ""
        ' An empty hasta box drops the upper bound altogether.
        Assert.Equal("X AND NOMBRE >= 'Ana'", f.armar_condiciones_informe("X", "NOMBRE", desde, hasta, , 1))
        desde.Text = ""
        hasta.Text = "7"
        ' With no mode argument, both sides are zero-padded to width 10 with replicate. The value
        ' is inserted with a leading space inside ltrim(rtrim(...)), which the expected text
        ' keeps.
        Assert.Equal("X AND replicate('0',10-len(NUM))+ltrim(rtrim(NUM)) <= replicate('0',10-len('7'))+ltrim(rtrim(' 7'))",
                     f.armar_condiciones_informe("X", "NUM", desde, hasta))
        desde.Text = "3"
        ' The fifth argument sets the pad width to 5 instead of 10.
        Dim ambas As String = f.armar_condiciones_informe("X", "NUM", desde, hasta, 5)
        Assert.Contains(">= replicate('0',5-len('3'))+ltrim(rtrim(' 3')) AND ", ambas)
        Assert.EndsWith("<= replicate('0',5-len('7'))+ltrim(rtrim(' 7'))", ambas)
        ' Mode 2 with numeric codes gives Nothing instead of a condition.
        Assert.Null(f.armar_condiciones_informe("X", "NUM", desde, hasta, , 2))
    End Sub

    <Fact>
    Sub RutasDeLaAplicacion()
        ' AppPath and AppExeName describe the running test assembly, while DLLPath and DLLName
        ' describe the assembly that holds Funcion.
        Dim s As New Funcion.Sistema
        Dim aqui As String = Path.GetDirectoryName(GetType(SinBaseTests).Assembly.Location)
        Assert.Equal(aqui, s.AppPath())
        Assert.Equal(aqui & "\", s.AppPath(True))
        Assert.Equal("Funcion.Tests.dll", s.AppExeName())
        Assert.Equal(Path.GetDirectoryName(GetType(Funcion.Funcion).Assembly.Location), s.DLLPath())
        Assert.Equal("Funcion.dll", s.DLLName())
        Assert.Equal(GetType(Funcion.Funcion).Assembly.Location, s.DLLName(True))
    End Sub

    <Fact>
    Sub DireccionMac()
        ' The MAC must be six uppercase hex pairs joined by colons. It is then matched against the
        ' address files under /sys/class/net, so this test needs a Linux host.
        Dim mac As String = f.GetMacAddress()
        Assert.Matches("^([0-9A-F]{2}:){5}[0-9A-F]{2}$", mac)
        Dim delSistema = Directory.GetDirectories("/sys/class/net").Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim().ToUpperInvariant())
        Assert.Contains(mac, delSistema)
    End Sub

    <Fact>
    Sub ExportarAPdf()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "funcion-pdf")
        Directory.CreateDirectory(carpeta)
        ' The old file is removed first, so the existence check below proves that this call wrote
        ' it. ExportToPDF returns the folder, a backslash and the name, and leaves PDF-to-disk
        ' export options set on the report.
        File.Delete(Path.Combine(carpeta, "informe.pdf"))
        Dim informe As New ReportDocument
        Assert.Equal(carpeta & "\informe.pdf", f.ExportToPDF(informe, "informe.pdf", carpeta))
        Assert.Equal(ExportFormatType.PortableDocFormat, informe.ExportOptions.ExportFormatType)
        Assert.Equal(ExportDestinationType.DiskFile, informe.ExportOptions.ExportDestinationType)
        Assert.True(File.Exists(Path.Combine(carpeta, "informe.pdf")))
    End Sub
End Class
