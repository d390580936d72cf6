Imports System.Data.SqlClient

''' <summary>
''' Data functions of the rebate vouchers screen (frmPolizasRebates): the provision voucher of a
''' contract and its cancellation, and the signed-invoice image of a claim.
''' </summary>
Partial Module Conexiones

    ''' <summary>
    ''' Opcion 1: the provision voucher (serie RBT) of the contract's claimed total: debit rebates
    ''' receivable for the total, credit rebate income for the amount and IVA pending for the IVA
    ''' (accounts in Parametros CTA_REBATE); its key goes to RbtRebates.Poliza. Opcion 2: the
    ''' voucher cancelling it (the provision's lines with debit and credit swapped), key in CPoliza.
    ''' Refused with a message when already done, and the cancellation when there is no provision.
    ''' </summary>
    Public Function RBT_Genera_Nota_Provision(ByVal Numero As String, ByVal Opcion As Integer) As Boolean
        Dim Tr As SqlTransaction = Nothing
        Try
            Tr = Glb_cnnServer.BeginTransaction()
            Dim R As New DataTable
            Using da As New SqlDataAdapter(CobComando("SELECT NombreContrato, Coalesce(Poliza, '') AS Poliza, Coalesce(CPoliza, '') AS CPoliza FROM rbt.RbtRebates " &
                                                      "WHERE NumeroContrato = @p0 AND Id_Empresa = @p1", Tr, Numero, Glb_Id_Empresa))
                da.Fill(R)
            End Using
            Dim Provision As String = R.Rows(0)("Poliza").ToString.Trim
            Dim Rechazo As String = ""
            If Opcion = 1 AndAlso Provision <> "" Then Rechazo = "El Rebate " & Numero & " ya tiene la Poliza de Provision " & Provision
            If Opcion = 2 AndAlso R.Rows(0)("CPoliza").ToString.Trim <> "" Then Rechazo = "El Rebate " & Numero & " ya tiene la Poliza de Cancelacion de Provision " & R.Rows(0)("CPoliza").ToString.Trim
            If Opcion = 2 AndAlso Provision = "" Then Rechazo = "El Rebate " & Numero & " no tiene Poliza de Provision que cancelar"
            If Rechazo <> "" Then
                Tr.Rollback()
                MsgBox(Rechazo, MsgBoxStyle.Exclamation, "RBT_Genera_Nota_Provision")
                Return False
            End If

            Dim Folio As Integer = CInt(CobComando("SELECT Coalesce(Max(Numero), 0) + 1 FROM Polizas WHERE Id_Empresa = @p0 AND Serie = 'RBT'", Tr, Glb_Id_Empresa).ExecuteScalar())
            Dim Poliza As String = "RBT" & Folio.ToString("000000")
            Dim Concepto As String = If(Opcion = 1, "PROVISION REBATE ", "CANCELACION PROVISION REBATE ") & Numero & " " & R.Rows(0)("NombreContrato").ToString.Trim
            Dim T As New DataTable
            Using da As New SqlDataAdapter(CobComando("SELECT Coalesce(Sum(Importe), 0) AS Importe, Coalesce(Sum(IVA), 0) AS IVA, Coalesce(Sum(Total), 0) AS Total " &
                                                      "FROM rbt.RbtRebateReclamado WHERE NumeroContrato = @p0", Tr, Numero))
                da.Fill(T)
            End Using
            CobComando("INSERT INTO Polizas (Id_Empresa, Poliza, Serie, Numero, Fecha, FechaCap, Estatus, NomCheque, ImpCheque, Cifra, Concepto, Referencia, Usuario) " &
                       "VALUES (@p0, @p1, 'RBT', @p2, @p3, getdate(), 'ACTUALIZAD', @p4, 0, @p5, @p6, @p7, @p8)", Tr,
                       Glb_Id_Empresa, Poliza, Folio, Date.Today, R.Rows(0)("NombreContrato"), CDec(T.Rows(0)("Total")), Concepto, Numero, Glb_Usuario).ExecuteNonQuery()
            If Opcion = 1 Then
                Dim Linea As String = "INSERT INTO PolizasDet (Id_Empresa, Poliza, Renglon, Fecha, Serie, Numero, Id_CuentaCtb, Concepto, Referencia, Debe, Haber) " &
                    "SELECT @p0, @p1, @p2, @p3, 'RBT', @p4, Valor, @p5, @p6, @p7, @p8 FROM Parametros WHERE Parametro = 'CTA_REBATE' AND Llave1 = @p9"
                CobComando(Linea, Tr, Glb_Id_Empresa, Poliza, 1, Date.Today, Folio, Concepto, Numero, CDec(T.Rows(0)("Total")), 0D, "POR_COBRAR").ExecuteNonQuery()
                CobComando(Linea, Tr, Glb_Id_Empresa, Poliza, 2, Date.Today, Folio, Concepto, Numero, 0D, CDec(T.Rows(0)("Importe")), "INGRESO").ExecuteNonQuery()
                CobComando(Linea, Tr, Glb_Id_Empresa, Poliza, 3, Date.Today, Folio, Concepto, Numero, 0D, CDec(T.Rows(0)("IVA")), "IVA").ExecuteNonQuery()
                CobComando("UPDATE rbt.RbtRebates SET Poliza = @p1 WHERE NumeroContrato = @p0", Tr, Numero, Poliza).ExecuteNonQuery()
            Else
                CobComando("INSERT INTO PolizasDet (Id_Empresa, Poliza, Renglon, Id_Sucursal, Fecha, Serie, Numero, Id_CuentaCtb, Concepto, Referencia, Debe, Haber) " &
                           "SELECT Id_Empresa, @p1, Renglon, Id_Sucursal, @p3, 'RBT', @p4, Id_CuentaCtb, @p5, Referencia, Haber, Debe FROM PolizasDet " &
                           "WHERE Id_Empresa = @p0 AND Poliza = @p2", Tr, Glb_Id_Empresa, Poliza, Provision, Date.Today, Folio, Concepto).ExecuteNonQuery()
                CobComando("UPDATE rbt.RbtRebates SET CPoliza = @p1 WHERE NumeroContrato = @p0", Tr, Numero, Poliza).ExecuteNonQuery()
            End If
            Tr.Commit()
            Return True
        Catch ex As Exception
            If Tr IsNot Nothing AndAlso Tr.Connection IsNot Nothing Then Tr.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( RBT_Genera_Nota_Provision )")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the signed invoice's picture on the claimed lines of that invoice and period (of the
    ''' contract, or of any contract when none is chosen, as the invoice list shows them).
    ''' </summary>
    Public Function RBT_Actualiza_Img_Facturas(ByVal Contrato As String, ByVal Factura As String, ByVal Periodo As Integer, ByVal Imagen As Byte()) As Boolean
        Dim Tr As SqlTransaction = Glb_cnnServer.BeginTransaction()
        Try
            Dim Cmd = CobComando("UPDATE rbt.RbtRebateReclamado SET FacturaFirmada = @p3, Fum = getdate() " &
                                 "WHERE Factura = @p1 AND Periodo = @p2 AND (@p0 = '' OR NumeroContrato = @p0)", Tr, If(Contrato, "").Trim, Factura, CStr(Periodo), Imagen)
            Cmd.Parameters("@p3").SqlDbType = SqlDbType.VarBinary
            Cmd.ExecuteNonQuery()
            Tr.Commit()
            Return True
        Catch ex As Exception
            If Tr.Connection IsNot Nothing Then Tr.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( RBT_Actualiza_Img_Facturas )")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The text typed or chosen in a combo as a key: trimmed and without apostrophes.
    ''' </summary>
    Public Function QuitaCaracterACadena(ByVal Cadena As String) As String
        Return Trim(Replace(If(Cadena, ""), "'", ""))
    End Function
End Module
