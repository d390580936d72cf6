''' <summary>
''' What the three exclusion dialogs of frmComisiones share: the list of keys of a com.*SCOM table
''' (salespeople, customers or articles that earn no commission), a pick list to add one and a
''' button to remove the selected one. Each dialog names its table, key and pick list.
''' </summary>
Public Class frmModal_ExclusionSCOM
    Inherits Form

    ''' <summary>
    ''' The grid is single-row, full-row select, so in btn_Quitar_Click the CurrentRow is exactly
    ''' the one row the user picked.
    ''' </summary>
    Friend WithEvents dgv_Excluidos As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' DropDownList lets the user pick only rows of the catalog that Load binds here; free text
    ''' cannot be entered.
    ''' </summary>
    Friend WithEvents cmb_Catalogo As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents btn_Agregar As New Button With {.Text = "Agregar", .Dock = DockStyle.Right}
    Friend WithEvents btn_Quitar As New Button With {.Text = "Quitar", .Dock = DockStyle.Bottom}

    ''' <summary>
    ''' These are set once by the constructor. Tabla and Clave are pasted into every SQL statement
    ''' as text, because table and column names cannot be passed as parameters.
    ''' </summary>
    Private ReadOnly Tabla, Clave, SqlCatalogo As String

    Protected Sub New(ByVal Titulo As String, ByVal TablaExclusion As String, ByVal ColumnaClave As String, ByVal SqlLista As String)
        Tabla = TablaExclusion
        Clave = ColumnaClave
        SqlCatalogo = SqlLista
        Text = Titulo
        Size = New Size(520, 420)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Dim Arriba As New Panel With {.Dock = DockStyle.Top, .Height = 26}
        Arriba.Controls.Add(cmb_Catalogo)
        Arriba.Controls.Add(btn_Agregar)
        ' The grid is added first, so it is docked last and fills whatever space is left after the
        ' top panel and the bottom Quitar button.
        Controls.Add(dgv_Excluidos)
        Controls.Add(Arriba)
        Controls.Add(btn_Quitar)
    End Sub

    Private Sub frmModal_ExclusionSCOM_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Catalogo As New DataTable
        Using da As New SqlClient.SqlDataAdapter(SqlCatalogo, Glb_cnnServer)
            da.Fill(Catalogo)
        End Using
        ' Assumes the catalog query returns the key first and a name second. For example, Articulo
        ' A1 with Descripcion "Tornillo" is shown as "A1 - Tornillo".
        Catalogo.Columns.Add("Texto", GetType(String), "Trim(Convert(" & Catalogo.Columns(0).ColumnName & ", 'System.String')) + ' - ' + Trim(Convert(" & Catalogo.Columns(1).ColumnName & ", 'System.String'))")
        cmb_Catalogo.DisplayMember = "Texto"
        cmb_Catalogo.ValueMember = Catalogo.Columns(0).ColumnName
        cmb_Catalogo.DataSource = Catalogo
        ' The combo is bound before the excluded list is loaded, so both are ready when the form
        ' appears.
        CargarExcluidos()
    End Sub

    Private Sub CargarExcluidos()
        Dim dt As New DataTable
        ' The exclusion table must have the key column and Nombre. The key comes first, because
        ' btn_Quitar_Click reads it from Cells(0).
        Using da As New SqlClient.SqlDataAdapter("SELECT " & Clave & ", Nombre FROM " & Tabla & " ORDER BY " & Clave, Glb_cnnServer)
            da.Fill(dt)
        End Using
        dgv_Excluidos.DataSource = dt
    End Sub

    Private Sub btn_Agregar_Click(sender As Object, e As EventArgs) Handles btn_Agregar.Click
        ' With an empty catalog, or nothing selected, no insert is attempted.
        If cmb_Catalogo.SelectedIndex < 0 Then Exit Sub
        Dim Fila As DataRowView = cmb_Catalogo.SelectedItem
        ' NOT EXISTS keeps each key once, so adding a key that is already excluded changes nothing
        ' and raises no error.
        Dim Cmd As New SqlClient.SqlCommand("INSERT INTO " & Tabla & " (" & Clave & ", Nombre, UsuarioAlta, FechaAlta) SELECT @Clave, @Nombre, @Usuario, @Fecha " &
                                            "WHERE NOT EXISTS (SELECT 1 FROM " & Tabla & " WHERE " & Clave & " = @Clave)", Glb_cnnServer)
        ' The key is trimmed before it is stored, so the DELETE and NOT EXISTS tests compare it
        ' without trailing spaces.
        Cmd.Parameters.AddWithValue("@Clave", Trim(Fila(0)))
        Cmd.Parameters.AddWithValue("@Nombre", Trim(Fila(1).ToString))
        Cmd.Parameters.AddWithValue("@Usuario", Glb_Usuario)
        Cmd.Parameters.AddWithValue("@Fecha", Date.Now)
        Cmd.ExecuteNonQuery()
        ' The grid is reloaded from the table rather than having a row appended, so it always
        ' reflects what is actually stored.
        CargarExcluidos()
    End Sub

    Private Sub btn_Quitar_Click(sender As Object, e As EventArgs) Handles btn_Quitar.Click
        If dgv_Excluidos.CurrentRow Is Nothing Then Exit Sub
        Dim Cmd As New SqlClient.SqlCommand("DELETE FROM " & Tabla & " WHERE " & Clave & " = @Clave", Glb_cnnServer)
        ' Cells(0) holds the key, because CargarExcluidos selects it first.
        Cmd.Parameters.AddWithValue("@Clave", dgv_Excluidos.CurrentRow.Cells(0).Value)
        Cmd.ExecuteNonQuery()
        CargarExcluidos()
    End Sub
End Class
