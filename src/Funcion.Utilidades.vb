Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class Funcion

#Region "Cargar Buscador"

    ''' <summary>
    ''' Builds one SELECT from the pieces given and fills a new DataTable named dtResultado with the
    ''' columns CODIGO, NUMCODIGO and a right-trimmed DESCRIPCION, plus CAMPO1 to CAMPO4 for each
    ''' extra expression passed. Table, column, WHERE, GROUP BY, HAVING and ORDER BY texts go into
    ''' the statement as written, so each must be valid SQL for that table. The method works through
    ''' the ser, cnn, sql, dt and da members rather than locals, so each call replaces whatever an
    ''' earlier call left in them.
    ''' </summary>
    Public Function CargarBuscadorGrilla(ByVal nombre_tabla As String, ByVal nombre_codigo As String, _
    ByVal nombre_numcodigo As String, ByVal nombre_descripcion As String, ByVal EmpCodigo As String, _
    ByVal Orden As Integer, Optional ByVal sentencia_where As String = "", Optional ByVal groupby As String = "", _
    Optional ByVal having As String = "", Optional ByVal ordenby As String = "", _
    Optional ByVal Campo1 As String = "", Optional ByVal Campo2 As String = "", Optional ByVal Campo3 As String = "", _
    Optional ByVal Campo4 As String = "") As DataTable

        dt = New DataTable("dtResultado")
        Try
            dt.Rows.Clear()
            ser = New BD.ABD
            cnn = ser.Abrir
            sql = ""
            sql = "SELECT " + nombre_codigo + " AS CODIGO, " + _
            nombre_numcodigo + " AS NUMCODIGO,  RTRIM(" + nombre_descripcion + ") AS DESCRIPCION"

            ' Each extra column is added only when its text is not blank, and each one is
            ' independent: passing only Campo3 gives a CAMPO3 column with no CAMPO1 or CAMPO2.
            If Campo1.Trim <> "" Then
                sql = sql + ", " + Campo1.Trim + " AS CAMPO1 "
            End If

            If Campo2.Trim <> "" Then
                sql = sql + ", " + Campo2.Trim + " AS CAMPO2 "
            End If

            If Campo3.Trim <> "" Then
                sql = sql + ", " + Campo3.Trim + " AS CAMPO3 "
            End If

            If Campo4.Trim <> "" Then
                sql = sql + ", " + Campo4.Trim + " AS CAMPO4 "
            End If

            sql = sql + " FROM " + nombre_tabla + " "

            ' With no WHERE text the filter is CODEMPRESA = EmpCodigo. Otherwise EmpCodigo is
            ' appended directly after the caller's text, so that text must end with the operator
            ' the code completes; e.g. "ACTIVO = 1 AND CODEMPRESA =" with EmpCodigo "5" gives
            ' "WHERE ACTIVO = 1 AND CODEMPRESA = 5".
            If sentencia_where.Trim = "" Then
                sql = sql + " WHERE CODEMPRESA =" + EmpCodigo + " "
            Else
                sql = sql + " WHERE " + sentencia_where + " " + EmpCodigo + " "
            End If

            ' Clauses are appended in the order SQL requires (GROUP BY, then HAVING, then ORDER
            ' BY), each only when its text is not blank.
            If groupby.Trim <> "" Then
                sql = sql + " GROUP BY " + groupby
            End If
            If having.Trim <> "" Then
                sql = sql + " HAVING " + having
            End If
            If ordenby.Trim <> "" Then
                sql = sql + " ORDER BY " + ordenby
            End If


            da = New SqlDataAdapter(sql, cnn)
            da.Fill(dt)
            Return dt

        Catch ex As Exception

            ' Any error is shown in a message box. The function then reaches its end without a
            ' Return, so the caller receives Nothing instead of a table.
            MsgBox(ex.ToString)

        Finally
            dt.Dispose()
            ser.Cerrar(cnn)
        End Try
    End Function

#End Region

