Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Newtonsoft.Json

''' <summary>
''' Reads a day's sales tickets from the point-of-sale database (mStrBDPdvConn) for the invoicing
''' service, each with the tax authority's payment form mapped from its payment PLU (formaspago).
''' </summary>
Public Class PdvTickets

    ''' <summary>
    ''' Returns TicketsInternal as JSON for the sale date fecha (yyyyMMdd, or "today"): status "200"
    ''' with the tickets, or another status and a msg on an error or a day without tickets.
    ''' </summary>
    Public Function GenerateTickets(fecha As String) As String
        ' Starting with an empty list keeps a ticketsResponse array in the JSON even when the
        ' status is 404 or 500.
        Dim result As New TicketsInternal With {.ticketsResponse = New List(Of recibo)}
        Try
            ' "today" takes the machine's current date. Any other text must be exactly yyyyMMdd,
            ' or ParseExact throws and the catch returns status 500 with the parse message.
            Dim desde As Date = If(fecha = "today", Date.Today, Date.ParseExact(fecha, "yyyyMMdd", Nothing))
            Dim dtTickets As New DataTable
            Using Cnn As New SqlConnection(mStrBDPdvConn)
                ' The half-open range from @desde up to the next midnight (@hasta) takes every
                ' time of the sale day. For example, 2026-11-02 13:00 falls in [2026-11-02,
                ' 2026-11-03), and the last second before midnight is not lost.
                Dim daAdap As New SqlDataAdapter("SELECT PdvTicket_folio, PdvTicket_fecha, PdvTicket_subtotal, PdvTicket_iva, PdvTicket_total, PdvTicket_descuento, PdvTicket_plu FROM PdvTicket WHERE PdvTicket_fecha >= @desde AND PdvTicket_fecha < @hasta ORDER BY PdvTicket_folio", Cnn)
                daAdap.SelectCommand.Parameters.AddWithValue("@desde", desde)
                daAdap.SelectCommand.Parameters.AddWithValue("@hasta", desde.AddDays(1))
                daAdap.Fill(dtTickets)
            End Using
            ' From here on the columns are read without their prefix (folio, fecha, plu…).
            ' Trimming also strips padding from plu so it can match the trimmed keys read below.
            dtTickets = Trim_Datatable_RenameColumn(dtTickets, "PdvTicket_")

            Dim formasPago As New Dictionary(Of String, String)
            Using Cnn As New SQLiteConnection(mStrSQLiteConnString)
                Cnn.Open()
                Using cmd As New SQLiteCommand("SELECT plu, formaPago FROM formaspago", Cnn)
                    Using reader As SQLiteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Keys are trimmed, and assignment by index means a repeated plu keeps
                            ' the last row's form instead of throwing.
                            formasPago(reader.GetString(0).Trim) = reader.GetString(1)
                        End While
                    End Using
                End Using
            End Using

            For Each row As DataRow In dtTickets.Rows
                ' A null plu becomes empty text, which matches no key and so takes "99".
                Dim plu As String = If(IsDBNull(row("plu")), String.Empty, CStr(row("plu")))
                ' The sale time is written as text. A PLU with no mapping gets form "99"; a null
                ' discount becomes 0.
                result.ticketsResponse.Add(New recibo With {
                    .folio = CStr(row("folio")),
                    .fecha = CDate(row("fecha")).ToString("yyyy-MM-dd HH:mm:ss"),
                    .subtotal = CDec(row("subtotal")),
                    .iva = CDec(row("iva")),
                    .total = CDec(row("total")),
                    .descuento = If(IsDBNull(row("descuento")), 0D, CDec(row("descuento"))),
                    .formaPago = If(formasPago.ContainsKey(plu), formasPago(plu), "99")})
            Next

            ' A day without tickets gives 404 and leaves success False.
            If result.ticketsResponse.Count = 0 Then
                result.status = "404"
                result.msg = "No hay tickets del " + desde.ToString("yyyy-MM-dd") + "."
            Else
                result.status = "200"
                result.success = True
                result.msg = result.ticketsResponse.Count.ToString + " tickets."
            End If
        Catch ex As Exception
            result.status = "500"
            result.msg = ex.Message
            ' Level 2 logs this as ERROR, with the requested date text for context.
            WriteActivityLog("GenerateTickets " + fecha, 2, ex)
        End Try
        ' Serialising outside the Try means every path, including a caught failure, returns JSON.
        Return JsonConvert.SerializeObject(result)
    End Function
End Class
