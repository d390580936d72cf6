' Thin facade over OperacionesConexiones: each public method forwards its arguments to one call on
' the connection object created in the constructor and returns that call's result unchanged.
' Parameters are passed ByRef, so methods with a msgSalida argument let the connection layer write
' a message back into the caller's variable. RegenerarXml is the only method that does work of its
' own: it fetches the current merchandise lines, strips a per-row pattern from each description,
' and sends the cleaned list back together with the key.
Imports System.Text.RegularExpressions

Namespace CreacionCartaPorte
Public Class OperacionesController
    ''' <summary>
    ''' One connection object per controller, shared by all methods.
    ''' </summary>
    Private _conexiones As OperacionesConexiones

    Public Sub New()
        _conexiones = New OperacionesConexiones
    End Sub


    Public Function Filtros(ByRef usuario As String) As DataSet
        Filtros = _conexiones.ObtenFiltros(usuario)
    End Function

    Public Function ConsultaAbc(ByRef sucursal As String,
                                ByRef estatus As String,
                                ByRef factura As String,
                                ByRef fechaInicio As Date,
                                ByRef fechaFin As Date, ByRef articulo As String) As DataTable

        ConsultaAbc = _conexiones.AbcCartaPorte(sucursal, estatus, factura, fechaInicio, fechaFin, articulo)
    End Function

    Public Function ConsultaAccesos(ByRef llaveGeneradaCartaPorte As String) As DataTable
        ConsultaAccesos = _conexiones.ObtenAccesos(llaveGeneradaCartaPorte)
    End Function

    Public Function TerminarCartaPorte(ByRef llaveGeneradaCartaPorte As String,
                                       ByRef empresa As String, ByRef sucursal As String, ByRef msgSalida As String) As Boolean

        TerminarCartaPorte = _conexiones.TerminarCartaPorte(llaveGeneradaCartaPorte, empresa, sucursal, msgSalida)
    End Function

    ''' <summary>
    ''' Returns the connection layer's success flag; the whole cleanup table is built before the
    ''' call, so the regeneration receives every cleaned description at once.
    ''' </summary>
    Public Function RegenerarXml(ByRef llaveCartaPorte As String,
                                 ByRef msgSalida As String) As Boolean
        'llama metodos para obtener las mercanicas actuales
        Dim tblLimpieza As DataTable, tblParaLimpiar As DataTable
        Dim filaLimpieza As DataRow, filaDepuracion As DataRow

        tblLimpieza = _conexiones.MercanciasLimpieza(llaveCartaPorte)
        tblParaLimpiar = ObtenTablaLimpieza()

        ' Each row's valor column is used as a regular expression, and every match in
        ' DescripcionInterna is removed; for example, the description TORNILLO 10 PZ with valor
        ' \s*PZ$ becomes TORNILLO 10. An empty source table sends an empty cleanup table.
        For indice = 0 To tblLimpieza.Rows.Count - 1
            filaLimpieza = tblLimpieza.Rows(indice)
            filaDepuracion = tblParaLimpiar.NewRow
            ' Long.Parse throws if IdInterno is not an integer string, which aborts the whole
            ' regeneration before anything is sent.
            filaDepuracion("IdInterno") = Long.Parse(filaLimpieza.Item("IdInterno"))
            filaDepuracion("Descripcion") = Regex.Replace(filaLimpieza.Item("DescripcionInterna"), filaLimpieza.Item("valor"), "")
            tblParaLimpiar.Rows.Add(filaDepuracion)
        Next


        ''mandar la limpieza para tablas de creacion carta porte y actualizacion xml signed
        RegenerarXml = _conexiones.RegenerarXml(llaveCartaPorte, tblParaLimpiar, msgSalida)

    End Function
    ''' <summary>
    ''' Two-column schema, IdInterno as Long and Descripcion as String, in the shape that the
    ''' connection layer's RegenerarXml receives.
    ''' </summary>
    Private Function ObtenTablaLimpieza() As DataTable
        ObtenTablaLimpieza = New DataTable
        ObtenTablaLimpieza.Columns.Add("IdInterno", GetType(Long))
        ObtenTablaLimpieza.Columns.Add("Descripcion", GetType(String))
    End Function

    Public Function ExportarCartaPorte(ByRef llaveGeneradaCartaPorte As String) As DataTable
        ExportarCartaPorte = _conexiones.ExportaCartaPorte(llaveGeneradaCartaPorte)
    End Function

    Public Function ImportarCartaPorte(ByRef factura As String,
                                       ByRef empresa As String,
                                       ByRef sucursal As String,
                                       ByRef llaveGeneradaCartaPorte As String,
                                       ByRef usuario As String,
                                       ByRef msgSalida As String) As Boolean
        ImportarCartaPorte = _conexiones.ImportaCartaPorte(factura, empresa, sucursal, llaveGeneradaCartaPorte,
                                                           usuario, msgSalida)
    End Function

    Public Function ObtenXmlParaTimbrar(ByRef llaveGeneradaCartaPorte As String) As DataSet
        ObtenXmlParaTimbrar = _conexiones.ObtenXmlParaTimbrado(llaveGeneradaCartaPorte)
    End Function

    ''' <summary>
    ''' Sends both the complete stamped XML and the stamp fragment to be stored under the key;
    ''' msgSalida carries any message back.
    ''' </summary>
    Public Function GuardaTimbreFiscal(ByRef llaveGeneradaCartaPorte As String, ByRef xmlCompleto As String,
                                       ByRef xmlTimbreFiscal As String, ByRef msgSalida As String) As Boolean
        GuardaTimbreFiscal = _conexiones.GuardaTimbreXml(llaveGeneradaCartaPorte, xmlCompleto,
                                                         xmlTimbreFiscal, msgSalida)
    End Function


    Public Function ObtenDatosParaPfd(ByRef llaveGeneradaCartaPorte As String) As DataSet
        ObtenDatosParaPfd = _conexiones.DatosPdf(llaveGeneradaCartaPorte)
    End Function

    Public Function EmpresasCartaPorte() As DataTable
        EmpresasCartaPorte = _conexiones.EmpresasQuePuedenGenerarCartaPorte()
    End Function

    Public Function PuedeTimbrar(ByRef movto As String, ByRef empresa As String) As Boolean
        PuedeTimbrar = _conexiones.FacturaPuedeTimbrar(movto, empresa)
    End Function

    Public Function ComplementoCartaPorteFactura(ByRef factura As String) As String
        ComplementoCartaPorteFactura = _conexiones.ComplementoCartaPorte(factura)
    End Function

End Class
End Namespace
