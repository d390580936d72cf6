<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMovConciliados
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMovConciliados))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.FrameConsultas = New System.Windows.Forms.GroupBox()
        Me.txtSelecFolio = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtFolioConciliacion = New System.Windows.Forms.TextBox()
        Me.Cmd_DesconciliaTodos = New System.Windows.Forms.Button()
        Me.Cmd_Desconciliar = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Txt_AbonosB = New System.Windows.Forms.TextBox()
        Me.Txt_NumAbonosB = New System.Windows.Forms.TextBox()
        Me.Txt_CargosB = New System.Windows.Forms.TextBox()
        Me.Txt_NumCargosB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DpFechaFin = New System.Windows.Forms.DateTimePicker()
        Me.DpFechaIni = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdSalir = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txt_AbonosL = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Txt_NumAbonosL = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Txt_CargosL = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_NumCargosL = New System.Windows.Forms.TextBox()
        Me.CmdReporte = New System.Windows.Forms.Button()
        Me.Barra = New System.Windows.Forms.ProgressBar()
        Me.BtnExporta_a_Excel = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CboCuentaConsulta = New System.Windows.Forms.ComboBox()
        Me.CmdRefrescar = New System.Windows.Forms.Button()
        Me.SsTab = New System.Windows.Forms.TabControl()
        Me.TabConsulta = New System.Windows.Forms.TabPage()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.ColFolioCon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColClaveBanco = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColFecha2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColReferencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCargo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAbono = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColConcepto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColClave = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSistema = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColMovimiento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAutoNumSuc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.FrameConsultas.SuspendLayout()
        Me.SsTab.SuspendLayout()
        Me.TabConsulta.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrameConsultas
        '
        Me.FrameConsultas.Controls.Add(Me.Label10)
        Me.FrameConsultas.Controls.Add(Me.TxtMonto)
        Me.FrameConsultas.Controls.Add(Me.txtSelecFolio)
        Me.FrameConsultas.Controls.Add(Me.Label11)
        Me.FrameConsultas.Controls.Add(Me.txtFolioConciliacion)
        Me.FrameConsultas.Controls.Add(Me.Cmd_DesconciliaTodos)
        Me.FrameConsultas.Controls.Add(Me.Cmd_Desconciliar)
        Me.FrameConsultas.Controls.Add(Me.Label9)
        Me.FrameConsultas.Controls.Add(Me.Txt_AbonosB)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumAbonosB)
        Me.FrameConsultas.Controls.Add(Me.Txt_CargosB)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumCargosB)
        Me.FrameConsultas.Controls.Add(Me.Label3)
        Me.FrameConsultas.Controls.Add(Me.DpFechaFin)
        Me.FrameConsultas.Controls.Add(Me.DpFechaIni)
        Me.FrameConsultas.Controls.Add(Me.Label2)
        Me.FrameConsultas.Controls.Add(Me.Label1)
        Me.FrameConsultas.Controls.Add(Me.CmdSalir)
        Me.FrameConsultas.Controls.Add(Me.Label8)
        Me.FrameConsultas.Controls.Add(Me.Txt_AbonosL)
        Me.FrameConsultas.Controls.Add(Me.Label7)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumAbonosL)
        Me.FrameConsultas.Controls.Add(Me.Label6)
        Me.FrameConsultas.Controls.Add(Me.Txt_CargosL)
        Me.FrameConsultas.Controls.Add(Me.Label4)
        Me.FrameConsultas.Controls.Add(Me.Txt_NumCargosL)
        Me.FrameConsultas.Controls.Add(Me.CmdReporte)
        Me.FrameConsultas.Controls.Add(Me.Barra)
        Me.FrameConsultas.Controls.Add(Me.BtnExporta_a_Excel)
        Me.FrameConsultas.Controls.Add(Me.Label5)
        Me.FrameConsultas.Controls.Add(Me.CboCuentaConsulta)
        Me.FrameConsultas.Controls.Add(Me.CmdRefrescar)
        Me.FrameConsultas.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FrameConsultas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrameConsultas.Location = New System.Drawing.Point(0, 312)
        Me.FrameConsultas.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FrameConsultas.Name = "FrameConsultas"
        Me.FrameConsultas.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FrameConsultas.Size = New System.Drawing.Size(1045, 170)
        Me.FrameConsultas.TabIndex = 235
        Me.FrameConsultas.TabStop = False
        '
        'txtSelecFolio
        '
        Me.txtSelecFolio.BackColor = System.Drawing.Color.White
        Me.txtSelecFolio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSelecFolio.Location = New System.Drawing.Point(249, 55)
        Me.txtSelecFolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSelecFolio.MaxLength = 0
        Me.txtSelecFolio.Name = "txtSelecFolio"
        Me.txtSelecFolio.Size = New System.Drawing.Size(187, 24)
        Me.txtSelecFolio.TabIndex = 372
        Me.txtSelecFolio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtSelecFolio.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(445, 25)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 17)
        Me.Label11.TabIndex = 371
        Me.Label11.Text = "Folio Conciliacion :"
        '
        'txtFolioConciliacion
        '
        Me.txtFolioConciliacion.BackColor = System.Drawing.Color.White
        Me.txtFolioConciliacion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolioConciliacion.Location = New System.Drawing.Point(579, 23)
        Me.txtFolioConciliacion.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFolioConciliacion.MaxLength = 0
        Me.txtFolioConciliacion.Name = "txtFolioConciliacion"
        Me.txtFolioConciliacion.Size = New System.Drawing.Size(187, 24)
        Me.txtFolioConciliacion.TabIndex = 370
        Me.txtFolioConciliacion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Cmd_DesconciliaTodos
        '
        Me.Cmd_DesconciliaTodos.BackColor = System.Drawing.Color.PeachPuff
        Me.Cmd_DesconciliaTodos.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Cmd_DesconciliaTodos.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Cmd_DesconciliaTodos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cmd_DesconciliaTodos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmd_DesconciliaTodos.Image = CType(resources.GetObject("Cmd_DesconciliaTodos.Image"), System.Drawing.Image)
        Me.Cmd_DesconciliaTodos.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Cmd_DesconciliaTodos.Location = New System.Drawing.Point(811, 106)
        Me.Cmd_DesconciliaTodos.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd_DesconciliaTodos.Name = "Cmd_DesconciliaTodos"
        Me.Cmd_DesconciliaTodos.Size = New System.Drawing.Size(111, 60)
        Me.Cmd_DesconciliaTodos.TabIndex = 367
        Me.Cmd_DesconciliaTodos.Tag = "Desconcilia Todos los Registros"
        Me.Cmd_DesconciliaTodos.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Cmd_DesconciliaTodos.UseVisualStyleBackColor = False
        Me.Cmd_DesconciliaTodos.Visible = False
        '
        'Cmd_Desconciliar
        '
        Me.Cmd_Desconciliar.BackColor = System.Drawing.Color.PeachPuff
        Me.Cmd_Desconciliar.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Cmd_Desconciliar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Cmd_Desconciliar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cmd_Desconciliar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmd_Desconciliar.Image = CType(resources.GetObject("Cmd_Desconciliar.Image"), System.Drawing.Image)
        Me.Cmd_Desconciliar.Location = New System.Drawing.Point(707, 106)
        Me.Cmd_Desconciliar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cmd_Desconciliar.Name = "Cmd_Desconciliar"
        Me.Cmd_Desconciliar.Size = New System.Drawing.Size(96, 60)
        Me.Cmd_Desconciliar.TabIndex = 366
        Me.Cmd_Desconciliar.Tag = "Desconcilia Registro Seleccionado"
        Me.Cmd_Desconciliar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Cmd_Desconciliar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Cmd_Desconciliar.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(199, 142)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 21)
        Me.Label9.TabIndex = 364
        Me.Label9.Text = "Bancos"
        '
        'Txt_AbonosB
        '
        Me.Txt_AbonosB.BackColor = System.Drawing.Color.LemonChiffon
        Me.Txt_AbonosB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_AbonosB.Location = New System.Drawing.Point(339, 137)
        Me.Txt_AbonosB.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_AbonosB.MaxLength = 0
        Me.Txt_AbonosB.Name = "Txt_AbonosB"
        Me.Txt_AbonosB.Size = New System.Drawing.Size(119, 24)
        Me.Txt_AbonosB.TabIndex = 363
        Me.Txt_AbonosB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Txt_NumAbonosB
        '
        Me.Txt_NumAbonosB.BackColor = System.Drawing.Color.LemonChiffon
        Me.Txt_NumAbonosB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_NumAbonosB.Location = New System.Drawing.Point(275, 137)
        Me.Txt_NumAbonosB.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_NumAbonosB.MaxLength = 0
        Me.Txt_NumAbonosB.Name = "Txt_NumAbonosB"
        Me.Txt_NumAbonosB.Size = New System.Drawing.Size(59, 24)
        Me.Txt_NumAbonosB.TabIndex = 362
        Me.Txt_NumAbonosB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Txt_CargosB
        '
        Me.Txt_CargosB.BackColor = System.Drawing.Color.LemonChiffon
        Me.Txt_CargosB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_CargosB.Location = New System.Drawing.Point(75, 137)
        Me.Txt_CargosB.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_CargosB.MaxLength = 0
        Me.Txt_CargosB.Name = "Txt_CargosB"
        Me.Txt_CargosB.Size = New System.Drawing.Size(120, 24)
        Me.Txt_CargosB.TabIndex = 361
        Me.Txt_CargosB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Txt_NumCargosB
        '
        Me.Txt_NumCargosB.BackColor = System.Drawing.Color.LemonChiffon
        Me.Txt_NumCargosB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_NumCargosB.Location = New System.Drawing.Point(9, 137)
        Me.Txt_NumCargosB.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_NumCargosB.MaxLength = 0
        Me.Txt_NumCargosB.Name = "Txt_NumCargosB"
        Me.Txt_NumCargosB.Size = New System.Drawing.Size(59, 24)
        Me.Txt_NumCargosB.TabIndex = 360
        Me.Txt_NumCargosB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(203, 111)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 21)
        Me.Label3.TabIndex = 359
        Me.Label3.Text = "Libros"
        '
        'DpFechaFin
        '
        Me.DpFechaFin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DpFechaFin.Location = New System.Drawing.Point(881, 52)
        Me.DpFechaFin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DpFechaFin.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.DpFechaFin.Name = "DpFechaFin"
        Me.DpFechaFin.Size = New System.Drawing.Size(157, 23)
        Me.DpFechaFin.TabIndex = 358
        '
        'DpFechaIni
        '
        Me.DpFechaIni.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DpFechaIni.Location = New System.Drawing.Point(879, 27)
        Me.DpFechaIni.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DpFechaIni.MinDate = New Date(2010, 1, 1, 0, 0, 0, 0)
        Me.DpFechaIni.Name = "DpFechaIni"
        Me.DpFechaIni.Size = New System.Drawing.Size(157, 23)
        Me.DpFechaIni.TabIndex = 357
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(779, 55)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 17)
        Me.Label2.TabIndex = 294
        Me.Label2.Text = "Fecha Final  :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(780, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 17)
        Me.Label1.TabIndex = 293
        Me.Label1.Text = "Fecha Inicial :"
        '
        'CmdSalir
        '
        Me.CmdSalir.BackColor = System.Drawing.Color.White
        Me.CmdSalir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CmdSalir.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.CmdSalir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CmdSalir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSalir.Image = CType(resources.GetObject("CmdSalir.Image"), System.Drawing.Image)
        Me.CmdSalir.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdSalir.Location = New System.Drawing.Point(943, 108)
        Me.CmdSalir.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CmdSalir.Name = "CmdSalir"
        Me.CmdSalir.Size = New System.Drawing.Size(93, 55)
        Me.CmdSalir.TabIndex = 292
        Me.CmdSalir.Text = "Salir"
        Me.CmdSalir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdSalir.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(364, 86)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 17)
        Me.Label8.TabIndex = 291
        Me.Label8.Text = "Tot Abonos :"
        '
        'Txt_AbonosL
        '
        Me.Txt_AbonosL.BackColor = System.Drawing.Color.Bisque
        Me.Txt_AbonosL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_AbonosL.Location = New System.Drawing.Point(339, 106)
        Me.Txt_AbonosL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_AbonosL.MaxLength = 0
        Me.Txt_AbonosL.Name = "Txt_AbonosL"
        Me.Txt_AbonosL.Size = New System.Drawing.Size(119, 24)
        Me.Txt_AbonosL.TabIndex = 290
        Me.Txt_AbonosL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(271, 85)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 17)
        Me.Label7.TabIndex = 289
        Me.Label7.Text = "Abonos :"
        '
        'Txt_NumAbonosL
        '
        Me.Txt_NumAbonosL.BackColor = System.Drawing.Color.Bisque
        Me.Txt_NumAbonosL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_NumAbonosL.Location = New System.Drawing.Point(275, 106)
        Me.Txt_NumAbonosL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_NumAbonosL.MaxLength = 0
        Me.Txt_NumAbonosL.Name = "Txt_NumAbonosL"
        Me.Txt_NumAbonosL.Size = New System.Drawing.Size(59, 24)
        Me.Txt_NumAbonosL.TabIndex = 288
        Me.Txt_NumAbonosL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(103, 85)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 17)
        Me.Label6.TabIndex = 287
        Me.Label6.Text = "Tot Cargos :"
        '
        'Txt_CargosL
        '
        Me.Txt_CargosL.BackColor = System.Drawing.Color.Bisque
        Me.Txt_CargosL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_CargosL.Location = New System.Drawing.Point(75, 106)
        Me.Txt_CargosL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_CargosL.MaxLength = 0
        Me.Txt_CargosL.Name = "Txt_CargosL"
        Me.Txt_CargosL.Size = New System.Drawing.Size(120, 24)
        Me.Txt_CargosL.TabIndex = 286
        Me.Txt_CargosL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 86)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 17)
        Me.Label4.TabIndex = 285
        Me.Label4.Text = "Cargos"
        '
        'Txt_NumCargosL
        '
        Me.Txt_NumCargosL.BackColor = System.Drawing.Color.Bisque
        Me.Txt_NumCargosL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Txt_NumCargosL.Location = New System.Drawing.Point(9, 106)
        Me.Txt_NumCargosL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_NumCargosL.MaxLength = 0
        Me.Txt_NumCargosL.Name = "Txt_NumCargosL"
        Me.Txt_NumCargosL.Size = New System.Drawing.Size(59, 24)
        Me.Txt_NumCargosL.TabIndex = 284
        Me.Txt_NumCargosL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'CmdReporte
        '
        Me.CmdReporte.BackColor = System.Drawing.Color.White
        Me.CmdReporte.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.CmdReporte.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CmdReporte.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdReporte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdReporte.Image = CType(resources.GetObject("CmdReporte.Image"), System.Drawing.Image)
        Me.CmdReporte.Location = New System.Drawing.Point(600, 106)
        Me.CmdReporte.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CmdReporte.Name = "CmdReporte"
        Me.CmdReporte.Size = New System.Drawing.Size(93, 55)
        Me.CmdReporte.TabIndex = 20
        Me.CmdReporte.Text = "&Reporte "
        Me.CmdReporte.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdReporte.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdReporte.UseVisualStyleBackColor = False
        Me.CmdReporte.Visible = False
        '
        'Barra
        '
        Me.Barra.Location = New System.Drawing.Point(393, 7)
        Me.Barra.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Barra.Maximum = 1
        Me.Barra.Name = "Barra"
        Me.Barra.Size = New System.Drawing.Size(643, 12)
        Me.Barra.Step = 1
        Me.Barra.TabIndex = 276
        '
        'BtnExporta_a_Excel
        '
        Me.BtnExporta_a_Excel.BackColor = System.Drawing.Color.White
        Me.BtnExporta_a_Excel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BtnExporta_a_Excel.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.BtnExporta_a_Excel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BtnExporta_a_Excel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnExporta_a_Excel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnExporta_a_Excel.Image = CType(resources.GetObject("BtnExporta_a_Excel.Image"), System.Drawing.Image)
        Me.BtnExporta_a_Excel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnExporta_a_Excel.Location = New System.Drawing.Point(600, 106)
        Me.BtnExporta_a_Excel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnExporta_a_Excel.Name = "BtnExporta_a_Excel"
        Me.BtnExporta_a_Excel.Size = New System.Drawing.Size(93, 55)
        Me.BtnExporta_a_Excel.TabIndex = 262
        Me.BtnExporta_a_Excel.Text = "Exportar"
        Me.BtnExporta_a_Excel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnExporta_a_Excel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExporta_a_Excel.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 4)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(132, 17)
        Me.Label5.TabIndex = 259
        Me.Label5.Text = "Selecciona Cuenta  :"
        '
        'CboCuentaConsulta
        '
        Me.CboCuentaConsulta.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CboCuentaConsulta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboCuentaConsulta.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboCuentaConsulta.FormattingEnabled = True
        Me.CboCuentaConsulta.Items.AddRange(New Object() {"TODAS"})
        Me.CboCuentaConsulta.Location = New System.Drawing.Point(0, 21)
        Me.CboCuentaConsulta.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CboCuentaConsulta.Name = "CboCuentaConsulta"
        Me.CboCuentaConsulta.Size = New System.Drawing.Size(436, 25)
        Me.CboCuentaConsulta.TabIndex = 254
        '
        'CmdRefrescar
        '
        Me.CmdRefrescar.BackColor = System.Drawing.Color.White
        Me.CmdRefrescar.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.CmdRefrescar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CmdRefrescar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdRefrescar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdRefrescar.Image = CType(resources.GetObject("CmdRefrescar.Image"), System.Drawing.Image)
        Me.CmdRefrescar.Location = New System.Drawing.Point(499, 106)
        Me.CmdRefrescar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CmdRefrescar.Name = "CmdRefrescar"
        Me.CmdRefrescar.Size = New System.Drawing.Size(93, 55)
        Me.CmdRefrescar.TabIndex = 18
        Me.CmdRefrescar.Text = "Refrescar"
        Me.CmdRefrescar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdRefrescar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CmdRefrescar.UseVisualStyleBackColor = False
        '
        'SsTab
        '
        Me.SsTab.Controls.Add(Me.TabConsulta)
        Me.SsTab.Dock = System.Windows.Forms.DockStyle.Top
        Me.SsTab.Location = New System.Drawing.Point(0, 0)
        Me.SsTab.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.SsTab.Name = "SsTab"
        Me.SsTab.SelectedIndex = 0
        Me.SsTab.Size = New System.Drawing.Size(1045, 310)
        Me.SsTab.TabIndex = 234
        '
        'TabConsulta
        '
        Me.TabConsulta.Controls.Add(Me.Grid)
        Me.TabConsulta.Location = New System.Drawing.Point(4, 25)
        Me.TabConsulta.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabConsulta.Name = "TabConsulta"
        Me.TabConsulta.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabConsulta.Size = New System.Drawing.Size(1037, 281)
        Me.TabConsulta.TabIndex = 0
        Me.TabConsulta.Text = "Consulta de Informacion"
        Me.TabConsulta.UseVisualStyleBackColor = True
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColFolioCon, Me.ColFecha, Me.ColClaveBanco, Me.ColFecha2, Me.ColReferencia, Me.ColCargo, Me.ColAbono, Me.ColConcepto, Me.ColNombre, Me.ColClave, Me.ColSistema, Me.ColMovimiento, Me.ColAutoNumSuc})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grid.DefaultCellStyle = DataGridViewCellStyle5
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Grid.Location = New System.Drawing.Point(4, 4)
        Me.Grid.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Grid.Name = "Grid"
        Me.Grid.RowHeadersWidth = 51
        Me.Grid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Grid.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Grid.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grid.Size = New System.Drawing.Size(1029, 273)
        Me.Grid.TabIndex = 229
        '
        'ColFolioCon
        '
        Me.ColFolioCon.DataPropertyName = "folio_conc"
        Me.ColFolioCon.HeaderText = "FolioConc"
        Me.ColFolioCon.MinimumWidth = 6
        Me.ColFolioCon.Name = "ColFolioCon"
        Me.ColFolioCon.Width = 85
        '
        'ColFecha
        '
        Me.ColFecha.DataPropertyName = "fecha_conc"
        Me.ColFecha.HeaderText = "Fecha_Conc"
        Me.ColFecha.MinimumWidth = 6
        Me.ColFecha.Name = "ColFecha"
        Me.ColFecha.Width = 85
        '
        'ColClaveBanco
        '
        Me.ColClaveBanco.DataPropertyName = "clavebanco"
        Me.ColClaveBanco.HeaderText = ""
        Me.ColClaveBanco.MinimumWidth = 6
        Me.ColClaveBanco.Name = "ColClaveBanco"
        Me.ColClaveBanco.Width = 20
        '
        'ColFecha2
        '
        Me.ColFecha2.DataPropertyName = "fecha"
        Me.ColFecha2.HeaderText = "Fecha_Mov"
        Me.ColFecha2.MinimumWidth = 6
        Me.ColFecha2.Name = "ColFecha2"
        Me.ColFecha2.Width = 85
        '
        'ColReferencia
        '
        Me.ColReferencia.DataPropertyName = "referencia"
        Me.ColReferencia.HeaderText = "Referencia"
        Me.ColReferencia.MinimumWidth = 6
        Me.ColReferencia.Name = "ColReferencia"
        Me.ColReferencia.Width = 125
        '
        'ColCargo
        '
        Me.ColCargo.DataPropertyName = "cargo"
        Me.ColCargo.HeaderText = "Cargo"
        Me.ColCargo.MinimumWidth = 6
        Me.ColCargo.Name = "ColCargo"
        Me.ColCargo.Width = 85
        '
        'ColAbono
        '
        Me.ColAbono.DataPropertyName = "abono"
        Me.ColAbono.HeaderText = "Abono"
        Me.ColAbono.MinimumWidth = 6
        Me.ColAbono.Name = "ColAbono"
        Me.ColAbono.Width = 85
        '
        'ColConcepto
        '
        Me.ColConcepto.DataPropertyName = "concepto"
        Me.ColConcepto.HeaderText = "Concepto"
        Me.ColConcepto.MinimumWidth = 6
        Me.ColConcepto.Name = "ColConcepto"
        Me.ColConcepto.Width = 215
        '
        'ColNombre
        '
        Me.ColNombre.DataPropertyName = "nombre"
        Me.ColNombre.HeaderText = "Nombre"
        Me.ColNombre.MinimumWidth = 6
        Me.ColNombre.Name = "ColNombre"
        Me.ColNombre.Width = 200
        '
        'ColClave
        '
        Me.ColClave.DataPropertyName = "clave"
        Me.ColClave.HeaderText = "Clave"
        Me.ColClave.MinimumWidth = 6
        Me.ColClave.Name = "ColClave"
        Me.ColClave.Width = 90
        '
        'ColSistema
        '
        Me.ColSistema.DataPropertyName = "sistema"
        Me.ColSistema.HeaderText = "Sistema"
        Me.ColSistema.MinimumWidth = 6
        Me.ColSistema.Name = "ColSistema"
        Me.ColSistema.Width = 90
        '
        'ColMovimiento
        '
        Me.ColMovimiento.DataPropertyName = "movimiento"
        Me.ColMovimiento.HeaderText = "Movimiento"
        Me.ColMovimiento.MinimumWidth = 6
        Me.ColMovimiento.Name = "ColMovimiento"
        Me.ColMovimiento.Width = 90
        '
        'ColAutoNumSuc
        '
        Me.ColAutoNumSuc.DataPropertyName = "autonumsuc"
        Me.ColAutoNumSuc.HeaderText = "AutoNumSuc"
        Me.ColAutoNumSuc.MinimumWidth = 6
        Me.ColAutoNumSuc.Name = "ColAutoNumSuc"
        Me.ColAutoNumSuc.Width = 90
        '
        'TxtMonto
        '
        Me.TxtMonto.BackColor = System.Drawing.Color.White
        Me.TxtMonto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMonto.Location = New System.Drawing.Point(579, 55)
        Me.TxtMonto.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtMonto.MaxLength = 0
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(187, 24)
        Me.TxtMonto.TabIndex = 373
        Me.TxtMonto.Text = "0"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(444, 58)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 17)
        Me.Label10.TabIndex = 374
        Me.Label10.Text = "Filtro Monto "
        '
        'frmMovConciliados
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1045, 482)
        Me.Controls.Add(Me.FrameConsultas)
        Me.Controls.Add(Me.SsTab)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmMovConciliados"
        Me.Text = "Movimientos Conciliados"
        Me.FrameConsultas.ResumeLayout(False)
        Me.FrameConsultas.PerformLayout()
        Me.SsTab.ResumeLayout(False)
        Me.TabConsulta.ResumeLayout(False)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FrameConsultas As Windows.Forms.GroupBox
    Friend WithEvents DpFechaFin As Windows.Forms.DateTimePicker
    Friend WithEvents DpFechaIni As Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents Label1 As Windows.Forms.Label
    Private WithEvents CmdSalir As Windows.Forms.Button
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents Txt_AbonosL As Windows.Forms.TextBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents Txt_NumAbonosL As Windows.Forms.TextBox
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents Txt_CargosL As Windows.Forms.TextBox
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Txt_NumCargosL As Windows.Forms.TextBox
    Private WithEvents CmdReporte As Windows.Forms.Button
    Friend WithEvents Barra As Windows.Forms.ProgressBar
    Private WithEvents BtnExporta_a_Excel As Windows.Forms.Button
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents CboCuentaConsulta As Windows.Forms.ComboBox
    Private WithEvents CmdRefrescar As Windows.Forms.Button
    Friend WithEvents SsTab As Windows.Forms.TabControl
    Friend WithEvents TabConsulta As Windows.Forms.TabPage
    Friend WithEvents Grid As Windows.Forms.DataGridView
    Private WithEvents Cmd_DesconciliaTodos As Windows.Forms.Button
    Private WithEvents Cmd_Desconciliar As Windows.Forms.Button
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents Txt_AbonosB As Windows.Forms.TextBox
    Friend WithEvents Txt_NumAbonosB As Windows.Forms.TextBox
    Friend WithEvents Txt_CargosB As Windows.Forms.TextBox
    Friend WithEvents Txt_NumCargosB As Windows.Forms.TextBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents ColFolioCon As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFecha As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColClaveBanco As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFecha2 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColReferencia As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCargo As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAbono As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColConcepto As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNombre As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColClave As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSistema As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColMovimiento As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAutoNumSuc As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtFolioConciliacion As Windows.Forms.TextBox
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents txtSelecFolio As Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As Windows.Forms.SaveFileDialog
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents TxtMonto As Windows.Forms.TextBox
End Class
