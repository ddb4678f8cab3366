' Part of the stand-in for Microsoft SQL Server: rewrites the T-SQL text that PostgreSQL can't take
' as it is (brackets, CONVERT with a type and style, DECLARE/SET variables, @parameters). The rest of
' T-SQL (isnull, len, replicate, getdate, + on text, the datetime type) is defined in schema.sql.
Imports System.Text

Public Module Traductor

    Private Class Pieza
        Public Tipo As Char   ' S string, W word, V @variable, B blank, P punctuation
        Public Texto As String
        Public Sub New(ByVal tipo As Char, ByVal texto As String)
            Me.Tipo = tipo
            Me.Texto = texto
        End Sub
        Public Function Es(ByVal palabra As String) As Boolean
            Return Tipo = "W"c AndAlso String.Equals(Texto, palabra, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ' A variable's value: the pieces it was SET to, read with the variables known then.
    Private Class Valor
        Public Desde, Hasta As Integer
        Public Conocidas As Dictionary(Of String, Valor)
    End Class

    ''' <summary>
    ''' Gives the PostgreSQL text for a T-SQL statement. parametros holds {name, value} pairs; usados
    ''' receives, in $n order, the ones the text refers to.
    ''' </summary>
    Public Function Traducir(ByVal sql As String, ByVal parametros As List(Of Object()), ByVal usados As List(Of Object())) As String
        Dim piezas As List(Of Pieza) = Partir(sql)
        ' a variable declared and never SET stands for NULL (Nothing)
        Dim variables As New Dictionary(Of String, Valor)(StringComparer.OrdinalIgnoreCase)
        Dim inicio As Integer = Siguiente(piezas, 0)
        If inicio < piezas.Count AndAlso piezas(inicio).Es("DECLARE") Then
            Dim i As Integer = inicio + 1
            While i < piezas.Count AndAlso Not (Nivel0(piezas, i) AndAlso piezas(i).Es("SET"))
                If piezas(i).Tipo = "V"c Then variables(piezas(i).Texto) = Nothing
                i += 1
            End While
            While i < piezas.Count AndAlso piezas(i).Es("SET")
                Dim nombre As String = piezas(Siguiente(piezas, i + 1)).Texto
                Dim desde As Integer = Siguiente(piezas, Siguiente(piezas, i + 1) + 1) + 1
                i = desde
                While i < piezas.Count AndAlso Not (Nivel0(piezas, i) AndAlso (piezas(i).Es("SET") OrElse piezas(i).Es("SELECT") OrElse piezas(i).Es("INSERT") OrElse piezas(i).Es("UPDATE") OrElse piezas(i).Es("DELETE")))
                    i += 1
                End While
                variables(nombre) = New Valor With {.Desde = desde, .Hasta = i, .Conocidas = New Dictionary(Of String, Valor)(variables, StringComparer.OrdinalIgnoreCase)}
            End While
            inicio = i
        End If
        Return Escribir(piezas, inicio, piezas.Count, variables, parametros, usados)
    End Function

    Private Function Partir(ByVal sql As String) As List(Of Pieza)
        Dim piezas As New List(Of Pieza)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            Dim j As Integer = i + 1
            If c = "'"c Then
                Do
                    j = sql.IndexOf("'"c, j) + 1
                    If j = 0 Then j = sql.Length
                    If j >= sql.Length OrElse sql(j) <> "'"c Then Exit Do
                    j += 1
                Loop
                piezas.Add(New Pieza("S"c, sql.Substring(i, j - i)))
            ElseIf c = "/"c AndAlso j < sql.Length AndAlso sql(j) = "*"c Then
                j = sql.IndexOf("*/", j + 1)
                j = If(j < 0, sql.Length, j + 2)
                piezas.Add(New Pieza("B"c, " "))
            ElseIf c = "-"c AndAlso j < sql.Length AndAlso sql(j) = "-"c Then
                j = sql.IndexOf(ControlChars.Lf, j)
                j = If(j < 0, sql.Length, j)
                piezas.Add(New Pieza("B"c, " "))
            ElseIf c = "["c Then
                j = sql.IndexOf("]"c, j) + 1
                piezas.Add(New Pieza("W"c, """" & sql.Substring(i + 1, j - i - 2).ToLowerInvariant() & """"))
            ElseIf c = "@"c OrElse Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "#"c OrElse sql(j) = "$"c)
                    j += 1
                End While
                piezas.Add(New Pieza(If(c = "@"c, "V"c, "W"c), sql.Substring(i, j - i)))
            ElseIf Char.IsWhiteSpace(c) Then
                While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j))
                    j += 1
                End While
                piezas.Add(New Pieza("B"c, sql.Substring(i, j - i)))
            Else
                piezas.Add(New Pieza("P"c, c))
            End If
            i = j
        End While
        Return piezas
    End Function

    ' The first piece from i on that is not blank.
    Private Function Siguiente(ByVal piezas As List(Of Pieza), ByVal i As Integer) As Integer
        While i < piezas.Count AndAlso piezas(i).Tipo = "B"c
            i += 1
        End While
        Return i
    End Function

    ' Whether piece i stands outside every parenthesis.
    Private Function Nivel0(ByVal piezas As List(Of Pieza), ByVal i As Integer) As Boolean
        Dim nivel As Integer = 0
        For k As Integer = 0 To i - 1
            If piezas(k).Texto = "(" Then nivel += 1
            If piezas(k).Texto = ")" Then nivel -= 1
        Next
        Return nivel = 0
    End Function

    ' The index of the parenthesis that closes the one at i.
    Private Function Cierre(ByVal piezas As List(Of Pieza), ByVal i As Integer) As Integer
        Dim nivel As Integer = 0
        For k As Integer = i To piezas.Count - 1
            If piezas(k).Texto = "(" Then nivel += 1
            If piezas(k).Texto = ")" Then nivel -= 1
            If nivel = 0 Then Return k
        Next
        Return piezas.Count
    End Function

    Private Function Escribir(ByVal piezas As List(Of Pieza), ByVal desde As Integer, ByVal hasta As Integer, ByVal variables As Dictionary(Of String, Valor), ByVal parametros As List(Of Object()), ByVal usados As List(Of Object())) As String
        Dim texto As New StringBuilder
        Dim i As Integer = desde
        While i < hasta
            Dim pieza As Pieza = piezas(i)
            Dim abre As Integer = Siguiente(piezas, i + 1)
            If pieza.Es("CONVERT") AndAlso abre < hasta AndAlso piezas(abre).Texto = "(" Then
                Dim cierra As Integer = Cierre(piezas, abre)
                Dim argumentos As New List(Of Integer) From {abre}
                Dim nivel As Integer = 0
                For k As Integer = abre + 1 To cierra - 1
                    If piezas(k).Texto = "(" Then nivel += 1
                    If piezas(k).Texto = ")" Then nivel -= 1
                    If nivel = 0 AndAlso piezas(k).Texto = "," Then argumentos.Add(k)
                Next
                argumentos.Add(cierra)
                Dim tipo As String = piezas(Siguiente(piezas, abre + 1)).Texto.ToLowerInvariant()
                Dim valor As String = Escribir(piezas, argumentos(1) + 1, argumentos(2), variables, parametros, usados)
                Dim estilo As String = If(argumentos.Count > 3, Escribir(piezas, argumentos(2) + 1, argumentos(3), variables, parametros, usados).Trim(), "")
                Select Case tipo
                    Case "char", "varchar", "nchar", "nvarchar"
                        ' Only style 103 changes the output; any other style is dropped and the
                        ' value cast to text, while SQL Server's CONVERT formats a date by any
                        ' style given.
                        texto.Append(If(estilo = "103", "to_char(" & valor & ", 'DD/MM/YYYY')", "CAST(" & valor & " AS text)"))
                    Case "varbinary", "binary"
                        texto.Append("CAST(" & valor & " AS bytea)")
                    Case Else
                        texto.Append("CAST(" & valor & " AS " & tipo & ")")
                End Select
                i = cierra + 1
                Continue While
            End If
            If pieza.Tipo = "V"c AndAlso variables.ContainsKey(pieza.Texto) Then
                Dim valor As Valor = variables(pieza.Texto)
                ' A SET variable is written in place as its parenthesized expression at every use,
                ' so it is evaluated where it appears, unlike SQL Server, where SET stores the
                ' value once.
                texto.Append(If(valor Is Nothing, "NULL", "(" & Escribir(piezas, valor.Desde, valor.Hasta, valor.Conocidas, parametros, usados).Trim() & ")"))
            ElseIf pieza.Tipo = "V"c Then
                Dim parametro As Object() = parametros.Find(Function(p) String.Equals(CStr(p(0)), pieza.Texto, StringComparison.OrdinalIgnoreCase))
                If parametro Is Nothing Then
                    texto.Append(pieza.Texto)
                Else
                    If Not usados.Contains(parametro) Then usados.Add(parametro)
                    texto.Append("$" & (usados.IndexOf(parametro) + 1))
                End If
            Else
                texto.Append(pieza.Texto)
            End If
            i += 1
        End While
        Return texto.ToString()
    End Function

End Module
