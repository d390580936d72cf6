Imports System.Xml.Linq
Imports torreVio.CreacionCartaPorte

''' <summary>
''' Carta Porte through OperacionesController, as its callers use it, on invoices made here:
''' import, list, accesses, clean-up and XML, stamp, export, finish, PDF data.
''' </summary>
Public Class CartaPorteTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test gets its own controller. Tfd is the
    ''' namespace that Timbra gives the TimbreFiscalDigital element.
    ''' </summary>
    Private ReadOnly Ctl As New OperacionesController
    Private Shared ReadOnly Tfd As XNamespace = "http://www.sat.gob.mx/TimbreFiscalDigital"

    ''' <summary>An invoice of company 1, branch 01, with two lines; returns its Movimiento.</summary>
    Private Function NuevaFactura(Optional ByVal Fecha As Date = Nothing) As String
        Preparar()
        ' The client is inserted only when it is missing, so calling this from many tests does not
        ' break on the duplicate key.
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Id_Sucursal, Nombre, RFC, RegimenFiscal, CodigoPostal, Direccion, Colonia, Ciudad, Estado) " &
                 "SELECT 'CP-1', '01', 'TRANSPORTES DEL NORTE', 'TNO010101AB1', '601', '64000', 'AV. JUAREZ 10', 'CENTRO', 'MONTERREY', 'NUEVO LEON' " &
                 "WHERE NOT EXISTS (SELECT 1 FROM Clientes WHERE Id_Cliente = 'CP-1')")
        ' "CP" plus the first 12 hex digits of a new Guid makes a 14-character Movimiento that is
        ' unique for each call, so invoices from different tests do not collide.
        Dim Mov = "CP" & Guid.NewGuid.ToString("N").Substring(0, 12)
        ' A Date parameter left out equals Nothing, its default value, so in that case the invoice
        ' takes the current time instead.
        Ejecutar("INSERT INTO Facturas (Movimiento, Id_Empresa, Id_Sucursal, Folio, Fecha, Id_Cliente, NomFac, Total) VALUES (@p0, '1', '01', 'A-77', @p1, 'CP-1', 'TRANSPORTES DEL NORTE', 1160)",
                 Mov, If(Fecha = Nothing, Now, Fecha))
        ' The first line's description has a pipe and embedded double quotes so that RegenerarXml
        ' has something to clean. Its PesoKg values, 25.5 and 4, feed PesoBrutoTotal.
        Ejecutar("INSERT INTO FacturasDet (Movimiento, Renglon, Articulo, Descripcion, Cantidad, Precio, Importe, ClaveProdServ, ClaveUnidad, Unidad, PesoKg) VALUES " &
                 "(@p0, 1, 'TUB-2', 'Tubo | PVC ""2 pulg""', 10, 60, 600, '40142000', 'H87', 'PIEZA', 25.5), " &
                 "(@p0, 2, 'COD-1', 'Codo PVC', 20, 20, 400, '40142000', 'H87', 'PIEZA', 4)", Mov)
        Return Mov
    End Function

    ''' <summary>
    ''' The controller writes the new key into Llave, and the test returns it. On failure Msg
    ''' becomes the assert message.
    ''' </summary>
    Private Function Importa(ByVal Factura As String) As String
        Dim Llave = "", Msg = ""
        Assert.True(Ctl.ImportarCartaPorte(Factura, "1", "01", Llave, "1", Msg), Msg)
        Return Llave
    End Function

    ''' <summary>Stamps the XML to stamp as a PAC would (seal, certificate, TimbreFiscalDigital) and saves it.</summary>
    Private Function Timbra(ByVal Llave As String, Optional ByVal Uuid As String = "5A0F3C1E-1111-4C2B-9A9A-0123456789AB") As String
        ' The XML to stamp is read from the Xml column of the first row of the first table. The
        ' seal, certificate and certificate number are set on the root as a PAC would set them.
        Dim Doc = XDocument.Parse(Ctl.ObtenXmlParaTimbrar(Llave).Tables(0).Rows(0)("Xml").ToString)
        Doc.Root.SetAttributeValue("NoCertificado", "30001000000500003416")
        Doc.Root.SetAttributeValue("Certificado", "MIIFuzCCA6OgAwIBAgIU")
        Doc.Root.SetAttributeValue("Sello", "SelloEmisorQwErTy12345678")
        ' SelloCFD repeats the root's Sello, and ExtraeLosDatosDelPdf later reads that value back
        ' as selloCFDI.
        Dim Timbre As New XElement(Tfd + "TimbreFiscalDigital", New XAttribute(XNamespace.Xmlns + "tfd", Tfd.NamespaceName),
                                   New XAttribute("Version", "1.1"), New XAttribute("UUID", Uuid),
                                   New XAttribute("FechaTimbrado", "2024-05-02T10:11:12"), New XAttribute("RfcProvCertif", "SPR190613I52"),
                                   New XAttribute("SelloCFD", "SelloEmisorQwErTy12345678"), New XAttribute("NoCertificadoSAT", "30001000000500003456"),
                                   New XAttribute("SelloSAT", "SelloSatZzZ87654321"))
        ' The Complemento element in the cfd/4 namespace must already exist in the XML to stamp;
        ' if it does not, Element returns Nothing and Add throws.
        Doc.Root.Element(XNamespace.Get("http://www.sat.gob.mx/cfd/4") + "Complemento").Add(Timbre)
        Dim Msg = ""
        ' The whole sealed document and the stamp alone are passed separately. The sealed text is
        ' returned so that callers can compare it with XmlSellado.
        Assert.True(Ctl.GuardaTimbreFiscal(Llave, Doc.ToString, Timbre.ToString, Msg), Msg)
        Return Doc.ToString
    End Function

    <Fact>
    Public Sub ImportaLaFacturaConSusMercancias()
        Dim Fac = NuevaFactura()
        Dim Llave = Importa(Fac)
        ' Import copies one CartaPorteMercancias row per invoice line, in Renglon order.
        ' DescripcionInterna keeps the raw text, pipe and quotes included.
        Dim Merc = Consultar("SELECT Articulo, DescripcionInterna, Cantidad, PesoKg FROM CartaPorteMercancias WHERE LlaveCartaPorte = @p0 ORDER BY Renglon", Llave)
        Assert.Equal({"TUB-2", "COD-1"}, Merc.Rows.Cast(Of DataRow).Select(Function(r) r("Articulo").ToString))
        Assert.Equal("Tubo | PVC ""2 pulg""", Merc.Rows(0)("DescripcionInterna"))
        Assert.Equal("PENDIENTE", Escalar("SELECT Estatus FROM CartaPorte WHERE LlaveCartaPorte = @p0", Llave))
        ' The XML is stored unstamped right away as a transfer voucher (TipoDeComprobante T), with
        ' one Mercancia node per line.
        Dim Xml = XElement.Parse(Escalar("SELECT XmlSinTimbrar FROM CartaPorte WHERE LlaveCartaPorte = @p0", Llave))
        Assert.Equal("T", Xml.Attribute("TipoDeComprobante").Value)
        Assert.Equal(2, Xml.Descendants.Where(Function(n) n.Name.LocalName = "Mercancia").Count)
    End Sub

    <Fact>
    Public Sub RechazaFacturaDesconocidaORepetida()
        Dim Llave = "", Msg = ""
        ' An unknown invoice is refused with a message that names the invoice, the company and the
        ' branch.
        Assert.False(Ctl.ImportarCartaPorte("NO-EXISTE", "1", "01", Llave, "1", Msg))
        Assert.Equal("No existe la factura NO-EXISTE en la empresa 1 sucursal 01", Msg)
        Dim Fac = NuevaFactura()
        Importa(Fac)
        ' A second import of the same invoice is refused, and the count stays at one carta porte.
        Assert.False(Ctl.ImportarCartaPorte(Fac, "1", "01", Llave, "1", Msg))
        Assert.Equal("La factura " & Fac & " ya tiene carta porte", Msg)
        Assert.Equal(1, CInt(Escalar("SELECT count(*) FROM CartaPorte WHERE Factura = @p0", Fac)))
    End Sub

    <Fact>
    Public Sub FiltrosYConsulta()
        ' Filtros returns the company's branches in its first table and the possible statuses in
        ' its second.
        Dim Filtros = Ctl.Filtros("1")
        Assert.Equal({"01", "02"}, Filtros.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("Id_Sucursal").ToString))
        Assert.Contains("TIMBRADA", Filtros.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) r("Estatus").ToString))

        Dim Fac = NuevaFactura(New Date(2023, 3, 15, 9, 0, 0))
        Importa(Fac)
        ' The arguments are branch, status, invoice, date range and article. A range whose two
        ' ends are both the invoice's day still finds an invoice with a 9:00 time. Each of the
        ' next three queries changes one filter so that the invoice drops out: a range after its
        ' day, an article no line has, and a status it does not have.
        Dim Lista = Ctl.ConsultaAbc("01", "PENDIENTE", "", New Date(2023, 3, 15), New Date(2023, 3, 15), "COD-1")
        Assert.Equal(Fac, Lista.Rows.Cast(Of DataRow).Single(Function(r) r("Factura").ToString = Fac)("Factura"))
        Assert.Equal(0, Ctl.ConsultaAbc("", "", Fac, New Date(2023, 3, 16), New Date(2023, 3, 31), "").Rows.Count)
        Assert.Equal(0, Ctl.ConsultaAbc("", "", Fac, New Date(2023, 3, 1), New Date(2023, 3, 31), "OTRO").Rows.Count)
        Assert.Equal(0, Ctl.ConsultaAbc("", "TIMBRADA", Fac, New Date(2023, 3, 1), New Date(2023, 3, 31), "").Rows.Count)
    End Sub

    <Fact>
    Public Sub LimpiaYRegeneraElXml()
        Dim Llave = Importa(NuevaFactura())
        ' A PENDIENTE carta porte offers exactly these three actions, in this order.
        Assert.Equal({"EXPORTAR", "REGENERAR", "TIMBRAR"}, Ctl.ConsultaAccesos(Llave).Rows.Cast(Of DataRow).Select(Function(r) r("Accion").ToString))
        Dim Msg = ""
        Assert.True(Ctl.RegenerarXml(Llave, Msg), Msg)
        ' Cleaning drops the pipe and the double quotes but keeps the spaces around the pipe:
        ' "Tubo | PVC "2 pulg"" becomes "Tubo  PVC 2 pulg" with two spaces.
        Assert.Equal("Tubo  PVC 2 pulg", Escalar("SELECT Descripcion FROM CartaPorteMercancias WHERE LlaveCartaPorte = @p0 AND Renglon = 1", Llave))
        Dim Xml = Escalar("SELECT XmlSinTimbrar FROM CartaPorte WHERE LlaveCartaPorte = @p0", Llave).ToString
        Assert.Contains("Descripcion=""Tubo  PVC 2 pulg""", Xml)

        Timbra(Llave)
        ' After stamping the status is TIMBRADA, and regenerating is refused with a message that
        ' names the status and the action.
        Assert.False(Ctl.RegenerarXml(Llave, Msg))
        Assert.Equal("La carta porte está TIMBRADA: no se puede REGENERAR", Msg)
    End Sub

    <Fact>
    Public Sub GuardaElTimbreUnaVez()
        Dim Fac = NuevaFactura()
        Dim Llave = Importa(Fac)
        ' ObtenXmlParaTimbrar returns the status together with the XML.
        Assert.Equal("PENDIENTE", Ctl.ObtenXmlParaTimbrar(Llave).Tables(0).Rows(0)("Estatus"))
        Dim Sellado = Timbra(Llave, "AAAA0000-1111-4C2B-9A9A-0123456789AB")
        Dim Fila = Consultar("SELECT Estatus, Uuid, FechaTimbrado, XmlSellado FROM CartaPorte WHERE LlaveCartaPorte = @p0", Llave).Rows(0)
        Assert.Equal("TIMBRADA", Fila("Estatus"))
        Assert.Equal("AAAA0000-1111-4C2B-9A9A-0123456789AB", Fila("Uuid"))
        ' The FechaTimbrado attribute of the stamp is stored as a date column.
        Assert.Equal(New Date(2024, 5, 2, 10, 11, 12), Fila("FechaTimbrado"))
        Assert.Equal(Sellado, Fila("XmlSellado"))
        Dim Msg = ""
        ' A second stamp is refused because of the status alone, whatever XML is sent.
        Assert.False(Ctl.GuardaTimbreFiscal(Llave, Sellado, "<x/>", Msg))
        Assert.Equal("La carta porte está TIMBRADA: no se puede TIMBRAR", Msg)
    End Sub

    <Fact>
    Public Sub TerminaSoloTimbradaYEntoncesLaFacturaPuedeTimbrar()
        Dim Fac = NuevaFactura()
        Dim Llave = Importa(Fac)
        Dim Msg = ""
        ' Only a TIMBRADA carta porte can be terminated. Until it is terminated, its invoice
        ' cannot be stamped.
        Assert.False(Ctl.TerminarCartaPorte(Llave, "1", "01", Msg))
        Assert.Equal("La carta porte está PENDIENTE: no se puede TERMINAR", Msg)
        Assert.False(Ctl.PuedeTimbrar(Fac, "1"))

        Timbra(Llave)
        ' Terminating checks the company and the branch. This failed call changes nothing, so the
        ' invoice still cannot be stamped.
        Assert.False(Ctl.TerminarCartaPorte(Llave, "1", "02", Msg))
        Assert.Equal("La carta porte " & Llave & " no es de la empresa 1 sucursal 02", Msg)
        Assert.False(Ctl.PuedeTimbrar(Fac, "1"))
        Assert.True(Ctl.TerminarCartaPorte(Llave, "1", "01", Msg), Msg)
        Assert.Equal("TERMINADA", Escalar("SELECT Estatus FROM CartaPorte WHERE LlaveCartaPorte = @p0", Llave))
        Assert.True(Ctl.PuedeTimbrar(Fac, "1"))
        ' Once TERMINADA, a carta porte offers only export and PDF.
        Assert.Equal({"EXPORTAR", "PDF"}, Ctl.ConsultaAccesos(Llave).Rows.Cast(Of DataRow).Select(Function(r) r("Accion").ToString))
    End Sub

    <Fact>
    Public Sub EmpresasHabilitadas()
        Assert.Equal({"1"}, Ctl.EmpresasCartaPorte.Rows.Cast(Of DataRow).Select(Function(r) r("Id_Empresa").ToString))
        ' An invoice of a company that does not generate carta porte may always be stamped.
        Assert.True(Ctl.PuedeTimbrar("CUALQUIERA", "9"))
    End Sub

    <Fact>
    Public Sub ComplementoYExportacion()
        Dim Fac = NuevaFactura()
        Dim Llave = Importa(Fac)
        ' An invoice without a carta porte gives an empty string, not an error.
        Assert.Equal("", Ctl.ComplementoCartaPorteFactura("NO-EXISTE"))
        Dim Nodo = XElement.Parse(Ctl.ComplementoCartaPorteFactura(Fac))
        Assert.Equal("CartaPorte", Nodo.Name.LocalName)
        ' IdCCP is the key with its first three characters replaced by "CCC".
        Assert.Equal("CCC" & Llave.Substring(3), Nodo.Attribute("IdCCP").Value)
        ' PesoBrutoTotal adds up the lines' PesoKg as given, 25.5 + 4 = 29.5, without multiplying
        ' by Cantidad.
        Assert.Equal("29.5", Nodo.Elements.Single(Function(n) n.Name.LocalName = "Mercancias").Attribute("PesoBrutoTotal").Value)

        Dim Exp = Ctl.ExportarCartaPorte(Llave)
        ' Export gives one row per goods line, carrying the invoice's Folio. The first row's
        ' Importe is 10 × 60 = 600.
        Assert.Equal(2, Exp.Rows.Count)
        Assert.Equal("A-77", Exp.Rows(0)("Folio"))
        Assert.Equal(600D, CDec(Exp.Rows(0)("Importe")))
    End Sub

    <Fact>
    Public Sub ExtraeLosDatosDelPdf()
        Dim Llave = Importa(NuevaFactura())
        Timbra(Llave, "BBBB0000-1111-4C2B-9A9A-0123456789AB")
        ' The test calls RealizaExtraccionDatos before it reads GetDatosTraslado and
        ' GetTablaMercancia.
        Dim Extraccion As New ExtraccionDatosXml(Ctl.ObtenDatosParaPfd(Llave))
        Extraccion.RealizaExtraccionDatos()

        Dim Comp As DataTable = Extraccion.GetDatosTraslado
        Dim Fila = Comp.Rows(0)
        Assert.Equal("BBBB0000-1111-4C2B-9A9A-0123456789AB", Fila("uuid"))
        Assert.Equal("SelloEmisorQwErTy12345678", Fila("selloCFDI"))
        Assert.Equal("SelloSatZzZ87654321", Fila("selloSAT"))
        Assert.Equal("30001000000500003456", Fila("certificadoSAT"))
        ' The issuer's RFC and tax regime are not inserted by this test, so they come from company
        ' 1's existing data.
        Assert.Equal("EKU9003173C9", Fila("rfcEmisor"))
        Assert.Equal("TNO010101AB1", Fila("rfcReceptor"))
        Assert.Equal("General de Ley Personas Morales", Fila("descripcionRegimenFiscalEmisor"))
        ' The footer joins the UUID, the stamping time, the root's NoCertificado and
        ' NoCertificadoSAT with " | ".
        Assert.StartsWith("Folio fiscal: BBBB0000-1111-4C2B-9A9A-0123456789AB | Fecha de certificación: 2024-05-02T10:11:12 | No. de certificado del emisor: 30001000000500003416 | No. de certificado del SAT: 30001000000500003456", Fila("informacionPie"))
        Assert.Contains("Sello del SAT: SelloSatZzZ87654321", Fila("cadenaComplementoSellos"))
        Assert.Contains("Mercancia", Fila("complementoEnHTML"))
        ' The qr column holds image bytes that must decode to a picture wider than 50 pixels.
        Using Qr = Image.FromStream(New MemoryStream(DirectCast(Fila("qr"), Byte())))
            Assert.True(Qr.Width > 50)
        End Using

        Dim Merc As DataTable = Extraccion.GetTablaMercancia
        ' claveArticuloInterna comes from Articulo and claveFamiliaSAT from ClaveProdServ, one row
        ' per line in Renglon order.
        Assert.Equal({"TUB-2", "COD-1"}, Merc.Rows.Cast(Of DataRow).Select(Function(r) r("claveArticuloInterna").ToString))
        Assert.Equal("40142000", Merc.Rows(1)("claveFamiliaSAT"))
    End Sub
End Class
