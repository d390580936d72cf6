Imports System.Data.SqlClient

''' <summary>
''' Reports of collections: the rows of the CFDI payment report and amounts in words.
''' </summary>
Partial Module Conexiones

    ''' <summary>
    ''' The CFDI report of a stamped payment: one row per invoice it pays (its active
    ''' applications), with the payment's stamp, the company, the customer, the banks and the
    ''' invoice's balance before and after the payment. The caller closes the reader.
    ''' </summary>
    Public Function SP_ReporteCFDI_33_C(ByVal Movimiento As String) As SqlDataReader
        ' Each row is one active application of this payment, so a payment with no active
        ' applications returns no rows. saldoant_Fact subtracts from the invoice total the active
        ' applications with a lower Parcialidad, and saldoact_Fact also subtracts this one. For
        ' example, with a total of 1000, a first parcialidad of 300 and this second one of 200,
        ' the values are 700 and 500. folio is Cve_Documento with the Serie removed. The invoice's
        ' method falls back to PPD when it is empty or null. cbb joins the UUID, both RFCs and the
        ' last 8 characters of the seal into the verification text.
        Dim Sql As String = "SELECT '4.0' AS version_cfdi, S.CFDI_UUID AS uuid, S.CFDI_FechaTimbrado AS fechatimbrado, S.CFDI_SelloCFD AS sellocfd, " &
            " S.CFDI_SelloSAT AS sellosat, '' AS nocertificado, S.CFDI_NoCertificadoSAT AS nocertificadosat, S.CFDI_CadenaSAT AS cadenasat, " &
            " E.Nombre AS nombreempresa, E.Direccion AS detalle1, E.Telefono AS telefonoempresa, concat('C.P. ', E.CodigoPostal) AS detalle2, " &
            " E.RFC AS rfcempresa, E.CodigoPostal AS lugarexpedicion, E.RegimenFiscal AS regimenfiscal, S.c_UsoCFDI AS usocfdi, S.MetodoPago AS metodopago, " &
            " S.c_FormaPago AS formapago, S.NoCtaPago AS noctapago, S.Moneda AS moneda, S.c_Moneda, S.TCambio AS tcambio, S.Concepto AS observaciones, " &
            " S.TipoDoc AS tipodocto, S.Serie AS seriefiscal, replace(S.Cve_Documento, S.Serie, '') AS folio, S.Fecha AS fecha, " &
            " C.Id_Cliente, C.Nombre AS nombre, C.RegimenFiscal AS cli_RegimenFiscal, C.RFC AS rfc, C.Direccion AS direccion, '' AS entrecalles, " &
            " C.Colonia AS colonia, C.Ciudad AS ciudad, C.Estado AS edo, C.Pais AS pais, C.CodigoPostal AS cp, " &
            " S.BancoOrigen, S.RfcBancoOrigen, coalesce(B.Nombre, '') AS BancoDestino, coalesce(B.RFC, '') AS RfcBancoDestino, coalesce(CB.Cuenta, '') AS CtaDestino, S.Operacion, " &
            " S.c_ClaveProdServ, S.c_ClaveUnidad, 'Pago' AS descripcion, 1 AS cantidad, 0 AS importe, S.Total AS total, " &
            " F.CFDI_UUID AS uuid_Fact, F.Cve_Documento AS SerieFolio_Fact, coalesce(nullif(F.MetodoPago, ''), 'PPD') AS metodoDePago_Fact, " &
            " A.Parcialidad AS numParcialidad, F.Total AS total_Fact, A.Abono AS abono_Fact, " &
            " F.Total - coalesce((SELECT sum(X.Abono) FROM CliAplicacion X WHERE X.Cve_Documento = A.Cve_Documento AND X.Estatus = 1 AND X.Parcialidad < A.Parcialidad), 0) AS saldoant_Fact, " &
            " F.Total - coalesce((SELECT sum(X.Abono) FROM CliAplicacion X WHERE X.Cve_Documento = A.Cve_Documento AND X.Estatus = 1 AND X.Parcialidad <= A.Parcialidad), 0) AS saldoact_Fact, " &
            " coalesce((SELECT max(R.c_TipoRelacion) FROM CLI_CFDI_Relacionados R WHERE R.Cve_Documento = S.Cve_Documento AND R.Estatus = 1), '') AS Cfdi_TipoRelacion, " &
            " coalesce((SELECT string_agg(R.UUID_Rel, ', ') FROM CLI_CFDI_Relacionados R WHERE R.Cve_Documento = S.Cve_Documento AND R.Estatus = 1), '') AS CFDI_Relacionados, " &
            " concat('https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id=', S.CFDI_UUID, '&re=', E.RFC, '&rr=', C.RFC, '&tt=0&fe=', right(S.CFDI_SelloCFD, 8)) AS cbb " &
            " FROM CLI_EdoCta S " &
            " INNER JOIN Empresas E ON E.Id_Empresa = S.Id_Empresa " &
            " INNER JOIN Clientes C ON C.Id_Cliente = S.Id_Cliente " &
            " INNER JOIN CliAplicacion A ON A.Cve_Aplico = S.Cve_Documento AND A.Estatus = 1 " &
            " INNER JOIN CLI_EdoCta F ON F.Cve_Documento = A.Cve_Documento " &
            " LEFT JOIN CtaBancos CB ON CB.Id_Cuenta = S.Id_CuentaBancos " &
            " LEFT JOIN Bancos B ON B.Id_Banco = CB.Id_Banco " &
            " WHERE S.Id_Empresa = @Empresa AND S.Cve_Documento = @Movimiento ORDER BY A.Numero"
        ' The reader holds the shared connection until the caller closes it. Unless the connection
        ' string enables multiple active result sets, no other command can run on that connection
        ' in the meantime.
        Dim Cmd As New SqlCommand(Sql, Glb_cnnServer)
        Cmd.Parameters.AddWithValue("@Empresa", Glb_Id_Empresa.Trim)
        ' A Movimiento of Nothing becomes an empty key, which returns an empty reader instead of
        ' raising an error.
        Cmd.Parameters.AddWithValue("@Movimiento", If(Movimiento, "").Trim)
        Return Cmd.ExecuteReader
    End Function

    ''' <summary>
    ''' An amount in Spanish words as the CFDI prints it: "MIL DOSCIENTOS TREINTA Y CUATRO PESOS
    ''' 50/100 M.N.", or for Moneda USD "... DOLARES 50/100 USD".
    ''' </summary>
    Public Function NumeroaPesos(ByVal Importe As Object, ByVal Moneda As String) As String
        ' Rounding first keeps the cents between 0 and 99. Math.Round rounds a midpoint to the
        ' even digit, so 0.125 becomes 0.12.
        Dim Total As Decimal = Math.Round(CDec(Importe), 2)
        Dim Entero As Long = CLng(Decimal.Truncate(Total))
        ' For 1234.50, Entero is 1234 and Centavos is 50.
        Dim Centavos As Integer = CInt((Total - Entero) * 100)
        ' 1234567 splits into 1 million, 234 thousand and 567 units. Each group passed to
        ' CientosEnLetra must be in the range 1 to 999.
        Dim Millones As Long = Entero \ 1000000
        Dim Miles As Long = (Entero \ 1000) Mod 1000
        Dim Resto As Long = Entero Mod 1000
        Dim Texto As String = ""
        ' One million is written UN MILLON, while more than one takes the plural MILLONES.
        If Millones > 0 Then Texto = If(Millones = 1, "UN MILLON", CientosEnLetra(Millones) & " MILLONES")
        ' One thousand is written MIL, never UN MIL. The leading space this adds when there are no
        ' millions is removed by the Trim on the return line.
        If Miles > 0 Then Texto = Texto & " " & If(Miles = 1, "MIL", CientosEnLetra(Miles) & " MIL")
        If Resto > 0 Then Texto = Texto & " " & CientosEnLetra(Resto)
        ' Any whole part of zero, including amounts below one, is written CERO.
        If Entero = 0 Then Texto = "CERO"
        ' Whole millions take "DE": UN MILLON DE PESOS.
        If Millones > 0 And Miles = 0 And Resto = 0 Then Texto = Texto & " DE"
        ' Any currency other than USD, including an empty one, is written in pesos with M.N.
        Dim Dolares As Boolean = UCase(Trim(Moneda)) = "USD"
        ' Only a whole part of exactly 1 takes the singular, so 1.50 gives UN PESO 50/100 M.N.
        Dim Nombre As String = If(Dolares, If(Entero = 1, "DOLAR", "DOLARES"), If(Entero = 1, "PESO", "PESOS"))
        ' The format pads the cents to two digits, so 5 cents prints as 05/100.
        Return Trim(Texto) & " " & Nombre & " " & Format(Centavos, "00") & "/100 " & If(Dolares, "USD", "M.N.")
    End Function

    ''' <summary>1 to 999 in words, in the form used before a noun (VEINTIUN, not VEINTIUNO).</summary>
    Private Function CientosEnLetra(ByVal Numero As Long) As String
        Dim Unidades() As String = {"", "UN", "DOS", "TRES", "CUATRO", "CINCO", "SEIS", "SIETE", "OCHO", "NUEVE"}
        Dim DiezAVeintinueve() As String = {"DIEZ", "ONCE", "DOCE", "TRECE", "CATORCE", "QUINCE", "DIECISEIS", "DIECISIETE", "DIECIOCHO", "DIECINUEVE",
            "VEINTE", "VEINTIUN", "VEINTIDOS", "VEINTITRES", "VEINTICUATRO", "VEINTICINCO", "VEINTISEIS", "VEINTISIETE", "VEINTIOCHO", "VEINTINUEVE"}
        Dim Decenas() As String = {"", "", "", "TREINTA", "CUARENTA", "CINCUENTA", "SESENTA", "SETENTA", "OCHENTA", "NOVENTA"}
        Dim Centenas() As String = {"", "CIENTO", "DOSCIENTOS", "TRESCIENTOS", "CUATROCIENTOS", "QUINIENTOS", "SEISCIENTOS", "SETECIENTOS", "OCHOCIENTOS", "NOVECIENTOS"}
        ' Exactly 100 is CIEN. From 101 to 199 the form is CIENTO plus the rest, for example
        ' CIENTO UN.
        If Numero = 100 Then Return "CIEN"
        Dim Decena As Long = Numero Mod 100
        ' A number below 100 picks the empty entry here. The leading space that follows is removed
        ' at the end.
        Dim Texto As String = Centenas(CInt(Numero \ 100))
        If Decena >= 30 Then
            ' For 30 to 99, the tens word is joined to the units with Y, so 45 gives CUARENTA Y
            ' CINCO and 40 gives just CUARENTA.
            Texto = Texto & " " & Decenas(CInt(Decena \ 10)) & If(Decena Mod 10 > 0, " Y " & Unidades(CInt(Decena Mod 10)), "")
        ElseIf Decena >= 10 Then
            ' The numbers 10 to 29 come whole from the table at index Decena - 10, so 21 gives
            ' VEINTIUN.
            Texto = Texto & " " & DiezAVeintinueve(CInt(Decena - 10))
        Else
            ' The numbers 0 to 9 use the units table. For 0 the entry is empty, so 300 ends as
            ' TRESCIENTOS after the trim.
            Texto = Texto & " " & Unidades(CInt(Decena))
        End If
        Return Trim(Texto)
    End Function
End Module
