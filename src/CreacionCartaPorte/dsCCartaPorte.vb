Namespace CreacionCartaPorte
''' <summary>
''' Typed DataSet of the carta porte PDF: the goods (dtMercancia) and the complement row
''' (dtDatosComplementoTraslado) that ExtraccionDatosXml fills.
''' </summary>
Partial Public Class dsCCartaPorte
    Inherits DataSet

    ''' <summary>
    ''' The DataSet name and both table names are fixed in these constructors, so anything that
    ''' looks tables up by name depends on these exact strings.
    ''' </summary>
    Public Sub New()
        MyBase.New("dsCCartaPorte")
        ' The goods table is added first and the complement table second, so Tables(0) and
        ' Tables(1) follow this order.
        Tables.Add(New dtMercanciaDataTable)
        Tables.Add(New dtDatosComplementoTrasladoDataTable)
    End Sub

    Public Class dtMercanciaDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("dtMercancia")
            ' Every goods column is String, including unidades, precio and importe, so quantities
            ' and amounts must arrive already formatted as text and nothing here computes with
            ' them.
            For Each Columna In {"claveArticuloInterna", "descripcionInterna", "claveUnidad", "unidad",
                                 "unidades", "precio", "importe", "claveFamiliaSAT"}
                Columns.Add(Columna, GetType(String))
            Next
        End Sub
    End Class

    Public Class dtDatosComplementoTrasladoDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("dtDatosComplementoTraslado")
            ' All of these complement fields are text too, dates, totals and seals alike; the row
            ' carries them exactly as they were filled in.
            For Each Columna In {"rfcEmisor", "numRegIdTribEmisor", "lugarExpedicion", "nombreRazonEmisor",
                                 "calleEmisorConNumero", "detalleDomicilioEmisor", "generalDomicilioEmisor",
                                 "fechaHoraImpresion", "nombreRazonReceptor", "calleReceptorConNumero",
                                 "detalleDomicilioReceptor", "generalDomicilioReceptor", "rfcReceptor",
                                 "totalEnLetras", "versionComplemento", "versionTraslado", "uuid", "subtotal",
                                 "descripcionRegimenFiscalEmisor", "selloCFDI", "selloSAT", "fechaTimbrado",
                                 "total", "certificadoSAT", "timbreFiscal", "cadenaComplementoSellos",
                                 "informacionPie", "finalPagina", "complementoEnHTML"}
                Columns.Add(Columna, GetType(String))
            Next
            ' qr and logo are the only non-text columns; each takes a Byte array or stays DBNull.
            Columns.Add("qr", GetType(Byte()))
            Columns.Add("logo", GetType(Byte()))
        End Sub
    End Class
End Class
End Namespace
