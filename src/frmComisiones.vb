' A commissions screen that moves between four tabs, edits three factor tables and monthly seller
' objectives, and calculates and exports commission results. CambioTab switches the tab and shows
' or hides the objective filters. CambioFactor reloads dgv_Factores and sets opc, which then
' decides the column layout for factor import, export, apply and cancel. Excel files are read
' through Office Interop from sheet "Hoja1". BackgroundWorker1 shows the shared _modalInicio
' loader while long actions run. Each action starts it with RunWorkerAsync and closes it with
' ReportProgress(100).
Imports System.ComponentModel
Public Class frmComisiones
    Private _consComisiones As ConsultasComisiones
    ''' <summary>
    ''' The single loader instance is reused for every action. DoWork shows it and ProgressChanged
    ''' closes it. A form shown with ShowDialog is hidden rather than disposed on Close, so the same
    ''' instance can be shown again.
    ''' </summary>
    Private _modalInicio As frm_modalCargando = New frm_modalCargando()
    ''' <summary>
    ''' Holds the selected factor table: 1 is gross margin, 2 is sold volume and 3 is portfolio
    ''' days. Only CambioFactor assigns it. Export, import, apply and cancel all read it to pick
    ''' their column layout.
    ''' </summary>
    Dim opc As Integer
    Private Sub frmComisiones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This must run before CambioFactor(1), because CambioFactor calls _consComisiones to load
        ' the factor grid.
        _consComisiones = New ConsultasComisiones()
        opc = 1
        ' The hiding panel goes to the front but stays invisible until CambioTab selects tab 3 or
        ' 4.
        pnl_inferior1.SendToBack()
        pnl_OcultarMenu.BringToFront()
        pnl_OcultarMenu.Visible = False
        CambioTab(1)
        CambioFactor(1)
        ' Runs last. Setting cmb_Perido_Obj.SelectedIndex raises its SelectedIndexChanged handler,
        ' which queries objectives through _consComisiones.
        CargarFechas()
    End Sub
#Region "setea fecha actualal "
    ''' <summary>
    ''' Fills both year combos and preselects the previous month and its year on the objectives tab
    ''' and the main tab.
    ''' </summary>
    Private Sub CargarFechas()
        Dim anio As Integer = Year(Date.Now)
        Dim mes As Integer = Month(Date.Now.AddMonths(-1))


        ' The list starts at 2023 and ends at the current year, so in 2025 it holds 2023, 2024 and
        ' 2025. If the clock reads a year before 2023, the loop adds nothing.
        For i As Integer = 2023 To anio
            cmb_Ejercicio_Obj.Items.Add(i.ToString)
            cmb_Ejercicio_Princ.Items.Add(i.ToString)
        Next

        ' mes is the previous month, and minus one turns it into a zero-based index. In April,
        ' mes is 3 and index 2 selects "Marzo"; in January, mes is 12 and the year shown is the
        ' previous one, so December of last year is selected.
        cmb_Perido_Obj.SelectedIndex = mes - 1
        cmb_periodo_Princ.SelectedIndex = mes - 1
        ' The year is taken from one month back so it matches the selected period. In January 2025
        ' this gives "2024", which is in the list because it is at least 2023.
        cmb_Ejercicio_Princ.Text = Year(Date.Now.AddMonths(-1)).ToString
        cmb_Ejercicio_Obj.Text = Year(Date.Now.AddMonths(-1)).ToString
    End Sub
#End Region


