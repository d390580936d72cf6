' Plain stand-in for SAP Crystal Reports (CrystalDecisions.CrystalReports.Engine), not a renderer.
' Load only records the .rpt name (no .rpt file is read); the data given to SetDataSource and the
' formula texts are kept, and ExportToStream writes them as a plain text PDF (PdfSencillo), with
' the pictures (Byte() values) of each row drawn under its line.
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports CrystalDecisions.[Shared]

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Private _fileName As String = ""
        Private _definicion As New DataDefinition
        Friend Tablas As New List(Of DataTable)

        ''' <summary>The .rpt path given to Load.</summary>
        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property

        Public ReadOnly Property DataDefinition As DataDefinition
            Get
                Return _definicion
            End Get
        End Property

        ''' <summary>A new report: records the file name and forgets earlier formulas and data.</summary>
        Public Sub Load(filename As String)
            _fileName = filename
            _definicion = New DataDefinition
            Tablas = New List(Of DataTable)
        End Sub

        Public Sub SetDataSource(dataTable As DataTable)
            Tablas = New List(Of DataTable) From {dataTable}
        End Sub

        Public Sub SetDataSource(dataSet As DataSet)
            Tablas = New List(Of DataTable)(dataSet.Tables.Cast(Of DataTable)())
        End Sub

        Public Function ExportToStream(formatType As ExportFormatType) As Stream
            Dim nombre = _fileName.Split("\"c, "/"c).Last()
            If nombre.EndsWith(".rpt", StringComparison.OrdinalIgnoreCase) Then nombre = nombre.Substring(0, nombre.Length - 4)
            Dim lineas As New List(Of Object) From {nombre, ""}
            For Each f In _definicion.FormulaFields.Campos
                lineas.Add(f.Nombre & ": " & f.Text)
            Next
            For Each t In Tablas
                lineas.Add("")
                lineas.Add(String.Join("  ", t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
                For Each r As DataRow In t.Rows
                    lineas.Add(String.Join("  ", r.ItemArray.Select(Function(v) If(TypeOf v Is Byte(), "", Convert.ToString(v)))))
                    lineas.AddRange(r.ItemArray.OfType(Of Byte())())
                Next
            Next
            Return New MemoryStream(PdfSencillo.Genera(lineas))
        End Function
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    ''' <summary>Formula fields by position or name; one asked for that is not there yet is created
    ''' (there is no .rpt to list them).</summary>
    Public Class FormulaFieldDefinitions
        Friend ReadOnly Campos As New List(Of FormulaFieldDefinition)

        Default Public ReadOnly Property Item(index As Integer) As FormulaFieldDefinition
            Get
                While Campos.Count <= index
                    Campos.Add(New FormulaFieldDefinition("Formula" & Campos.Count))
                End While
                Return Campos(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(fieldName As String) As FormulaFieldDefinition
            Get
                Dim f = Campos.FirstOrDefault(Function(c) String.Equals(c.Nombre, fieldName, StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then
                    f = New FormulaFieldDefinition(fieldName)
                    Campos.Add(f)
                End If
                Return f
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinition
        Friend ReadOnly Nombre As String
        Public Property Text As String = ""

        Friend Sub New(nombre As String)
            Me.Nombre = nombre
        End Sub
    End Class
End Namespace
