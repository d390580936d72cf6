' Prints, e-mails and links payment-complement CFDIs for the collections form. Printing and
' e-mailing both start from the selected grid row and look up its status with
' DameEstatusCLI_EdoCta. They go on only when that status is ACTUALIZAD. Each then fills the
' shared table dtRptCFDI_PAGO from SP_ReporteCFDI_33_C, one row per reader record, and binds it to
' the shared Reporte loaded from CFDI33_C.rpt. The e-mail path runs through a contact selector
' that leaves addresses in Glb_ContactosEmail, and it needs the form-level MovimientoCob set
' before EnviarPago and DameReportePago run. Related CFDIs picked in a selector dialog are
' appended to dtRelCfdi, which is bound to listCfdiRelacionados.
Partial Public Class frmRegistroCobranza
    Inherits System.Windows.Forms.Form

#Region "DECLARACIONES"
#End Region

#Region "PROCEDIMIENTOS DEL FORMULARIO Y FUNCIONES"
    ''' <summary>
    ''' Runs when the bank combo loses focus, not on every selection change, so the RFC box shows
    ''' the bank that was selected when the user left the combo.
    ''' </summary>
    Private Sub CboBancos_LostFocus(sender As System.Object, e As System.EventArgs) Handles CboBancos.LostFocus
        txtRfcBanco.Text = TraeRFCBanco(CboBancos.SelectedValue)
    End Sub

    ''' <summary>
    ''' Builds and shows the payment-complement report for the grid's current row. A row whose
    ''' document type is not PAGO is ignored with no message. A PAGO row whose status is not
    ''' ACTUALIZAD gets a notice and no report.
    ''' </summary>
    Private Sub BtnPDF_Click(sender As System.Object, e As System.EventArgs) Handles BtnPDF.Click
        ' Any runtime error, from the grid, the status lookup, the reader or the report load,
        ' jumps to Err_. Err_ closes the reader if one was opened and shows the error text.
        On Error GoTo Err_
        Dim fila As Integer
        Dim FOL As String
        Dim movimientoClienteCob As String = ""
        Dim strMovimiento As String = ""
        Dim strCliente As String
        Dim arrEstatus() As String
        Dim xStatusMovto_CFDi As String   ' "CANCELADO"
        Dim xTipoDoc As String '" TIP-  CTRL-DOC-VTA-METODO PAGO "
        Dim LecturaPago As SqlClient.SqlDataReader
        ' When the grid has no current row, CurrentRow is Nothing and reading Index raises an
        ' error, so control goes to Err_ rather than to the negative-index check.
        fila = Grid.CurrentRow.Index
        If fila < 0 Then
            Exit Sub
        End If

        strMovimiento = Grid.Rows(fila).Cells("ColMovimiento").Value  ' movimiento
        strCliente = Grid.Rows(fila).Cells("ColId_Cliente").Value
        ' Index 1 of the returned array is read as the CFDI status and index 2 as the document
        ' type. If the array has fewer than three elements, the error handler takes over.
        arrEstatus = DameEstatusCLI_EdoCta(strMovimiento)
        xStatusMovto_CFDi = arrEstatus(1)
        xTipoDoc = arrEstatus(2)
        ' The type is trimmed and upper-cased before the compare, so " pago " matches. The status
        ' test below is an exact compare with no trimming.
        If xTipoDoc.Trim.ToUpper = "PAGO" Then
            Dim frmRpt As FrmReporte
            If xStatusMovto_CFDi = "ACTUALIZAD" Then
                LecturaPago = SP_ReporteCFDI_33_C(strMovimiento)  'Consulta Stored Procedure para mostrar el reporte CFDI tanto Clientes como Proveedores
                ' The table is shared with DameReportePago, so it is cleared first to keep rows
                ' from an earlier movement out of this report.
                dtRptCFDI_PAGO.Rows.Clear()
                ' Each reader record becomes one DataRow. When one payment covers two invoices,
                ' the procedure gives one record per invoice, so the report gets two rows for the
                ' same movement, each with its own related-invoice data.
                While LecturaPago.Read = True
                    Dim drRptCfdi As DataRow
                    drRptCfdi = dtRptCFDI_PAGO.NewRow

                    ' Columns copied with ToString turn a DBNull into an empty string, so missing
                    ' text fields print blank instead of failing.
                    drRptCfdi.Item("versionCFDI") = LecturaPago("version_cfdi").ToString
                    drRptCfdi.Item("uuid") = LecturaPago("uuid").ToString
                    drRptCfdi.Item("fechatimbrado") = LecturaPago("fechatimbrado").ToString
                    drRptCfdi.Item("sellocfd") = LecturaPago("sellocfd").ToString
                    drRptCfdi.Item("sellosat") = LecturaPago("sellosat").ToString
                    drRptCfdi.Item("nocertificado") = LecturaPago("nocertificado").ToString
                    drRptCfdi.Item("nocertificadosat") = LecturaPago("nocertificadosat").ToString
                    drRptCfdi.Item("cadenasat") = LecturaPago("cadenasat").ToString
                    '//DATOS DE NUESTRA EMPRESA QUE EMITE EL PAGO 
                    drRptCfdi.Item("nombreempresa") = LecturaPago("nombreempresa").ToString
                    drRptCfdi.Item("detalle1") = LecturaPago("detalle1").ToString
                    drRptCfdi.Item("telefonoempresa") = LecturaPago("telefonoempresa").ToString
                    drRptCfdi.Item("detalle2") = LecturaPago("detalle2").ToString
                    drRptCfdi.Item("rfcempresa") = LecturaPago("rfcempresa").ToString
                    drRptCfdi.Item("lugarexpedicion") = LecturaPago("lugarexpedicion").ToString
                    drRptCfdi.Item("regimenfiscal") = LecturaPago("regimenfiscal").ToString
                    drRptCfdi.Item("usocfdi") = LecturaPago("usocfdi").ToString
                    drRptCfdi.Item("metodopago") = LecturaPago("metodopago").ToString
                    drRptCfdi.Item("formapago") = LecturaPago("formapago").ToString
                    drRptCfdi.Item("noctapago") = LecturaPago("noctapago").ToString
                    drRptCfdi.Item("moneda") = LecturaPago("moneda").ToString
                    drRptCfdi.Item("tcambio") = LecturaPago("tcambio").ToString
                    drRptCfdi.Item("observaciones") = LecturaPago("observaciones").ToString
                    drRptCfdi.Item("tipodocto") = LecturaPago("tipodocto").ToString
                    drRptCfdi.Item("seriefiscal") = LecturaPago("seriefiscal").ToString
                    drRptCfdi.Item("folio") = LecturaPago("folio").ToString
                    ' "HH" is the 24-hour clock, so 14:05:09 prints as 14:05:09.
                    drRptCfdi.Item("fecha") = Format(LecturaPago("fecha"), "dd/MM/yyyy HH:mm:ss")
                    ' The movement comes from the grid, not the reader, so every row carries the
                    ' key the user selected.
                    drRptCfdi.Item("movimiento") = strMovimiento
                    ''Datos del Cliente CFDi
                    drRptCfdi.Item("id_cliente") = LecturaPago("id_cliente").ToString
                    drRptCfdi.Item("nombre") = LecturaPago("nombre").ToString
                    drRptCfdi.Item("regimen_cliente") = LecturaPago("cli_RegimenFiscal").ToString
                    drRptCfdi.Item("rfc") = LecturaPago("rfc").ToString
                    drRptCfdi.Item("direccion") = LecturaPago("direccion").ToString
                    drRptCfdi.Item("entrecalles") = LecturaPago("entrecalles").ToString
                    drRptCfdi.Item("colonia") = LecturaPago("colonia").ToString
                    drRptCfdi.Item("ciudad") = LecturaPago("ciudad").ToString
                    drRptCfdi.Item("edo") = LecturaPago("edo").ToString
                    drRptCfdi.Item("pais") = LecturaPago("pais").ToString
                    drRptCfdi.Item("cp") = LecturaPago("cp").ToString

                    '//DOCUMENTO DE BANCO
                    drRptCfdi.Item("bancoEmisor") = LecturaPago("BancoOrigen").ToString
                    drRptCfdi.Item("rfcbancoE") = LecturaPago("RfcBancoOrigen").ToString
                    drRptCfdi.Item("CtaEmisor") = LecturaPago("NoCtaPago").ToString
                    drRptCfdi.Item("bancoReceptor") = LecturaPago("BancoDestino").ToString
                    drRptCfdi.Item("rfcbancoR") = LecturaPago("RfcBancoDestino").ToString
                    drRptCfdi.Item("CtaReceptor") = LecturaPago("CtaDestino").ToString
                    drRptCfdi.Item("OperacionBanco") = LecturaPago("Operacion").ToString

                    '''MANDA DOCUMENTO POR DOCUMENTO PARA CADA COMPLEMENTO PAGO YA QUE LA RELACION ES UNO  A UNO
                    drRptCfdi.Item("c_claveprodserv") = LecturaPago("c_claveprodserv").ToString
                    drRptCfdi.Item("c_claveunidad") = LecturaPago("c_claveunidad").ToString
                    drRptCfdi.Item("descripcion") = LecturaPago("descripcion").ToString
                    drRptCfdi.Item("cantidad") = LecturaPago("cantidad").ToString
                    ' Both the unit price and the line amount are filled from the same importe
                    ' column.
                    drRptCfdi.Item("precioventa") = LecturaPago("importe").ToString
                    drRptCfdi.Item("importeart") = LecturaPago("importe").ToString
                    drRptCfdi.Item("total") = LecturaPago("total").ToString
                    '///SI EN UN PAGO SE AMAGA A 2 FACTURAS ENTONCES POR CADA FACTURA SE TIENE UN COMPLEMENTO
                    ''/Generan 2 conceptos y en cada concepto va un complemento 

                    '''Datos del CFDi relacionado con el Complemento PAGO
                    drRptCfdi.Item("uuid_Fact") = LecturaPago("uuid_Fact").ToString
                    drRptCfdi.Item("seriefolio_Fact") = LecturaPago("SerieFolio_Fact").ToString
                    drRptCfdi.Item("c_MetodoPago_Fact") = LecturaPago("metodoDePago_Fact").ToString
                    ' These five values are assigned raw, without ToString, so the matching
                    ' columns of dtRptCFDI_PAGO must accept the reader's types, including DBNull.
                    drRptCfdi.Item("numParcialidad") = LecturaPago("numParcialidad")
                    drRptCfdi.Item("total_Fact") = LecturaPago("total_Fact")
                    drRptCfdi.Item("saldoAnt_Fact") = LecturaPago("saldoant_Fact")
                    drRptCfdi.Item("saldoAct_Fact") = LecturaPago("saldoact_Fact")
                    drRptCfdi.Item("MontoPago_Fact") = LecturaPago("abono_Fact")


                    drRptCfdi.Item("Cfdi_TipoRelacion") = LecturaPago("Cfdi_TipoRelacion").ToString
                    drRptCfdi.Item("CFDI_Rel") = LecturaPago("CFDI_Relacionados").ToString

                    ' The amount in words is built from the total and the c_Moneda code, so the
                    ' currency wording follows each record's own currency.
                    drRptCfdi.Item("ImporteconLetra") = Conexiones.NumeroaPesos(LecturaPago("total"), LecturaPago("c_Moneda").ToString).Trim

                    ' The QR is generated from the cbb text and placed in the form's imgQR box,
                    ' then converted to bytes for the row. After the loop, the box still holds the
                    ' last record's QR.
                    imgQR.Image = GeneraQR(LecturaPago("cbb").ToString)

                    drRptCfdi.Item("qr") = Conexiones.ImageToByteArray(imgQR.Image)
                    ' The logo bytes come from the main MDI form's picture, so every row carries
                    ' its own copy.
                    drRptCfdi.Item("logo") = Conexiones.ImageToByteArray(MdiPrincipal.PicLogo.Image)

                    dtRptCFDI_PAGO.Rows.Add(drRptCfdi)

                End While
                ' The reader is closed only after the last record. On the error path, Err_ closes
                ' it instead.
                LecturaPago.Close()

            Else
                MsgBox("El registro no presenta un estatus Actualizado, imposible generar impresion", vbInformation,
                         "Impresion de Registro Cobranza")
                Return
            End If
            ' Reached only for ACTUALIZAD PAGO rows, because the other branch returns first.
            frmRpt = New FrmReporte
            NombreReporteCrystal = "CFDI33_C.rpt"
            ' Reporte is a shared object that is reloaded each time. For example, root "R" and
            ' module "M" give R\M\CFDI33_C.rpt.
            Reporte.Load(GlbRutaAccesoReportes & "\" & Glb_Modulo & "\" & NombreReporteCrystal)
            ' The data source is set after Load, because loading replaces the report document and
            ' with it any earlier binding.
            Reporte.SetDataSource(dtRptCFDI_PAGO)
            frmRpt.Visor.ReportSource = Reporte
            frmRpt.WindowState = FormWindowState.Maximized
            frmRpt.Show()
        End If
        Exit Sub
Err_:
        If Not LecturaPago Is Nothing Then LecturaPago.Close()
        MsgBox(Err().Description, MsgBoxStyle.Exclamation, "Error al intentar generar el reporte")
    End Sub

    ''' <summary>
    ''' Adds a related CFDI. A client is required. The selector opens modally, preset with client,
    ''' branch, currency and document type FACTURA, and its pick is read back through globals.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If Len(Trim(TxtCliente.Text)) = 0 Then
            MsgBox("Debes Especificar el Cliente ", MsgBoxStyle.Exclamation, "Cliente no valido")
            Exit Sub
        End If
        With frmSelCFDiaRelacionar
            .txtId_Cliente.Text = TxtCliente.Text
            .cboSucursal.Text = cboSucursal.Text
            .txtId_Cliente.Text = TxtCliente.Text
            .txtMonedaDefault.Text = CboMoneda.SelectedValue
            .txtSucursalDefault.Text = cboSucursal.SelectedValue
            .txtTipoDoctoDefault.Text = "FACTURA"
            .ShowDialog()
        End With

        ' The pick comes back in Glb_sUUIDRel and Glb_sCveDocumentoFacturaRel. A blank UUID means
        ' nothing was chosen, and the list stays as it was.
        If Len(Trim(Glb_sUUIDRel)) > 0 Then
            Dim dRow = dtRelCfdi.NewRow
            ' Columns are filled by position: 0 movement, 1 document key, 2 UUID. The
            ' DisplayMember and ValueMember names set below must be the names of columns 1 and 2.
            dRow(0) = txtMovimiento.Text
            dRow(1) = Glb_sCveDocumentoFacturaRel
            dRow(2) = Glb_sUUIDRel
            dtRelCfdi.Rows.Add(dRow)
            ' The list is rebound to the same table after each add, so the new entry shows at the
            ' end.
            listCfdiRelacionados.DataSource = dtRelCfdi
            listCfdiRelacionados.DisplayMember = "Cve_Documento_Rel"
            listCfdiRelacionados.ValueMember = "UUID_Rel"
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected related CFDI. The list's index is used as the row index, because the
    ''' list is bound directly to dtRelCfdi in row order. It expects an item to be selected.
    ''' </summary>
    Private Sub btnDel_Click(sender As Object, e As EventArgs) Handles btnDel.Click
        If listCfdiRelacionados.Items.Count > 0 Then
            dtRelCfdi.Rows.RemoveAt(listCfdiRelacionados.SelectedIndex)
            listCfdiRelacionados.DataSource = dtRelCfdi
        End If
    End Sub

