' Holds the form's state: a policy table, text and option fields, and tables for payment CFDI
' rows, related CFDIs and applications; it also builds and disposes the designer components.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports torreVio.clsCnnLib_principal
Imports System.Data.SqlClient

Partial Public Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Private DtPoliza As New dsClientes.rptPolizasDataTable

    Dim iOpcEx1 As Integer = 0
    Dim sPoliza As String = ""
    Dim sAutorizado As String = ""
    Dim sAccion As String = ""

    Dim dtRptCFDI_PAGO As New dsClientes.RptCFDI_33CDataTable
    Dim dtRelCfdi As New DataTable("dtCFDIRelacionados")
    Dim dtAplicaciones As New DataTable("dtAntRelacionados")

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, not when the finalizer runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