#Region "NumeroaLetras"

    ''' <summary>
    ''' Writes the amount in Spanish words in capitals. The integer part is cut into groups of three
    ''' digits from the right, and each group is spelled as hundreds, tens and units followed by its
    ''' scale word. Any fraction is added as cents over 100. For example, 1234567.5 gives "UN MILLON
    ''' DOSCIENTOS TREINTA Y CUATRO MIL QUINIENTOS SESENTA Y SIETE CON 50/100".
    ''' </summary>
    Public Shared Function NumeroaLetras(ByVal vnum As Decimal) As String
        Dim num As Decimal
        Dim aux As String
        Dim strnum As String
        Dim grupo As String
        Dim lenstr As Long
        Dim h1, h2, h3 As String
        Dim x As Long
        Dim mill As Long
        Dim p As String
        Dim c As Long
        Dim k As Long
        ' num keeps the untruncated amount for the cents step, because vnum is cut to its integer
        ' part below.
        num = vnum
        ' The arrays are indexed by digit value; undecena is indexed by the two-digit value 11 to
        ' 15. Index 0 is never set, so a zero hundreds digit, as in the group "050", adds no text.
        Dim unidad(9), decena(9), undecena(15), centena(9), k_millon(4) As Object

        unidad(1) = "UN "
        unidad(2) = "DOS "
        unidad(3) = "TRES "
        unidad(4) = "CUATRO "
        unidad(5) = "CINCO "
        unidad(6) = "SEIS "
        unidad(7) = "SIETE "
        unidad(8) = "OCHO "
        unidad(9) = "NUEVE "
        decena(1) = "DIEZ "
        decena(2) = "VEINTE "
        decena(3) = "TREINTA "
        decena(4) = "CUARENTA "
        decena(5) = "CINCUENTA "
        decena(6) = "SESENTA "
        decena(7) = "SETENTA "
        decena(8) = "OCHENTA "
        decena(9) = "NOVENTA "
        undecena(11) = "ONCE "
        undecena(12) = "DOCE "
        undecena(13) = "TRECE "
        undecena(14) = "CATORCE "
        undecena(15) = "QUINCE "
        centena(1) = "CIENTO "
        centena(2) = "DOSCIENTOS "
        centena(3) = "TRESCIENTOS "
        centena(4) = "CUATROCIENTOS "
        centena(5) = "QUINIENTOS "
        centena(6) = "SEISCIENTOS "
        centena(7) = "SETECIENTOS "
        centena(8) = "OCHOCIENTOS "
        centena(9) = "NOVECIENTOS "
        ' Holds the scale word for each group counted from the right. The units group has none,
        ' thousands get MIL, millions get MILLONES, and thousands of millions get MIL again, which
        ' combines with the millions word added later.
        k_millon(1) = ""
        k_millon(2) = "MIL "
        k_millon(3) = "MILLONES "
        k_millon(4) = "MIL "

        ' Str puts a leading space before a non-negative number, and LTrim removes it, so lenstr
        ' is the count of integer digits.
        vnum = Int(vnum)
        aux = LTrim(Str(vnum))
        lenstr = Len(aux)
        mill = 0
        h1 = "   "
        h2 = "   "
        h3 = "   "
        p = "   "
        strnum = ""
        ' Splits the digits into groups, and only the top group can be shorter than three digits;
        ' e.g. 1234567 has 7 digits, so mill = 3, h3 = "1", h2 = "234" and h1 = "567". An amount
        ' of 13 or more integer digits matches no case, so mill stays 0 and no words are written
        ' for the integer part.
        Select Case lenstr
            Case 1 To 3
                mill = 1
                h1 = aux
            Case 4 To 6
                mill = 2
                h2 = aux.Substring(0, lenstr - 3)
                h1 = Right(aux, 3)
            Case 7 To 9
                mill = 3
                h3 = aux.Substring(0, lenstr - 6)
                h2 = aux.Substring(lenstr - 6, 3)
                h1 = Right(aux, 3)
            Case 10 To 12
                mill = 4
                p = aux.Substring(0, lenstr - 9)
                h3 = aux.Substring(lenstr - 9, 3)
                h2 = aux.Substring(lenstr - 6, 3)
                h1 = Right(aux, 3)
        End Select
        ' Spells the groups from the most significant down. A group equal to zero gets neither
        ' words nor a scale word, except in the MILLONES case handled below.
        For k = mill To 1 Step -1
            Select Case k
                Case 4
                    grupo = p
                Case 3
                    grupo = h3
                Case 2
                    grupo = h2
                Case 1
                    grupo = h1
            End Select
            x = Len(grupo)
            c = 0
            If Val(grupo) <> 0 Then
                ' y is the digit's position from the right within the group: 3 for hundreds, 2 for
                ' tens, 1 for units. Several branches leave the loop early once the rest of the
                ' group is zero or already spelled.
                For y As Long = x To 1 Step -1
                    Select Case y
                        Case 3
                            ' Exactly 100 reads CIEN rather than CIENTO. A group such as 200 stops
                            ' after the hundreds word because its last two digits are 00.
                            If Val(grupo) = 100 Then
                                strnum += "CIEN "
                                Exit For
                            Else
                                strnum += centena(Val(grupo.Substring(0, 1)))
                            End If
                            If grupo.Substring(1, 2) = "00" Then Exit For
                        Case 2
                            If Val(grupo.Substring(x - 2, 1)) <> 0 Then
                                ' 11 to 15 have their own words and end the group. 16 to 19 go
                                ' through DIEZ, so 17 reads DIEZ Y SIETE. A zero tens digit sets
                                ' c, so no Y comes before the units; e.g. 105 reads CIENTO CINCO.
                                If Val(grupo.Substring(x - 2, 2)) > 10 And Val(grupo.Substring(x - 2, 2)) < 16 Then
                                    strnum += undecena(Val(grupo.Substring(x - 2, 2)))
                                    Exit For
                                Else
                                    strnum += decena(Val(grupo.Substring(x - 2, 1)))
                                    If grupo.Substring(x - 1, 1) = "0" Then Exit For
                                End If
                            Else
                                c = 1
                            End If
                        Case 1
                            If Val(grupo) > 9 And c = 0 Then
                                strnum += "Y "
                            End If
                            ' Only the units group reads a final 1 as UNO. In higher groups it
                            ' reads UN, so 21000 becomes VEINTE Y UN MIL.
                            If Val(grupo.Substring(x - 1, 1)) = 1 And k = 1 Then
                                strnum += "UNO "
                            Else
                                strnum += unidad(Val(grupo.Substring(x - 1, 1)))
                            End If
                    End Select
                Next
                ' A group whose value is 1 takes the singular MILLON in the millions place, so
                ' 1000000 reads UN MILLON.
                If k = 4 And Val(grupo) = 1 Then
                    strnum += "MIL "
                ElseIf k = 3 And Val(grupo) = 1 Then
                    strnum += "MILLON "
                Else
                    strnum += k_millon(k)
                End If
            ElseIf k = 3 And mill = 4 Then
                strnum += "MILLONES "
            End If
        Next
        ' Cents are the fraction times 100, rounded with Math.Round's default half-to-even rule
        ' and not zero-padded: 12.05 gives CON 5/100, 12.345 gives CON 34/100 and 12.999 gives CON
        ' 100/100. A whole amount gets no cents part and keeps the trailing space of its last
        ' word, and zero gives an empty string.
        If num <> Int(num) Then
            num = (num - Int(num)) * 100
            num = System.Math.Round(num, 0)
            strnum += "CON " & AllTrim(Str(num)) & "/100"
        End If
        Return strnum
    End Function

    Public Shared Function AllTrim(ByVal MiCadena As String) As String
        Return (MiCadena.Trim)
    End Function
