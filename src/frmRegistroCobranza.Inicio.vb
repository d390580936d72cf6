' Sets up and drives a Windows Forms screen for registering and querying bank collection
' movements. On load, the form styles its grids, adds columns to two in-memory tables, fills its
' combo boxes through shared helpers and reads the product/service defaults. Two pairs of helpers
' switch the screen between browsing and editing: the Acciones pair toggles the toolbar, and the
' Opciones pair toggles Aceptar/Cancelar. ActivaControles unlocks header fields according to
' AccionMovimientoCob. EstableceSql turns the query-tab filters into the SELECT text that the
' refresh button's RellenaGrid relies on.
Imports Azure.Storage.Blobs
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing.Imaging
Imports System.Net.Mail
Imports Clases

Partial Public Class frmRegistroCobranza
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in the class can attach to this button's events.
    ''' </summary>
    Private WithEvents cmdEnviarEmailContactos As Button

    ''' <summary>
    ''' Columns are looked up by name, so renaming a designer column makes the indexer return
    ''' Nothing and the next DefaultCellStyle access throws. Amount columns are right-aligned and
    ''' key or status columns are centred.
    ''' </summary>
    Private Sub FormateaGrid()
        Grid.Columns("ColTotal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid.Columns("ColEstatus").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColFum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColMovimiento").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColId_Cliente").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColId_Cuenta").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.Columns("ColTC").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        GridPoliza.Columns("ColRenglon").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridPoliza.Columns("ColDebe").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPoliza.Columns("ColHaber").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPoliza.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)

        GridAplicaciones.DefaultCellStyle.Font = New Font("Arial", 8.25, FontStyle.Regular)
    End Sub
    ''' <summary>
    ''' Adds columns to dtRelCfdi and dtAplicaciones, which must already exist. Calling this a
    ''' second time throws, because DataColumnCollection.Add rejects duplicate names, so Load calls
    ''' it exactly once. Every column is typed String, so balances and applied amounts are kept as
    ''' text.
    ''' </summary>
    Public Sub CrearDtRel()
        dtRelCfdi.Columns.Add("Cve_Documento", GetType(String))
        dtRelCfdi.Columns.Add("Cve_Documento_Rel", GetType(String))
        dtRelCfdi.Columns.Add("UUID_Rel", GetType(String))

        dtAplicaciones.Columns.Add("Cve_Documento", GetType(String))
        dtAplicaciones.Columns.Add("Saldo_Docto", GetType(String))
        dtAplicaciones.Columns.Add("Aplicacon", GetType(String))
    End Sub
    ''' <summary>
    ''' Puts the capture fields back to defaults. Setting SelectedIndex to 0 needs each of those
    ''' combos to hold at least one item; only CboFormaPago is checked first.
    ''' </summary>
    Private Sub Reset()
        DpFecha.Value = Date.Today
        TxtNombreCliente.Text = ""
        TxtConcepto.Text = ""
        TxtCliente.Text = ""
        TxtRfcCliente.Text = ""
        txtEstatusCliente.Text = ""
        CboCuentas.SelectedIndex = -1
        cboSucursal.SelectedIndex = 0
        If CboFormaPago.Items.Count > 0 Then CboFormaPago.SelectedIndex = 0
        listCfdiRelacionados.DataSource = Nothing
        dtRelCfdi.Rows.Clear()
        CboBancos.SelectedIndex = 0
        txtRfcBanco.Text = ""
        CboMoneda.SelectedIndex = 0
        ' The numbers become the strings "0" and "1" through implicit conversion. An exchange rate
        ' of 1 matches the default currency chosen just above.
        TxtImporteAplicado.Text = 0
        TxtImporteXaplicar.Text = 0
        TxtTotalDepositoPesos.Text = 0
        txtTipoCambio.Text = 1
        CboMoneda.SelectedIndex = 0
        ' New movements start in status CAPTURA, which is also the status filter Load preselects
        ' for queries.
        txtEstatus.Text = "CAPTURA"
        lblPoliza.Text = ""
        GridPoliza.Rows.Clear()
        GridAplicaciones.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Runs CrearDtRel before any code touches dtRelCfdi or dtAplicaciones, and fills the combos
    ''' before Reset-style code selects indexes in them.
    ''' </summary>
    Private Sub frmRegistroCobranza_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' For the INCLUYENTE profile, EvaluarAcciones receives the form name and the four action
        ' buttons.
        If UCase(Trim(Glb_TipoPerfil)) = "INCLUYENTE" Then
            Call VOficina.EvaluarAcciones(Me.Name, cmdNuevo, cmdModificar, cmdConsultar, cmdEliminar)
        End If

        Call btnMostrar(cmdRefrescar)
        Call FormateaGrid()
        Call CrearDtRel()

        CboEstatusConsulta.Text = "CAPTURA"

        ' The capture combos pass False as their third argument, while the query-tab combos
        ' (CboCuentasConsultas, cboMonedaConsulta, CboSucursalesConsultas) pass True.
        Call pubRellenarCboCtaBancos(CboCuentas, Glb_Usuario, False, "", "")
        Call pubRellenarCboCtaBancos(CboCuentasConsultas, Glb_Usuario, True, "", "")
        Call CargarBancos(CboBancos)
        Call pubRellenarCboCatalogos(cboUsoCfdi, "USO_CFDI_PAGO", False)
        Call pubRellenarCboCatalogos(CboFormaPago, "FORMAPAGO", False)
        Call pubRellenarCboCatalogos(CboMoneda, "MONEDA", False)

        Call pubRellenarCboCatalogos(cboMonedaConsulta, "MONEDA", True)
        Call pubRellenarCboSucursales(cboSucursal, False, Glb_TipoSucursales_Clientes)
        Call pubRellenarCboSucursales(CboSucursalesConsultas, True, Glb_TipoSucursales_Clientes)
        cboMonedaConsulta.SelectedIndex = 0

        'Clave Producto servicio para registros de cobranza 
        Dim vArticulo(6) As String
        ' The array returned by pubTraerArticuloActividad replaces the one sized above. Only its
        ' first three entries are read: product/service key, description and sales unit.
        vArticulo = pubTraerArticuloActividad()
        txtCveProdServ.Text = vArticulo(0)
        txtDescripcionServicio.Text = vArticulo(1)
        CboUnidadVta.Text = vArticulo(2)
        'fin....

        Call pubRellenarCboCatalogos(cboTipoRelacionCFDI, "TIPO_RELACION_CFDI_PAGO", False)

        If UCase(Trim(Glb_TipoPerfil)) = "INCLUYENTE" Then
            Call VOficina.EvaluarAcciones(Me.Name, cmdNuevo, cmdModificar, cmdConsultar, cmdEliminar)
        End If
    End Sub

    ''' <summary>
    ''' Heights cascade from the form down, each level leaving a 40-pixel margin. For example, a
    ''' 700-pixel form with a 60-pixel FrameAcciones gives an SSTab of 600. A 200-pixel
    ''' FrameEncabezados then gives a FrameArticulos of 360, the policy grid stays at 135, and
    ''' GridAplicaciones gets the remaining 225. On Error Resume Next lets any failed assignment be
    ''' skipped so that the rest still run.
    ''' </summary>
    Private Sub frmRegistroCobranza_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        On Error Resume Next

        SSTab.Height = Me.Height - FrameAcciones.Height - 40
        Grid.Height = SSTab.Height - FrameConsultas.Height - 40

        FrameArticulos.Height = SSTab.Height - FrameEncabezados.Height - 40

        GridPoliza.Height = 135
        GridAplicaciones.Height = FrameArticulos.Height - GridPoliza.Height
    End Sub


    ''' <summary>
    ''' Re-enables the browse toolbar; it is the counterpart of DesActivaAcciones.
    ''' </summary>
    Private Sub ActivaAcciones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdConsultar.Enabled = True
        cmdEliminar.Enabled = True
        cmdRefrescar.Enabled = True
        CmdReporte.Enabled = True
        BtnExporta_a_Excel.Enabled = True

    End Sub

    ''' <summary>
    ''' Enables confirm and cancel while a movement is being edited.
    ''' </summary>
    Private Sub ActivaOpciones()
        CmdAceptar.Enabled = True
        CmdCancela.Enabled = True
    End Sub

    Private Sub DesActivaAcciones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdConsultar.Enabled = False
        cmdEliminar.Enabled = False
        CmdReporte.Enabled = False
        cmdRefrescar.Enabled = False
        BtnExporta_a_Excel.Enabled = False
    End Sub

    Private Sub DesActivaOpciones()
        CmdAceptar.Enabled = False
        CmdCancela.Enabled = False
    End Sub

    ''' <summary>
    ''' Chooses which header controls open according to the current mode. Controls not named in a
    ''' branch keep whatever state they already had.
    ''' </summary>
    Private Sub ActivaControles()
        FrameEncabezados.Enabled = True

        ' When adding, FrameArticulos stays disabled, so applications and the policy cannot be
        ' touched during creation.
        If AccionMovimientoCob = Accion.Agregar Then
            FrameArticulos.Enabled = False
            cboSucursal.Enabled = True
            BtnBuscarCliente.Enabled = True
            btnAdd.Enabled = True
            btnDel.Enabled = True
            cboTipoRelacionCFDI.Enabled = True
            cboUsoCfdi.Enabled = True
            CboFormaPago.Enabled = True
            CboMoneda.Enabled = True
            txtTipoCambio.Enabled = True
            CboUnidadVta.Enabled = True

        ElseIf AccionMovimientoCob = Accion.Actualizar Then
            DpFecha.Enabled = True
            btnAdd.Enabled = True
            btnDel.Enabled = True
            cboTipoRelacionCFDI.Enabled = True
            cboUsoCfdi.Enabled = True
            CboFormaPago.Enabled = True
            CboMoneda.Enabled = True
            txtTipoCambio.Enabled = True
            CboUnidadVta.Enabled = True
            TxtConcepto.Enabled = True
            tabE.Enabled = True
            CboBancos.Enabled = True
            CboCuentas.Enabled = True
            txtRfcBanco.Enabled = True
            cboSucursal.Enabled = False

            ' Once applications exist, the client, currency and exchange rate are locked because
            ' those rows were made under them. With no applications the client, currency and
            ' exchange rate can still change.
            If GridAplicaciones.Rows.Count > 0 Then
                TxtCliente.Enabled = False
                BtnBuscarCliente.Enabled = False
                CboMoneda.Enabled = False
                txtTipoCambio.Enabled = False
            Else
                TxtCliente.Enabled = True
                BtnBuscarCliente.Enabled = True
                CboMoneda.Enabled = True
                txtTipoCambio.Enabled = True
            End If

            btnAplicar.Visible = True
            btnDesaplicar.Visible = True
            FrameArticulos.Enabled = True
        ElseIf AccionMovimientoCob = 10 Then
            'Cambio de cliente
            DpFecha.Enabled = True
            btnAdd.Enabled = True
            btnDel.Enabled = True
            cboTipoRelacionCFDI.Enabled = True
            cboUsoCfdi.Enabled = True
            CboFormaPago.Enabled = True
            CboMoneda.Enabled = True
            txtTipoCambio.Enabled = True
            CboUnidadVta.Enabled = True
            TxtConcepto.Enabled = True
            tabE.Enabled = True
            CboBancos.Enabled = True
            CboCuentas.Enabled = True
            txtRfcBanco.Enabled = True
            cboSucursal.Enabled = False

            TxtCliente.Enabled = False
            BtnBuscarCliente.Enabled = False
            CboMoneda.Enabled = False
            txtTipoCambio.Enabled = False

            btnAplicar.Visible = False
            btnDesaplicar.Visible = False
            FrameArticulos.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Only disables the header frame as a whole and hides the apply buttons. Individual controls
    ''' keep their Enabled flags until ActivaControles sets them again.
    ''' </summary>
    Private Sub DesActivaControles()
        FrameEncabezados.Enabled = False
        btnAplicar.Visible = False
        btnDesaplicar.Visible = False
    End Sub

    Private Sub CmdRefrescar_Click(sender As Object, e As EventArgs) Handles cmdRefrescar.Click
        Call RellenaGrid()
    End Sub

    ''' <summary>
    ''' Builds the query text by concatenation. Text filters are quoted, and any single quote inside
    ''' them is doubled. Coalesce returns empty strings instead of NULL for the optional columns, so
    ''' the grid never receives DBNull for them.
    ''' </summary>
    Private Function EstableceSql() As String
        Dim vSql As String
        vSql = " Select Coalesce(S.TempAccion,'') as Accion,Coalesce(S.TempAutorizado,'') as Autorizado,B.id_cuenta, "
        vSql = vSql + " b.Cuenta,     "
        vSql = vSql + " b.Nombre,     "
        vSql = vSql + " s.Cve_Documento as movimiento, "
        vSql = vSql + " s.id_sucursal,"
        vSql = vSql + " s.sEstatus ESTATUS,    "
        vSql = vSql + " s.fecha,s.fechapoliza,    "
        vSql = vSql + " c.id_cliente, "
        vSql = vSql + " c.nombre as Nombrecliente,C.RFC,"
        vSql = vSql + " s.tipodoc as tipo,"
        vSql = vSql + " coalesce(s.CFDI_UUID,'') as UUID,coalesce(cfdi_canc_acuse,'') as cfdi_canc_acuse, "
        vSql = vSql + " s.moneda,"
        vSql = vSql + " s.total,"
        vSql = vSql + " s.tcambio,    "
        vSql = vSql + " s.concepto,   "
        vSql = vSql + " s.fum,        "
        vSql = vSql + " s.id_usuario ,Coalesce(S.Poliza,'') as Poliza,Coalesce(S.PolizaCancelacion,'') as CPoliza, "
        vSql = vSql + " coalesce(S.c_ClaveCancelacion,'') as c_ClaveCancelacion,"
        vSql = vSql + " coalesce(S.RazonCancelacion ,'') as RazonCancelacion,"
        ' This scalar subquery fetches the UUID of an active type-04 relation that points at the
        ' movement. If more than one row matched, SQL Server would raise an error.
        vSql = vSql + " Coalesce((select uuid  from CLI_CFDI_Relacionados where c_TipoRelacion ='04' and Cve_Documento_Rel = S.Cve_Documento  and estatus=1),'') as UUID_RelCANC "

        vSql = vSql + " From CLI_EdoCta S    "
        vSql = vSql + " INNER JOIN Clientes C on C.Id_Cliente=S.Id_Cliente "
        vSql = vSql + " INNER JOIN Ctabancos B on S.id_cuentabancos=B.id_cuenta and B.Id_Empresa =S.Id_Empresa "
        vSql = vSql & " Where s.id_empresa='" & Replace(Glb_Id_Empresa.Trim, "'", "''") & "'"
        ' Only movements of series TESO are listed.
        vSql = vSql + " And s.SERIE ='TESO'"

        If cboMonedaConsulta.Text.Trim.ToUpper <> "TODOS" And cboMonedaConsulta.Text.Trim.ToUpper <> "TODAS" And cboMonedaConsulta.Text.Trim <> "" Then
            vSql = vSql & " And s.c_Moneda     = '" & Replace(Trim(CStr(cboMonedaConsulta.SelectedValue)), "'", "''") & "'"
        End If

        If TxtClienteConsulta.Text.Trim.Length > 0 Then
            vSql = vSql & " And s.id_cliente     = '" & Replace(TxtClienteConsulta.Text.Trim, "'", "''") & "'"
        End If

        If chkPorCuentaBancaria.Checked = True Then
            ' SelectedValue is compared and appended through late binding, without quotes, so the
            ' account id goes into the SQL as a number.
            If CboCuentasConsultas.SelectedValue > 0 Then
                vSql = vSql + " And s.Id_CuentaBancos     = " & CboCuentasConsultas.SelectedValue
            End If
        End If

        ' Unlike the currency filter, the branch filter compares against the combo's displayed
        ' text.
        If CboSucursalesConsultas.Text.Trim.ToUpper <> "TODAS" And CboSucursalesConsultas.Text.Trim.Length > 0 Then
            vSql = vSql + " And s.id_sucursal = '" & Replace(CboSucursalesConsultas.Text.Trim, "'", "''") & "'"
        End If

        If UCase(Trim(CboEstatusConsulta.Text)) <> "TODOS" Then
            vSql = vSql + " And s.sestatus= '" & Replace(Trim(CboEstatusConsulta.Text), "'", "''") & "'"
        End If
        ' The two bounds cover whole days, from 00:00:00 on the start date to 23:59:59 on the end
        ' date. Both use the yyyy/MM/dd format.
        vSql = vSql + " And s.Fecha >= '" & Format(DpFechaIni.Value, "yyyy/MM/dd") & " 00:00:00'"
        vSql = vSql + " And s.Fecha <= '" & Format(DpFechaFin.Value, "yyyy/MM/dd") & " 23:59:59' "
        If chkFactPendTimbrar.Checked Then
            ' A UUID that is empty or blank after trimming counts as not yet stamped.
            vSql = vSql & " and len(rtrim(Coalesce(S.CFDI_UUID,''))) =0 "
        End If
        vSql = vSql + " Order by S.Fecha,S.Id_Cuentabancos "

        EstableceSql = vSql
    End Function


End Class
