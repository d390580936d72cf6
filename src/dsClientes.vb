''' <summary>
''' Typed dataset of the customers' reports: the voucher lines (rptPolizas) of a payment or a
''' compensation, and the CFDI payment report (RptCFDI_33C), one row per paid invoice.
''' </summary>
Partial Public Class dsClientes
    Inherits DataSet

    ''' <summary>
    ''' rptPolizas becomes Tables(0) and RptCFDI_33C becomes Tables(1).
    ''' </summary>
    Public Sub New()
        DataSetName = "dsClientes"
        Tables.Add(New rptPolizasDataTable)
        Tables.Add(New RptCFDI_33CDataTable)
    End Sub

    ''' <summary>Adds text columns, then the typed ones given as name and type.</summary>
    Private Shared Sub Columnas(ByVal Tabla As DataTable, ByVal Textos As String, ByVal ParamArray Tipadas() As Object)
        ' Textos is split on commas and each name is trimmed, so the spaces after commas do not
        ' become part of the column names.
        For Each Nombre As String In Textos.Split(","c)
            Tabla.Columns.Add(Nombre.Trim, GetType(String))
        Next
        ' Tipadas is read in pairs of name then Type, so its count must be even. For example,
        ' "qr", GetType(Byte()) adds one Byte array column.
        For i As Integer = 0 To Tipadas.Length - 1 Step 2
            Tabla.Columns.Add(CStr(Tipadas(i)), CType(Tipadas(i + 1), Type))
        Next
    End Sub

    Public Class rptPolizasDataTable
        Inherits DataTable

        Public Sub New()
            TableName = "rptPolizas"
            ' Every voucher column is text, including Fecha, Debe and Haber, so amounts arrive
            ' already formatted.
            Columnas(Me, "Empresa, Sucursal, Fecha, Poliza, Serie, Numero, Usuario, ConceptoPoliza, Referencia, Renglon, id_cuentaCtb, Nombre, ConceptoDet, Debe, Haber")
        End Sub
    End Class

    Public Class RptCFDI_33CDataTable
        Inherits DataTable

        Public Sub New()
            TableName = "RptCFDI_33C"
            ' The text columns come first and the typed ones after: numParcialidad as Integer, the
            ' invoice amounts as Decimal, and qr and logo as Byte arrays.
            Columnas(Me, "versionCFDI, uuid, fechatimbrado, sellocfd, sellosat, nocertificado, nocertificadosat, cadenasat, " &
                     "nombreempresa, detalle1, telefonoempresa, detalle2, rfcempresa, lugarexpedicion, regimenfiscal, usocfdi, " &
                     "metodopago, formapago, noctapago, moneda, tcambio, observaciones, tipodocto, seriefiscal, folio, fecha, movimiento, " &
                     "id_cliente, nombre, regimen_cliente, rfc, direccion, entrecalles, colonia, ciudad, edo, pais, cp, " &
                     "bancoEmisor, rfcbancoE, CtaEmisor, bancoReceptor, rfcbancoR, CtaReceptor, OperacionBanco, " &
                     "c_claveprodserv, c_claveunidad, descripcion, cantidad, precioventa, importeart, total, " &
                     "uuid_Fact, seriefolio_Fact, c_MetodoPago_Fact, Cfdi_TipoRelacion, CFDI_Rel, ImporteconLetra",
                     "numParcialidad", GetType(Integer), "total_Fact", GetType(Decimal), "saldoAnt_Fact", GetType(Decimal),
                     "saldoAct_Fact", GetType(Decimal), "MontoPago_Fact", GetType(Decimal), "qr", GetType(Byte()), "logo", GetType(Byte()))
        End Sub
    End Class
End Class
