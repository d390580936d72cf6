' Lists finished rebate contracts in the dgvRebates grid, reading filters from the form's
' controls, and lets the user act on the selected row. AsignarDatosRebate copies the current row
' into form-level fields (NumeroContrato, NombreContrato and others). The detail queries, the XML
' download, the totals view and provision cancellation then read NumeroContrato from those fields.
' So a row must be selected before they run. Data is read with SqlDataReader loops that fill
' unbound grids, or from a DataSet whose tables are bound as grid data sources.
Imports System.Data.SqlClient

Partial Public Class frmPolizasRebates
    Inherits System.Windows.Forms.Form

#Region "Funciones para llenar el grid dgvRebates"
    ''' <summary>
    ''' Builds the main grid query as one SQL string. Every optional filter is appended inside a
    ''' parenthesised group that starts with estatus = 'FINALIZADO', so all of them are ANDed with
    ''' that status.
    ''' </summary>
    Private Function EstableceSql() As String
        Dim swSQL As String
        swSQL = ""

        swSQL = "  Select  id_empresa," & _
                "	R.NumeroContrato," & _
                "	NombreContrato," & _
                "TipoRebate," & _
                "fechainicio," & _
                "	fechafin," & _
                "	"
        swSQL += " Estatus, id_usuario ,  "
        ' NumArt is the count of detail rows with a non-null articulo_proveedor for the contract,
        ' and Coalesce turns a missing result into 0.
        swSQL += " Coalesce(( select NumArt from ( select  top 1 count(articulo_proveedor)'NumArt'  "
        swSQL += " From rbt.RbtRebatesDet Rd    "
        swSQL += " where Rd.NumeroContrato=R.NumeroContrato  ) X ),0) 'NumArt', "
        swSQL += " Coalesce((Importe),0) as Importe,  "
        swSQL += " Coalesce((Iva),0) as Iva, "
        swSQL += " Coalesce((Total),0) as Total,"
        swSQL += " Coalesce(R.nota,0)nota,"
        swSQL += " Coalesce(R.poliza,'')poliza ,"
        swSQL += " Coalesce(R.cpoliza,'')cpoliza, "
        swSQL += " Coalesce(R.polizaNCR,'')polizaNCR, "
        swSQL += " Coalesce(N.Nota ,'') 'NCR', "
        swSQL += " Coalesce(N.CFDI_UUID ,'') 'UUID' "
        swSQL += " From rbt.RbtRebates R  "
        ' Reclaimed amounts are summed per contract before the join, so each contract meets at
        ' most one totals row. A contract with no reclaims gets 0 for Importe, Iva and Total
        ' through the Coalesce calls above.
        swSQL += " Left Join "
        swSQL += " (select numerocontrato, Sum(Importe)Importe,Sum(IVA)IVA,Sum(Total) Total   "
        swSQL += " From rbt.RbtRebateReclamado "
        swSQL += "  Group by numerocontrato)  RR on R.numerocontrato =RR.numerocontrato "
        ' The notes table is joined without grouping. A contract with several notes therefore
        ' yields one row per note, and a contract with none gets empty NCR and UUID values.
        swSQL += " Left Join "
        swSQL += " (Select Nota,CFDI_UUID, NumeroContrato "
        swSQL += " From rbt.RbtNotasRebate     "
        swSQL += "  )N ON N.NumeroContrato=R.NumeroContrato "
        ' Single quotes are doubled in every value concatenated into this query, so the value
        ' stays inside its SQL string literal.
        swSQL += " Where R.Id_Empresa ='" & Glb_Id_Empresa.Trim().Replace("'", "''") & "'"
        If Len(Trim(Me.txtNumContrato.Text)) > 0 Then
            ' The search text is matched as a substring against either the contract number or the
            ' contract name.
            swSQL += " and (R.numerocontrato like '%" & Replace(Trim(txtNumContrato.Text), "'", "''") & "%'"
            swSQL += " or  R.NombreContrato like '%" & Replace(Trim(txtNumContrato.Text), "'", "''") & "%' )"
        End If
        swSQL += " and ( "
        swSQL += "  estatus ='FINALIZADO'"

        If chkPeriodo.Checked = True Then
            ' Both bounds are formatted as yyyy/MM/dd at midnight from the same DpFechaIni value.
            swSQL += " And (fechainicio >='" & Format(DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00' "
            swSQL += "  And '" & Format(DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00' <=fechafin ) "

        End If
        ' The two pending options each add their own condition, and a blank or null poliza/cpoliza
        ' counts as pending because its Coalesce length is 0.
        If chkPendientes.Checked Then
            If optPendientePolizaPro.Checked Then
                swSQL += " And len(Coalesce(R.poliza,'')) <=0"
            End If

            If optPendienteCPolizaPro.Checked Then
                swSQL += " And len(Coalesce(R.cpoliza,'')) <=0"
            End If

        End If

        swSQL += " )"
        Return (swSQL)
    End Function
    ''' <summary>
    ''' Runs EstableceSql and rebuilds dgvRebates row by row. On any error it resets the cursor,
    ''' closes the reader if it was opened and shows the message, so the grid may keep only the rows
    ''' added before the failure.
    ''' </summary>
    Public Sub RellenadgvRebates()
        On Error GoTo ErrRellenadgvRebates
        Dim swSQL As String
        swSQL = ""
        swSQL = EstableceSql()

        Dim cmd As New SqlCommand(swSQL, Glb_cnnServer())
        Dim rs As SqlDataReader
        rs = cmd.ExecuteReader()
        Dim i As Integer = 0
        Cursor = Cursors.WaitCursor
        ' Rows.Clear runs before reading, so a query with no rows leaves the grid empty rather
        ' than showing the previous results.
        dgvRebates.Rows.Clear()
        If rs.HasRows Then
            Do While rs.Read()

                ' Values are passed by position, so this argument order must match the grid's
                ' column order. For example, TipoRebate fills the first column and id_usuario the
                ' last.
                dgvRebates.Rows.Add(Trim(rs("TipoRebate")),
                                    Trim(rs("NumeroContrato")),
                                    Trim(rs("NombreContrato")),
                                    Trim(rs("NumArt")),
                                    FormatCurrency(rs("importe")),
                                    FormatCurrency(rs("iva")),
                                    FormatCurrency(rs("total")),
                                    Format(rs("fechainicio"), "dd/MM/yyyy"),
                                    Format(rs("fechafin"), "dd/MM/yyyy"),
                                    Trim(rs("estatus")),
                                    Trim(rs("nota")),
                                    Trim(rs("poliza")),
                                    Trim(rs("cpoliza")),
                                    Trim(rs("polizaNCR")),
                                    Trim(rs("NCR")),
                                    Trim(rs("UUID")),
                                    Trim(rs("id_usuario")))

                ' Status comparison trims and upper-cases the value, so ' finalizado ' is styled
                ' like 'FINALIZADO'. A status outside these four values keeps the grid's default
                ' style, and the last row by index is the one styled.
                If Trim(rs("Estatus")).ToUpper = "CAPTURA" Then
                    Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.WhiteSmoke
                    Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                    Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.BackColor = Color.DarkGray
                    Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.ForeColor = Color.White
                Else
                    If Trim(rs("Estatus")).ToUpper = "AUTORIZADO" Then
                        Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.LightYellow
                        Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                        Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.BackColor = Color.LightGreen
                        Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.ForeColor = Color.DarkGreen
                    Else
                        If Trim(rs("Estatus")).ToUpper = "FINALIZADO" Then
                            Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                            Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Black
                            Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.BackColor = Color.White
                            Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.ForeColor = Color.Navy
                        Else
                            If Trim(rs("Estatus")).ToUpper = "CANCELADO" Then
                                Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Maroon
                                Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.White
                                Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.BackColor = Color.White
                                Me.dgvRebates.Rows(Me.dgvRebates.Rows.Count - 1).Cells("ColREstatus").Style.ForeColor = Color.DarkRed
                            End If
                        End If
                    End If
                End If

            Loop
        End If
        Cursor = Cursors.Default
        rs.Close()
        rs = Nothing
        cmd = Nothing
        Exit Sub
