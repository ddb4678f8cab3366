Imports System.Data.SqlClient

Partial Public Class Funcion

#Region "Buscar"
    ''' <summary>
    ''' DataTable version of Buscar_Where, with the same ordering and filter rules. Columns are
    ''' named CODIGO, NUMCODIGO, DESCRIPCION and, for Orden 0, NUMCODIGOORDEN, and the description
    ''' is also right-trimmed. The table is filled and the connection closed before returning, so
    ''' callers have nothing to release. On any error, including an Orden other than 0 or 1, the
    ''' full exception text is shown and the function returns Nothing.
    ''' </summary>
    Public Function Buscar_Datos(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long, Optional ByVal Orden As Integer = 0) As DataTable
        Dim dt As New DataTable("DATOS")
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case Orden
            Case 0
                If sentencia_where.Trim = "" Then
                    sql = "SELECT " + nombre_campo_codigo + " AS CODIGO, RTRIM(" + nombre_campo_numcodigo + ") AS NUMCODIGO, RTRIM(" + nombre_campo_descripcion + ") AS DESCRIPCION, /*PARA ORDENE CORRECTAMENTE BY RENVOTOR 16/03/2006*/" + "REPLICATE('0',10-LEN(" + nombre_campo_numcodigo + "))+LTRIM(RTRIM(" + nombre_campo_numcodigo + ")) AS NUMCODIGOORDEN" + " FROM " + nombre_tabla + " WHERE CODEMPRESA = " & codigo_empresa & " " + sentencia_where + " ORDER BY NUMCODIGOORDEN /*END ORDEN*/"
                Else
                    ' With a non-empty filter, the company code is appended right after it, so the
                    ' filter has to end in a comparison operator.
                    sql = "SELECT " + nombre_campo_codigo + " AS CODIGO, RTRIM(" + nombre_campo_numcodigo + ") AS NUMCODIGO, RTRIM(" + nombre_campo_descripcion + ") AS DESCRIPCION, /*PARA ORDENE CORRECTAMENTE BY RENVOTOR 16/03/2006*/" + "REPLICATE('0',10-LEN(" + nombre_campo_numcodigo + "))+LTRIM(RTRIM(" + nombre_campo_numcodigo + ")) AS NUMCODIGOORDEN" + " FROM " + nombre_tabla + " WHERE " + sentencia_where + " " & codigo_empresa & "  ORDER BY NUMCODIGOORDEN /*END ORDEN*/"
                End If
            Case 1
                If sentencia_where.Trim = "" Then
                    ' Orden 1 sorts by the raw description column rather than the trimmed
                    ' DESCRIPCION alias.
                    sql = "SELECT " + nombre_campo_codigo + " AS CODIGO, RTRIM(" + nombre_campo_numcodigo + ") AS NUMCODIGO, RTRIM(" + nombre_campo_descripcion + ") AS DESCRIPCION" + " FROM " + nombre_tabla + " WHERE CODEMPRESA = " & codigo_empresa & " " + sentencia_where + " ORDER BY " + nombre_campo_descripcion + " "
                Else
                    sql = "SELECT " + nombre_campo_codigo + " AS CODIGO, RTRIM(" + nombre_campo_numcodigo + ") AS NUMCODIGO, RTRIM(" + nombre_campo_descripcion + ") AS DESCRIPCION" + " FROM " + nombre_tabla + " WHERE " + sentencia_where + " " & codigo_empresa & " ORDER BY " + nombre_campo_descripcion + " "
                End If
        End Select
        Try
            da = New SqlDataAdapter(sql, cnn)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function
#End Region

#Region "Otorgarpermisos Sin reporte y SIN Anular"
    ''' <summary>
    ''' Reads the user's permission flags for one module of one system and company, then shows or
    ''' hides the form's navigation, search, new, modify and delete buttons to match. It returns
    ''' False only when the SELECT, INSERT, UPDATE and DELETE flags are all 0, so the caller can
    ''' refuse to open the form. The PRINT, VENCIDAS, LIMITECREDITO, DESC and ANULAR flags are read
    ''' but do not affect buttons or result. For example, S=0 and I=1 hides navigation and search,
    ''' shows BotonNuevo and returns True.
    ''' </summary>
    Public Function Otorgarpermisos_sin_reporte(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByRef BotonModificar As Button, ByVal Codigo_De_Empresa As Long) As Boolean 'Funcion para extraer todos lo permisos
        Dim select_permiso As Integer
        Dim insert_permiso As Integer
        Dim update_permiso As Integer
        Dim delete_permiso As Integer
        Dim print_permiso As Integer
        Dim vencidos_permiso As Integer
        Dim limcredito_permiso As Integer
        Dim desc_permiso As Integer
        Dim anular As Integer

        Dim cmd As SqlClient.SqlCommand
        ' Uses the ser object the class already holds instead of creating one, so an earlier
        ' method must have set it. The command is local and leaves the shared cmd field untouched.
        cnn = ser.Abrir()
        cmd = cnn.CreateCommand
        cmd.Connection = cnn
        Try
            ' The module is matched by its description and the system by its number; both, plus
            ' the company, go in as parameters, while the user code is inlined.
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @NumSistemas AND MU.CODUSUARIO = " & Codigo_De_Usuario & " AND M.DESMODULO = @DesModulo AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CodEmpresa "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NumSistemas", If(Num_De_Sistemas, ""))
            cmd.Parameters.AddWithValue("@DesModulo", If(Descripcion_De_Modulo, ""))
            cmd.Parameters.AddWithValue("@CodEmpresa", Codigo_De_Empresa)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ser.Cerrar(cnn)
            Throw
        End Try

        dr = cmd.ExecuteReader

        Try
            ' All flags start at 0 so that a user with no matching row ends up with every button
            ' hidden.
            select_permiso = 0
            insert_permiso = 0
            update_permiso = 0
            delete_permiso = 0
            print_permiso = 0
            vencidos_permiso = 0
            limcredito_permiso = 0
            desc_permiso = 0
            anular = 0

            ' If several rows match, the last one's flags win; with no rows every flag stays 0. A
            ' NULL flag fails the Integer conversion and, with no Catch, propagates after the
            ' Finally closes the reader and connection.
            While dr.Read
                select_permiso = dr.Item("S")
                insert_permiso = dr.Item("I")
                update_permiso = dr.Item("U")
                delete_permiso = dr.Item("D")
                print_permiso = dr.Item("P")
                vencidos_permiso = dr.Item("V")
                limcredito_permiso = dr.Item("L")
                desc_permiso = dr.Item("D")
                anular = dr.Item("A")
            End While

            ' Both branches assign Visible, so calling this again for another user undoes an
            ' earlier hide.
            If select_permiso = 0 Then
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

            If insert_permiso = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If

            If update_permiso = 0 Then
                BotonModificar.Visible = False
            Else
                BotonModificar.Visible = True
            End If

            If delete_permiso = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If

            ' The four comparisons decide whether the form is usable at all; a user with only
            ' UPDATE still gets True.
            If select_permiso = 0 And insert_permiso = 0 And update_permiso = 0 And delete_permiso = 0 Then
                Return False
            Else
                Return True
            End If

        Finally
            ' Runs whether a Return or an exception leaves the Try, so the reader and connection
            ' are always closed here.
            dr.Close()
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region

#Region "Permisos para los reportes"
    ''' <summary>
    ''' Same permission lookup, but only the PRINT flag matters: it shows or hides the single
    ''' BotonMostrar and alone decides the return value. For example, P=1 with every other flag 0
    ''' shows the button and returns True, while P=0 hides it and returns False even if SELECT is
    ''' set.
    ''' </summary>
    Public Function Otorgarpermisos_reportes(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonMostrar As Button, ByVal Codigo_De_Empresa As Long) As Boolean
        Dim select_permiso As Integer
        Dim insert_permiso As Integer
        Dim update_permiso As Integer
        Dim delete_permiso As Integer
        Dim print_permiso As Integer
        Dim vencidos_permiso As Integer
        Dim limcredito_permiso As Integer
        Dim desc_permiso As Integer
        Dim anular As Integer

        Dim cmd As SqlClient.SqlCommand
        cnn = ser.Abrir()
        cmd = cnn.CreateCommand
        cmd.Connection = cnn
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @NumSistemas AND MU.CODUSUARIO = " & Codigo_De_Usuario & " AND M.DESMODULO = @DesModulo AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CodEmpresa "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NumSistemas", If(Num_De_Sistemas, ""))
            cmd.Parameters.AddWithValue("@DesModulo", If(Descripcion_De_Modulo, ""))
            cmd.Parameters.AddWithValue("@CodEmpresa", Codigo_De_Empresa)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ser.Cerrar(cnn)
            Throw
        End Try

        dr = cmd.ExecuteReader

        Try
            select_permiso = 0
            insert_permiso = 0
            update_permiso = 0
            delete_permiso = 0
            print_permiso = 0
            vencidos_permiso = 0
            limcredito_permiso = 0
            desc_permiso = 0
            anular = 0

            While dr.Read
                select_permiso = dr.Item("S")
                insert_permiso = dr.Item("I")
                update_permiso = dr.Item("U")
                delete_permiso = dr.Item("D")
                print_permiso = dr.Item("P")
                vencidos_permiso = dr.Item("V")
                limcredito_permiso = dr.Item("L")
                desc_permiso = dr.Item("D")
                anular = dr.Item("A")
            End While

            ' With no matching row, print_permiso stays 0, so the button is hidden and the caller
            ' gets False.
            If print_permiso = 0 Then
                BotonMostrar.Visible = False
            Else
                BotonMostrar.Visible = True
            End If

            If print_permiso = 0 Then

                Return False
            Else
                Return True
            End If

        Finally
            dr.Close()
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region

#Region "Otorgarpermisos sin algunos botones de navegacion"
    ''' <summary>
    ''' Variant of Otorgarpermisos_sin_reporte for forms without a modify button. Navigation,
    ''' search, new and delete buttons are set the same way, but the UPDATE flag still counts toward
    ''' the result. A user with only U=1 therefore sees none of these buttons and still gets True.
    ''' </summary>
    Public Function Otorgarpermisos_sin_AlgunBoton(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByVal Codigo_De_Empresa As Long) As Boolean 'Funcion para extraer todos lo permisos
        Dim select_permiso As Integer
        Dim insert_permiso As Integer
        Dim update_permiso As Integer
        Dim delete_permiso As Integer
        Dim print_permiso As Integer
        Dim vencidos_permiso As Integer
        Dim limcredito_permiso As Integer
        Dim desc_permiso As Integer
        Dim anular As Integer

        Dim cmd As SqlClient.SqlCommand
        cnn = ser.Abrir()
        cmd = cnn.CreateCommand
        cmd.Connection = cnn
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @NumSistemas AND MU.CODUSUARIO = " & Codigo_De_Usuario & " AND M.DESMODULO = @DesModulo AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CodEmpresa "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NumSistemas", If(Num_De_Sistemas, ""))
            cmd.Parameters.AddWithValue("@DesModulo", If(Descripcion_De_Modulo, ""))
            cmd.Parameters.AddWithValue("@CodEmpresa", Codigo_De_Empresa)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ser.Cerrar(cnn)
            Throw
        End Try

        dr = cmd.ExecuteReader

        Try
            select_permiso = 0
            insert_permiso = 0
            update_permiso = 0
            delete_permiso = 0
            print_permiso = 0
            vencidos_permiso = 0
            limcredito_permiso = 0
            desc_permiso = 0
            anular = 0

            While dr.Read
                select_permiso = dr.Item("S")
                insert_permiso = dr.Item("I")
                update_permiso = dr.Item("U")
                delete_permiso = dr.Item("D")
                print_permiso = dr.Item("P")
                vencidos_permiso = dr.Item("V")
                limcredito_permiso = dr.Item("L")
                desc_permiso = dr.Item("D")
                anular = dr.Item("A")
            End While

            If select_permiso = 0 Then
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

            If insert_permiso = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If

            If delete_permiso = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If

            ' UPDATE is part of this check even though no button here depends on it.
            If select_permiso = 0 And insert_permiso = 0 And update_permiso = 0 And delete_permiso = 0 Then
                Return False
            Else
                Return True
            End If

        Finally
            dr.Close()
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region

