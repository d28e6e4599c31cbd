Imports Microsoft.Win32.TaskScheduler
Imports TicketsFacPOST

Public Class MainFormTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts from Fresh().
        Fresh()
    End Sub

    <Fact>
    Public Sub StartReadsTheIniIntoTheBoxes()
        Using frm As New FrmMain
            frm.Show()
            Assert.Equal("127.0.0.1,14330", Find(Of TextBox)(frm, "TxbSvrSql").Text)
            Assert.Equal("http://localhost/insertarFactura", Find(Of TextBox)(frm, "TxbUri").Text)
            Assert.Equal("tickets-token", Find(Of TextBox)(frm, "TxbToken").Text)
            Assert.Contains("Datos leidos correctamente.", Find(Of TextBox)(frm, "TxbTask").Text)
            ' Loading creates the local database, whose c_FormaPago catalogue holds 22 rows.
            Assert.True(File.Exists(mPathAppDocs + "TicketsPOST.db"))
            Assert.Equal(22, LocalQuery("SELECT * FROM c_FormaPago").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutIniSaysSoAndCloses()
        File.Delete(mPathINIFile)
        Using frm As New FrmMain
            ' Without the INI file, exactly one dialog is expected, after which the form is closed
            ' or hidden.
            Assert.Equal(1, DismissingDialogs(Sub() frm.Show()))
            Assert.True(frm.IsDisposed OrElse Not frm.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub GrabarWritesTheBoxesAndReadsThemBack()
        Using frm As New FrmMain
            frm.Show()
            ' The trailing space checks that the server name is trimmed. The INI line must end
            ' right after 14331.
            Find(Of TextBox)(frm, "TxbSvrSql").Text = "127.0.0.1,14331 "
            Find(Of TextBox)(frm, "TxbUri").Text = "http://localhost/otra"
            Find(Of TextBox)(frm, "TxbToken").Text = "otro-token"
            Find(Of Button)(frm, "BtnSave").PerformClick()
            Assert.Contains("Datos grabados correctamente.", Find(Of TextBox)(frm, "TxbTask").Text)
        End Using
        Dim ini As String = File.ReadAllText(mPathINIFile)
        Assert.Contains("Instancia=127.0.0.1,14331" & Environment.NewLine, ini)
        Assert.Contains("UriInsertarFactura=http://localhost/otra", ini)
        Assert.Contains("Token=otro-token", ini)
        ' SaveIniFile does not write TokenTesting, so the value already in the file survives.
        Assert.Contains("TokenTesting=tickets-testing-token", ini)
        Assert.Contains("Initial Catalog=Pdv", mStrBDPdvConn)
        ' Saving rebuilds the connection string from the new server while keeping the database
        ' name from the file.
        Assert.Contains("Data Source=127.0.0.1,14331;", mStrBDPdvConn)
    End Sub

    <Fact>
    Public Sub TokenLabelShowsAndHidesTheToken()
        Using frm As New FrmMain
            frm.Show()
            Dim token As TextBox = Find(Of TextBox)(frm, "TxbToken")
            ' The token starts masked, and each click on its label toggles the mask.
            Assert.True(token.UseSystemPasswordChar)
            Invoke(frm, "LblToken_Click", frm, EventArgs.Empty)
            Assert.False(token.UseSystemPasswordChar)
            Invoke(frm, "LblToken_Click", frm, EventArgs.Empty)
            Assert.True(token.UseSystemPasswordChar)
        End Using
    End Sub

    <Fact>
    Public Sub CrearTareaRegistersTheDailyTask()
        ' The expected schedule is daily at 07:00, starting tomorrow, as DailyTrigger.ToString
        ' words it.
        Dim trigger As String = "Datos de tarea programada: ( At 07:00 every 1 day(s), starting " & Date.Today.AddDays(1).ToString("yyyy-MM-dd") & " )"
        Using frm As New FrmMain
            frm.Show()
            Find(Of Button)(frm, "BtnCrear").PerformClick()
            Assert.Equal(trigger, Find(Of TextBox)(frm, "TxbTask").Text)
        End Using
        Using frm As New FrmMain
            frm.Show()
            ' A new form lists the registered task again at the end of its box.
            Assert.EndsWith(vbNewLine & trigger, Find(Of TextBox)(frm, "TxbTask").Text)
        End Using
        Dim task As Task = New TaskService().GetFolder("\").Tasks.Single(Function(t) t.Name = "TicketsPOST")
        ' The task runs the program with /post, the argument for an unattended run.
        Assert.Equal("/post", task.Definition.Actions(0).Arguments)
        Assert.EndsWith("TicketsFacPOST.exe", task.Definition.Actions(0).Path)
    End Sub

    <Fact>
    Public Sub TestingModeIsShownSavedAndReadBack()
        Using frm As New FrmMain
            frm.Show()
            Dim testing As CheckBox = Find(Of CheckBox)(frm, "ChkTesting")
            ' The Testing box stays hidden until the instance label is double-clicked.
            Assert.False(testing.Visible)
            Invoke(frm, "LblInstancia_DoubleClick", frm, EventArgs.Empty)
            Assert.True(testing.Visible)
            testing.Checked = True
            Assert.True(mBolTesting)
            ' Checking the box sets mBolTesting and writes Debug=1 at once, without Save.
            Assert.Contains("Debug=1", File.ReadAllText(mPathINIFile))
        End Using
        Using frm As New FrmMain
            frm.Show()
            Assert.True(Find(Of CheckBox)(frm, "ChkTesting").Checked)
            Find(Of Button)(frm, "BtnSave").PerformClick()
            ' The new form reads Debug back, and Save keeps Debug=1.
            Assert.Contains("Debug=1", File.ReadAllText(mPathINIFile))
        End Using
    End Sub

    <Fact>
    Public Sub FrmDateSetsTheDateOrTheCancel()
        Using frm As New FrmDate
            frm.Show()
            ' Opening FrmDate sets mDate to yesterday as yyyyMMdd.
            Assert.Equal(Date.Now.AddDays(-1).ToString("yyyyMMdd"), mDate)
            mCancelDate = True
            Find(Of Button)(frm, "BtnRead").PerformClick()
            ' Read clears the cancel flag, while Cancel sets it.
            Assert.False(mCancelDate)
        End Using
        Using frm As New FrmDate
            frm.Show()
            Find(Of Button)(frm, "BtnCancel").PerformClick()
            Assert.True(mCancelDate)
        End Using
    End Sub
End Class
