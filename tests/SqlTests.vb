Imports System.IO

' Jobs 10, 11, 17 and 34: running SQL, SCRIPT.SQL, companies and branches, the server's date.
Public Class SqlTests
    Private ReadOnly f As New Funcion.Funcion

    <Fact>
    Sub EjecutarSql()
        ' Insertar reports success as True. ExecuteNonQuery lets a SqlException out instead of
        ' returning a flag.
        Assert.True(f.Insertar("INSERT INTO EMPRESA (CODEMPRESA, NOMFANTASIA) VALUES (1001, 'Diez')"))
        f.ExecuteNonQuery("UPDATE EMPRESA SET NOMFANTASIA = 'Diez SA' WHERE CODEMPRESA = 1001")
        Assert.Throws(Of SqlClient.SqlException)(Sub() f.ExecuteNonQuery("UPDATE NOEXISTE SET NOMBRE = 'x'"))
        Assert.Equal("Diez SA", f.ExecuteScalar("SELECT RTRIM(NOMFANTASIA) FROM EMPRESA WHERE CODEMPRESA = 1001"))
        ' the second database holds what the main one doesn't
        Assert.Equal("dig", f.ExecuteScalar_Dig("CREATE TABLE PRUEBADIG (VALOR char(10)); INSERT INTO PRUEBADIG VALUES ('dig'); SELECT RTRIM(VALOR) FROM PRUEBADIG"))
        ' The table created through ExecuteScalar_Dig is not visible on the main database. The
        ' failing count comes back as an empty string, not as an exception.
        Assert.Equal("", f.ExecuteScalar("SELECT COUNT(*) FROM PRUEBADIG"))
        f.Conectar()
    End Sub

    <Fact>
    Sub InsertarDeshaceTodoSiFallaUnaSentencia()
        ' Responder answers the message box that Insertar shows on failure. Joining it makes the
        ' test wait until that answer is given.
        Dim caja = Responder(DialogResult.OK)
        ' The second statement fails, so Insertar returns False and the first insert is undone as
        ' well, as the count of 0 shows.
        Assert.False(f.Insertar("INSERT INTO EMPRESA (CODEMPRESA, NOMFANTASIA) VALUES (1002, 'Once'); INSERT INTO NOEXISTE VALUES (1)"))
        caja.Join()
        Assert.Equal("0", f.ExecuteScalar("SELECT COUNT(*) FROM EMPRESA WHERE CODEMPRESA = 1002"))
    End Sub

    <Fact>
    Sub EjecutarScriptTrasConfirmar()
        ' SCRIPT.SQL is looked up beside the library DLL. With no file, EjecutarScript returns
        ' False.
        Dim script As String = Path.Combine(New Funcion.Sistema().DLLPath(), "SCRIPT.SQL")
        File.Delete(script)
        Assert.False(f.EjecutarScript())
        File.WriteAllText(script, "INSERT INTO EMPRESA (CODEMPRESA, NOMFANTASIA) VALUES (1101, 'Script')")
        ' Answering No runs nothing and keeps the file. Answering Yes runs the script and deletes
        ' the file.
        Dim caja = Responder(DialogResult.No)
        Assert.False(f.EjecutarScript())
        caja.Join()
        Assert.True(File.Exists(script))
        Assert.Equal("0", f.ExecuteScalar("SELECT COUNT(*) FROM EMPRESA WHERE CODEMPRESA = 1101"))
        caja = Responder(DialogResult.Yes)
        Assert.True(f.EjecutarScript())
        caja.Join()
        Assert.False(File.Exists(script))
        Assert.Equal("1", f.ExecuteScalar("SELECT COUNT(*) FROM EMPRESA WHERE CODEMPRESA = 1101"))
    End Sub

    <Fact>
    Sub EmpresasYSucursales()
        Sql("INSERT INTO EMPRESA VALUES (1701, 'Zeta 17'), (1702, 'Alfa 17')")
        Sql("INSERT INTO SUCURSAL VALUES (1701, 1701, '002', 'Norte', NULL), (1702, 1701, '001', 'Centro', NULL), (1703, 1701, '003', 'Depósito', 1701)")
        Dim empresas = f.Empresa().Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("CODIGO") & "=" & r("NOMBRE")).ToList()
        ' Companies come back ordered by name, so Alfa comes before Zeta even though its code is
        ' higher.
        Assert.True(empresas.IndexOf("1702=Alfa 17") < empresas.IndexOf("1701=Zeta 17"))
        Dim sucursales = f.Sucursal(1701).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("Nombre") & "=" & r("Codigo"))
        ' Each branch name is its number, a space and its name, ordered by number. The branch with
        ' a non-null last column (1703) is left out.
        Assert.Equal({"001 Centro=1702", "002 Norte=1701"}, sucursales)
    End Sub

    <Fact>
    Sub FechaDelServidor()
        ' The server's date is compared with the local date in dd/MM/yyyy, so both clocks must be
        ' on the same day.
        Assert.Equal(Today.ToString("dd/MM/yyyy"), f.FunFechaServidor())
    End Sub
End Class
