Imports System.Data.SqlClient

''' <summary>
''' The SQL Server stand-in as the screens use it through SqlClient.
''' </summary>
Public Class BaseDatosTests
    ''' <summary>
    ''' The parameter is sent as NVarChar text "2" while Id_Cuenta is compared as a number, yet it
    ''' must find the same Nombre as the literal 2. The last assert shows that ExecuteScalar returns
    ''' Nothing, not an error, when no row matches.
    ''' </summary>
    <Fact>
    Public Sub ConsultaConParametroDeTextoContraColumnaNumerica()
        Preparar()
        Dim Cmd As New SqlCommand("SELECT Nombre FROM CtaBancos WHERE Id_Cuenta = @Cuenta", Glb_cnnServer)
        Cmd.Parameters.Add("@Cuenta", SqlDbType.NVarChar, 4).Value = "2"
        Assert.Equal(CStr(Escalar("SELECT Nombre FROM CtaBancos WHERE Id_Cuenta = 2")), CStr(Cmd.ExecuteScalar))
        Assert.Null(New SqlCommand("SELECT Nombre FROM CtaBancos WHERE Id_Cuenta = 99", Glb_cnnServer).ExecuteScalar)
    End Sub

    <Fact>
    Public Sub LoteDeVariasConsultasLlenaVariasTablas()
        Preparar()
        Dim ds As New DataSet
        ' The batch holds two SELECTs separated by a semicolon, so Fill makes one table per result
        ' set, in order. The aliases written as Nombre'Sucursal', with no AS, must still name the
        ' columns.
        Using da As New SqlDataAdapter("SELECT TOP 1 Id_Sucursal, Nombre'Sucursal' FROM Sucursales ORDER BY Id_Sucursal; SELECT count(*)'Monedas' FROM Catalogos WHERE Catalogo = N'MONEDA'", Glb_cnnServer)
            da.Fill(ds)
        End Using
        Assert.Equal(2, ds.Tables.Count)
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.Equal("MATRIZ", ds.Tables(0).Rows(0)("Sucursal"))
        Assert.Equal(2, CInt(ds.Tables(1).Rows(0)("Monedas")))
    End Sub

    <Fact>
    Public Sub TransaccionDeshechaNoDejaRastro()
        Preparar()
        ' Every command inside the transaction must be given Transa. The count run inside it sees
        ' the new row (1), and after Rollback a plain query finds 0.
        Dim Transa As SqlTransaction = Glb_cnnServer.BeginTransaction
        Dim Cmd As New SqlCommand("INSERT INTO Bancos (Id_Banco, Nombre, RFC) VALUES (@Id, 'PRUEBA', '')", Glb_cnnServer, Transa)
        Cmd.Parameters.AddWithValue("@Id", "ZZ")
        Cmd.ExecuteNonQuery()
        Assert.Equal(1, CInt(New SqlCommand("SELECT count(*) FROM Bancos WHERE Id_Banco = 'ZZ'", Glb_cnnServer, Transa).ExecuteScalar))
        Transa.Rollback()
        Assert.Equal(0, CInt(Escalar("SELECT count(*) FROM Bancos WHERE Id_Banco = 'ZZ'")))
    End Sub

    <Fact>
    Public Sub SentenciaFallidaLanzaSqlExceptionConElMensaje()
        Preparar()
        ' The exception message carries the unknown column name in lower case. The next query
        ' checks that the connection still answers after the failed statement.
        Dim ex = Assert.Throws(Of SqlException)(Sub() Escalar("SELECT NoExiste FROM Bancos"))
        Assert.Contains("noexiste", ex.Message)
        Assert.Equal("1", CStr(Escalar("SELECT Id_Empresa FROM Empresas")))
    End Sub
End Class