#Region "Entrar opciones del menu"
    ''' <summary>
    ''' Decides whether a user may open a menu option. It returns the module's code when the user
    ''' has at least one of the nine flags set for that module description, system number and
    ''' company, and 0 otherwise. When no row matches, Read returns False and the Item lookup
    ''' throws; the inner Catch turns that into 0, as it does for a NULL flag. The alias DC holds
    ''' the DESC flag so it cannot clash with D for DELETE.
    ''' </summary>
    Public Function Entrar_OpciondeMenu(ByVal CodUsuario As Long, ByVal CodModulo As String, ByVal CodEmpresa As Long, ByVal NumSistema As String) As Long
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        ' CodModulo is compared against M.DESMODULO, not a code column. The CHAR(40) variable cuts
        ' it to 40 characters, and SQL Server ignores the trailing pad when comparing.
        sql = "declare @CodUsuario as numeric(18), @CodEmpresa as numeric(18), @CodModulo as CHAR(40) " & _
        "set @CodUsuario = " & CodUsuario & " set @codempresa = " & CodEmpresa & " set @codmodulo  = @pCodModulo " & _
        "select isnull(MU.codmodulo,0) as modulo, (MU.[SELECT]) AS S, (MU.[INSERT]) AS I , (MU.[UPDATE]) AS U," & _
        " (MU.[DELETE]) AS D, (MU.[PRINT]) AS P, (MU.VENCIDAS) AS V, (MU.LIMITECREDITO) AS L, (MU.[DESC]) AS DC,(MU.ANULAR) AS A from MODULOUSUARIO MU, MODULOS M, SISTEMAS S WHERE MU.CODUSUARIO = @CODUSUARIO AND MU.CODMODULO = M.CODMODULO" & _
        " AND S.NUMSISTEMAS = @pNumSistema AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CODEMPRESA AND M.DESMODULO = @CODMODULO "

        Try

            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@pCodModulo", If(CodModulo, ""))
            cmd.Parameters.AddWithValue("@pNumSistema", If(NumSistema, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' VB's And does not short-circuit, so all nine columns are read and converted even
                ' after a non-zero one is found.
                If dr.Item("S") = 0 And dr.Item("I") = 0 And dr.Item("U") = 0 And dr.Item("D") = 0 And dr.Item("P") = 0 And dr.Item("V") = 0 And dr.Item("L") = 0 And dr.Item("DC") = 0 And dr.Item("A") = 0 Then
                    Return 0
                Else
                    ' Only the first matching row is examined; its module code is converted to the
                    ' Long return value.
                    Return dr.Item("modulo")
                End If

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
#End Region

#Region "Permisos sin reportes y con boton anular"
    ''' <summary>
    ''' Extends Otorgarpermisos_sin_reporte with the BotonAnular button. The ANULAR flag shows or
    ''' hides it and joins SELECT, INSERT, UPDATE and DELETE in the final check. For example, A=1
    ''' with every other flag 0 hides navigation, search, new, modify and delete, shows BotonAnular,
    ''' and returns True.
    ''' </summary>
    Public Function Otorgarpermisos_sin_reporte_anular(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByRef BotonModificar As Button, ByRef BotonAnular As Button, ByVal Codigo_De_Empresa As Long) As Boolean 'Funcion para extraer todos lo permisos
        Dim select_permiso As Integer
        Dim insert_permiso As Integer
        Dim update_permiso As Integer
        Dim delete_permiso As Integer
        Dim print_permiso As Integer
        Dim vencidos_permiso As Integer
        Dim limcredito_permiso As Integer
        Dim desc_permiso As Integer
        Dim anular As Integer

        Dim cmd As SqlClient.SqlCommand
        cnn = ser.Abrir()
        cmd = cnn.CreateCommand
        cmd.Connection = cnn
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @NumSistemas AND MU.CODUSUARIO = " & Codigo_De_Usuario & " AND M.DESMODULO = @DesModulo AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @CodEmpresa "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NumSistemas", If(Num_De_Sistemas, ""))
            cmd.Parameters.AddWithValue("@DesModulo", If(Descripcion_De_Modulo, ""))
            cmd.Parameters.AddWithValue("@CodEmpresa", Codigo_De_Empresa)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Error" & vbCrLf & ex.Message)
            ser.Cerrar(cnn)
            Throw
        End Try

        dr = cmd.ExecuteReader

        Try
            select_permiso = 0
            insert_permiso = 0
            update_permiso = 0
            delete_permiso = 0
            print_permiso = 0
            vencidos_permiso = 0
            limcredito_permiso = 0
            desc_permiso = 0
            anular = 0

            While dr.Read
                select_permiso = dr.Item("S")
                insert_permiso = dr.Item("I")
                update_permiso = dr.Item("U")
                delete_permiso = dr.Item("D")
                print_permiso = dr.Item("P")
                vencidos_permiso = dr.Item("V")
                limcredito_permiso = dr.Item("L")
                desc_permiso = dr.Item("D")
                anular = dr.Item("A")
            End While

            If select_permiso = 0 Then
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

            If insert_permiso = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If


            If update_permiso = 0 Then
                BotonModificar.Visible = False
            Else
                BotonModificar.Visible = True
            End If


            If delete_permiso = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If

            ' The ANULAR flag is read from column A, which this variant alone turns into a button.
            If anular = 0 Then
                BotonAnular.Visible = False
            Else
                BotonAnular.Visible = True
            End If

            ' Only when all five flags are 0 does the caller get False.
            If select_permiso = 0 And insert_permiso = 0 And update_permiso = 0 And delete_permiso = 0 And anular = 0 Then
                Return False

            Else
                Return True
            End If

        Finally
            dr.Close()
            ser.Cerrar(cnn)
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region

#Region "DecimalesAMostrarMonedaPrincipal"
    ''' <summary>
    ''' Tells whether the currency referenced by CONFIGURACION.MONEDA1 for the company is shown with
    ''' decimals. It returns True when DECIMALES is non-zero, such as 2, and False for 0. A missing
    ''' configuration row, a NULL value or any other error is swallowed, and the function ends
    ''' without a return, which gives False.
    ''' </summary>
    Public Function DecimalPrincipal(ByVal Codigo_Empresa As Long) As Boolean
        ser = New BD.ABD()
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT DECIMALES AS DECIMALES FROM CONFIGURACION C INNER JOIN MONEDA M ON C.MONEDA1 = M.CODMONEDA WHERE C.CODEMPRESA = " & Codigo_Empresa & ""
        dr = Nothing
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            dr.Read()
            If dr.Item("DECIMALES") = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
        Finally
            ' Runs after the Returns above as well, so the reader and connection are closed on
            ' every path.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(cnn)

        End Try

    End Function

#End Region

End Class
