' ==========================================================================================
' Compile-only placeholders, replaced by issue 7 (reports, stamping and mail of cobranza):
' FrmReporte, dsClientes, CfdiTimbrar, SP_ReporteCFDI_33_C, NumeroaPesos, imgToByteConverter,
' FrmSelContactos. None of them does the real work.
' ==========================================================================================
Imports System.Data.SqlClient

Partial Public Class dsClientes
    Inherits DataSet

    Public Class rptPolizasDataTable
        Inherits DataTable
    End Class

    Public Class RptCFDI_33CDataTable
        Inherits DataTable
    End Class
End Class

Public Class FrmReporte
    Inherits Form
    Public Visor As New CrystalDecisions.Windows.Forms.CrystalReportViewer
End Class

Public Class FrmSelContactos
    Inherits Form
    Public txtCodigoCliProv As New TextBox
    Public chkTipo As New CheckBox
End Class

Public Module CfdiTimbrar
    Public Sub GeneraXML_Pagos_v40(ByVal Movimiento As String, ByVal IdCliente As String, ByVal Prueba As Boolean)
    End Sub

    Public Sub CancelacionFiscalV4(ByVal Prueba As Boolean, ByVal Movimiento As String, ByVal UUID As String)
    End Sub

    Public Function DescargarXML(ByVal Movimiento As String) As String
        Return ""
    End Function
End Module

Partial Module Conexiones
    Public Function SP_ReporteCFDI_33_C(ByVal Movimiento As String) As SqlDataReader
        Return Nothing
    End Function

    Public Function NumeroaPesos(ByVal Importe As Object, ByVal Moneda As String) As String
        Return ""
    End Function

    Public Function imgToByteConverter(ByVal Imagen As Image) As Byte()
        Return Nothing
    End Function
End Module