#End Region

#Region "ACCIONES"
    ''' <summary>
    ''' Sends the stamped payment complement by e-mail. It checks the grid row, the status and the
    ''' UUID, records the movement in MovimientoCob, opens the contact selector and hands off to
    ''' EnviarPago.
    ''' </summary>
    Private Sub cmdEnviarEmailContactos_Click(sender As Object, e As EventArgs) Handles cmdEnviarEmailContactos.Click
        Dim strCliente As String
        Dim arrEstatus() As String
        Dim xStatusMovto_CFDi As String   ' "CTRL-DOC-VTA-CF-CANCELADO"
        ' Stops early when the grid is empty or the current row has no movement value.
        If Grid.Rows.Count < 1 OrElse Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value Is Nothing Then
            MsgBox("Selecciona Una Celda Valida e Intenta de Nuevo La Funcion", MsgBoxStyle.Information, "Celda Invalida")
            Exit Sub
        End If
        ' MovimientoCob is form-level state read later by EnviarPago and DameReportePago, so it
        ' must be set here before either one runs.
        MovimientoCob = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColMovimiento").Value.ToString
        arrEstatus = DameEstatusCLI_EdoCta(MovimientoCob)

        strCliente = Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColId_Cliente").Value.ToString
        xStatusMovto_CFDi = arrEstatus(1)

        ' The status is trimmed and upper-cased, so " actualizad" passes here even though the
        ' print path compares exactly.
        If Not xStatusMovto_CFDi.Trim.ToUpper = "ACTUALIZAD" Then
            MsgBox("Solo se pueden enviar Complementos con estatus ACTUALIZAD.", MsgBoxStyle.Information, "Error")
            Exit Sub
        End If

        ' An empty UUID cell means the complement was never stamped, so there is no XML to attach.
        If Grid.Rows(Grid.CurrentCell.RowIndex).Cells("ColUUID").Value.ToString = "" Then
            MsgBox("Solo se pueden enviar Complementos timbrados.", MsgBoxStyle.Information, "Error")
            Exit Sub
        End If
        ' The selector is preset with this client's code and with chkTipo checked. When the modal
        ' closes, the chosen addresses are in Glb_ContactosEmail.
        With FrmSelContactos
            .txtCodigoCliProv.Text = strCliente.Trim
            .chkTipo.Checked = True
            .ShowDialog()
        End With


        ' Sends only when the selector left at least one entry. Otherwise the handler ends with no
        ' message.
        If Glb_ContactosEmail.Count > 0 Then
            EnviarPago()
        End If
        Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Composes and sends the e-mail. It checks the sender, puts the user and the vendor in CC,
    ''' adds the chosen contacts or confirms a user-only send, attaches the XML and the PDF report,
    ''' and sends through SMTP. MovimientoCob must already be set.
    ''' </summary>
    Sub EnviarPago()
        On Error GoTo Err_
        Dim EmailDe As String = ""
        Dim EmailPara As String = ""
        Dim contactossms As String = ""
        Dim AsuntoMail As String = "PDF y XML de Complemento Pago"
        Dim iEnvioMails As Integer = 0
        ' The current user's address is both the sender and the copy recipient. Without it,
        ' nothing can be sent, so the method stops here.
        EmailDe = Glb_MailUsuario
        If EmailDe.Trim.Length <= 0 Then
            MsgBox("El usuario actual no tiene una cuenta de correo asignada, no es posible enviar el Complemento y el XML por correo", MsgBoxStyle.Critical, "Imposible Continuar")
            Exit Sub
        End If
        EmailPara = Glb_MailUsuario
        ' The MailMessage constructor requires a To address. RemoveAt(0) then drops it, so the
        ' user appears only in CC and To holds just the chosen contacts.
        Dim email As New Net.Mail.MailMessage(EmailDe, EmailPara)
        email.Subject = AsuntoMail & " " & MovimientoCob & ""
        email.Body = "Envio de " & AsuntoMail & " Solicitado, cualquier duda o aclaracion estamos a sus ordenes ,Saludos "
        email.To.RemoveAt(0)
        email.CC.Add(EmailPara)
        ' The vendor is copied only when a vendor address exists.
        If Len(Trim(Glb_MailVendedor)) > 0 Then
            email.CC.Add(Glb_MailVendedor)
        End If

        ' The loop count comes from iContactosSeleccionados, not Glb_ContactosEmail.Count, so the
        ' two must agree. The loop reads indexes 0 through count-1.
        If iContactosSeleccionados > 0 Then
            While Not iEnvioMails > iContactosSeleccionados - 1
                ' Example: entries "a@x", " ", "b@y" with count 3 give the confirmation text
                ' "a@x;;b@y;" but only two To addresses, because blank entries are listed but not
                ' added.
                contactossms = contactossms + Glb_ContactosEmail(iEnvioMails).Trim + ";"
                If Len(Trim(Glb_ContactosEmail(iEnvioMails))) > 0 Then
                    email.To.Add(Glb_ContactosEmail(iEnvioMails).Trim)
                End If
                iEnvioMails += 1
            End While
            If iContactosSeleccionados > 0 Then
                If MsgBox("Se enviara el correo a los suiguientes destinatarios: " & contactossms, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Deseas Continuar?") = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
        ElseIf iContactosSeleccionados = 0 Then
            If MsgBox("No seleccionaste ningun contacto,deseas enviar la " & AsuntoMail & " unicamente al usuario actual ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Envio de Correo Electronico") = MsgBoxResult.No Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        'Agregar Archivos Adjuntos al Email
        Dim sTXT As String = CfdiTimbrar.DescargarXML(MovimientoCob.Trim)
        email.Attachments.Add(New Net.Mail.Attachment(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(sTXT)), MovimientoCob & ".XML"))

        '//GENERAMOS EL REPORTE
        If Not DameReportePago() Then Exit Sub
        Dim frmRpt As FrmReporte
        frmRpt = New FrmReporte
        NombreReporteCrystal = "CFDI33_C.rpt"
        Reporte.Load(GlbRutaAccesoReportes & "\" & Glb_Modulo & "\" & NombreReporteCrystal)
        Reporte.SetDataSource(dtRptCFDI_PAGO)
        ' The PDF is exported to memory only after the data source is set, so it holds the rows
        ' just filled for MovimientoCob.
        email.Attachments.Add(New Net.Mail.Attachment(Reporte.ExportToStream(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat), AsuntoMail & " " & MovimientoCob.Trim & ".pdf"))

        ' The server host comes from sDominioMail. The login comes from sMailDWH and sPassDWHMail,
        ' not from the sender address.
        Dim Smtp_Server As New Net.Mail.SmtpClient(sDominioMail)
        Smtp_Server.Port = 26
        ' STARTTLS: the login and the message go encrypted, to a server whose certificate is trusted.
        Smtp_Server.EnableSsl = True
        email.IsBodyHtml = True

        Smtp_Server.Credentials = New Net.NetworkCredential(sMailDWH.Trim, sPassDWHMail.Trim)
        ' Send blocks until it finishes. Any SMTP failure jumps to Err_, which skips the success
        ' message.
        Smtp_Server.Send(email)
        ' The confirmation names only the user's address, even when contacts were included.
        MsgBox("Se envió el Complemento de Pago y el XML al correo " & EmailPara, MsgBoxStyle.Information, "Correo enviado ")
        Exit Sub
Err_:
        MsgBox(Err().Description, MsgBoxStyle.OkOnly, "Error al intentar enviar Comnplemento de Pago por correo")
    End Sub


    '//LLENA EL DATASET EN BASE AL NUMERO DE COMPLEMENTOS DE PAGO
    Function DameReportePago() As Boolean
        ' Fills dtRptCFDI_PAGO for MovimientoCob with the same column mapping as BtnPDF_Click, so
        ' a column change must be made in both places. It returns True only after every record is
        ' read and the reader closed. On any error it shows a message and returns the default
        ' False.
        On Error GoTo Err_
        Dim LecturaPago As SqlClient.SqlDataReader
        ' Reads MovimientoCob, so the caller must set it before calling.
        LecturaPago = SP_ReporteCFDI_33_C(MovimientoCob)
        ' Cleared first because the table is shared with the print path and must hold only this
        ' movement's rows.
        dtRptCFDI_PAGO.Rows.Clear()
        While LecturaPago.Read = True
            Dim drRptCfdi As DataRow
            drRptCfdi = dtRptCFDI_PAGO.NewRow

            drRptCfdi.Item("versionCFDI") = LecturaPago("version_cfdi").ToString
            drRptCfdi.Item("uuid") = LecturaPago("uuid").ToString
            drRptCfdi.Item("fechatimbrado") = LecturaPago("fechatimbrado").ToString
            drRptCfdi.Item("sellocfd") = LecturaPago("sellocfd").ToString
            drRptCfdi.Item("sellosat") = LecturaPago("sellosat").ToString
            drRptCfdi.Item("nocertificado") = LecturaPago("nocertificado").ToString
            drRptCfdi.Item("nocertificadosat") = LecturaPago("nocertificadosat").ToString
            drRptCfdi.Item("cadenasat") = LecturaPago("cadenasat").ToString
            '//DATOS DE NUESTRA EMPRESA QUE EMITE EL PAGO 
            drRptCfdi.Item("nombreempresa") = LecturaPago("nombreempresa").ToString
            drRptCfdi.Item("detalle1") = LecturaPago("detalle1").ToString
            drRptCfdi.Item("telefonoempresa") = LecturaPago("telefonoempresa").ToString
            drRptCfdi.Item("detalle2") = LecturaPago("detalle2").ToString
            drRptCfdi.Item("rfcempresa") = LecturaPago("rfcempresa").ToString
            drRptCfdi.Item("lugarexpedicion") = LecturaPago("lugarexpedicion").ToString
            drRptCfdi.Item("regimenfiscal") = LecturaPago("regimenfiscal").ToString
            drRptCfdi.Item("usocfdi") = LecturaPago("usocfdi").ToString
            drRptCfdi.Item("metodopago") = LecturaPago("metodopago").ToString
            drRptCfdi.Item("formapago") = LecturaPago("formapago").ToString
            drRptCfdi.Item("noctapago") = LecturaPago("noctapago").ToString
            drRptCfdi.Item("moneda") = LecturaPago("moneda").ToString
            drRptCfdi.Item("tcambio") = LecturaPago("tcambio").ToString
            drRptCfdi.Item("observaciones") = LecturaPago("observaciones").ToString
            drRptCfdi.Item("tipodocto") = LecturaPago("tipodocto").ToString
            drRptCfdi.Item("seriefiscal") = LecturaPago("seriefiscal").ToString
            drRptCfdi.Item("folio") = LecturaPago("folio").ToString
            ' The date is formatted as text, as on the print path, so the report gets the same
            ' day/month/year layout.
            drRptCfdi.Item("fecha") = Format(LecturaPago("fecha"), "dd/MM/yyyy HH:mm:ss")
            ' Every row carries the form-level movement key rather than a value from the reader.
            drRptCfdi.Item("movimiento") = MovimientoCob
            ''Datos del Cliente CFDi
            drRptCfdi.Item("id_cliente") = LecturaPago("id_cliente").ToString
            drRptCfdi.Item("nombre") = LecturaPago("nombre").ToString
            drRptCfdi.Item("regimen_cliente") = LecturaPago("cli_RegimenFiscal").ToString
            drRptCfdi.Item("rfc") = LecturaPago("rfc").ToString
            drRptCfdi.Item("direccion") = LecturaPago("direccion").ToString
            drRptCfdi.Item("entrecalles") = LecturaPago("entrecalles").ToString
            drRptCfdi.Item("colonia") = LecturaPago("colonia").ToString
            drRptCfdi.Item("ciudad") = LecturaPago("ciudad").ToString
            drRptCfdi.Item("edo") = LecturaPago("edo").ToString
            drRptCfdi.Item("pais") = LecturaPago("pais").ToString
            drRptCfdi.Item("cp") = LecturaPago("cp").ToString

            '//DOCUMENTO DE BANCO
            drRptCfdi.Item("bancoEmisor") = LecturaPago("BancoOrigen").ToString
            drRptCfdi.Item("rfcbancoE") = LecturaPago("RfcBancoOrigen").ToString
            drRptCfdi.Item("CtaEmisor") = LecturaPago("NoCtaPago").ToString
            drRptCfdi.Item("bancoReceptor") = LecturaPago("BancoDestino").ToString
            drRptCfdi.Item("rfcbancoR") = LecturaPago("RfcBancoDestino").ToString
            drRptCfdi.Item("CtaReceptor") = LecturaPago("CtaDestino").ToString
            drRptCfdi.Item("OperacionBanco") = LecturaPago("Operacion").ToString

            '''MANDA DOCUMENTO POR DOCUMENTO PARA CADA COMPLEMENTO PAGO YA QUE LA RELACION ES UNO  A UNO
            drRptCfdi.Item("c_claveprodserv") = LecturaPago("c_claveprodserv").ToString
            drRptCfdi.Item("c_claveunidad") = LecturaPago("c_claveunidad").ToString
            drRptCfdi.Item("descripcion") = LecturaPago("descripcion").ToString
            drRptCfdi.Item("cantidad") = LecturaPago("cantidad").ToString
            drRptCfdi.Item("precioventa") = LecturaPago("importe").ToString
            drRptCfdi.Item("importeart") = LecturaPago("importe").ToString
            drRptCfdi.Item("total") = LecturaPago("total").ToString
            '///SI EN UN PAGO SE AMAGA A 2 FACTURAS ENTONCES POR CADA FACTURA SE TIENE UN COMPLEMENTO
            ''/Generan 2 conceptos y en cada concepto va un complemento 

            '''Datos del CFDi relacionado con el Complemento PAGO
            drRptCfdi.Item("uuid_Fact") = LecturaPago("uuid_Fact").ToString
            drRptCfdi.Item("seriefolio_Fact") = LecturaPago("SerieFolio_Fact").ToString
            drRptCfdi.Item("c_MetodoPago_Fact") = LecturaPago("metodoDePago_Fact").ToString
            ' These values are assigned raw, so DBNull reaches the table unchanged, and the column
            ' types must allow it.
            drRptCfdi.Item("numParcialidad") = LecturaPago("numParcialidad")
            drRptCfdi.Item("total_Fact") = LecturaPago("total_Fact")
            drRptCfdi.Item("saldoAnt_Fact") = LecturaPago("saldoant_Fact")
            drRptCfdi.Item("saldoAct_Fact") = LecturaPago("saldoact_Fact")
            drRptCfdi.Item("MontoPago_Fact") = LecturaPago("abono_Fact")


            drRptCfdi.Item("Cfdi_TipoRelacion") = LecturaPago("Cfdi_TipoRelacion").ToString
            drRptCfdi.Item("CFDI_Rel") = LecturaPago("CFDI_Relacionados").ToString

            drRptCfdi.Item("ImporteconLetra") = Conexiones.NumeroaPesos(LecturaPago("total"), LecturaPago("c_Moneda").ToString).Trim

            ' imgQR is left holding the QR of the last record read.
            imgQR.Image = GeneraQR(LecturaPago("cbb").ToString)

            drRptCfdi.Item("qr") = Conexiones.ImageToByteArray(imgQR.Image)
            drRptCfdi.Item("logo") = Conexiones.ImageToByteArray(MdiPrincipal.PicLogo.Image)

            dtRptCFDI_PAGO.Rows.Add(drRptCfdi)

        End While
        LecturaPago.Close()
        ' Set only after the reader closes, so a failure partway through the loop leaves False.
        DameReportePago = True
        Exit Function
Err_:
        ' Closes the reader only if it was opened before the failure.
        If Not LecturaPago Is Nothing Then LecturaPago.Close()
        MsgBox(Err().Description, MsgBoxStyle.Exclamation, "Error al intentar generar el reporte")
    End Function

#End Region

End Class
