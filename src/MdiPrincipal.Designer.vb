<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MdiPrincipal
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuPrincipal As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuRebates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbcRebates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPolizasRebates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCobranza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegistroCobranza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCompensacion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegistroCompensasion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuComisiones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCalculoComisiones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTesoreria As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConciliacionManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMovConciliados As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PicLogo As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.MenuPrincipal = New System.Windows.Forms.MenuStrip()
        Me.mnuRebates = New System.Windows.Forms.ToolStripMenuItem("Rebates")
        Me.mnuAbcRebates = New System.Windows.Forms.ToolStripMenuItem("Contratos de Rebate")
        Me.mnuPolizasRebates = New System.Windows.Forms.ToolStripMenuItem("Pólizas de Rebate")
        Me.mnuCobranza = New System.Windows.Forms.ToolStripMenuItem("Cobranza")
        Me.mnuRegistroCobranza = New System.Windows.Forms.ToolStripMenuItem("Registro de Cobranza")
        Me.mnuCompensacion = New System.Windows.Forms.ToolStripMenuItem("Compensación")
        Me.mnuRegistroCompensasion = New System.Windows.Forms.ToolStripMenuItem("Registro de Compensación")
        Me.mnuComisiones = New System.Windows.Forms.ToolStripMenuItem("Comisiones")
        Me.mnuCalculoComisiones = New System.Windows.Forms.ToolStripMenuItem("Cálculo de Comisiones")
        Me.mnuTesoreria = New System.Windows.Forms.ToolStripMenuItem("Tesorería")
        Me.mnuConciliacionManual = New System.Windows.Forms.ToolStripMenuItem("Conciliación Bancaria")
        Me.mnuMovConciliados = New System.Windows.Forms.ToolStripMenuItem("Movimientos Conciliados")
        Me.PicLogo = New System.Windows.Forms.PictureBox()
        Me.MenuPrincipal.SuspendLayout()
        Me.SuspendLayout()
        Me.mnuRebates.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbcRebates, Me.mnuPolizasRebates})
        Me.mnuCobranza.DropDownItems.Add(Me.mnuRegistroCobranza)
        Me.mnuCompensacion.DropDownItems.Add(Me.mnuRegistroCompensasion)
        Me.mnuComisiones.DropDownItems.Add(Me.mnuCalculoComisiones)
        Me.mnuTesoreria.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConciliacionManual, Me.mnuMovConciliados})
        Me.MenuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRebates, Me.mnuCobranza, Me.mnuCompensacion, Me.mnuComisiones, Me.mnuTesoreria})
        Me.MenuPrincipal.Name = "MenuPrincipal"
        '
        'PicLogo: the logo the reports print (a blank placeholder)
        '
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.Size = New System.Drawing.Size(120, 60)
        Me.PicLogo.Image = New System.Drawing.Bitmap(120, 60)
        Me.PicLogo.Visible = False
        '
        'MdiPrincipal
        '
        Me.ClientSize = New System.Drawing.Size(1280, 800)
        Me.Controls.Add(Me.PicLogo)
        Me.Controls.Add(Me.MenuPrincipal)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuPrincipal
        Me.Name = "MdiPrincipal"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuPrincipal.ResumeLayout(False)
        Me.MenuPrincipal.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