#Region "Iconos encabezado menu"
    Private Sub lb_M1_Click(sender As Object, e As EventArgs) Handles lb_M1.Click
        CambioTab(1)

    End Sub
    ''' <summary>
    ''' Resets all four header markers to WhiteSmoke, then highlights only the chosen one and
    ''' selects SSTab page tab - 1. Tabs 1 and 2 hide pnl_OcultarMenu. Tab 3 shows the panel but
    ''' hides the save button. Tab 4 also shows btn_objGuardar, the objective year and period
    ''' filters, and Button1 for the Excel import. Any other value leaves every marker grey and
    ''' changes nothing else.
    ''' </summary>
    Private Sub CambioTab(tab As Integer)
        pnl_colorM1.BackColor = Color.WhiteSmoke
        pnl_colorM2.BackColor = Color.WhiteSmoke
        pnl_colorM3.BackColor = Color.WhiteSmoke
        pnl_colorM4.BackColor = Color.WhiteSmoke

        Select Case tab
            Case 1
                pnl_colorM1.BackColor = ColorTranslator.FromHtml("#04a1d6")
                pnl_OcultarMenu.Visible = False

                ' Page indexes matter elsewhere: btn_recalcular and btn_exportar treat index 0 as
                ' the detail view and any other index as the summary.
                SSTab.SelectedIndex = 0
                Label5.Visible = False
                cmb_Ejercicio_Obj.Visible = False
                Label1.Visible = False
                cmb_Perido_Obj.Visible = False
                Button1.Visible = False

            Case 2
                pnl_colorM2.BackColor = ColorTranslator.FromHtml("#04a1d6")
                pnl_OcultarMenu.Visible = False

                SSTab.SelectedIndex = 1
                Label5.Visible = False
                cmb_Ejercicio_Obj.Visible = False
                Label1.Visible = False
                cmb_Perido_Obj.Visible = False
                Button1.Visible = False

            Case 3
                pnl_colorM3.BackColor = ColorTranslator.FromHtml("#04a1d6")
                ' The objective save button is hidden here and shown again only in case 4.
                btn_objGuardar.Visible = False
                pnl_OcultarMenu.Visible = True

                SSTab.SelectedIndex = 2
                Label5.Visible = False
                cmb_Ejercicio_Obj.Visible = False
                Label1.Visible = False
                cmb_Perido_Obj.Visible = False
                Button1.Visible = False

            Case 4
                pnl_colorM4.BackColor = ColorTranslator.FromHtml("#04a1d6")
                btn_objGuardar.Visible = True
                pnl_OcultarMenu.Visible = True

                SSTab.SelectedIndex = 3
                Label5.Visible = True
                cmb_Ejercicio_Obj.Visible = True
                Label1.Visible = True
                cmb_Perido_Obj.Visible = True
                Button1.Visible = True

        End Select

    End Sub

    Private Sub lb_M2_Click(sender As Object, e As EventArgs) Handles lb_M2.Click
        CambioTab(2)
    End Sub
    Private Sub lb_M3_Click(sender As Object, e As EventArgs) Handles lb_M3.Click
        CambioTab(3)
    End Sub

    Private Sub lb_M4_Click(sender As Object, e As EventArgs) Handles lb_M4.Click
        CambioTab(4)
    End Sub
    ''' <summary>
    ''' Both the header labels and their color panels route to CambioTab, so either one switches the
    ''' tab.
    ''' </summary>
    Private Sub pnl_colorS3_Click(sender As Object, e As EventArgs) Handles pnl_colorS3.Click
        CambioTab(3)
    End Sub

    Private Sub pnl_colorS4_Click(sender As Object, e As EventArgs) Handles pnl_colorS4.Click
        CambioTab(4)
    End Sub

    Private Sub pnl_colorS2_Click(sender As Object, e As EventArgs) Handles pnl_colorS2.Click
        CambioTab(2)
    End Sub

    Private Sub pnl_colorS1_Click(sender As Object, e As EventArgs) Handles pnl_colorS1.Click
        CambioTab(1)
    End Sub

    Private Sub btn_Salir_Click(sender As Object, e As EventArgs) Handles btn_Salir.Click
        Me.Dispose()
        Me.Close()
    End Sub
#End Region

#Region "Label Tab detalle exclusiones"
    ''' <summary>
    ''' Clears dgv_Factores before reloading, so any imported or edited rows that were not applied
    ''' are dropped. This is why btnF_Cancelar calls it with the current opc. Each case sets the
    ''' column headers, records opc and asks CargarFactores to fill the grid from the named table.
    ''' The volume table uses two columns, so column 2 is hidden and its header is blanked.
    ''' </summary>
    Private Sub CambioFactor(tab As Integer)
        pnl_color_f1.BackColor = Color.WhiteSmoke
        pnl_color_f2.BackColor = Color.WhiteSmoke
        pnl_color_f3.BackColor = Color.WhiteSmoke
        dgv_Factores.Rows.Clear()

        Select Case tab
            Case 1
                pnl_color_f1.BackColor = ColorTranslator.FromHtml("#04a1d6")

                dgv_Factores.Columns(0).Visible = True
                dgv_Factores.Columns(1).Visible = True
                dgv_Factores.Columns(2).Visible = True

                dgv_Factores.Columns(0).HeaderText = "Ubta"
                dgv_Factores.Columns(1).HeaderText = "Factor"
                dgv_Factores.Columns(2).HeaderText = "Escala"
                opc = 1
                ' The string names the table that CargarFactores reads for this factor.
                _consComisiones.CargarFactores(dgv_Factores, "com.MargBruto")
            Case 2
                pnl_color_f2.BackColor = ColorTranslator.FromHtml("#04a1d6")

                dgv_Factores.Columns(0).Visible = True
                dgv_Factores.Columns(1).Visible = True
                dgv_Factores.Columns(2).Visible = False

                dgv_Factores.Columns(0).HeaderText = "Volumen"
                dgv_Factores.Columns(1).HeaderText = "Factor"
                dgv_Factores.Columns(2).HeaderText = ""
                opc = 2
                _consComisiones.CargarFactores(dgv_Factores, "com.EscVolVendido")
            Case 3
                pnl_color_f3.BackColor = ColorTranslator.FromHtml("#04a1d6")

                dgv_Factores.Columns(0).Visible = True
                dgv_Factores.Columns(1).Visible = True
                dgv_Factores.Columns(2).Visible = True

                dgv_Factores.Columns(0).HeaderText = "Cartera"
                dgv_Factores.Columns(1).HeaderText = "Días Cartera"
                dgv_Factores.Columns(2).HeaderText = "Factor"
                opc = 3
                _consComisiones.CargarFactores(dgv_Factores, "com.DiasCartera")
        End Select

    End Sub

    ''' <summary>
    ''' Labels and text panels both route to CambioFactor with the matching table number.
    ''' </summary>
    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click
        CambioFactor(1)
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click
        CambioFactor(2)
    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click
        CambioFactor(3)
    End Sub

    Private Sub pnl_text_f1_Click(sender As Object, e As EventArgs) Handles pnl_text_f1.Click
        CambioFactor(1)
    End Sub

    Private Sub pnl_text_f2_Click(sender As Object, e As EventArgs) Handles pnl_text_f2.Click
        CambioFactor(2)
    End Sub

    Private Sub pnl_text_f3_Click(sender As Object, e As EventArgs) Handles pnl_text_f3.Click
        CambioFactor(3)
    End Sub