#End Region

#Region "EjecutarScript"

    ''' <summary>
    ''' Looks for SCRIPT.SQL in the executing assembly's folder, shows its text and asks for
    ''' confirmation, then runs the whole text as one command and deletes the file. Returns True
    ''' only when the command succeeded and the file was deleted. A missing or empty file, a No
    ''' answer, or any error (shown in a message box) gives False.
    ''' </summary>
    Public Function EjecutarScript() As Boolean

        Dim Simi_Script As String
        Dim Myrtf As New System.Windows.Forms.RichTextBox()

        ser = New BD.ABD
        cnn = ser.Abrir

        Try
            Simi_Script = System.IO.Path.GetDirectoryName( _
             System.Reflection.[Assembly].GetExecutingAssembly().Location) & "\SCRIPT.SQL"
            sql = ""

            If File.Exists(Simi_Script) = False Then
                Return False
            Else
                ' RichTextBox.LoadFile with PlainText serves only to read the file's text into
                ' sql.
                Myrtf.LoadFile(Simi_Script, RichTextBoxStreamType.PlainText)

                sql = Myrtf.Text


            End If

            If sql.Equals("") = False Then
                If MsgBox("¿Desea ejecutar este SCRIPT?" & vbCrLf & sql, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Función") = MsgBoxResult.Yes Then

                    ser.Abrir(cnn)

                    cmd = New SqlCommand
                    cmd.Connection = cnn
                    ' The whole file goes as a single batch. SqlCommand does not split on GO
                    ' lines, so the script must be valid as one batch.
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                    Myrtf.Dispose()
                    ' Deletion comes only after a successful execution, so a script that fails
                    ' stays in place for the next call.
                    File.Delete(Simi_Script)

                    Return True
                Else
                    Return False

                End If
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(cnn)

        End Try
    End Function

#End Region

#Region "Verifica Proveedores Duplicados"
    ''' <summary>
    ''' Returns an open reader over comibandetalle rows with estado 1 and codsecuencia 0, joined to
    ''' the proveedor whose numerotol equals agecod. A row is kept only when that non-empty
    ''' numerotol appears on more than one proveedor row. The subquery's count is not limited by
    ''' company; only the outer proveedor row must belong to Empcodigo. Closing the reader closes
    ''' the connection, so the caller must close it.
    ''' </summary>
    Public Function VerificaDuplicadosProveedores(ByVal Empcodigo As Long) As SqlDataReader

        Dim cmd As New SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        ' Uses whatever object the ser member holds at this point; this method does not create
        ' one.
        ser.Abrir(cnn)

        Try
            sql = ""

            sql = "select * from comibandetalle cd, proveedor af " & _
            "where estado = 1 and codsecuencia = 0 " & _
            "and (SELECT COUNT(a.numproveedor) FROM proveedor a where af.numerotol=a.numerotol) > 1 " & _
            "and af.numerotol <>'' and cd.agecod = af.numerotol AND af.CODEMPRESA = " & Empcodigo & "  "


            cmd.Connection = cnn
            cmd.CommandText = sql
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch ex As Exception
            ' On failure the connection is closed here, since no reader will own it. The error
            ' comes back as a plain Exception carrying the original's full text.
            ser.Cerrar(cnn)
            Throw New Exception(ex.ToString)
        End Try
    End Function
#End Region

#Region "Verifica Clientes Duplicados"
    ''' <summary>
    ''' Returns an open reader over clients whose CODPROVEEDOR is shared with another client,
    ''' counted across all companies, excluding provider code 32. Each client is joined to that
    ''' provider and to its COMIBANDETALLE rows with ESTADO 1 and CODSECUENCIA 0. Only the outer
    ''' client row is filtered by company, which is passed as a parameter. Closing the reader closes
    ''' the connection.
    ''' </summary>
    Public Function VerificaDuplicadosClientes(ByVal Empcodigo As Long) As SqlDataReader

        Dim cmd As New SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        ser.Abrir(cnn)

        Try
            sql = ""


            ' The computed APELLIDO (surname, space, name) comes before *. Reading APELLIDO by
            ' name therefore returns this combined value, because a SqlDataReader name lookup
            ' takes the first matching column.
            sql = "SELECT RTRIM(CL.APELLIDO)+' ' + RTRIM(CL.NOMBRE) AS APELLIDO, P.NUMPROVEEDOR AS PROVEEDOR, CL.CODPROVEEDOR, * " & _
            "FROM CLIENTES CL, PROVEEDOR P, COMIBANDETALLE CD " & _
            "WHERE   (SELECT COUNT(C.NUMCLIENTE) FROM CLIENTES C  " & _
            "WHERE C.CODPROVEEDOR = CL.CODPROVEEDOR) > 1   " & _
            "AND  CL.CODPROVEEDOR <>32 " & _
            "AND CL.CODPROVEEDOR = P.CODPROVEEDOR AND CD.AGECOD = P.NUMEROTOL  " & _
            "AND CD.ESTADO = 1 AND CD.CODSECUENCIA = 0 AND CL.CODEMPRESA = @CODEMPRESA "


            ' SOLO PARA EL DIA DE LAS MADRES SE COLOCA EL  PROVEEDOR Y EL CLIENTE EN EL WHERE EJ. CL.CODPROVEEDOR =2

            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@CODEMPRESA", Empcodigo)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch ex As Exception
            ser.Cerrar(cnn)
            Throw New Exception(ex.ToString)
        End Try
    End Function
#End Region

#Region "Traer Function Importe de la Tabla ESCALATARJETAS"

    ''' <summary>
    ''' Returns the TOPEIMPORTE column of the ESCALATARJETAS band that porcentaje falls into, for
    ''' the given scale and company; e.g. with PORCENTAJE2 = 10 and PORCENTAJE3 = 20, a porcentaje
    ''' of 15 selects TOPEIMPORTE2. Only the first row is read. No row, a NULL result (as when no
    ''' WHEN matches) or a value not convertible to Decimal gives zero.
    ''' </summary>
    Public Function TraeImporteComisión( _
        ByVal codescala As Long, _
        ByVal porcentaje As String, _
        ByVal codigo_empresa As String) As Decimal

        ser = New BD.ABD
        cnn = ser.Abrir

        ' porcentaje is expected with '.' for thousands and ',' for decimals, so "1.234,5" becomes
        ' "1234.5" for the invariant parse, while "12.5" would become 125. A text that fails to
        ' parse throws out of the method, because the outer Try has no Catch.
        porcentaje = porcentaje.Replace(".", "")
        porcentaje = porcentaje.Replace(",", ".")

        sql = ""
        sql = "SELECT CASE  WHEN @porcentaje < PORCENTAJE2 THEN TOPEIMPORTE " + _
        " WHEN @porcentaje >= PORCENTAJE2 AND @porcentaje < PORCENTAJE3 THEN TOPEIMPORTE2 " + _
        " WHEN @porcentaje >= PORCENTAJE3 AND @porcentaje < PORCENTAJE4 THEN TOPEIMPORTE3 " + _
        " WHEN @porcentaje >= PORCENTAJE4 AND @porcentaje < PORCENTAJE5 THEN TOPEIMPORTE4 " + _
        " WHEN @porcentaje >= PORCENTAJE5 AND @porcentaje < PORCENTAJE6 THEN TOPEIMPORTE5 " + _
        " WHEN @porcentaje >= PORCENTAJE6 THEN TOPEIMPORTE6 " + _
        " END  AS importe FROM ESCALATARJETAS where CODESCALA = " & codescala & _
        " and codempresa = @codempresa "


        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@porcentaje", Decimal.Parse(porcentaje, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture))
            cmd.Parameters.AddWithValue("@codempresa", codigo_empresa)
            dr = cmd.ExecuteReader()

            Try
                dr.Read()
                ' The conversion from Object to Decimal happens inside this Try. A DBNull value
                ' therefore lands in the Catch and yields zero, just like a missing row.
                Return dr.Item("importe")
            Catch
                Return Decimal.Zero
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try

        Finally
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region

#Region "Digito verificador"

    ''' <summary>
    ''' Check digit of RUC, with weights that cycle from 2 to 11.
    ''' </summary>
    Function getDV(ByVal RUC As String) As String
        getDV = calcular(RUC, 11)
    End Function

    ''' <summary>
    ''' Each character is upper-cased, and any non-digit is replaced by its ASCII code, so 'A' adds
    ''' "65" and '-' adds "45". The digits are then weighted 2, 3, … up to basemax from the right,
    ''' restarting at 2, and summed. The result is 11 minus the sum mod 11; e.g. "123" gives 3×2 +
    ''' 2×3 + 1×4 = 16, 16 mod 11 = 5, result "6".
    ''' </summary>
    Public Function calcular(ByVal numero As String, ByVal basemax As Integer) As String
        Dim ascii As Long
        Dim i As Object
        Dim k As Object
        Dim numeroalt As Object
        Dim total As Object
        Dim codigo As String
        Dim peso As Object
        Dim parte As Object

        For i = 1 To Len(numero)
            k = Mid(numero, i, 1)
            ascii = Asc(UCase(k))
            If ascii >= 48 And ascii <= 57 Then
                codigo = codigo & k
            Else
                codigo = codigo & ascii
            End If
        Next i
        peso = 2
        total = 0
        For i = Len(codigo) To 1 Step -1
            If peso > basemax Then peso = 2
            parte = Val(Mid(codigo, i, 1))
            total = total + (parte * peso)
            peso = peso + 1
        Next i
        ' A remainder of 0 or 1 gives 0, and remainders 2 to 10 give 9 down to 1, so the result is
        ' always one digit from 0 to 9.
        numeroalt = total Mod 11
        If (numeroalt > 1) Then
            calcular = 11 - numeroalt
        Else
            calcular = 0
        End If
    End Function

#End Region

#Region "Traer Fecha Sistema"

    ''' <summary>
    ''' Returns an open reader over the SISTEMAS row for the given system code. The update date
    ''' comes as DATE (FECHA), as DATETIME (HORA) and as stored. Closing the reader closes the
    ''' connection.
    ''' </summary>
    Public Function FechaSistema(ByVal Codigo_De_Sistemas As Long, _
    ByVal CODEMPRESA As Long) As SqlDataReader

        Dim cmd As New SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        ser.Abrir(cnn)

        Try
            sql = ""
            sql = "SELECT RTRIM(S.NUMSISTEMAS) AS NUMSISTEMAS, " & _
            "RTRIM(S.DESSISTEMAS) AS DESSISTEMAS,   " & _
            "CONVERT(DATE,S.FECHAACTUALIZACION,103) AS FECHA, " & _
            "CONVERT(DATETIME,S.FECHAACTUALIZACION,103) AS HORA, " & _
            " S.FECHAACTUALIZACION  " & _
            "FROM SISTEMAS S " & _
            "WHERE  S.CODSISTEMAS = " & Codigo_De_Sistemas & " "

            cmd.Connection = cnn
            cmd.CommandText = sql
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch ex As Exception
            ser.Cerrar(cnn)
            Throw New Exception(ex.ToString)
        End Try


    End Function
#End Region

#Region "Validar Tablas al traer Cod -- Debe ser ingresado un Cod para que funcione la consulta SQL"
    ''' <summary>
    ''' Returns nombre_campo from the first row of nombre_tabla where campo_buscado equals the given
    ''' text for the company. Names go into the SQL as written, and values go as parameters. No row,
    ''' a NULL, or a value not convertible to Long gives 0, because the conversion in the Return
    ''' runs inside the inner Try.
    ''' </summary>
    Public Function Validar_Tabla_Null(ByVal nombre_campo As String, ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, ByVal variable_ingresada As String, _
    ByVal codigo_empresa As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""
        sql = "SELECT " & nombre_campo & " AS estado FROM " & nombre_tabla & _
        " where " & campo_buscado & " = @valor and codempresa = @codempresa "

        Try
            cmd = New SqlCommand(sql, cnn)
            ' If(x, "") sends an empty string for Nothing. A parameter whose value is Nothing
            ' would not be sent at all, and the statement would fail.
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            cmd.Parameters.AddWithValue("@codempresa", If(codigo_empresa, ""))
            dr = cmd.ExecuteReader()

            Try
                dr.Read()
                Return dr.Item("estado")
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

#Region "Validar y obtener valor MAXIMO de una TABLA sin * Empresas TEXTO"
    ''' <summary>
    ''' Works like Validar_Tabla_Null but without the company filter, and returns text. nombre_campo
    ''' is wrapped in parentheses, so an expression such as MAX(col) can be passed. No row or a NULL
    ''' result gives "0", the 0 converted to String; e.g. MAX over no matching rows returns NULL and
    ''' so gives "0".
    ''' </summary>
    Public Function Validar_Tabla_Sin_Empresa_TEX(ByVal nombre_campo As String, ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, ByVal variable_ingresada As String) As String

        ser = New BD.ABD
        cnn = ser.Abrir

        sql = ""
        sql = "SELECT (" & nombre_campo & ") AS maximo FROM " & nombre_tabla & _
        " where " & campo_buscado & " = @valor"

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader()

            Try
                dr.Read()
                Return dr.Item("maximo")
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
#End Region

#Region "Retornar Valores de Descripcion - la tabla no tiene el campo empresa id "
    ''' <summary>
    ''' Returns the right-trimmed nombre_campo of the first row where campo_buscado equals the given
    ''' text, with no company filter. No row, a NULL value or a failed query each end at a Return 0,
    ''' so the caller gets "0". A failed query is also shown in a message box first.
    ''' </summary>
    Public Function Descripcion_TablaOtro(ByVal nombre_campo As String, ByVal nombre_tabla As String, _
    ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As Long) As String

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT RTRIM(" & nombre_campo & ") AS DESCRIPCION FROM " & nombre_tabla & _
         " WHERE " & campo_buscado & " = @valor  "


        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader()

            Try
                ' The While returns on its first pass, so at most one row is read.
                While dr.Read()
                    Return dr.Item("DESCRIPCION")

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
#End Region

#Region "Logeo de usuarios"

    ''' <summary>
    ''' Returns an open reader over the USUARIO row whose name equals nombre_usuario and whose
    ''' CONTRASEÑA equals password after passing through dbo.fnLeeClave and a right trim, in the
    ''' given company. An empty reader means no match. ISNULL supplies defaults when caduca (1),
    ''' fechacaducidad, habilitado (0) or the password columns are missing. Closing the reader
    ''' closes the connection.
    ''' </summary>
    Public Function usuarioEncry(ByVal nombre_usuario As String, ByVal password As String, ByVal codigo_empresa As Long) As SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CODUSUARIO AS codigo, CODEMPRESA AS empresa, rtrim(DESUSUARIO) AS usuario, ISNULL(rtrim(PASSUSUARIO),'') as password, NIVELCUENTA as nivel, " & _
            " RTRIM(ISNULL(dbo.fnLeeClave(CONVERT(VARBINARY(8000),CONTRASEÑA ,0)),'')) as contraseña, isnull(caduca,1) as caduca, isnull(fechacaducidad,'01/01/1900') as fechacaducidad, isnull(habilitado,0) as habilitado " & _
        " FROM USUARIO WHERE DESUSUARIO = @usuario " & _
        " AND RTRIM((SELECT dbo.fnLeeClave(CONVERT(VARBINARY(8000),CONTRASEÑA ,0)))) = @password " & _
        " AND CODEMPRESA = " & codigo_empresa & "  "

        Try
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@usuario", If(nombre_usuario, ""))
            cmd.Parameters.AddWithValue("@password", If(password, ""))
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr

        Catch
            ' The bare Throw rethrows the original exception after the connection is freed, rather
            ' than wrapping it as the other reader methods do.
            ser.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function

#End Region

#Region "FUNCION QUE NOS RETORNA LA FECHA ACTUAL DEL SERVIDOR"
    ''' <summary>
    ''' Returns the database server's current date as dd/mm/yyyy text (style 103), whatever the
    ''' client's clock and culture. On failure the result is "0".
    ''' </summary>
    Public Function FunFechaServidor() As String

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        'Capturar la fecha del sistema
        sql = "select convert(varchar(10), getdate(), 103) as valor "

        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()

            Try
                dr.Read()
                Return dr.Item("valor")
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

#End Region


End Class