ErrRellenadgvRebates:
        Cursor = Cursors.Default
        cmd = Nothing
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenadgvRebates )")
    End Sub
#End Region

#Region "Funciones para llenar el grid de Detalle de Rebates"

    Private Function EstableceSqlDetalle() As String
        ' Depends on NumeroContrato having been set beforehand, normally by AsignarDatosRebate.
        Return "Select * From rbt.RbtRebatesDet Where NumeroContrato ='" & Replace(NumeroContrato, "'", "''") & "'"
    End Function


#End Region


#Region "Funciones para detectar eventos de controles del formulario frmPolizasRebates"


    ''' <summary>
    ''' The grid is filled only after the other two setup calls, because RellenadgvRebates adds
    ''' cells by position and relies on the grid being ready.
    ''' </summary>
    Private Sub frmPolizasRebates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Creardtable()
        FormateaGrid()
        RellenadgvRebates()
    End Sub

    Private Sub cmdEliminar_Click(sender As Object, e As EventArgs)
    End Sub

#End Region

#Region "Funciones de consultaRebate"


    ''' <summary>
    ''' Copies the selected row into the form fields first, so whatever ResetTABS(1) shows works on
    ''' that contract.
    ''' </summary>
    Public Sub ConsultarRebate()
        AsignarDatosRebate()
        ResetTABS(1)
    End Sub

    Public Sub Acciones(ByVal Opc As Integer)
        ' Only 1 selects the first button layout, and any other value selects the second.
        If Opc = 1 Then
            btnDetalle.Enabled = True
            btnRegresar.Visible = False
            btnSalir.Visible = True
        Else
            btnDetalle.Enabled = False
            btnRegresar.Visible = True
            btnSalir.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Reads from the row of CurrentCell, so a selected cell is needed whenever rows exist. On an
    ''' empty grid it shows a message and leaves the previous field values unchanged. Dates are
    ''' taken back as the dd/MM/yyyy text written by RellenadgvRebates.
    ''' </summary>
    Public Sub AsignarDatosRebate()
        If dgvRebates.Rows.Count < 1 Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
        Else
            NumeroContrato = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColRNumContrato").Value.ToString
            NombreContrato = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColRNomContrato").Value.ToString
            TipoRebate = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColRTipoRebate").Value.ToString
            FechaInicio = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColRFechaInicio").Value.ToString
            FechaFin = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColRFechaFin").Value.ToString
            EstatusRebate = Me.dgvRebates.Rows(Me.dgvRebates.CurrentCell.RowIndex).Cells("ColREstatus").Value.ToString
        End If

    End Sub

#Region "Funciones para el grid de dgvResumenRebate"

    ''' <summary>
    ''' Same read-and-fill pattern as RellenadgvRebates, using NumeroContrato as the contract. It
    ''' clears dgvResumenRebate even when the query returns nothing.
    ''' </summary>
    Private Sub RellenaAplicaRebate()
        On Error GoTo ErrRellenaAplicaRebate
        Dim swSQL As String
        swSQL = ""
        swSQL = EstableceSqlAplicaRebate()

        Dim cmd As New SqlCommand(swSQL, Glb_cnnServer())
        Dim rs As SqlDataReader
        rs = cmd.ExecuteReader()
        Dim i As Integer = 0
        Cursor = Cursors.WaitCursor
        dgvResumenRebate.Rows.Clear()
        If rs.HasRows Then
            Do While rs.Read()

                dgvResumenRebate.Rows.Add(Trim(rs("id_sucursal")),
                                    Trim(rs("movimiento")),
                                    Trim(rs("folio")),
                                    Format(rs("fecha"), "dd/MM/yyyy"),
                                    Trim(rs("Cliente")),
                                    Trim(rs("articulo")),
                                    Trim(rs("Descripcion")),
                                    Trim(rs("CantidadFactura")),
                                    Trim(rs("CantidadAplica")),
                                    Trim(rs("CantidadRestante")))



            Loop
        End If
        Cursor = Cursors.Default
        rs.Close()
        rs = Nothing
        cmd = Nothing
        Exit Sub
ErrRellenaAplicaRebate:
        Cursor = Cursors.Default
        cmd = Nothing
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenaAplicaRebate )")
    End Sub

    Private Function EstableceSqlAplicaRebate() As String
        Dim swSQL As String
        swSQL = ""
        ' Client name and article description come from scalar subqueries. A description subquery
        ' that matches more than one row raises an SQL error, which the caller's handler reports.
        swSQL = " Select F.id_sucursal,F.movimiento,F.folio,F.fecha,(Select nombre from Clientes C where C.id_cliente=F.id_cliente )'Cliente' "
        swSQL += " ,Ar.articulo,(select  Descripcion from rbt.RebatesDet Rd where Rd.articulo=Ar.articulo and Rd.NumeroContrato=Ar.NumeroContrato )'Descripcion' ,Ar.CantidadFactura,Ar.CantidadAplica,Ar.CantidadRestante "
        swSQL += " From rbt.rbtAplicaRebate Ar "
        swSQL += " Join facturas  F on Ar.Factura=F.movimiento "
        ' Only application lines with a non-zero remaining quantity are listed, ordered by branch,
        ' movement, folio and article.
        swSQL += " Where Ar.NumeroContrato ='" & Replace(NumeroContrato, "'", "''") & "' and ar.CantidadRestante<>0 "
        swSQL += "  order by F.id_sucursal,F.movimiento,F.folio,Ar.articulo "
        Return (swSQL)
    End Function

#End Region

    Private Sub dgvRebates_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)

    End Sub

#End Region

    ''' <summary>
    ''' Splits the panel width, minus a 20-pixel margin, into four equal widths. The Double from /
    ''' is rounded to even when stored in the Integer. For example, a width of 830 gives 202.5,
    ''' stored as 202, while 834 gives 203.5, stored as 204.
    ''' </summary>
    Public Sub AjustaEtiquetasTotal()
        Dim Ancho As Integer
        Ancho = PanelTotales.Width

        Ancho = (Ancho - 20) / 4

        PanelTotNum.Width = Ancho
        PanelTotImporte.Width = Ancho
        PanelTotIVA.Width = Ancho
        PanelTotRbt.Width = Ancho

    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Close()
    End Sub

    Private Sub btnConsultaRebateCobrado_Click(sender As Object, e As EventArgs)
        ConsultarRebateParaCobrar()
    End Sub

    ''' <summary>
    ''' Expects RBT_VerDetalle to return at least three tables: totals in the first row of table 0,
    ''' then summary and detail tables. The method has no error handler, so an empty table 0 raises
    ''' an exception to the caller.
    ''' </summary>
    Public Sub ConsultarRebateParaCobrar()
        Dim detalle As DataSet
        Dim dReclamo As Double
        Dim dIva As Double
        Dim dTotal As Double
        detalle = Conexiones.RBT_VerDetalle(NumeroContrato)

        dReclamo = 0
        dIva = 0
        dTotal = 0

        ' Each amount goes through ToString and is then converted implicitly to Double, so the
        ' conversion follows the current culture's number format.
        dReclamo = detalle.Tables(0).Rows(0).Item("Importe").ToString
        dIva = detalle.Tables(0).Rows(0).Item("Iva").ToString
        dTotal = detalle.Tables(0).Rows(0).Item("Total").ToString

        lblTotImporteRebate.Text = "$ " & dReclamo.ToString("N2")
        lblTotIvaRebate.Text = "$ " & dIva.ToString("N2")
        lblTotTotalRebate.Text = "$ " & dTotal.ToString("N2")

        ' The tables are kept in form fields and also bound as DataSource. This replaces any rows
        ' that RellenaAplicaRebate added by hand to dgvResumenRebate.
        dtRebatesReclamoResumen = detalle.Tables(1)
        dgvResumenRebate.DataSource = dtRebatesReclamoResumen
        dtRebatesReclamoDetalle = detalle.Tables(2)
        dgvDetalleRebates.DataSource = dtRebatesReclamoDetalle

        lblTotRebate.Text = NombreContrato & " " & NumeroContrato
    End Sub

    ''' <summary>
    ''' A double-click on one of the three poliza columns opens that poliza for viewing. A
    ''' double-click on the NCR UUID column offers to save the note's XML. Clicks on other columns
    ''' only refresh the selected-contract fields.
    ''' </summary>
    Private Sub dgvRebates_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvRebates.CellDoubleClick
        Dim i As Integer
        i = e.RowIndex
        ' A negative row or column index is a header click, so there is no contract to load.
        If i < 0 Or e.ColumnIndex < 0 Then
            Exit Sub
        End If

        Cursor = Cursors.WaitCursor
        ' Called before any branch, so NumeroContrato matches the clicked row when
        ' DescargarXML_NCR runs.
        AsignarDatosRebate()
        If dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRPolizaPro" Then
            Poliza = CStr(dgvRebates.Rows(i).Cells("ColRPolizaPro").Value)
        ElseIf dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRCPolizaPro" Then
            Poliza = CStr(dgvRebates.Rows(i).Cells("ColRCPolizaPro").Value)
        ElseIf dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRPolizaNCR" Then
            Poliza = CStr(dgvRebates.Rows(i).Cells("ColRPolizaNCR").Value)
        End If


        If dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRPolizaPro" Or
            dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRCPolizaPro" Or
            dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColRPolizaNCR" Then

            ' Uses the default form instance. Setting it to Nothing after the modal dialog closes
            ' means the next access creates a fresh instance with empty fields.
            frmVerCtbPoliza.CmbEmpresa.Text = Glb_Id_Empresa
            frmVerCtbPoliza.TxtPoliza.Text = Poliza
            frmVerCtbPoliza.TxtAccion.Text = "CONSULTA"
            frmVerCtbPoliza.ShowDialog()
            frmVerCtbPoliza.Close()
            frmVerCtbPoliza = Nothing
        End If


        ' si selecciona el UUID de la ncr
        If dgvRebates.Columns.Item(e.ColumnIndex).Name.Trim() = "ColUUIDNCR" Then
            Dim UUID As String
            Dim res As String
            UUID = CStr(dgvRebates.Rows(i).Cells("ColUUIDNCR").Value)
            Dim NameNCR As String
            NameNCR = CStr(dgvRebates.Rows(i).Cells("ColNCR").Value)
            ' An empty result means the download failed or returned no XML, and the message was
            ' already shown inside DescargarXML_NCR, so no dialog opens.
            res = DescargarXML_NCR(UUID)
            If Len(res) > 0 Then
            With Dialogo
                .Reset() 'Restablecemos el control
                .Filter = "Ficheros de texto (*.xml)|*.xml"
                .FileName = NameNCR.Trim & ".xml"
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' WriteAllText is called with append set to True, so an existing file is
                    ' deleted first. Otherwise the XML would be added to the end of the old
                    ' content.
                    If My.Computer.FileSystem.FileExists(.FileName) Then
                        My.Computer.FileSystem.DeleteFile(.FileName)
                        My.Computer.FileSystem.WriteAllText(.FileName, res, True)
                    Else
                        My.Computer.FileSystem.WriteAllText(.FileName, res, True)
                    End If
                End If
            End With
            End If
        End If

        Cursor = Cursors.Default
    End Sub

    Public Function DescargarXML_NCR(ByVal UUID As String) As String
        On Error GoTo ErrDescargarXML_NCR
        Dim cmd2 As SqlCommand = Nothing
        cmd2 = New SqlCommand("rbt.spr_GetXML_NCR", Glb_cnnServer())
        cmd2.CommandType = CommandType.StoredProcedure ' storeprocedure

        cmd2.Parameters.Add("@NumeroContrato", SqlDbType.NVarChar, 25)
        cmd2.Parameters("@NumeroContrato").Value = NumeroContrato
        cmd2.Parameters("@NumeroContrato").Direction = ParameterDirection.Input

        cmd2.Parameters.Add("@UUID", SqlDbType.NVarChar, 50)
        cmd2.Parameters("@UUID").Value = UUID
        cmd2.Parameters("@UUID").Direction = ParameterDirection.Input

        ' A size of -1 declares NVARCHAR(MAX), so the XML output is not cut at a fixed length.
        cmd2.Parameters.Add("@sXml", SqlDbType.NVarChar, -1)
        cmd2.Parameters("@sXml").Direction = ParameterDirection.Output
        cmd2.Parameters.Add("@iError", SqlDbType.Int)
        cmd2.Parameters("@iError").Direction = ParameterDirection.Output
        cmd2.Parameters.Add("@msg", SqlDbType.NVarChar, 250)
        cmd2.Parameters("@msg").Direction = ParameterDirection.Output

        cmd2.ExecuteNonQuery()
        ' The procedure's own @msg text is shown when @iError is non-zero, and the XML output is
        ' ignored.
        If cmd2.Parameters("@iError").Value <> 0 Then
            MsgBox("Error al Intentar Guardar informacion  [" + cmd2.Parameters("@msg").Value + "]", MsgBoxStyle.Exclamation, "SP_Aplicar_Teso")
            DescargarXML_NCR = ""
        Else
            If IsDBNull(cmd2.Parameters("@sXml").Value) Then
                DescargarXML_NCR = ""
                MsgBox("El xml no existe en la BD ", MsgBoxStyle.Exclamation, "Informacion no encontrada")
            Else
                DescargarXML_NCR = cmd2.Parameters("@sXml").Value
            End If
        End If
        cmd2 = Nothing
        Exit Function
