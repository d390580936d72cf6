<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmComisiones
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TBP_Base = New System.Windows.Forms.TableLayoutPanel()
        Me.SSTab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DGTest = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.dgv_comision_resumen = New System.Windows.Forms.DataGridView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TLP_FactoresBase = New System.Windows.Forms.TableLayoutPanel()
        Me.dgv_Factores = New System.Windows.Forms.DataGridView()
        Me.colF_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colF_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colF_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TLP_FactoresTab = New System.Windows.Forms.TableLayoutPanel()
        Me.TLP_FactoresBotones = New System.Windows.Forms.TableLayoutPanel()
        Me.pnl_color_f1 = New System.Windows.Forms.Panel()
        Me.pnl_color_f2 = New System.Windows.Forms.Panel()
        Me.pnl_color_f3 = New System.Windows.Forms.Panel()
        Me.pnl_text_f1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnl_text_f2 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnl_text_f3 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gpb_exclusiones = New System.Windows.Forms.GroupBox()
        Me.btn_ExArticulos = New System.Windows.Forms.Button()
        Me.btn_ExClientes = New System.Windows.Forms.Button()
        Me.btn_ExVendedores = New System.Windows.Forms.Button()
        Me.pnl_botonesFactores = New System.Windows.Forms.Panel()
        Me.btnF_Cancelar = New System.Windows.Forms.Button()
        Me.btnF_Aplicar = New System.Windows.Forms.Button()
        Me.btnF_Importar = New System.Windows.Forms.Button()
        Me.btnF_exportar = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.dgv_ObjetivosVendedor = New System.Windows.Forms.DataGridView()
        Me.colO_0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colO_6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TLP_MenuSuperior = New System.Windows.Forms.TableLayoutPanel()
        Me.pnl_colorS4 = New System.Windows.Forms.Panel()
        Me.lb_M4 = New System.Windows.Forms.Label()
        Me.pnl_colorS3 = New System.Windows.Forms.Panel()
        Me.lb_M3 = New System.Windows.Forms.Label()
        Me.pnl_colorS2 = New System.Windows.Forms.Panel()
        Me.lb_M2 = New System.Windows.Forms.Label()
        Me.pnl_colorM1 = New System.Windows.Forms.Panel()
        Me.pnl_colorM2 = New System.Windows.Forms.Panel()
        Me.pnl_colorM3 = New System.Windows.Forms.Panel()
        Me.pnl_colorM4 = New System.Windows.Forms.Panel()
        Me.pnl_colorS1 = New System.Windows.Forms.Panel()
        Me.lb_M1 = New System.Windows.Forms.Label()
        Me.btn_Salir = New System.Windows.Forms.Button()
        Me.pnl_inferior1 = New System.Windows.Forms.Panel()
        Me.pnl_OcultarMenu = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmb_Perido_Obj = New System.Windows.Forms.ComboBox()
        Me.cmb_Ejercicio_Obj = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btn_objGuardar = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmb_periodo_Princ = New System.Windows.Forms.ComboBox()
        Me.cmb_Ejercicio_Princ = New System.Windows.Forms.ComboBox()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.txt_NomVend = New System.Windows.Forms.TextBox()
        Me.btn_vendedor = New System.Windows.Forms.Button()
        Me.txt_IdVend = New System.Windows.Forms.TextBox()
        Me.btn_exportar = New System.Windows.Forms.Button()
        Me.btn_recalcular = New System.Windows.Forms.Button()
        Me.lb_Region = New System.Windows.Forms.ListBox()
        Me.rdb_cliente = New System.Windows.Forms.RadioButton()
        Me.rdb_Pago = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmb_ComisionAnt = New System.Windows.Forms.ComboBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TBP_Base.SuspendLayout()
        Me.SSTab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DGTest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.dgv_comision_resumen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.TLP_FactoresBase.SuspendLayout()
        CType(Me.dgv_Factores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLP_FactoresTab.SuspendLayout()
        Me.TLP_FactoresBotones.SuspendLayout()
        Me.pnl_text_f1.SuspendLayout()
        Me.pnl_text_f2.SuspendLayout()
        Me.pnl_text_f3.SuspendLayout()
        Me.gpb_exclusiones.SuspendLayout()
        Me.pnl_botonesFactores.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.dgv_ObjetivosVendedor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLP_MenuSuperior.SuspendLayout()
        Me.pnl_colorS4.SuspendLayout()
        Me.pnl_colorS3.SuspendLayout()
        Me.pnl_colorS2.SuspendLayout()
        Me.pnl_colorS1.SuspendLayout()
        Me.pnl_inferior1.SuspendLayout()
        Me.pnl_OcultarMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TBP_Base
        '
        Me.TBP_Base.BackColor = System.Drawing.Color.White
        Me.TBP_Base.ColumnCount = 1
        Me.TBP_Base.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TBP_Base.Controls.Add(Me.SSTab, 0, 1)
        Me.TBP_Base.Controls.Add(Me.TLP_MenuSuperior, 0, 0)
        Me.TBP_Base.Controls.Add(Me.pnl_inferior1, 0, 2)
        Me.TBP_Base.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBP_Base.Location = New System.Drawing.Point(0, 0)
        Me.TBP_Base.Name = "TBP_Base"
        Me.TBP_Base.RowCount = 3
        Me.TBP_Base.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TBP_Base.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TBP_Base.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TBP_Base.Size = New System.Drawing.Size(964, 521)
        Me.TBP_Base.TabIndex = 1
        '
        'SSTab
        '
        Me.SSTab.Controls.Add(Me.TabPage1)
        Me.SSTab.Controls.Add(Me.TabPage2)
        Me.SSTab.Controls.Add(Me.TabPage3)
        Me.SSTab.Controls.Add(Me.TabPage4)
        Me.SSTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SSTab.Location = New System.Drawing.Point(3, 63)
        Me.SSTab.Name = "SSTab"
        Me.SSTab.SelectedIndex = 0
        Me.SSTab.Size = New System.Drawing.Size(958, 360)
        Me.SSTab.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DGTest)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(950, 334)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DGTest
        '
        Me.DGTest.BackgroundColor = System.Drawing.Color.White
        Me.DGTest.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGTest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGTest.GridColor = System.Drawing.Color.White
        Me.DGTest.Location = New System.Drawing.Point(3, 3)
        Me.DGTest.Name = "DGTest"
        Me.DGTest.ReadOnly = True
        Me.DGTest.RowHeadersVisible = False
        Me.DGTest.Size = New System.Drawing.Size(944, 328)
        Me.DGTest.TabIndex = 1
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.dgv_comision_resumen)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(950, 334)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'dgv_comision_resumen
        '
        Me.dgv_comision_resumen.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv_comision_resumen.BackgroundColor = System.Drawing.Color.White
        Me.dgv_comision_resumen.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_comision_resumen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_comision_resumen.GridColor = System.Drawing.Color.White
        Me.dgv_comision_resumen.Location = New System.Drawing.Point(3, 3)
        Me.dgv_comision_resumen.Name = "dgv_comision_resumen"
        Me.dgv_comision_resumen.ReadOnly = True
        Me.dgv_comision_resumen.RowHeadersVisible = False
        Me.dgv_comision_resumen.Size = New System.Drawing.Size(944, 328)
        Me.dgv_comision_resumen.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TLP_FactoresBase)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(950, 334)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TLP_FactoresBase
        '
        Me.TLP_FactoresBase.BackColor = System.Drawing.Color.White
        Me.TLP_FactoresBase.ColumnCount = 2
        Me.TLP_FactoresBase.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLP_FactoresBase.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLP_FactoresBase.Controls.Add(Me.dgv_Factores, 1, 0)
        Me.TLP_FactoresBase.Controls.Add(Me.TLP_FactoresTab, 0, 0)
        Me.TLP_FactoresBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLP_FactoresBase.Location = New System.Drawing.Point(0, 0)
        Me.TLP_FactoresBase.Name = "TLP_FactoresBase"
        Me.TLP_FactoresBase.RowCount = 1
        Me.TLP_FactoresBase.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLP_FactoresBase.Size = New System.Drawing.Size(950, 334)
        Me.TLP_FactoresBase.TabIndex = 0
        '
        'dgv_Factores
        '
        Me.dgv_Factores.AllowUserToAddRows = False
        Me.dgv_Factores.AllowUserToDeleteRows = False
        Me.dgv_Factores.AllowUserToResizeRows = False
        Me.dgv_Factores.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv_Factores.BackgroundColor = System.Drawing.Color.White
        Me.dgv_Factores.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.RaisedVertical
        Me.dgv_Factores.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgv_Factores.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_Factores.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colF_1, Me.colF_2, Me.colF_4})
        Me.dgv_Factores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Factores.GridColor = System.Drawing.Color.Black
        Me.dgv_Factores.Location = New System.Drawing.Point(573, 3)
        Me.dgv_Factores.MultiSelect = False
        Me.dgv_Factores.Name = "dgv_Factores"
        Me.dgv_Factores.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgv_Factores.RowHeadersVisible = False
        Me.dgv_Factores.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_Factores.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgv_Factores.Size = New System.Drawing.Size(374, 328)
        Me.dgv_Factores.TabIndex = 2
        '
        'colF_1
        '
        Me.colF_1.HeaderText = "Detalle1"
        Me.colF_1.Name = "colF_1"
        '
        'colF_2
        '
        Me.colF_2.HeaderText = "Detalle2"
        Me.colF_2.Name = "colF_2"
        '
        'colF_4
        '
        Me.colF_4.HeaderText = "Detalle3"
        Me.colF_4.Name = "colF_4"
        '
        'TLP_FactoresTab
        '
        Me.TLP_FactoresTab.ColumnCount = 2
        Me.TLP_FactoresTab.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TLP_FactoresTab.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TLP_FactoresTab.Controls.Add(Me.TLP_FactoresBotones, 0, 0)
        Me.TLP_FactoresTab.Controls.Add(Me.gpb_exclusiones, 0, 1)
        Me.TLP_FactoresTab.Controls.Add(Me.pnl_botonesFactores, 1, 0)
        Me.TLP_FactoresTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLP_FactoresTab.Location = New System.Drawing.Point(3, 3)
        Me.TLP_FactoresTab.Name = "TLP_FactoresTab"
        Me.TLP_FactoresTab.RowCount = 2
        Me.TLP_FactoresTab.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLP_FactoresTab.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLP_FactoresTab.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLP_FactoresTab.Size = New System.Drawing.Size(564, 328)
        Me.TLP_FactoresTab.TabIndex = 3
        '
        'TLP_FactoresBotones
        '
        Me.TLP_FactoresBotones.ColumnCount = 1
        Me.TLP_FactoresBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_color_f1, 0, 1)
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_color_f2, 0, 3)
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_color_f3, 0, 5)
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_text_f1, 0, 0)
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_text_f2, 0, 2)
        Me.TLP_FactoresBotones.Controls.Add(Me.pnl_text_f3, 0, 4)
        Me.TLP_FactoresBotones.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLP_FactoresBotones.Location = New System.Drawing.Point(3, 3)
        Me.TLP_FactoresBotones.Name = "TLP_FactoresBotones"
        Me.TLP_FactoresBotones.RowCount = 6
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TLP_FactoresBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TLP_FactoresBotones.Size = New System.Drawing.Size(191, 158)
        Me.TLP_FactoresBotones.TabIndex = 0
        '
        'pnl_color_f1
        '
        Me.pnl_color_f1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnl_color_f1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_color_f1.Location = New System.Drawing.Point(3, 40)
        Me.pnl_color_f1.Name = "pnl_color_f1"
        Me.pnl_color_f1.Size = New System.Drawing.Size(185, 9)
        Me.pnl_color_f1.TabIndex = 0
        '
        'pnl_color_f2
        '
        Me.pnl_color_f2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnl_color_f2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_color_f2.Location = New System.Drawing.Point(3, 92)
        Me.pnl_color_f2.Name = "pnl_color_f2"
        Me.pnl_color_f2.Size = New System.Drawing.Size(185, 9)
        Me.pnl_color_f2.TabIndex = 1
        '
        'pnl_color_f3
        '
        Me.pnl_color_f3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnl_color_f3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_color_f3.Location = New System.Drawing.Point(3, 144)
        Me.pnl_color_f3.Name = "pnl_color_f3"
        Me.pnl_color_f3.Size = New System.Drawing.Size(185, 11)
        Me.pnl_color_f3.TabIndex = 2
        '
        'pnl_text_f1
        '
        Me.pnl_text_f1.BackColor = System.Drawing.Color.White
        Me.pnl_text_f1.Controls.Add(Me.Label2)
        Me.pnl_text_f1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_text_f1.Location = New System.Drawing.Point(3, 3)
        Me.pnl_text_f1.Name = "pnl_text_f1"
        Me.pnl_text_f1.Size = New System.Drawing.Size(185, 31)
        Me.pnl_text_f1.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(124, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Margen Bruto"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnl_text_f2
        '
        Me.pnl_text_f2.Controls.Add(Me.Label3)
        Me.pnl_text_f2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_text_f2.Location = New System.Drawing.Point(3, 55)
        Me.pnl_text_f2.Name = "pnl_text_f2"
        Me.pnl_text_f2.Size = New System.Drawing.Size(185, 31)
        Me.pnl_text_f2.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(11, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(164, 24)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Volumen Vendido"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnl_text_f3
        '
        Me.pnl_text_f3.Controls.Add(Me.Label4)
        Me.pnl_text_f3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_text_f3.Location = New System.Drawing.Point(3, 107)
        Me.pnl_text_f3.Name = "pnl_text_f3"
        Me.pnl_text_f3.Size = New System.Drawing.Size(185, 31)
        Me.pnl_text_f3.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(38, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(111, 24)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Días Cartera"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gpb_exclusiones
        '
        Me.gpb_exclusiones.Controls.Add(Me.btn_ExArticulos)
        Me.gpb_exclusiones.Controls.Add(Me.btn_ExClientes)
        Me.gpb_exclusiones.Controls.Add(Me.btn_ExVendedores)
        Me.gpb_exclusiones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gpb_exclusiones.Location = New System.Drawing.Point(3, 189)
        Me.gpb_exclusiones.Name = "gpb_exclusiones"
        Me.gpb_exclusiones.Size = New System.Drawing.Size(191, 136)
        Me.gpb_exclusiones.TabIndex = 1
        Me.gpb_exclusiones.TabStop = False
        Me.gpb_exclusiones.Text = "Exclusiones" & Global.Microsoft.VisualBasic.ChrW(160)
        '
        'btn_ExArticulos
        '
        Me.btn_ExArticulos.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ExArticulos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ExArticulos.Location = New System.Drawing.Point(6, 94)
        Me.btn_ExArticulos.Name = "btn_ExArticulos"
        Me.btn_ExArticulos.Size = New System.Drawing.Size(179, 29)
        Me.btn_ExArticulos.TabIndex = 2
        Me.btn_ExArticulos.Text = "Articulos"
        Me.btn_ExArticulos.UseVisualStyleBackColor = True
        '
        'btn_ExClientes
        '
        Me.btn_ExClientes.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ExClientes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ExClientes.Location = New System.Drawing.Point(6, 59)
        Me.btn_ExClientes.Name = "btn_ExClientes"
        Me.btn_ExClientes.Size = New System.Drawing.Size(179, 29)
        Me.btn_ExClientes.TabIndex = 1
        Me.btn_ExClientes.Text = "Clientes"
        Me.btn_ExClientes.UseVisualStyleBackColor = True
        '
        'btn_ExVendedores
        '
        Me.btn_ExVendedores.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ExVendedores.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ExVendedores.Location = New System.Drawing.Point(6, 24)
        Me.btn_ExVendedores.Name = "btn_ExVendedores"
        Me.btn_ExVendedores.Size = New System.Drawing.Size(179, 29)
        Me.btn_ExVendedores.TabIndex = 0
        Me.btn_ExVendedores.Text = "Vendedores"
        Me.btn_ExVendedores.UseVisualStyleBackColor = True
        '
        'pnl_botonesFactores
        '
        Me.pnl_botonesFactores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl_botonesFactores.Controls.Add(Me.btnF_Cancelar)
        Me.pnl_botonesFactores.Controls.Add(Me.btnF_Aplicar)
        Me.pnl_botonesFactores.Controls.Add(Me.btnF_Importar)
        Me.pnl_botonesFactores.Controls.Add(Me.btnF_exportar)
        Me.pnl_botonesFactores.Location = New System.Drawing.Point(200, 3)
        Me.pnl_botonesFactores.Name = "pnl_botonesFactores"
        Me.pnl_botonesFactores.Size = New System.Drawing.Size(361, 158)
        Me.pnl_botonesFactores.TabIndex = 2
        '
        'btnF_Cancelar
        '
        Me.btnF_Cancelar.AllowDrop = True
        Me.btnF_Cancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF_Cancelar.Location = New System.Drawing.Point(3, 121)
        Me.btnF_Cancelar.Name = "btnF_Cancelar"
        Me.btnF_Cancelar.Size = New System.Drawing.Size(355, 36)
        Me.btnF_Cancelar.TabIndex = 3
        Me.btnF_Cancelar.Text = "Cancelar"
        Me.btnF_Cancelar.UseVisualStyleBackColor = True
        '
        'btnF_Aplicar
        '
        Me.btnF_Aplicar.AllowDrop = True
        Me.btnF_Aplicar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF_Aplicar.Location = New System.Drawing.Point(3, 85)
        Me.btnF_Aplicar.Name = "btnF_Aplicar"
        Me.btnF_Aplicar.Size = New System.Drawing.Size(355, 36)
        Me.btnF_Aplicar.TabIndex = 2
        Me.btnF_Aplicar.Text = "Aplicar"
        Me.btnF_Aplicar.UseVisualStyleBackColor = True
        '
        'btnF_Importar
        '
        Me.btnF_Importar.AllowDrop = True
        Me.btnF_Importar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF_Importar.Location = New System.Drawing.Point(3, 49)
        Me.btnF_Importar.Name = "btnF_Importar"
        Me.btnF_Importar.Size = New System.Drawing.Size(355, 36)
        Me.btnF_Importar.TabIndex = 1
        Me.btnF_Importar.Text = "Importar"
        Me.btnF_Importar.UseVisualStyleBackColor = True
        '
        'btnF_exportar
        '
        Me.btnF_exportar.AllowDrop = True
        Me.btnF_exportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF_exportar.Location = New System.Drawing.Point(3, 12)
        Me.btnF_exportar.Name = "btnF_exportar"
        Me.btnF_exportar.Size = New System.Drawing.Size(355, 36)
        Me.btnF_exportar.TabIndex = 0
        Me.btnF_exportar.Text = "Exportar"
        Me.btnF_exportar.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.dgv_ObjetivosVendedor)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(950, 334)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'dgv_ObjetivosVendedor
        '
        Me.dgv_ObjetivosVendedor.AllowUserToAddRows = False
        Me.dgv_ObjetivosVendedor.AllowUserToDeleteRows = False
        Me.dgv_ObjetivosVendedor.AllowUserToResizeRows = False
        Me.dgv_ObjetivosVendedor.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv_ObjetivosVendedor.BackgroundColor = System.Drawing.Color.White
        Me.dgv_ObjetivosVendedor.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.RaisedVertical
        Me.dgv_ObjetivosVendedor.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgv_ObjetivosVendedor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_ObjetivosVendedor.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colO_0, Me.colO_1, Me.colO_2, Me.colO_3, Me.colO_4, Me.colO_5, Me.colO_6})
        Me.dgv_ObjetivosVendedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_ObjetivosVendedor.GridColor = System.Drawing.Color.Black
        Me.dgv_ObjetivosVendedor.Location = New System.Drawing.Point(0, 0)
        Me.dgv_ObjetivosVendedor.MultiSelect = False
        Me.dgv_ObjetivosVendedor.Name = "dgv_ObjetivosVendedor"
        Me.dgv_ObjetivosVendedor.ReadOnly = True
        Me.dgv_ObjetivosVendedor.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgv_ObjetivosVendedor.RowHeadersVisible = False
        Me.dgv_ObjetivosVendedor.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_ObjetivosVendedor.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgv_ObjetivosVendedor.Size = New System.Drawing.Size(950, 334)
        Me.dgv_ObjetivosVendedor.TabIndex = 1
        '
        'colO_0
        '
        Me.colO_0.HeaderText = "Empresa"
        Me.colO_0.Name = "colO_0"
        Me.colO_0.ReadOnly = True
        '
        'colO_1
        '
        Me.colO_1.HeaderText = "Region"
        Me.colO_1.Name = "colO_1"
        Me.colO_1.ReadOnly = True
        '
        'colO_2
        '
        Me.colO_2.HeaderText = "Id Vendedor"
        Me.colO_2.Name = "colO_2"
        Me.colO_2.ReadOnly = True
        '
        'colO_3
        '
        Me.colO_3.HeaderText = "Vendedor"
        Me.colO_3.Name = "colO_3"
        Me.colO_3.ReadOnly = True
        '
        'colO_4
        '
        Me.colO_4.HeaderText = "Objetivos Litros"
        Me.colO_4.Name = "colO_4"
        Me.colO_4.ReadOnly = True
        '
        'colO_5
        '
        Me.colO_5.HeaderText = "Real"
        Me.colO_5.Name = "colO_5"
        Me.colO_5.ReadOnly = True
        '
        'colO_6
        '
        Me.colO_6.HeaderText = "Alcance"
        Me.colO_6.Name = "colO_6"
        Me.colO_6.ReadOnly = True
        '
        'TLP_MenuSuperior
        '
        Me.TLP_MenuSuperior.BackColor = System.Drawing.Color.White
        Me.TLP_MenuSuperior.ColumnCount = 5
        Me.TLP_MenuSuperior.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLP_MenuSuperior.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLP_MenuSuperior.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLP_MenuSuperior.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLP_MenuSuperior.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 102.0!))
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorS4, 3, 0)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorS3, 2, 0)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorS2, 1, 0)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorM1, 0, 1)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorM2, 1, 1)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorM3, 2, 1)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorM4, 3, 1)
        Me.TLP_MenuSuperior.Controls.Add(Me.pnl_colorS1, 0, 0)
        Me.TLP_MenuSuperior.Controls.Add(Me.btn_Salir, 4, 0)
        Me.TLP_MenuSuperior.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLP_MenuSuperior.Location = New System.Drawing.Point(3, 3)
        Me.TLP_MenuSuperior.Name = "TLP_MenuSuperior"
        Me.TLP_MenuSuperior.RowCount = 2
        Me.TLP_MenuSuperior.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        Me.TLP_MenuSuperior.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLP_MenuSuperior.Size = New System.Drawing.Size(958, 54)
        Me.TLP_MenuSuperior.TabIndex = 2
        '
        'pnl_colorS4
        '
        Me.pnl_colorS4.Controls.Add(Me.lb_M4)
        Me.pnl_colorS4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorS4.Location = New System.Drawing.Point(645, 3)
        Me.pnl_colorS4.Name = "pnl_colorS4"
        Me.pnl_colorS4.Size = New System.Drawing.Size(208, 34)
        Me.pnl_colorS4.TabIndex = 7
        '
        'lb_M4
        '
        Me.lb_M4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lb_M4.AutoSize = True
        Me.lb_M4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_M4.Location = New System.Drawing.Point(13, 7)
        Me.lb_M4.Name = "lb_M4"
        Me.lb_M4.Size = New System.Drawing.Size(183, 20)
        Me.lb_M4.TabIndex = 1
        Me.lb_M4.Text = "Objetivos X Vendedor"
        '
        'pnl_colorS3
        '
        Me.pnl_colorS3.BackColor = System.Drawing.Color.White
        Me.pnl_colorS3.Controls.Add(Me.lb_M3)
        Me.pnl_colorS3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorS3.Location = New System.Drawing.Point(431, 3)
        Me.pnl_colorS3.Name = "pnl_colorS3"
        Me.pnl_colorS3.Size = New System.Drawing.Size(208, 34)
        Me.pnl_colorS3.TabIndex = 6
        '
        'lb_M3
        '
        Me.lb_M3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lb_M3.AutoSize = True
        Me.lb_M3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_M3.Location = New System.Drawing.Point(65, 8)
        Me.lb_M3.Name = "lb_M3"
        Me.lb_M3.Size = New System.Drawing.Size(80, 20)
        Me.lb_M3.TabIndex = 1
        Me.lb_M3.Text = "Factores"
        '
        'pnl_colorS2
        '
        Me.pnl_colorS2.Controls.Add(Me.lb_M2)
        Me.pnl_colorS2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorS2.Location = New System.Drawing.Point(217, 3)
        Me.pnl_colorS2.Name = "pnl_colorS2"
        Me.pnl_colorS2.Size = New System.Drawing.Size(208, 34)
        Me.pnl_colorS2.TabIndex = 5
        '
        'lb_M2
        '
        Me.lb_M2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lb_M2.AutoSize = True
        Me.lb_M2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_M2.Location = New System.Drawing.Point(22, 7)
        Me.lb_M2.Name = "lb_M2"
        Me.lb_M2.Size = New System.Drawing.Size(163, 20)
        Me.lb_M2.TabIndex = 1
        Me.lb_M2.Text = "Comisión Resumen"
        '
        'pnl_colorM1
        '
        Me.pnl_colorM1.BackColor = System.Drawing.Color.White
        Me.pnl_colorM1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorM1.Location = New System.Drawing.Point(3, 43)
        Me.pnl_colorM1.Name = "pnl_colorM1"
        Me.pnl_colorM1.Size = New System.Drawing.Size(208, 8)
        Me.pnl_colorM1.TabIndex = 0
        '
        'pnl_colorM2
        '
        Me.pnl_colorM2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnl_colorM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorM2.Location = New System.Drawing.Point(217, 43)
        Me.pnl_colorM2.Name = "pnl_colorM2"
        Me.pnl_colorM2.Size = New System.Drawing.Size(208, 8)
        Me.pnl_colorM2.TabIndex = 1
        '
        'pnl_colorM3
        '
        Me.pnl_colorM3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnl_colorM3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorM3.Location = New System.Drawing.Point(431, 43)
        Me.pnl_colorM3.Name = "pnl_colorM3"
        Me.pnl_colorM3.Size = New System.Drawing.Size(208, 8)
        Me.pnl_colorM3.TabIndex = 2
        '
        'pnl_colorM4
        '
        Me.pnl_colorM4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnl_colorM4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorM4.Location = New System.Drawing.Point(645, 43)
        Me.pnl_colorM4.Name = "pnl_colorM4"
        Me.pnl_colorM4.Size = New System.Drawing.Size(208, 8)
        Me.pnl_colorM4.TabIndex = 3
        '
        'pnl_colorS1
        '
        Me.pnl_colorS1.Controls.Add(Me.lb_M1)
        Me.pnl_colorS1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_colorS1.Location = New System.Drawing.Point(3, 3)
        Me.pnl_colorS1.Name = "pnl_colorS1"
        Me.pnl_colorS1.Size = New System.Drawing.Size(208, 34)
        Me.pnl_colorS1.TabIndex = 4
        '
        'lb_M1
        '
        Me.lb_M1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lb_M1.AutoSize = True
        Me.lb_M1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lb_M1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_M1.Location = New System.Drawing.Point(65, 7)
        Me.lb_M1.Name = "lb_M1"
        Me.lb_M1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lb_M1.Size = New System.Drawing.Size(82, 20)
        Me.lb_M1.TabIndex = 0
        Me.lb_M1.Text = "Comisión"
        Me.lb_M1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_Salir
        '
        Me.btn_Salir.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn_Salir.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Salir.Location = New System.Drawing.Point(859, 3)
        Me.btn_Salir.Name = "btn_Salir"
        Me.btn_Salir.Size = New System.Drawing.Size(96, 34)
        Me.btn_Salir.TabIndex = 8
        Me.btn_Salir.Text = "SALIR"
        Me.btn_Salir.UseVisualStyleBackColor = True
        '
        'pnl_inferior1
        '
        Me.pnl_inferior1.BackColor = System.Drawing.Color.White
        Me.pnl_inferior1.Controls.Add(Me.pnl_OcultarMenu)
        Me.pnl_inferior1.Controls.Add(Me.Label15)
        Me.pnl_inferior1.Controls.Add(Me.Label10)
        Me.pnl_inferior1.Controls.Add(Me.cmb_periodo_Princ)
        Me.pnl_inferior1.Controls.Add(Me.cmb_Ejercicio_Princ)
        Me.pnl_inferior1.Controls.Add(Me.btnGuardar)
        Me.pnl_inferior1.Controls.Add(Me.txt_NomVend)
        Me.pnl_inferior1.Controls.Add(Me.btn_vendedor)
        Me.pnl_inferior1.Controls.Add(Me.txt_IdVend)
        Me.pnl_inferior1.Controls.Add(Me.btn_exportar)
        Me.pnl_inferior1.Controls.Add(Me.btn_recalcular)
        Me.pnl_inferior1.Controls.Add(Me.lb_Region)
        Me.pnl_inferior1.Controls.Add(Me.rdb_cliente)
        Me.pnl_inferior1.Controls.Add(Me.rdb_Pago)
        Me.pnl_inferior1.Controls.Add(Me.Label6)
        Me.pnl_inferior1.Controls.Add(Me.cmb_ComisionAnt)
        Me.pnl_inferior1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_inferior1.Location = New System.Drawing.Point(3, 429)
        Me.pnl_inferior1.Name = "pnl_inferior1"
        Me.pnl_inferior1.Size = New System.Drawing.Size(958, 89)
        Me.pnl_inferior1.TabIndex = 3
        '
        'pnl_OcultarMenu
        '
        Me.pnl_OcultarMenu.Controls.Add(Me.Label1)
        Me.pnl_OcultarMenu.Controls.Add(Me.Label5)
        Me.pnl_OcultarMenu.Controls.Add(Me.cmb_Perido_Obj)
        Me.pnl_OcultarMenu.Controls.Add(Me.cmb_Ejercicio_Obj)
        Me.pnl_OcultarMenu.Controls.Add(Me.Button1)
        Me.pnl_OcultarMenu.Controls.Add(Me.btn_objGuardar)
        Me.pnl_OcultarMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_OcultarMenu.Location = New System.Drawing.Point(0, 0)
        Me.pnl_OcultarMenu.Name = "pnl_OcultarMenu"
        Me.pnl_OcultarMenu.Size = New System.Drawing.Size(958, 89)
        Me.pnl_OcultarMenu.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(157, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 583
        Me.Label1.Text = "Mes"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(17, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 582
        Me.Label5.Text = "Ejercicio"
        '
        'cmb_Perido_Obj
        '
        Me.cmb_Perido_Obj.BackColor = System.Drawing.Color.White
        Me.cmb_Perido_Obj.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Perido_Obj.FormattingEnabled = True
        Me.cmb_Perido_Obj.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmb_Perido_Obj.Location = New System.Drawing.Point(185, 15)
        Me.cmb_Perido_Obj.Name = "cmb_Perido_Obj"
        Me.cmb_Perido_Obj.Size = New System.Drawing.Size(86, 21)
        Me.cmb_Perido_Obj.TabIndex = 581
        '
        'cmb_Ejercicio_Obj
        '
        Me.cmb_Ejercicio_Obj.BackColor = System.Drawing.Color.White
        Me.cmb_Ejercicio_Obj.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Ejercicio_Obj.FormattingEnabled = True
        Me.cmb_Ejercicio_Obj.Location = New System.Drawing.Point(75, 15)
        Me.cmb_Ejercicio_Obj.MaxLength = 4
        Me.cmb_Ejercicio_Obj.Name = "cmb_Ejercicio_Obj"
        Me.cmb_Ejercicio_Obj.Size = New System.Drawing.Size(76, 21)
        Me.cmb_Ejercicio_Obj.TabIndex = 580
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(755, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(191, 29)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "Importar excel"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btn_objGuardar
        '
        Me.btn_objGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_objGuardar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_objGuardar.Location = New System.Drawing.Point(755, 37)
        Me.btn_objGuardar.Name = "btn_objGuardar"
        Me.btn_objGuardar.Size = New System.Drawing.Size(191, 29)
        Me.btn_objGuardar.TabIndex = 7
        Me.btn_objGuardar.Text = "Guardar"
        Me.btn_objGuardar.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(277, 14)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(26, 13)
        Me.Label15.TabIndex = 579
        Me.Label15.Text = "Mes"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(137, 14)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 578
        Me.Label10.Text = "Ejercicio"
        '
        'cmb_periodo_Princ
        '
        Me.cmb_periodo_Princ.BackColor = System.Drawing.Color.White
        Me.cmb_periodo_Princ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_periodo_Princ.FormattingEnabled = True
        Me.cmb_periodo_Princ.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmb_periodo_Princ.Location = New System.Drawing.Point(305, 12)
        Me.cmb_periodo_Princ.Name = "cmb_periodo_Princ"
        Me.cmb_periodo_Princ.Size = New System.Drawing.Size(86, 21)
        Me.cmb_periodo_Princ.TabIndex = 577
        '
        'cmb_Ejercicio_Princ
        '
        Me.cmb_Ejercicio_Princ.BackColor = System.Drawing.Color.White
        Me.cmb_Ejercicio_Princ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_Ejercicio_Princ.FormattingEnabled = True
        Me.cmb_Ejercicio_Princ.Location = New System.Drawing.Point(195, 12)
        Me.cmb_Ejercicio_Princ.MaxLength = 4
        Me.cmb_Ejercicio_Princ.Name = "cmb_Ejercicio_Princ"
        Me.cmb_Ejercicio_Princ.Size = New System.Drawing.Size(76, 21)
        Me.cmb_Ejercicio_Princ.TabIndex = 576
        '
        'btnGuardar
        '
        Me.btnGuardar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnGuardar.Enabled = False
        Me.btnGuardar.Location = New System.Drawing.Point(500, 38)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(247, 23)
        Me.btnGuardar.TabIndex = 575
        Me.btnGuardar.Text = "Guardar "
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'txt_NomVend
        '
        Me.txt_NomVend.Location = New System.Drawing.Point(136, 64)
        Me.txt_NomVend.Name = "txt_NomVend"
        Me.txt_NomVend.ReadOnly = True
        Me.txt_NomVend.Size = New System.Drawing.Size(255, 20)
        Me.txt_NomVend.TabIndex = 8
        '
        'btn_vendedor
        '
        Me.btn_vendedor.Location = New System.Drawing.Point(188, 39)
        Me.btn_vendedor.Name = "btn_vendedor"
        Me.btn_vendedor.Size = New System.Drawing.Size(203, 23)
        Me.btn_vendedor.TabIndex = 7
        Me.btn_vendedor.Text = "Buscar Vendedor"
        Me.btn_vendedor.UseVisualStyleBackColor = True
        '
        'txt_IdVend
        '
        Me.txt_IdVend.Location = New System.Drawing.Point(135, 41)
        Me.txt_IdVend.Name = "txt_IdVend"
        Me.txt_IdVend.ReadOnly = True
        Me.txt_IdVend.Size = New System.Drawing.Size(47, 20)
        Me.txt_IdVend.TabIndex = 6
        '
        'btn_exportar
        '
        Me.btn_exportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_exportar.Location = New System.Drawing.Point(795, 15)
        Me.btn_exportar.Name = "btn_exportar"
        Me.btn_exportar.Size = New System.Drawing.Size(75, 37)
        Me.btn_exportar.TabIndex = 4
        Me.btn_exportar.Text = "Exportar "
        Me.btn_exportar.UseVisualStyleBackColor = True
        '
        'btn_recalcular
        '
        Me.btn_recalcular.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_recalcular.Location = New System.Drawing.Point(876, 15)
        Me.btn_recalcular.Name = "btn_recalcular"
        Me.btn_recalcular.Size = New System.Drawing.Size(75, 37)
        Me.btn_recalcular.TabIndex = 3
        Me.btn_recalcular.Text = "Calcular"
        Me.btn_recalcular.UseVisualStyleBackColor = True
        '
        'lb_Region
        '
        Me.lb_Region.FormattingEnabled = True
        Me.lb_Region.Items.AddRange(New Object() {"NORTE", "OCCIDENTE", "GENERAL"})
        Me.lb_Region.Location = New System.Drawing.Point(4, 28)
        Me.lb_Region.Name = "lb_Region"
        Me.lb_Region.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lb_Region.Size = New System.Drawing.Size(125, 56)
        Me.lb_Region.TabIndex = 0
        '
        'rdb_cliente
        '
        Me.rdb_cliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rdb_cliente.AutoSize = True
        Me.rdb_cliente.Location = New System.Drawing.Point(397, 61)
        Me.rdb_cliente.Name = "rdb_cliente"
        Me.rdb_cliente.Size = New System.Drawing.Size(84, 17)
        Me.rdb_cliente.TabIndex = 13
        Me.rdb_cliente.Text = "Nivel Cliente"
        Me.rdb_cliente.UseVisualStyleBackColor = True
        '
        'rdb_Pago
        '
        Me.rdb_Pago.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rdb_Pago.AutoSize = True
        Me.rdb_Pago.Checked = True
        Me.rdb_Pago.Location = New System.Drawing.Point(397, 42)
        Me.rdb_Pago.Name = "rdb_Pago"
        Me.rdb_Pago.Size = New System.Drawing.Size(77, 17)
        Me.rdb_Pago.TabIndex = 12
        Me.rdb_Pago.TabStop = True
        Me.rdb_Pago.Text = "Nivel Pago"
        Me.rdb_Pago.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 16)
        Me.Label6.TabIndex = 583
        Me.Label6.Text = "Region"
        '
        'cmb_ComisionAnt
        '
        Me.cmb_ComisionAnt.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.cmb_ComisionAnt.BackColor = System.Drawing.Color.White
        Me.cmb_ComisionAnt.Enabled = False
        Me.cmb_ComisionAnt.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmb_ComisionAnt.FormattingEnabled = True
        Me.cmb_ComisionAnt.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmb_ComisionAnt.Location = New System.Drawing.Point(500, 61)
        Me.cmb_ComisionAnt.Name = "cmb_ComisionAnt"
        Me.cmb_ComisionAnt.Size = New System.Drawing.Size(247, 21)
        Me.cmb_ComisionAnt.TabIndex = 582
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'frmComisiones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 521)
        Me.Controls.Add(Me.TBP_Base)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmComisiones"
        Me.Text = "frmComisiones"
        Me.TBP_Base.ResumeLayout(False)
        Me.SSTab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DGTest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.dgv_comision_resumen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TLP_FactoresBase.ResumeLayout(False)
        CType(Me.dgv_Factores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLP_FactoresTab.ResumeLayout(False)
        Me.TLP_FactoresBotones.ResumeLayout(False)
        Me.pnl_text_f1.ResumeLayout(False)
        Me.pnl_text_f1.PerformLayout()
        Me.pnl_text_f2.ResumeLayout(False)
        Me.pnl_text_f2.PerformLayout()
        Me.pnl_text_f3.ResumeLayout(False)
        Me.pnl_text_f3.PerformLayout()
        Me.gpb_exclusiones.ResumeLayout(False)
        Me.pnl_botonesFactores.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        CType(Me.dgv_ObjetivosVendedor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLP_MenuSuperior.ResumeLayout(False)
        Me.pnl_colorS4.ResumeLayout(False)
        Me.pnl_colorS4.PerformLayout()
        Me.pnl_colorS3.ResumeLayout(False)
        Me.pnl_colorS3.PerformLayout()
        Me.pnl_colorS2.ResumeLayout(False)
        Me.pnl_colorS2.PerformLayout()
        Me.pnl_colorS1.ResumeLayout(False)
        Me.pnl_colorS1.PerformLayout()
        Me.pnl_inferior1.ResumeLayout(False)
        Me.pnl_inferior1.PerformLayout()
        Me.pnl_OcultarMenu.ResumeLayout(False)
        Me.pnl_OcultarMenu.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TBP_Base As TableLayoutPanel
    Friend WithEvents SSTab As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TLP_MenuSuperior As TableLayoutPanel
    Friend WithEvents pnl_colorM1 As Panel
    Friend WithEvents pnl_colorM2 As Panel
    Friend WithEvents pnl_colorM3 As Panel
    Friend WithEvents pnl_colorM4 As Panel
    Friend WithEvents pnl_colorS4 As Panel
    Friend WithEvents pnl_colorS3 As Panel
    Friend WithEvents pnl_colorS2 As Panel
    Friend WithEvents pnl_colorS1 As Panel
    Friend WithEvents lb_M1 As Label
    Friend WithEvents lb_M4 As Label
    Friend WithEvents lb_M3 As Label
    Friend WithEvents lb_M2 As Label
    Friend WithEvents pnl_inferior1 As Panel
    Friend WithEvents lb_Region As ListBox
    Friend WithEvents btn_exportar As Button
    Friend WithEvents btn_recalcular As Button
    Friend WithEvents txt_NomVend As TextBox
    Friend WithEvents btn_vendedor As Button
    Friend WithEvents txt_IdVend As TextBox
    Friend WithEvents TLP_FactoresBase As TableLayoutPanel
    Friend WithEvents dgv_Factores As DataGridView
    Friend WithEvents colF_1 As DataGridViewTextBoxColumn
    Friend WithEvents colF_2 As DataGridViewTextBoxColumn
    Friend WithEvents colF_4 As DataGridViewTextBoxColumn
    Friend WithEvents TLP_FactoresTab As TableLayoutPanel
    Friend WithEvents TLP_FactoresBotones As TableLayoutPanel
    Friend WithEvents pnl_color_f1 As Panel
    Friend WithEvents pnl_color_f2 As Panel
    Friend WithEvents pnl_color_f3 As Panel
    Friend WithEvents pnl_text_f1 As Panel
    Friend WithEvents pnl_text_f2 As Panel
    Friend WithEvents pnl_text_f3 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents gpb_exclusiones As GroupBox
    Friend WithEvents btn_ExArticulos As Button
    Friend WithEvents btn_ExClientes As Button
    Friend WithEvents btn_ExVendedores As Button
    Friend WithEvents pnl_botonesFactores As Panel
    Friend WithEvents btnF_Cancelar As Button
    Friend WithEvents btnF_Aplicar As Button
    Friend WithEvents btnF_Importar As Button
    Friend WithEvents btnF_exportar As Button
    Friend WithEvents dgv_ObjetivosVendedor As DataGridView
    Friend WithEvents btn_Salir As Button
    Friend WithEvents pnl_OcultarMenu As Panel
    Friend WithEvents btn_objGuardar As Button
    Friend WithEvents rdb_cliente As RadioButton
    Friend WithEvents rdb_Pago As RadioButton
    Friend WithEvents Label15 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents cmb_periodo_Princ As ComboBox
    Friend WithEvents cmb_Ejercicio_Princ As ComboBox
    Friend WithEvents btnGuardar As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label1 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents cmb_Perido_Obj As ComboBox
    Friend WithEvents cmb_Ejercicio_Obj As ComboBox
    Friend WithEvents colO_0 As DataGridViewTextBoxColumn
    Friend WithEvents colO_1 As DataGridViewTextBoxColumn
    Friend WithEvents colO_2 As DataGridViewTextBoxColumn
    Friend WithEvents colO_3 As DataGridViewTextBoxColumn
    Friend WithEvents colO_4 As DataGridViewTextBoxColumn
    Friend WithEvents colO_5 As DataGridViewTextBoxColumn
    Friend WithEvents colO_6 As DataGridViewTextBoxColumn
    Friend WithEvents cmb_ComisionAnt As ComboBox
    Friend WithEvents DGTest As DataGridView
    Friend WithEvents Label6 As Label
    Friend WithEvents dgv_comision_resumen As DataGridView
End Class
