Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Threading

' The message boxes and the shared database don't allow tests to run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Ayuda
    ''' <summary>Runs SQL on the main database (the test's own rows), failing on any error; gives its first value.</summary>
    Function Sql(ByVal texto As String) As Object
        Using cnn As New SqlConnection(ConfigurationManager.ConnectionStrings("ABD").ConnectionString)
            cnn.Open()
            Using cmd As New SqlCommand(texto, cnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Makes a call once, then three times more, and fails if those three left connections open: the
    ''' sessions on the main database (PostgreSQL's, behind the SQL Server stand-in) must not grow.
    ''' </summary>
    Sub SinConexionesAbiertas(ByVal llamada As Action)
        llamada()
        Dim sesiones As String = "SELECT COUNT(*) FROM pg_stat_activity WHERE datname = current_database()"
        Dim antes As Long = CLng(Sql(sesiones))
        For vez As Integer = 1 To 3
            llamada()
        Next
        Assert.InRange(CLng(Sql(sesiones)), 0, antes)
    End Sub

    ''' <summary>Reads a reader's first column, row by row, as text.</summary>
    Function Filas(ByVal dr As SqlDataReader, Optional ByVal columna As String = Nothing) As List(Of String)
        Dim lista As New List(Of String)
        While dr.Read()
            lista.Add(CStr(If(columna Is Nothing, dr(0), dr(columna))).Trim())
        End While
        dr.Close()
        Return lista
    End Function

    ''' <summary>Answers the next message box as a user would, from another thread.</summary>
    Function Responder(ByVal respuesta As DialogResult) As Thread
        Dim hilo As New Thread(
            Sub()
                For intento As Integer = 1 To 300
                    Thread.Sleep(100)
                    Dim caja As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(c) c.Visible)
                    If caja IsNot Nothing Then
                        caja.Invoke(Sub() caja.DialogResult = respuesta)
                        Return
                    End If
                Next
            End Sub)
        hilo.IsBackground = True
        hilo.Start()
        Return hilo
    End Function
End Module
