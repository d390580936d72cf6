''' <summary>
''' frmComisiones opened from the menu: factor tables, objectives, commissions by payment, by
''' customer and by salesperson, and the exclusion lists; the factor look-ups at their bounds.
''' Data: March 2024; V1 (NORTE) sells 100 litres against an objective of 100, V2 (OCCIDENTE) 0.
''' </summary>
Public Class ComisionesTests
    Implements IDisposable

    ''' <summary>
    ''' The main MDI window, created by Abrir and disposed in Dispose. It stays Nothing in tests
    ''' that call the calculation directly.
    ''' </summary>
    Private Principal As MdiPrincipal

    ''' <summary>
    ''' Each line array is article, litres, sale and cost. The article doubles as description, lines
    ''' are numbered from 1, and the invoice's folio equals its movement.
    ''' </summary>
    Private Sub Factura(Mov As String, Vend As String, Cli As String, Fecha As Date, ParamArray Lineas()() As Object)
        Ejecutar("INSERT INTO Facturas (Movimiento, Id_Empresa, Folio, Fecha, Id_Cliente, Id_Vendedor) VALUES (@p0, @p1, @p0, @p2, @p3, @p4)", Mov, Glb_Id_Empresa, Fecha, Cli, Vend)
        For i = 0 To Lineas.Length - 1
            Ejecutar("INSERT INTO FacturasDet (Movimiento, Renglon, Articulo, Descripcion, Litros, Importe, Costo) VALUES (@p0, @p1, @p2, @p2, @p3, @p4, @p5)",
                     Mov, i + 1, Lineas(i)(0), Lineas(i)(1), Lineas(i)(2), Lineas(i)(3))
        Next
    End Sub

    ''' <summary>
    ''' A TESO payment "CMSP"&amp;N is written with the customer copied from the invoice, and its
    ''' application "CMSA"&amp;N of the same amount uses the same date. Estatus 0 marks the
    ''' application cancelled.
    ''' </summary>
    Private Sub Aplica(N As Integer, Fac As String, Fecha As Date, Abono As Decimal, Optional Estatus As Integer = 1)
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Cliente, Fecha, Total) SELECT @p0, @p1, 'TESO', Id_Cliente, @p2, @p3 FROM Facturas WHERE Movimiento = @p4",
                 "CMSP" & N, Glb_Id_Empresa, Fecha, Abono, Fac)
        Ejecutar("INSERT INTO CliAplicacion (Cve_Movimiento, Numero, Id_Empresa, Cve_Documento, Cve_Aplico, Fecha_Aplicacion, Abono, Estatus) VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5, @p6)",
                 "CMSA" & N, Glb_Id_Empresa, Fac, "CMSP" & N, Fecha, Abono, Estatus)
    End Sub

    ''' <summary>
    ''' The factor and exclusion tables are emptied outright. Test rows are removed by their CMS
    ''' prefixes, children before parents, so each test loads the same data.
    ''' </summary>
    Private Sub Datos()
        Preparar()
        For Each Tabla In {"com.MargBruto", "com.EscVolVendido", "com.DiasCartera", "com.ObjetivosVendedor", "com.VendedoresSCOM", "com.ClientesSCOM", "com.ArticulosSCOM",
                         "com.Vendedores", "FacturasDet WHERE Movimiento LIKE 'CMSF%'", "CliAplicacion WHERE Cve_Movimiento LIKE 'CMSA%'", "CLI_EdoCta WHERE Cve_Documento LIKE 'CMSP%'",
                         "Facturas WHERE Movimiento LIKE 'CMSF%'", "Clientes WHERE Id_Cliente LIKE 'CMSC%'"}
            Ejecutar("DELETE FROM " & Tabla)
        Next
        ' Each row's threshold is where its factor starts. For example, margin 0 gives factor 1
        ' (C), 20 gives 2 (B) and 30 gives 3 (A); reach 0 gives 0.5, 80 gives 1 and 100 gives 1.2;
        ' up to 30 days gives 1 and up to 60 gives 0.5.
        Ejecutar("INSERT INTO com.MargBruto (Ubta, Factor, Escala) VALUES (0, 1, 'C'), (20, 2, 'B'), (30, 3, 'A')")
        Ejecutar("INSERT INTO com.EscVolVendido (Volumen, Factor) VALUES (0, 0.5), (80, 1), (100, 1.2)")
        Ejecutar("INSERT INTO com.DiasCartera (Cartera, Dias, Factor) VALUES ('0-30', 30, 1), ('31-60', 60, 0.5)")
        Ejecutar("INSERT INTO com.Vendedores (Id_Vendedor, Nombre, Region) VALUES ('V1', 'ANA', 'NORTE'), ('V2', 'BETO', 'OCCIDENTE')")
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Nombre) VALUES ('CMSC1', 'CLIENTE UNO'), ('CMSC2', 'CLIENTE DOS')")
        Ejecutar("INSERT INTO com.ObjetivosVendedor (Empresa, Id_Region, Id_Vendedor, Vendedor, Ejercicio, Periodo, Litros) VALUES ('1', 'NORTE', 'V1', 'ANA', 2024, 3, 100), ('1', 'OCCIDENTE', 'V2', 'BETO', 2024, 3, 200)")
        ' Lines: article, litres, sale, cost. Margins 20, 25, 19.99, 30, 50 and -50.
        Factura("CMSF1", "V1", "CMSC1", #3/1/2024#, {"A1", 80, 1000, 800})
        Factura("CMSF2", "V2", "CMSC2", #2/10/2024#, {"A2", 50, 1000, 750})
        ' The margin works out as (1000 - 800.1) / 1000 = 19.99%, just under the 20 threshold.
        Factura("CMSF3", "V1", "CMSC2", #3/5/2024#, {"A1", 20, 1000, 800.1})
        ' Two lines of 1000 each against costs of 700 give a 30% margin for the invoice. Only the
        ' A3 line carries litres.
        Factura("CMSF4", "V1", "CMSC1", #2/1/2024#, {"A3", 10, 1000, 700}, {"A1", 0, 1000, 700})
        Factura("CMSF5", "V1", "CMSC1", #1/1/2024#, {"A1", 10, 100, 50})
        Factura("CMSF6", "V1", "CMSC1", #3/10/2024#, {"A3", 0, 100, 150})
        ' Days: 30, 30, 1, 31, 61, 2; a cancelled one and one in April are left out.
        Aplica(1, "CMSF1", #3/31/2024#, 1160)
        Aplica(2, "CMSF2", #3/11/2024#, 500)
        Aplica(3, "CMSF3", #3/6/2024#, 100)
        Aplica(4, "CMSF4", #3/3/2024#, 1000)
        Aplica(5, "CMSF5", #3/2/2024#, 100)
        Aplica(6, "CMSF6", #3/12/2024#, 200)
        Aplica(7, "CMSF1", #3/15/2024#, 999, 0)
        Aplica(8, "CMSF1", #4/1/2024#, 999)
    End Sub

    Private Function Abrir() As frmComisiones
        Principal = New MdiPrincipal
        Principal.Show()
        Principal.mnuCalculoComisiones.PerformClick()
        Esperar()
        Return Principal.MdiChildren.OfType(Of frmComisiones).Single
    End Function

    ' Lets the loading notice close and the worker end, as the next job needs.
    Private Sub Listo(f As frmComisiones)
        ' The wait polls in 50 ms steps for at most ten seconds. The assertion fails the test if
        ' the worker is still busy after that.
        Dim Fin = Now.AddSeconds(10)
        Do
            Esperar(50)
        Loop While f.BackgroundWorker1.IsBusy And Now < Fin
        Assert.False(f.BackgroundWorker1.IsBusy)
    End Sub

    Private Function Columna(g As DataGridView, c As Object) As String()
        ' The grid's new-row placeholder is skipped. Values are compared as displayed, and c may
        ' be a column name or an index.
        Return g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(c).FormattedValue)).ToArray
    End Function

    Private Function Libro(ParamArray Filas()() As Object) As String
        ' A workbook is built from the given rows, header first, in a unique temp file. Its path
        ' is handed to the file prompt.
        Dim Ruta = Path.Combine(Path.GetTempPath(), "torreVio_" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using Paquete As New OfficeOpenXml.ExcelPackage()
            Dim H = Paquete.Workbook.Worksheets.Add("Hoja1")
            For r = 0 To Filas.Length - 1
                For c = 0 To Filas(r).Length - 1
                    H.Cells(r + 1, c + 1).Value = Filas(r)(c)
                Next
            Next
            Paquete.SaveAs(New FileInfo(Ruta))
        End Using
        Return Ruta
    End Function

    Private Sub Recalcular(f As frmComisiones)
        f.btn_recalcular.PerformClick()
        Listo(f)
    End Sub

    <Fact>
    Public Sub Factores_SeMuestranImportanAplicanCancelanYExportan()
        Datos()
        Dim f = Abrir()
        ' The margin table is shown on opening. The Label3 and Label4 clicks switch to the volume
        ' and days tables.
        Assert.Equal({"0", "20", "30"}, Columna(f.dgv_Factores, "colF_1"))
        Llamar(f, "Label3_Click", f, EventArgs.Empty)
        Assert.Equal({"0.5", "1", "1.2"}, Columna(f.dgv_Factores, "colF_2"))
        Llamar(f, "Label4_Click", f, EventArgs.Empty)
        Assert.Equal("Días Cartera", f.dgv_Factores.Columns(1).HeaderText)
        Assert.Equal({"0-30", "31-60"}, Columna(f.dgv_Factores, "colF_1"))

        Llamar(f, "CambioTab", 3)
        AlPedirArchivo(Libro({"Cartera", "Dias", "Factor"}, {"0-45", 45, 1}, {"46-90", 90, 0.25}))
        f.btnF_Importar.PerformClick()
        Listo(f)
        Assert.Equal({"45", "90"}, Columna(f.dgv_Factores, "colF_2"))
        ' The import only fills the grid. The table changes when Aplicar replaces its rows with
        ' the two imported ranges.
        Assert.Equal(0L, CLng(Escalar("SELECT count(*) FROM com.DiasCartera WHERE Dias = 45")))
        f.btnF_Aplicar.PerformClick()
        Assert.Contains("Factores agregados con éxito.", Mensajes)
        Assert.Equal("0-45,46-90", String.Join(",", Consultar("SELECT Cartera FROM com.DiasCartera ORDER BY Dias").Rows.Cast(Of DataRow).Select(Function(r) r(0))))

        f.dgv_Factores.Rows(1).Cells(2).Value = "7"
        ' Cancel reloads the stored factors, so the edited 7 goes back to 0.25.
        f.btnF_Cancelar.PerformClick()
        Assert.Equal({"1", "0.25"}, Columna(f.dgv_Factores, "colF_4"))

        Dim Salida = Path.Combine(Path.GetTempPath(), "torreVio_" & Guid.NewGuid().ToString("N") & ".xlsx")
        RespuestasArchivo.Enqueue(Salida)
        f.btnF_exportar.PerformClick()
        Listo(f)
        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Salida))
            Dim H = Paquete.Workbook.Worksheets(1)
            Assert.Equal("Rango Cartera|Dias Cartera|Factor|46-90|90|0.25", String.Join("|", {H.Cells(1, 1).Text, H.Cells(1, 2).Text, H.Cells(1, 3).Text, H.Cells(3, 1).Text, H.Cells(3, 2).Text, H.Cells(3, 3).Text}))
        End Using
    End Sub

    <Fact>
    Public Sub Factores_UnaCeldaQueNoEsNumeroNoCambiaLaTabla()
        Datos()
        Dim f = Abrir()
        Llamar(f, "Label3_Click", f, EventArgs.Empty)
        ' A non-number in a factor cell stops Aplicar. The table keeps its three rows.
        f.dgv_Factores.Rows(0).Cells(1).Value = "medio"
        f.btnF_Aplicar.PerformClick()
        Assert.DoesNotContain("Factores agregados con éxito.", Mensajes)
        Assert.Equal(3L, CLng(Escalar("SELECT count(*) FROM com.EscVolVendido")))
    End Sub

    <Fact>
    Public Sub Errores_ImportarCanceladoNoSeDaPorCargadoYRecalcularSinEjercicioTermina()
        Datos()
        Dim f = Abrir()
        For Each Importa In {New With {.Tab = 3, .Boton = f.btnF_Importar}, New With {.Tab = 4, .Boton = f.Button1}}
            Llamar(f, "CambioTab", Importa.Tab)
            AlCancelarArchivo()
            Importa.Boton.PerformClick()
        Next
        ' A cancelled file prompt produces no load message on either tab.
        Assert.DoesNotContain(Mensajes, Function(m) m.StartsWith("Se han cargado"))

        ' A year that is no number ends in the error message, and the loading notice closes.
        Llamar(f, "CambioTab", 1)
        f.cmb_Ejercicio_Princ.Text = ""
        Recalcular(f)
        ' An empty year gives exactly one message. The wait in Recalcular also shows the worker
        ' ended.
        Assert.Single(Mensajes)
    End Sub

    <Fact>
    Public Sub Objetivos_SeImportanGuardanYRecarganConRealYAlcance()
        Datos()
        Ejecutar("DELETE FROM com.ObjetivosVendedor")
        Dim f = Abrir()
        Llamar(f, "CambioTab", 4)
        f.cmb_Ejercicio_Obj.Text = "2024"
        f.cmb_Perido_Obj.SelectedIndex = 2
        AlPedirArchivo(Libro({"Empresa", "Region", "Id", "Vendedor", "Litros"}, {"1", "NORTE", "V1", "ANA", 200}, {"1", "OCCIDENTE", "V2", "BETO", 50}))
        f.Button1.PerformClick()
        Listo(f)
        Assert.Equal({"V1", "V2"}, Columna(f.dgv_ObjetivosVendedor, 2))

        f.btn_objGuardar.PerformClick()
        Listo(f)
        Assert.Contains("Objetivos agregados con éxito.", Mensajes)
        ' Real litres are 100 for V1 and 0 for V2, so reach is 100 / 200 = 50.00 and 0.00.
        Assert.Equal({"200", "50"}, Columna(f.dgv_ObjetivosVendedor, 4))
        Assert.Equal({"100", "0"}, Columna(f.dgv_ObjetivosVendedor, 5))
        Assert.Equal({"50.00", "0.00"}, Columna(f.dgv_ObjetivosVendedor, 6))

        ' Saving again updates the salesperson's objective of the month.
        f.dgv_ObjetivosVendedor.Rows(0).Cells(4).Value = "80"
        f.btn_objGuardar.PerformClick()
        Listo(f)
        ' After the change, reach is 100 / 80 = 125.00. Saving again updates the rows instead of
        ' adding them, so the count stays 2.
        Assert.Equal({"125.00", "0.00"}, Columna(f.dgv_ObjetivosVendedor, 6))
        Assert.Equal(2L, CLng(Escalar("SELECT count(*) FROM com.ObjetivosVendedor WHERE Ejercicio = 2024 AND Periodo = 3")))
    End Sub

    <Fact>
    Public Sub Comisiones_PorPagoPorClienteYResumenPorRegionYVendedor()
        Datos()
        Dim f = Abrir()
        f.cmb_Ejercicio_Princ.Text = "2024"
        f.cmb_periodo_Princ.SelectedIndex = 2
        ' Region index 0 leaves V2's payment out. The cancelled application and the one in the
        ' next month never appear.
        f.lb_Region.SetSelected(0, True)
        Recalcular(f)
        Assert.Equal({"CMSP5", "CMSP4", "CMSP6", "CMSP1", "CMSP3"}, Columna(f.DGTest, "Pago"))
        ' CMSP5 is 0 because 61 days take no factor, and CMSP6 is 0 because a -50 margin is below
        ' every row. CMSP3 gives 100 × 0.01 × 1 × 1.2 × 1 = 1.20.
        Assert.Equal({"0.00", "18.00", "0.00", "27.84", "1.20"}, Columna(f.DGTest, 20))
        Esperar()
        Assert.Equal(Color.LightSalmon, f.DGTest.Rows(0).DefaultCellStyle.BackColor)

        f.lb_Region.SetSelected(1, True)
        AlAbrir(Of frmSelVendedor)(Sub(d)
                                       d.dgv_Vendedores.CurrentCell = d.dgv_Vendedores.Rows(1).Cells(0)
                                       d.btn_Aceptar.PerformClick()
                                   End Sub)
        f.btn_vendedor.PerformClick()
        Assert.Equal("V2 BETO", f.txt_IdVend.Text & " " & f.txt_NomVend.Text)
        Recalcular(f)
        ' V2 reached 0 of its objective, giving 500 × 0.01 × 2 × 0.5 × 1 = 5.00.
        Assert.Equal({"5.00"}, Columna(f.DGTest, 20))

        f.txt_IdVend.Clear()
        f.rdb_cliente.Checked = True
        Recalcular(f)
        ' Rows are grouped by customer and salesperson, so CMSC2 appears once for each. CMSC1 sums
        ' 27.84 + 18.00 + 0 + 0 = 45.84.
        Assert.Equal({"CMSC1", "CMSC2", "CMSC2"}, Columna(f.DGTest, "Id_Cliente"))
        Assert.Equal({"4", "1", "1"}, Columna(f.DGTest, "Pagos"))
        Assert.Equal({"45.84", "1.20", "5.00"}, Columna(f.DGTest, "Comision"))

        Llamar(f, "CambioTab", 2)
        Recalcular(f)
        Assert.Equal({"V1", "V2"}, Columna(f.dgv_comision_resumen, "Id_Vendedor"))
        ' V1 totals 45.84 + 1.20 = 47.04. The export holds a header and these two rows over eight
        ' columns.
        Assert.Equal({"47.04", "5.00"}, Columna(f.dgv_comision_resumen, "Comision"))

        Dim Salida = Path.Combine(Path.GetTempPath(), "torreVio_" & Guid.NewGuid().ToString("N") & ".xlsx")
        RespuestasArchivo.Enqueue(Salida)
        f.btn_exportar.PerformClick()
        Listo(f)
        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Salida))
            Dim H = Paquete.Workbook.Worksheets(1)
            Assert.Equal("A1:H3", H.Dimension.Address)
            Assert.Equal("47.04", H.Cells(2, 8).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Exclusiones_LoExcluidoNoGanaComision()
        Datos()
        Dim f = Abrir()
        f.cmb_Ejercicio_Princ.Text = "2024"
        f.cmb_periodo_Princ.SelectedIndex = 2
        Llamar(f, "CambioTab", 3)
        AlAbrir(Of frmModal_ArticulosSCOM)(Sub(d)
                                               d.cmb_Catalogo.SelectedValue = "A1"
                                               d.btn_Agregar.PerformClick()
                                               d.Close()
                                           End Sub)
        f.btn_ExArticulos.PerformClick()
        Llamar(f, "CambioTab", 1)
        Recalcular(f)
        ' CMSF4 keeps the half of its sale that is not A1.
        Assert.Equal({"0.00", "9.00", "0.00", "0.00", "0.00", "5.00"}, Columna(f.DGTest, 20))

        Llamar(f, "CambioTab", 3)
        AlAbrir(Of frmModal_ArticulosSCOM)(Sub(d)
                                               Assert.Equal({"A1"}, Columna(d.dgv_Excluidos, 0))
                                               d.btn_Quitar.PerformClick()
                                               d.Close()
                                           End Sub)
        f.btn_ExArticulos.PerformClick()
        AlAbrir(Of frmModal_VendedoresSCOM)(Sub(d)
                                                d.cmb_Catalogo.SelectedValue = "V2"
                                                d.btn_Agregar.PerformClick()
                                                d.Close()
                                            End Sub)
        f.btn_ExVendedores.PerformClick()
        AlAbrir(Of frmModal_ClientesSCOM)(Sub(d)
                                              d.cmb_Catalogo.SelectedValue = "CMSC1"
                                              d.btn_Agregar.PerformClick()
                                              d.Close()
                                          End Sub)
        f.btn_ExClientes.PerformClick()
        ' Removing A1 empties the article exclusions. Then V2 and CMSC1 are excluded, which leaves
        ' only CMSP3.
        Assert.Equal(0L, CLng(Escalar("SELECT count(*) FROM com.ArticulosSCOM")))
        Llamar(f, "CambioTab", 1)
        Recalcular(f)
        Assert.Equal({"CMSP3"}, Columna(f.DGTest, "Pago"))
        Assert.Equal({"1.20"}, Columna(f.DGTest, 20))
    End Sub

    <Fact>
    Public Sub Factores_EnLosLimitesDeCadaEscala()
        Datos()
        ' The calculation is called without the form, so each factor can be read per invoice.
        Dim dt = New ConsultasComisiones().CalcularComisiones(3, 2024, 0, "")
        ' Fila takes the first calculated row of the given invoice.
        Dim Fila = Function(Fac As String) dt.Select("Factura = '" & Fac & "'")(0)
        ' Margin 20 (a bound) takes its row; 19.99 the one below; -50 is below every row.
        Assert.Equal("B 2", Fila("CMSF1")("Escala") & " " & CDec(Fila("CMSF1")("Factor_Margen")).ToString("0.##"))
        Assert.Equal("C 1", Fila("CMSF3")("Escala") & " " & CDec(Fila("CMSF3")("Factor_Margen")).ToString("0.##"))
        Assert.Equal(0D, CDec(Fila("CMSF6")("Factor_Margen")))
        ' Reach 100 (a bound) takes 1.2; reach 0 the first row.
        Assert.Equal(1.2D, CDec(Fila("CMSF1")("Factor_Volumen")))
        Assert.Equal(0.5D, CDec(Fila("CMSF2")("Factor_Volumen")))
        ' 30 days (a bound) keep factor 1, 31 take the next range, 61 are past the last.
        Assert.Equal({30, 31, 61}, {"CMSF1", "CMSF4", "CMSF5"}.Select(Function(x) CInt(Fila(x)("Dias_Cartera"))))
        Assert.Equal({1D, 0.5D, 0D}, {"CMSF1", "CMSF4", "CMSF5"}.Select(Function(x) CDec(Fila(x)("Factor_Dias"))))
        Assert.Equal({"27.84", "18.00", "0.00", "0.00"}, {"CMSF1", "CMSF4", "CMSF5", "CMSF6"}.Select(Function(x) CStr(Fila(x)("Comision"))))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a main window that Abrir created is disposed.
        If Principal IsNot Nothing Then Principal.Dispose()
    End Sub
End Class
