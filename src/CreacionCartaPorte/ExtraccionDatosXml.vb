' Builds the two data tables that feed the printed transport document from a DataSet whose first
' table holds one row of stamped XML, regular expressions and print templates, and whose second
' table holds the merchandise lines. The constructor only stores the source and creates empty
' typed tables. RealizaExtraccionDatos fills them, first the single header row and then one row
' per merchandise line, and the two read-only properties hand the tables back. Header values come
' either straight from the source row or from the stamped XML through pairs of regular
' expressions, and some are then merged into format templates that are also stored in that row.
Imports System.Xml
Imports System.Text.RegularExpressions

Namespace CreacionCartaPorte
Public Class ExtraccionDatosXml

    ''' <summary>
    ''' Receives one row per merchandise line of the source's second table; filled by
    ''' extraeDatosMercancia.
    ''' </summary>
    Dim _mercanciaData As dsCCartaPorte.dtMercanciaDataTable
    ''' <summary>
    ''' Receives the single header row built by extraeDatosTraslado.
    ''' </summary>
    Dim _complementoData As dsCCartaPorte.dtDatosComplementoTrasladoDataTable
    Dim _fuenteDatos As DataSet

    ''' <summary>
    ''' Only stores the source; nothing is read from it until RealizaExtraccionDatos runs, so both
    ''' tables stay empty before that.
    ''' </summary>
    Public Sub New(ByVal fuenteDatos As DataSet)
        _fuenteDatos = fuenteDatos
        _mercanciaData = New dsCCartaPorte.dtMercanciaDataTable
        _complementoData = New dsCCartaPorte.dtDatosComplementoTrasladoDataTable
    End Sub

    ''' <summary>
    ''' Reads only the first row of the source's first table, so that table must have at least one
    ''' row; any extra rows are ignored. Each call appends one more row to _complementoData.
    ''' </summary>
    Private Sub extraeDatosTraslado()
        'ya que asumimos que la factura siempre vendra por seperado y el xml esta limpio de cada mercancia
        'solo debemos enfocarnos en info del xml no de la mercancia
        Dim filaTraslado As DataRow, cadenaBrutaXml As String, regExpExtraccion As String,
            expresionCertificado As String, expresionSellosCfd As String, expresionSelloSat As String,
            expresionFechaTimbrado As String, expresionCertificadoSat As String, regExpUuid As String, regExpNoCertificado As String, noCertificadoEmisor As String, regExpNoCertificadoSat As String


        filaTraslado = _fuenteDatos.Tables(0).Rows(0)
        cadenaBrutaXml = filaTraslado.Item("xmlSellado").ToString()
        ' Shared inner pattern applied to every fragment found by the field-specific patterns read
        ' below.
        regExpExtraccion = filaTraslado.Item("regExpExtraccion").ToString
        expresionCertificado = filaTraslado.Item("regExpCertificado").ToString()
        expresionSellosCfd = filaTraslado.Item("regExpSelloCFDI").ToString()
        expresionSelloSat = filaTraslado.Item("regExpSelloSAT").ToString()
        expresionFechaTimbrado = filaTraslado.Item("regExpFechaTimbrado").ToString()
        expresionCertificadoSat = filaTraslado.Item("regExpCertificadoSAT").ToString()
        regExpUuid = filaTraslado.Item("regExpUuid").ToString()
        ' Unlike the other patterns, this one is read from the column noCertificado.
        regExpNoCertificado = filaTraslado.Item("noCertificado").ToString()
        regExpNoCertificadoSat = filaTraslado.Item("regExpCertificadoSAT").ToString()

        Dim certificado As String, uuid As String, selloSat As String,
            selloCfd As String, certificadoSat As String,
            fechaTimbrado As String, noCertificado As String, noCertificadoSat As String

        ' Two-stage search: the outer pattern locates a fragment of the XML, the inner pattern
        ' pulls the value out of that fragment, and double quotes are stripped. For example, a
        ' fragment Sello="ABC" whose inner match is "ABC" yields ABC. When a pattern finds
        ' nothing, Match.ToString gives an empty string, so the field ends up empty instead of
        ' raising an error.
        certificado = Regex.Match(Regex.Match(cadenaBrutaXml, expresionCertificado).ToString, regExpExtraccion).ToString().Replace("""", "")
        selloCfd = Regex.Match(Regex.Match(cadenaBrutaXml, expresionSellosCfd).ToString, regExpExtraccion).ToString().Replace("""", "")
        selloSat = Regex.Match(Regex.Match(cadenaBrutaXml, expresionSelloSat).ToString, regExpExtraccion).ToString().Replace("""", "")
        fechaTimbrado = Regex.Match(Regex.Match(cadenaBrutaXml, expresionFechaTimbrado).ToString, regExpExtraccion).ToString().Replace("""", "")
        certificadoSat = Regex.Match(Regex.Match(cadenaBrutaXml, expresionCertificadoSat).ToString, regExpExtraccion).ToString().Replace("""", "")
        uuid = Regex.Match(Regex.Match(cadenaBrutaXml, regExpUuid).ToString, regExpExtraccion).ToString().Replace("""", "")

        noCertificado = Regex.Match(Regex.Match(cadenaBrutaXml, regExpNoCertificado).ToString, regExpExtraccion).ToString().Replace("""", "")
        noCertificadoSat = Regex.Match(Regex.Match(cadenaBrutaXml, regExpNoCertificadoSat).ToString, regExpExtraccion).ToString().Replace("""", "")

        'aqui agregamos el port completo en la fuente
        Dim imagenQr As Image

        ' The qr column is a format template: {0} gets the UUID, {1} the issuer RFC, {2} the
        ' receiver RFC, {3} the total and {4} the last eight characters of the CFDI seal (the
        ' whole seal if it is shorter). The filled text is handed to GeneraQR to draw the image.
        imagenQr = Conexiones.GeneraQR(String.Format(filaTraslado.Item("qr").ToString(), uuid, filaTraslado.Item("RfcEmisor").ToString(),
                                 filaTraslado.Item("rfcReceptor").ToString(), filaTraslado.Item("total").ToString(),
                                 Right(selloCfd, 8)))

        'ahora ya tenemos las cadenas extraidas y podemos utilizar la fuente
        Dim etdRow As DataRow
        ' NewRow gives a row with the typed table's schema but does not add it; the row is added
        ' at the end of the method.
        etdRow = _complementoData.NewRow

        'datos para el encabezado
        etdRow.Item("rfcEmisor") = filaTraslado.Item("rfcEmisor")
        etdRow.Item("numRegIdTribEmisor") = filaTraslado.Item("numRegIdTribEmisor")
        etdRow.Item("lugarExpedicion") = filaTraslado.Item("lugarExpedicion")

        etdRow.Item("nombreRazonEmisor") = filaTraslado.Item("nombreRazonSocialEmisor")

        etdRow.Item("calleEmisorConNumero") = filaTraslado.Item("calleEmisorConNumero")
        etdRow.Item("detalleDomicilioEmisor") = filaTraslado.Item("detalleDomicilioEmisor")
        etdRow.Item("generalDomicilioEmisor") = filaTraslado.Item("generalDomicilioEmisor")

        etdRow.Item("fechaHoraImpresion") = filaTraslado.Item("fechaHoraImpresion")

        'datos para la caja de clientes
        'Nombre, Dirección, RFC, Uso, Constancia Fiscal 
        'Agregamos la nueva y detallamos

        etdRow.Item("nombreRazonReceptor") = filaTraslado.Item("nombreRazonReceptor")
        etdRow.Item("calleReceptorConNumero") = filaTraslado.Item("calleReceptorConNumero")
        etdRow.Item("detalleDomicilioReceptor") = filaTraslado.Item("detalleDomicilioReceptor")
        etdRow.Item("generalDomicilioReceptor") = filaTraslado.Item("generalDomicilioReceptor")
        etdRow.Item("rfcReceptor") = filaTraslado.Item("rfcReceptor")

        'datos para detalle de factura
        'aqui se pone el total parseado y el monetario
        etdRow.Item("totalEnLetras") = filaTraslado.Item("totalEnLetras")

        'informacion para el nodo complemento en donde ambos contienen cadena original sello qr etc
        etdRow.Item("versionComplemento") = filaTraslado.Item("versionComplemento")
        etdRow.Item("versionTraslado") = filaTraslado.Item("versionTraslado")

        'datos para el ultimo nodo de complemento
        'pagos 2.0.5 qr cadena original sello etc
        etdRow.Item("uuid") = uuid

        'subtotal e impuestos solo aplica para factura
        etdRow.Item("subtotal") = filaTraslado.Item("subtotal")

        etdRow.Item("descripcionRegimenFiscalEmisor") = filaTraslado.Item("descripcionRegimenFiscalEmisor")

        'estos datos son directos del complemento xmlSellado
        'para sustituir en los trozos del bloque del nodo personalizado
        etdRow.Item("selloCFDI") = selloCfd
        etdRow.Item("selloSAT") = selloSat

        ' Taken from the source row; the date extracted from the XML is used only in
        ' informacionPie below.
        etdRow.Item("fechaTimbrado") = filaTraslado.Item("fechaTimbrado")
        etdRow.Item("qr") = Conexiones.ImageToByteArray(imagenQr)
        ' Disposed only after its bytes have been copied into the row, since the byte array is
        ' what the row keeps.
        imagenQr.Dispose()
        etdRow.Item("total") = filaTraslado.Item("total")

        etdRow.Item("certificadoSAT") = certificadoSat

        etdRow.Item("timbreFiscal") = filaTraslado.Item("timbreFiscal")

        'string final desplegado en el tablero, regExp en parametros table/parametro regExpSelloSAT
        etdRow.Item("cadenaComplementoSellos") = String.Format(filaTraslado.Item("cadenaComplementoSellos").ToString(),
                                                               certificadoSat, selloCfd, selloSat)


        ' Footer template: {0} UUID, {1} timbrado date extracted from the XML, {2} issuer
        ' certificate number, {3} SAT certificate number, {4} tax regime description, {5} place of
        ' issue. The cadenaComplementoSellos template just above is filled the same way, with {0}
        ' SAT certificate, {1} CFDI seal and {2} SAT seal.
        etdRow.Item("informacionPie") = String.Format(filaTraslado.Item("informacionPie").ToString(),
                                                       uuid, fechaTimbrado, noCertificado,
                                                       noCertificadoSat,
                                                       filaTraslado.Item("descripcionRegimenFiscalEmisor").ToString(),
                                                       filaTraslado.Item("lugarExpedicion").ToString())

        etdRow.Item("finalPagina") = filaTraslado.Item("finalPagina")


        etdRow.Item("complementoEnHTML") = filaTraslado.Item("complementoEnHTML")
        etdRow.Item("logo") = filaTraslado.Item("logo")

        ' Added last, so if any earlier step throws, no header row is added.
        _complementoData.Rows.Add(etdRow)
    End Sub

    ''' <summary>
    ''' Fills a URL template with the same placeholder order as the inline String.Format in
    ''' extraeDatosTraslado; its ByRef parameters are only read.
    ''' </summary>
    Private Function PreparaQr(ByRef baseUrl As String, ByRef uuid As String, ByRef rfcEmisor As String,
                               ByRef rfcReceptor As String, ByRef total As String, ByRef selloCfd As String) As String

        PreparaQr = String.Format(baseUrl, uuid, rfcEmisor, rfcReceptor, total, selloCfd)

    End Function

    ''' <summary>
    ''' Copies each row of the source's second table and converts every column to text. An empty
    ''' table leaves _mercanciaData empty, and a missing column throws.
    ''' </summary>
    Private Sub extraeDatosMercancia()
        Dim filaMercancia As DataRow

        For Each dRow In _fuenteDatos.Tables(1).Rows
            filaMercancia = _mercanciaData.NewRow
            filaMercancia("claveArticuloInterna") = dRow("claveArticuloInterna").ToString
            filaMercancia("descripcionInterna") = dRow("descripcionInterna").ToString
            filaMercancia("claveUnidad") = dRow("claveUnidad").ToString
            filaMercancia("unidad") = dRow("unidad").ToString
            filaMercancia("unidades") = dRow("unidades").ToString
            filaMercancia("precio") = dRow("precio").ToString
            filaMercancia("importe") = dRow("importe").ToString
            filaMercancia("claveFamiliaSAT") = dRow("claveFamiliaSAT").ToString
            _mercanciaData.Rows.Add(filaMercancia)
        Next
    End Sub
    ''' <summary>
    ''' Runs the header extraction before the merchandise copy, so if the header step throws, no
    ''' merchandise rows are copied. Calling it twice appends a second set of rows to both tables.
    ''' </summary>
    Public Sub RealizaExtraccionDatos()
        extraeDatosTraslado()
        extraeDatosMercancia()
    End Sub
    ''' <summary>
    ''' Declared without a type, so callers receive Object and must cast it to the typed table. It
    ''' stays empty until RealizaExtraccionDatos has run; the same holds for GetDatosTraslado.
    ''' </summary>
    Public ReadOnly Property GetTablaMercancia
        Get
            Return _mercanciaData
        End Get
    End Property
    Public ReadOnly Property GetDatosTraslado
        Get
            Return _complementoData
        End Get
    End Property

End Class
End Namespace
