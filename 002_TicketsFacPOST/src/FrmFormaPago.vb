' Maps point-of-sale PLU codes, read from the SQL Server PdvPlu table, to payment-method codes
' from the SQLite c_FormaPago catalog, and keeps each pair in the SQLite formasPago table. On load
' the form fills three grids: the catalog, the PLUs and the stored mappings. When a row is
' entered, the RowEnter handlers copy its cells into the chosen fields. BtnAdd and BtnDelete act
' only on those fields. Every refresh ends in ClearSelection, so no row counts as chosen until the
' user clicks or keys onto one.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Newtonsoft.Json.JsonConvert

Public Class FrmFormaPago
    ''' <summary>
    ''' The rows chosen on DGVPlus, DGVCMetPag and DGVFormaPag; an empty string means no row was
    ''' chosen on that side.
    ''' </summary>
    Dim chosenPlu, chosenNoml As String
    Dim chosenFormaPago, chosenDescripcion As String
    ''' <summary>
    ''' Hold the four cells of the row entered on DGVFormaPag, by position (plu, noml, formaPago,
    ''' descripcion), matching the column order that BtnAdd's positional INSERT writes.
    ''' </summary>
    Dim chosenMappingPlu, chosenMappingNoml, chosenMappingFormaPago, chosenMappingDescripcion As String

    ''' <summary>
    ''' Each Show call ends in ClearSelection, which touches all three grids, so whichever grid is
    ''' bound last still leaves every grid with no current row.
    ''' </summary>
    Private Sub FrmFormaPago_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ShowCFormaPago()
        ShowPlus()
        ShowFormasPago()
    End Sub

    Sub ShowPlus()
        dtTicketsPlu = New DataTable
        Try
            Using Cnn As New SqlConnection(mStrBDPdvConn)
                ' Keeps only five-character codes beginning with 9: 90123 passes, while 9012 and
                ' 80123 are dropped.
                Dim daAdap As New SqlDataAdapter("SELECT pdvplu_cve, pdvplu_noml from PdvPlu WHERE SUBSTRING(dbo.Pdvplu.Pdvplu_cve, 1, 1) = '9' AND LEN(pdvplu_cve) = 5 ORDER BY pdvplu_cve ASC;", Cnn)
                daAdap.Fill(dtTicketsPlu)
            End Using
        Catch excepcion As Exception
            ' On a failed query the message is shown and the grid is still bound, to the empty
            ' table created above.
            MsgBox(excepcion.Message)
        End Try
        ' dgvFormat later looks for a column named cve to relabel it plu, so the column names this
        ' call returns decide whether that header changes.
        dtTicketsPlu = Trim_Datatable_RenameColumn(dtTicketsPlu, "PdvPlu_")
        ClearSelection()
        ' The grid is unbound and formatted, then bound and formatted again, because the column
        ' loop in dgvFormat only sees columns that exist at the time of the call.
        DGVPlus.DataSource = Nothing
        dgvFormat(DGVPlus)
        DGVPlus.DataSource = dtTicketsPlu
        dgvFormat(DGVPlus)
        ClearSelection()

    End Sub

    Sub ShowCFormaPago()
        ' SELECT * means the table's own column order decides which values DGVCMetPag_RowEnter
        ' reads as Cells(0) and Cells(1).
        strSQLQuery = "SELECT * FROM c_FormaPago order by c_FormaPago"
        dtTicketsc_formapago = New DataTable
        Try
            Using Cnn As New SQLiteConnection(mStrSQLiteConnString)
                Dim daadap As New SQLiteDataAdapter(strSQLQuery, Cnn)
                daadap.Fill(dtTicketsc_formapago)
            End Using
        Catch excepcion As Exception
            MsgBox(excepcion.Message)
        End Try
        ClearSelection()
        DGVCMetPag.DataSource = Nothing
        dgvFormat(DGVCMetPag)
        DGVCMetPag.DataSource = dtTicketsc_formapago
        dgvFormat(DGVCMetPag)
        ClearSelection()

    End Sub

    Sub ShowFormasPago()
        ' Shares strSQLQuery with the other commands on this form, so the text is set again right
        ' before each use.
        strSQLQuery = "SELECT * FROM formaspago order by plu asc"
        dtTicketsFormaspago = New DataTable
        Try
            Using Cnn As New SQLiteConnection(mStrSQLiteConnString)
                Dim daadap As New SQLiteDataAdapter(strSQLQuery, Cnn)
                daadap.Fill(dtTicketsFormaspago)
            End Using
        Catch excepcion As Exception
            MsgBox(excepcion.Message)
        End Try
        ClearSelection()
        DGVFormaPag.DataSource = Nothing
        dgvFormat(DGVFormaPag)
        DGVFormaPag.DataSource = dtTicketsFormaspago
        dgvFormat(DGVFormaPag)
        ClearSelection()
    End Sub

    ''' <summary>
    ''' Any exception while formatting is caught and ignored, leaving the grid partly styled and
    ''' with no message.
    ''' </summary>
    Sub dgvFormat(ByVal dgv As DataGridView)
        Try
            dgv.ReadOnly = True
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False
            'BORDE RETICULA
            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            'TAMAÑO FORMATO FILA
            dgv.RowTemplate.ReadOnly = True
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.False
            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = 55
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersVisible = True
            'COLOR FILAS
            Dim alternatingStyle As New DataGridViewCellStyle With {
                .BackColor = Color.White
            }
            dgv.RowsDefaultCellStyle.BackColor = Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = alternatingStyle
            'OCULTAR Y RENOMBRAR CX
            For Each col As DataGridViewColumn In dgv.Columns
                ' Names are compared in lower case, so Cve or CVE match as well.
                If col.Name.ToLower = "cve" Then
                    col.HeaderText = "plu"
                End If
                If col.Name.ToLower = "c_formapago" Then
                    col.HeaderText = "c_fp"
                End If
                ' A column named id is hidden, though it stays in the bound row's cells, so cell
                ' indexes still count it.
                If col.Name.ToLower = "id" Then col.Visible = False
            Next
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            dgv.AutoResizeColumns()
            dgv.ClearSelection()
            dgv.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        Try
            ' A PLU and a payment code must both be chosen; noml and descripcion may be empty.
            If (String.IsNullOrEmpty(chosenPlu) Or String.IsNullOrEmpty(chosenFormaPago)) Then Exit Sub
            ' In SQLite, INSERT OR REPLACE deletes a conflicting row only when the new row breaks
            ' a unique constraint; with no such constraint the pair is simply added.
            strSQLQuery = "INSERT OR REPLACE INTO formasPago VALUES (@plu, @noml, @formaPago, @descripcion)"
            Using Cnn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(strSQLQuery, Cnn)
                    Cnn.Open()
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@plu", DbType.String)
                    cmd.Parameters("@plu").Value = chosenPlu
                    cmd.Parameters.Add("@noml", DbType.String)
                    cmd.Parameters("@noml").Value = chosenNoml
                    cmd.Parameters.Add("@formaPago", DbType.String)
                    cmd.Parameters("@formaPago").Value = chosenFormaPago
                    cmd.Parameters.Add("@descripcion", DbType.String)
                    cmd.Parameters("@descripcion").Value = chosenDescripcion
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                    Cnn.Close()
                    ' Only the highlight is cleared; chosenPlu and chosenFormaPago keep their
                    ' values, so a second click writes the same pair again.
                    DGVPlus.ClearSelection()
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Runs after a failed insert too, so the mapping grid always reflects what the database
        ' holds.
        ShowFormasPago()
    End Sub

    Private Sub DGVPlus_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVPlus.RowEnter
        chosenPlu = String.Empty
        chosenNoml = String.Empty
        ' While ClearSelection leaves no selected row, a row made current by binding stays unchosen;
        ' a click or key on the focused grid chooses it, as RowEnter comes before the selection.
        If DGVPlus.SelectedRows.Count = 0 AndAlso Not DGVPlus.Focused Then Exit Sub
        ' A RowIndex of -1 can be passed for the header row, which has no data cells.
        If Not e.RowIndex >= 0 Then Exit Sub
        chosenPlu = DGVPlus.Rows(e.RowIndex).Cells(0).Value
        chosenNoml = DGVPlus.Rows(e.RowIndex).Cells(1).Value
    End Sub

    Private Sub DGVCMetPag_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVCMetPag.RowEnter
        chosenFormaPago = String.Empty
        chosenDescripcion = String.Empty
        If DGVCMetPag.SelectedRows.Count = 0 AndAlso Not DGVCMetPag.Focused Then Exit Sub
        If Not e.RowIndex >= 0 Then Exit Sub
        chosenFormaPago = DGVCMetPag.Rows(e.RowIndex).Cells(0).Value
        chosenDescripcion = DGVCMetPag.Rows(e.RowIndex).Cells(1).Value
    End Sub

    Private Sub DGVFormaPag_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVFormaPag.RowEnter
        chosenMappingPlu = String.Empty
        chosenMappingNoml = String.Empty
        chosenMappingFormaPago = String.Empty
        chosenMappingDescripcion = String.Empty
        ' Same guard as the other grids: a row made current by binding leaves all four mapping
        ' fields empty.
        If DGVFormaPag.SelectedRows.Count = 0 AndAlso Not DGVFormaPag.Focused Then Exit Sub
        If Not e.RowIndex >= 0 Then Exit Sub
        chosenMappingPlu = DGVFormaPag.Rows(e.RowIndex).Cells(0).Value
        chosenMappingNoml = DGVFormaPag.Rows(e.RowIndex).Cells(1).Value
        chosenMappingFormaPago = DGVFormaPag.Rows(e.RowIndex).Cells(2).Value
        chosenMappingDescripcion = DGVFormaPag.Rows(e.RowIndex).Cells(3).Value
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Try
            ' Only the PLU is checked, and the DELETE matches on plu alone, so if PLU 90123 has
            ' two mapping rows, both are removed.
            If String.IsNullOrEmpty(chosenMappingPlu) Then Exit Sub
            strSQLQuery = "DELETE FROM formasPago WHERE plu = @plu"
            Using Cnn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(strSQLQuery, Cnn)
                    Cnn.Open()
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@plu", DbType.String)
                    cmd.Parameters("@plu").Value = chosenMappingPlu
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                    Cnn.Close()
                    ' Clearing the fields makes a second Delete click do nothing until another
                    ' mapping row is entered.
                    chosenMappingPlu = String.Empty
                    chosenMappingNoml = String.Empty
                    chosenMappingFormaPago = String.Empty
                    chosenMappingDescripcion = String.Empty
                    ' Refreshing inside the Using block means a failure while reloading is
                    ' reported by the same MsgBox as a failed delete.
                    ShowFormasPago()
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binding can make a row current after the Show methods have already cleared the grids, so
    ''' selection is cleared again once binding completes.
    ''' </summary>
    Private Sub DGVPlus_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVPlus.DataBindingComplete
        ClearSelection()
    End Sub

    Private Sub DGVFormaPag_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVFormaPag.DataBindingComplete
        ClearSelection()
    End Sub

    Private Sub DGVCMetPag_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DGVCMetPag.DataBindingComplete
        ' Rebinding any single grid also clears the highlight and current cell of the other two.
        ClearSelection()
    End Sub
    ''' <summary>
    ''' Clears all three grids but not the stored chosen values, so after a refresh the last chosen
    ''' codes stay in force even though no row is highlighted.
    ''' </summary>
    Sub ClearSelection()
        ' ClearSelection alone leaves a current cell. Setting CurrentCell to Nothing as well means
        ' a click on the first row still raises RowEnter, since that row is no longer current.
        DGVPlus.ClearSelection()
        DGVPlus.CurrentCell = Nothing
        DGVFormaPag.ClearSelection()
        DGVFormaPag.CurrentCell = Nothing
        DGVCMetPag.ClearSelection()
        DGVCMetPag.CurrentCell = Nothing
    End Sub
End Class
