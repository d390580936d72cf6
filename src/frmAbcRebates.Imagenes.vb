Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.FileIO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class frmAbcRebates
    Inherits System.Windows.Forms.Form

    Private Async Sub btnPdf_Click(sender As Object, e As EventArgs) Handles btnPdf.Click
        If Len(Trim(Me.cmbperiodofactura.Text)) > 0 Then
            ' When the signature check fails, no folder or PDF is created.
            If ValidarFirmas() = True Then
                Dim folderpath As String = ""
                Dim cssText As String = ""
                Dim cssText1 As String = ""
                Dim cssText2 As String = ""
                Dim rutaorigen As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                Dim rutaabc As String = ""
                ' One folder per contract under Documents\Rebates. CreateDirectory also creates
                ' the Rebates folder if it is missing.
                rutaorigen = rutaorigen + "\Rebates" + "\" + Me.NumeroContrato
                If Not Directory.Exists(rutaorigen) Then
                    Directory.CreateDirectory(rutaorigen)
                End If
                MsgBox("Los Archivos se almacenarán en" + vbCrLf + vbCrLf + rutaorigen, MsgBoxStyle.Information, "Ruta de Descarga")
                'PDF
                Dim myPdfDocFactura As New Document(PageSize.A4)
                Dim _filenameFND As String = Path.Combine(rutaorigen, NumeroContrato & ".pdf")
                ' FileMode.Create overwrites an earlier PDF for the same contract. The file is
                ' only complete after the document and its stream are closed.
                Dim myPdfStream As New FileStream(_filenameFND, FileMode.Create)
                Dim myPdfWriterFac As PdfWriter = PdfWriter.GetInstance(myPdfDocFactura, myPdfStream)

                miBackWorker.IniciarModal(2)

                Try
                    myPdfDocFactura.Open()
                    Dim urlImagenBlob As String = ""

                    'Primero mostrar imagenes agregadas a continuación
                    ' Usar ABC_Blobs para descargar el blob
                    Dim objRebatesBlobs As New ABC_Blobs()

                    ' Iterar por cada fila en el DataGridView dgvFacturasFirmadas
                    For Each row As DataGridViewRow In dgvFacturasFirmadas.Rows
                        urlImagenBlob = row.Cells("ColImg").Value.ToString() ' Obtener el valor de la columna ColImg

                        ' Verificar si la URL del blob no está vacía
                        If Not String.IsNullOrEmpty(urlImagenBlob) Then
                            ' Rows are processed one at a time in grid order, so page order follows
                            ' the grid. A failed download shows a message and skips that row, and the
                            ' PDF is still produced.
                            Dim blobContent As Byte() = Await objRebatesBlobs.GetBlobContentAsyncFacturas(urlImagenBlob)

                            ' Verificar si se obtuvo el contenido del blob
                            If blobContent IsNot Nothing Then


                                Using ms As New MemoryStream(blobContent)
                                    Dim myImage As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                                    ' Rotar la imagen si es horizontal (ancho > alto)
                                    If myImage.Width > myImage.Height Then
                                        ' RotateFlip changes the bitmap in place. Square images are
                                        ' not rotated, and only landscape ones are turned to portrait
                                        ' to fit the portrait page.
                                        myImage.RotateFlip(RotateFlipType.Rotate90FlipNone) ' Rota 90 grados
                                    End If
                                    ' Convertir System.Drawing.Image a iTextSharp.text.Image
                                    Dim pdfImage As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(Conexiones.ImageToByteArray(myImage))
                                    myImage.Dispose()
                                    ' Ajustar el tamaño de la imagen en el PDF
                                    pdfImage.ScaleToFit(myPdfDocFactura.PageSize.Width - myPdfDocFactura.LeftMargin - myPdfDocFactura.RightMargin,
                                                        myPdfDocFactura.PageSize.Height - myPdfDocFactura.TopMargin - myPdfDocFactura.BottomMargin) ' Ajustar al área imprimible del PDF
                                    pdfImage.Alignment = Element.ALIGN_MIDDLE
                                    ' Agregar la imagen al PDF
                                    myPdfDocFactura.Add(pdfImage)
                                End Using
                            Else
                                ' Manejar el caso en que el blob no se encuentre o haya un error
                                MsgBox("El blob no se encontró o hubo un error al obtenerlo.")
                            End If
                        End If
                    Next

                    ' The document must be closed before opening it, or the viewer gets an unfinished
                    ' file.
                    myPdfDocFactura.Close()
                Catch ex As Exception
                    ' An image that cannot be read or added ends the PDF here: the file is released,
                    ' the wait dialog closed and the error shown instead of the success message.
                    myPdfStream.Close()
                    miBackWorker.CancelarModal()
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Error ( btnPdf )")
                    Exit Sub
                End Try
                myPdfStream.Close()

                AbrirEnNavegador(_filenameFND)
                miBackWorker.CancelarModal()

                MsgBox("Se Genero el archivo PDF para el Rebate " + Me.NumeroContrato, MsgBoxStyle.Information, "Informacion")
                Exit Sub
            End If
            Exit Sub
        Else
            MsgBox("Debes especificar un Periodo , Favor de verificar antes de continuar", MsgBoxStyle.Information, "Informacion")
            Exit Sub
        End If
    End Sub

    Private Async Sub dgvFacturasFirmadas_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFacturasFirmadas.CellClick
        ' Validar si está ocupado
        If Me.iOcupado = 1 Then Exit Sub

        ' Validar si el índice de la fila es negativo
        If e.RowIndex < 0 Then Exit Sub

        cmdRefrescar.Enabled = False

        ' Validar si la columna clickeada es "ColVerIMG"
        If Me.dgvFacturasFirmadas.Columns(e.ColumnIndex).Name.Trim = "ColVerIMG" Then
            Dim lcAbrirIMG As String = ""
            lcAbrirIMG = dgvFacturasFirmadas.Rows(dgvFacturasFirmadas.CurrentCell.RowIndex).Cells("ColVerIMG").Value.ToString()
            Dim directoryPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            ' Only cells showing "VER IMG" trigger a download.
            If lcAbrirIMG = "VER IMG" Then
                Me.iOcupado = 1

                ' Iniciar el backworker
                miBackWorker.IniciarModal(2)

                ' Obtener el valor de la columna ColImg
                Dim rutaImagenBlob As String = dgvFacturasFirmadas.Rows(dgvFacturasFirmadas.CurrentCell.RowIndex).Cells("ColImg").Value.ToString()

                ' Crear una instancia de ABC_Blobs para descargar el blob
                Dim objRebatesBlobs As New ABC_Blobs()
                ' Obtener el contenido del blob como byte array
                Dim blobContent As Byte() = Await objRebatesBlobs.GetBlobContentAsyncFacturas(rutaImagenBlob)

                ' Verificar si el blob fue descargado exitosamente
                If blobContent IsNot Nothing Then
                    ' Guardar el archivo en una ubicación temporal
                    Dim extension As String = Path.GetExtension(rutaImagenBlob)
                    ' A GUID name keeps repeated opens from colliding. Keeping the blob's
                    ' extension lets the shell pick the associated viewer.
                    Dim tempFilePath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & extension)
                    File.WriteAllBytes(tempFilePath, blobContent)

                    ' Abrir el archivo desde la ubicación temporal
                    ' The file path opens through its Windows file association.
                    AbrirEnNavegador(tempFilePath)
                Else
                    ' Manejar el caso en que el blob no se encuentre o haya un error
                    MsgBox("El blob no se encontró o hubo un error al obtenerlo.")
                End If

                ' Cancelar el backworker
                miBackWorker.CancelarModal()

                ' Establecer estado a desocupado
                Me.iOcupado = 0
            End If
        End If

        ' Habilitar el botón de refrescar
        cmdRefrescar.Enabled = True
    End Sub

End Class
