' Backs a rebate contract form: it turns a contract's date range into monthly period lists, checks
' that every claimed invoice has a proof image, stores and shows invoice images, imports a credit
' note XML through a stored procedure and exports two grids to an Excel workbook. The detail
' button drives the main path: AsignarDatosRebate loads the selected row, an authorized rebate is
' recalculated, AsignaFechasPeriodo fills the period combos through CalcularPeriodo, and
' ResetTABS(2) shows the calculation tab. Form-level fields such as NumeroContrato, EstatusRebate,
' rebate, fechainicioFacturas and fechafinFacturas carry state between these steps, and all
' queries run on the shared Glb_cnnServer connection. The database helpers report errors in a
' message box instead of raising them, so their callers carry on after a failure.
Imports Microsoft.Office.Interop
Imports System.IO


Partial Public Class frmPolizasRebates
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the contract's start and end dates for the current company and rebuilds both period
    ''' combos from them. If several rows match, the last row read wins. If none match, the date
    ''' fields keep their earlier values and the combos are still rebuilt from them.
    ''' </summary>
    Sub AsignaFechasPeriodo()
        ' Any error jumps to Error_Datos, which restores the cursor, closes the reader if one was
        ' opened and shows the error text.
        On Error GoTo Error_Datos

        Dim Sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim Existe As Integer

        Sql = "select fechainicio,fechafin from rbt.RbtRebates where NumeroContrato=@NumeroContrato and id_empresa =@Id_Empresa"
        cmd = New SqlClient.SqlCommand(Sql, Glb_cnnServer)
        ' A null contract number or company becomes empty text, so the query then matches no rows.
        cmd.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        cmd.Parameters.AddWithValue("@Id_Empresa", If(Glb_Id_Empresa, ""))
        dr = cmd.ExecuteReader()
        Existe = 0

        Cursor = Cursors.WaitCursor
        If dr.HasRows Then
            While dr.Read
                ' Format keeps only the day, month and year, so any time of day in the stored
                ' dates is dropped before the periods are built.
                fechainicioFacturas = Format(dr("fechainicio"), "dd/MM/yyyy")
                fechafinFacturas = Format(dr("fechafin"), "dd/MM/yyyy")
            End While
        End If
        ' Runs whether or not a row was found, so the combos are always cleared and refilled.
        CalcularPeriodo()

        Cursor = Cursors.Default
        ' The reader has to be closed before another command runs on Glb_cnnServer, because an
        ' ADO.NET connection holds one open reader at a time unless it is set up for more.
        dr.Close()
        dr = Nothing
        cmd = Nothing
        Exit Sub

Error_Datos:
        Cursor = Cursors.Default
        cmd = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( AsignaFechasPeriodo )")
    End Sub
    ''' <summary>
    ''' Lists every month from fechainicioFacturas to fechafinFacturas as yyyyMM text, in both
    ''' period combos. It moves fechainicioFacturas forward as it goes, so a second call without
    ''' reloading the dates gives empty lists. Months are compared, not days: 15/11/2023 to
    ''' 10/02/2024 gives 202311, 202312, 202401 and 202402. If the start month is after the end
    ''' month, both lists stay empty and nothing is selected.
    ''' </summary>
    Sub CalcularPeriodo()

        Dim dfechaarmadaCB As String
        cmbperiodofactura.Items.Clear()
        CboPeriodoD.Items.Clear()
        dfechaarmadaCB = ""

        ' Both sides are six-digit yyyyMM text, so text order matches month order and the day of
        ' the month plays no part.
        While Not Format(fechainicioFacturas, "yyyyMM") > Format(fechafinFacturas, "yyyyMM")
            ' The month is padded to two digits: year 2024 and month 2 give 202402, matching the
            ' yyyyMM text used in the loop test.
            dfechaarmadaCB = (Year(fechainicioFacturas).ToString & Month(fechainicioFacturas).ToString("00"))
            cmbperiodofactura.Items.Add(dfechaarmadaCB)
            CboPeriodoD.Items.Add(dfechaarmadaCB)
            fechainicioFacturas = fechainicioFacturas.AddMonths(1)
        End While

        ' Index 0 is the earliest month, because months are added in rising order.
        If cmbperiodofactura.Items.Count > 0 Then
            cmbperiodofactura.SelectedIndex = 0
        End If

        If CboPeriodoD.Items.Count > 0 Then
            CboPeriodoD.SelectedIndex = 0
        End If

    End Sub

    Private Sub btnConsltarFacturas_Click(sender As Object, e As EventArgs) Handles btnConsltarFacturas.Click
        ' Only reloads the signed-invoice grid, using whatever contract and period the form
        ' currently holds.
        RellenarGridFacturas()
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        If MsgBox("Deseas exportar la informacion mostrada en el Grid a Microsoft Excel", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Exportar a Excel") = MsgBoxResult.Yes Then
            ' The wait cursor stays on for the whole export, including while the save dialog is
            ' open.
            Cursor = Cursors.WaitCursor
            Exporta_a_Excel(dgvResumenRebate, dgvDetalleRebates)
            Cursor = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Builds a new workbook with Grid2 on the sheet later named Detalle and Grid on an added sheet
    ''' later named Resumen. It then asks for a path, saves there, reopens the file and leaves Excel
    ''' visible. The button passes dgvResumenRebate as Grid and dgvDetalleRebates as Grid2.
    ''' </summary>
    Sub Exporta_a_Excel(ByVal Grid As DataGridView, ByVal Grid2 As DataGridView)
        Dim oExcel As Excel.Application
        Dim oBook As Excel.Workbook
        Dim oSheet1, oSheet2 As Excel.Worksheet
        Dim oMissing As Object

        Try

            'Guarda con el objeto hoja en un rango de celdas donde se continua con el siguiente row del DataGrid
            'Esto se repite hasta que recorre todo el DataGrid
            oMissing = System.Reflection.Missing.Value

            'Inicia los objetos para exportar a Excel e iniciar la primera hoja
            oExcel = New Excel.Application 'Dimensiona objeto  
            oBook = oExcel.Workbooks.Add(oMissing) 'Dimensiona Libro de Excel  
            ' The first sheet is looked up by the name Hoja1. If the new workbook has no sheet
            ' with that name, the lookup throws and the outer Catch shows the error.
            oSheet1 = CType(oBook.Sheets("Hoja1"), Excel.Worksheet)

            Dim i As Integer
            Dim j As Integer

            'Agrega los valores del grid2 en la nueva hoja   
            For i = 0 To Grid2.RowCount - 1
                For j = 0 To Grid2.ColumnCount - 1
                    For k As Integer = 1 To Grid2.Columns.Count
                        oSheet1.Cells(1, k) = Grid2.Columns(k - 1).HeaderText
                        ' Row 1 holds the header text and data starts at row 2. Grid row i, column
                        ' j goes to cell (i + 2, j + 1), so the first cell of the first row lands
                        ' in A2. A cell whose Value is Nothing throws here and ends the export
                        ' through the Catch.
                        oSheet1.Cells(i + 2, j + 1) = Grid2(j, i).Value.ToString()
                    Next
                Next
            Next

            'Agregar hoja 2
            oSheet2 = CType(oBook.Worksheets.Add(), Excel.Worksheet)

            'Agrega los valores del grid en la nueva hoja   
            For i = 0 To Grid.RowCount - 1
                For j = 0 To Grid.ColumnCount - 1
                    For k As Integer = 1 To Grid.Columns.Count
                        oSheet2.Cells(1, k) = Grid.Columns(k - 1).HeaderText
                        ' Uses the same layout as the Detalle sheet: headers in row 1 and grid row
                        ' i, column j in cell (i + 2, j + 1).
                        oSheet2.Cells(i + 2, j + 1) = Grid(j, i).Value.ToString()
                    Next
                Next
            Next

            'Agregar formato a la hoja
            oSheet1.Columns.AutoFit()
            oSheet2.Columns.AutoFit()
            ' Only the headers in columns A to O are made bold. Header cells beyond the fifteenth
            ' column keep the normal font.
            Dim format1 As Excel.Range = oSheet1.Range("A1", "O1")
            Dim format2 As Excel.Range = oSheet2.Range("A1", "O1")
            format1.Columns.Font.Bold = True
            format2.Columns.Font.Bold = True

            'Renombra la hoja
            oSheet1.Name = "Detalle"
            oSheet2.Name = "Resumen"

            Dim sfd As New SaveFileDialog
            Dim fs As FileStream
            sfd.Filter = "Excel Workbook|*.xls|Excel Workbook 2011|*.xlsx"
            sfd.Title = "Save Excel File"
            ' The suggested name carries the current date in the user's short date format.
            sfd.FileName = "Export " & Now.ToShortDateString & ".xlsx"
            ' If the dialog is cancelled, Excel is closed and nothing is written.
            If sfd.ShowDialog() <> DialogResult.OK Then
                oExcel.Quit()
                Return
            End If
            sfd.InitialDirectory = "C:/"
            If sfd.FileName <> "" Then
                ' Opening the chosen file through the dialog and closing it at once creates the
                ' file if it does not exist yet.
                fs = sfd.OpenFile()
                fs.Close()
            End If

            Dim strPath As String = sfd.FileName
            Dim isFileOpen As Boolean = False
            Dim ms As FileStream
            ' Checks that the path can be opened for writing. If it cannot, for example because
            ' another program holds the file open, the export returns without any message.
            Try
                ms = File.OpenWrite(strPath)
                ms.Close()
            Catch ex As System.Exception
                isFileOpen = False
                Return
            End Try

            'Elimina archivos que tengan el mismo nombre
            If File.Exists(strPath) = True Then
                ' The file from the checks above is deleted, so SaveAs writes a new file instead
                ' of meeting an existing one.
                File.Delete(strPath)
            End If

            oBook.SaveAs(strPath,
                oMissing, oMissing, oMissing, oMissing, oMissing,
                Excel.XlSaveAsAccessMode.xlNoChange,
                oMissing, oMissing, oMissing, oMissing, oMissing)
            ' The saved file is opened again in the same Excel instance before Excel is made
            ' visible to the user.
            oExcel.Workbooks.Open(strPath,
                oMissing, oMissing, oMissing, oMissing, oMissing,
                oMissing, oMissing, oMissing, oMissing, oMissing,
                oMissing, oMissing, oMissing, oMissing)

            ' Muestra el libro de Excel  
            oExcel.Visible = True

        Catch ex As Exception
            ' Any failure shows the full exception text, including the stack trace.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Releases a COM reference and then forces a garbage collection, and errors from the release
    ''' are swallowed. Setting obj to Nothing only clears the local ByVal copy, not the caller's
    ''' variable.
    ''' </summary>
    Private Sub releaseobject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            System.GC.Collect()
        End Try
    End Sub
    Private Sub dgvFacturasFirmadas_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFacturasFirmadas.CellClick
        Dim iRow As Integer
        iRow = e.RowIndex
        ' Clicks on a header come with a negative row or column index and are ignored.
        If Not (iRow >= 0 And e.ColumnIndex >= 0) Then
            Exit Sub
        End If
        Cursor = Cursors.WaitCursor
        ' The upload column lets the user pick a picture, shows it stretched in imgFactura, and
        ' stores the bytes that VOficina.DameFoto returns for that picture box against the rebate
        ' field, the row's invoice and its period. The grid is then reloaded so the row shows its
        ' new state.
        If dgvFacturasFirmadas.Columns(e.ColumnIndex).Name.Trim() = "ColSubirImg" Then
            Dim OBJ_OPEN As New OpenFileDialog
            OBJ_OPEN.Filter = "Imagen |*.jpg;*.jpeg;*.png;" 'il arquivo de img que sera buscado o abierto
            If OBJ_OPEN.ShowDialog = DialogResult.OK Then
                ' Image.FromFile keeps the source file locked for as long as the image is in use.
                imgFactura.Image = Image.FromFile(OBJ_OPEN.FileName)
                imgFactura.SizeMode = PictureBoxSizeMode.StretchImage
                Dim miNumeroContrato As String = rebate
                Dim miFactura As String = dgvFacturasFirmadas.Rows(iRow).Cells("ColFactura").Value
                ' The period cell is converted to Integer on assignment, so yyyyMM text such as
                ' 202402 becomes the number 202402.
                Dim miPeriodoF As Integer = dgvFacturasFirmadas.Rows(iRow).Cells("ColPeriodoF").Value
                Dim miImagen As Byte()
                miImagen = VOficina.DameFoto(imgFactura)
                Call RBT_Actualiza_Img_Facturas(miNumeroContrato, miFactura, miPeriodoF, miImagen)

                RellenarGridFacturas()
            End If
        End If
        If dgvFacturasFirmadas.Columns(e.ColumnIndex).Name.Trim() = "ColVerIMG" Then
            Dim strStatus As String
            strStatus = dgvFacturasFirmadas.Rows(dgvFacturasFirmadas.CurrentCell.RowIndex).Cells("ColVerIMG").Value.ToString()
            Dim Ruta_Destino As String
            Ruta_Destino = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            ' Only rows whose view cell reads VER IMG are opened. Any other text in that cell does
            ' nothing.
            If strStatus = "VER IMG" Then
                ' The same file name in Documents is used for every view, so each view replaces
                ' the previous one.
                Ruta_Destino = Ruta_Destino & "\Factura.JPG"
                Dim Tbl_Imagen As Byte()
                Tbl_Imagen = dgvFacturasFirmadas.Rows(dgvFacturasFirmadas.CurrentCell.RowIndex).Cells("ColImg").Value

                If My.Computer.FileSystem.FileExists(Ruta_Destino) Then
                    ' WriteAllBytes is called with append set to True, so the old file must be
                    ' deleted first, or the new image would be added after the old bytes.
                    My.Computer.FileSystem.DeleteFile(Ruta_Destino)
                    My.Computer.FileSystem.WriteAllBytes(Ruta_Destino, Tbl_Imagen, True)
                    AbrirEnNavegador(Ruta_Destino)
                Else
                    My.Computer.FileSystem.WriteAllBytes(Ruta_Destino, Tbl_Imagen, True)
                    AbrirEnNavegador(Ruta_Destino)
                End If
            End If
        End If


        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Opens the path with whatever program the shell links to its type. Win32 errors are shown
    ''' only when they carry this one error code and are silently ignored otherwise, while any other
    ''' exception is shown.
    ''' </summary>
    Public Sub AbrirEnNavegador(ByVal target As String)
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
    ''' Returns True when every claimed invoice of the contract has a signed invoice stored, limited
    ''' to the selected period when one is chosen. Otherwise it shows how many invoices are missing
    ''' an image and returns False.
    ''' </summary>
    Function ValidarFirmas() As Boolean
        On Error GoTo Error_Datos
        Dim Sql As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim Existe As Integer
        Dim lTotales As Integer
        Dim lFirmadas As Integer

        Sql = " select count(*)'Total', "
        ' The subquery counts, for the same contract and the outer row's period, the claims whose
        ' FacturaFirmada is not null, so each period row carries both its total and its signed
        ' count.
        Sql += "(select count(*) from rbt.RbtRebateReclamado RD where RD.NumeroContrato=@NumeroContrato And RD.Periodo =R.Periodo And  RD.FacturaFirmada Is Not null)'Firmadas'"
        Sql += " from rbt.RbtRebateReclamado R where R.NumeroContrato=@NumeroContrato"

        If Len(Trim(cmbperiodofactura.Text)) > 0 Then
            Sql += " and R.Periodo = @Periodo"
        End If

        Sql += " group by R.Periodo "

        cmd = New SqlClient.SqlCommand(Sql, Glb_cnnServer)
        cmd.Parameters.AddWithValue("@NumeroContrato", If(NumeroContrato, ""))
        ' @Periodo is always sent, even when the period filter was not added to the query. SQL
        ' Server accepts a parameter the text does not use.
        cmd.Parameters.AddWithValue("@Periodo", cmbperiodofactura.Text)
        dr = cmd.ExecuteReader()
        Existe = 0

        Cursor = Cursors.WaitCursor
        lTotales = 0
        lFirmadas = 0

        ' The query returns one row per period and the counts of every row are added, so with no
        ' period chosen the check covers all periods. With no rows, both counts stay 0 and the
        ' check passes.
        If dr.HasRows Then
            While dr.Read
                lTotales = lTotales + dr("Total")
                lFirmadas = lFirmadas + dr("Firmadas")
            End While
        End If

        If lTotales = lFirmadas Then
            ValidarFirmas = True
        Else
            ' lTotales is reused to hold the number of missing images: 10 claims with 7 signed
            ' gives a message about 3 invoices.
            lTotales = lTotales - lFirmadas
            ValidarFirmas = False
            MsgBox("Existen " & lTotales.ToString & " Facturas sin imagen de comprobacion, Favor de verificar antes de continuar", MsgBoxStyle.Information, "Informacion")
        End If
        Cursor = Cursors.Default
        dr.Close()
        dr = Nothing
        cmd = Nothing
        Exit Function
Error_Datos:
        Cursor = Cursors.Default
        cmd = Nothing
        If Not dr Is Nothing Then dr.Close()
        dr = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Valida Datos )")
        ' After an error it returns whatever value has been set so far, which is the Boolean
        ' default False when nothing was set, so a failed check blocks the caller.
        Return ValidarFirmas
    End Function

#Region "Funciones Grales"
    ''' <summary>
    ''' Tab pages are shown by setting their Parent to SSTAB and hidden by setting it to Nothing.
    ''' Option 0 shows the general list and reloads it, 1 hides every page, 2 shows the calculation
    ''' page and 4 shows the signed-invoice page. Any other value changes nothing.
    ''' </summary>
    Sub ResetTABS(ByVal iOpc As Integer)
        If iOpc = 0 Then
            Acciones(1)
            TabCalculo.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
            TabGeneral.Parent = SSTAB

            RellenadgvRebates()
        ElseIf iOpc = 1 Then
            Acciones(2)
            TabGeneral.Parent = Nothing
            TabCalculo.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
        ElseIf iOpc = 2 Then
            Acciones(2)
            TabGeneral.Parent = Nothing
            TabFacturasFirmadas.Parent = Nothing
            ' Taken off first, so a page already on SSTAB is shown again as it is put back.
            TabCalculo.Parent = Nothing
            TabCalculo.Parent = SSTAB
        ElseIf iOpc = 4 Then
            Acciones(2)
            TabCalculo.Parent = Nothing
            TabGeneral.Parent = Nothing
            TabFacturasFirmadas.Parent = SSTAB
        End If
    End Sub
#End Region
    Private Sub frmPolizasRebates_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the tab control filling the form above FrameAcciones with a 40-pixel margin: a
        ' 700-pixel form with a 100-pixel frame gives a tab control 560 pixels high.
        SSTAB.Height = Me.Height - FrameAcciones.Height - 40
    End Sub

    ''' <summary>
    ''' The order of steps matters here. The selected row is loaded first, a rebate still in CAPTURA
    ''' is refused, an AUTORIZADO rebate is recalculated, and only then are the periods, the query
    ''' and the totals refreshed before the tab is shown. Status checks use UCase, so they ignore
    ''' case.
    ''' </summary>
    Private Sub btnDetalle_Click(sender As Object, e As EventArgs) Handles btnDetalle.Click
        If dgvRebates.Rows.Count <= 0 Then
            Exit Sub
        End If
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

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Reruns the query and totals for the current period selection, without recalculating the
        ' rebate.
        ConsultarRebateParaCobrar()
        AjustaEtiquetasTotal()
    End Sub

    Private Sub BtnGenerarNota_Click(sender As Object, e As EventArgs) Handles BtnGenerarNota.Click
        If dgvRebates.Rows.Count <= 0 Then
            Exit Sub
        End If
        AsignarDatosRebate()
        If MsgBox("Deseas Generar la Poliza de Provision para el Rebate con Numero de contrato " & NumeroContrato & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            ' After the provision note is generated, the rebate list is reloaded so the grid shows
            ' the new state.
            RBT_Genera_Nota_Provision(NumeroContrato, 1)
            RellenadgvRebates()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an XML file for the selected rebate and parses it into a SqlXml value.
    ''' That value is passed to GuardarNCRCFDI, and the rebate list is reloaded only if saving
    ''' succeeds.
    ''' </summary>
    Private Sub BtnImportarXML_Click(sender As Object, e As EventArgs) Handles BtnImportarXML.Click
        Dim Path_Source, Directory_Shared As String
        Dim Xml_Prog As System.Xml.XmlTextReader
        Dim Sql_XML As System.Data.SqlTypes.SqlXml
        If dgvRebates.Rows.Count <= 0 Then
            Exit Sub
        End If
        AsignarDatosRebate()
        If MsgBox("Deseas Importar el Archivo XML de la Nota de Credito del Rebate con Numero de contrato " & NumeroContrato & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
            Exit Sub
        End If
        Dim iReturnDialog As DialogResult
        Path_Source = ""
        Directory_Shared = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        With OpenXML
            .InitialDirectory = Directory_Shared
            .Title = "Abrir XML desde..."
            .Filter = "Archivo XML (*.xml)|*.xml|All Files (*.*)|*.*"
            .ShowHelp = True
            .RestoreDirectory = False
            iReturnDialog = .ShowDialog()
        End With

        ' ***********************
        ' *** CARGAR ARCHIVO  ************
        ' ***********************
        If iReturnDialog = DialogResult.OK Then
            Path_Source = OpenXML.FileName
        Else
            Exit Sub
        End If

        ' *********************
        ' *** PROCESAR XML  ************
        ' *********************
        Try
            Xml_Prog = New System.Xml.XmlTextReader(Path_Source)
            ' With no resolver, the reader does not fetch external resources such as DTDs that the
            ' file refers to.
            Xml_Prog.XmlResolver = Nothing
            ' Any exception while building the reader or the SqlXml value is reported as a format
            ' problem, whatever its actual cause.
            Sql_XML = New System.Data.SqlTypes.SqlXml(Xml_Prog)
        Catch ex As Exception
            Dim texto As String
            texto = "El XML que quiere importar no tiene el formato correcto, favor de abrirlo con un explorador web como FIREFOX."
            texto &= vbLf
            texto &= "Esto para asegurarse de que su XML tenga un formato correcto."
            texto &= vbLf
            texto &= vbLf
            texto &= "En caso de no visualizar un XML favor de solicitar nuevamente sus documentos fiscales, ya sea con su proveedor o directamente al SAT."
            texto &= vbLf

            MsgBox(texto, MsgBoxStyle.Critical, "Error de XML")
            Exit Sub
        End Try
        If GuardarNCRCFDI(Sql_XML, NumeroContrato) Then
            RellenadgvRebates()
        End If
    End Sub

    Function GuardarNCRCFDI(ByVal sql_XML As System.Data.SqlTypes.SqlXml, ByVal NumeroContrato As String) As Boolean
        On Error GoTo Validar1
        GuardarNCRCFDI = False
        Dim Cmd_XML As SqlClient.SqlCommand = Nothing
        Cmd_XML = New SqlClient.SqlCommand("rbt.Registrar_XML_NCR", Glb_cnnServer)
        Cmd_XML.CommandType = CommandType.StoredProcedure

        Cmd_XML.Parameters.Add("@Id_Empresa", SqlDbType.NVarChar, 15)
        Cmd_XML.Parameters("@Id_Empresa").Value = Glb_Id_Empresa
        Cmd_XML.Parameters("@Id_Empresa").Direction = ParameterDirection.Input

        Cmd_XML.Parameters.Add("@sXml", SqlDbType.Xml)
        Cmd_XML.Parameters("@sXml").Value = sql_XML
        Cmd_XML.Parameters("@sXml").Direction = ParameterDirection.Input

        Cmd_XML.Parameters.Add("@NumeroContrato", SqlDbType.NVarChar, 25)
        Cmd_XML.Parameters("@NumeroContrato").Value = NumeroContrato
        Cmd_XML.Parameters("@NumeroContrato").Direction = ParameterDirection.Input

        Cmd_XML.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar, 25)
        Cmd_XML.Parameters("@Id_Usuario").Value = Glb_Usuario
        Cmd_XML.Parameters("@Id_Usuario").Direction = ParameterDirection.Input

        Cmd_XML.Parameters.Add("@iError", SqlDbType.Int)
        Cmd_XML.Parameters("@iError").Direction = ParameterDirection.Output

        Cmd_XML.Parameters.Add("@msg", SqlDbType.NVarChar, 250)
        Cmd_XML.Parameters("@msg").Direction = ParameterDirection.Output

        Cmd_XML.ExecuteNonQuery()

        ' Output parameters hold their values only once ExecuteNonQuery has finished, so they are
        ' read only after that call.
        If Cmd_XML.Parameters("@iError").Value <> 0 Then
            MsgBox("Error al Intentar Guardar informacion  [" + Cmd_XML.Parameters("@msg").Value + "]", MsgBoxStyle.Exclamation, "Registrar_XML_NCR")
            GuardarNCRCFDI = False
        Else
            GuardarNCRCFDI = True

        End If
        Cmd_XML = Nothing
        Exit Function
' Any runtime error, including a failed connection or procedure call, shows its text and returns
' False.
Validar1:
        Cmd_XML = Nothing
        MsgBox("Error: " & Err.Description, MsgBoxStyle.Exclamation, "GuardarNCRCFDI")
        Return False
    End Function

    ''' <summary>
    ''' The handler has no body, so content clicks on dgvRebates do nothing here.
    ''' </summary>
    Private Sub dgvRebates_CellContentClick_1(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRebates.CellContentClick

    End Sub


End Class
