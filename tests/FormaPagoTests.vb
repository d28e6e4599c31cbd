Imports TicketsFacPOST

Public Class FormaPagoTests
    Public Sub New()
        ' The plu table is emptied so that only the five keys below exist.
        Fresh()
        PdvExecute("DELETE FROM PdvPlu")
        ' Only 90001 and 90002 are expected in the form's list, so the other three keys check
        ' which ones it leaves out. The trailing spaces on EFECTIVO check that names are trimmed.
        For Each plu In {"90001|EFECTIVO  ", "90002|TARJETA", "9003|CORTO", "80001|OTRO", "900010|LARGO"}
            PdvExecute("INSERT INTO PdvPlu (Pdvplu_cve, Pdvplu_noml) VALUES (@p0, @p1)", plu.Split("|"c)(0), plu.Split("|"c)(1))
        Next
    End Sub

    ''' <summary>Chooses a row as a click on it does.</summary>
    Private Sub Choose(grid As DataGridView, row As Integer)
        grid.Rows(row).Selected = True
        grid.CurrentCell = grid.Rows(row).Cells(0)
    End Sub

    Private Function Mappings() As String()
        ' Ordering by plu makes the assertions independent of insert order.
        Return Rows("SELECT plu, noml, formaPago, descripcion FROM formaspago ORDER BY plu")
    End Function

    <Fact>
    Public Sub ListsAddsReplacesAndDeletesMappings()
        Using frm As New FrmFormaPago
            frm.Show()
            Dim plus As DataGridView = Find(Of DataGridView)(frm, "DGVPlus")
            Dim catalogo As DataGridView = Find(Of DataGridView)(frm, "DGVCMetPag")
            Dim formas As DataGridView = Find(Of DataGridView)(frm, "DGVFormaPag")
            Assert.Equal({"plu", "noml"}, plus.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
            ' This reads the shared table the form filled, and it shows EFECTIVO already trimmed.
            Assert.Equal({"90001|EFECTIVO", "90002|TARJETA"}, dtTicketsPlu.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            Assert.Equal(22, catalogo.Rows.Count)

            ' A click right after the load: the grid takes the focus and raises RowEnter before it selects the row.
            plus.Focus()
            ' Raising RowEnter for row 1 before any selection reproduces a click's event order.
            ' The mapping must go to 90002 (row 1) even though no row is selected yet.
            Invoke(frm, "DGVPlus_RowEnter", plus, New DataGridViewCellEventArgs(0, 1))
            Choose(catalogo, 3)
            Find(Of Button)(frm, "BtnAdd").PerformClick()
            ' A mapping stores the PLU, its name, the catalogue code and its description.
            Assert.Equal({"90002|TARJETA|04|Tarjeta de credito"}, Mappings())
            Assert.Equal(1, formas.Rows.Count)

            Choose(plus, 0)
            Choose(catalogo, 0)
            Find(Of Button)(frm, "BtnAdd").PerformClick()
            Choose(plus, 1)
            Choose(catalogo, 17)
            Find(Of Button)(frm, "BtnAdd").PerformClick()
            ' Adding 90002 again with another catalogue row replaces "04" by "28", leaving one
            ' mapping per PLU.
            Assert.Equal({"90001|EFECTIVO|01|Efectivo", "90002|TARJETA|28|Tarjeta de debito"}, Mappings())

            Choose(formas, 1)
            ' Grid row 1 is 90002's mapping, so only the cash one remains.
            Find(Of Button)(frm, "BtnDelete").PerformClick()
            Assert.Equal({"90001|EFECTIVO|01|Efectivo"}, Mappings())
            Assert.Equal(1, formas.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsDoNothingWithNothingChosen()
        ' The mapping exists beforehand, so a Delete acting without a chosen row would show up as
        ' a missing row.
        LocalQuery("INSERT INTO formaspago VALUES ('90001', 'EFECTIVO', '01', 'Efectivo')")
        Using frm As New FrmFormaPago
            frm.Show()
            Choose(Find(Of DataGridView)(frm, "DGVPlus"), 1)
            ' The zero from DismissingDialogs together with the unchanged table show that neither
            ' button acted with only a PLU chosen.
            Assert.Equal(0, DismissingDialogs(Sub()
                                                  Find(Of Button)(frm, "BtnAdd").PerformClick()
                                                  Find(Of Button)(frm, "BtnDelete").PerformClick()
                                              End Sub))
            Assert.Equal({"90001|EFECTIVO|01|Efectivo"}, Mappings())
        End Using
    End Sub
End Class
