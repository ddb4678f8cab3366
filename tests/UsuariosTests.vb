' Jobs 28-32: log-in, its audit, systems and modules, permissions on a form's buttons, code checks
' on a form's text boxes.
Public Class UsuariosTests
    ''' <summary>
    ''' A single Funcion.Funcion instance serves every test. Each test puts its rows under its own
    ''' codes and companies: 2800, the ana29/eva29 users, 3000, 3100 and 3200.
    ''' </summary>
    Private ReadOnly f As New Funcion.Funcion

    <Fact>
    Sub IngresoDeUsuarios()
        ' In company 2800, ana has both a plain password ('clave') and a bytea one ('secreta'),
        ' with expiry fields set. Luis has NULL in the last three columns.
        Sql("INSERT INTO USUARIO VALUES (2801, 2800, 'ana', 'clave', 3, CAST('secreta' AS bytea), 0, '31/12/2026', 1), (2802, 2800, 'luis', 'otra', 1, CAST('x' AS bytea), NULL, NULL, NULL)")
        ' usuario matches on the plain password column and returns a reader over codigo, empresa,
        ' usuario, password and nivel.
        Dim dr = f.usuario("ana", "clave", 2800)
        Assert.True(dr.Read())
        Assert.Equal("2801|2800|ana|clave|3", String.Join("|", dr("codigo"), dr("empresa"), dr("usuario"), dr("password"), dr("nivel")))
        dr.Close()
        ' A wrong password gives an empty result, not an error.
        Assert.Empty(Filas(f.usuario("ana", "mala", 2800)))

        ' usuarioEncry reads the password stored in CONTRASEÑA
        dr = f.usuarioEncry("ana", "secreta", 2800)
        Assert.True(dr.Read())
        ' String.Join formats the date with the current culture, so this expected day/month/year
        ' text with 0:00:00 holds only under a matching culture.
        Assert.Equal("2801|clave|secreta|0|31/12/2026 0:00:00|1", String.Join("|", dr("codigo"), dr("password"), dr("contraseña"), dr("caduca"), dr("fechacaducidad"), dr("habilitado")))
        dr.Close()
        ' usuarioEncry matches only on the bytea column, so ana's plain password finds nothing
        ' there.
        Assert.Empty(Filas(f.usuarioEncry("ana", "clave", 2800)))
        dr = f.usuarioEncry("luis", "x", 2800)
        Assert.True(dr.Read())
        ' Luis's NULL caduca, fechacaducidad and habilitado come back as 1, 01/01/1900 and 0, so
        ' readers of these columns get values instead of DBNull.
        Assert.Equal("1|01/01/1900 0:00:00|0", String.Join("|", dr("caduca"), dr("fechacaducidad"), dr("habilitado")))
        dr.Close()
        ' The earlier readers were closed by hand. Here the readers are consumed through Filas
        ' inside SinConexionesAbiertas.
        SinConexionesAbiertas(
            Sub()
                Filas(f.usuario("ana", "clave", 2800))
                Filas(f.usuarioEncry("ana", "secreta", 2800))
            End Sub)
    End Sub

    <Fact>
    Sub AuditoriaDeIngresos()
        ' ana29 has STOCK open (1) on two MACs, AA and BB. eva29's only row, on AA, has STOCK 0.
        Sql("INSERT INTO AUDITORIALOGIN (CODIGO, USUARIO, MAC, STOCK, CAJA) VALUES (2901, 'ana29', 'AA', 1, 0), (2902, 'ana29', 'BB', 1, 0), (2903, 'eva29', 'AA', 0, 0)")
        ' IngresoSistemas returns a string. It gives "True" because ana29, entering from AA, still
        ' has a STOCK session on BB.
        Assert.Equal("True", f.IngresoSistemas("AA", "ana29"))
        ' No eva29 row has STOCK set, so entering from CC returns "0".
        Assert.Equal("0", f.IngresoSistemas("CC", "eva29"))
        ' SalirSistemas takes the name of the column to clear. The next two checks show it zeroed
        ' 2902 (BB) and left 2901 (AA) at 1.
        Assert.Equal("True", f.SalirSistemas("STOCK", "ana29"))
        Assert.Equal("1", f.ExecuteScalar("SELECT STOCK FROM AUDITORIALOGIN WHERE CODIGO = 2901"))
        Assert.Equal("0", f.ExecuteScalar("SELECT STOCK FROM AUDITORIALOGIN WHERE CODIGO = 2902"))
        ' the session on BB is closed: from AA, no session stays open elsewhere
        Assert.Equal("0", f.IngresoSistemas("AA", "ana29"))
    End Sub

    <Fact>
    Sub SistemasYModulos()
        ' The expected code is the current maximum plus one. This holds only if nothing else
        ' inserts into SISTEMAS before InsertarSistemas runs.
        Dim sistema As Long = f.Maximo("CODSISTEMAS", "SISTEMAS") + 1
        ' The caller passes no CODSISTEMAS, so the check below reads the assigned code back
        ' through NUMSISTEMAS 'S30'.
        Assert.True(f.InsertarSistemas(7, 3000, "S30", "Stock 30"))
        Assert.Equal(CStr(sistema), f.ExecuteScalar("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = 'S30'"))
        Assert.True(f.InsertarModulo(3001, sistema, "Facturas", 7, 3000))
        Assert.True(f.ModulosExiste(3001, sistema, 3000))
        ' The nine flags 1,1,0,0,1,0,0,1,1 land in SELECT, INSERT, UPDATE, DELETE, PRINT,
        ' VENCIDAS, LIMITECREDITO, DESC and ANULAR, in that order. Concatenated, they give
        ' "110010011".
        Assert.True(f.ModificarModulos(3001, sistema, 7, 1, 1, 0, 0, 1, 0, 0, 1, 1, 3000))
        Assert.Equal("110010011", f.ExecuteScalar("SELECT RTRIM([SELECT]) + RTRIM([INSERT]) + RTRIM([UPDATE]) + RTRIM([DELETE]) + RTRIM([PRINT]) + RTRIM(VENCIDAS) + RTRIM(LIMITECREDITO) + RTRIM([DESC]) + RTRIM(ANULAR) FROM MODULOS WHERE CODMODULO = 3001"))
        Sql("UPDATE SISTEMAS SET FECHAACTUALIZACION = '05/06/2026 14:30' WHERE CODSISTEMAS = " & sistema)
        Dim dr = f.FechaSistema(sistema, 3000)
        Assert.True(dr.Read())
        ' FechaSistema splits the one FECHAACTUALIZACION value in two: FECHA holds only the date
        ' at midnight, while HORA keeps the full timestamp with 14:30.
        Assert.Equal("S30|Stock 30|05/06/2026 0:00:00|05/06/2026 14:30:00", String.Join("|", dr("NUMSISTEMAS"), dr("DESSISTEMAS"), dr("FECHA"), dr("HORA")))
        dr.Close()
        SinConexionesAbiertas(Sub() Filas(f.FechaSistema(sistema, 3000)))
    End Sub

    ''' <summary>
    ''' The buttons are new and have no parent, so each Visible reflects only what the permission
    ''' methods set.
    ''' </summary>
    Private Shared Function Botones(ByVal cantidad As Integer) As Button()
        Return Enumerable.Range(0, cantidad).Select(Function(i) New Button).ToArray()
    End Function

    ''' <summary>
    ''' Gives one character per control, in argument order: visible, hidden, visible gives "101".
    ''' </summary>
    Private Shared Function Visibles(ByVal ParamArray controles As Control()) As String
        Return String.Concat(controles.Select(Function(c) If(c.Visible, "1", "0")))
    End Function

    <Fact>
    Sub PermisosSobreLosBotones()
        Sql("INSERT INTO SISTEMAS (CODSISTEMAS, CODEMPRESA, NUMSISTEMAS) VALUES (3101, 3100, 'S31')")
        Sql("INSERT INTO MODULOS (CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO) VALUES (3101, 3101, 3100, 'Clientes')")
        ' User 31 in company 3100 holds SELECT, UPDATE, PRINT and ANULAR. User 33 holds no right.
        ' User 34 holds all rights, but under company 3199.
        Sql("INSERT INTO MODULOUSUARIO (CODMODULO, CODUSUARIO, CODEMPRESA, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], ANULAR) VALUES (3101, 31, 3100, 1, 0, 1, 0, 1, 1), (3101, 33, 3100, 0, 0, 0, 0, 0, 0), (3101, 34, 3199, 1, 1, 1, 1, 1, 1)")
        ' the user's rights: see (first, previous, next, last, search), modify, print, annul
        Dim b = Botones(10)
        Assert.True(f.Otorgarpermisos_sin_reporte("Clientes", "S31", 31, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), 3100))
        ' INSERT and DELETE are not granted, so two of the eight buttons end hidden.
        Assert.Equal("11110101", Visibles(b.Take(8).ToArray()))
        ' The report button shows for user 31. User 32, who has no row, gets it hidden in the next
        ' test.
        Assert.True(f.Otorgarpermisos_reportes("Clientes", "S31", 31, "", "", "", "", b(8), 3100))
        Assert.True(b(8).Visible)
        ' New buttons keep visibility from the previous call from leaking into this check.
        b = Botones(10)
        Assert.True(f.Otorgarpermisos_sin_AlgunBoton("Clientes", "S31", 31, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), 3100))
        Assert.Equal("1111010", Visibles(b.Take(7).ToArray()))
        ' The first seven buttons are reused. The call sets them to the same pattern and adds the
        ' annul button as the last, visible character.
        Assert.True(f.Otorgarpermisos_sin_reporte_anular("Clientes", "S31", 31, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), b(8), 3100))
        Assert.Equal("111101011", Visibles(b.Take(9).ToArray()))
        Dim p() As PictureBox = {New PictureBox, New PictureBox, New PictureBox}
        Assert.True(f.Otorgarpermisos_PICTURE("Clientes", "S31", 31, "", "", "", "", b(0), b(1), b(2), b(3), b(4), p(0), b(5), p(1), p(2), 3100))
        ' navigation and search seen; delete (button and picture) and new hidden; modify seen
        Assert.Equal("11111" & "00" & "01", Visibles(b(0), b(1), b(2), b(3), b(5), b(4), p(0), p(1), p(2)))
        ' For a user with rights, Entrar_OpciondeMenu returns the module code (3101). Users 32 and
        ' 33 get 0 in the next test.
        Assert.Equal(3101, f.Entrar_OpciondeMenu(31, "Clientes", 3100, "S31"))

        ' user 34's rights are in another company
        Assert.False(f.Otorgarpermisos_sin_reporte("Clientes", "S31", 34, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), 3100))
        ' Each permission method looks the user up within the given company, so 34's rows under
        ' 3199 yield False.
        Assert.False(f.Otorgarpermisos_reportes("Clientes", "S31", 34, "", "", "", "", b(8), 3100))
        Assert.False(f.Otorgarpermisos_sin_AlgunBoton("Clientes", "S31", 34, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), 3100))
        Assert.False(f.Otorgarpermisos_sin_reporte_anular("Clientes", "S31", 34, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), b(8), 3100))
        Assert.False(f.Otorgarpermisos_PICTURE("Clientes", "S31", 34, "", "", "", "", b(0), b(1), b(2), b(3), b(4), p(0), b(5), p(1), p(2), 3100))
    End Sub

    <Fact>
    Sub SinPermisosSeOcultanLosBotones()
        Dim b = Botones(10)
        ' User 32 has no MODULOUSUARIO row, so the call returns False and hides all eight buttons.
        Assert.False(f.Otorgarpermisos_sin_reporte("Clientes", "S31", 32, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), 3100))
        Assert.Equal("00000000", Visibles(b.Take(8).ToArray()))
        Assert.False(f.Otorgarpermisos_reportes("Clientes", "S31", 32, "", "", "", "", b(8), 3100))
        Assert.False(b(8).Visible)
        ' A row with every flag 0, as for user 33, also gives False and hides the annul button
        ' b(9).
        Assert.False(f.Otorgarpermisos_sin_reporte_anular("Clientes", "S31", 33, "", "", "", "", b(0), b(1), b(2), b(3), b(4), b(5), b(6), b(7), b(9), 3100))
        Assert.False(b(9).Visible)
        Assert.Equal(0, f.Entrar_OpciondeMenu(32, "Clientes", 3100, "S31"))
        Assert.Equal(0, f.Entrar_OpciondeMenu(33, "Clientes", 3100, "S31"))
    End Sub

    <Fact>
    Sub CodigosEnCajasDeTexto()
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA) VALUES (3201, 3200, 'M3201', 'Peso')")
        ' The button caption chooses the mode: "&Grabar" checks that a code is new, and
        ' "&Modificar" checks that it exists.
        Dim grabar As New Button With {.Text = "&Grabar"}
        Dim codigo As New TextBox With {.Text = "M3299"}, siguiente As New TextBox, etiqueta As New Label With {.Text = "x"}
        Assert.Equal("Código Nuevo!!!", f.crear_validated_codigo(grabar, codigo, siguiente, "CODMONEDA", "MONEDA", "NUMMONEDA", "3200"))
        codigo.Text = "M3201"
        ' In Grabar mode an existing code is rejected, and the text box is cleared.
        Assert.Equal("Código Existe..!!!", f.crear_validated_codigo(grabar, codigo, siguiente, "CODMONEDA", "MONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("", codigo.Text)
        codigo.Text = "M3201"
        grabar.Text = "&Modificar"
        ' In Modificar mode the existing code passes, with "0".
        Assert.Equal("0", f.crear_validated_codigo(grabar, codigo, siguiente, "CODMONEDA", "MONEDA", "NUMMONEDA", "3200"))

        ' Looks up M3201 in company 3200, puts DESMONEDA in the label and puts the CODMONEDA key
        ' in codigo.Tag.
        Assert.Equal("0", f.validacion_codigo_tabla_dependiente(grabar, codigo, etiqueta, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("Peso|3201", etiqueta.Text & "|" & CStr(codigo.Tag))
        codigo.Text = "M3299"
        ' A missing code clears the text box and the label and sets Tag to 0.
        Assert.Equal("Codigo No Existe!!!", f.validacion_codigo_tabla_dependiente(grabar, codigo, etiqueta, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("||0", codigo.Text & "|" & etiqueta.Text & "|" & CStr(codigo.Tag))

        codigo.Text = "M3201"
        Assert.Equal("0", f.validacion_SUCURSAL_RANGOSACTIVOS(codigo, etiqueta, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("Peso", etiqueta.Text)
        codigo.Text = " "
        ' A single space counts as blank. The result is still "0", but the label is cleared and
        ' Tag becomes 0.
        Assert.Equal("0", f.validacion_SUCURSAL_RANGOSACTIVOS(codigo, etiqueta, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("|0", etiqueta.Text & "|" & CStr(codigo.Tag))

        codigo.Text = "M3201"
        ' descripcion_rango fills only the label. codigo_rango fills only Tag, with the key as the
        ' string "3201".
        Assert.Equal("0", f.descripcion_rango(codigo, etiqueta, "NUMMONEDA", "MONEDA", "DESMONEDA", "3200"))
        Assert.Equal("Peso", etiqueta.Text)
        Assert.Equal("0", f.codigo_rango(codigo, "CODMONEDA", "MONEDA", "NUMMONEDA", "3200"))
        Assert.Equal("3201", codigo.Tag)
        codigo.Text = "M3299"
        ' A missing code returns a message of its own and clears the label.
        Assert.Equal("Codigo no existe...Verifique!!!", f.descripcion_rango(codigo, etiqueta, "NUMMONEDA", "MONEDA", "DESMONEDA", "3200"))
        Assert.Equal("", etiqueta.Text)
    End Sub
End Class
