' Reviews the invoices claimed under a rebate contract. The code turns the contract's date range
' into monthly periods and lists the claimed invoices, coloured by whether they have an evidence
' file. It also checks that every claimed invoice has evidence, exports the summary and detail
' grids to Excel, saves the contract's XML documents to disk and shows one tab at a time. Most
' handlers first call AsignarDatosRebate, which sets the NumeroContrato and EstatusRebate fields
' that the queries use. They then call AsignaFechasPeriodo, which fills the period combos, before
' any query that filters on the selected period.
Imports OfficeOpenXml
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Azure.Storage.Blobs


Partial Public Class frmAbcRebates
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs a selected rebate row. Rebates whose status is CAPTURA, in any letter case, are turned
    ''' away. The grid query runs before the branch combo is refilled, so the branch filter uses
    ''' whatever text the combo holds at that moment.
    ''' </summary>
    Private Sub btnFacturas_Click(sender As Object, e As EventArgs) Handles btnFacturas.Click
        If dgvRebates.Rows.Count <= 0 Then Exit Sub


        AsignarDatosRebate()

        If UCase(EstatusRebate) = "CAPTURA" Then
            MsgBox(" El Rebate no ha sido Autorizado ,no es posible revisar las facturas relacionadas", MsgBoxStyle.Information, "Informacion")
            Exit Sub
        End If


        AsignaFechasPeriodo()
        RellenarGridFacturas()
        ResetTABS(4)
        pubRellenarCboSucursales(cmbSucursales, True, Glb_TipoSucursales_Clientes)
    End Sub


    ''' <summary>
    ''' Fills dgvFacturasFirmadas with one row for each claimed invoice of the contract. An invoice
    ''' with several evidence rows appears once per row because of the outer left join. All three
    ''' parameters are always added, but the text only refers to those whose filter was appended. A
    ''' blank contract, period or branch, or the branch "TODAS", leaves that filter out.
    ''' </summary>
    Public Sub RellenarGridFacturas()
        On Error GoTo ErrorRellenarGridFacturas

        Dim sqlSTR As String = " Select  z.*, "
        sqlSTR &= " Coalesce(e.RutaArchivo,'') 'IMG', "
        sqlSTR &= " (case when len(Coalesce(e.RutaArchivo,'')) <=0 then 'NO IMG' else 'VER IMG' end) AccionIMG "
        sqlSTR &= " From ( "
        sqlSTR &= " select F.movimiento'Factura',F.folio,F.fecha,F.id_sucursal,F.id_cliente,F.nomfac, "
        ' Builds the period as the year followed by a two-digit month, so month 3 gives "03". This
        ' matches the format of the period combo items.
        sqlSTR &= " convert(nvarchar(4),year(F.fecha)) +   REPLICATE('0',2- len(convert(nvarchar(2),MONTH(F.fecha))) )  +convert(nvarchar(2),MONTH(F.fecha)) Periodo  "
        sqlSTR &= " From rbt.RbtRebateReclamado R  "
        sqlSTR &= " Join facturas F on R.Factura=F.movimiento  "
        sqlSTR &= " Where len(rtrim(R.NumeroContrato))>0 "
        If Len(Trim(NumeroContrato)) > 0 Then sqlSTR &= " and R.NumeroContrato = @NumeroContrato "
        If Len(Trim(cmbperiodofactura.Text)) > 0 Then sqlSTR &= " and R.Periodo = @Periodo "
        If cmbSucursales.Text <> "TODAS" And Trim(cmbSucursales.Text) <> "" Then sqlSTR = sqlSTR & " And F.id_sucursal = @Sucursal "
        ' With chkSinImagen checked, only claims whose FacturaFirmada is null are kept.
        If chkSinImagen.Checked = True Then
            sqlSTR &= " and R.FacturaFirmada is null "
        End If
        sqlSTR &= " group by F.movimiento , F.folio, F.fecha, F.id_sucursal, F.id_cliente, F.nomfac "
        sqlSTR &= " )Z Left Join Facturas_Evidencias e on Z.Factura = e.Movimiento  "
        sqlSTR &= " order by  id_sucursal, fecha, folio "


        Dim cmdTmp As New SqlClient.SqlCommand(sqlSTR, Glb_cnnServer)
        cmdTmp.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        cmdTmp.Parameters.AddWithValue("@Periodo", cmbperiodofactura.Text)
        cmdTmp.Parameters.AddWithValue("@Sucursal", cmbSucursales.Text)
        Dim drSetTmp As SqlClient.SqlDataReader = cmdTmp.ExecuteReader
        Dim recordCount As Integer = 0
        Cursor = Cursors.WaitCursor
        dgvFacturasFirmadas.Rows.Clear()

        If drSetTmp.HasRows Then

            While drSetTmp.Read
                ' The ten values must follow the grid's column order. The ninth is the fixed
                ' caption "Subir Factura" rather than data.
                dgvFacturasFirmadas.Rows.Add(drSetTmp("Factura"),
                                            drSetTmp("folio"),
                                            Format(drSetTmp("fecha"), "dd/MM/yyyy"),
                                            drSetTmp("id_sucursal"),
                                            drSetTmp("id_cliente"),
                                            drSetTmp("nomfac"),
                                            drSetTmp("IMG"),
                                            drSetTmp("AccionIMG"),
                                            "Subir Factura",
                                            drSetTmp("Periodo"))

                ' Rows without an evidence path show red text on WhiteSmoke. Rows with one show
                ' dark green text on white. The style is applied to the row just added, at index
                ' Count - 1.
                If Trim(drSetTmp("AccionIMG")).ToUpper = "NO IMG" Then
                    dgvFacturasFirmadas.Rows.Item(dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.BackColor = Color.WhiteSmoke
                    dgvFacturasFirmadas.Rows.Item(dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Red
                Else
                    dgvFacturasFirmadas.Rows.Item(dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                    dgvFacturasFirmadas.Rows.Item(dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkGreen
                End If
            End While
        End If
        Cursor = Cursors.Default

        drSetTmp.Close()
        drSetTmp = Nothing
        cmdTmp = Nothing

        Exit Sub
' Any failure above lands here. The cursor is restored, the reader is closed if it was opened, and
' the error text is shown. The grid keeps whatever rows were added before the failure.
ErrorRellenarGridFacturas:
        Cursor = Cursors.Default
        cmdTmp = Nothing
        If Not drSetTmp Is Nothing Then drSetTmp.Close()
        drSetTmp = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenarGridFacturas )")
    End Sub

    ''' <summary>
    ''' Loads the contract's start and end dates for the current company into fechainicioFacturas
    ''' and fechafinFacturas. If several rows match, the last one wins. With no rows the previous
    ''' dates are kept. CalcularPeriodo runs either way.
    ''' </summary>
    Public Sub AsignaFechasPeriodo()
        On Error GoTo ErrorAsignaFechasPeriodo

        Dim sqlSTR As String = "select fechainicio,fechafin from rbt.RbtRebates where NumeroContrato = @NumeroContrato and id_empresa = @IdEmpresa "
        Dim cmdTmp As New SqlClient.SqlCommand(sqlSTR, Glb_cnnServer)
        cmdTmp.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        cmdTmp.Parameters.AddWithValue("@IdEmpresa", If(Glb_Id_Empresa, ""))
        Dim drSetTmp As SqlClient.SqlDataReader = cmdTmp.ExecuteReader
        Dim recordCount As Integer = 0

        Cursor = Cursors.WaitCursor

        If drSetTmp.HasRows Then

            While drSetTmp.Read

                fechainicioFacturas = Format(drSetTmp("fechainicio"), "dd/MM/yyyy")
                fechafinFacturas = Format(drSetTmp("fechafin"), "dd/MM/yyyy")


            End While
        End If
        ' Must run after the dates are loaded, because it builds the period lists from them.
        CalcularPeriodo()
        Cursor = Cursors.Default

        drSetTmp.Close()
        drSetTmp = Nothing
        cmdTmp = Nothing

        Exit Sub