#End Region

    ''' <summary>
    ''' Each exclusion button opens a new modal instance and reads nothing back from it after it
    ''' closes.
    ''' </summary>
    Private Sub btn_ExVendedores_Click(sender As Object, e As EventArgs) Handles btn_ExVendedores.Click
        Dim modalVend As frmModal_VendedoresSCOM = New frmModal_VendedoresSCOM()
        modalVend.ShowDialog()
    End Sub

    Private Sub btn_ExClientes_Click(sender As Object, e As EventArgs) Handles btn_ExClientes.Click
        Dim modalClientes As frmModal_ClientesSCOM = New frmModal_ClientesSCOM()
        modalClientes.ShowDialog()
    End Sub

    Private Sub btn_ExArticulos_Click(sender As Object, e As EventArgs) Handles btn_ExArticulos.Click
        Dim modalArticulos As frmModal_ArticulosSCOM = New frmModal_ArticulosSCOM()
        modalArticulos.ShowDialog()
    End Sub
    ''' <summary>
    ''' Imports seller objectives from an .xlsx file into dgv_ObjetivosVendedor without saving them;
    ''' btn_objGuardar does the saving. Row 1 is skipped as a header, and columns A to E become the
    ''' five grid cells. The workbook opens with UpdateLinks False and ReadOnly True. Any failure,
    ''' including a missing "Hoja1" sheet, jumps to errores.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error GoTo errores
        Dim archivo As OpenFileDialog = New OpenFileDialog()
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook
        With archivo
            .Filter = "Excel Files |*.xlsx"
            .Title = "Open File"
            .ShowDialog()
        End With
        ' A cancelled dialog leaves FileName empty, so the grid is left untouched and the loader
        ' never starts.
        If archivo.FileName <> "" Then
            BackgroundWorker1.RunWorkerAsync()
            Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
            Dim lecturasVacias As Integer = 0
            Dim fila As Integer = 2

            oExcel = New Microsoft.Office.Interop.Excel.Application
            ' The grid is emptied before the workbook opens, so a file that fails to open leaves
            ' the grid empty.
            dgv_ObjetivosVendedor.Rows.Clear()
            oBook = oExcel.Workbooks.Open(archivo.FileName, False, True)
            oExcel.ScreenUpdating = False
            oSheet = oBook.Worksheets.Item("Hoja1")
            oSheet.Select()
            ' fila advances only on a filled row, so a blank cell in column B is read four times
            ' and the loop then ends. With B2:B10 filled and B11 blank, nine rows are added.
            While lecturasVacias <= 3
                ' An empty cell's Value is Nothing, and Trim turns it into "", so Len gives 0.
                ' Numeric cells are converted to text by Trim.
                If Len(Trim(oSheet.Cells(fila, 2).Value)) = 0 Then
                    lecturasVacias = lecturasVacias + 1
                Else
                    dgv_ObjetivosVendedor.Rows.Add(Trim(oSheet.Cells(fila, 1).Value), Trim(oSheet.Cells(fila, 2).Value), Trim(oSheet.Cells(fila, 3).Value), Trim(oSheet.Cells(fila, 4).Value), Trim(oSheet.Cells(fila, 5).Value))
                    fila = fila + 1
                End If
            End While
            oBook.Close(False)
            oExcel.Quit()
            BackgroundWorker1.ReportProgress(100)

            MsgBox("Se han cargado los objetivos correctamente", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Importado con exito")
        End If

        Exit Sub
' oBook and oExcel are Nothing until assigned, so the checks close only what was actually opened
' before reporting the error.
errores:

        If Not oBook Is Nothing Then oBook.Close(False)
        If Not oExcel Is Nothing Then oExcel.Quit()
        BackgroundWorker1.ReportProgress(100)
        MsgBox(Err.Description & " Asegúrese que el formato del archivo Excel es correcto. ", MsgBoxStyle.OkOnly, "Error ")
    End Sub

    ''' <summary>
    ''' Saves the objectives grid for the year and period chosen in the combos, not any period taken
    ''' from the sheet. The period is SelectedIndex + 1, so index 2 stores 3. After saving, the grid
    ''' is reloaded from the database, replacing the imported rows.
    ''' </summary>
    Private Sub btn_objGuardar_Click(sender As Object, e As EventArgs) Handles btn_objGuardar.Click
        On Error GoTo errores
        If dgv_ObjetivosVendedor.Rows.Count > 0 Then
            BackgroundWorker1.RunWorkerAsync()
            Dim vReturn As Integer
            Dim dt As New DataTable
            dt.Columns.Add(New DataColumn("Empresa", GetType(String)))
            dt.Columns.Add(New DataColumn("Id_Region", GetType(String)))
            dt.Columns.Add(New DataColumn("Id_Vendedor", GetType(String)))
            dt.Columns.Add(New DataColumn("Vendedor", GetType(String)))
            dt.Columns.Add(New DataColumn("Ejercicio", GetType(Integer)))
            dt.Columns.Add(New DataColumn("Periodo", GetType(Integer)))
            dt.Columns.Add(New DataColumn("Litros", GetType(Decimal)))
            dt.Columns.Add(New DataColumn("UsuarioAlta", GetType(String)))
            dt.Columns.Add(New DataColumn("FechaAlta", GetType(Date)))

            For Each row As DataGridViewRow In dgv_ObjetivosVendedor.Rows
                ' Keeps a row only when cells 0 to 4 all have text and cell 4 is not exactly "0".
                ' Because And evaluates every operand, a cell whose Value is Nothing raises an
                ' error that jumps to errores.
                If row.Cells(0).Value.ToString.Length >= 1 And row.Cells(1).Value.ToString.Length >= 1 And row.Cells(2).Value.ToString.Length >= 1 And row.Cells(3).Value.ToString.Length >= 1 And row.Cells(4).Value.ToString.Length >= 1 And row.Cells(4).Value.ToString <> "0" Then
                    ' Cells 0 to 3 fill Empresa, Id_Region, Id_Vendedor and Vendedor. Cell 4
                    ' becomes Litros through Convert.ToDecimal. An empty or non-numeric year text
                    ' makes Integer.Parse fail.
                    dt.Rows.Add(row.Cells(0).Value, row.Cells(1).Value, row.Cells(2).Value, row.Cells(3).Value, Integer.Parse(cmb_Ejercicio_Obj.Text), cmb_Perido_Obj.SelectedIndex + 1, Convert.ToDecimal(row.Cells(4).Value), Glb_Usuario, Date.Now)
                End If
            Next
            vReturn = _consComisiones.Agregar_Actualizar_ObjtXVendedor(dt, Integer.Parse(cmb_Ejercicio_Obj.Text), cmb_Perido_Obj.SelectedIndex + 1)
            BackgroundWorker1.ReportProgress(100)
            ' The success message appears for any return value other than 1.
            If vReturn <> 1 Then
                MsgBox("Objetivos agregados con éxito.")
            End If
            _consComisiones.CargarObjetivos(dgv_ObjetivosVendedor, cmb_Ejercicio_Obj.Text, cmb_Perido_Obj.SelectedIndex + 1)
        End If
        Exit Sub
