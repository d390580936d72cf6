Imports System.Data.SqlClient
Imports System.Xml.Linq

Namespace CreacionCartaPorte
''' <summary>
''' Data layer of the Carta Porte: the carta porte (CartaPorte) made from an invoice, its goods
''' (CartaPorteMercancias, from FacturasDet), its CFDI 4.0 traslado XML with the CartaPorte 3.1
''' complement, and the parameter rows (Parametros CARTAPORTE_*) that give the clean-up pattern,
''' the PDF patterns and templates, the actions allowed per status and the companies enabled.
''' Estatus: PENDIENTE (imported), TIMBRADA (stamp saved), TERMINADA.
''' </summary>
Public Class OperacionesConexiones
    ''' <summary>
    ''' Keeps carta porte records and their CFDI XML, all through Comando and Consulta on the shared
    ''' connection. ImportaCartaPorte creates the header and goods, then calls ArmaXml inside the
    ''' same transaction. RegenerarXml rewrites descriptions and rebuilds the XML.
    ''' ObtenXmlParaTimbrado hands the XML out for stamping, GuardaTimbreXml stores the result and
    ''' TerminarCartaPorte closes the record. Rechazo gates each of these steps against the
    ''' CARTAPORTE_ACCESO rows. ArmaXml writes with these two namespaces, and DatosPdf and
    ''' ComplementoCartaPorte read the stored XML back with them, so a change here must reach both
    ''' sides.
    ''' </summary>
    Private Shared ReadOnly nsCfdi As XNamespace = "http://www.sat.gob.mx/cfd/4"
    Private Shared ReadOnly nsCartaPorte As XNamespace = "http://www.sat.gob.mx/CartaPorte31"

    ''' <summary>A command on the shared connection; parametros alternates name and value.</summary>
    Private Function Comando(ByVal sql As String, ByVal trans As SqlTransaction, ParamArray parametros() As Object) As SqlCommand
        ' Parameters come in name/value pairs, so an odd-length array fails on its last name. A
        ' Nothing value is sent as DBNull, so the parameter goes to SQL Server as NULL rather than
        ' being left without a value.
        Comando = New SqlCommand(sql, Glb_cnnServer(), trans)
        For i = 0 To parametros.Length - 1 Step 2
            Comando.Parameters.AddWithValue(parametros(i), If(parametros(i + 1), DBNull.Value))
        Next
    End Function

    ''' <summary>
    ''' The transaction is passed through because SqlClient refuses a command without it while the
    ''' connection has a pending local transaction. It also lets reads inside a transaction see that
    ''' transaction's own uncommitted rows, which ArmaXml relies on.
    ''' </summary>
    Private Function Consulta(ByVal sql As String, ByVal trans As SqlTransaction, ParamArray parametros() As Object) As DataTable
        Consulta = New DataTable
        Using da As New SqlDataAdapter(Comando(sql, trans, parametros))
            da.Fill(Consulta)
        End Using
    End Function

    ''' <summary>
    ''' Whether the carta porte's status allows the action (Parametros CARTAPORTE_ACCESO: Llave1
    ''' status, Llave2 action). Returns the refusal text, or "" when it is allowed.
    ''' </summary>
    Private Function Rechazo(ByVal llave As String, ByVal accion As String, ByVal trans As SqlTransaction) As String
        ' The LEFT JOIN still returns the carta porte when no access row matches, so Valor is
        ' NULL. That separates an unknown key (no rows) from a refused action. For example, status
        ' PENDIENTE with action TERMINAR and no matching row gives "La carta porte está PENDIENTE:
        ' no se puede TERMINAR". Only the first matching row is read.
        Dim tbl = Consulta("SELECT c.Estatus, p.Valor FROM CartaPorte c LEFT JOIN Parametros p ON p.Parametro = 'CARTAPORTE_ACCESO' " &
                           "AND p.Llave1 = c.Estatus AND p.Llave2 = @Accion WHERE c.LlaveCartaPorte = @Llave", trans,
                           "@Accion", accion, "@Llave", llave)
        If tbl.Rows.Count = 0 Then Return "No existe la carta porte " & llave
        If tbl.Rows(0)("Valor").ToString <> "SI" Then Return "La carta porte está " & tbl.Rows(0)("Estatus").ToString & ": no se puede " & accion
        Return ""
    End Function

    ''' <summary>Table 0: the branches of the user's company; table 1: the statuses.</summary>
    Public Function ObtenFiltros(ByVal usuario As String) As DataSet
        ObtenFiltros = New DataSet
        ' The branches come through the user's company, so an unknown user gets an empty table 0.
        ObtenFiltros.Tables.Add(Consulta("SELECT s.Id_Sucursal, s.Nombre FROM Sucursales s JOIN Usuarios u ON u.Id_Empresa = s.Id_Empresa " &
                                         "WHERE u.Id_Usuario = @Usuario ORDER BY s.Id_Sucursal", Nothing, "@Usuario", usuario))
        ObtenFiltros.Tables.Add(Consulta("SELECT Clave Estatus, Descripcion FROM Catalogos WHERE Catalogo = 'ESTATUS_CARTAPORTE' ORDER BY Clave", Nothing))
    End Function

    ''' <summary>
    ''' The carta portes whose invoice date falls in [inicio, fin]; an empty sucursal, estatus,
    ''' factura or articulo does not filter.
    ''' </summary>
    Public Function AbcCartaPorte(ByVal sucursal As String, ByVal estatus As String, ByVal factura As String,
                                  ByVal inicio As Date, ByVal fin As Date, ByVal articulo As String) As DataTable
        ' The range is half-open, with the end moved to midnight after fin. If fin is 31 March at
        ' 15:00, @Fin becomes 1 April 00:00, so invoices late on the 31st still count. Trim turns
        ' Nothing or all-blank filters into "", and "" switches that filter off.
        AbcCartaPorte = Consulta("SELECT c.LlaveCartaPorte, c.Id_Sucursal, c.Factura, f.Folio, f.Fecha, f.NomFac Cliente, c.Estatus, " &
                                 "c.Uuid, c.FechaCreacion, c.Usuario FROM CartaPorte c JOIN Facturas f ON f.Movimiento = c.Factura " &
                                 "WHERE f.Fecha >= @Inicio AND f.Fecha < @Fin AND (@Sucursal = '' OR c.Id_Sucursal = @Sucursal) " &
                                 "AND (@Estatus = '' OR c.Estatus = @Estatus) AND (@Factura = '' OR c.Factura = @Factura) " &
                                 "AND (@Articulo = '' OR EXISTS (SELECT 1 FROM CartaPorteMercancias m WHERE m.LlaveCartaPorte = c.LlaveCartaPorte AND m.Articulo = @Articulo)) " &
                                 "ORDER BY f.Fecha, c.Factura", Nothing,
                                 "@Inicio", inicio.Date, "@Fin", fin.Date.AddDays(1), "@Sucursal", Trim(sucursal),
                                 "@Estatus", Trim(estatus), "@Factura", Trim(factura), "@Articulo", Trim(articulo))
    End Function

    ''' <summary>The actions the carta porte's status allows (Accion).</summary>
    Public Function ObtenAccesos(ByVal llave As String) As DataTable
        ' The inner join keeps only actions whose Valor is 'SI'. An unknown key, or a status with
        ' no such rows, gives an empty table.
        ObtenAccesos = Consulta("SELECT c.Estatus, p.Llave2 Accion FROM CartaPorte c JOIN Parametros p ON p.Parametro = 'CARTAPORTE_ACCESO' " &
                                "AND p.Llave1 = c.Estatus AND p.Valor = 'SI' WHERE c.LlaveCartaPorte = @Llave ORDER BY p.Llave2", Nothing, "@Llave", llave)
    End Function

    ''' <summary>Finishes a stamped carta porte of the company and branch.</summary>
    Public Function TerminarCartaPorte(ByVal llave As String, ByVal empresa As String, ByVal sucursal As String, ByRef msg As String) As Boolean
        ' The status check runs first. The update below then only matches on key, company and
        ' branch.
        msg = Rechazo(llave, "TERMINAR", Nothing)
        If msg <> "" Then Return False
        If Comando("UPDATE CartaPorte SET Estatus = 'TERMINADA', FechaTerminado = getdate() WHERE LlaveCartaPorte = @Llave " &
                   "AND Id_Empresa = @Empresa AND Id_Sucursal = @Sucursal", Nothing,
                   "@Llave", llave, "@Empresa", empresa, "@Sucursal", sucursal).ExecuteNonQuery() = 0 Then
            ' Rechazo already found the key, so zero affected rows here means the company or
            ' branch does not match.
            msg = "La carta porte " & llave & " no es de la empresa " & empresa & " sucursal " & sucursal
            Return False
        End If
        msg = "Carta porte terminada"
        Return True
    End Function

    ''' <summary>The goods with the clean-up pattern (Parametros CARTAPORTE_LIMPIEZA) as valor.</summary>
    Public Function MercanciasLimpieza(ByVal llave As String) As DataTable
        ' The parameter row joins on Parametro alone, so each good comes back once per
        ' CARTAPORTE_LIMPIEZA row. With no such row, no goods come back at all.
        MercanciasLimpieza = Consulta("SELECT m.IdInterno, m.DescripcionInterna, p.Valor valor FROM CartaPorteMercancias m " &
                                      "JOIN Parametros p ON p.Parametro = 'CARTAPORTE_LIMPIEZA' WHERE m.LlaveCartaPorte = @Llave ORDER BY m.IdInterno",
                                      Nothing, "@Llave", llave)
    End Function

    ''' <summary>Stores the cleaned descriptions (IdInterno, Descripcion) and rebuilds the XML.</summary>
    Public Function RegenerarXml(ByVal llave As String, ByVal tabla As DataTable, ByRef msg As String) As Boolean
        ' The transaction opens before the check, so the status check, the description updates and
        ' the rebuild commit or roll back together. A refusal still has to roll back, to end the
        ' transaction it opened.
        Dim trans As SqlTransaction = Glb_cnnServer().BeginTransaction
        Try
            msg = Rechazo(llave, "REGENERAR", trans)
            If msg <> "" Then
                trans.Rollback()
                Return False
            End If
            For Each fila As DataRow In tabla.Rows
                ' Only Descripcion changes; DescripcionInterna keeps the invoice text copied at
                ' import. A row whose IdInterno belongs to another carta porte updates nothing. A
                ' non-numeric IdInterno throws, and the Catch rolls everything back.
                Comando("UPDATE CartaPorteMercancias SET Descripcion = @Descripcion WHERE IdInterno = @IdInterno AND LlaveCartaPorte = @Llave", trans,
                        "@Descripcion", fila("Descripcion"), "@IdInterno", CInt(fila("IdInterno")), "@Llave", llave).ExecuteNonQuery()
            Next
            ' ArmaXml runs before this update executes and reads through trans, so the rebuilt XML
            ' already carries the descriptions just written.
            Comando("UPDATE CartaPorte SET XmlSinTimbrar = @Xml WHERE LlaveCartaPorte = @Llave", trans,
                    "@Xml", ArmaXml(llave, trans), "@Llave", llave).ExecuteNonQuery()
            trans.Commit()
            msg = "XML regenerado"
            Return True
        Catch ex As Exception
            trans.Rollback()
            msg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The carta porte with its goods, one row per good.</summary>
    Public Function ExportaCartaPorte(ByVal llave As String) As DataTable
        ' The inner join to the goods means a carta porte with no goods returns no rows.
        ExportaCartaPorte = Consulta("SELECT c.Factura, f.Folio, f.Fecha, f.NomFac Cliente, c.Estatus, c.Uuid, m.Articulo, m.Descripcion, " &
                                     "m.ClaveProdServ, m.ClaveUnidad, m.Unidad, m.Cantidad, m.PesoKg, m.Precio, m.Importe " &
                                     "FROM CartaPorte c JOIN Facturas f ON f.Movimiento = c.Factura " &
                                     "JOIN CartaPorteMercancias m ON m.LlaveCartaPorte = c.LlaveCartaPorte " &
                                     "WHERE c.LlaveCartaPorte = @Llave ORDER BY m.IdInterno", Nothing, "@Llave", llave)
    End Function

    ''' <summary>
    ''' Creates a carta porte (new key in llave) with the invoice's lines as goods and its XML.
    ''' Refused for an invoice not of the company and branch, or one that already has a carta porte.
    ''' </summary>
    Public Function ImportaCartaPorte(ByVal factura As String, ByVal empresa As String, ByVal sucursal As String,
                                      ByRef llave As String, ByVal usuario As String, ByRef msg As String) As Boolean
        ' Both checks run outside the transaction and before it starts.
        If Consulta("SELECT Movimiento FROM Facturas WHERE Movimiento = @Factura AND Id_Empresa = @Empresa AND Id_Sucursal = @Sucursal", Nothing,
                    "@Factura", factura, "@Empresa", empresa, "@Sucursal", sucursal).Rows.Count = 0 Then
            msg = "No existe la factura " & factura & " en la empresa " & empresa & " sucursal " & sucursal
            Return False
        End If
        ' Any existing carta porte for the invoice blocks a new one, whatever its company or
        ' status.
        If Consulta("SELECT LlaveCartaPorte FROM CartaPorte WHERE Factura = @Factura", Nothing, "@Factura", factura).Rows.Count > 0 Then
            msg = "La factura " & factura & " ya tiene carta porte"
            Return False
        End If

        ' The key is a 36-character uppercase GUID string. ArmaXml replaces its first three
        ' characters with "CCC" to form IdCCP, so the length stays 36.
        Dim nueva = Guid.NewGuid.ToString.ToUpper
        Dim trans As SqlTransaction = Glb_cnnServer().BeginTransaction
        Try
            Comando("INSERT INTO CartaPorte (LlaveCartaPorte, Id_Empresa, Id_Sucursal, Factura, Estatus, Usuario, FechaCreacion) " &
                    "VALUES (@Llave, @Empresa, @Sucursal, @Factura, 'PENDIENTE', @Usuario, getdate())", trans,
                    "@Llave", nueva, "@Empresa", empresa, "@Sucursal", sucursal, "@Factura", factura, "@Usuario", usuario).ExecuteNonQuery()
            ' Descripcion and DescripcionInterna both start as the invoice line's text, so later
            ' clean-ups can change one and keep the other. IdInterno is not given here, yet every
            ' other method orders and matches goods by it.
            Comando("INSERT INTO CartaPorteMercancias (LlaveCartaPorte, Renglon, Articulo, DescripcionInterna, Descripcion, ClaveProdServ, " &
                    "ClaveUnidad, Unidad, Cantidad, PesoKg, Precio, Importe) SELECT @Llave, Renglon, Articulo, Descripcion, Descripcion, " &
                    "ClaveProdServ, ClaveUnidad, Unidad, Cantidad, PesoKg, Precio, Importe FROM FacturasDet WHERE Movimiento = @Factura ORDER BY Renglon", trans,
                    "@Llave", nueva, "@Factura", factura).ExecuteNonQuery()
            ' The XML is built after both inserts, inside the same transaction, so it sees the new
            ' header and goods.
            Comando("UPDATE CartaPorte SET XmlSinTimbrar = @Xml WHERE LlaveCartaPorte = @Llave", trans,
                    "@Xml", ArmaXml(nueva, trans), "@Llave", nueva).ExecuteNonQuery()
            trans.Commit()
        Catch ex As Exception
            trans.Rollback()
            msg = ex.Message
            Return False
        End Try
        ' llave is assigned only after the commit, so on any failure the caller's value is left
        ' unchanged.
        llave = nueva
        msg = "Carta porte creada"
        Return True
    End Function

    ''' <summary>
    ''' The CFDI 4.0 traslado (SubTotal and Total 0) of the carta porte: issuer company, invoice's
    ''' customer as receiver, one concept per good and the CartaPorte 3.1 complement.
    ''' </summary>
    Private Function ArmaXml(ByVal llave As String, ByVal trans As SqlTransaction) As String
        ' Rows(0) throws when the joins find nothing, for example with a missing customer or
        ' company. Both callers run this inside their Try, so their transaction rolls back.
        Dim enc = Consulta("SELECT f.Folio, e.RFC RfcEmisor, e.Nombre NombreEmisor, e.RegimenFiscal RegimenEmisor, e.CodigoPostal CpEmisor, " &
                           "cl.RFC RfcReceptor, cl.Nombre NombreReceptor, cl.RegimenFiscal RegimenReceptor, cl.CodigoPostal CpReceptor " &
                           "FROM CartaPorte c JOIN Facturas f ON f.Movimiento = c.Factura JOIN Empresas e ON e.Id_Empresa = c.Id_Empresa " &
                           "JOIN Clientes cl ON cl.Id_Cliente = f.Id_Cliente WHERE c.LlaveCartaPorte = @Llave", trans, "@Llave", llave).Rows(0)
        Dim mercancias = Consulta("SELECT * FROM CartaPorteMercancias WHERE LlaveCartaPorte = @Llave ORDER BY IdInterno", trans, "@Llave", llave)
        ' This local time, without a zone, is used for the comprobante's Fecha and for both
        ' locations' FechaHoraSalidaLlegada.
        Dim fecha = Now.ToString("yyyy-MM-ddTHH:mm:ss")
        ' Numbers are formatted with the invariant culture and up to six decimals, dropping
        ' trailing zeros: 12.500000 becomes "12.5" and 3 becomes "3". A NULL value makes CDec
        ' throw.
        Dim num = Function(v As Object) CDec(v).ToString("0.######", Globalization.CultureInfo.InvariantCulture)

        Dim conceptos As New XElement(nsCfdi + "Conceptos")
        ' With no goods, Compute returns DBNull and num throws, so the XML cannot be built for an
        ' empty carta porte.
        Dim bienes As New XElement(nsCartaPorte + "Mercancias",
                                   New XAttribute("PesoBrutoTotal", num(mercancias.Compute("SUM(PesoKg)", ""))),
                                   New XAttribute("UnidadPeso", "KGM"), New XAttribute("NumTotalMercancias", mercancias.Rows.Count))
        ' Each good adds one Concepto and one Mercancia in the same IdInterno order, matching
        ' NumTotalMercancias.
        For Each m As DataRow In mercancias.Rows
            conceptos.Add(New XElement(nsCfdi + "Concepto", New XAttribute("ClaveProdServ", m("ClaveProdServ")),
                                       New XAttribute("NoIdentificacion", m("Articulo")), New XAttribute("Cantidad", num(m("Cantidad"))),
                                       New XAttribute("ClaveUnidad", m("ClaveUnidad")), New XAttribute("Unidad", m("Unidad")),
                                       New XAttribute("Descripcion", m("Descripcion")), New XAttribute("ValorUnitario", num(m("Precio"))),
                                       New XAttribute("Importe", num(m("Importe"))), New XAttribute("ObjetoImp", "01")))
            bienes.Add(New XElement(nsCartaPorte + "Mercancia", New XAttribute("BienesTransp", m("ClaveProdServ")),
                                    New XAttribute("Descripcion", m("Descripcion")), New XAttribute("Cantidad", num(m("Cantidad"))),
                                    New XAttribute("ClaveUnidad", m("ClaveUnidad")), New XAttribute("Unidad", m("Unidad")),
                                    New XAttribute("PesoEnKg", num(m("PesoKg"))), New XAttribute("ValorMercancia", num(m("Importe"))),
                                    New XAttribute("Moneda", "MXN")))
        Next
        ' Origin is the issuer and destination the receiver. Both share the same timestamp and the
        ' country MEX.
        Dim ubicacion = Function(tipo As String, id As String, rfc As Object, cp As Object) _
            New XElement(nsCartaPorte + "Ubicacion", New XAttribute("TipoUbicacion", tipo), New XAttribute("IDUbicacion", id),
                         New XAttribute("RFCRemitenteDestinatario", rfc), New XAttribute("FechaHoraSalidaLlegada", fecha),
                         New XElement(nsCartaPorte + "Domicilio", New XAttribute("Pais", "MEX"), New XAttribute("CodigoPostal", cp)))

        ' The xmlns attributes fix the prefixes cfdi and cartaporte31. DisableFormatting returns
        ' the XML as a single line with no indentation.
        ArmaXml = New XElement(nsCfdi + "Comprobante",
            New XAttribute(XNamespace.Xmlns + "cfdi", nsCfdi.NamespaceName),
            New XAttribute(XNamespace.Xmlns + "cartaporte31", nsCartaPorte.NamespaceName),
            New XAttribute("Version", "4.0"), New XAttribute("Serie", "CP"), New XAttribute("Folio", enc("Folio")),
            New XAttribute("Fecha", fecha), New XAttribute("SubTotal", "0"), New XAttribute("Moneda", "XXX"),
            New XAttribute("Total", "0"), New XAttribute("TipoDeComprobante", "T"), New XAttribute("Exportacion", "01"),
            New XAttribute("LugarExpedicion", enc("CpEmisor")),
            New XElement(nsCfdi + "Emisor", New XAttribute("Rfc", enc("RfcEmisor")), New XAttribute("Nombre", enc("NombreEmisor")),
                         New XAttribute("RegimenFiscal", enc("RegimenEmisor"))),
            New XElement(nsCfdi + "Receptor", New XAttribute("Rfc", enc("RfcReceptor")), New XAttribute("Nombre", enc("NombreReceptor")),
                         New XAttribute("DomicilioFiscalReceptor", enc("CpReceptor")),
                         New XAttribute("RegimenFiscalReceptor", enc("RegimenReceptor")), New XAttribute("UsoCFDI", "S01")),
            conceptos,
            New XElement(nsCfdi + "Complemento",
                New XElement(nsCartaPorte + "CartaPorte", New XAttribute("Version", "3.1"), New XAttribute("IdCCP", "CCC" & llave.Substring(3)),
                             New XAttribute("TranspInternac", "No"),
                             New XElement(nsCartaPorte + "Ubicaciones",
                                          ubicacion("Origen", "OR000001", enc("RfcEmisor"), enc("CpEmisor")),
                                          ubicacion("Destino", "DE000001", enc("RfcReceptor"), enc("CpReceptor"))),
                             bienes))).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>Table 0: the key, company, issuer RFC and the XML to stamp (Xml).</summary>
    Public Function ObtenXmlParaTimbrado(ByVal llave As String) As DataSet
        ObtenXmlParaTimbrado = New DataSet
        ObtenXmlParaTimbrado.Tables.Add(Consulta("SELECT c.LlaveCartaPorte, c.Id_Empresa, e.RFC RfcEmisor, c.Estatus, c.XmlSinTimbrar Xml " &
                                                 "FROM CartaPorte c JOIN Empresas e ON e.Id_Empresa = c.Id_Empresa WHERE c.LlaveCartaPorte = @Llave",
                                                 Nothing, "@Llave", llave))
    End Function

    ''' <summary>Stores the stamped XML and its TimbreFiscalDigital (UUID, FechaTimbrado).</summary>
    Public Function GuardaTimbreXml(ByVal llave As String, ByVal xml As String, ByVal timbre As String, ByRef msg As String) As Boolean
        ' The check runs before the Try, so a database error while checking reaches the caller
        ' instead of msg.
        msg = Rechazo(llave, "TIMBRAR", Nothing)
        If msg <> "" Then Return False
        Try
            ' A missing UUID is stored as NULL through Comando. A missing or malformed
            ' FechaTimbrado makes the Date conversion throw, and that error ends up in msg.
            Dim tfd = XElement.Parse(timbre)
            Comando("UPDATE CartaPorte SET XmlSellado = @Xml, TimbreFiscal = @Timbre, Uuid = @Uuid, FechaTimbrado = @Fecha, " &
                    "Estatus = 'TIMBRADA' WHERE LlaveCartaPorte = @Llave", Nothing, "@Xml", xml, "@Timbre", timbre,
                    "@Uuid", CStr(tfd.Attribute("UUID")), "@Fecha", CType(tfd.Attribute("FechaTimbrado"), Date), "@Llave", llave).ExecuteNonQuery()
        Catch ex As Exception
            msg = ex.Message
            Return False
        End Try
        msg = "Timbre guardado"
        Return True
    End Function

    ''' <summary>
    ''' What ExtraccionDatosXml reads. Table 0, one row: the stamped XML, issuer and receiver,
    ''' the stamp, and one column per Parametros CARTAPORTE_PDF row (patterns, templates);
    ''' table 1: the goods.
    ''' </summary>
    Public Function DatosPdf(ByVal llave As String) As DataSet
        DatosPdf = New DataSet
        ' The aliases are the field names the PDF reader expects. With SQL Server's default null
        ' handling, any NULL part of a '+' concatenation makes the whole column NULL.
        Dim enc = Consulta("SELECT c.XmlSellado xmlSellado, e.RFC RfcEmisor, '' numRegIdTribEmisor, e.CodigoPostal lugarExpedicion, " &
                           "e.Nombre nombreRazonSocialEmisor, e.Direccion calleEmisorConNumero, 'Tel. ' + e.Telefono detalleDomicilioEmisor, " &
                           "'C.P. ' + e.CodigoPostal generalDomicilioEmisor, cl.Nombre nombreRazonReceptor, cl.Direccion calleReceptorConNumero, " &
                           "cl.Colonia detalleDomicilioReceptor, cl.Ciudad + ', ' + cl.Estado + ' C.P. ' + cl.CodigoPostal generalDomicilioReceptor, " &
                           "cl.RFC rfcReceptor, r.Descripcion descripcionRegimenFiscalEmisor, c.FechaTimbrado fechaTimbrado, c.TimbreFiscal timbreFiscal " &
                           "FROM CartaPorte c JOIN Facturas f ON f.Movimiento = c.Factura JOIN Empresas e ON e.Id_Empresa = c.Id_Empresa " &
                           "JOIN Clientes cl ON cl.Id_Cliente = f.Id_Cliente " &
                           "LEFT JOIN Catalogos r ON r.Catalogo = 'REGIMEN_FISCAL' AND r.Clave = e.RegimenFiscal WHERE c.LlaveCartaPorte = @Llave",
                           Nothing, "@Llave", llave)
        ' These columns start empty and are filled below only where data exists; logo is never
        ' filled here.
        For Each col In {"fechaHoraImpresion", "subtotal", "total", "complementoEnHTML"}
            enc.Columns.Add(col, GetType(String))
        Next
        enc.Columns.Add("logo", GetType(Byte()))
        ' Each CARTAPORTE_PDF row becomes a column named by its Llave1. A Llave1 that repeats, or
        ' that equals an existing column name, makes Columns.Add throw.
        Dim parametros = Consulta("SELECT Llave1, Valor FROM Parametros WHERE Parametro = 'CARTAPORTE_PDF'", Nothing)
        For Each p As DataRow In parametros.Rows
            enc.Columns.Add(p("Llave1").ToString, GetType(String))
        Next
        For Each fila As DataRow In enc.Rows
            fila("fechaHoraImpresion") = Now.ToString("dd/MM/yyyy HH:mm:ss")
            For Each p As DataRow In parametros.Rows
                fila(p("Llave1").ToString) = p("Valor")
            Next
            ' Only a stamped carta porte fills subtotal, total and complementoEnHTML; otherwise
            ' they stay DBNull.
            If fila("xmlSellado").ToString <> "" Then
                Dim raiz = XElement.Parse(fila("xmlSellado").ToString)
                fila("subtotal") = CStr(raiz.Attribute("SubTotal"))
                fila("total") = CStr(raiz.Attribute("Total"))
                Dim html As New Text.StringBuilder("<table>")
                ' Every element in the CartaPorte namespace becomes one table row, in document
                ' order: CartaPorte, Ubicaciones, each Ubicacion and Domicilio, Mercancias and
                ' each Mercancia. Attribute values are HTML-encoded; names are not.
                For Each nodo In raiz.Descendants.Where(Function(n) n.Name.Namespace = nsCartaPorte)
                    html.Append("<tr><th>" & nodo.Name.LocalName & "</th><td>" &
                                String.Join(" ", nodo.Attributes.Select(Function(a) a.Name.LocalName & ": " & Net.WebUtility.HtmlEncode(a.Value))) & "</td></tr>")
                Next
                fila("complementoEnHTML") = html.Append("</table>").ToString
            End If
        Next
        DatosPdf.Tables.Add(enc)
        ' This is table 1, with the goods' columns renamed for the PDF reader and ordered like the
        ' XML's concepts.
        DatosPdf.Tables.Add(Consulta("SELECT Articulo claveArticuloInterna, Descripcion descripcionInterna, ClaveUnidad claveUnidad, " &
                                     "Unidad unidad, Cantidad unidades, Precio precio, Importe importe, ClaveProdServ claveFamiliaSAT " &
                                     "FROM CartaPorteMercancias WHERE LlaveCartaPorte = @Llave ORDER BY IdInterno", Nothing, "@Llave", llave))
    End Function

    ''' <summary>The companies enabled for carta porte (Parametros CARTAPORTE_EMPRESA, Llave1 company).</summary>
    Public Function EmpresasQuePuedenGenerarCartaPorte() As DataTable
        ' Only rows with Valor 'SI' enable a company.
        EmpresasQuePuedenGenerarCartaPorte = Consulta("SELECT e.Id_Empresa, e.Nombre FROM Empresas e JOIN Parametros p ON p.Parametro = 'CARTAPORTE_EMPRESA' " &
                                                      "AND p.Llave1 = e.Id_Empresa AND p.Valor = 'SI' ORDER BY e.Id_Empresa", Nothing)
    End Function

    ''' <summary>
    ''' An invoice of a company enabled for carta porte may be stamped once its carta porte is
    ''' finished; one of another company always may.
    ''' </summary>
    Public Function FacturaPuedeTimbrar(ByVal movto As String, ByVal empresa As String) As Boolean
        ' A company without an enabled CARTAPORTE_EMPRESA row is not held back. An enabled one
        ' needs a TERMINADA carta porte for this invoice and company.
        If Consulta("SELECT Llave1 FROM Parametros WHERE Parametro = 'CARTAPORTE_EMPRESA' AND Llave1 = @Empresa AND Valor = 'SI'", Nothing,
                    "@Empresa", empresa).Rows.Count = 0 Then Return True
        Return Consulta("SELECT LlaveCartaPorte FROM CartaPorte WHERE Factura = @Factura AND Id_Empresa = @Empresa AND Estatus = 'TERMINADA'", Nothing,
                        "@Factura", movto, "@Empresa", empresa).Rows.Count > 0
    End Function

    ''' <summary>The CartaPorte node of the invoice's carta porte (stamped XML, else the one to stamp); "" when none.</summary>
    Public Function ComplementoCartaPorte(ByVal factura As String) As String
        ' The stamped XML wins over the unstamped one. When several rows match, only the first is
        ' read.
        Dim tbl = Consulta("SELECT coalesce(XmlSellado, XmlSinTimbrar) Xml FROM CartaPorte WHERE Factura = @Factura", Nothing, "@Factura", factura)
        If tbl.Rows.Count = 0 OrElse tbl.Rows(0)("Xml").ToString = "" Then Return ""
        ' First throws when the XML has no CartaPorte element in this namespace; ArmaXml always
        ' writes one.
        Return XElement.Parse(tbl.Rows(0)("Xml").ToString).Descendants(nsCartaPorte + "CartaPorte").First.ToString(SaveOptions.DisableFormatting)
    End Function
End Class
End Namespace