ErrorAsignaFechasPeriodo:
        Cursor = Cursors.Default
        cmdTmp = Nothing
        If Not drSetTmp Is Nothing Then drSetTmp.Close()
        drSetTmp = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( AsignaFechasPeriodo )")
    End Sub

    Public Sub CalcularPeriodo()

        ' Both combos get the same list of year-plus-month strings. Selecting the first item makes
        ' the contract's first month the default period filter for RellenarGridFacturas and
        ' ValidarFirmas.
        cmbperiodofactura.Items.Clear()
        CboPeriodoD.Items.Clear()

        ' This loop advances fechainicioFacturas itself, so the two combos can only be rebuilt
        ' after AsignaFechasPeriodo reloads the dates. The moving date starts on the first day of
        ' the start month, so every month up to and including the end month is listed. For
        ' example, a start on day 20 and an end on day 10 of the third month lists all three.
        fechainicioFacturas = New Date(fechainicioFacturas.Year, fechainicioFacturas.Month, 1)
        While fechainicioFacturas <= fechafinFacturas
            cmbperiodofactura.Items.Add(Year(fechainicioFacturas).ToString & Month(fechainicioFacturas).ToString("00"))
            CboPeriodoD.Items.Add(Year(fechainicioFacturas).ToString & Month(fechainicioFacturas).ToString("00"))
            fechainicioFacturas = fechainicioFacturas.AddMonths(1)
        End While

        If cmbperiodofactura.Items.Count > 0 Then cmbperiodofactura.SelectedIndex = 0
        If CboPeriodoD.Items.Count > 0 Then CboPeriodoD.SelectedIndex = 0
    End Sub

    Private Sub btnConsltarFacturas_Click(sender As Object, e As EventArgs) Handles btnConsltarFacturas.Click

        RellenarGridFacturas()
    End Sub

    ''' <summary>
    ''' Exports only after a Yes answer. The detail grid goes to the Detalle sheet and the summary
    ''' grid to the Resumen sheet.
    ''' </summary>
    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        If MsgBox("Deseas exportar la informacion mostrada en el Grid a Microsoft Excel", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Exportar a Excel") = MsgBoxResult.Yes Then
            Cursor = Cursors.WaitCursor
            Exporta_a_Excel(dgvResumenRebate, dgvDetalleRebates)
            Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Writes Grid2 into the new workbook's first sheet and Grid into an added sheet, then asks for
    ''' a path, saves and reopens the file in a visible Excel. The new workbook must contain a sheet
    ''' named "Hoja1", or the lookup throws and the catch below reports it.
    ''' </summary>
    Public Sub Exporta_a_Excel(ByVal Grid As DataGridView, ByVal Grid2 As DataGridView)
        Try

            Dim oBooK As Microsoft.Office.Interop.Excel.Workbook
            Dim objApp As Microsoft.Office.Interop.Excel.Application
            Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
            Dim objResumen As Microsoft.Office.Interop.Excel.Worksheet
            Dim misValue As Object = System.Reflection.Missing.Value
            Dim renglon As Integer
            objApp = New Microsoft.Office.Interop.Excel.Application
            oBooK = objApp.Workbooks.Add(misValue)
            oSheet = CType(oBooK.Sheets("Hoja1"), Microsoft.Office.Interop.Excel.Worksheet)

            Dim renglon2, col2 As Integer

            For renglon2 = 0 To Grid2.RowCount - 1
                For col2 = 0 To Grid2.ColumnCount - 1
                    ' Row 1 holds the headers. Grid cell (column c, row r) goes to Excel cell (r +
                    ' 2, c + 1) because Excel counts from 1. So the first data cell lands in A2.
                    For Columnita As Integer = 1 To Grid2.Columns.Count
                        oSheet.Cells(1, Columnita) = Grid2.Columns(Columnita - 1).HeaderText
                        oSheet.Cells(renglon2 + 2, col2 + 1) = Grid2(col2, renglon2).Value.ToString

                    Next
                Next
            Next


            ' Worksheets.Add with no arguments inserts the new sheet before the active one. That
            ' puts Resumen ahead of Detalle.
            objResumen = CType(oBooK.Worksheets.Add(), Microsoft.Office.Interop.Excel.Worksheet)

            For renglon = 0 To Grid.RowCount - 1
                For col = 0 To Grid.ColumnCount - 1
                    For Columnita As Integer = 1 To Grid.Columns.Count

                        objResumen.Cells(1, Columnita) = Grid.Columns(Columnita - 1).HeaderText

                        objResumen.Cells(renglon + 2, col + 1) = Grid(col, renglon).Value.ToString

                    Next
                Next
            Next

            oSheet.Columns.AutoFit()

            objResumen.Columns.AutoFit()
            Dim StrPartidas As Microsoft.Office.Interop.Excel.Range
            ' Only the first 15 header columns, A to O, are made bold. Any grid column past the
            ' fifteenth keeps a normal header.
            StrPartidas = oSheet.Range("A1", "O1")
            Dim StrPartidas2 As Microsoft.Office.Interop.Excel.Range
            StrPartidas2 = objResumen.Range("A1", "O1")
            StrPartidas.Columns.Font.Bold = True
            StrPartidas2.Columns.Font.Bold = True
            oSheet.Name = "Detalle"
            objResumen.Name = "Resumen"
            Dim dlgGuardar As New SaveFileDialog
            dlgGuardar.Filter = "Excel Workbook|*.xls|Excel Workbook 2011|*.xlsx"
            dlgGuardar.Title = "Save Excel File"
            dlgGuardar.FileName = "Export " & Now.ToShortDateString & ".xlsx"
            ' Cancelling closes the hidden Excel instance and releases it, so nothing is saved.
            If dlgGuardar.ShowDialog() <> DialogResult.OK Then
                objApp.Quit()
                releaseObject(objApp)
                Exit Sub
            End If
            dlgGuardar.InitialDirectory = "C:/"

            If dlgGuardar.FileName <> "" Then
                ' OpenFile creates or opens the chosen file, and the stream is closed at once.
                Dim vid As FileStream = CType(dlgGuardar.OpenFile, FileStream)
                vid.Close()
            End If


            Dim strFilePath As String = dlgGuardar.FileName

            Dim blnFileOpen As Boolean = False
            ' If the path cannot be opened for writing, for example while the file is open in
            ' Excel, the export ends here without saving, telling the user why.
            Try
                Dim fileTemp As System.IO.FileStream =
                System.IO.File.OpenWrite(strFilePath)
                fileTemp.Close()
            Catch ex As Exception
                blnFileOpen = False
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Exportar a Excel")
                objApp.Quit()
                releaseObject(objApp)
                Exit Sub
            End Try

            ' The file created above is removed, so SaveAs writes to a path with no existing file.
            If System.IO.File.Exists(strFilePath) Then
                System.IO.File.Delete(strFilePath)
            End If
            oBooK.SaveAs(strFilePath)
            ' The saved file is opened and Excel is made visible. The Excel instance stays running
            ' for the user and is not released here.
            objApp.Workbooks.Open(strFilePath)
            objApp.Visible = True


        Catch ex As Exception
            MsgBox(ex.ToString())
            GoTo COPIAR
        End Try

        Exit Sub
COPIAR:

    End Sub

    ''' <summary>
    ''' Releases the COM reference held for the Excel object. GC.Collect in the Finally block runs
    ''' whether or not the release throws.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing

        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Hands the target to Process.Start. A Win32Exception shows its message only when its
    ''' ErrorCode equals -2147467259, and other codes pass silently. Any other exception always
    ''' shows its message.
    ''' </summary>
    Public Sub AbrirEnNavegador(target As String)
        Try
            System.Diagnostics.Process.Start(target)
        Catch ex As System.ComponentModel.Win32Exception
            If ex.ErrorCode = -2147467259 Then
                MessageBox.Show(ex.Message)
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the claimed-invoice count equals the count of invoices with evidence
    ''' for the contract, and for the selected period when one is chosen. Otherwise it tells the
    ''' user how many invoices lack evidence.
    ''' </summary>
    Public Function ValidarFirmas() As Boolean
        On Error GoTo ErrorValidarFirmas
        ' Per contract and period, this counts distinct claimed invoices and those with at least
        ' one evidence row with a non-empty path. An invoice with two such files counts once.
        Dim sqlSTR As String = " Select  Count(distinct(r.Factura)) FacturasTotales,  "
        sqlSTR &= "(Select count(distinct E.Movimiento) FacturasFirmadas From Facturas_Evidencias  E "
        sqlSTR &= "Inner Join "
        sqlSTR &= "(Select RE.Factura From  rbt.RbtRebateReclamado RE "
        sqlSTR &= "			where RE.NumeroContrato = R.NumeroContrato And RE.Periodo = R.Periodo "
        sqlSTR &= "                Group by RE.Factura  ) F on E.Movimiento = F.Factura "
        sqlSTR &= "	Where Len(Coalesce(E.RutaArchivo,'')) >0) FacturasFirmadas  "
        sqlSTR &= "    From rbt.RbtRebateReclamado R "
        sqlSTR &= "Where R.NumeroContrato = @NumeroContrato "
        If Len(Trim(cmbperiodofactura.Text)) > 0 Then sqlSTR &= " And R.Periodo = @Periodo "
        sqlSTR &= "Group By R.NumeroContrato, R.Periodo "


        Dim cmdTmp As New SqlClient.SqlCommand(sqlSTR, Glb_cnnServer)
        cmdTmp.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        cmdTmp.Parameters.AddWithValue("@Periodo", cmbperiodofactura.Text)
        Dim drSetTmp As SqlClient.SqlDataReader = cmdTmp.ExecuteReader
        Dim recordCount As Integer = 0
        Cursor = Cursors.WaitCursor

        Dim FacturasTotales As Integer = 0
        Dim FacturasFirmadas As Integer = 0

        If drSetTmp.HasRows Then

            ' Without a period filter, several groups return and their counts are added up. With
            ' no rows, 0 = 0 makes the result True.
            While drSetTmp.Read
                ' Trim turns each count into text, and += converts it back to an integer for the
                ' sum.
                FacturasTotales += Trim(drSetTmp("FacturasTotales"))
                FacturasFirmadas += Trim(drSetTmp("FacturasFirmadas"))

            End While
        End If

        If FacturasTotales = FacturasFirmadas Then
            ValidarFirmas = True
        Else
            ' The difference is reused for the message. For example, 10 claimed and 7 with
            ' evidence reports 3.
            FacturasTotales = FacturasTotales - FacturasFirmadas
            ValidarFirmas = False
            MsgBox("Existen " & FacturasTotales.ToString & " Facturas sin imagen de comprobacion, Favor de verificar antes de continuar", MsgBoxStyle.Information, "Informacion")
        End If

        Cursor = Cursors.Default

        drSetTmp.Close()
        drSetTmp = Nothing
        cmdTmp = Nothing

        Exit Function
' On error the reader is closed and the message shown. The function then returns the value
' assigned so far, which is False if none was assigned.
ErrorValidarFirmas:
        Cursor = Cursors.Default
        cmdTmp = Nothing
        If Not drSetTmp Is Nothing Then drSetTmp.Close()
        drSetTmp = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Valida Datos )")
        Return ValidarFirmas
    End Function

    ''' <summary>
    ''' Shows a single tab by setting its Parent to SSTAB and detaching the others with Parent =
    ''' Nothing. 0 shows General, reloads the rebate grid and calls Acciones(1). 1 shows
    ''' Configuracion, 2 Calculo and 4 FacturasFirmadas, each after Acciones(2). 3 detaches all four
    ''' tabs. Any other value changes nothing.
    ''' </summary>
    Public Sub ResetTABS(ByVal iOpc As Integer)
        If iOpc = 0 Then

            Acciones(1)

            TabConfiguracion.Parent = Nothing
            TabCalculo.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
            TabGeneral.Parent = SSTAB

            RellenadgvRebates()

        ElseIf iOpc = 1 Then

            Acciones(2)

            TabGeneral.Parent = Nothing
            TabCalculo.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
            TabConfiguracion.Parent = SSTAB

        ElseIf iOpc = 2 Then

            Acciones(2)

            TabConfiguracion.Parent = Nothing
            TabGeneral.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
            TabCalculo.Parent = SSTAB

        ElseIf iOpc = 3 Then

            Acciones(2)

            TabConfiguracion.Parent = Nothing
            TabCalculo.Parent = Nothing
            TabGeneral.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing

        ElseIf iOpc = 4 Then

            Acciones(2)

            TabConfiguracion.Parent = Nothing
            TabCalculo.Parent = Nothing
            TabGeneral.Parent = Nothing
            TabFacturasFirmadas.Parent = SSTAB

        End If

    End Sub

    ''' <summary>
    ''' Sizes the split container and tab control from the form height. The splitter is put back to
    ''' 400 pixels on every resize, and the tab control keeps 40 pixels plus the action frame's
    ''' height free.
    ''' </summary>
    Private Sub frmAbcRebates_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        SplitContainer1.Height = Me.Height - PanelEtiquetaResumen.Height - pnlAutorizacion.Height
        SplitContainer1.SplitterDistance = 400
        SSTAB.Height = Me.Height - FrameAcciones.Height - 40
    End Sub

    ''' <summary>
    ''' Same row and status checks as the invoices button. An AUTORIZADO rebate is recalculated
    ''' before the dates, the query and the totals are refreshed, so the calculation tab shows fresh
    ''' figures.
    ''' </summary>
    Private Sub btnDetalle_Click(sender As Object, e As EventArgs) Handles btnDetalle.Click
        If dgvRebates.Rows.Count <= 0 Then Exit Sub

        AsignarDatosRebate()

        If UCase(EstatusRebate) = "CAPTURA" Then
            MsgBox(" El Rebate no ha sido Autorizado ,no es posible revisar el detalle ", MsgBoxStyle.Information, "Informacion")
            Exit Sub
        End If

        If UCase(EstatusRebate) = "AUTORIZADO" Then
            RBT_CalcularCobroRebate(NumeroContrato)
        End If

        AsignaFechasPeriodo()
        ConsultarRebateParaCobrar()
        AjustaEtiquetasTotal()
        ResetTABS(2)
    End Sub

    ''' <summary>
    ''' Reruns the query and the totals with the current filters, without the recalculation done
    ''' when the tab is opened.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ConsultarRebateParaCobrar()
        AjustaEtiquetasTotal()
    End Sub

    Private Sub gpPeriodo_Enter(sender As Object, e As EventArgs) Handles gpPeriodo.Enter

    End Sub

    ''' <summary>
    ''' The period group box can be edited only while chkPeriodo is checked.
    ''' </summary>
    Private Sub chkPeriodo_CheckedChanged(sender As Object, e As EventArgs) Handles chkPeriodo.CheckedChanged
        If chkPeriodo.Checked = True Then
            gpPeriodo.Enabled = True
        Else
            gpPeriodo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only a rebate whose status is exactly CAPTURA, compared without changing letter case, gets
    ''' past the check. After confirmation, RBT_ABC_Rebates is called with operation code 2, and the
    ''' rebate grid is reloaded when it returns True.
    ''' </summary>
    Private Sub btnEliminarRebate_Click(sender As Object, e As EventArgs) Handles btnEliminarRebate.Click

        AsignarDatosRebate()
        If EstatusRebate <> "CAPTURA" Then
            MsgBox("El  registro de Rebate: " & Trim(NumeroContrato) & " , no tiene un estatus CAPTURA imposible continuar", MsgBoxStyle.Exclamation, "Atencion")
            Exit Sub
        End If

        If MsgBox("Deseas Eliminar el registro de Rebate : " & Trim(NumeroContrato) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmar") = MsgBoxResult.No Then
            Exit Sub
        End If
        If RBT_ABC_Rebates(NumeroContrato, "", FechaInicio, FechaFin, 2, "", Nothing, Nothing) Then
            RellenadgvRebates()
        End If
    End Sub


    Private Sub btnFinalizarRebate_Click(sender As Object, e As EventArgs) Handles btnFinalizarRebate.Click

        If dgvRebates.Rows.Count <= 0 Then Exit Sub

        ' The contract is taken from the selected row, as the other buttons do.
        AsignarDatosRebate()
        If MsgBox("Deseas Finalizar el registro de Rebate : " & Trim(NumeroContrato) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmar") = MsgBoxResult.No Then
            Exit Sub
        End If
        ' Operation code 3. On success, ResetTABS(0) returns to the General tab and reloads the
        ' rebate grid.
        If RBT_ABC_Rebates(NumeroContrato, "", FechaInicio, FechaFin, 3, "", Nothing, Nothing) Then

            ResetTABS(0)
        End If

    End Sub

    ''' <summary>
    ''' Saves each XML document of the contract as Cve_Documento.xml under
    ''' Documents\Rebates\NumeroContrato, creating the folder when needed. The modal progress is
    ''' started before the query, so every exit path, including the error handler, calls
    ''' CancelarModal.
    ''' </summary>
    Private Sub BtnXML_Click(sender As Object, e As EventArgs) Handles BtnXML.Click
        If dgvFacturasFirmadas.Rows.Count <= 0 Then Exit Sub
        On Error GoTo ErrorXML

        Dim PathXML As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        PathXML = PathXML & "\Rebates\" & NumeroContrato
        MsgBox("Los Archivos se almacenaran en " & vbCr & vbCr & PathXML, MsgBoxStyle.Information, "Ruta de Descarga")
        miBackWorker.IniciarModal(2)
        Dim ds As DataSet = rbt_GetXMLRebate(NumeroContrato)
        Dim TotalRegistros As Integer = 0
        ' A contract with no XML rows closes the progress and leaves without creating the folder.
        TotalRegistros = ds.Tables(0).Rows.Count

        If TotalRegistros <= 0 Then
            miBackWorker.CancelarModal()
            Exit Sub
        End If

        If Not System.IO.Directory.Exists(PathXML) Then
            System.IO.Directory.CreateDirectory(PathXML)
        End If

        Dim strXML, strCve As String
        Dim strPath As String

        For Each Reg As DataRow In ds.Tables(0).Rows
            strXML = Convert.ToString(Reg.Item("XML"))
            strCve = CStr(Reg.Item("Cve_Documento"))
            ' Rows with empty XML text are skipped.
            If Len(strXML) > 0 Then
                strPath = PathXML & "\" & strCve & ".xml"
                If My.Computer.FileSystem.FileExists(strPath) Then

                    ' WriteAllText is called with append True. Deleting an existing file first
                    ' keeps the new text from being added after the old content.
                    My.Computer.FileSystem.DeleteFile(strPath)
                    My.Computer.FileSystem.WriteAllText(strPath, strXML, True)
                Else
                    My.Computer.FileSystem.WriteAllText(strPath, strXML, True)
                End If

            End If
        Next
        miBackWorker.CancelarModal()
        ' The reported count is every returned row, including rows skipped for empty XML.
        MsgBox("Proceso finalizado!!." + vbCr + " Se descargaron " & Str$(TotalRegistros) & " archivos " & PathXML, MsgBoxStyle.Information, "Descarga terminada")

        Exit Sub
ErrorXML:
        miBackWorker.CancelarModal()
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( BtnXML )")
    End Sub

    Private Sub dgvFacturasFirmadas_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFacturasFirmadas.CellContentClick

    End Sub
End Class