errores:

        BackgroundWorker1.ReportProgress(100)
        MsgBox(Err.Description & " Error el el formato de las celdas. ", MsgBoxStyle.OkOnly, "Error ")
    End Sub

    ''' <summary>
    ''' Changing either objective filter reloads the grid from the database, which discards imported
    ''' rows that were not saved.
    ''' </summary>
    Private Sub cmb_Ejercicio_Obj_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_Ejercicio_Obj.SelectedIndexChanged
        _consComisiones.CargarObjetivos(dgv_ObjetivosVendedor, cmb_Ejercicio_Obj.Text, cmb_Perido_Obj.SelectedIndex + 1)
    End Sub

    Private Sub cmb_Perido_Obj_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_Perido_Obj.SelectedIndexChanged
        _consComisiones.CargarObjetivos(dgv_ObjetivosVendedor, cmb_Ejercicio_Obj.Text, cmb_Perido_Obj.SelectedIndex + 1)
    End Sub

    ''' <summary>
    ''' ShowDialog blocks this worker thread until ProgressChanged closes the loader, so the worker
    ''' stays busy for the whole action. Setting CheckForIllegalCrossThreadCalls to False switches
    ''' off the runtime's cross-thread access check for controls.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Control.CheckForIllegalCrossThreadCalls = False

        _modalInicio.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only a report of 100 closes the loader; any other percentage is ignored.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.ProgressPercentage = 100 Then
            Control.CheckForIllegalCrossThreadCalls = False
            _modalInicio.Close()
        End If

    End Sub
