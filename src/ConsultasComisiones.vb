''' <summary>
''' Data of frmComisiones: the three factor tables, the litre objectives per salesperson and the
''' commission of the payments applied to invoices in a month.
'''
''' The rule (CalcularComisiones, the only place it is written): each payment applied (estatus 1)
''' to an invoice in the month earns
'''     Base x Factor of margin / 100 x Factor of volume x Factor of days
''' Base is the amount applied times the share of the invoice's sale made by articles that are
''' not excluded. The margin is (sale - cost) / sale x 100 of those lines; its factor (a
''' percentage) and Escala come from the com.MargBruto row with the highest Ubta at or below it.
''' The volume factor comes from the com.EscVolVendido row with the highest Volumen at or below
''' the salesperson's reach of the month (litres sold / objective x 100). The days factor comes
''' from the com.DiasCartera row with the lowest Dias at or above the days from the invoice to the
''' payment. A value below the first row (or past the last day range) has factor 0, so nothing is
''' due. Payments of excluded salespeople and customers are left out.
''' </summary>
Public Class ConsultasComisiones

    ' The factor tables by the opc of frmComisiones.
    Private Shared ReadOnly TablasFactor() As String = {"", "com.MargBruto", "com.EscVolVendido", "com.DiasCartera"}

    Private Shared ReadOnly Regiones() As String = {"NORTE", "OCCIDENTE", "GENERAL"}

    Private Function Comando(ByVal Sql As String, ByVal Trans As SqlClient.SqlTransaction, ParamArray NombresValores() As Object) As SqlClient.SqlCommand
        Dim Cmd As New SqlClient.SqlCommand(Sql, Glb_cnnServer, Trans)
        For i As Integer = 0 To NombresValores.Length - 1 Step 2
            Cmd.Parameters.AddWithValue(NombresValores(i), NombresValores(i + 1))
        Next
        Return Cmd
    End Function

    Private Function Consulta(ByVal Sql As String, ParamArray NombresValores() As Object) As DataTable
        Dim dt As New DataTable
        Using da As New SqlClient.SqlDataAdapter(Comando(Sql, Nothing, NombresValores))
            da.Fill(dt)
        End Using
        Return dt
    End Function

#Region "Factores"
    ''' <summary>
    ''' Fills colF_1, colF_2 and colF_4 with a factor table, in the order the look-ups read it.
    ''' </summary>
    Public Sub CargarFactores(ByVal Grid As DataGridView, ByVal Tabla As String)
        Dim Sql As String
        Select Case Tabla
            Case "com.MargBruto" : Sql = "SELECT Ubta, Factor, Escala FROM com.MargBruto ORDER BY Ubta"
            Case "com.EscVolVendido" : Sql = "SELECT Volumen, Factor FROM com.EscVolVendido ORDER BY Volumen"
            Case Else : Sql = "SELECT Cartera, Dias, Factor FROM com.DiasCartera ORDER BY Dias"
        End Select
        Grid.Rows.Clear()
        For Each r As DataRow In Consulta(Sql).Rows
            Grid.Rows.Add(r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.####"), v)).ToArray)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the rows of factor table opc (1 margin, 2 volume, 3 days) with dt's in one
    ''' transaction. Returns 1 when it failed (nothing changes), 0 otherwise.
    ''' </summary>
    Public Function Agregar_Factores(ByVal dt As DataTable, ByVal opc As Integer) As Integer
        Dim Trans As SqlClient.SqlTransaction = Glb_cnnServer.BeginTransaction
        Try
            Comando("DELETE FROM " & TablasFactor(opc), Trans).ExecuteNonQuery()
            For Each r As DataRow In dt.Rows
                Select Case opc
                    Case 1
                        Comando("INSERT INTO com.MargBruto (Ubta, Factor, Escala) VALUES (@Ubta, @Factor, @Escala)", Trans,
                                "@Ubta", CDec(r(0)), "@Factor", CDec(r(1)), "@Escala", CStr(r(2))).ExecuteNonQuery()
                    Case 2
                        Comando("INSERT INTO com.EscVolVendido (Volumen, Factor) VALUES (@Volumen, @Factor)", Trans,
                                "@Volumen", CDec(r(0)), "@Factor", CDec(r(1))).ExecuteNonQuery()
                    Case 3
                        Comando("INSERT INTO com.DiasCartera (Cartera, Dias, Factor) VALUES (@Cartera, @Dias, @Factor)", Trans,
                                "@Cartera", CStr(r(0)), "@Dias", CInt(r(1)), "@Factor", CDec(r(2))).ExecuteNonQuery()
                End Select
            Next
            Trans.Commit()
            Return 0
        Catch ex As Exception
            Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( Agregar_Factores )")
            Return 1
        End Try
    End Function

    Public Sub Exporta_a_Excel_Factor(ByVal Grid As DataGridView)
        Exporta_a_Excel(Grid)
    End Sub

    ''' <summary>
    ''' The factor of a value in a table ordered ascending by its bound (Ubta, Volumen): the row
    ''' with the highest bound at or below it. Nothing when the value is below the first bound.
    ''' </summary>
    Private Shared Function FilaDesde(ByVal Tabla As DataTable, ByVal Valor As Decimal) As DataRow
        Return Tabla.Rows.Cast(Of DataRow).LastOrDefault(Function(f) CDec(f(0)) <= Valor)
    End Function

    ''' <summary>
    ''' The days row: the one with the lowest Dias at or above the days. Nothing past the last.
    ''' </summary>
    Private Shared Function FilaHasta(ByVal Tabla As DataTable, ByVal Dias As Integer) As DataRow
        Return Tabla.Rows.Cast(Of DataRow).FirstOrDefault(Function(f) CInt(f(0)) >= Dias)
    End Function
