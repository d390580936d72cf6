' Stand-in for the PAC (authorised CFDI stamping provider), for tests only: checks a CFDI 4.0 has
' its required parts and adds a TimbreFiscalDigital; cancels UUIDs it stamped. Not the SAT's rules.
' Stamped and cancelled UUIDs are kept in memory and in two text files so a restart keeps them.
Imports System.Collections.Generic
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.Linq

Public Class Timbrador
    Private Shared ReadOnly Cfdi As XNamespace = "http://www.sat.gob.mx/cfd/4"
    Private Shared ReadOnly Tfd As XNamespace = "http://www.sat.gob.mx/TimbreFiscalDigital"
    Private ReadOnly ArchivoTimbrados As String
    Private ReadOnly ArchivoCancelados As String
    Private ReadOnly Timbrados As HashSet(Of String)
    Private ReadOnly Cancelados As HashSet(Of String)

    Public Sub New(carpeta As String)
        Directory.CreateDirectory(carpeta)
        ArchivoTimbrados = Path.Combine(carpeta, "timbrados.txt")
        ArchivoCancelados = Path.Combine(carpeta, "cancelados.txt")
        Timbrados = Lee(ArchivoTimbrados)
        Cancelados = Lee(ArchivoCancelados)
    End Sub

    Private Shared Function Lee(archivo As String) As HashSet(Of String)
        If Not File.Exists(archivo) Then Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Return New HashSet(Of String)(File.ReadAllLines(archivo).Where(Function(l) l.Trim() <> ""), StringComparer.OrdinalIgnoreCase)
    End Function

    Public Function Timbrar(xml As Byte()) As Respuesta
        Dim doc As XDocument
        Try
            Using ms As New MemoryStream(xml)
                doc = XDocument.Load(ms)
            End Using
        Catch ex As XmlException
            Return New Respuesta(400, "XML mal formado: " & ex.Message)
        End Try
        Dim raiz = doc.Root
        If raiz.Name <> Cfdi + "Comprobante" Then Return New Respuesta(400, "Falta el elemento raiz cfdi:Comprobante (" & Cfdi.NamespaceName & ")")

        Dim faltan As New List(Of String)
        If CStr(raiz.Attribute("Version")) <> "4.0" Then faltan.Add("Comprobante/@Version=""4.0""")
        ' Only the presence of these attributes and elements is checked. A real PAC also checks
        ' the Sello, the certificate and catalogue values before stamping.
        Revisa(raiz, "Comprobante", {"Fecha", "SubTotal", "Moneda", "Total", "TipoDeComprobante", "Exportacion", "LugarExpedicion"}, faltan)
        Revisa(raiz.Element(Cfdi + "Emisor"), "cfdi:Emisor", {"Rfc", "Nombre", "RegimenFiscal"}, faltan)
        Revisa(raiz.Element(Cfdi + "Receptor"), "cfdi:Receptor", {"Rfc", "Nombre", "DomicilioFiscalReceptor", "RegimenFiscalReceptor", "UsoCFDI"}, faltan)
        Dim conceptos = raiz.Element(Cfdi + "Conceptos")
        If conceptos Is Nothing Then
            faltan.Add("cfdi:Conceptos")
        ElseIf conceptos.Element(Cfdi + "Concepto") Is Nothing Then
            faltan.Add("cfdi:Conceptos/cfdi:Concepto")
        End If
        If faltan.Count > 0 Then Return New Respuesta(400, "CFDI incompleto, falta: " & String.Join(", ", faltan))

        Dim uuid = Guid.NewGuid().ToString().ToUpperInvariant()
        ' SelloSAT here is a SHA-256 hash of the request bytes, not a signature. The certificate
        ' number and provider RFC are fixed values.
        Dim timbre = New XElement(Tfd + "TimbreFiscalDigital",
            New XAttribute(XNamespace.Xmlns + "tfd", Tfd.NamespaceName),
            New XAttribute("Version", "1.1"),
            New XAttribute("UUID", uuid),
            New XAttribute("FechaTimbrado", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
            New XAttribute("RfcProvCertif", "SPR190613I52"),
            New XAttribute("SelloCFD", If(CStr(raiz.Attribute("Sello")), "")),
            New XAttribute("NoCertificadoSAT", "00001000000500000000"),
            New XAttribute("SelloSAT", Convert.ToBase64String(SHA256.HashData(xml))))
        Dim complemento = raiz.Element(Cfdi + "Complemento")
        If complemento Is Nothing Then
            complemento = New XElement(Cfdi + "Complemento")
            Dim addenda = raiz.Element(Cfdi + "Addenda")
            If addenda Is Nothing Then raiz.Add(complemento) Else addenda.AddBeforeSelf(complemento)
        End If
        complemento.Add(timbre)

        Timbrados.Add(uuid)
        File.AppendAllLines(ArchivoTimbrados, {uuid})
        Dim sw As New Utf8Writer()
        doc.Save(sw)
        Return New Respuesta(200, sw.ToString(), True)
    End Function

    Private Shared Sub Revisa(e As XElement, nombre As String, atributos As String(), faltan As List(Of String))
        If e Is Nothing Then
            faltan.Add(nombre)
            Return
        End If
        For Each a In atributos
            If String.IsNullOrWhiteSpace(CStr(e.Attribute(a))) Then faltan.Add(nombre & "/@" & a)
        Next
    End Sub

    Public Function Cancelar(rfcEmisor As String, uuid As String, motivo As String, folioSustitucion As String) As Respuesta
        uuid = If(uuid, "").Trim()
        ' rfcEmisor is never compared with the issuer of the stamped CFDI, which a real PAC
        ' checks; only the UUID has to be known.
        If Not Timbrados.Contains(uuid) Then Return New Respuesta(404, "UUID desconocido")
        If motivo = "01" AndAlso String.IsNullOrWhiteSpace(folioSustitucion) Then Return New Respuesta(400, "El motivo 01 requiere folioSustitucion")
        If Cancelados.Contains(uuid) Then Return New Respuesta(409, "ya cancelado")
        Cancelados.Add(uuid)
        File.AppendAllLines(ArchivoCancelados, {uuid})
        Dim acuse = New XElement("Acuse",
            New XAttribute("Fecha", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
            New XAttribute("RfcEmisor", If(rfcEmisor, "")),
            New XElement("Folios",
                New XElement("UUID", uuid.ToUpperInvariant()),
                New XElement("EstatusUUID", "201")))
        Return New Respuesta(200, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & acuse.ToString(), True)
    End Function

    ' A StringWriter whose declaration says utf-8 (the text is sent as UTF-8).
    Private Class Utf8Writer
        Inherits StringWriter
        Public Overrides ReadOnly Property Encoding As Text.Encoding
            Get
                Return New Text.UTF8Encoding(False)
            End Get
        End Property
    End Class
End Class