#Region "Boton aplicar Factores"

    ''' <summary>
    ''' Copies dgv_Factores into a detached grid laid out for the current opc, then passes that grid
    ''' to Exporta_a_Excel_Factor. Layouts 1 and 3 read the cells named colF_1, colF_2 and colF_4,
    ''' while layout 2 reads only colF_1 and colF_2. A cell whose Value is Nothing makes ToString
    ''' fail, which sends control to errores.
    ''' </summary>
    Private Sub btnF_exportar_Click(sender As Object, e As EventArgs) Handles btnF_exportar.Click
        BackgroundWorker1.RunWorkerAsync()
        On Error GoTo errores
        Me.Cursor = Cursors.WaitCursor
        If dgv_Factores.Rows.Count > 0 Then

            Dim dgvFileEx As New DataGridView With {
                        .RowHeadersVisible = False
                    }

            Select Case opc
                Case 1
                    dgvFileEx.Columns.Add("Col1_T", "Ubta")
                    dgvFileEx.Columns.Add("Col2_T", "Factor")
                    dgvFileEx.Columns.Add("Col3_T", "Escala")
                Case 2
                    dgvFileEx.Columns.Add("Col1_T", "Procentaje")
                    dgvFileEx.Columns.Add("Col2_T", "Factor")

                Case 3
                    dgvFileEx.Columns.Add("Col1_T", "Rango Cartera")
                    dgvFileEx.Columns.Add("Col2_T", "Dias Cartera")
                    dgvFileEx.Columns.Add("Col3_T", "Factor")

            End Select


            For Each row As DataGridViewRow In dgv_Factores.Rows
                Select Case opc
                    Case 1
                        dgvFileEx.Rows.Add(row.Cells("colF_1").Value.ToString(), row.Cells("colF_2").Value.ToString(), row.Cells("colF_4").Value.ToString())
                    Case 2
                        dgvFileEx.Rows.Add(row.Cells("colF_1").Value.ToString(), row.Cells("colF_2").Value.ToString())
                    Case 3
                        dgvFileEx.Rows.Add(row.Cells("colF_1").Value.ToString(), row.Cells("colF_2").Value.ToString(), row.Cells("colF_4").Value.ToString())
                End Select
            Next


            _consComisiones.Exporta_a_Excel_Factor(dgvFileEx)
        Else
            MessageBox.Show("No se puede exportar a excel porque no hay registros")
        End If
        Me.Cursor = Cursors.Default
        BackgroundWorker1.ReportProgress(100)
        Exit Sub
