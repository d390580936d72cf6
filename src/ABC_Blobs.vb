Imports Azure.Storage.Blobs

''' <summary>
''' Files kept in Azure Blob Storage (invoice images). The connection string is the CadenaBlobs
''' setting, or TORREVIO_BLOBS in the environment when set.
''' </summary>
Public Class ABC_Blobs

    ''' <summary>
    ''' The content of the blob a URL names (account/container/blob), or Nothing when it cannot be
    ''' downloaded.
    ''' </summary>
    Public Async Function GetBlobContentAsyncFacturas(ByVal url As String) As Task(Of Byte())
        Try
            Dim Cadena As String = Environment.GetEnvironmentVariable("TORREVIO_BLOBS")
            If String.IsNullOrEmpty(Cadena) Then Cadena = My.Settings.CadenaBlobs
            Dim Partes As New BlobUriBuilder(New Uri(url))
            Dim Blob As New BlobClient(Cadena, Partes.BlobContainerName, Partes.BlobName)
            Dim Respuesta = Await Blob.DownloadContentAsync()
            Return Respuesta.Value.Content.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