#End Region

#Region "Objetivos"
    Private Function Desde(ByVal Ejercicio As Integer, ByVal Periodo As Integer) As Date
        Return New Date(Ejercicio, Periodo, 1)
    End Function

    ''' <summary>Litres of the company's invoices dated in the month, by salesperson.</summary>
    Private Function LitrosVendidos(ByVal Ejercicio As Integer, ByVal Periodo As Integer) As Dictionary(Of String, Decimal)
        Dim Litros As New Dictionary(Of String, Decimal)
        For Each r As DataRow In Consulta("SELECT F.Id_Vendedor, sum(D.Litros) FROM Facturas F JOIN FacturasDet D ON D.Movimiento = F.Movimiento " &
                                          "WHERE F.Id_Empresa = @Empresa AND F.Fecha >= @Desde AND F.Fecha < @Hasta GROUP BY F.Id_Vendedor",
                                          "@Empresa", Glb_Id_Empresa, "@Desde", Desde(Ejercicio, Periodo), "@Hasta", Desde(Ejercicio, Periodo).AddMonths(1)).Rows
            Litros(Trim(r(0))) = CDec(r(1))
        Next
        Return Litros
    End Function

    Private Function ObjetivosMes(ByVal Ejercicio As Integer, ByVal Periodo As Integer) As DataTable
        Return Consulta("SELECT Empresa, Id_Region, Id_Vendedor, Vendedor, Litros FROM com.ObjetivosVendedor " &
                        "WHERE Ejercicio = @Ejercicio AND Periodo = @Periodo ORDER BY Id_Region, Id_Vendedor",
                        "@Ejercicio", Ejercicio, "@Periodo", Periodo)
    End Function

    Private Shared Function Alcance(ByVal Real As Decimal, ByVal Objetivo As Decimal) As Decimal
        If Objetivo <= 0 Then Return 0
        Return Math.Round(Real / Objetivo * 100, 2)
    End Function

    ''' <summary>
    ''' The objectives of the month with the litres really sold (Real) and the reach in percent
    ''' (Alcance).
    ''' </summary>
    Public Sub CargarObjetivos(ByVal Grid As DataGridView, ByVal Ejercicio As String, ByVal Periodo As Integer)
        Grid.Rows.Clear()
        If Val(Ejercicio) < 1 Or Periodo < 1 Then Exit Sub
        Dim Reales = LitrosVendidos(Val(Ejercicio), Periodo)
        For Each r As DataRow In ObjetivosMes(Val(Ejercicio), Periodo).Rows
            Dim Real As Decimal = If(Reales.ContainsKey(Trim(r(2))), Reales(Trim(r(2))), 0D)
            Grid.Rows.Add(r(0), r(1), r(2), r(3), CDec(r(4)).ToString("0.##"), Real.ToString("0.##"), Alcance(Real, CDec(r(4))).ToString("0.00"))
        Next
    End Sub

    ''' <summary>
    ''' Adds each salesperson's objective for the year and month, or updates the one there is,
    ''' in one transaction. Returns 1 when it failed (nothing changes), 0 otherwise.
    ''' </summary>
    Public Function Agregar_Actualizar_ObjtXVendedor(ByVal dt As DataTable, ByVal Ejercicio As Integer, ByVal Periodo As Integer) As Integer
        Dim Trans As SqlClient.SqlTransaction = Glb_cnnServer.BeginTransaction
        Try
            For Each r As DataRow In dt.Rows
                Dim Valores() As Object = {"@Empresa", r("Empresa"), "@Id_Region", r("Id_Region"), "@Id_Vendedor", r("Id_Vendedor"),
                    "@Vendedor", r("Vendedor"), "@Ejercicio", Ejercicio, "@Periodo", Periodo, "@Litros", r("Litros"),
                    "@UsuarioAlta", r("UsuarioAlta"), "@FechaAlta", r("FechaAlta")}
                If Comando("UPDATE com.ObjetivosVendedor SET Empresa = @Empresa, Id_Region = @Id_Region, Vendedor = @Vendedor, Litros = @Litros, " &
                           "UsuarioAlta = @UsuarioAlta, FechaAlta = @FechaAlta WHERE Ejercicio = @Ejercicio AND Periodo = @Periodo AND Id_Vendedor = @Id_Vendedor",
                           Trans, Valores).ExecuteNonQuery() = 0 Then
                    Comando("INSERT INTO com.ObjetivosVendedor (Empresa, Id_Region, Id_Vendedor, Vendedor, Ejercicio, Periodo, Litros, UsuarioAlta, FechaAlta) " &
                            "VALUES (@Empresa, @Id_Region, @Id_Vendedor, @Vendedor, @Ejercicio, @Periodo, @Litros, @UsuarioAlta, @FechaAlta)",
                            Trans, Valores).ExecuteNonQuery()
                End If
            Next
            Trans.Commit()
            Return 0
        Catch ex As Exception
            Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( Agregar_Actualizar_ObjtXVendedor )")
            Return 1
        End Try
    End Function
#End Region

#Region "Comisiones"
    ''' <summary>
    ''' One row per payment applied to an invoice in the month, for the regions whose bits are in
    ''' Region (1 NORTE, 2 OCCIDENTE, 4 GENERAL; 0 all) and the salesperson (blank: all), with
    ''' the factors and the commission (column 20, text with two decimals). See the class summary.
    ''' </summary>
    Friend Function CalcularComisiones(ByVal Periodo As Integer, ByVal Ejercicio As Integer, ByVal Region As Integer, ByVal IdVendedor As String) As DataTable
        Dim Valores As New List(Of Object) From {"@Empresa", Glb_Id_Empresa, "@Desde", Desde(Ejercicio, Periodo),
            "@Hasta", Desde(Ejercicio, Periodo).AddMonths(1), "@Id_Vendedor", IdVendedor.Trim}
        Dim FiltroRegion As String = ""
        For i As Integer = 0 To 2
            If (Region And (1 << i)) <> 0 Then
                FiltroRegion &= If(FiltroRegion = "", "", ", ") & "@Region" & i
                Valores.AddRange({"@Region" & i, Regiones(i)})
            End If
        Next
        If FiltroRegion <> "" Then FiltroRegion = " AND V.Region IN (" & FiltroRegion & ")"

        ' Venta and Costo count only the lines of articles not excluded; VentaTotal counts all.
        Dim Lineas As String = " FROM FacturasDet D WHERE D.Movimiento = F.Movimiento AND D.Articulo NOT IN (SELECT Articulo FROM com.ArticulosSCOM)), 0)"
        Dim Pagos = Consulta("SELECT V.Region, V.Id_Vendedor, V.Nombre AS Vendedor, C.Id_Cliente, C.Nombre AS Cliente, A.Cve_Aplico AS Pago, " &
            "A.Fecha_Aplicacion AS Fecha_Pago, F.Movimiento AS Factura, F.Folio, F.Fecha AS Fecha_Factura, A.Abono AS Importe_Pagado, " &
            "coalesce((SELECT sum(D.Importe)" & Lineas & " AS Venta, coalesce((SELECT sum(D.Costo)" & Lineas & " AS Costo, " &
            "coalesce((SELECT sum(D.Importe) FROM FacturasDet D WHERE D.Movimiento = F.Movimiento), 0) AS VentaTotal " &
            "FROM CLIAPLICACION A JOIN CLI_EdoCta P ON P.Cve_Documento = A.Cve_Aplico " &
            "JOIN Facturas F ON F.Movimiento = A.Cve_Documento JOIN Clientes C ON C.Id_Cliente = F.Id_Cliente " &
            "JOIN com.Vendedores V ON V.Id_Vendedor = F.Id_Vendedor " &
            "WHERE A.Estatus = 1 AND P.Id_Empresa = @Empresa AND A.Fecha_Aplicacion >= @Desde AND A.Fecha_Aplicacion < @Hasta " &
            "AND (@Id_Vendedor = '' OR V.Id_Vendedor = @Id_Vendedor)" & FiltroRegion &
            " AND V.Id_Vendedor NOT IN (SELECT Id_Vendedor FROM com.VendedoresSCOM) AND C.Id_Cliente NOT IN (SELECT Id_Cliente FROM com.ClientesSCOM) " &
            "ORDER BY V.Region, V.Id_Vendedor, C.Id_Cliente, A.Fecha_Aplicacion, A.Cve_Aplico", Valores.ToArray)

        Dim Margenes = Consulta("SELECT Ubta, Factor, Escala FROM com.MargBruto ORDER BY Ubta")
        Dim Volumenes = Consulta("SELECT Volumen, Factor FROM com.EscVolVendido ORDER BY Volumen")
        Dim DiasCartera = Consulta("SELECT Dias, Factor FROM com.DiasCartera ORDER BY Dias")
        Dim Reales = LitrosVendidos(Ejercicio, Periodo)
        Dim Objetivos = ObjetivosMes(Ejercicio, Periodo).Rows.Cast(Of DataRow).ToDictionary(Function(f) Trim(f("Id_Vendedor")), Function(f) CDec(f("Litros")))

        Dim dt As New DataTable
        For Each Col As String In {"Region", "Id_Vendedor", "Vendedor", "Id_Cliente", "Cliente", "Pago", "Fecha_Pago", "Factura", "Folio", "Fecha_Factura", "Importe_Pagado",
                                   "Venta", "Costo", "Margen", "Escala", "Factor_Margen", "Alcance", "Factor_Volumen", "Dias_Cartera", "Factor_Dias", "Comision"}
            dt.Columns.Add(Col, If(Col = "Comision" Or Col = "Escala", GetType(String), If(Pagos.Columns.Contains(Col), Pagos.Columns(Col).DataType, GetType(Decimal))))
        Next
        dt.Columns("Dias_Cartera").DataType = GetType(Integer)

        For Each p As DataRow In Pagos.Rows
            Dim Venta As Decimal = p("Venta"), Costo As Decimal = p("Costo"), VentaTotal As Decimal = p("VentaTotal")
            Dim Id As String = Trim(p("Id_Vendedor"))
            Dim Margen As Decimal = If(Venta > 0, Math.Round((Venta - Costo) / Venta * 100, 2), 0D)
            Dim FilaMargen = FilaDesde(Margenes, Margen)
            Dim Real As Decimal = If(Reales.ContainsKey(Id), Reales(Id), 0D)
            Dim Alc As Decimal = Alcance(Real, If(Objetivos.ContainsKey(Id), Objetivos(Id), 0D))
            Dim FilaVolumen = FilaDesde(Volumenes, Alc)
            Dim Dias As Integer = (CDate(p("Fecha_Pago")).Date - CDate(p("Fecha_Factura")).Date).Days
            Dim FilaDias = FilaHasta(DiasCartera, Dias)
            Dim FMargen As Decimal = If(FilaMargen Is Nothing, 0D, CDec(FilaMargen("Factor")))
            Dim FVolumen As Decimal = If(FilaVolumen Is Nothing, 0D, CDec(FilaVolumen("Factor")))
            Dim FDias As Decimal = If(FilaDias Is Nothing, 0D, CDec(FilaDias("Factor")))
            Dim Base As Decimal = If(VentaTotal > 0, CDec(p("Importe_Pagado")) * Venta / VentaTotal, 0D)
            Dim Comision As Decimal = Math.Round(Base * FMargen / 100 * FVolumen * FDias, 2)
            dt.Rows.Add(p("Region"), p("Id_Vendedor"), p("Vendedor"), p("Id_Cliente"), p("Cliente"), p("Pago"), p("Fecha_Pago"), p("Factura"), p("Folio"),
                        p("Fecha_Factura"), p("Importe_Pagado"), Venta, Costo, Margen, If(FilaMargen Is Nothing, "", FilaMargen("Escala")), FMargen, Alc, FVolumen,
                        Dias, FDias, Comision.ToString("0.00", Globalization.CultureInfo.InvariantCulture))
        Next
        Return dt
    End Function

    ''' <summary>Groups the payment rows by the given columns, counting payments and adding up amount and commission.</summary>
    Private Function Agrupar(ByVal Detalle As DataTable, ByVal Claves() As String) As DataTable
        Dim dt As New DataTable
        For Each Col In Claves
            dt.Columns.Add(Col, Detalle.Columns(Col).DataType)
        Next
        dt.Columns.Add("Pagos", GetType(Integer))
        dt.Columns.Add("Importe_Pagado", GetType(Decimal))
        dt.Columns.Add("Comision", GetType(Decimal))
        For Each g In Detalle.Rows.Cast(Of DataRow).GroupBy(Function(f) String.Join(ChrW(1), Claves.Select(Function(c) f(c).ToString)))
            Dim Fila = dt.NewRow
            For Each Col In Claves
                Fila(Col) = g.First()(Col)
            Next
            Fila("Pagos") = g.Count
            Fila("Importe_Pagado") = g.Sum(Function(f) CDec(f("Importe_Pagado")))
            Fila("Comision") = g.Sum(Function(f) Decimal.Parse(f("Comision"), Globalization.CultureInfo.InvariantCulture))
            dt.Rows.Add(Fila)
        Next
        Return dt
    End Function

    Private Sub Mostrar(ByVal Grid As DataGridView, ByVal Calculo As Func(Of DataTable), ByVal Titulo As String)
        Try
            ' Mono's grid fails sizing AllCells columns while they are being bound: size them after.
            Dim Modo = Grid.AutoSizeColumnsMode
            Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            Grid.DataSource = Calculo()
            Grid.AutoSizeColumnsMode = Modo
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error ( " & Titulo & " )")
        End Try
    End Sub

    Public Sub CLI_SP_GeneraComisionDetalle(ByVal Grid As DataGridView, ByVal Periodo As Integer, ByVal Ejercicio As Integer, ByVal Region As Integer, ByVal IdVendedor As String)
        Mostrar(Grid, Function() CalcularComisiones(Periodo, Ejercicio, Region, IdVendedor), "CLI_SP_GeneraComisionDetalle")
    End Sub

    Public Sub CLI_SP_GeneraComisionDetalleCliente(ByVal Grid As DataGridView, ByVal Periodo As Integer, ByVal Ejercicio As Integer, ByVal Region As Integer, ByVal IdVendedor As String)
        Mostrar(Grid, Function() Agrupar(CalcularComisiones(Periodo, Ejercicio, Region, IdVendedor), {"Region", "Id_Vendedor", "Vendedor", "Id_Cliente", "Cliente"}),
                "CLI_SP_GeneraComisionDetalleCliente")
    End Sub

    Public Sub CLI_SP_GeneraComisionResumen(ByVal Grid As DataGridView, ByVal Periodo As Integer, ByVal Ejercicio As Integer, ByVal Region As Integer, ByVal IdVendedor As String)
        Mostrar(Grid, Function() Agrupar(CalcularComisiones(Periodo, Ejercicio, Region, IdVendedor), {"Region", "Id_Vendedor", "Vendedor", "Alcance", "Factor_Volumen"}),
                "CLI_SP_GeneraComisionResumen")
    End Sub
#End Region

End Class