errores:

        BackgroundWorker1.ReportProgress(100)
        Me.Cursor = Cursors.Default

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Exporta_a_Excel_Factores )")
    End Sub

    ''' <summary>
    ''' Works like the objectives import, but the number of columns read depends on opc: three for
    ''' tables 1 and 3, two for table 2. The right factor tab must therefore be selected before
    ''' importing. Nothing is stored until btnF_Aplicar runs.
    ''' </summary>
    Private Sub btnF_Importar_Click(sender As Object, e As EventArgs) Handles btnF_Importar.Click
        On Error GoTo errores
        Dim archivo As OpenFileDialog = New OpenFileDialog()
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook
        With archivo
            .Filter = "Excel Files |*.xlsx"
            .Title = "Open File"
            .ShowDialog()
        End With
        If archivo.FileName <> "" Then
            BackgroundWorker1.RunWorkerAsync()
            Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
            Dim lecturasVacias As Integer = 0
            Dim fila As Integer = 2

            oExcel = New Microsoft.Office.Interop.Excel.Application
            dgv_Factores.Rows.Clear()
            oBook = oExcel.Workbooks.Open(archivo.FileName, False, True)
            oExcel.ScreenUpdating = False
            oSheet = oBook.Worksheets.Item("Hoja1")
            oSheet.Select()
            While lecturasVacias <= 3
                If Len(Trim(oSheet.Cells(fila, 2).Value)) = 0 Then
                    lecturasVacias = lecturasVacias + 1
                Else
                    Select Case opc
                        Case 1
                            dgv_Factores.Rows.Add(Trim(oSheet.Cells(fila, 1).Value), Trim(oSheet.Cells(fila, 2).Value), Trim(oSheet.Cells(fila, 3).Value))
                        Case 2
                            dgv_Factores.Rows.Add(Trim(oSheet.Cells(fila, 1).Value), Trim(oSheet.Cells(fila, 2).Value))
                        Case 3
                            dgv_Factores.Rows.Add(Trim(oSheet.Cells(fila, 1).Value), Trim(oSheet.Cells(fila, 2).Value), Trim(oSheet.Cells(fila, 3).Value))
                    End Select
                    fila = fila + 1
                End If
            End While
            oBook.Close(False)
            oExcel.Quit()
            BackgroundWorker1.ReportProgress(100)

            MsgBox("Se han cargado los factores correctamente", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Importado con exito")
        End If

        Exit Sub
errores:

        If Not oBook Is Nothing Then oBook.Close(False)
        If Not oExcel Is Nothing Then oExcel.Quit()
        BackgroundWorker1.ReportProgress(100)
        MsgBox(Err.Description & " Asegúrese que el formato del archivo Excel es correcto. ", MsgBoxStyle.OkOnly, "Error ")
    End Sub

    ''' <summary>
    ''' Sends every grid row as three text columns to Agregar_Factores, together with opc to
    ''' identify the table. Volume rows have no third value, so "-" fills that column. The success
    ''' message appears when the return value is anything other than 1.
    ''' </summary>
    Private Sub btnF_Aplicar_Click(sender As Object, e As EventArgs) Handles btnF_Aplicar.Click
        On Error GoTo errores
        If dgv_Factores.Rows.Count > 0 Then

            Dim dt As New DataTable
            dt.Columns.Add(New DataColumn("col1_TT", GetType(String)))
            dt.Columns.Add(New DataColumn("col2_TT", GetType(String)))
            dt.Columns.Add(New DataColumn("col3_TT", GetType(String)))

            For Each row As DataGridViewRow In dgv_Factores.Rows

                If opc = 2 Then
                    dt.Rows.Add(row.Cells(0).Value.ToString, row.Cells(1).Value.ToString, "-")
                Else

                    dt.Rows.Add(row.Cells(0).Value.ToString, row.Cells(1).Value.ToString, row.Cells(2).Value.ToString)
                End If
            Next

            If _consComisiones.Agregar_Factores(dt, opc) <> 1 Then
                MsgBox("Factores agregados con éxito.")
            End If

        End If
        Exit Sub
