Imports System.Data.SqlClient
Imports System.Xml.Linq

''' <summary>
''' CFDI of collections: builds the CFDI 4.0 payment receipt (Pagos 2.0 complement) of a posted
''' payment, has the PAC stamp it and keeps the stamp on the payment; cancels a stamp and keeps
''' the PAC's acknowledgement; gives back the stamped XML. The PAC's address is the UrlPac
''' setting (environment variable TORREVIO_PAC overrides it).
''' </summary>
Public Module CfdiTimbrar
    ''' <summary>
    ''' The four namespaces are shared by the XML builder and the stamp parser; every element name
    ''' is built from one of them (NsCfdi + "Comprobante"), so the serialized XML uses the prefixes
    ''' declared on the root.
    ''' </summary>
    Private ReadOnly NsCfdi As XNamespace = "http://www.sat.gob.mx/cfd/4"
    Private ReadOnly NsPago As XNamespace = "http://www.sat.gob.mx/Pagos20"
    Private ReadOnly NsXsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
    Private ReadOnly NsTfd As XNamespace = "http://www.sat.gob.mx/TimbreFiscalDigital"

    Private Function Tabla(ByVal Sql As String, ByVal ParamArray Valores() As Object) As DataTable
        Dim Cmd As New SqlCommand(Sql, Glb_cnnServer)
        For i As Integer = 0 To Valores.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, Valores(i))
        Next
        Dim dt As New DataTable
        Using dr As SqlDataReader = Cmd.ExecuteReader
            dt.Load(dr)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Two decimals with a point separator whatever the user's culture, e.g. 1850.5 becomes
    ''' "1850.50"; CDec throws on DBNull, so the column must hold a value.
    ''' </summary>
    Private Function Importe(ByVal Valor As Object) As String
        Return CDec(Valor).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' POSTs to the PAC (ruta "timbrar" or "cancelar"); Texto gets its answer. True when the PAC
    ''' accepted (HTTP 200).
    ''' </summary>
    Private Function EnviaPac(ByVal Ruta As String, ByVal Tipo As String, ByVal Cuerpo() As Byte, ByRef Texto As String) As Boolean
        Dim Url As String = Environment.GetEnvironmentVariable("TORREVIO_PAC")
        If String.IsNullOrEmpty(Url) Then Url = My.Settings.UrlPac
        ' Trailing slashes of the base are trimmed so that a base with or without a final "/"
        ' gives exactly one slash before Ruta.
        Dim Peticion As Net.HttpWebRequest = CType(Net.WebRequest.Create(Url.TrimEnd("/"c) & "/" & Ruta), Net.HttpWebRequest)
        Peticion.Method = "POST"
        Peticion.ContentType = Tipo
        ' With Proxy set to Nothing, the request goes straight to the PAC and ignores any system
        ' proxy.
        Peticion.Proxy = Nothing
        ' The whole body is written and the stream is closed before GetResponse, which sends the
        ' request.
        Using Flujo As IO.Stream = Peticion.GetRequestStream
            Flujo.Write(Cuerpo, 0, Cuerpo.Length)
        End Using
        Dim Respuesta As Net.HttpWebResponse
        ' A non-success status raises WebException; when it carries a response, that response is
        ' read like a success, so Texto still gets the PAC's error text and the result is False.
        ' Network failures with no response propagate to the caller's Catch.
        Try
            Respuesta = CType(Peticion.GetResponse, Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            Respuesta = CType(ex.Response, Net.HttpWebResponse)
        End Try
        Using Respuesta
            Using Lector As New IO.StreamReader(Respuesta.GetResponseStream, Text.Encoding.UTF8)
                Texto = Lector.ReadToEnd
            End Using
            ' Only status 200 counts as accepted; any other code, including other 2xx codes,
            ' returns False with the body left in Texto.
            Return Respuesta.StatusCode = Net.HttpStatusCode.OK
        End Using
    End Function

    ''' <summary>
    ''' Stamps the payment Movimiento of customer IdCliente: CFDI 4.0 of type P with one Pago and a
    ''' DoctoRelacionado per active application, sent to the PAC; the UUID, stamped XML, stamp date
    ''' and seals are stored on the payment. Prueba is not used (the PAC of the setting decides).
    ''' </summary>
    Public Sub GeneraXML_Pagos_v40(ByVal Movimiento As String, ByVal IdCliente As String, ByVal Prueba As Boolean)
        ' Nothing is written to the database until the PAC has answered 200 and its stamp has been
        ' parsed; any exception along the way ends in a critical message box.
        Try
            ' The customer C is matched by the IdCliente argument, not by S.Id_Cliente. The
            ' beneficiary account and its bank's RFC come through left joins and fall back to "",
            ' so the optional attributes below can be skipped.
            Dim Pagos As DataTable = Tabla("SELECT S.*, coalesce(CB.Cuenta, '') AS CtaBeneficiario, coalesce(B.RFC, '') AS RfcBeneficiario, " &
                " E.RFC AS RfcEmpresa, E.Nombre AS NombreEmpresa, E.RegimenFiscal AS RegimenEmpresa, E.CodigoPostal AS CpEmpresa, " &
                " C.RFC AS RfcCliente, C.Nombre AS NombreCliente, C.RegimenFiscal AS RegimenCliente, C.CodigoPostal AS CpCliente " &
                " FROM CLI_EdoCta S INNER JOIN Empresas E ON E.Id_Empresa = S.Id_Empresa INNER JOIN Clientes C ON C.Id_Cliente = @p2 " &
                " LEFT JOIN CtaBancos CB ON CB.Id_Cuenta = S.Id_CuentaBancos LEFT JOIN Bancos B ON B.Id_Banco = CB.Id_Banco " &
                " WHERE S.Id_Empresa = @p0 AND S.Cve_Documento = @p1", Glb_Id_Empresa.Trim, Movimiento.Trim, IdCliente.Trim)
            If Pagos.Rows.Count = 0 Then
                MsgBox("No se encontro el movimiento " & Movimiento & " del cliente " & IdCliente, MsgBoxStyle.Exclamation, "Timbrado de Pago")
                Exit Sub
            End If
            Dim P As DataRow = Pagos.Rows(0)
            ' SaldoAnt is the invoice total minus the active applications with a lower
            ' Parcialidad. For example, a total of 1000 with earlier parcialidades of 300 and 200
            ' gives SaldoAnt 500 for parcialidad 3, and an Abono of 500 then leaves
            ' ImpSaldoInsoluto 0.00. The rows follow A.Numero.
            Dim Documentos As DataTable = Tabla("SELECT F.CFDI_UUID, F.Serie, F.Cve_Documento, coalesce(F.c_Moneda, 'MXN') AS Moneda, A.Parcialidad, A.Abono, " &
                " F.Total - coalesce((SELECT sum(X.Abono) FROM CliAplicacion X WHERE X.Cve_Documento = A.Cve_Documento AND X.Estatus = 1 AND X.Parcialidad < A.Parcialidad), 0) AS SaldoAnt " &
                " FROM CliAplicacion A INNER JOIN CLI_EdoCta F ON F.Cve_Documento = A.Cve_Documento WHERE A.Cve_Aplico = @p0 AND A.Estatus = 1 ORDER BY A.Numero", Movimiento.Trim)
            ' Only active relations with a non-empty UUID are read, so an empty UUID never reaches
            ' the XML.
            Dim Relacionados As DataTable = Tabla("SELECT c_TipoRelacion, UUID_Rel FROM CLI_CFDI_Relacionados WHERE Cve_Documento = @p0 AND Estatus = 1 AND UUID_Rel <> ''", Movimiento.Trim)

            ' Serie also serves as the prefix stripped from Movimiento to obtain the Folio below.
            Dim Serie As String = P("Serie").ToString.Trim
            ' TCambio is read even for pesos; a NULL rate makes CDec throw, which lands in the
            ' Catch.
            Dim TCambio As Decimal = CDec(P("TCambio"))
            Dim Pago As New XElement(NsPago + "Pago",
                New XAttribute("FechaPago", CDate(P("Fecha")).ToString("yyyy-MM-ddTHH:mm:ss")),
                New XAttribute("FormaDePagoP", P("c_FormaPago").ToString.Trim),
                New XAttribute("MonedaP", P("c_Moneda").ToString.Trim),
                New XAttribute("TipoCambioP", If(P("c_Moneda").ToString.Trim = "MXN", "1", TCambio.ToString("0.####", Globalization.CultureInfo.InvariantCulture))),
                New XAttribute("Monto", Importe(P("Total"))))
            ' Each optional bank attribute is added only when its trimmed value is non-empty, so
            ' no empty attributes are emitted.
            If P("Operacion").ToString.Trim <> "" Then Pago.Add(New XAttribute("NumOperacion", P("Operacion").ToString.Trim))
            If P("RfcBancoOrigen").ToString.Trim <> "" Then Pago.Add(New XAttribute("RfcEmisorCtaOrd", P("RfcBancoOrigen").ToString.Trim))
            If P("NoCtaPago").ToString.Trim <> "" Then Pago.Add(New XAttribute("CtaOrdenante", P("NoCtaPago").ToString.Trim))
            If P("RfcBeneficiario").ToString.Trim <> "" Then Pago.Add(New XAttribute("RfcEmisorCtaBen", P("RfcBeneficiario").ToString.Trim))
            If P("CtaBeneficiario").ToString.Trim <> "" Then Pago.Add(New XAttribute("CtaBeneficiario", P("CtaBeneficiario").ToString.Trim))
            For Each D As DataRow In Documentos.Rows
                Pago.Add(New XElement(NsPago + "DoctoRelacionado",
                    New XAttribute("IdDocumento", D("CFDI_UUID").ToString.Trim),
                    New XAttribute("Serie", D("Serie").ToString.Trim),
                    New XAttribute("Folio", D("Cve_Documento").ToString.Trim),
                    New XAttribute("MonedaDR", D("Moneda").ToString.Trim),
                    New XAttribute("EquivalenciaDR", "1"),
                    New XAttribute("NumParcialidad", D("Parcialidad")),
                    New XAttribute("ImpSaldoAnt", Importe(D("SaldoAnt"))),
                    New XAttribute("ImpPagado", Importe(D("Abono"))),
                    New XAttribute("ImpSaldoInsoluto", Importe(CDec(D("SaldoAnt")) - CDec(D("Abono")))),
                    New XAttribute("ObjetoImpDR", "01")))
            Next

            ' The xmlns attributes are declared explicitly so the serializer writes the prefixes
            ' cfdi, pago20 and xsi instead of generated ones.
            Dim Comprobante As New XElement(NsCfdi + "Comprobante",
                New XAttribute(XNamespace.Xmlns + "cfdi", NsCfdi.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "pago20", NsPago.NamespaceName),
                New XAttribute(XNamespace.Xmlns + "xsi", NsXsi.NamespaceName),
                New XAttribute(NsXsi + "schemaLocation", "http://www.sat.gob.mx/cfd/4 http://www.sat.gob.mx/sitio_internet/cfd/4/cfdv40.xsd http://www.sat.gob.mx/Pagos20 http://www.sat.gob.mx/sitio_internet/cfd/Pagos/Pagos20.xsd"),
                New XAttribute("Version", "4.0"),
                New XAttribute("Serie", Serie),
                New XAttribute("Folio", Movimiento.Trim.Substring(Math.Min(Serie.Length, Movimiento.Trim.Length))),
                New XAttribute("Fecha", Now.ToString("yyyy-MM-ddTHH:mm:ss")),
                New XAttribute("SubTotal", "0"),
                New XAttribute("Moneda", "XXX"),
                New XAttribute("Total", "0"),
                New XAttribute("TipoDeComprobante", "P"),
                New XAttribute("Exportacion", "01"),
                New XAttribute("LugarExpedicion", P("CpEmpresa").ToString.Trim))
            ' Only the first row's c_TipoRelacion is used, and every related UUID is listed under
            ' that single CfdiRelacionados element.
            If Relacionados.Rows.Count > 0 Then
                Dim Rel As New XElement(NsCfdi + "CfdiRelacionados", New XAttribute("TipoRelacion", Relacionados.Rows(0)("c_TipoRelacion").ToString.Trim))
                For Each R As DataRow In Relacionados.Rows
                    Rel.Add(New XElement(NsCfdi + "CfdiRelacionado", New XAttribute("UUID", R("UUID_Rel").ToString.Trim)))
                Next
                Comprobante.Add(Rel)
            End If
            ' The children are appended after CfdiRelacionados in the order the CFDI 4.0 schema
            ' sequence expects: Emisor, Receptor, Conceptos, Complemento.
            Comprobante.Add(New XElement(NsCfdi + "Emisor",
                    New XAttribute("Rfc", P("RfcEmpresa").ToString.Trim),
                    New XAttribute("Nombre", P("NombreEmpresa").ToString.Trim),
                    New XAttribute("RegimenFiscal", P("RegimenEmpresa").ToString.Trim)),
                New XElement(NsCfdi + "Receptor",
                    New XAttribute("Rfc", P("RfcCliente").ToString.Trim),
                    New XAttribute("Nombre", P("NombreCliente").ToString.Trim),
                    New XAttribute("DomicilioFiscalReceptor", P("CpCliente").ToString.Trim),
                    New XAttribute("RegimenFiscalReceptor", P("RegimenCliente").ToString.Trim),
                    New XAttribute("UsoCFDI", "CP01")),
                New XElement(NsCfdi + "Conceptos",
                    New XElement(NsCfdi + "Concepto",
                        New XAttribute("ClaveProdServ", "84111506"),
                        New XAttribute("Cantidad", "1"),
                        New XAttribute("ClaveUnidad", "ACT"),
                        New XAttribute("Descripcion", "Pago"),
                        New XAttribute("ValorUnitario", "0"),
                        New XAttribute("Importe", "0"),
                        New XAttribute("ObjetoImp", "01"))),
                New XElement(NsCfdi + "Complemento",
                    New XElement(NsPago + "Pagos", New XAttribute("Version", "2.0"),
                        New XElement(NsPago + "Totales", New XAttribute("MontoTotalPagos", Importe(CDec(P("Total")) * If(P("c_Moneda").ToString.Trim = "MXN", 1D, TCambio)))),
                        Pago)))

            ' XElement.ToString omits the declaration, so it is prepended by hand. Formatting is
            ' disabled so that the document is sent without indentation whitespace.
            Dim Xml As String = New XDeclaration("1.0", "utf-8", Nothing).ToString & vbLf & Comprobante.ToString(SaveOptions.DisableFormatting)
            Dim Respuesta As String = ""
            If Not EnviaPac("timbrar", "application/xml; charset=utf-8", Text.Encoding.UTF8.GetBytes(Xml), Respuesta) Then
                MsgBox("El PAC rechazo el timbrado del movimiento " & Movimiento & ": " & Respuesta, MsgBoxStyle.Exclamation, "Timbrado de Pago")
                Exit Sub
            End If

            ' First throws when the answer has no TimbreFiscalDigital, and Parse throws on an
            ' answer that is not XML; in both cases nothing is stored.
            Dim Timbre As XElement = XDocument.Parse(Respuesta).Descendants(NsTfd + "TimbreFiscalDigital").First
            ' Reads an attribute of the stamp as text; a missing attribute yields Nothing.
            Dim Atributo = Function(Nombre As String) CStr(Timbre.Attribute(Nombre))
            ' The chain is "||", then the six stamp fields joined by "|", then "||", e.g.
            ' "||Version|UUID|FechaTimbrado|RfcProvCertif|SelloCFD|NoCertificadoSAT||".
            Dim Cadena As String = "||" & String.Join("|", Atributo("Version"), Atributo("UUID"), Atributo("FechaTimbrado"), Atributo("RfcProvCertif"), Atributo("SelloCFD"), Atributo("NoCertificadoSAT")) & "||"
            Dim Cmd As New SqlCommand("UPDATE CLI_EdoCta SET CFDI_UUID = @Uuid, CFDI_XML = @Xml, CFDI_FechaTimbrado = @Fecha, CFDI_SelloCFD = @SelloCFD, CFDI_SelloSAT = @SelloSAT, " &
                " CFDI_NoCertificadoSAT = @Certificado, CFDI_CadenaSAT = @Cadena WHERE Id_Empresa = @Empresa AND Cve_Documento = @Movimiento", Glb_cnnServer)
            Cmd.Parameters.AddWithValue("@Uuid", Atributo("UUID"))
            ' The PAC's whole answer is stored as the stamped XML.
            Cmd.Parameters.AddWithValue("@Xml", Respuesta)
            Cmd.Parameters.AddWithValue("@Fecha", CDate(Atributo("FechaTimbrado")))
            Cmd.Parameters.AddWithValue("@SelloCFD", Atributo("SelloCFD"))
            Cmd.Parameters.AddWithValue("@SelloSAT", Atributo("SelloSAT"))
            Cmd.Parameters.AddWithValue("@Certificado", Atributo("NoCertificadoSAT"))
            Cmd.Parameters.AddWithValue("@Cadena", Cadena)
            Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa.Trim)
            Cmd.Parameters.AddWithValue("@Movimiento", Movimiento.Trim)
            Cmd.ExecuteNonQuery()
            MsgBox("El movimiento " & Movimiento & " se timbro con el UUID " & Atributo("UUID"), MsgBoxStyle.Information, "Timbrado de Pago")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( GeneraXML_Pagos_v40 )")
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the stamp UUID of the payment Movimiento with the motive Glb_cMotivoCANC_CFDI (and
    ''' Glb_UUID_Rel_CFDI, the replacing CFDI, for motive 01); stores and shows the PAC's acuse.
    ''' </summary>
    Public Sub CancelacionFiscalV4(ByVal Prueba As Boolean, ByVal Movimiento As String, ByVal UUID As String)
        Try
            ' Rows(0) throws when the company row is missing, and the Catch turns that into a
            ' message.
            Dim RfcEmisor As String = Tabla("SELECT RFC FROM Empresas WHERE Id_Empresa = @p0", Glb_Id_Empresa.Trim).Rows(0)(0).ToString.Trim
            ' Each form field is trimmed, with Nothing taken as "", and escaped with
            ' Uri.EscapeDataString, so spaces, "&" and "=" inside a value cannot split the form.
            Dim Campo = Function(Nombre As String, Valor As String) Nombre & "=" & Uri.EscapeDataString(If(Valor, "").Trim)
            ' All fields except UUID come from globals that the caller must set first. The total
            ' uses the invariant culture, so the decimal point is always ".", e.g. 1850.5 is sent
            ' as "1850.5".
            Dim Campos As String = String.Join("&", Campo("rfcEmisor", RfcEmisor), Campo("rfcReceptor", Glb_Rfc_R_Cfdi), Campo("uuid", UUID),
                Campo("motivo", Glb_cMotivoCANC_CFDI), Campo("folioSustitucion", Glb_UUID_Rel_CFDI), Campo("total", Glb_Total_Cfdi.ToString(Globalization.CultureInfo.InvariantCulture)))
            Dim Acuse As String = ""
            If Not EnviaPac("cancelar", "application/x-www-form-urlencoded", Text.Encoding.UTF8.GetBytes(Campos), Acuse) Then
                MsgBox("El PAC rechazo la cancelacion del UUID " & UUID & ": " & Acuse, MsgBoxStyle.Exclamation, "Cancelacion Fiscal")
                Exit Sub
            End If
            ' Only the acuse is stored; the payment's status and its CFDI_UUID are left as they
            ' were.
            Dim Cmd As New SqlCommand("UPDATE CLI_EdoCta SET CFDI_Canc_Acuse = @Acuse WHERE Id_Empresa = @Empresa AND Cve_Documento = @Movimiento", Glb_cnnServer)
            Cmd.Parameters.AddWithValue("@Acuse", Acuse)
            Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa.Trim)
            Cmd.Parameters.AddWithValue("@Movimiento", Movimiento.Trim)
            Cmd.ExecuteNonQuery()
            MsgBox("Se cancelo el UUID " & UUID & vbCrLf & Acuse, MsgBoxStyle.Information, "Cancelacion Fiscal")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( CancelacionFiscalV4 )")
        End Try
    End Sub

    ''' <summary>The stamped XML of a payment ("" when it has none).</summary>
    Public Function DescargarXML(ByVal Movimiento As String) As String
        ' A Nothing Movimiento is treated as "", and coalesce turns a NULL XML into "", so ""
        ' covers both a missing row and an unstamped payment.
        Dim dt As DataTable = Tabla("SELECT coalesce(CFDI_XML, '') FROM CLI_EdoCta WHERE Id_Empresa = @p0 AND Cve_Documento = @p1", Glb_Id_Empresa.Trim, If(Movimiento, "").Trim)
        If dt.Rows.Count = 0 Then Return ""
        Return dt.Rows(0)(0).ToString
    End Function
End Module