ErrDescargarXML_NCR:
        cmd2 = Nothing
        MsgBox("Error: " & Err.Description, MsgBoxStyle.Exclamation, "DescargarXML_NCR")
        DescargarXML_NCR = ""
    End Function

    ''' <summary>
    ''' All three return handlers call ResetTABS(0), the counterpart of the ResetTABS(1) call in
    ''' ConsultarRebate.
    ''' </summary>
    Private Sub btnFinalizarConsulta_Click(sender As Object, e As EventArgs)
        ResetTABS(0)
    End Sub

    Private Sub btnRegresarDeTotal_Click(sender As Object, e As EventArgs) Handles btnRegresar.Click
        ResetTABS(0)
    End Sub

    Private Sub btnRegresarDeNotas_Click(sender As Object, e As EventArgs)
        ResetTABS(0)
    End Sub

    ''' <summary>
    ''' Loads the selected contract and asks for confirmation. Only a Yes answer generates the note,
    ''' passing 2 as the second argument. The grid is then reloaded so the new poliza values appear.
    ''' </summary>
    Private Sub BtnCancelarProvision_Click(sender As Object, e As EventArgs) Handles BtnCancelarProvision.Click
        If dgvRebates.Rows.Count <= 0 Then
            Exit Sub
        End If
        AsignarDatosRebate()
        If MsgBox("Deseas Generar la Poliza de Cancelación de Provision para el Rebate con Numero de contrato " + NumeroContrato + "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = vbYes Then
            RBT_Genera_Nota_Provision(NumeroContrato, 2)
            RellenadgvRebates()
        End If
    End Sub

    ''' <summary>
    ''' Lists reclaimed invoices and whether each has a signed image. Unlike the other queries in
    ''' this form, it passes filter values as SqlCommand parameters.
    ''' </summary>
    Public Sub RellenarGridFacturas()
        On Error GoTo ErrRellenarGridFacturas
        Dim swSQL As String
        Dim Row As String

        swSQL = " select F.movimiento'Factura',F.folio,F.fecha,F.id_sucursal,F.id_cliente,F.nomfac, R.FacturaFirmada 'IMG',"
        swSQL += " (case when R.FacturaFirmada is  null then 'NO IMG' else 'VER IMG' end)'AccionIMG' ,  "
        ' Builds Periodo as the four-digit year plus a two-digit month. REPLICATE pads a single
        ' digit, so month 3 becomes '03' and month 11 stays '11'.
        swSQL += " convert(nvarchar(4),year(F.fecha)) + " _
                & " REPLICATE('0',2- len(convert(nvarchar(2),MONTH(F.fecha))) )  +convert(nvarchar(2),MONTH(F.fecha)) Periodo "
        swSQL += " From rbt.RbtRebateReclamado R"
        swSQL += " Join facturas F on R.Factura=F.movimiento"
        swSQL += " Where len(rtrim(R.NumeroContrato))>0 "
        ' Each optional clause here is paired with a matching AddWithValue below under the same
        ' test. Both sides must change together, or the query will reference an undeclared
        ' parameter.
        If Len(Trim(rebate)) > 0 Then
            swSQL += " and R.NumeroContrato = @NumeroContrato"
        End If

        If Len(Trim(cmbperiodofactura.Text)) > 0 Then
            swSQL += " and R.Periodo = @Periodo"
        End If

        ' 'TODAS' in the branch combo means no branch filter. Any other text is passed through
        ' QuitaCaracterACadena before being used as @id_sucursal.
        If cmbSucursales.Text <> "TODAS" Then
            swSQL += " And F.id_sucursal = @id_sucursal"
        End If

        If chkSinImagen.Checked Then
            swSQL += " and R.FacturaFirmada is null "
        End If
        swSQL += " order by  id_sucursal, fecha, folio "

        Dim cmd As New SqlCommand(swSQL, Glb_cnnServer())
        If Len(Trim(rebate)) > 0 Then
            cmd.Parameters.AddWithValue("@NumeroContrato", NumeroContrato)
        End If
        If Len(Trim(cmbperiodofactura.Text)) > 0 Then
            cmd.Parameters.AddWithValue("@Periodo", cmbperiodofactura.Text)
        End If
        If cmbSucursales.Text <> "TODAS" Then
            cmd.Parameters.AddWithValue("@id_sucursal", QuitaCaracterACadena(cmbSucursales.Text))
        End If
        Dim rs As SqlDataReader
        rs = cmd.ExecuteReader()
        Dim i As Integer = 0
        Cursor = Cursors.WaitCursor
        dgvFacturasFirmadas.Rows.Clear()
        If rs.HasRows Then
            Do While rs.Read()
                Row = i + 1
                ' The ninth column receives the fixed text 'Subir Factura' for every row.
                dgvFacturasFirmadas.Rows.Add(rs("Factura"),
                                    rs("folio"),
                                    Format(rs("fecha"), "dd/MM/yyyy"),
                                    rs("id_sucursal"),
                                    rs("id_cliente"),
                                    rs("nomfac"),
                                    rs("IMG"),
                                    rs("AccionIMG"),
                                    "Subir Factura",
                                    rs("Periodo")
                                    )
                ' Rows without an image show red text on WhiteSmoke, and rows with one show dark
                ' green text on white.
                If Trim(rs("AccionIMG")).ToUpper = "NO IMG" Then
                    Me.dgvFacturasFirmadas.Rows(Me.dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.BackColor = Color.WhiteSmoke
                    Me.dgvFacturasFirmadas.Rows(Me.dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.Red
                Else
                    Me.dgvFacturasFirmadas.Rows(Me.dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.BackColor = Color.White
                    Me.dgvFacturasFirmadas.Rows(Me.dgvFacturasFirmadas.Rows.Count - 1).DefaultCellStyle.ForeColor = Color.DarkGreen
                End If
                i = i + 1
            Loop
        End If

        Cursor = Cursors.Default
        rs.Close()
        rs = Nothing
        cmd = Nothing
        Exit Sub
ErrRellenarGridFacturas:
        Cursor = Cursors.Default
        cmd = Nothing
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Error ( RellenarGridFacturas )")
    End Sub
End Class