errores:

        BackgroundWorker1.ReportProgress(100)
        MsgBox(Err.Description & " Error el el formato de las celdas. ", MsgBoxStyle.OkOnly, "Error ")
    End Sub

    ''' <summary>
    ''' Reloads the current table from the database, discarding unapplied edits and imports.
    ''' </summary>
    Private Sub btnF_Cancelar_Click(sender As Object, e As EventArgs) Handles btnF_Cancelar.Click
        CambioFactor(opc)
    End Sub
#End Region

    ''' <summary>
    ''' Runs the commission calculation for the main period and year, the selected regions and an
    ''' optional seller id, where "" means no seller. On page 0, rdb_Pago picks the per-payment
    ''' detail (columns sized to all cells) or the per-client detail (columns filling the grid) in
    ''' DGTest. Any other page fills the summary grid.
    ''' </summary>
    Private Sub btn_recalcular_Click(sender As Object, e As EventArgs) Handles btn_recalcular.Click
        BackgroundWorker1.RunWorkerAsync()
        On Error GoTo errores
        Dim region As Integer = 0
        Dim idVend As String = ""
        If txt_IdVend.Text.Length >= 1 Then
            idVend = txt_IdVend.Text
        Else
            idVend = ""
        End If
        ' para saber que regiones estan seleccionadas y asi poder hacer el query mas facil para las operqciones
        ' si es 1 solo 1 region
        ' 7 cuando estan las 3 opciones
        For Each item As String In lb_Region.SelectedItems
            ' Each region adds its own bit, so NORTE plus GENERAL gives 5 and no selection gives
            ' 0. Items not listed here add nothing.
            Select Case item
                Case "NORTE"
                    region += 1
                Case "OCCIDENTE"
                    region += 2
                Case "GENERAL"
                    region += 4
            End Select
        Next item
        If SSTab.SelectedIndex = 0 Then
            If rdb_Pago.Checked Then
                DGTest.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                _consComisiones.CLI_SP_GeneraComisionDetalle(DGTest, cmb_periodo_Princ.SelectedIndex + 1, CInt(cmb_Ejercicio_Princ.Text), region, idVend)
            Else
                DGTest.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                _consComisiones.CLI_SP_GeneraComisionDetalleCliente(DGTest, cmb_periodo_Princ.SelectedIndex + 1, CInt(cmb_Ejercicio_Princ.Text), region, idVend)

            End If
        Else
            _consComisiones.CLI_SP_GeneraComisionResumen(dgv_comision_resumen, cmb_periodo_Princ.SelectedIndex + 1, CInt(cmb_Ejercicio_Princ.Text), region, idVend)
        End If

        BackgroundWorker1.ReportProgress(100)
        Exit Sub
errores:

        BackgroundWorker1.ReportProgress(100)
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Recalcular )")
    End Sub

    ''' <summary>
    ''' Exports whichever result grid matches the current page: DGTest for page 0, the summary grid
    ''' otherwise. It uses the same export routine as the factor grid.
    ''' </summary>
    Private Sub btn_exportar_Click(sender As Object, e As EventArgs) Handles btn_exportar.Click
        BackgroundWorker1.RunWorkerAsync()
        On Error GoTo errores
        Me.Cursor = Cursors.WaitCursor
        If SSTab.SelectedIndex = 0 Then
            If DGTest.Rows.Count > 0 Then
                _consComisiones.Exporta_a_Excel_Factor(DGTest)
            Else
                MessageBox.Show("No se puede exportar a excel porque no hay registros")
            End If
        Else
            If dgv_comision_resumen.Rows.Count > 0 Then
                _consComisiones.Exporta_a_Excel_Factor(dgv_comision_resumen)
            Else
                MessageBox.Show("No se puede exportar a excel porque no hay registros")
            End If

        End If
        Me.Cursor = Cursors.Default
        BackgroundWorker1.ReportProgress(100)
        Exit Sub
errores:

        BackgroundWorker1.ReportProgress(100)
        Me.Cursor = Cursors.Default

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( Exporta_a_Excel_ComisionesDetalle )")
    End Sub

    ''' <summary>
    ''' frmSelVendedor leaves its choice in sId_VendedorSel and sNombre_VendedorSel. The seller is
    ''' kept only when both are non-empty; otherwise both text boxes are cleared, which removes the
    ''' seller filter from btn_recalcular.
    ''' </summary>
    Private Sub btn_vendedor_Click(sender As Object, e As EventArgs) Handles btn_vendedor.Click
        Dim _frm As New frmSelVendedor
        _frm.ShowDialog()
        If sId_VendedorSel.Length >= 1 And sNombre_VendedorSel.Length >= 1 Then
            txt_IdVend.Text = sId_VendedorSel
            txt_NomVend.Text = sNombre_VendedorSel
        Else
            txt_IdVend.Clear()
            txt_NomVend.Clear()
        End If
    End Sub

    ''' <summary>
    ''' In the payment view, a row whose cell 20 text is exactly "0.00" is painted LightSalmon. The
    ''' guards skip row indexes beyond the row count, rows with 20 or fewer cells, and Nothing
    ''' values. The test compares text, so values that display as "0" or "0,00" do not match.
    ''' </summary>
    Private Sub DGTest_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles DGTest.RowPrePaint
        If rdb_Pago.Checked Then
            If DGTest.Rows.Count > e.RowIndex AndAlso DGTest.Rows(e.RowIndex).Cells.Count > 20 AndAlso DGTest.Rows(e.RowIndex).Cells(20).Value IsNot Nothing Then
                If DGTest.Rows(e.RowIndex).Cells(20).Value.ToString() = "0.00" Then
                    DGTest.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSalmon
                End If

            End If
        End If

    End Sub


End Class
