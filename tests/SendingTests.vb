Imports System.ComponentModel
Imports Newtonsoft.Json
Imports TicketsFacPOST

Public Class SendingTests
    Public Sub New()
        Fresh()
    End Sub

    Private Shared Sub AddTicket(folio As Integer, day As Date, subtotal As Decimal, plu As String)
        ' Each ticket is at 13:00 of the day, with VAT 16% and no discount. For example, 50.5
        ' gives VAT 8.08 and a total of 58.58.
        PdvExecute("INSERT INTO PdvTicket VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", folio, day.AddHours(13), subtotal, subtotal * 0.16D, subtotal * 1.16D, 0D, plu)
    End Sub

    ''' <summary>Sends the day's tickets with "Generar y Enviar Archivo" and returns what the box says.</summary>
    Private Shared Function Send(frm As FrmMain, day As Date) As String
        Find(Of DateTimePicker)(frm, "DtpSale").Value = day
        Find(Of Button)(frm, "BtnSend").PerformClick()
        Return Find(Of TextBox)(frm, "TxbTask").Text
    End Function

    Private Shared Function DataFiles(pattern As String) As String()
        ' The search covers the Data folder and every folder below it.
        Return Directory.GetFiles(mPathAppDocs + "Data", pattern, SearchOption.AllDirectories)
    End Function

    <Fact>
    Public Sub GenerateAndSendRecordsWhatWasInvoicedAndSendsNoFolioTwice()
        Dim day As Date = Date.Today.AddDays(-10)
        ' 90001 maps to "04". Ticket 102's plu 90077 has no mapping and must go as "99".
        LocalQuery("INSERT INTO formaspago VALUES ('90001', 'EFECTIVO', '04', 'Tarjeta de credito')")
        AddTicket(101, day, 100D, "90001")
        AddTicket(102, day, 50.5D, "90077")
        Using frm As New FrmMain
            frm.Show()
            Assert.StartsWith("POSTED ", Send(frm, day))
            ' The generated file is named tickets_yyyyMMdd_ followed by twelve characters.
            Dim tickets = JsonConvert.DeserializeObject(Of List(Of recibo))(File.ReadAllText(DataFiles("tickets_" & day.ToString("yyyyMMdd") & "_????????????.json").Single()))
            Assert.Equal({"101|04", "102|99"}, tickets.Select(Function(t) t.folio & "|" & t.formaPago))
            Assert.Single(DataFiles("*_sent.json"))
            Dim reply = JsonConvert.DeserializeObject(Of ResponseInsertarFacturaCyvelix)(File.ReadAllText(DataFiles("r-tickets_" & day.ToString("yyyyMMdd") & "_*_200_*.json").Single()))
            ' The service's reply covers both tickets in one invoice: 100 + 50.5 = 150.5.
            Assert.Equal(150.5D, reply.messages.data.factura.Single().subtotal)
            ' One send row records the first and last folio, the count, the reply code and the
            ' token used.
            Assert.Equal({"101|101|2|200|101|102|2|tickets-token"}, Rows("SELECT folioprimero, folioprimerofacturado, foliosenviados, codigorespuesta, folioprimero, folioultimo, foliosenviadosfacturados, token FROM envios"))
            ' One row per folio keeps the unit price, the VAT and the price with VAT.
            Assert.Equal({"101|100|16|116", "102|50.5|8.08|58.58"}, Rows("SELECT folio, precio_pu, iva_total, precio_pu_con_iva FROM folios ORDER BY folio"))

            AddTicket(103, day, 10D, "90001")
            Assert.StartsWith("POSTED ", Send(frm, day))
            ' The second send holds only the new folio 103, so folios already recorded are not
            ' sent again.
            Assert.Equal({"103|103|1|200"}, Rows("SELECT folioprimero, folioultimo, foliosenviados, codigorespuesta FROM envios WHERE id = 2"))
            Assert.Equal({"101", "102", "103"}, Rows("SELECT folio FROM folios ORDER BY folio"))
        End Using
    End Sub

    <Fact>
    Public Sub SendsAFileChosenInTheDialog()
        Dim file As String = mPathAppDocs + "tickets_20261102_chosen.json"
        ' A one-ticket file outside Data, as a user would pick it.
        IO.File.WriteAllText(file, JsonConvert.SerializeObject({New recibo With {.folio = "201", .subtotal = 10D, .iva = 1.6D, .total = 11.6D, .fecha = "2026-11-02 10:00:00", .formaPago = "01"}}))
        Using frm As New FrmMain
            frm.Show()
            ' The click opens the file dialog, which is dismissed. FileOk is then raised directly
            ' with the chosen name, as picking the file would.
            DismissingDialogs(Sub() Find(Of Button)(frm, "BtnSendFile").PerformClick())
            Dim dialog As OpenFileDialog = GetField(frm, "_OFDList")
            dialog.FileName = file
            Invoke(frm, "OFDList_FileOk", dialog, New CancelEventArgs)
            ' After posting, the file is renamed with a _sent suffix.
            Assert.Matches("^POSTED .*tickets_20261102_chosen_sent.json", Find(Of TextBox)(frm, "TxbTask").Text)
        End Using
        ' The sale date is recorded as midnight of 2026-11-02.
        Assert.Equal({"201|200"}, Rows("SELECT folioprimero, codigorespuesta FROM envios WHERE fechaventa = '2026-11-02 00:00:00'"))
        Assert.Equal({"201"}, Rows("SELECT folio FROM folios WHERE fechaventa = '2026-11-02 00:00:00'"))
    End Sub

    <Fact>
    Public Sub AutomaticRunSendsYesterdayAboveTheLastFolioAndExits()
        Dim yesterday As Date = Date.Today.AddDays(-1)
        For folio As Integer = 9000 To 9002
            AddTicket(folio, yesterday, 10D, "90001")
        Next
        Dim earlier As String = mPathAppDocs + "tickets_20261001_earlier.json"
        ' Uploading folio 9001 first makes it the last folio the service knows. The /post run must
        ' then send only 9002.
        File.WriteAllText(earlier, JsonConvert.SerializeObject({New recibo With {.folio = "9001", .subtotal = 1D, .total = 1D}}))
        Using frm As New FrmMain
            frm.Show()
            Assert.StartsWith("POSTED ", frm.UploadFile(earlier))
        End Using
        ' Clearing the pools leaves no connection of this process open on the database while the
        ' separate run uses it.
        Data.SQLite.SQLiteConnection.ClearAllPools()
        ' Runs the program under mono with /post, as the scheduled task would, and allows up to 60
        ' seconds.
        Using run As Process = Process.Start(New ProcessStartInfo("mono", """" + mPathAppDocs + "TicketsFacPOST.exe"" /post") With {.UseShellExecute = False})
            Assert.True(run.WaitForExit(60000))
        End Using
        Assert.Equal({"9002|9002|1|200"}, Rows("SELECT folioprimero, folioultimo, foliosenviados, codigorespuesta FROM envios WHERE fechaventa = '" & yesterday.ToString("yyyy-MM-dd") & " 00:00:00'"))
    End Sub

    <Fact>
    Public Sub LastFolioAnswersTheServiceOrWhyNot()
        Using frm As New FrmMain
            frm.Show()
            Invoke(frm, "BtnUltimoFolio_Click", frm, EventArgs.Empty)
            Dim answer() As String = Find(Of TextBox)(frm, "TxbTask").Text.Split(","c)
            Assert.Equal("True", answer(0))
            ' The reply is "True,last,next", where next is last + 1.
            Assert.Equal(CInt(answer(1)) + 1, CInt(answer(2)))
            mStrTokenTickets = "otro"
            ' A wrong token gives a posting error, while a URL that is not absolute is refused
            ' before any post.
            Assert.StartsWith("False,Error POSTING obtenerUltimoFolio:", frm.ObtenerUltimoFolio())
            mStrUriInsertarFactura = "localhost/insertarFactura"
            Assert.Equal("False,URL localhost/insertarFactura no es valido.", frm.ObtenerUltimoFolio())
        End Using
    End Sub

    <Fact>
    Public Sub LeerRespRecordsASentFileAndItsReply()
        Dim day As Date = Date.Today.AddDays(-11)
        AddTicket(401, day, 10D, "90001")
        AddTicket(402, day, 20D, "90001")
        Using frm As New FrmMain
            frm.Show()
            Assert.StartsWith("POSTED ", Send(frm, day))
            Dim sent As String = DataFiles("*_sent.json").Single()
            Dim reply As String = DataFiles("r-*.json").Single()
            ' Emptying both tables means the rows checked below come only from re-reading the
            ' files.
            LocalQuery("DELETE FROM envios; DELETE FROM folios")
            Dim dialog As OpenFileDialog = GetField(frm, "_OFDList")
            DismissingDialogs(Sub() Invoke(frm, "BtnLeerResp_Click", frm, EventArgs.Empty))
            dialog.FileName = sent
            ' Read Response asks first for the sent file, then for its reply.
            DismissingDialogs(Sub() Invoke(frm, "OFDList_FileOk", dialog, New CancelEventArgs))
            dialog.FileName = reply
            Invoke(frm, "OFDList_FileOk", dialog, New CancelEventArgs)
        End Using
        ' The rows are rebuilt from the files, including the invoiced range 401–402.
        Assert.Equal({"401|402|2|200|401|402|2"}, Rows("SELECT folioprimero, folioultimo, foliosenviados, codigorespuesta, folioprimerofacturado, folioultimofacturado, foliosenviadosfacturados FROM envios"))
        Assert.Equal({"401", "402"}, Rows("SELECT folio FROM folios WHERE fechaventa = '" & day.ToString("yyyy-MM-dd") & " 00:00:00' ORDER BY folio"))
    End Sub

    <Fact>
    Public Sub RefusedSendsAreRecordedWithTheirReply()
        Dim day As Date = Date.Today.AddDays(-12)
        AddTicket(601, day, 10D, "90001")
        Using frm As New FrmMain
            frm.Show()
            Find(Of TextBox)(frm, "TxbToken").Text = "otro"
            Assert.StartsWith("Error POSTING file: ", Send(frm, day))
            ' A refused send is still recorded, with its code 401 and the wrong token.
            Assert.Equal({"401|otro"}, Rows("SELECT codigorespuesta, token FROM envios"))
            Find(Of TextBox)(frm, "TxbToken").Text = "tickets-token"
            Assert.StartsWith("POSTED ", Send(frm, day))
            File.Delete(mPathAppDocs + "TicketsPOST.db")
            ' With the local database deleted, the earlier records are gone and 601 is posted
            ' again. The service then answers 409.
            Assert.StartsWith("Error POSTING file: ", Send(frm, day))
        End Using
        Assert.Equal({"409|tickets-token"}, Rows("SELECT codigorespuesta, token FROM envios"))
        ' A 409 reply records the send but no folio.
        Assert.Empty(Rows("SELECT folio FROM folios"))
        Dim refused = JsonConvert.DeserializeObject(Of ResponseErrorInsertarFacturaCyvelix)(File.ReadAllText(DataFiles("*_409_*.json").Single()))
        ' The refusal names folio 601 and gives a comment on why.
        Assert.Equal("601", refused.messages.data.Single().folio)
        Assert.NotEmpty(refused.messages.data.Single().comentarios)
    End Sub

    <Fact>
    Public Sub TestingModeSendsWithTheTestingToken()
        Dim day As Date = Date.Today.AddDays(-13)
        AddTicket(701, day, 10D, "90001")
        Using frm As New FrmMain
            frm.Show()
            ' Testing mode sends with the testing token and puts "testing" in the reply file's
            ' name.
            Find(Of CheckBox)(frm, "ChkTesting").Checked = True
            Assert.StartsWith("POSTED ", Send(frm, day))
        End Using
        Assert.Single(DataFiles("r-tickets_*_testing__200_*.json"))
        Assert.Equal({"tickets-testing-token"}, Rows("SELECT token FROM envios"))
    End Sub

    <Fact>
    Public Sub NothingIsSentForADayWithoutTicketsOrAnInvalidUri()
        Dim day As Date = Date.Today.AddDays(-14)
        Using frm As New FrmMain
            frm.Show()
            ' A day without tickets stops at generation, with GenerateTickets' 404 and its
            ' message.
            Assert.Matches("^Error Generating file: .*tickets_" & day.ToString("yyyyMMdd") & "_.*\.json - 404 - No hay tickets", Send(frm, day))
            AddTicket(801, day, 10D, "90001")
            Find(Of TextBox)(frm, "TxbUri").Text = "ftp://localhost/insertarFactura"
            ' The ftp scheme fails the http/https check, so nothing is sent or recorded.
            Assert.Equal("URL ftp://localhost/insertarFactura no es valido.", Send(frm, day))
        End Using
        Assert.Empty(Rows("SELECT id FROM envios"))
    End Sub
End Class
