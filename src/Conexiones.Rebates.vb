Imports System.Data.SqlClient

''' <summary>
''' Rebate contracts (rbt schema): import, delete and finalize a contract, authorize it, compute
''' what it claims from the invoices, and read the claim back.
''' </summary>
Partial Module Conexiones
    ''' <summary>
    ''' IVA rate of every claimed line in RBT_CalcularCobroRebate: IVA = ROUND(Importe * 0.16, 2)
    ''' and Total = Importe + IVA, so an Importe of 125.50 gives IVA 20.08 and Total 145.58.
    ''' </summary>
    Private Const TasaIvaRebate As Decimal = 0.16D

    ''' <summary>
    ''' Valores holds name/value pairs: each even index is a parameter name and the next item is its
    ''' value, so the count must be even. A Nothing value is sent as DBNull. Passing Nothing as Tr
    ''' runs the command outside any transaction.
    ''' </summary>
    Private Function ComandoRbt(ByVal Sql As String, ByVal Tr As SqlTransaction, ParamArray Valores() As Object) As SqlCommand
        Dim Cmd As New SqlCommand(Sql, Glb_cnnServer, Tr)
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Cmd.Parameters.AddWithValue(Valores(i), If(Valores(i + 1), DBNull.Value))
        Next
        Return Cmd
    End Function

    ''' <summary>
    ''' Opcion 1 saves an imported contract in CAPTURA with its articles (dtDet) and its branch and
    ''' customer rows (dtConfig); 2 deletes a contract in CAPTURA; 3 finalizes an AUTORIZADO one.
    ''' True when done; on a refusal or an error it shows why and returns False.
    ''' </summary>
    Public Function RBT_ABC_Rebates(ByVal Numero As String, ByVal Nombre As String, ByVal Inicio As Date, ByVal Fin As Date, ByVal Opcion As Integer,
                                    ByVal Tipo As String, ByVal dtDet As DataTable, ByVal dtConfig As DataTable) As Boolean
        Dim Tr As SqlTransaction = Nothing
        Try
            ' The duplicate check runs before any transaction exists, so refusing here leaves
            ' nothing to roll back. Opciones 2 and 3 skip it and rely on the row count of their
            ' own statement instead.
            If Opcion = 1 AndAlso ComandoRbt("SELECT count(*) FROM rbt.RbtRebates WHERE NumeroContrato = @Numero", Nothing, "@Numero", Numero).ExecuteScalar() > 0 Then
                MsgBox("El contrato " & Numero & " ya existe.", MsgBoxStyle.Exclamation, "Rebates")
                Return False
            End If
            ' From here on, every exit either commits or rolls back, so a contract is never left
            ' half saved.
            Tr = Glb_cnnServer.BeginTransaction()
            Select Case Opcion
                Case 1
                    ComandoRbt("INSERT INTO rbt.RbtRebates (id_empresa, NumeroContrato, NombreContrato, TipoRebate, fechainicio, fechafin, Estatus, id_usuario) " &
                               "VALUES (@Empresa, @Numero, @Nombre, @Tipo, @Inicio, @Fin, 'CAPTURA', @Usuario)", Tr,
                               "@Empresa", Glb_Id_Empresa, "@Numero", Numero, "@Nombre", Nombre, "@Tipo", Tipo, "@Inicio", Inicio, "@Fin", Fin, "@Usuario", Glb_Usuario).ExecuteNonQuery()
                    ' Each dtDet row must carry the columns Articulo_Proveedor, Articulo_Interno,
                    ' Descripcion, Cantidad_Proveedor, Cantidad_Interno and Rebate. A quantity
                    ' that CDec can't convert throws into the Catch, which undoes the header and
                    ' every row inserted so far. Both unit columns are written as empty strings.
                    For Each r As DataRow In dtDet.Rows
                        ComandoRbt("INSERT INTO rbt.RbtRebatesDet (NumeroContrato, articulo_proveedor, articulo_interno, descripcion, unidad_proveedor, cantidad_proveedor, " &
                                   "unidad_interno, cantidad_interno, rebate) VALUES (@Numero, @ArtProv, @ArtInt, @Descripcion, '', @CantProv, '', @CantInt, @Rebate)", Tr,
                                   "@Numero", Numero, "@ArtProv", r("Articulo_Proveedor"), "@ArtInt", r("Articulo_Interno"), "@Descripcion", r("Descripcion"),
                                   "@CantProv", CDec(r("Cantidad_Proveedor")), "@CantInt", CDec(r("Cantidad_Interno")), "@Rebate", CDec(r("Rebate"))).ExecuteNonQuery()
                    Next
                    ' These branch and customer pairs decide which invoices
                    ' RBT_CalcularCobroRebate claims: only invoices whose Id_Sucursal and
                    ' Id_cliente match one of these rows count.
                    For Each r As DataRow In dtConfig.Rows
                        ComandoRbt("INSERT INTO rbt.rbtConfiguracionRebate (NumeroContrato, Id_Sucursal, Id_cliente, Nombre) VALUES (@Numero, @Sucursal, @Cliente, @Nombre)", Tr,
                                   "@Numero", Numero, "@Sucursal", r("Id_Sucursal"), "@Cliente", r("Id_cliente"), "@Nombre", r("Nombre")).ExecuteNonQuery()
                    Next
                Case 2
                    ' The delete's row count is the status check. Zero means the contract doesn't
                    ' exist or isn't in CAPTURA, and then none of the child tables is touched.
                    If ComandoRbt("DELETE FROM rbt.RbtRebates WHERE NumeroContrato = @Numero AND Estatus = 'CAPTURA'", Tr, "@Numero", Numero).ExecuteNonQuery() = 0 Then
                        Tr.Rollback()
                        MsgBox("El Rebate " & Numero & " no tiene estatus CAPTURA, no se puede eliminar.", MsgBoxStyle.Exclamation, "Rebates")
                        Return False
                    End If
                    ' Articles, branch and customer rows, and authorizations go in the same
                    ' transaction as the header, so a failure here restores the header as well.
                    For Each Tabla In {"rbt.RbtRebatesDet", "rbt.rbtConfiguracionRebate", "rbt.RbtAutorizacionesRebate"}
                        ComandoRbt("DELETE FROM " & Tabla & " WHERE NumeroContrato = @Numero", Tr, "@Numero", Numero).ExecuteNonQuery()
                    Next
                Case 3
                    ' As in deletion, zero updated rows means the contract is missing or not
                    ' AUTORIZADO, so RBT_Autoriza_Rebates must run before an Opcion 3 call
                    ' succeeds.
                    If ComandoRbt("UPDATE rbt.RbtRebates SET Estatus = 'FINALIZADO' WHERE NumeroContrato = @Numero AND Estatus = 'AUTORIZADO'", Tr, "@Numero", Numero).ExecuteNonQuery() = 0 Then
                        Tr.Rollback()
                        MsgBox("El Rebate " & Numero & " no tiene estatus AUTORIZADO, no se puede finalizar.", MsgBoxStyle.Exclamation, "Rebates")
                        Return False
                    End If
            End Select
            ' An Opcion other than 1, 2 or 3 matches no Case, so an empty transaction commits and
            ' the function returns True.
            Tr.Commit()
            Return True
        Catch ex As Exception
            ' Tr is still Nothing when the duplicate check or BeginTransaction threw. After a
            ' commit or rollback its Connection is Nothing, so this test avoids rolling back a
            ' finished transaction.
            If Tr IsNot Nothing AndAlso Tr.Connection IsNot Nothing Then Tr.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( RBT_ABC_Rebates )")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records the session user's authorization of a contract in CAPTURA and moves it to
    ''' AUTORIZADO.
    ''' </summary>
    Public Function RBT_Autoriza_Rebates(ByVal Numero As String) As Boolean
        Dim Tr As SqlTransaction = Nothing
        Try
            Tr = Glb_cnnServer.BeginTransaction()
            ' The status change comes first. When it hits no row, no authorization record is
            ' written.
            If ComandoRbt("UPDATE rbt.RbtRebates SET Estatus = 'AUTORIZADO' WHERE NumeroContrato = @Numero AND Estatus = 'CAPTURA'", Tr, "@Numero", Numero).ExecuteNonQuery() = 0 Then
                Tr.Rollback()
                MsgBox("El Rebate " & Numero & " no tiene estatus CAPTURA, no se puede autorizar.", MsgBoxStyle.Exclamation, "Rebates")
                Return False
            End If
            ' The authorizer's name comes from Usuarios and falls back to the user id itself when
            ' that user has no row. The same @Usuario value fills both columns' lookups.
            ComandoRbt("INSERT INTO rbt.RbtAutorizacionesRebate (NumeroContrato, UsuarioAutoriza, autoriza, FechaSolcitud, EstatusAutorizacion) " &
                       "SELECT @Numero, @Usuario, Coalesce((SELECT Nombre FROM Usuarios WHERE Id_Usuario = @Usuario), @Usuario), @Fecha, 'AUTORIZADO'", Tr,
                       "@Numero", Numero, "@Usuario", Glb_Usuario, "@Fecha", Now).ExecuteNonQuery()
            Tr.Commit()
            Return True
        Catch ex As Exception
            If Tr IsNot Nothing AndAlso Tr.Connection IsNot Nothing Then Tr.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( RBT_Autoriza_Rebates )")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the claim of a contract: one row per invoice line of its branches and customers,
    ''' dated inside the contract, whose article is one of its internal articles. The claimed
    ''' quantity is the invoiced one in supplier units (cantidad_proveedor per cantidad_interno),
    ''' the amount that quantity times the contract's rebate, plus IVA.
    ''' </summary>
    Public Function RBT_CalcularCobroRebate(ByVal Numero As String) As Boolean
        Dim Tr As SqlTransaction = Nothing
        Try
            Tr = Glb_cnnServer.BeginTransaction()
            ' The signed pictures (FacturaFirmada) of the claimed invoices outlive the recalculation.
            Dim Firmadas As New DataTable
            ' The pictures are read before the delete below removes them. They are kept by invoice
            ' and period, which is how RBT_Actualiza_Img_Facturas stores them.
            Using da As New SqlDataAdapter(ComandoRbt("SELECT Factura, Periodo, FacturaFirmada FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @Numero AND FacturaFirmada IS NOT NULL", Tr, "@Numero", Numero))
                da.Fill(Firmadas)
            End Using
            ' The whole claim is replaced rather than merged, so claim lines whose invoice no
            ' longer qualifies disappear.
            ComandoRbt("DELETE FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @Numero", Tr, "@Numero", Numero).ExecuteNonQuery()
            ' Inner query X derives each invoice line's figures and the outer SELECT adds IVA.
            ' Example: rebate 2.50, cantidad_proveedor 1, cantidad_interno 12 and 24 units
            ' invoiced give reclamado 24 * 1 / 12 = 2, Importe 2 * 2.50 = 5.00, IVA 0.80 and Total
            ' 5.80, with dscto_interno 0.2083. Periodo is year * 100 + month. Casting the dates to
            ' date makes fechafin include its whole day.
            ComandoRbt("INSERT INTO rbt.RbtRebateReclamado (NumeroContrato, Factura, Periodo, articulo_proveedor, articulo_interno, descripcion, dscto, dscto_interno, " &
                       "cantidad_interno, facturado, reclamado, Importe, IVA, Total) " &
                       "SELECT NumeroContrato, Factura, Periodo, articulo_proveedor, articulo_interno, descripcion, dscto, dscto_interno, cantidad_interno, facturado, reclamado, " &
                       "Importe, ROUND(Importe * @Tasa, 2), Importe + ROUND(Importe * @Tasa, 2) FROM (" &
                       "SELECT R.NumeroContrato, F.movimiento AS Factura, year(F.fecha) * 100 + month(F.fecha) AS Periodo, D.articulo_proveedor, D.articulo_interno, " &
                       "D.descripcion, D.rebate AS dscto, ROUND(D.rebate * D.cantidad_proveedor / D.cantidad_interno, 4) AS dscto_interno, D.cantidad_interno, " &
                       "L.cantidad AS facturado, ROUND(L.cantidad * D.cantidad_proveedor / D.cantidad_interno, 4) AS reclamado, " &
                       "ROUND(L.cantidad * D.cantidad_proveedor / D.cantidad_interno * D.rebate, 2) AS Importe " &
                       "FROM rbt.RbtRebates R " &
                       "JOIN rbt.RbtRebatesDet D ON D.NumeroContrato = R.NumeroContrato " &
                       "JOIN FacturasDet L ON L.articulo = D.articulo_interno " &
                       "JOIN Facturas F ON F.movimiento = L.movimiento " &
                       "JOIN rbt.rbtConfiguracionRebate C ON C.NumeroContrato = R.NumeroContrato AND C.Id_Sucursal = F.id_sucursal AND C.Id_cliente = F.id_cliente " &
                       "WHERE R.NumeroContrato = @Numero AND CAST(F.fecha AS date) BETWEEN CAST(R.fechainicio AS date) AND CAST(R.fechafin AS date)) X", Tr,
                       "@Numero", Numero, "@Tasa", TasaIvaRebate).ExecuteNonQuery()
            ' Each saved picture goes back onto the rebuilt rows with the same Factura and
            ' Periodo. If that invoice is no longer claimed, the update matches nothing and the
            ' picture is lost when the transaction commits.
            For Each Fila As DataRow In Firmadas.Rows
                ComandoRbt("UPDATE rbt.RbtRebateReclamado SET FacturaFirmada = @Imagen WHERE NumeroContrato = @Numero AND Factura = @Factura AND Periodo = @Periodo", Tr,
                           "@Imagen", Fila("FacturaFirmada"), "@Numero", Numero, "@Factura", Fila("Factura"), "@Periodo", Fila("Periodo")).ExecuteNonQuery()
            Next
            Tr.Commit()
            Return True
        Catch ex As Exception
            If Tr IsNot Nothing AndAlso Tr.Connection IsNot Nothing Then Tr.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( RBT_CalcularCobroRebate )")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The claim of a contract: table 0 its totals (Importe, Iva, Total), table 1 the summary by
    ''' supplier article, table 2 the claimed lines with their invoice.
    ''' </summary>
    Public Function RBT_VerDetalle(ByVal Numero As String) As DataSet
        Dim ds As New DataSet
        ' Three SELECTs in one batch fill the DataSet's tables 0, 1 and 2 in order. Table 0 always
        ' has exactly one row, with zeros when the contract has no claim, because it aggregates
        ' without GROUP BY.
        Dim Sql As String = "SELECT Coalesce(Sum(Importe), 0) AS Importe, Coalesce(Sum(IVA), 0) AS Iva, Coalesce(Sum(Total), 0) AS Total " &
            "FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @Numero; " &
            "SELECT articulo_proveedor AS articulo, Max(descripcion) AS descripcion, Max(dscto) AS dscto, Sum(reclamado) AS reclamo, " &
            "Sum(Importe) AS importe, Sum(IVA) AS iva, Sum(Total) AS total " &
            "FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @Numero GROUP BY articulo_proveedor ORDER BY articulo_proveedor; " &
            "SELECT F.id_sucursal, F.nomfac AS cliente, R.Factura AS factura, F.folio, F.fecha, R.Periodo AS periodo, R.articulo_proveedor, R.articulo_interno, " &
            "R.descripcion, R.dscto, R.dscto_interno, R.cantidad_interno, R.facturado, R.reclamado, R.Importe AS importe, R.IVA AS iva, R.Total AS total " &
            "FROM rbt.RbtRebateReclamado R JOIN Facturas F ON F.movimiento = R.Factura " &
            "WHERE R.NumeroContrato = @Numero ORDER BY F.id_sucursal, F.fecha, F.folio, R.articulo_proveedor"
        ' Reads run without a transaction, so they see only committed claim rows.
        Using da As New SqlDataAdapter(ComandoRbt(Sql, Nothing, "@Numero", Numero))
            da.Fill(ds)
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Cve_Documento and XML of each invoice the contract claims.
    ''' </summary>
    Public Function rbt_GetXMLRebate(ByVal Numero As String) As DataSet
        Dim ds As New DataSet
        ' The IN subquery lists each invoice once, even when the contract claims several of its
        ' lines.
        Dim Sql As String = "SELECT F.movimiento AS Cve_Documento, F.XML FROM Facturas F " &
            "WHERE F.movimiento IN (SELECT Factura FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @Numero) ORDER BY F.movimiento"
        Using da As New SqlDataAdapter(ComandoRbt(Sql, Nothing, "@Numero", Numero))
            da.Fill(ds)
        End Using
        Return ds
    End Function
End Module
