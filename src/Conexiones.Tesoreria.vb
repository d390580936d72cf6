Imports System.Data.SqlClient

''' <summary>
''' Bank accounts, parameters, permissions and the bank reconciliation (TesMovLibros/TesMovBancos).
''' </summary>
Partial Module Conexiones

    ''' <summary>
    ''' Text of an account as the combos show it: the 4-digit id first ("0012 BANAMEX 123456 MXN ..."),
    ''' which the screens read back with Mid(Text, 1, 4).
    ''' </summary>
    Public Function pubCtaBancos(ByVal Id_Cuenta As String, ByVal Cuenta As String, ByVal Id_Banco As String, ByVal Id_Empresa As String, ByVal Id_Sucursal As String, ByVal Moneda As String) As String
        Return Format(Val(Id_Cuenta), "0000") & " " & Trim(Id_Banco) & " " & Trim(Cuenta) & " " & Trim(Moneda) & " " & Trim(Id_Empresa) & "-" & Trim(Id_Sucursal)
    End Function

    ''' <summary>
    ''' Fills the combo with the company's accounts the user may use (GruposCtas): value Id_Cuenta,
    ''' text from pubCtaBancos. Todas puts "TODAS" (value 0) first. Id_Sucursal and Moneda filter
    ''' when given.
    ''' </summary>
    Public Sub pubRellenarCboCtaBancos(ByVal Cbo As ComboBox, ByVal Usuario As String, ByVal Todas As Boolean, ByVal Id_Sucursal As String, ByVal Moneda As String)
        Dim dt As New DataTable
        dt.Columns.Add("Id_Cuenta", GetType(Integer))
        dt.Columns.Add("Descripcion", GetType(String))
        If Todas Then dt.Rows.Add(0, "TODAS")

        Dim Sql As String = "Select B.Id_Cuenta, B.Cuenta, B.Id_Banco, B.Id_Empresa, B.Id_Sucursal, B.Moneda From CtaBancos B " &
            " Inner Join GruposCtas G on G.Id_Cuenta = B.Id_Cuenta Where G.Id_Usuario = @Usuario And B.Id_Empresa = @Empresa "
        If Trim(Id_Sucursal) <> "" Then Sql = Sql & " And B.Id_Sucursal = @Sucursal "
        If Trim(Moneda) <> "" Then Sql = Sql & " And B.Moneda = @Moneda "
        Dim Cmd As New SqlCommand(Sql & " Order By B.Id_Cuenta", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Trim(Usuario))
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Sucursal", Trim(Id_Sucursal))
        Cmd.Parameters.AddWithValue("@Moneda", Trim(Moneda))
        Using dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                dt.Rows.Add(dr!Id_Cuenta, pubCtaBancos(dr!Id_Cuenta.ToString, dr!Cuenta.ToString, dr!Id_Banco.ToString, dr!Id_Empresa.ToString, dr!Id_Sucursal.ToString, dr!Moneda.ToString))
            End While
        End Using

        Cbo.DataSource = Nothing
        Cbo.Items.Clear()
        Cbo.DisplayMember = "Descripcion"
        Cbo.ValueMember = "Id_Cuenta"
        Cbo.DataSource = dt
    End Sub

    ''' <summary>
    ''' Value of the parameter Parametro for the keys; ValorDefault when it has no row.
    ''' Cnn is the connection to read on (Nothing: the shared one).
    ''' </summary>
    Public Function PubParametro(ByVal Parametro As String, ByVal Cnn As SqlConnection, ByVal Llave1 As String, ByVal Llave2 As String, ByVal Llave3 As String, ByVal ValorDefault As String) As String
        Dim Cmd As New SqlCommand("Select Valor From Parametros Where Parametro = @Parametro And Llave1 = @Llave1 And Llave2 = @Llave2 And Llave3 = @Llave3", If(Cnn, Glb_cnnServer))
        Cmd.Parameters.AddWithValue("@Parametro", Parametro)
        Cmd.Parameters.AddWithValue("@Llave1", Trim(Llave1))
        Cmd.Parameters.AddWithValue("@Llave2", Trim(Llave2))
        Cmd.Parameters.AddWithValue("@Llave3", Trim(Llave3))
        Dim Valor As Object = Cmd.ExecuteScalar
        If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ValorDefault
        Return Trim(Valor.ToString)
    End Function

    ''' <summary>
    ''' Like PubParametro, but a missing parameter is stored with ValorDefault (module and
    ''' description given) and that value is returned.
    ''' </summary>
    Public Function PubParametroAuto(ByVal Parametro As String, ByVal Llave1 As String, ByVal Llave2 As String, ByVal Llave3 As String, ByVal Modulo As String, ByVal Descripcion As String, ByVal ValorDefault As String) As String
        Dim Valor As String = PubParametro(Parametro, Nothing, Llave1, Llave2, Llave3, Nothing)
        If Valor IsNot Nothing Then Return Valor

        Dim Cmd As New SqlCommand("Insert Into Parametros (Parametro, Llave1, Llave2, Llave3, Valor, Modulo, Descripcion) Values (@Parametro, @Llave1, @Llave2, @Llave3, @Valor, @Modulo, @Descripcion)", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Parametro", Parametro)
        Cmd.Parameters.AddWithValue("@Llave1", Trim(Llave1))
        Cmd.Parameters.AddWithValue("@Llave2", Trim(Llave2))
        Cmd.Parameters.AddWithValue("@Llave3", Trim(Llave3))
        Cmd.Parameters.AddWithValue("@Valor", ValorDefault)
        Cmd.Parameters.AddWithValue("@Modulo", Modulo)
        Cmd.Parameters.AddWithValue("@Descripcion", Descripcion)
        Cmd.ExecuteNonQuery()
        Return ValorDefault
    End Function

    ''' <summary>
    ''' Number in a grid's formatted amount ("1,234.50"); 0 for text that is not a number.
    ''' </summary>
    Public Function Valor(ByVal Texto As String) As Decimal
        If IsNumeric(Texto) Then Return CDec(Texto)
        Return 0
    End Function

    ''' <summary>
    ''' True when the user holds the permission (a row in PermisosUsuarios).
    ''' </summary>
    Public Function ChecaPermisoDeUsuario(ByVal Usuario As String, ByVal Permiso As String) As Boolean
        Dim Cmd As New SqlCommand("Select Count(*) From PermisosUsuarios Where Id_Usuario = @Usuario And Permiso = @Permiso", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Usuario", Trim(Usuario))
        Cmd.Parameters.AddWithValue("@Permiso", Trim(Permiso))
        Return CInt(Cmd.ExecuteScalar) > 0
    End Function

    ''' <summary>
    ''' Unreconciled movements (Folio_Conc '-') of the account: Tipo "L" books (TesMovLibros, with
    ''' the client, RFC and payment form of the Cli_EdoCta document in Folio_Aclaracion), "B" bank
    ''' (TesMovBancos). With CONCILIAR_ENTREGADO SI, book cheques only once ENTREGADO. A nonzero
    ''' bound keeps rows whose cargo or abono lies within [Minimo, Maximo].
    ''' </summary>
    Public Function TES_SPR_Listar_LibrosBancos(ByVal Id_Cuenta As String, ByVal Minimo As Decimal, ByVal Maximo As Decimal, ByVal Tipo As String) As SqlDataReader
        Dim Sql As String = "Select T.Fecha, Coalesce(T.Referencia,'') Referencia, T.Cargo, T.Abono, Coalesce(T.Concepto,'') Concepto, Coalesce(T.Nombre,'') Nombre, " &
            " Coalesce(T.Clave,'') Clave, Coalesce(T.Sistema,'') Sistema, T.Movimiento, Coalesce(T.AutonumSuc,'') AutonumSuc, Coalesce(T.Poliza,'') Poliza, Coalesce(T.Fecha_Poliza, T.Fecha) Fecha_Poliza "
        If Tipo = "L" Then
            Sql = Sql & ", Coalesce(C.Id_Cliente,'') Id_Cliente, Coalesce(K.Nombre,'') Cliente, Coalesce(K.Rfc,'') Rfc, Coalesce(C.c_FormaPago,'') c_Forma_Pago, Coalesce(F.Descripcion,'') Forma_Pago " &
                " From TesMovLibros T Left Join Cli_EdoCta C on C.Cve_Documento = Coalesce(T.Folio_Aclaracion,'') And C.Id_Empresa = T.Id_Empresa " &
                " Left Join Clientes K on K.Id_Cliente = C.Id_Cliente Left Join Catalogos F on F.Catalogo = 'FORMAPAGO' And F.Clave = C.c_FormaPago "
        Else
            Sql = Sql & " From TesMovBancos T "
        End If
        Sql = Sql & " Where T.Id_Empresa = @Empresa And T.Id_Cuenta = @Cuenta And T.Folio_Conc = '-' "
        If Tipo = "L" AndAlso UCase(PubParametro("CONCILIAR_ENTREGADO", Nothing, Format(Val(Id_Cuenta), "0000"), "", "", "")) = "SI" Then
            Sql = Sql & " And (T.Clave Not In ('CHEQUE', 'CHMANUAL') Or T.Folio_Aclaracion = 'ENTREGADO') "
        End If
        If Minimo <> 0 Or Maximo <> 0 Then
            Sql = Sql & " And ((T.Cargo >= @Minimo And T.Cargo <= @Maximo) Or (T.Abono >= @Minimo And T.Abono <= @Maximo)) "
        End If
        Dim Cmd As New SqlCommand(Sql & " Order By T.Fecha Desc, T.Movimiento Asc", Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
        Cmd.Parameters.AddWithValue("@Cuenta", CInt(Val(Id_Cuenta)))
        Cmd.Parameters.AddWithValue("@Minimo", Minimo)
        Cmd.Parameters.AddWithValue("@Maximo", Maximo)
        Return Cmd.ExecuteReader
    End Function

    ''' <summary>
    ''' Reconciles the marked movements of both sides under one new folio (the account's highest
    ''' numeric folio + 1), stamping the account's FECHA_CONC as date and period, the user, the
    ''' type, the books' bank date and the bank rows' poliza, in one transaction. An error rolls
    ''' back and reaches the caller.
    ''' </summary>
    Public Function TES_SP_ConciliacionBancaria(ByVal dtLibros As DataTable, ByVal dtBancos As DataTable, ByVal Id_Cuenta As Integer) As Boolean
        Dim FechaConc As Date = CDate(PubParametroAuto("FECHA_CONC", Format(Id_Cuenta, "0000"), "", "", "TESORERIA", "Fecha Actual de Conciliación", Format(DateAdd(DateInterval.Day, -1, Date.Today), "yyyy/MM/dd")))
        Dim Cnn As SqlConnection = Glb_cnnServer()
        Using Trans As SqlTransaction = Cnn.BeginTransaction
            Dim Cmd As New SqlCommand("Select Coalesce(Max(Cast(Folio_Conc As Integer)), 0) + 1 From (Select Folio_Conc From TesMovLibros Where Id_Empresa = @Empresa And Folio_Conc <> '-' " &
                " Union All Select Folio_Conc From TesMovBancos Where Id_Empresa = @Empresa And Folio_Conc <> '-') F", Cnn, Trans)
            Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
            Dim Folio As String = Cmd.ExecuteScalar.ToString

            For Each Tabla As String In {"TesMovLibros", "TesMovBancos"}
                Dim Sql As String = "Update " & Tabla & " Set Folio_Conc = @Folio, Fecha_Conc = @Fecha, Periodo_Conc = @Periodo, Fum_Conciliacion = @Ahora, Usuario_Conciliacion = @Usuario, Tipo_Conciliacion = 'MANUAL', "
                If Tabla = "TesMovLibros" Then
                    Sql = Sql & " Fecha_Banco = @FechaBanco "
                Else
                    Sql = Sql & " Poliza = Coalesce(@Poliza, Poliza), Fecha_Poliza = Coalesce(@FechaPoliza, Fecha_Poliza) "
                End If
                Sql = Sql & " Where Id_Empresa = @Empresa And Id_Cuenta = @Cuenta And Movimiento = @Movimiento And Folio_Conc = '-'"
                For Each Fila As DataRow In IIf(Tabla = "TesMovLibros", dtLibros, dtBancos).Rows
                    Cmd = New SqlCommand(Sql, Cnn, Trans)
                    Cmd.Parameters.AddWithValue("@Folio", Folio)
                    Cmd.Parameters.AddWithValue("@Fecha", FechaConc)
                    Cmd.Parameters.AddWithValue("@Periodo", Format(FechaConc, "yyyyMM"))
                    Cmd.Parameters.AddWithValue("@Ahora", Now)
                    Cmd.Parameters.AddWithValue("@Usuario", Glb_Usuario)
                    Cmd.Parameters.Add("@FechaBanco", SqlDbType.DateTime).Value = FechaOnulo(Fila!FechaBanco)
                    Cmd.Parameters.Add("@Poliza", SqlDbType.NVarChar, 50).Value = IIf(Trim(Fila!Poliza.ToString) = "", DBNull.Value, Fila!Poliza.ToString)
                    Cmd.Parameters.Add("@FechaPoliza", SqlDbType.DateTime).Value = FechaOnulo(Fila!FechaPoliza)
                    Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
                    Cmd.Parameters.AddWithValue("@Cuenta", Id_Cuenta)
                    Cmd.Parameters.AddWithValue("@Movimiento", Fila!Movimiento.ToString)
                    Cmd.ExecuteNonQuery()
                Next
            Next
            Trans.Commit()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The date, or DBNull for none (a side marked without the other leaves New Date).
    ''' </summary>
    Private Function FechaOnulo(ByVal Fecha As Object) As Object
        If IsDBNull(Fecha) OrElse CDate(Fecha) = New Date Then Return DBNull.Value
        Return Fecha
    End Function

    ''' <summary>
    ''' Returns the account's movements of the folio, books and bank, to unreconciled, in one
    ''' transaction. False (after a message) when it fails.
    ''' </summary>
    Public Function TES_SP_DesConciliacionBancaria(ByVal Folio As String, ByVal Id_Cuenta As String) As Boolean
        Dim Cnn As SqlConnection = Glb_cnnServer()
        Dim Trans As SqlTransaction = Cnn.BeginTransaction
        Try
            For Each Tabla As String In {"TesMovLibros", "TesMovBancos"}
                Dim Cmd As New SqlCommand("Update " & Tabla & " Set Folio_Conc = '-', Fecha_Conc = Null, Periodo_Conc = Null, Fum_Conciliacion = Null, Usuario_Conciliacion = Null, Tipo_Conciliacion = Null" &
                    IIf(Tabla = "TesMovLibros", ", Fecha_Banco = Null", "") & " Where Id_Empresa = @Empresa And Id_Cuenta = @Cuenta And Folio_Conc = @Folio", Cnn, Trans)
                Cmd.Parameters.AddWithValue("@Empresa", Trim(Glb_Id_Empresa))
                Cmd.Parameters.AddWithValue("@Cuenta", CInt(Val(Id_Cuenta)))
                Cmd.Parameters.AddWithValue("@Folio", Trim(Folio))
                Cmd.ExecuteNonQuery()
            Next
            Trans.Commit()
            Return True
        Catch ex As Exception
            Trans.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al desconciliar")
            Return False
        End Try
    End Function
End Module
