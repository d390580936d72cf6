' Imports a rebate contract from an Excel workbook and shows the stored data of a contract picked
' in dgvRebates. On import, btnArchCargarArchivo_Click calls CargarExcel. CargarExcel opens the
' file through Excel interop, lists its sheets and calls ImportaExcel. ImportaExcel calls
' CargarRebate, which fills the contract header fields, dtRebatesDet and dtRebatesConfig.
' releaseObject then shuts Excel down, and the collected data goes to RBT_ABC_Rebates. On
' consultation, ConsultarRebate first copies the selected grid row into the shared fields
' (NumeroContrato, NombreContrato, FechaInicio, FechaFin, TipoRebate). The grid loaders then query
' Glb_cnnServer using that NumeroContrato, so it must be set before any of them runs.
' dtRebatesConfig and RowTemDetalle serve both the import and the consultation paths.
Imports Microsoft.Office.Interop
Imports EXCELL = Microsoft.Office.Interop.Excel
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SqlClient

Partial Public Class frmAbcRebates
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads the open sheet top-down as a small state machine and stops after five consecutive
    ''' blank cells in column A. A "Nombre Rebate" label switches on article reading. A "Sucursal"
    ''' label switches article reading off and branch reading on. Any error here, such as a
    ''' non-numeric quantity, is not handled locally and lands in ImportaExcel's OpenFileError
    ''' handler.
    ''' </summary>
    Private Sub CargarRebate()
        ' Both tables are cleared first, so an import never appends to rows left over from an
        ' earlier import or consultation.
        dtRebatesDet.Rows.Clear()
        dtRebatesConfig.Rows.Clear()

        Dim index = 1
        Dim i As Integer
        Dim c As String = ""
        Dim ArticuloProv As String = ""
        Dim ArticuloInt As String = ""
        Dim DescripArticulo As String = ""
        Dim cantProv As Double = 0
        Dim cantInt As Double = 0
        Dim rebateDetalle As Decimal = 0
        Dim Valida As Boolean = True
        Dim LeyendoArticulos As Boolean = False
        Dim LeyendoSucursales As Boolean = False
        Dim TemSucursal As String
        Dim TemIdCliente As String
        Dim TemNombreCliente As String


        Me.Cursor = Cursors.WaitCursor

        i = 0

        ' i counts consecutive blank column-A cells and is reset by any non-blank one. For
        ' example, if rows 20–24 are blank, the loop ends with index at 25.
        Do While i < 5
            ' Trim turns an empty cell's Nothing value into "", so empty cells count as blank
            ' here.
            If String.IsNullOrEmpty(Trim(xlWorkSheet.Cells(index, 1).Value)) Then
                i = i + 1
            Else
                i = 0
                c = Trim(xlWorkSheet.Cells(index, 1).Value.ToString())
                ' Valida makes only the first "Nombre Rebate" label take effect. A repeated label
                ' is then treated like any other row.
                If c = "Nombre Rebate" And Valida = True Then

                    ' The header values sit on the row under the label. The rest of this pass,
                    ' including the article check below, works on that row.
                    index = index + 1

                    NumeroContrato = Trim(xlWorkSheet.Cells(index, 2).Value.ToString())
                    NombreContrato = Trim(xlWorkSheet.Cells(index, 1).Value.ToString())
                    FechaInicio = Trim(xlWorkSheet.Cells(index, 3).Value.ToString())
                    FechaFin = Trim(xlWorkSheet.Cells(index, 4).Value.ToString())
                    TipoRebate = Trim(xlWorkSheet.Cells(index, 5).Value.ToString())
                    LeyendoArticulos = True
                    Valida = False

                End If

                ' While in article mode, a row counts as an article only when column D is numeric.
                ' Other rows, such as column-title rows, are skipped without error.
                If IsNumeric(xlWorkSheet.Cells(index, 4).Value) And LeyendoArticulos = True Then

                    ArticuloProv = Trim(xlWorkSheet.Cells(index, 1).Value.ToString())
                    ArticuloInt = Trim(xlWorkSheet.Cells(index, 2).Value.ToString())
                    DescripArticulo = Trim(xlWorkSheet.Cells(index, 3).Value.ToString())
                    cantProv = Trim(xlWorkSheet.Cells(index, 4).Value.ToString())
                    cantInt = Trim(xlWorkSheet.Cells(index, 5).Value.ToString())
                    rebateDetalle = Trim(xlWorkSheet.Cells(index, 6).Value.ToString())

                    ' RowTemDetalle is a shared form field reused for rows of both tables. Each
                    ' row is added right after it is filled.
                    RowTemDetalle = dtRebatesDet.NewRow()
                    RowTemDetalle("Articulo_Proveedor") = ArticuloProv
                    RowTemDetalle("Articulo_Interno") = ArticuloInt
                    RowTemDetalle("Descripcion") = DescripArticulo
                    RowTemDetalle("Cantidad_Proveedor") = cantProv
                    RowTemDetalle("Cantidad_Interno") = cantInt
                    RowTemDetalle("Rebate") = rebateDetalle

                    dtRebatesDet.Rows.Add(RowTemDetalle)

                End If

                ' c still holds the column-A text read before any index change in this pass. That
                ' label row, however, is checked against column D before the mode switches.
                If c = "Sucursal" Then
                    LeyendoArticulos = False
                    LeyendoSucursales = True
                    ' Steps onto the first branch row under the label, so the block below reads it
                    ' in this same pass.
                    index = index + 1
                End If

                ' LeyendoSucursales is never turned off. Every later row with text in column A
                ' becomes a configuration row until the five-blank stop.
                If LeyendoSucursales = True Then
                    TemSucursal = Trim(xlWorkSheet.Cells(index, 1).Value.ToString())
                    TemIdCliente = Trim(xlWorkSheet.Cells(index, 2).Value.ToString())
                    TemNombreCliente = Trim(xlWorkSheet.Cells(index, 3).Value.ToString())

                    RowTemDetalle = dtRebatesConfig.NewRow()
                    RowTemDetalle("Id_Sucursal") = TemSucursal
                    RowTemDetalle("Id_cliente") = TemIdCliente
                    RowTemDetalle("Nombre") = TemNombreCliente

                    dtRebatesConfig.Rows.Add(RowTemDetalle)
                End If


            End If

            index = index + 1
        Loop

        ' The cursor is restored here only on a normal finish. After an error, ImportaExcel's
        ' handler restores it.
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns False only when opening the sheet or reading it raises an error. In that case the
    ''' message has already been shown here, and the caller releases Excel and stops.
    ''' </summary>
    Private Function ImportaExcel() As Boolean
        ' The handler also catches errors raised inside CargarRebate, because that method has no
        ' handler of its own.
        On Error GoTo OpenFileError
        ImportaExcel = True

        'Abre la hoja
        xlWorkSheet = xlWorkBook.Worksheets(CboNombreHoja.Text)

        'Se posiciona en la Hoja
        xlWorkSheet.Select()

        'Lee los articulos de la hoja de Excel
        CargarRebate()

        'Verifica si se limpio todo
        If Not xlWorkBook Is Nothing Then
            ' On success Excel is released here. xlWorkBook is then Nothing, so the same check in
            ' CargarExcel skips a second release.
            releaseObject()
        End If
        Exit Function

OpenFileError:
        ImportaExcel = False
        Me.Cursor = Cursors.Default
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Error al leer el Archivo")

    End Function

    ''' <summary>
    ''' Closes the workbook without saving and quits Excel. It then releases the sheet, book and
    ''' application COM objects and sets the three fields to Nothing, so later "Is Nothing" checks
    ''' skip them. If any step throws, for instance when xlWorkBook is already Nothing, the Catch
    ''' still clears all three fields.
    ''' </summary>
    Private Sub releaseObject()
        Try
            xlWorkBook.Close(False)
            XlApp.Quit()

            If Not xlWorkSheet Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet)
            End If

            If Not xlWorkBook Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)
            End If

            If Not XlApp Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(XlApp)
            End If

            xlWorkBook = Nothing
            XlApp = Nothing
            xlWorkSheet = Nothing
        Catch ex As Exception
            xlWorkBook = Nothing
            XlApp = Nothing
            xlWorkSheet = Nothing
        Finally
            ' Collecting after the releases lets the runtime wrappers be finalized, so the Excel
            ' process can end.
            GC.Collect()
        End Try
    End Sub

    Private Sub btnArchCargarArchivo_Click(sender As Object, e As EventArgs) Handles btnArchCargarArchivo.Click
        ' Errors from CargarExcel outside ImportaExcel are shown here, with the error number as
        ' the title.
        On Error GoTo ErrorImportar
        CargarExcel()
        Exit Sub
ErrorImportar:
        MsgBox(Err.Description, MsgBoxStyle.Critical, Err.Number)
    End Sub

    ''' <summary>
    ''' Excel is started before the dialog, so each exit path below has to quit or release it.
    ''' </summary>
    Sub CargarExcel()
        Dim RutaArchivo As String = ""

        XlApp = New Microsoft.Office.Interop.Excel.Application
        Dialogo.Title = "Selecciona Archivo .xlsx Para Importar al Servidor "
        Dialogo.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dialogo.ValidateNames = True
        Dialogo.CheckFileExists = True
        Dialogo.CheckPathExists = True
        Dialogo.DefaultExt = ".xlsx"
        ' Clearing FileName means a cancelled dialog leaves it "". The return value of ShowDialog
        ' is not checked, so an empty name is what marks a cancel.
        Dialogo.FileName = ""
        Dialogo.DefaultExt = ".xlsx"
        Dialogo.Filter = "File Excel 2007-2013 |*.xlsx|File Excel 2000-2003 |*.xls"

        Dialogo.ShowDialog()

        If Dialogo.FileName <> "" Then
            RutaArchivo = Trim(Dialogo.FileName)
        End If

        'Valida si el archivo que solicita realmente si existe
        If System.IO.File.Exists(RutaArchivo) = False Then
            RutaArchivo = ""
            XlApp.Quit()
            Exit Sub
        End If

        ' The arguments are Filename, UpdateLinks = False and ReadOnly = False.
        xlWorkBook = XlApp.Workbooks.Open(Trim(RutaArchivo), False, False)
        XlApp.ScreenUpdating = False

        'Carga todas las hojas que tenga el libro
        Control = 0
        ' The combo is rebuilt for each file, and Control becomes 1 as soon as one sheet name is
        ' added.
        CboNombreHoja.Items.Clear()
        For Each xlsheet As Object In xlWorkBook.Sheets
            CboNombreHoja.Items.Add(xlsheet.name)
            Control = 1
        Next

        'Se posiciona en la primera hoja del libro
        CboNombreHoja.SelectedIndex = 0

        If Control = 0 Then
            MsgBox("La hoja especificada : " + Trim(NombreHoja) + " no existe en el Archivo de Excel")
            Exit Sub
        End If

        ' On False the error has already been shown. Only the Excel cleanup remains.
        If ImportaExcel() = False Then
            releaseObject()
            Exit Sub
        End If

        'Verifica que la variable de xlWorkBook no este vacio para poder limpiarlo
        If Not xlWorkBook Is Nothing Then
            releaseObject()
        End If

        ' The header fields and both tables filled by CargarRebate are passed on. The rebates grid
        ' is reloaded only when the call returns True.
        If RBT_ABC_Rebates(NumeroContrato, NombreContrato, FechaInicio, FechaFin, 1, TipoRebate, dtRebatesDet, dtRebatesConfig) = True Then
            RellenadgvRebates()
        End If

    End Sub


    ''' <summary>
    ''' AsignarDatosRebate must run first, because the labels and every grid query below use the
    ''' fields it sets. If dgvRebates is empty, it only shows a message, and the rest runs with
    ''' whatever the fields held before.
    ''' </summary>
    Public Sub ConsultarRebate()

        AsignarDatosRebate()

        lblArtNumeroContrato.Text = NumeroContrato
        lblArtNombreContrato.Text = NombreContrato
        lblArtTipoRebate.Text = TipoRebate
        lblVigenciaInicio.Text = "De " & FechaInicio
        lblVigenciaFin.Text = "A " & FechaFin

        RellenadgvRebateDetalle()
        RellenarGridConfiguracionRebate()
        RellenarGridAutorizacion()
        AjustaEtiquetasConsultaRebate()
        ResetTABS(1)
    End Sub
    ''' <summary>
    ''' Opc = 1 enables the main actions and shows Salir. Any other value disables them and shows
    ''' Regresar instead.
    ''' </summary>
    Public Sub Acciones(Opc As Integer)
        If Opc = 1 Then
            btnArchCargarArchivo.Enabled = True
            btnEliminarRebate.Enabled = True
            btnConsultarArticulos.Enabled = True
            btnDetalle.Enabled = True
            btnFacturas.Enabled = True
            btnRegresar.Visible = False
            btnSalir.Visible = True

        Else
            btnArchCargarArchivo.Enabled = False
            btnEliminarRebate.Enabled = False
            btnConsultarArticulos.Enabled = False
            btnDetalle.Enabled = False
            btnFacturas.Enabled = False
            btnRegresar.Visible = True
            btnSalir.Visible = False
        End If
    End Sub


    Public Sub AsignarDatosRebate()
        'Valida si hay registros para editar
        If dgvRebates.Rows.Count < 1 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", vbInformation + vbOKOnly, "Celda Invalida")
        Else


            ' Each value is taken from the row holding the current cell, not from a row passed in.
            NumeroContrato = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColRNumContrato").Value.ToString()
            NombreContrato = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColRNomContrato").Value.ToString()
            TipoRebate = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColRTipoRebate").Value.ToString()
            FechaInicio = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColRFechaInicio").Value.ToString()
            FechaFin = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColRFechaFin").Value.ToString()
            EstatusRebate = dgvRebates.Rows(dgvRebates.CurrentCell.RowIndex).Cells("ColEstatus").Value.ToString()
        End If
    End Sub


    Public Sub AjustaEtiquetasConsultaRebate()
        Dim Tam As Integer
        Tam = Me.Width
        ' "/" divides as floating point and the result is rounded into the Integer. For example, a
        ' width of 1022 gives 1002 / 4 = 250.5, which rounds to the even value 250. Only three
        ' panels are sized with this quarter width.
        Tam = ((Tam - 20) / 4)

        panelNumcontrato.Width = Tam
        PanelNomcontrato.Width = Tam
        PanelTPRebate.Width = Tam

    End Sub


    Private Sub btnConsultarArticulos_Click(sender As Object, e As EventArgs) Handles btnConsultarArticulos.Click

        If Not dgvRebates.Rows.Count > 0 Then Exit Sub

        ConsultarRebate()
    End Sub

    ''' <summary>
    ''' Lists the rebate application lines that still have a quantity remaining for NumeroContrato.
    ''' Rows are added to dgvResumenRebate directly rather than through a bound table. The command
    ''' runs on Glb_cnnServer as it is, so that connection has to be open already.
    ''' </summary>
    Private Sub RellenaAplicaRebate()

        On Error GoTo ErrFound
        Dim sSql As String = ""
        sSql = EstableceSqlAplicaRebate()

        Dim command As SqlCommand
        Dim dr As SqlDataReader

        command = New SqlCommand(sSql, Glb_cnnServer)
        ' Passing "" instead of Nothing keeps the parameter supplied. SqlClient does not send a
        ' parameter whose value is Nothing.
        command.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        dr = command.ExecuteReader()

        Dim Contador As Integer = 0

        Me.Cursor = Cursors.WaitCursor

        dgvResumenRebate.Rows.Clear()

        If dr.HasRows Then
            Do While dr.Read

                ' Every value is trimmed to text, and the date is shown as dd/MM/yyyy.
                dgvResumenRebate.Rows.Add(Trim(dr("id_sucursal")), Trim(dr("movimiento")), Trim(dr("folio")), Format(dr("fecha"), "dd/MM/yyyy"), Trim(dr("Cliente")), Trim(dr("articulo")),
                                          Trim(dr("Descripcion")), Trim(dr("CantidadFactura")), Trim(dr("CantidadAplica")), Trim(dr("CantidadRestante")))

            Loop
        End If

        Me.Cursor = Cursors.Default
        dr.Close()

        dr = Nothing
        command = Nothing

        Exit Sub

