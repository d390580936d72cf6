<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConciliacionManual
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConciliacionManual))
        Dim DataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Me.SSTab = New TabControl()
        Me.TabTablas = New TabPage()
        Me.GridBancos = New DataGridView()
        Me.ColConciliarBancos = New DataGridViewTextBoxColumn()
        Me.ColFechaBancos = New DataGridViewTextBoxColumn()
        Me.ColReferenciaBancos = New DataGridViewTextBoxColumn()
        Me.ColFechaBancosBancos = New DataGridViewTextBoxColumn()
        Me.ColCargoBancos = New DataGridViewTextBoxColumn()
        Me.ColAbonoBancos = New DataGridViewTextBoxColumn()
        Me.ColConceptoBancos = New DataGridViewTextBoxColumn()
        Me.ColNombreBancos = New DataGridViewTextBoxColumn()
        Me.ColClaveBancos = New DataGridViewTextBoxColumn()
        Me.ColSistemaBancos = New DataGridViewTextBoxColumn()
        Me.ColMovimientoBancos = New DataGridViewTextBoxColumn()
        Me.ColAutoNumSucBancos = New DataGridViewTextBoxColumn()
        Me.ColPolizaBancos = New DataGridViewTextBoxColumn()
        Me.ColFechaPolizaBancos = New DataGridViewTextBoxColumn()
        Me.GridLibros = New DataGridView()
        Me.FrameConsultas = New GroupBox()
        Me.GroupBox1 = New GroupBox()
        Me.rdoBancos = New RadioButton()
        Me.rdoLibros = New RadioButton()
        Me.BtnExporta_a_Excel = New Button()
        Me.ChkUsarCantidades = New RadioButton()
        Me.ChkUsarReferencia = New RadioButton()
        Me.Cmd_AmarrarMovimientos = New Button()
        Me.Label11 = New Label()
        Me.Cmd_Conciliar = New Button()
        Me.Txt_Diferencia = New TextBox()
        Me.Label7 = New Label()
        Me.Label6 = New Label()
        Me.Label4 = New Label()
        Me.Label1 = New Label()
        Me.Cmd_Limpiar = New Button()
        Me.Barra = New ProgressBar()
        Me.DpFechaFin = New DateTimePicker()
        Me.Label10 = New Label()
        Me.Label2 = New Label()
        Me.TxtValorMaximo = New TextBox()
        Me.TxtValorMinimo = New TextBox()
        Me.Label8 = New Label()
        Me.Txt_TotalBancos = New TextBox()
        Me.Txt_TotalLibros = New TextBox()
        Me.Label9 = New Label()
        Me.Txt_AbonosBancos = New TextBox()
        Me.Txt_NumAbonosBancos = New TextBox()
        Me.Txt_CargosBancos = New TextBox()
        Me.Txt_NumCargosBancos = New TextBox()
        Me.Label3 = New Label()
        Me.Txt_AbonosLibros = New TextBox()
        Me.Txt_NumAbonosLibros = New TextBox()
        Me.Txt_CargosLibros = New TextBox()
        Me.Txt_NumCargosLibros = New TextBox()
        Me.CmdSalir = New Button()
        Me.Label5 = New Label()
        Me.CboCuentaConsulta = New ComboBox()
        Me.CmdRefrescar = New Button()
        Me.ColConciliarLibros = New DataGridViewTextBoxColumn()
        Me.ColFechaLibros = New DataGridViewTextBoxColumn()
        Me.ColReferenciaLibros = New DataGridViewTextBoxColumn()
        Me.ColFechaLibrosBancos = New DataGridViewTextBoxColumn()
        Me.ColCargoLibros = New DataGridViewTextBoxColumn()
        Me.ColAbonoLibros = New DataGridViewTextBoxColumn()
        Me.ColConceptoLibros = New DataGridViewTextBoxColumn()
        Me.ColNombreLibros = New DataGridViewTextBoxColumn()
        Me.ColClaveLibros = New DataGridViewTextBoxColumn()
        Me.ColSistemaLibros = New DataGridViewTextBoxColumn()
        Me.ColMovimientoLibros = New DataGridViewTextBoxColumn()
        Me.ColAutonumSucLibros = New DataGridViewTextBoxColumn()
        Me.ColPolizaLibros = New DataGridViewTextBoxColumn()
        Me.ColFechaPolizaLibros = New DataGridViewTextBoxColumn()
        Me.Col_Id_Cliente = New DataGridViewTextBoxColumn()
        Me.Col_Cliente = New DataGridViewTextBoxColumn()
        Me.Col_RFC = New DataGridViewTextBoxColumn()
        Me.Col_c_FormaPago = New DataGridViewTextBoxColumn()
        Me.Col_FormaPago = New DataGridViewTextBoxColumn()
        Me.SSTab.SuspendLayout()
        Me.TabTablas.SuspendLayout()
        CType(Me.GridBancos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrameConsultas.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        ' 
        ' SSTab
        ' 
        Me.SSTab.Controls.Add(Me.TabTablas)
        Me.SSTab.Dock = DockStyle.Top
        Me.SSTab.Location = New Point(0, 0)
        Me.SSTab.Margin = New Padding(4, 4, 4, 4)
        Me.SSTab.Name = "SSTab"
        Me.SSTab.SelectedIndex = 0
        Me.SSTab.Size = New Size(1358, 294)
        Me.SSTab.TabIndex = 0
        ' 
        ' TabTablas
        ' 
        Me.TabTablas.Controls.Add(Me.GridBancos)
        Me.TabTablas.Controls.Add(Me.GridLibros)
        Me.TabTablas.Location = New Point(4, 25)
        Me.TabTablas.Margin = New Padding(4, 4, 4, 4)
        Me.TabTablas.Name = "TabTablas"
        Me.TabTablas.Padding = New Padding(4, 4, 4, 4)
        Me.TabTablas.Size = New Size(1350, 265)
        Me.TabTablas.TabIndex = 0
        Me.TabTablas.Text = "Reporte de Conciliacion Bancaria Libros y Bancos"
        Me.TabTablas.UseVisualStyleBackColor = True
        ' 
        ' GridBancos
        ' 
        Me.GridBancos.AllowUserToAddRows = False
        Me.GridBancos.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridBancos.Columns.AddRange(New DataGridViewColumn() {Me.ColConciliarBancos, Me.ColFechaBancos, Me.ColReferenciaBancos, Me.ColFechaBancosBancos, Me.ColCargoBancos, Me.ColAbonoBancos, Me.ColConceptoBancos, Me.ColNombreBancos, Me.ColClaveBancos, Me.ColSistemaBancos, Me.ColMovimientoBancos, Me.ColAutoNumSucBancos, Me.ColPolizaBancos, Me.ColFechaPolizaBancos})
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = SystemColors.Window
        DataGridViewCellStyle1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle1.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(255))
        DataGridViewCellStyle1.SelectionForeColor = Color.Black
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.False
        Me.GridBancos.DefaultCellStyle = DataGridViewCellStyle1
        Me.GridBancos.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.GridBancos.Location = New Point(523, 5)
        Me.GridBancos.Margin = New Padding(4, 4, 4, 4)
        Me.GridBancos.Name = "GridBancos"
        Me.GridBancos.RowTemplate.DefaultCellStyle.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        Me.GridBancos.RowTemplate.DefaultCellStyle.SelectionBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.GridBancos.RowTemplate.DefaultCellStyle.SelectionForeColor = Color.Black
        Me.GridBancos.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.GridBancos.Size = New Size(512, 251)
        Me.GridBancos.StandardTab = True
        Me.GridBancos.TabIndex = 2
        ' 
        ' ColConciliarBancos
        ' 
        Me.ColConciliarBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColConciliarBancos.Frozen = True
        Me.ColConciliarBancos.HeaderText = "Conc"
        Me.ColConciliarBancos.Name = "ColConciliarBancos"
        Me.ColConciliarBancos.Width = 69
        ' 
        ' ColFechaBancos
        ' 
        Me.ColFechaBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColFechaBancos.Frozen = True
        Me.ColFechaBancos.HeaderText = "Fecha"
        Me.ColFechaBancos.Name = "ColFechaBancos"
        Me.ColFechaBancos.Width = 76
        ' 
        ' ColReferenciaBancos
        ' 
        Me.ColReferenciaBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColReferenciaBancos.HeaderText = "Referencia"
        Me.ColReferenciaBancos.Name = "ColReferenciaBancos"
        Me.ColReferenciaBancos.Width = 106
        ' 
        ' ColFechaBancosBancos
        ' 
        Me.ColFechaBancosBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColFechaBancosBancos.HeaderText = "Fecha_Banco"
        Me.ColFechaBancosBancos.Name = "ColFechaBancosBancos"
        Me.ColFechaBancosBancos.Width = 124
        ' 
        ' ColCargoBancos
        ' 
        Me.ColCargoBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColCargoBancos.HeaderText = "Cargo"
        Me.ColCargoBancos.Name = "ColCargoBancos"
        Me.ColCargoBancos.Width = 75
        ' 
        ' ColAbonoBancos
        ' 
        Me.ColAbonoBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColAbonoBancos.HeaderText = "Abono"
        Me.ColAbonoBancos.Name = "ColAbonoBancos"
        Me.ColAbonoBancos.Width = 78
        ' 
        ' ColConceptoBancos
        ' 
        Me.ColConceptoBancos.HeaderText = "Concepto"
        Me.ColConceptoBancos.Name = "ColConceptoBancos"
        Me.ColConceptoBancos.Width = 240
        ' 
        ' ColNombreBancos
        ' 
        Me.ColNombreBancos.HeaderText = "Nombre"
        Me.ColNombreBancos.Name = "ColNombreBancos"
        Me.ColNombreBancos.Width = 200
        ' 
        ' ColClaveBancos
        ' 
        Me.ColClaveBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColClaveBancos.HeaderText = "Clave"
        Me.ColClaveBancos.Name = "ColClaveBancos"
        Me.ColClaveBancos.Width = 72
        ' 
        ' ColSistemaBancos
        ' 
        Me.ColSistemaBancos.HeaderText = "Sistema"
        Me.ColSistemaBancos.Name = "ColSistemaBancos"
        Me.ColSistemaBancos.Width = 80
        ' 
        ' ColMovimientoBancos
        ' 
        Me.ColMovimientoBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColMovimientoBancos.HeaderText = "Movimiento"
        Me.ColMovimientoBancos.Name = "ColMovimientoBancos"
        Me.ColMovimientoBancos.Width = 108
        ' 
        ' ColAutoNumSucBancos
        ' 
        Me.ColAutoNumSucBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColAutoNumSucBancos.HeaderText = "AutonumSuc"
        Me.ColAutoNumSucBancos.Name = "ColAutoNumSucBancos"
        Me.ColAutoNumSucBancos.Width = 117
        ' 
        ' ColPolizaBancos
        ' 
        Me.ColPolizaBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColPolizaBancos.HeaderText = "Poliza"
        Me.ColPolizaBancos.Name = "ColPolizaBancos"
        Me.ColPolizaBancos.Width = 75
        ' 
        ' ColFechaPolizaBancos
        ' 
        Me.ColFechaPolizaBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColFechaPolizaBancos.HeaderText = "Fecha_Poliza"
        Me.ColFechaPolizaBancos.Name = "ColFechaPolizaBancos"
        Me.ColFechaPolizaBancos.Width = 122
        ' 
        ' GridLibros
        ' 
        Me.GridLibros.AllowUserToAddRows = False
        Me.GridLibros.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridLibros.Columns.AddRange(New DataGridViewColumn() {Me.ColConciliarLibros, Me.ColFechaLibros, Me.ColReferenciaLibros, Me.ColFechaLibrosBancos, Me.ColCargoLibros, Me.ColAbonoLibros, Me.ColConceptoLibros, Me.ColNombreLibros, Me.ColClaveLibros, Me.ColSistemaLibros, Me.ColMovimientoLibros, Me.ColAutonumSucLibros, Me.ColPolizaLibros, Me.ColFechaPolizaLibros, Me.Col_Id_Cliente, Me.Col_Cliente, Me.Col_RFC, Me.Col_c_FormaPago, Me.Col_FormaPago})
        DataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = SystemColors.Window
        DataGridViewCellStyle2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle2.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(255))
        DataGridViewCellStyle2.SelectionForeColor = Color.Black
        DataGridViewCellStyle2.WrapMode = DataGridViewTriState.False
        Me.GridLibros.DefaultCellStyle = DataGridViewCellStyle2
        Me.GridLibros.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.GridLibros.Location = New Point(4, 5)
        Me.GridLibros.Margin = New Padding(4, 4, 4, 4)
        Me.GridLibros.Name = "GridLibros"
        Me.GridLibros.RowTemplate.DefaultCellStyle.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        Me.GridLibros.RowTemplate.DefaultCellStyle.SelectionBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.GridLibros.RowTemplate.DefaultCellStyle.SelectionForeColor = Color.Black
        Me.GridLibros.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.GridLibros.Size = New Size(512, 251)
        Me.GridLibros.StandardTab = True
        Me.GridLibros.TabIndex = 1
        ' 
        ' FrameConsultas
        ' 
        Me.FrameConsultas.Controls.Add(Me.GroupBox1)
        Me.FrameConsultas.Controls.Add(Me.ChkUsarCantidades)
        Me.FrameConsultas.Controls.Add(Me.ChkUsarReferencia)
        Me.FrameConsultas.Controls.Add(Me.Cmd_AmarrarMovimientos)
        Me.FrameConsultas.Controls.Add(Me.Label11)
        Me.FrameConsultas.Controls.Add(Me.Cmd_Conciliar)
        Me.FrameConsultas.Controls.Add(Me.Txt_Diferencia)
        Me.FrameConsultas.Controls.Add(Me.Label7)
        Me.FrameConsultas.Controls.Add(Me.Label6)
        Me.FrameConsultas.Controls.Add(Me.Label4)
        Me.FrameConsultas.Controls.Add(Me.Label1)
        Me.FrameConsultas.Controls.Add(Me.Cmd_Limpiar)
        Me.FrameConsultas.Controls.Add(Me.Barra)
        Me.FrameConsultas.Controls.Add(Me.DpFechaFin)
        Me.FrameConsultas.Controls.Add(Me.Label10)
        Me.FrameConsultas.Controls.Add(Me.Label2)
        Me.FrameConsultas.Controls.Add(Me.TxtValorMaximo)
        Me.FrameConsultas.Controls.Add(Me.TxtValorMinimo)
        Me.FrameConsultas.Controls.Add(Me.Label8)
        Me.FrameConsultas.Controls.Add(Me.Txt_TotalBancos)
        Me.FrameConsultas.Controls.Add(Me.Txt_TotalLibros)
        Me.FrameConsultas.Controls.Add(Me.Label9)
        Me.FrameConsultas.Controls.Add(Me.Txt_AbonosBancos)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumAbonosBancos)
        Me.FrameConsultas.Controls.Add(Me.Txt_CargosBancos)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumCargosBancos)
        Me.FrameConsultas.Controls.Add(Me.Label3)
        Me.FrameConsultas.Controls.Add(Me.Txt_AbonosLibros)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumAbonosLibros)
        Me.FrameConsultas.Controls.Add(Me.Txt_CargosLibros)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumCargosLibros)
        Me.FrameConsultas.Controls.Add(Me.CmdSalir)
        Me.FrameConsultas.Controls.Add(Me.Label5)
        Me.FrameConsultas.Controls.Add(Me.CboCuentaConsulta)
        Me.FrameConsultas.Controls.Add(Me.CmdRefrescar)
        Me.FrameConsultas.Dock = DockStyle.Bottom
        Me.FrameConsultas.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.FrameConsultas.Location = New Point(0, 437)
        Me.FrameConsultas.Margin = New Padding(4, 4, 4, 4)
        Me.FrameConsultas.Name = "FrameConsultas"
        Me.FrameConsultas.Padding = New Padding(4, 4, 4, 4)
        Me.FrameConsultas.Size = New Size(1358, 197)
        Me.FrameConsultas.TabIndex = 3
        Me.FrameConsultas.TabStop = False
        ' 
        ' GroupBox1
        ' 
        Me.GroupBox1.Controls.Add(Me.rdoBancos)
        Me.GroupBox1.Controls.Add(Me.rdoLibros)
        Me.GroupBox1.Controls.Add(Me.BtnExporta_a_Excel)
        Me.GroupBox1.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.GroupBox1.Location = New Point(1060, 11)
        Me.GroupBox1.Margin = New Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New Size(267, 176)
        Me.GroupBox1.TabIndex = 411
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Exportar información"
        ' 
        ' rdoBancos
        ' 
        Me.rdoBancos.AutoSize = True
        Me.rdoBancos.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.rdoBancos.Location = New Point(21, 68)
        Me.rdoBancos.Margin = New Padding(4, 4, 4, 4)
        Me.rdoBancos.Name = "rdoBancos"
        Me.rdoBancos.Size = New Size(155, 24)
        Me.rdoBancos.TabIndex = 412
        Me.rdoBancos.Text = "Exportar Bancos"
        Me.rdoBancos.UseVisualStyleBackColor = True
        ' 
        ' rdoLibros
        ' 
        Me.rdoLibros.AutoSize = True
        Me.rdoLibros.Checked = True
        Me.rdoLibros.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.rdoLibros.Location = New Point(21, 32)
        Me.rdoLibros.Margin = New Padding(4, 4, 4, 4)
        Me.rdoLibros.Name = "rdoLibros"
        Me.rdoLibros.Size = New Size(145, 24)
        Me.rdoLibros.TabIndex = 411
        Me.rdoLibros.TabStop = True
        Me.rdoLibros.Text = "Exportar Libros"
        Me.rdoLibros.UseVisualStyleBackColor = True
        ' 
        ' BtnExporta_a_Excel
        ' 
        Me.BtnExporta_a_Excel.BackColor = Color.White
        Me.BtnExporta_a_Excel.BackgroundImageLayout = ImageLayout.Stretch
        Me.BtnExporta_a_Excel.FlatAppearance.BorderColor = Color.Silver
        Me.BtnExporta_a_Excel.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.BtnExporta_a_Excel.FlatStyle = FlatStyle.Flat
        Me.BtnExporta_a_Excel.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.BtnExporta_a_Excel.Image = CType(resources.GetObject("BtnExporta_a_Excel.Image"), Image)
        Me.BtnExporta_a_Excel.ImageAlign = ContentAlignment.TopCenter
        Me.BtnExporta_a_Excel.Location = New Point(66, 114)
        Me.BtnExporta_a_Excel.Margin = New Padding(4, 4, 4, 4)
        Me.BtnExporta_a_Excel.Name = "BtnExporta_a_Excel"
        Me.BtnExporta_a_Excel.Size = New Size(114, 55)
        Me.BtnExporta_a_Excel.TabIndex = 410
        Me.BtnExporta_a_Excel.Text = "Exportar Excel"
        Me.BtnExporta_a_Excel.TextAlign = ContentAlignment.BottomCenter
        Me.BtnExporta_a_Excel.UseVisualStyleBackColor = False
        ' 
        ' ChkUsarCantidades
        ' 
        Me.ChkUsarCantidades.AutoSize = True
        Me.ChkUsarCantidades.Location = New Point(685, 107)
        Me.ChkUsarCantidades.Margin = New Padding(4, 4, 4, 4)
        Me.ChkUsarCantidades.Name = "ChkUsarCantidades"
        Me.ChkUsarCantidades.Size = New Size(348, 21)
        Me.ChkUsarCantidades.TabIndex = 11
        Me.ChkUsarCantidades.Text = "Amarrar los Movimientos en base a las Cantidades"
        Me.ChkUsarCantidades.UseVisualStyleBackColor = True
        ' 
        ' ChkUsarReferencia
        ' 
        Me.ChkUsarReferencia.AutoSize = True
        Me.ChkUsarReferencia.Checked = True
        Me.ChkUsarReferencia.Location = New Point(685, 82)
        Me.ChkUsarReferencia.Margin = New Padding(4, 4, 4, 4)
        Me.ChkUsarReferencia.Name = "ChkUsarReferencia"
        Me.ChkUsarReferencia.Size = New Size(344, 21)
        Me.ChkUsarReferencia.TabIndex = 10
        Me.ChkUsarReferencia.TabStop = True
        Me.ChkUsarReferencia.Text = "Amarrar los Movimientos Incluyendo la Referencia"
        Me.ChkUsarReferencia.UseVisualStyleBackColor = True
        ' 
        ' Cmd_AmarrarMovimientos
        ' 
        Me.Cmd_AmarrarMovimientos.BackColor = Color.White
        Me.Cmd_AmarrarMovimientos.FlatAppearance.BorderColor = Color.Silver
        Me.Cmd_AmarrarMovimientos.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.Cmd_AmarrarMovimientos.FlatStyle = FlatStyle.Flat
        Me.Cmd_AmarrarMovimientos.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Cmd_AmarrarMovimientos.Image = CType(resources.GetObject("Cmd_AmarrarMovimientos.Image"), Image)
        Me.Cmd_AmarrarMovimientos.ImageAlign = ContentAlignment.MiddleRight
        Me.Cmd_AmarrarMovimientos.Location = New Point(683, 137)
        Me.Cmd_AmarrarMovimientos.Margin = New Padding(4, 4, 4, 4)
        Me.Cmd_AmarrarMovimientos.Name = "Cmd_AmarrarMovimientos"
        Me.Cmd_AmarrarMovimientos.Size = New Size(173, 55)
        Me.Cmd_AmarrarMovimientos.TabIndex = 12
        Me.Cmd_AmarrarMovimientos.Text = "&Amarrar Movimientos"
        Me.Cmd_AmarrarMovimientos.TextAlign = ContentAlignment.MiddleLeft
        Me.Cmd_AmarrarMovimientos.UseVisualStyleBackColor = False
        ' 
        ' Label11
        ' 
        Me.Label11.AutoSize = True
        Me.Label11.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label11.Location = New Point(11, 139)
        Me.Label11.Margin = New Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New Size(63, 17)
        Me.Label11.TabIndex = 409
        Me.Label11.Text = "Abonos :"
        ' 
        ' Cmd_Conciliar
        ' 
        Me.Cmd_Conciliar.BackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.Cmd_Conciliar.FlatAppearance.BorderColor = Color.Silver
        Me.Cmd_Conciliar.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.Cmd_Conciliar.FlatStyle = FlatStyle.Flat
        Me.Cmd_Conciliar.Font = New Font("Tahoma", 10F, FontStyle.Bold)
        Me.Cmd_Conciliar.Image = CType(resources.GetObject("Cmd_Conciliar.Image"), Image)
        Me.Cmd_Conciliar.ImageAlign = ContentAlignment.TopCenter
        Me.Cmd_Conciliar.Location = New Point(857, 135)
        Me.Cmd_Conciliar.Margin = New Padding(4, 4, 4, 4)
        Me.Cmd_Conciliar.Name = "Cmd_Conciliar"
        Me.Cmd_Conciliar.Size = New Size(181, 57)
        Me.Cmd_Conciliar.TabIndex = 13
        Me.Cmd_Conciliar.Text = "&Conciliar"
        Me.Cmd_Conciliar.TextAlign = ContentAlignment.BottomCenter
        Me.Cmd_Conciliar.UseVisualStyleBackColor = False
        ' 
        ' Txt_Diferencia
        ' 
        Me.Txt_Diferencia.BackColor = Color.FromArgb(CByte(255), CByte(192), CByte(192))
        Me.Txt_Diferencia.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_Diferencia.ForeColor = Color.Maroon
        Me.Txt_Diferencia.Location = New Point(551, 166)
        Me.Txt_Diferencia.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_Diferencia.MaxLength = 0
        Me.Txt_Diferencia.Name = "Txt_Diferencia"
        Me.Txt_Diferencia.ReadOnly = True
        Me.Txt_Diferencia.Size = New Size(125, 24)
        Me.Txt_Diferencia.TabIndex = 26
        Me.Txt_Diferencia.TabStop = False
        Me.Txt_Diferencia.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label7
        ' 
        Me.Label7.AutoSize = True
        Me.Label7.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label7.Location = New Point(464, 171)
        Me.Label7.Margin = New Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New Size(76, 17)
        Me.Label7.TabIndex = 405
        Me.Label7.Text = "Diferencia :"
        ' 
        ' Label6
        ' 
        Me.Label6.AutoSize = True
        Me.Label6.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label6.Location = New Point(462, 82)
        Me.Label6.Margin = New Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New Size(82, 17)
        Me.Label6.TabIndex = 404
        Me.Label6.Text = "Fecha Con :"
        Me.Label6.Visible = False
        ' 
        ' Label4
        ' 
        Me.Label4.AutoSize = True
        Me.Label4.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label4.Location = New Point(275, 171)
        Me.Label4.Margin = New Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New Size(56, 17)
        Me.Label4.TabIndex = 403
        Me.Label4.Text = "Bancos "
        ' 
        ' Label1
        ' 
        Me.Label1.AutoSize = True
        Me.Label1.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label1.Location = New Point(80, 171)
        Me.Label1.Margin = New Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New Size(53, 17)
        Me.Label1.TabIndex = 402
        Me.Label1.Text = "Libros :"
        ' 
        ' Cmd_Limpiar
        ' 
        Me.Cmd_Limpiar.BackColor = Color.White
        Me.Cmd_Limpiar.FlatAppearance.BorderColor = Color.Silver
        Me.Cmd_Limpiar.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.Cmd_Limpiar.FlatStyle = FlatStyle.Flat
        Me.Cmd_Limpiar.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Cmd_Limpiar.Image = CType(resources.GetObject("Cmd_Limpiar.Image"), Image)
        Me.Cmd_Limpiar.ImageAlign = ContentAlignment.MiddleRight
        Me.Cmd_Limpiar.Location = New Point(803, 18)
        Me.Cmd_Limpiar.Margin = New Padding(4, 4, 4, 4)
        Me.Cmd_Limpiar.Name = "Cmd_Limpiar"
        Me.Cmd_Limpiar.Size = New Size(116, 55)
        Me.Cmd_Limpiar.TabIndex = 8
        Me.Cmd_Limpiar.Text = "&Limpiar"
        Me.Cmd_Limpiar.TextAlign = ContentAlignment.MiddleLeft
        Me.Cmd_Limpiar.UseVisualStyleBackColor = False
        ' 
        ' Barra
        ' 
        Me.Barra.Location = New Point(14, 11)
        Me.Barra.Margin = New Padding(4, 4, 4, 4)
        Me.Barra.Maximum = 1
        Me.Barra.Name = "Barra"
        Me.Barra.Size = New Size(663, 12)
        Me.Barra.Step = 1
        Me.Barra.TabIndex = 4
        ' 
        ' DpFechaFin
        ' 
        Me.DpFechaFin.Font = New Font("Calibri", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.DpFechaFin.Format = DateTimePickerFormat.[Short]
        Me.DpFechaFin.Location = New Point(551, 78)
        Me.DpFechaFin.Margin = New Padding(4, 4, 4, 4)
        Me.DpFechaFin.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.DpFechaFin.Name = "DpFechaFin"
        Me.DpFechaFin.Size = New Size(125, 24)
        Me.DpFechaFin.TabIndex = 6
        Me.DpFechaFin.Visible = False
        ' 
        ' Label10
        ' 
        Me.Label10.AutoSize = True
        Me.Label10.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label10.Location = New Point(462, 139)
        Me.Label10.Margin = New Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New Size(80, 17)
        Me.Label10.TabIndex = 393
        Me.Label10.Text = "Valor Max  :"
        ' 
        ' Label2
        ' 
        Me.Label2.AutoSize = True
        Me.Label2.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label2.Location = New Point(462, 108)
        Me.Label2.Margin = New Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New Size(79, 17)
        Me.Label2.TabIndex = 392
        Me.Label2.Text = "Valor Min   :"
        ' 
        ' TxtValorMaximo
        ' 
        Me.TxtValorMaximo.BackColor = Color.White
        Me.TxtValorMaximo.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.TxtValorMaximo.Location = New Point(551, 135)
        Me.TxtValorMaximo.Margin = New Padding(4, 4, 4, 4)
        Me.TxtValorMaximo.MaxLength = 12
        Me.TxtValorMaximo.Name = "TxtValorMaximo"
        Me.TxtValorMaximo.Size = New Size(125, 24)
        Me.TxtValorMaximo.TabIndex = 23
        Me.TxtValorMaximo.Text = "0.00"
        Me.TxtValorMaximo.TextAlign = HorizontalAlignment.Right
        ' 
        ' TxtValorMinimo
        ' 
        Me.TxtValorMinimo.BackColor = Color.White
        Me.TxtValorMinimo.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.TxtValorMinimo.Location = New Point(551, 105)
        Me.TxtValorMinimo.Margin = New Padding(4, 4, 4, 4)
        Me.TxtValorMinimo.MaxLength = 12
        Me.TxtValorMinimo.Name = "TxtValorMinimo"
        Me.TxtValorMinimo.Size = New Size(125, 24)
        Me.TxtValorMinimo.TabIndex = 18
        Me.TxtValorMinimo.Text = "0.00"
        Me.TxtValorMinimo.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label8
        ' 
        Me.Label8.AutoSize = True
        Me.Label8.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label8.Location = New Point(9, 110)
        Me.Label8.Margin = New Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New Size(64, 17)
        Me.Label8.TabIndex = 389
        Me.Label8.Text = "Cargos  :"
        ' 
        ' Txt_TotalBancos
        ' 
        Me.Txt_TotalBancos.BackColor = Color.LemonChiffon
        Me.Txt_TotalBancos.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_TotalBancos.Location = New Point(334, 166)
        Me.Txt_TotalBancos.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_TotalBancos.MaxLength = 0
        Me.Txt_TotalBancos.Name = "Txt_TotalBancos"
        Me.Txt_TotalBancos.ReadOnly = True
        Me.Txt_TotalBancos.Size = New Size(119, 24)
        Me.Txt_TotalBancos.TabIndex = 25
        Me.Txt_TotalBancos.TabStop = False
        Me.Txt_TotalBancos.TextAlign = HorizontalAlignment.Right
        ' 
        ' Txt_TotalLibros
        ' 
        Me.Txt_TotalLibros.BackColor = Color.Bisque
        Me.Txt_TotalLibros.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_TotalLibros.Location = New Point(144, 166)
        Me.Txt_TotalLibros.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_TotalLibros.MaxLength = 0
        Me.Txt_TotalLibros.Name = "Txt_TotalLibros"
        Me.Txt_TotalLibros.ReadOnly = True
        Me.Txt_TotalLibros.Size = New Size(119, 24)
        Me.Txt_TotalLibros.TabIndex = 24
        Me.Txt_TotalLibros.TabStop = False
        Me.Txt_TotalLibros.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label9
        ' 
        Me.Label9.AutoSize = True
        Me.Label9.Font = New Font("Tahoma", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.Label9.Location = New Point(269, 80)
        Me.Label9.Margin = New Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New Size(183, 21)
        Me.Label9.TabIndex = 378
        Me.Label9.Text = "Informacion Bancos"
        ' 
        ' Txt_AbonosBancos
        ' 
        Me.Txt_AbonosBancos.BackColor = Color.LemonChiffon
        Me.Txt_AbonosBancos.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_AbonosBancos.Location = New Point(334, 135)
        Me.Txt_AbonosBancos.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_AbonosBancos.MaxLength = 0
        Me.Txt_AbonosBancos.Name = "Txt_AbonosBancos"
        Me.Txt_AbonosBancos.ReadOnly = True
        Me.Txt_AbonosBancos.Size = New Size(119, 24)
        Me.Txt_AbonosBancos.TabIndex = 22
        Me.Txt_AbonosBancos.TabStop = False
        Me.Txt_AbonosBancos.TextAlign = HorizontalAlignment.Right
        ' 
        ' Txt_NumAbonosBancos
        ' 
        Me.Txt_NumAbonosBancos.BackColor = Color.LemonChiffon
        Me.Txt_NumAbonosBancos.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_NumAbonosBancos.Location = New Point(272, 135)
        Me.Txt_NumAbonosBancos.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_NumAbonosBancos.MaxLength = 0
        Me.Txt_NumAbonosBancos.Name = "Txt_NumAbonosBancos"
        Me.Txt_NumAbonosBancos.ReadOnly = True
        Me.Txt_NumAbonosBancos.Size = New Size(59, 24)
        Me.Txt_NumAbonosBancos.TabIndex = 21
        Me.Txt_NumAbonosBancos.TabStop = False
        Me.Txt_NumAbonosBancos.TextAlign = HorizontalAlignment.Center
        ' 
        ' Txt_CargosBancos
        ' 
        Me.Txt_CargosBancos.BackColor = Color.LemonChiffon
        Me.Txt_CargosBancos.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_CargosBancos.Location = New Point(334, 105)
        Me.Txt_CargosBancos.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_CargosBancos.MaxLength = 0
        Me.Txt_CargosBancos.Name = "Txt_CargosBancos"
        Me.Txt_CargosBancos.ReadOnly = True
        Me.Txt_CargosBancos.Size = New Size(119, 24)
        Me.Txt_CargosBancos.TabIndex = 17
        Me.Txt_CargosBancos.TabStop = False
        Me.Txt_CargosBancos.TextAlign = HorizontalAlignment.Right
        ' 
        ' Txt_NumCargosBancos
        ' 
        Me.Txt_NumCargosBancos.BackColor = Color.LemonChiffon
        Me.Txt_NumCargosBancos.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_NumCargosBancos.Location = New Point(272, 105)
        Me.Txt_NumCargosBancos.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_NumCargosBancos.MaxLength = 0
        Me.Txt_NumCargosBancos.Name = "Txt_NumCargosBancos"
        Me.Txt_NumCargosBancos.ReadOnly = True
        Me.Txt_NumCargosBancos.Size = New Size(59, 24)
        Me.Txt_NumCargosBancos.TabIndex = 16
        Me.Txt_NumCargosBancos.TabStop = False
        Me.Txt_NumCargosBancos.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label3
        ' 
        Me.Label3.AutoSize = True
        Me.Label3.Font = New Font("Tahoma", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Me.Label3.Location = New Point(78, 80)
        Me.Label3.Margin = New Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New Size(174, 21)
        Me.Label3.TabIndex = 373
        Me.Label3.Text = "Informacion Libros"
        ' 
        ' Txt_AbonosLibros
        ' 
        Me.Txt_AbonosLibros.BackColor = Color.Bisque
        Me.Txt_AbonosLibros.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_AbonosLibros.Location = New Point(144, 135)
        Me.Txt_AbonosLibros.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_AbonosLibros.MaxLength = 0
        Me.Txt_AbonosLibros.Name = "Txt_AbonosLibros"
        Me.Txt_AbonosLibros.ReadOnly = True
        Me.Txt_AbonosLibros.Size = New Size(119, 24)
        Me.Txt_AbonosLibros.TabIndex = 20
        Me.Txt_AbonosLibros.TabStop = False
        Me.Txt_AbonosLibros.TextAlign = HorizontalAlignment.Right
        ' 
        ' Txt_NumAbonosLibros
        ' 
        Me.Txt_NumAbonosLibros.BackColor = Color.Bisque
        Me.Txt_NumAbonosLibros.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_NumAbonosLibros.Location = New Point(82, 135)
        Me.Txt_NumAbonosLibros.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_NumAbonosLibros.MaxLength = 0
        Me.Txt_NumAbonosLibros.Name = "Txt_NumAbonosLibros"
        Me.Txt_NumAbonosLibros.ReadOnly = True
        Me.Txt_NumAbonosLibros.Size = New Size(59, 24)
        Me.Txt_NumAbonosLibros.TabIndex = 19
        Me.Txt_NumAbonosLibros.TabStop = False
        Me.Txt_NumAbonosLibros.TextAlign = HorizontalAlignment.Center
        ' 
        ' Txt_CargosLibros
        ' 
        Me.Txt_CargosLibros.BackColor = Color.Bisque
        Me.Txt_CargosLibros.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_CargosLibros.Location = New Point(144, 105)
        Me.Txt_CargosLibros.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_CargosLibros.MaxLength = 0
        Me.Txt_CargosLibros.Name = "Txt_CargosLibros"
        Me.Txt_CargosLibros.ReadOnly = True
        Me.Txt_CargosLibros.Size = New Size(119, 24)
        Me.Txt_CargosLibros.TabIndex = 15
        Me.Txt_CargosLibros.TabStop = False
        Me.Txt_CargosLibros.TextAlign = HorizontalAlignment.Right
        ' 
        ' Txt_NumCargosLibros
        ' 
        Me.Txt_NumCargosLibros.BackColor = Color.Bisque
        Me.Txt_NumCargosLibros.Font = New Font("Tahoma", 8.25F, FontStyle.Bold)
        Me.Txt_NumCargosLibros.Location = New Point(82, 105)
        Me.Txt_NumCargosLibros.Margin = New Padding(4, 4, 4, 4)
        Me.Txt_NumCargosLibros.MaxLength = 0
        Me.Txt_NumCargosLibros.Name = "Txt_NumCargosLibros"
        Me.Txt_NumCargosLibros.ReadOnly = True
        Me.Txt_NumCargosLibros.Size = New Size(59, 24)
        Me.Txt_NumCargosLibros.TabIndex = 14
        Me.Txt_NumCargosLibros.TabStop = False
        Me.Txt_NumCargosLibros.TextAlign = HorizontalAlignment.Center
        ' 
        ' CmdSalir
        ' 
        Me.CmdSalir.BackColor = Color.White
        Me.CmdSalir.BackgroundImageLayout = ImageLayout.Stretch
        Me.CmdSalir.FlatAppearance.BorderColor = Color.Silver
        Me.CmdSalir.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.CmdSalir.FlatStyle = FlatStyle.Flat
        Me.CmdSalir.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), Image)
        Me.CmdSalir.ImageAlign = ContentAlignment.TopCenter
        Me.CmdSalir.Location = New Point(921, 18)
        Me.CmdSalir.Margin = New Padding(4, 4, 4, 4)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New Size(116, 55)
        Me.CmdSalir.TabIndex = 9
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.TextAlign = ContentAlignment.BottomCenter
        Me.CmdSalir.TextImageRelation = TextImageRelation.ImageAboveText
        Me.CmdSalir.UseVisualStyleBackColor = False
        ' 
        ' Label5
        ' 
        Me.Label5.AutoSize = True
        Me.Label5.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.Label5.Location = New Point(11, 53)
        Me.Label5.Margin = New Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New Size(61, 17)
        Me.Label5.TabIndex = 259
        Me.Label5.Text = "Cuenta :"
        ' 
        ' CboCuentaConsulta
        ' 
        Me.CboCuentaConsulta.BackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.CboCuentaConsulta.DropDownStyle = ComboBoxStyle.DropDownList
        Me.CboCuentaConsulta.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.CboCuentaConsulta.FormattingEnabled = True
        Me.CboCuentaConsulta.Items.AddRange(New Object() {"TODAS"})
        Me.CboCuentaConsulta.Location = New Point(82, 48)
        Me.CboCuentaConsulta.Margin = New Padding(4, 4, 4, 4)
        Me.CboCuentaConsulta.Name = "CboCuentaConsulta"
        Me.CboCuentaConsulta.Size = New Size(594, 25)
        Me.CboCuentaConsulta.TabIndex = 5
        ' 
        ' CmdRefrescar
        ' 
        Me.CmdRefrescar.BackColor = Color.White
        Me.CmdRefrescar.FlatAppearance.BorderColor = Color.Silver
        Me.CmdRefrescar.FlatAppearance.MouseOverBackColor = Color.FromArgb(CByte(192), CByte(255), CByte(192))
        Me.CmdRefrescar.FlatStyle = FlatStyle.Flat
        Me.CmdRefrescar.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.CmdRefrescar.Image = CType(resources.GetObject("CmdRefrescar.Image"), Image)
        Me.CmdRefrescar.Location = New Point(683, 18)
        Me.CmdRefrescar.Margin = New Padding(4, 4, 4, 4)
        Me.CmdRefrescar.Name = "CmdRefrescar"
        Me.CmdRefrescar.Size = New Size(116, 55)
        Me.CmdRefrescar.TabIndex = 7
        Me.CmdRefrescar.Text = "Refrescar"
        Me.CmdRefrescar.TextAlign = ContentAlignment.BottomCenter
        Me.CmdRefrescar.TextImageRelation = TextImageRelation.ImageAboveText
        Me.CmdRefrescar.UseVisualStyleBackColor = False
        ' 
        ' ColConciliarLibros
        ' 
        Me.ColConciliarLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColConciliarLibros.Frozen = True
        Me.ColConciliarLibros.HeaderText = "Conc"
        Me.ColConciliarLibros.Name = "ColConciliarLibros"
        Me.ColConciliarLibros.Width = 69
        ' 
        ' ColFechaLibros
        ' 
        Me.ColFechaLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle3.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        Me.ColFechaLibros.DefaultCellStyle = DataGridViewCellStyle3
        Me.ColFechaLibros.Frozen = True
        Me.ColFechaLibros.HeaderText = "Fecha"
        Me.ColFechaLibros.Name = "ColFechaLibros"
        Me.ColFechaLibros.Width = 76
        ' 
        ' ColReferenciaLibros
        ' 
        Me.ColReferenciaLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColReferenciaLibros.HeaderText = "Referencia"
        Me.ColReferenciaLibros.Name = "ColReferenciaLibros"
        Me.ColReferenciaLibros.Width = 106
        ' 
        ' ColFechaLibrosBancos
        ' 
        Me.ColFechaLibrosBancos.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColFechaLibrosBancos.HeaderText = "Fecha_Banco"
        Me.ColFechaLibrosBancos.Name = "ColFechaLibrosBancos"
        Me.ColFechaLibrosBancos.Width = 124
        ' 
        ' ColCargoLibros
        ' 
        Me.ColCargoLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColCargoLibros.HeaderText = "Cargo"
        Me.ColCargoLibros.Name = "ColCargoLibros"
        Me.ColCargoLibros.Width = 75
        ' 
        ' ColAbonoLibros
        ' 
        Me.ColAbonoLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColAbonoLibros.HeaderText = "Abono"
        Me.ColAbonoLibros.Name = "ColAbonoLibros"
        Me.ColAbonoLibros.Width = 78
        ' 
        ' ColConceptoLibros
        ' 
        Me.ColConceptoLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColConceptoLibros.HeaderText = "Concepto"
        Me.ColConceptoLibros.Name = "ColConceptoLibros"
        Me.ColConceptoLibros.Width = 97
        ' 
        ' ColNombreLibros
        ' 
        Me.ColNombreLibros.HeaderText = "Nombre"
        Me.ColNombreLibros.Name = "ColNombreLibros"
        Me.ColNombreLibros.Width = 200
        ' 
        ' ColClaveLibros
        ' 
        Me.ColClaveLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColClaveLibros.HeaderText = "Clave"
        Me.ColClaveLibros.Name = "ColClaveLibros"
        Me.ColClaveLibros.Width = 72
        ' 
        ' ColSistemaLibros
        ' 
        Me.ColSistemaLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColSistemaLibros.HeaderText = "Sistema"
        Me.ColSistemaLibros.Name = "ColSistemaLibros"
        Me.ColSistemaLibros.Width = 87
        ' 
        ' ColMovimientoLibros
        ' 
        Me.ColMovimientoLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColMovimientoLibros.HeaderText = "Movimiento"
        Me.ColMovimientoLibros.Name = "ColMovimientoLibros"
        Me.ColMovimientoLibros.Width = 108
        ' 
        ' ColAutonumSucLibros
        ' 
        Me.ColAutonumSucLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColAutonumSucLibros.HeaderText = "AutonumSuc"
        Me.ColAutonumSucLibros.Name = "ColAutonumSucLibros"
        Me.ColAutonumSucLibros.Width = 117
        ' 
        ' ColPolizaLibros
        ' 
        Me.ColPolizaLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColPolizaLibros.HeaderText = "Poliza"
        Me.ColPolizaLibros.Name = "ColPolizaLibros"
        Me.ColPolizaLibros.Width = 75
        ' 
        ' ColFechaPolizaLibros
        ' 
        Me.ColFechaPolizaLibros.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.ColFechaPolizaLibros.HeaderText = "Fecha_Poliza"
        Me.ColFechaPolizaLibros.Name = "ColFechaPolizaLibros"
        Me.ColFechaPolizaLibros.Width = 122
        ' 
        ' Col_Id_Cliente
        ' 
        Me.Col_Id_Cliente.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.Col_Id_Cliente.HeaderText = "Id_Cliente"
        Me.Col_Id_Cliente.Name = "Col_Id_Cliente"
        Me.Col_Id_Cliente.Width = 5
        ' 
        ' Col_Cliente
        ' 
        Me.Col_Cliente.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.Col_Cliente.HeaderText = "Cliente"
        Me.Col_Cliente.Name = "Col_Cliente"
        Me.Col_Cliente.Width = 80
        ' 
        ' Col_RFC
        ' 
        Me.Col_RFC.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.Col_RFC.HeaderText = "RFC"
        Me.Col_RFC.Name = "Col_RFC"
        Me.Col_RFC.Width = 64
        ' 
        ' Col_c_FormaPago
        ' 
        Me.Col_c_FormaPago.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.Col_c_FormaPago.HeaderText = "c_FormaPago"
        Me.Col_c_FormaPago.Name = "Col_c_FormaPago"
        Me.Col_c_FormaPago.Visible = False
        Me.Col_c_FormaPago.Width = 125
        ' 
        ' Col_FormaPago
        ' 
        Me.Col_FormaPago.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.Col_FormaPago.HeaderText = "FormaPago"
        Me.Col_FormaPago.Name = "Col_FormaPago"
        Me.Col_FormaPago.Width = 110
        ' 
        ' frmConciliacionManual
        ' 
        Me.AutoScaleDimensions = New SizeF(8F, 16F)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1358, 634)
        Me.Controls.Add(Me.SSTab)
        Me.Controls.Add(Me.FrameConsultas)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New Padding(4, 4, 4, 4)
        Me.Name = "frmConciliacionManual"
        Me.Text = "Conciliacion Bancaria Manual ( Libros y Bancos )"
        Me.SSTab.ResumeLayout(False)
        Me.TabTablas.ResumeLayout(False)
        CType(Me.GridBancos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrameConsultas.ResumeLayout(False)
        Me.FrameConsultas.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents SSTab As TabControl
    Friend WithEvents TabTablas As TabPage
    Friend WithEvents GridBancos As DataGridView
    Friend WithEvents GridLibros As DataGridView
    Friend WithEvents FrameConsultas As GroupBox
    Friend WithEvents Barra As ProgressBar
    Friend WithEvents DpFechaFin As DateTimePicker
    Friend WithEvents Label10 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtValorMaximo As TextBox
    Friend WithEvents TxtValorMinimo As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Txt_TotalBancos As TextBox
    Friend WithEvents Txt_TotalLibros As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Txt_AbonosBancos As TextBox
    Friend WithEvents Txt_NumAbonosBancos As TextBox
    Friend WithEvents Txt_CargosBancos As TextBox
    Friend WithEvents Txt_NumCargosBancos As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_AbonosLibros As TextBox
    Friend WithEvents Txt_NumAbonosLibros As TextBox
    Friend WithEvents Txt_CargosLibros As TextBox
    Friend WithEvents Txt_NumCargosLibros As TextBox
    Private WithEvents CmdSalir As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents CboCuentaConsulta As ComboBox
    Private WithEvents CmdRefrescar As Button
    Friend WithEvents Txt_Diferencia As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label1 As Label
    Private WithEvents Cmd_Limpiar As Button
    Private WithEvents Cmd_Conciliar As Button
    Friend WithEvents Label11 As Label
    Private WithEvents Cmd_AmarrarMovimientos As Button
    Friend WithEvents ChkUsarCantidades As RadioButton
    Friend WithEvents ChkUsarReferencia As RadioButton
    Private WithEvents BtnExporta_a_Excel As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rdoBancos As RadioButton
    Friend WithEvents rdoLibros As RadioButton
    Friend WithEvents ColConciliarBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColReferenciaBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaBancosBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColCargoBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColAbonoBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColConceptoBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColNombreBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColClaveBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColSistemaBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColMovimientoBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColAutoNumSucBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColPolizaBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaPolizaBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColConciliarLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColReferenciaLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaLibrosBancos As DataGridViewTextBoxColumn
    Friend WithEvents ColCargoLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColAbonoLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColConceptoLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColNombreLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColClaveLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColSistemaLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColMovimientoLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColAutonumSucLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColPolizaLibros As DataGridViewTextBoxColumn
    Friend WithEvents ColFechaPolizaLibros As DataGridViewTextBoxColumn
    Friend WithEvents Col_Id_Cliente As DataGridViewTextBoxColumn
    Friend WithEvents Col_Cliente As DataGridViewTextBoxColumn
    Friend WithEvents Col_RFC As DataGridViewTextBoxColumn
    Friend WithEvents Col_c_FormaPago As DataGridViewTextBoxColumn
    Friend WithEvents Col_FormaPago As DataGridViewTextBoxColumn
End Class
