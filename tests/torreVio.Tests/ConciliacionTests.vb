''' <summary>
''' Bank reconciliation: frmConciliacionManual and frmMovConciliados driven through their own
''' handlers on movements each test puts in TesMovLibros/TesMovBancos of its own account.
''' </summary>
Public Class ConciliacionTests

    ''' <summary>A fresh account of user 1 with its conciliation parameters.</summary>
    Private Shared Sub Cuenta(ByVal Id As Integer, Optional ByVal Forzada As String = "NO", Optional ByVal Entregado As String = "NO")
        ' Runs before anything else, so the deletes and inserts below work on a database already
        ' set up for the tests.
        Preparar()
        ' Clearing every table keyed by this account id before inserting makes the test
        ' repeatable: a rerun meets no leftover movements, groups or duplicate CtaBancos row.
        For Each Tabla In {"TesMovLibros", "TesMovBancos", "GruposCtas", "CtaBancos"}
            Ejecutar("DELETE FROM " & Tabla & " WHERE Id_Cuenta = @p0", Id)
        Next
        ' Parameters are keyed by the account id padded to four digits, so id 51 gives Llave1
        ' "0051". The same padding is what the account combo text starts with in the first test.
        Ejecutar("DELETE FROM Parametros WHERE Llave1 = @p0", Format(Id, "0000"))
        ' The account number is "55" followed by the id, for example "5551" for id 51.
        Ejecutar("INSERT INTO CtaBancos (Id_Cuenta, Id_Empresa, Id_Sucursal, Id_Banco, Cuenta, Nombre, Moneda) VALUES (@p0, '1', '01', 'BANAMEX', @p1, 'PRUEBA', 'MXN')", Id, "55" & Id)
        Ejecutar("INSERT INTO GruposCtas (Id_Usuario, Id_Cuenta) VALUES ('1', @p0)", Id)
        ' Each account gets three parameters. CONCILIACION_FORZADA and CONCILIAR_ENTREGADO take
        ' the "SI"/"NO" arguments, and FECHA_CONC is today written as yyyy/MM/dd.
        Ejecutar("INSERT INTO Parametros (Parametro, Llave1, Valor) VALUES ('CONCILIACION_FORZADA', @p0, @p1), ('CONCILIAR_ENTREGADO', @p0, @p2), ('FECHA_CONC', @p0, @p3)",
                 Format(Id, "0000"), Forzada, Entregado, Format(Today, "yyyy/MM/dd"))
    End Sub

    ''' <summary>
    ''' Adds one movement to TesMovLibros or TesMovBancos dated day Dia of March 2024. Its policy is
    ''' "P-" plus the movement ("P-L1"), and its policy date equals the movement date.
    ''' </summary>
    Private Shared Sub Mov(ByVal Tabla As String, ByVal Cuenta As Integer, ByVal Movimiento As String, ByVal Dia As Integer, ByVal Cargo As Decimal, ByVal Abono As Decimal,
                           Optional ByVal Clave As String = "DEP", Optional ByVal Referencia As String = "", Optional ByVal Aclaracion As String = "", Optional ByVal Folio As String = "-")
        ' A Folio of "-" marks a pending movement and leaves Fecha_Conc null. Any other folio,
        ' such as "9" or "5701", makes the row one already conciliated today, which the screens
        ' treat as done.
        Ejecutar("INSERT INTO " & Tabla & " (Id_Empresa, Id_Cuenta, Movimiento, Fecha, Clave, Referencia, Cargo, Abono, Poliza, Fecha_Poliza, Folio_Aclaracion, Folio_Conc, Fecha_Conc) " &
                 "VALUES ('1', @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p2, @p8, @p9, @p10)",
                 Cuenta, Movimiento, New Date(2024, 3, Dia), Clave, Referencia, Cargo, Abono, "P-" & Movimiento, Aclaracion, Folio, If(Folio = "-", CObj(Nothing), Today))
    End Sub

    ''' <summary>Opens the screen as the menu does, chooses the account and refreshes.</summary>
    Private Shared Function Abrir(ByVal Cuenta As Integer) As frmConciliacionManual
        Dim f As New frmConciliacionManual
        f.Show()
        ' The wait lets the form finish loading before the account is chosen, so the combo already
        ' holds its items when SelectedValue is set.
        Esperar()
        f.CboCuentaConsulta.SelectedValue = Cuenta
        ' The refresh fills GridLibros and GridBancos for the chosen account. The tests read the
        ' grids only after it.
        Llamar(f, "CmdRefrescar_Click", Nothing, EventArgs.Empty)
        Return f
    End Function

    ''' <summary>
    ''' Column 10 of both grids holds the movement id. The array keeps the grid's row order, which
    ''' the tests compare against literal lists.
    ''' </summary>
    Private Shared Function Movs(ByVal Grid As DataGridView) As String()
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(10).Value.ToString).ToArray
    End Function

    ''' <summary>
    ''' Column 0 is the selection mark: "SI" when chosen and empty otherwise. A movement that is not
    ''' in the grid gives index -1, and Rows(-1) throws, so asking for an absent movement fails the
    ''' test.
    ''' </summary>
    Private Shared Function Marca(ByVal Grid As DataGridView, ByVal Movimiento As String) As String
        Return Grid.Rows(Array.IndexOf(Movs(Grid), Movimiento)).Cells(0).Value.ToString
    End Function

    Private Shared Sub Doble(ByVal f As frmConciliacionManual, ByVal Grid As DataGridView, ByVal Movimiento As String)
        Dim Fila As Integer = Array.IndexOf(Movs(Grid), Movimiento)
        ' The cell in column 1 of that row is made current first, as a real double click would
        ' leave it, and the handler then gets that same cell.
        Grid.CurrentCell = Grid.Rows(Fila).Cells(1)
        ' The handler name is built from the grid's name, so one helper drives both
        ' GridLibros_CellDoubleClick and GridBancos_CellDoubleClick.
        Llamar(f, Grid.Name & "_CellDoubleClick", Grid, New DataGridViewCellEventArgs(1, Fila))
    End Sub

    Private Shared Sub Supervisa(ByVal Usuario As String)
        ' Sets what happens when frmSupervisor next opens: fill in the user and the password
        ' "clave" that the tests give both users, then accept. It has to be set before the double
        ' click that brings the dialog up.
        AlAbrir(Of frmSupervisor)(Sub(s)
                                      s.txtUsuario.Text = Usuario
                                      s.txtPassword.Text = "clave"
                                      s.cmdAceptar.PerformClick()
                                  End Sub)
    End Sub

    <Fact>
    Public Sub RefrescarCargaLosPendientesDeLaCuentaConRangoYChequesEntregados()
        ' Setting Entregado to "SI" turns CONCILIAR_ENTREGADO on. Together with the 50 to 1000
        ' range set below, it decides which of the seven movements show.
        Cuenta(51, Entregado:="SI")
        ' Client C51 and document T51 supply L1's client data. L1's Folio_Aclaracion points at
        ' T51, whose client and payment form "03" fill the extra columns checked below.
        Ejecutar("DELETE FROM CLI_EdoCta WHERE Cve_Documento = 'T51'")
        Ejecutar("DELETE FROM Clientes WHERE Id_Cliente = 'C51'")
        Ejecutar("INSERT INTO Clientes (Id_Cliente, Nombre, RFC) VALUES ('C51', 'CLIENTE 51', 'AAA010101AAA')")
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Serie, Id_Cliente, c_FormaPago) VALUES ('T51', '1', 'TESO', 'C51', '03')")
        ' Expected outcome per row: L1 (100, TESO) shows; L2 is a cheque not marked ENTREGADO and
        ' is left out; L3 is a delivered cheque and shows; L4 at 5000 is over the maximum; L5
        ' already has folio 9. On the bank side, B1 shows and B2 at 9000 is out of range.
        Mov("TesMovLibros", 51, "L1", 5, 100, 0, "TESO", Aclaracion:="T51")
        Mov("TesMovLibros", 51, "L2", 4, 0, 200, "CHEQUE")
        Mov("TesMovLibros", 51, "L3", 3, 0, 300, "CHEQUE", Aclaracion:="ENTREGADO")
        Mov("TesMovLibros", 51, "L4", 2, 5000, 0)
        Mov("TesMovLibros", 51, "L5", 1, 100, 0, Folio:="9")
        Mov("TesMovBancos", 51, "B1", 5, 100, 0)
        Mov("TesMovBancos", 51, "B2", 4, 9000, 0)

        Dim f As New frmConciliacionManual
        f.Show()
        Esperar()
        ' The range is filled in before the refresh, which then lists only the amounts inside it.
        f.TxtValorMinimo.Text = "50"
        f.TxtValorMaximo.Text = "1000"
        f.CboCuentaConsulta.SelectedValue = 51
        ' The combo shows the account padded to four digits, so id 51 reads "0051 ...".
        Assert.StartsWith("0051 ", f.CboCuentaConsulta.Text)
        Llamar(f, "CmdRefrescar_Click", Nothing, EventArgs.Empty)

        Assert.Equal({"L1", "L3"}, Movs(f.GridLibros))
        Assert.Equal({"B1"}, Movs(f.GridBancos))
        Dim L1 = f.GridLibros.Rows(0)
        Assert.Equal({"C51", "CLIENTE 51", "AAA010101AAA", "03", "Transferencia electrónica de fondos"},
                     {L1.Cells("Col_Id_Cliente").Value, L1.Cells("Col_Cliente").Value, L1.Cells("Col_RFC").Value, L1.Cells("Col_c_FormaPago").Value, L1.Cells("Col_FormaPago").Value})
        Assert.Equal("100.00", L1.Cells("ColCargoLibros").Value)
        Assert.False(f.CboCuentaConsulta.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub DobleClicMarcaYDesmarcaConTotalesYSupervisorParaTesoDeOtroCliente()
        ' Both TESO movements are tied to documents of different clients, A52 and B52, each paid
        ' by transfer ("03"). Marking T2 while T1 of the other client is marked is what calls for
        ' a supervisor.
        Cuenta(52)
        Ejecutar("DELETE FROM CLI_EdoCta WHERE Cve_Documento IN ('T52A', 'T52B')")
        Ejecutar("INSERT INTO CLI_EdoCta (Cve_Documento, Id_Empresa, Id_Cliente, c_FormaPago) VALUES ('T52A', '1', 'A52', '03'), ('T52B', '1', 'B52', '03')")
        ' SIN52 has no permission and SUP52 holds CONCILIACION_FORZADA. Deleting first keeps the
        ' inserts from colliding with rows from a previous run.
        Ejecutar("DELETE FROM Usuarios WHERE Id_Usuario IN ('SIN52', 'SUP52')")
        Ejecutar("DELETE FROM PermisosUsuarios WHERE Id_Usuario = 'SUP52'")
        Ejecutar("INSERT INTO Usuarios (Id_Usuario, Nombre, Password) VALUES ('SIN52', 'SIN PERMISO', 'clave'), ('SUP52', 'SUPERVISOR', 'clave')")
        Ejecutar("INSERT INTO PermisosUsuarios (Id_Usuario, Permiso) VALUES ('SUP52', 'CONCILIACION_FORZADA')")
        Mov("TesMovLibros", 52, "T1", 5, 100, 0, "TESO", Aclaracion:="T52A")
        Mov("TesMovLibros", 52, "T2", 4, 50, 0, "TESO", Aclaracion:="T52B")
        Mov("TesMovBancos", 52, "B1", 6, 150, 0)
        Dim f = Abrir(52)

        Doble(f, f.GridLibros, "T1")
        Doble(f, f.GridBancos, "B1")
        Assert.Equal("SI", Marca(f.GridLibros, "T1"))
        ' Charges add up per side: books 100 and banks 150. The difference is the gap between
        ' them, 150 - 100 = 50.
        Assert.Equal({"100.00", "150.00", "50.00"}, {f.Txt_TotalLibros.Text, f.Txt_TotalBancos.Text, f.Txt_Diferencia.Text})

        ' Another client's TESO row, paid by transfer: a supervisor without the permission is refused.
        Supervisa("SIN52")
        Doble(f, f.GridLibros, "T2")
        Assert.Contains("No Tienes Permiso para realizar una Conciliación Forzada", Mensajes)
        Assert.Equal("", Marca(f.GridLibros, "T2"))

        Supervisa("SUP52")
        Doble(f, f.GridLibros, "T2")
        Assert.Equal("SI", Marca(f.GridLibros, "T2"))
        ' The shared Supervisor value is back to "NO" after the authorized mark, so the
        ' authorization does not carry over to the next click.
        Assert.Equal("NO", Supervisor)
        ' Books now total 100 + 50 = 150 against banks 150, so the difference is 0.
        Assert.Equal("0.00", f.Txt_Diferencia.Text)

        ' A second double click on a marked row unmarks it. Books fall to 50 and the difference
        ' becomes 150 - 50 = 100.
        Doble(f, f.GridLibros, "T1")
        Assert.Equal("", Marca(f.GridLibros, "T1"))
        Assert.Equal({"50.00", "100.00"}, {f.Txt_TotalLibros.Text, f.Txt_Diferencia.Text})
        f.Close()
    End Sub

    <Fact>
    Public Sub AmarraPorReferenciaYPorCantidades()
        Cuenta(53)
        ' LA and BA share a reference, because the bank's "R123456-98" begins with the book's
        ' "R123456". LB and BB have unrelated references but the same 40 credit, so they tie only
        ' when amounts are used.
        Mov("TesMovLibros", 53, "LA", 5, 100, 0, Referencia:="R123456")
        Mov("TesMovLibros", 53, "LB", 4, 0, 40, Referencia:="X1")
        Mov("TesMovBancos", 53, "BA", 6, 100, 0, Referencia:="R123456-98")
        Mov("TesMovBancos", 53, "BB", 7, 0, 40, Referencia:="Y2")
        Dim f = Abrir(53)

        ' The tie marks both sides and copies the book policy onto the bank row, so BA shows
        ' "P-LA". Bank charges are 100 because BB is not marked.
        Llamar(f, "Cmd_AmarrarMovimientos_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"SI", ""}, {Marca(f.GridLibros, "LA"), Marca(f.GridLibros, "LB")})
        Assert.Equal({"SI", ""}, {Marca(f.GridBancos, "BA"), Marca(f.GridBancos, "BB")})
        Assert.Equal("P-LA", f.GridBancos.Rows(Array.IndexOf(Movs(f.GridBancos), "BA")).Cells("ColPolizaBancos").Value)
        Assert.Equal("100.00", f.Txt_CargosBancos.Text)

        ' The refresh clears the first pass's marks, so the second pass, which also ties by
        ' amount, starts from nothing marked.
        Llamar(f, "CmdRefrescar_Click", Nothing, EventArgs.Empty)
        f.ChkUsarCantidades.Checked = True
        Llamar(f, "Cmd_AmarrarMovimientos_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"SI", "SI"}, {Marca(f.GridBancos, "BA"), Marca(f.GridBancos, "BB")})
        ' Totals are net, charges minus credits: 100 - 40 = 60 on each side, so the difference is
        ' 0.
        Assert.Equal({"60.00", "60.00", "0.00"}, {f.Txt_TotalLibros.Text, f.Txt_TotalBancos.Text, f.Txt_Diferencia.Text})
        f.Close()
    End Sub

    <Fact>
    Public Sub ConciliarDaUnFolioAAmbosLadosYLosQuitaDeLasListas()
        Cuenta(54)
        Mov("TesMovLibros", 54, "L1", 5, 100, 0)
        Mov("TesMovLibros", 54, "L2", 4, 30, 0)
        Mov("TesMovBancos", 54, "B1", 7, 100, 0)
        Dim f = Abrir(54)
        ' L1 and B1 both carry 100 in charges, so the nets agree. L2 (30) stays unmarked.
        Doble(f, f.GridLibros, "L1")
        Doble(f, f.GridBancos, "B1")

        Llamar(f, "Cmd_Conciliar_Click", Nothing, EventArgs.Empty)

        ' Conciliated rows drop out of both lists, leaving only L2.
        Assert.Equal({"L2"}, Movs(f.GridLibros))
        Assert.Empty(Movs(f.GridBancos))
        Dim L = Consultar("SELECT Folio_Conc, Fecha_Conc, Periodo_Conc, Usuario_Conciliacion, Tipo_Conciliacion, Fecha_Banco FROM TesMovLibros WHERE Id_Cuenta = 54 AND Movimiento = 'L1'").Rows(0)
        Dim B = Consultar("SELECT Folio_Conc, Poliza, Fecha_Poliza FROM TesMovBancos WHERE Id_Cuenta = 54 AND Movimiento = 'B1'").Rows(0)
        ' The folio replaces "-", the pending marker, and the same folio is written to both rows.
        Assert.NotEqual("-", L!Folio_Conc)
        Assert.Equal(L!Folio_Conc, B!Folio_Conc)
        ' The book row records today, today's yyyyMM period, user "1", type MANUAL and the bank
        ' movement's date (7 March). The bank row takes the book row's policy "P-L1" and its date
        ' (5 March).
        Assert.Equal({CObj(Today), Format(Today, "yyyyMM"), "1", "MANUAL", New Date(2024, 3, 7)}, {L!Fecha_Conc, L!Periodo_Conc, L!Usuario_Conciliacion, L!Tipo_Conciliacion, CDate(L!Fecha_Banco)})
        Assert.Equal({CObj("P-L1"), New Date(2024, 3, 5)}, {B!Poliza, B!Fecha_Poliza})
        f.Close()
    End Sub

    <Fact>
    Public Sub ConciliarRechazaSinMovimientosDeUnLadoOConNetosDistintos()
        Cuenta(55)
        Mov("TesMovLibros", 55, "L1", 5, 100, 0)
        Mov("TesMovLibros", 55, "L2", 4, 30, 0)
        Mov("TesMovLibros", 55, "L3", 3, 0, 100)
        Mov("TesMovBancos", 55, "B1", 7, 100, 0)
        Dim f = Abrir(55)
        ' The message list is cleared before each try, so the value returned is the message that
        ' try produced, or Nothing when it showed none.
        Dim Conciliar = Function() As String
                            Mensajes.Clear()
                            Llamar(f, "Cmd_Conciliar_Click", Nothing, EventArgs.Empty)
                            Return Mensajes.LastOrDefault
                        End Function

        ' The guards are tried in turn: nothing marked, then only books marked, then books 100 +
        ' 30 = 130 against banks 100.
        Assert.Equal("No se puede conciliar, no existe ningún movimiento en Tesorería seleccionado.", Conciliar())
        Doble(f, f.GridLibros, "L1")
        Assert.Equal("No se puede conciliar, no existe ningún movimiento en Bancos seleccionado.", Conciliar())
        Doble(f, f.GridLibros, "L2")
        Doble(f, f.GridBancos, "B1")
        Assert.StartsWith("No se puede conciliar ésta partida", Conciliar())

        ' Forced: a difference still stops it; one side alone with a zero net goes through.
        Ejecutar("UPDATE Parametros SET Valor = 'SI' WHERE Parametro = 'CONCILIACION_FORZADA' AND Llave1 = '0055'")
        ' With forcing on, the 130 against 100 difference still stops it, now with a warning, and
        ' no folio is written.
        Assert.StartsWith("Advertencia!!", Conciliar())
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(*) FROM TesMovLibros WHERE Id_Cuenta = 55 AND Folio_Conc <> '-'")))
        ' Clicking L2 and B1 again unmarks them. L3's 100 credit then offsets L1's 100 charge,
        ' giving a zero net on the books side with no bank row, which forcing accepts without a
        ' message.
        Doble(f, f.GridLibros, "L2")
        Doble(f, f.GridBancos, "B1")
        Doble(f, f.GridLibros, "L3")
        Assert.Null(Conciliar())
        ' L1 and L3 leave the list; L2 and B1 were never conciliated.
        Assert.Equal({"L2"}, Movs(f.GridLibros))
        Assert.Equal({"B1"}, Movs(f.GridBancos))
        f.Close()
    End Sub

    <Fact>
    Public Sub ExportaElGridMostradoAExcel()
        Cuenta(56)
        Mov("TesMovBancos", 56, "B1", 5, 123.45, 0, Referencia:="REF56")
        Dim f = Abrir(56)
        Dim Ruta = Path.Combine(Path.GetTempPath(), "conc56.xlsx")
        ' The radio button chooses which grid is exported; the bank grid holds only B1.
        f.rdoBancos.Checked = True
        ' The queued path is the answer to the save-file dialog that the export opens.
        RespuestasArchivo.Enqueue(Ruta)
        Llamar(f, "BtnExporta_a_Excel_Click", Nothing, EventArgs.Empty)

        Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Ruta))
            Dim H = Paquete.Workbook.Worksheets(1)
            ' Row 1 is the header, so B1 is on row 2: reference in column 3, amount in column 5
            ' with two decimals, movement id in column 11.
            Assert.Equal({"REF56", "123.45", "B1"}, {H.Cells(2, 3).Text, H.Cells(2, 5).Text, H.Cells(2, 11).Text})
        End Using
        f.Close()
    End Sub

    <Fact>
    Public Sub MovConciliadosListaExportaYDesconciliaElFolio()
        Cuenta(57)
        ' There are two conciliated pairs: folio 5701 with 100 in charges and folio 5702 with 20
        ' in credits.
        Mov("TesMovLibros", 57, "L1", 5, 100, 0, Folio:="5701")
        Mov("TesMovBancos", 57, "B1", 6, 100, 0, Folio:="5701")
        Mov("TesMovLibros", 57, "L2", 5, 0, 20, Folio:="5702")
        Mov("TesMovBancos", 57, "B2", 6, 0, 20, Folio:="5702")
        Dim Cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is switched to es-MX for this form and restored in Finally, even when an
        ' assertion fails, so later tests keep the original culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            Dim f As New frmMovConciliados
            f.Show()
            Esperar()
            f.CboCuentaConsulta.SelectedValue = 57
            ' Folio "570" matches both 5701 and 5702. The amount 20 then keeps only the 5702 pair,
            ' which is two rows.
            f.txtFolioConciliacion.Text = "570"
            f.TxtMonto.Text = "20"
            Llamar(f, "CmdRefrescar_Click", Nothing, EventArgs.Empty)
            Assert.Equal(2, f.Grid.Rows.Count)
            ' An amount of 0 drops the amount filter and brings back all four rows.
            f.TxtMonto.Text = "0"
            Llamar(f, "CmdRefrescar_Click", Nothing, EventArgs.Empty)
            Assert.Equal(4, f.Grid.Rows.Count)
            ' Each side has one charge of 100 and one credit of 20.
            Assert.Equal({"1", "100.00", "1", "20.00", "1", "100.00", "1", "20.00"},
                         {f.Txt_NumCargosL.Text, f.Txt_CargosL.Text, f.Txt_NumAbonosL.Text, f.Txt_AbonosL.Text, f.Txt_NumCargosB.Text, f.Txt_CargosB.Text, f.Txt_NumAbonosB.Text, f.Txt_AbonosB.Text})
            ' Binding raises one event for all the rows, as .NET does
            Llamar(f, "Grid_RowsAdded", f.Grid, New DataGridViewRowsAddedEventArgs(0, 4))
            ' The single event covering rows 0 to 3 has to color the charge cell of every row, not
            ' just the first.
            Assert.All(f.Grid.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal(Color.LightCoral, r.Cells("ColCargo").Style.BackColor))

            ' A name too long to be saved: only the error is shown
            Dim Avisos = Mensajes.Count
            AlPedirArchivo(Path.Combine(Path.GetTempPath(), New String("x"c, 300) & ".xls"))
            Llamar(f, "BtnExporta_a_Excel_Click", Nothing, EventArgs.Empty)
            Assert.DoesNotContain("El documento fue exportado correctamente.", Mensajes)
            Assert.Equal(Avisos + 1, Mensajes.Count)

            ' A new GUID in the name keeps runs from reusing a file.
            Dim Ruta = Path.Combine(Path.GetTempPath(), "movconc" & Guid.NewGuid().ToString("N") & ".xls")
            AlPedirArchivo(Ruta)
            Llamar(f, "BtnExporta_a_Excel_Click", Nothing, EventArgs.Empty)
            Assert.Contains("El documento fue exportado correctamente.", Mensajes)
            Using Paquete As New OfficeOpenXml.ExcelPackage(New FileInfo(Ruta))
                Dim H = Paquete.Workbook.Worksheets(1)
                ' The header row starts with FolioConc. Row 2 is the first pair, folio 5701, with
                ' its movement L1 in column 12.
                Assert.Equal({"FolioConc", "5701", "L1"}, {H.Cells(1, 1).Text, H.Cells(2, 1).Text, H.Cells(2, 12).Text})
            End Using

            ' Clicking row 0 selects folio 5701, the first row of the listing, before undoing it,
            ' which leaves only the 5702 pair.
            Llamar(f, "Grid_CellClick", f.Grid, New DataGridViewCellEventArgs(0, 0))
            Llamar(f, "Cmd_Desconciliar_Click", Nothing, EventArgs.Empty)
            Assert.Contains("Movimiento Desconciliado", Mensajes)
            Assert.Equal(2, f.Grid.Rows.Count)
            f.Close()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try

        ' Back on the conciliation screen, L1 and B1 are pending again because their folio was
        ' undone.
        Dim c = Abrir(57)
        Assert.Equal({"L1"}, Movs(c.GridLibros))
        Assert.Equal({"B1"}, Movs(c.GridBancos))
        c.Close()
    End Sub

    <Fact>
    Public Sub CargaLaFechaDeConciliacionYLimpiarSueltaLaSeleccion()
        Cuenta(58)
        Mov("TesMovLibros", 58, "L1", 5, 100, 0)
        Mov("TesMovBancos", 58, "B1", 6, 100, 0)
        ' The first account, chosen at load, has today as its conciliation date
        Ejecutar("DELETE FROM Parametros WHERE Parametro = 'FECHA_CONC' AND Llave1 = '0001'")
        Ejecutar("INSERT INTO Parametros (Parametro, Llave1, Valor) VALUES ('FECHA_CONC', '0001', @p0)", Format(Today, "yyyy/MM/dd"))
        Dim f = Abrir(58)
        ' The parameter is removed as soon as the load has read it, so no other test finds account
        ' 1 with today's date.
        Ejecutar("DELETE FROM Parametros WHERE Parametro = 'FECHA_CONC' AND Llave1 = '0001'")
        Assert.Equal(Today, f.DpFechaFin.Value.Date)

        Doble(f, f.GridLibros, "L1")
        Doble(f, f.GridBancos, "B1")
        ' Limpiar drops both marks, so the books total is 0.00 and the following Conciliar writes
        ' no folio.
        Llamar(f, "Cmd_Limpiar_Click", Nothing, EventArgs.Empty)
        Assert.Equal("0.00", f.Txt_TotalLibros.Text)
        Llamar(f, "Cmd_Conciliar_Click", Nothing, EventArgs.Empty)
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(*) FROM TesMovLibros WHERE Id_Cuenta = 58 AND Folio_Conc <> '-'")))
        f.Close()
    End Sub
End Class
