Public Class FrmDate
    Private Sub FrmDate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DTP1.CustomFormat = "yyyy/MM/dd"
        DTP1.Format = DateTimePickerFormat.Custom
        DTP1.MinDate = CDate("2021-01-01")

        ' The value starts at now, so this clamps it to yesterday and raises ValueChanged, filling
        ' mDate.
        DTP1.MaxDate = Date.Now.AddDays(-1)
        DTP1.Select()
        ' Alt+Down opens the calendar once the form is shown and active; it needs the focus set just above.
        BeginInvoke(Sub() SendKeys.Send("%{DOWN}"))
    End Sub

    Private Sub BtnRead_Click(sender As Object, e As EventArgs) Handles BtnRead.Click
        mCancelDate = False
        Me.Close()
    End Sub

    Private Sub DTP1_ValueChanged(sender As Object, e As EventArgs) Handles DTP1.ValueChanged
        mDate = DTP1.Value.ToString("yyyyMMdd")
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        mCancelDate = True
        Me.Close()
    End Sub
End Class