ErrFound:
        Me.Cursor = Cursors.Default
        command = Nothing
        ' dr may be Nothing if the error came from building or executing the command, hence the
        ' check before Close.
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenaAplicaRebate )")
    End Sub

    Private Function EstableceSqlAplicaRebate() As String

        Dim sSql As String = ""

        ' Both scalar subqueries must return at most one row per line, or SQL Server raises an
        ' error and the handler above shows it.
        sSql = " Select F.id_sucursal,F.movimiento,F.folio,F.fecha,(Select nombre from Clientes C where C.id_cliente=F.id_cliente )'Cliente' "
        sSql = sSql & " ,Ar.articulo,(select  Descripcion from rbt.RebatesDet Rd where Rd.articulo=Ar.articulo and Rd.NumeroContrato=Ar.NumeroContrato )'Descripcion' ,Ar.CantidadFactura,Ar.CantidadAplica,Ar.CantidadRestante "
        sSql = sSql & " From rbt.rbtAplicaRebate Ar "
        sSql = sSql & " Join facturas  F on Ar.Factura=F.movimiento "
        ' Lines with CantidadRestante = 0 are excluded, so fully applied invoice lines are not
        ' listed.
        sSql = sSql & " Where Ar.NumeroContrato = @NumeroContrato and ar.CantidadRestante<>0 "
        sSql = sSql & "  order by F.id_sucursal,F.movimiento,F.folio,Ar.articulo "
        Return sSql

    End Function


    Private Sub dgvRebates_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)

    End Sub


    Public Sub AjustaEtiquetasTotal()
        Dim Tam As Integer
        ' Same quarter split as AjustaEtiquetasConsultaRebate, but based on PanelTotales and
        ' applied to four panels.
        Tam = PanelTotales.Width
        Tam = ((Tam - 20) / 4)

        PanelTotNum.Width = Tam
        PanelTotImporte.Width = Tam
        PanelTotIVA.Width = Tam
        PanelTotRbt.Width = Tam

    End Sub

    ''' <summary>
    ''' Replaces the rows of dtRebatesConfig with the stored configuration of NumeroContrato and
    ''' binds the table to the grid. This is the same table CargarRebate fills, so an import clears
    ''' whatever a consultation loaded.
    ''' </summary>
    Public Sub RellenarGridConfiguracionRebate()
        On Error GoTo ErrFound
        Dim sSql As String = ""
        sSql = EstableceSqlConfiguracionRebate()

        Dim command As SqlCommand
        Dim dr As SqlDataReader

        command = New SqlCommand(sSql, Glb_cnnServer)
        command.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        dr = command.ExecuteReader()

        dtRebatesConfig.Rows.Clear()

        Me.Cursor = Cursors.WaitCursor

        If dr.HasRows Then
            Do While dr.Read

                RowTemDetalle = dtRebatesConfig.NewRow()
                ' The columns are read by name, so the "select *" result must contain Id_Sucursal,
                ' Id_cliente and Nombre.
                RowTemDetalle("Id_Sucursal") = Trim(dr("Id_Sucursal"))
                RowTemDetalle("Id_cliente") = Trim(dr("Id_cliente"))
                RowTemDetalle("Nombre") = Trim(dr("Nombre"))

                dtRebatesConfig.Rows.Add(RowTemDetalle)


            Loop
        End If

        Me.Cursor = Cursors.Default
        dgvConfiguracionRebate.DataSource = dtRebatesConfig

        dr.Close()

        dr = Nothing
        command = Nothing

        Exit Sub

ErrFound:
        Me.Cursor = Cursors.Default
        command = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenarGridConfiguracionRebate )")
    End Sub

    ''' <summary>
    ''' Reloads the authorization history of NumeroContrato into dgvAutorizaciones.
    ''' BtnAutorizar_Click calls it again after each authorization.
    ''' </summary>
    Public Sub RellenarGridAutorizacion()
        On Error GoTo ErrFound
        Dim sSql As String = ""
        sSql = EstableceSqlAutorizacionRebate()

        Dim command As SqlCommand
        Dim dr As SqlDataReader

        command = New SqlCommand(sSql, Glb_cnnServer)
        command.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        dr = command.ExecuteReader()

        dgvAutorizaciones.Rows.Clear()

        Me.Cursor = Cursors.WaitCursor

        If dr.HasRows Then
            Do While dr.Read


                dgvAutorizaciones.Rows.Add(Trim(dr("UsuarioAutoriza")), Trim(dr("autoriza")), Format(dr("FechaSolcitud"), "dd/MM/yyyy"), Trim(dr("EstatusAutorizacion")))

            Loop
        End If

        Me.Cursor = Cursors.Default
        dr.Close()

        dr = Nothing
        command = Nothing

        Exit Sub

ErrFound:
        Me.Cursor = Cursors.Default
        command = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenarGridConfiguracionRebate )")
    End Sub

    Private Function EstableceSqlAutorizacionRebate() As String

        Dim sSql As String = ""

        sSql = "select UsuarioAutoriza,autoriza ,FechaSolcitud,EstatusAutorizacion from rbt.RbtAutorizacionesRebate "
        sSql = sSql & " where NumeroContrato= @NumeroContrato"
        Return sSql

    End Function

    Private Function EstableceSqlConfiguracionRebate() As String

        Dim sSql As String = ""

        sSql = "select * from rbt.rbtConfiguracionRebate where NumeroContrato = @NumeroContrato"
        Return sSql

    End Function


    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    ''' <summary>
    ''' No parameter is added here; the command runs the text exactly as EstableceSqlDetalle returns
    ''' it.
    ''' </summary>
    Public Sub RellenadgvRebateDetalle()
        On Error GoTo ErrFound
        Dim sSql As String = ""
        sSql = EstableceSqlDetalle()

        Dim command As SqlCommand
        Dim dr As SqlDataReader

        command = New SqlCommand(sSql, Glb_cnnServer)
        dr = command.ExecuteReader()

        Dim Contador As Integer = 0

        Me.Cursor = Cursors.WaitCursor

        dgvRebateArticulos.Rows.Clear()

        If dr.HasRows Then
            Do While dr.Read

                dgvRebateArticulos.Rows.Add(Trim(dr("articulo_proveedor")), Trim(dr("descripcion")), Trim(dr("unidad_proveedor")), Trim(dr("cantidad_proveedor")),
                                            Trim(dr("articulo_interno")), Trim(dr("unidad_interno")), Trim(dr("cantidad_interno")), Trim(dr("rebate")))

            Loop
        End If

        Me.Cursor = Cursors.Default
        dr.Close()

        dr = Nothing
        command = Nothing

        Exit Sub

ErrFound:
        Me.Cursor = Cursors.Default
        command = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenadgvRebates )")
    End Sub


    Private Sub btnConsultaRebateCobrado_Click(sender As Object, e As EventArgs)
        ConsultarRebateParaCobrar()
    End Sub

    ''' <summary>
    ''' Table 0, row 0 of the returned set holds the totals, while tables 1 and 2 are bound to the
    ''' summary and detail grids. Each total goes through ToString and an implicit conversion to
    ''' Double, and is then shown with N2. For example, 1234.5 shows as "$ 1,234.50" under an en-US
    ''' culture. There is no handler here, so an empty table 0 raises an error to the caller.
    ''' </summary>
    Public Sub ConsultarRebateParaCobrar()

        Dim ds As DataSet = RBT_VerDetalle(NumeroContrato)
        Dim Importe As Double = 0 'subtotal
        Dim iva As Double = 0
        Dim Total As Double = 0

        Importe = ds.Tables(0).Rows.Item(0).Item("Importe").ToString
        iva = ds.Tables(0).Rows.Item(0).Item("Iva").ToString
        Total = ds.Tables(0).Rows.Item(0).Item("Total").ToString

        lblTotImporteRebate.Text = "$ " & Importe.ToString("N2")
        lblTotIvaRebate.Text = "$ " & iva.ToString("N2")
        lblTotTotalRebate.Text = "$ " & Total.ToString("N2")

        dtRebatesReclamoResumen = ds.Tables(1)
        dgvResumenRebate.DataSource = dtRebatesReclamoResumen

        dtRebatesReclamoDetalle = ds.Tables(2)
        dgvDetalleRebates.DataSource = dtRebatesReclamoDetalle

        lblTotRebate.Text = NombreContrato & " " & NumeroContrato


    End Sub

    Private Sub BtnAutorizar_Click(sender As Object, e As EventArgs) Handles BtnAutorizar.Click


        ' The rebate is authorized only when the user holds AUTORIZAR_REBATE, and the grid is then
        ' reloaded to show the new entry.
        If ChecaPermisoDeUsuario(Glb_Usuario, "AUTORIZAR_REBATE") Then
            Call RBT_Autoriza_Rebates(NumeroContrato)
            Call RellenarGridAutorizacion()
        Else
            MsgBox("El Usuario " & Glb_Usuario & " No puede autorizar Rebates. ", vbCritical + vbOKOnly, "Error Autorizacion.")
        End If
    End Sub

    Private Sub dgvRebates_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRebates.CellDoubleClick

        On Error GoTo ErrHnd
        Dim ln As Integer = e.RowIndex

        ' A RowIndex of -1 means the column header was double-clicked.
        If ln < 0 Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ' NumeroContrato changes on any cell, but the data is reloaded only for a double-click in
        ' the contract-number column. ConsultarRebate then reads the other fields from the current
        ' cell's row.
        NumeroContrato = dgvRebates.Rows(ln).Cells("ColRNumContrato").Value
        If dgvRebates.CurrentCell.RowIndex <= dgvRebates.Rows.Count - 1 And dgvRebates.Rows.Count >= 1 Then
            If dgvRebates.Columns(e.ColumnIndex).Name.Trim = "ColRNumContrato" Then
                Call ConsultarRebate()

            End If

        End If

        Me.Cursor = Cursors.Default

        Exit Sub
ErrHnd:
        MsgBox(Err.Description, vbCritical + vbOKOnly, "Error " & Err.Number.ToString)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnFinalizarConsulta_Click(sender As Object, e As EventArgs)
        ResetTABS(0)
    End Sub

    ''' <summary>
    ''' Goes back with ResetTABS(0). ConsultarRebate opens its view with ResetTABS(1).
    ''' </summary>
    Private Sub btnRegresarDeTotal_Click(sender As Object, e As EventArgs) Handles btnRegresar.Click
        ResetTABS(0)
    End Sub

    Private Sub btnRegresarDeNotas_Click(sender As Object, e As EventArgs)
        ResetTABS(0)
    End Sub


End Class
