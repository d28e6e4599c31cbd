Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Net.Http
Imports System.Web
Imports Microsoft.Win32.TaskScheduler
Imports MadMilkman.Ini
Imports System.Guid
Imports System.Text
Imports Newtonsoft
Imports Newtonsoft.Json
Imports TalraVo
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SQLite


''' <summary>
''' Exports tickets and uploads them, either from a Windows form or unattended when started with an
''' argument beginning with /p. SendFile asks PdvTickets to generate a day's tickets as JSON, writes
''' them under Data, and passes the file to UploadFile. UploadFile drops folios already recorded as
''' invoiced in the local SQLite folios table, POSTs the rest with a token header, saves the
''' response under Data\Responses\&lt;year&gt;, and records the send in envios along with the
''' invoiced folios the server returns. ObtenerUltimoFolio supplies the server's folio counters,
''' which serve both as a filter and as a logged value. LeerJsonRespuesta replays a saved send and
''' its response into the same tables through a two-step file dialog. Settings live in module-level
''' m* variables that the INI helpers load and save, and Create_task registers a daily run of the
''' executable.
''' </summary>
Public Class FrmMain


    ''' <summary>
    ''' One TaskService instance lives as long as the form and is shared by List_task and
    ''' Create_task.
    ''' </summary>
    Dim ts As TaskService = New TaskService
    ''' <summary>
    ''' Used both to register the daily task and to find it again in the root folder, so the two
    ''' uses always agree.
    ''' </summary>
    Dim strNombreTarea As String = "TicketsPOST"
    Dim taskStartTime As DateTime
    ''' <summary>
    ''' Tells OFDList_FileOk what the shared file dialog is for: 1 uploads the chosen file, 2 feeds
    ''' the LeerJsonRespuesta replay.
    ''' </summary>
    Dim intLeerJson As Integer
    ''' <summary>
    ''' Step of the two-dialog replay in LeerJsonRespuesta: 1 expects the sent tickets file, 2
    ''' expects the saved response.
    ''' </summary>
    Dim stepj As Integer

    ''' <summary>
    ''' Set only in unattended runs. UploadFile then also drops folios that are not above the
    ''' server's reported current folio.
    ''' </summary>
    Dim bolAuto As Boolean = False
    ''' <summary>
    ''' Seconds allowed for the upload POST; 600 gives a ten-minute HttpClient timeout.
    ''' </summary>
    Dim timeout As Int32 = 600
    ''' <summary>
    ''' Carries the sent tickets JSON from step 1 to step 2 of LeerJsonRespuesta. UploadFile
    ''' declares a local with the same name that hides this field.
    ''' </summary>
    Dim jsonToSend As String
    ''' <summary>
    ''' Sale date parsed from the sent file's name in step 1 of LeerJsonRespuesta and reused in step
    ''' 2 for the SQLite rows.
    ''' </summary>
    Dim dtFechaVenta

    ''' <summary>
    ''' Prepares the controls and loads the INI. It then either runs an unattended send and requests
    ''' exit, or shows the settings and task status for interactive use.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BtnUltimoFolio.Visible = False
        BtnLeerResp.Visible = False
        VarsSubs.RunningSystem = "Tickets"
        Dim StrCheckIni As String = String.Empty
        Dim strCheckDayTic As String = String.Empty
        TxbTask.Clear()
        ' The sale date cannot be in the future and defaults to yesterday, so both the send button
        ' and the unattended run send the previous day's tickets unless the date is changed.
        DtpSale.MaxDate = DateTime.Now
        DtpSale.Value = DateTime.Now.AddDays(-1)
        DtpSale.Enabled = True

        TxbUri.ReadOnly = True
        TxbToken.ReadOnly = True

        ' Controls are filled only after a successful INI read; on failure the form logs the
        ' problem, alerts the user and closes.
        If ReadIniFile(mPathINIFile, False) Then
            StrCheckIni = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos leidos correctamente."

            ' Any argument starting with /p triggers the automatic path. The task registered by
            ' Create_task passes /post, which matches. SendFile finishes synchronously before
            ' Application.Exit is requested.
            For commandNum = 0 To Environment.GetCommandLineArgs.Count - 1
                If Environment.GetCommandLineArgs(commandNum).StartsWith("/p") Then
                    bolAuto = True
                    SendFile(DtpSale.Value.ToString("yyyyMMdd"))
                    Application.Exit()
                End If
            Next

            TxbSvrSql.Text = mStrPdvSvrSQL
            TxbUri.Text = mStrUriInsertarFactura
            TxbToken.Text = mStrTokenTickets
            ChkTesting.CheckState = mBolDebug


            ' The status box shows the INI result followed by the scheduled task's trigger text,
            ' or the message from List_task.
            strCheckDayTic = List_task()

        Else
            VarsSubs.WriteActivityLog("Error reading IniFile.", 2, Nothing)
            MsgBox("Error leyendo configuracion!.")
            Me.Close()
        End If
        TxbTask.Text = StrCheckIni & vbNewLine & strCheckDayTic
    End Sub
    ''' <summary>
    ''' Scans the root task folder for strNombreTarea and returns a status line built from the
    ''' task's first trigger. Each non-matching task sets the "not found" text, and a match
    ''' overwrites it and stops the loop, so an empty folder returns an empty string. Any scheduler
    ''' exception returns its message instead.
    ''' </summary>
    Function List_task() As String
        Dim tsk As String = String.Empty
        Try
            Dim taskFolder As TaskFolder = ts.GetFolder("\")
            For Each Task In taskFolder.Tasks
                If Task.Name.ToString = strNombreTarea Then
                    ' Item(0) needs the task to have at least one trigger, which tasks made by
                    ' Create_task have.
                    tsk = "Datos de tarea programada: ( " + Task.Definition.Triggers.Item(0).ToString + " )"
                    Exit For
                Else
                    tsk = "Datos de tarea programada: ( No se encuentra tarea programada )"
                End If

            Next Task
        Catch ex As Exception
            tsk = ex.Message
        End Try
        Return tsk
    End Function
    ''' <summary>
    ''' Registers a daily task named strNombreTarea that starts tomorrow at 07:00, runs this
    ''' executable with /post, may wake the machine, starts late if a run was missed, and runs at
    ''' the highest run level.
    ''' </summary>
    Sub Create_task()
        Dim horario As String
        Dim manana As Date
        manana = Date.Today
        manana = manana.AddDays(1)
        ' Builds tomorrow's date as yyyy-MM-dd and appends 07:00. ParseExact below reads it back
        ' with the matching pattern, so the two formats must stay in step.
        horario = manana.ToString("yyyy-MM-dd") + " " + "07:00"

        Try
            Dim td As TaskDefinition = ts.NewTask()
            Dim strFileToExec As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            td.RegistrationInfo.Description = "Generacion y envio de tickets."
            Dim Fecha As DateTime = DateTime.ParseExact(horario, "yyyy-MM-dd HH:mm", Nothing)
            td.Triggers.Add(New DailyTrigger() With {.DaysInterval = 1, .Enabled = True, .StartBoundary = Fecha})
            ' CurDir becomes the scheduled run's working directory, so it is whatever directory
            ' was current when the button was pressed.
            td.Actions.Add(New ExecAction(strFileToExec, "/post", CurDir))
            td.Settings.Enabled = True
            td.Settings.WakeToRun = True
            td.Settings.ExecutionTimeLimit = Nothing
            td.Settings.StartWhenAvailable = True
            td.Settings.AllowDemandStart = True
            td.Principal.RunLevel = TaskRunLevel.Highest
            ts.RootFolder.RegisterTaskDefinition(strNombreTarea, td)
        Catch ex As Exception
            ' The computed start string is appended to the error, which helps tell a date problem
            ' from a registration one.
            MsgBox(ex.Message + horario)
        End Try

    End Sub

    ''' <summary>
    ''' After registering, the status box is refreshed from the scheduler, so it shows what was
    ''' actually stored.
    ''' </summary>
    Private Sub BtnCrear_Click(sender As Object, e As EventArgs) Handles BtnCrear.Click
        TxbTask.Clear()
        Create_task()
        TxbTask.Text = List_task()
    End Sub

    Private Sub Label29_DoubleClick(sender As Object, e As EventArgs)
        ts.StartSystemTaskSchedulerManager()
    End Sub

    ''' <summary>
    ''' Saves the edited settings first, so SendFile and UploadFile read the current URI, token and
    ''' server from the module variables.
    ''' </summary>
    Private Sub BtnSend_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        SaveIni(False)
        SendFile(DtpSale.Value.ToString("yyyyMMdd"))
    End Sub

    ''' <summary>
    ''' Generates tickets for a yyyyMMdd date, writes them under Data, and uploads them only when
    ''' the generator reports status "200". The outcome text goes to TxbTask rather than being
    ''' returned.
    ''' </summary>
    Public Sub SendFile(Optional fecha As String = "today")
        Dim fileId As String
        Dim strubicacion As String
        'generar un json con los datos de los tickets
        fileId = Guid.NewGuid().ToString().Split("-")(4)
        ' With a date, the name is tickets_<date>_<id>.json. UploadFile parses the second
        ' underscore-separated part as yyyyMMdd, so it depends on this dated form.
        If fecha <> "today" Then
            strubicacion = mPathAppDocs + "Data" + "\" + "tickets_" + fecha + "_" + fileId + ".json"
        Else
            strubicacion = mPathAppDocs + "Data" + "\" + "tickets_" + fileId + ".json"
        End If

        TxbTask.Clear()

        Dim PdvTicks As New PdvTickets

        WriteActivityLog("Generando Tickets...", 0, Nothing)

        Dim rvttickets As String = PdvTicks.GenerateTickets(fecha)

        WriteActivityLog("Ticket generados...", 0, Nothing)

        ' GenerateTickets returns a wrapper carrying status, msg and the tickets; only
        ' ticketsResponse is written to the file.
        Dim ticketsInternal As PdvOrders_Structures.TicketsInternal = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PdvOrders_Structures.TicketsInternal)(rvttickets)

        ' CreateDirectory has no effect when the folder already exists, so this can run on every
        ' send.
        Directory.CreateDirectory(mPathAppDocs + "Data")

        Dim serializedResult As String = Newtonsoft.Json.JsonConvert.SerializeObject(ticketsInternal.ticketsResponse, Formatting.Indented)
        ' A write failure is only logged. The upload below then finds no file and returns early.
        Try
            File.WriteAllText(strubicacion, serializedResult, System.Text.Encoding.UTF8)
        Catch ex As Exception
            WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
        End Try

        Dim msg As String
        If ticketsInternal.status = "200" Then
            msg = UploadFile(strubicacion)
        Else
            msg = "Error Generating file: " + strubicacion + " - " + ticketsInternal.status + " - " + ticketsInternal.msg
            WriteActivityLog(msg, 2, Nothing)
        End If

        TxbTask.Text = msg
        ' The module flag mTicketDate is cleared after every send, as OFDList_FileOk also does
        ' after an upload.
        mTicketDate = False
    End Sub


    ''' <summary>
    ''' Inserts one row describing a send into envios and returns its rowid. It returns -1 when any
    ''' step fails, and the exception is logged.
    ''' </summary>
    Function SaveEnviosSqlLite(fechaventa As Date, folioprimero As Integer, folioultimo As Integer, foliosenviados As Integer, codigorespuesta As Integer, obtenerultimofolio As Integer, token As String, folioprimerofacturado As String, folioultimofacturado As String, foliosenviadosfacturados As String) As Integer
        Dim EnvioId As Integer = -1
        Try

            ' Both statements run in one command. ExecuteScalar returns the SELECT's value, which
            ' is the rowid of this connection's insert.
            strSQLQuery = "INSERT INTO envios (fechaventa, folioprimero, folioultimo, foliosenviados, codigorespuesta, obtenerultimofolio, token, folioprimerofacturado, folioultimofacturado, foliosenviadosfacturados)
                           VALUES (@fechaventa, @folioprimero, @folioultimo, @foliosenviados, @codigorespuesta, @obtenerultimofolio, @token, @folioprimerofacturado, @folioultimofacturado, @foliosenviadosfacturados);
                           SELECT LAST_INSERT_ROWID();"

            Using con As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(strSQLQuery, con)
                    con.Open()
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@fechaventa", DbType.DateTime)
                    cmd.Parameters("@fechaventa").Value = fechaventa
                    cmd.Parameters.Add("@folioprimero", DbType.Int32)
                    cmd.Parameters("@folioprimero").Value = folioprimero
                    cmd.Parameters.Add("@folioultimo", DbType.Int32)
                    cmd.Parameters("@folioultimo").Value = folioultimo
                    cmd.Parameters.Add("@foliosenviados", DbType.Int32)
                    cmd.Parameters("@foliosenviados").Value = foliosenviados
                    cmd.Parameters.Add("@codigorespuesta", DbType.Int32)
                    cmd.Parameters("@codigorespuesta").Value = codigorespuesta
                    cmd.Parameters.Add("@obtenerultimofolio", DbType.Int32)
                    cmd.Parameters("@obtenerultimofolio").Value = obtenerultimofolio
                    cmd.Parameters.Add("@token", DbType.String)
                    cmd.Parameters("@token").Value = token
                    ' The three facturado arguments are Strings, but callers pass Integers that
                    ' become strings. They are bound here as Int32.
                    cmd.Parameters.Add("@folioprimerofacturado", DbType.Int32)
                    cmd.Parameters("@folioprimerofacturado").Value = folioprimerofacturado
                    cmd.Parameters.Add("@folioultimofacturado", DbType.Int32)
                    cmd.Parameters("@folioultimofacturado").Value = folioultimofacturado
                    cmd.Parameters.Add("@foliosenviadosfacturados", DbType.Int32)
                    cmd.Parameters("@foliosenviadosfacturados").Value = foliosenviadosfacturados

                    EnvioId = CInt(cmd.ExecuteScalar())
                    cmd.Parameters.Clear()
                    con.Close()
                End Using
            End Using

        Catch ex As Exception
            WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
        End Try
        Return EnvioId
    End Function

    ''' <summary>
    ''' Copies the edit boxes into the module settings, writes the INI, then reads it back so the
    ''' module values match what was stored. TxbTask reports each step that succeeded.
    ''' </summary>
    Sub SaveIni(Optional onlyDebug As Boolean = False)
        TxbTask.Clear()
        mStrPdvSvrSQL = TxbSvrSql.Text.Trim
        mStrUriInsertarFactura = TxbUri.Text.Trim
        mStrTokenTickets = TxbToken.Text.Trim

        mBolDebug = ChkTesting.CheckState

        Dim StrCheckIni As String = String.Empty
        Dim StrCheckReadIni As String = String.Empty

        If SaveIniFile(mPathINIFile) Then
            StrCheckIni = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos grabados correctamente."
        End If
        If ReadIniFile(mPathINIFile, False) Then
            StrCheckReadIni = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " - " & "Datos leidos correctamente."
        End If
        TxbTask.Text = StrCheckIni & vbNewLine & StrCheckReadIni
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        SaveIni(False)
    End Sub

    ''' <summary>
    ''' Clicking the label toggles masking of the token box.
    ''' </summary>
    Private Sub LblToken_Click(sender As Object, e As EventArgs) Handles LblToken.Click
        TxbToken.UseSystemPasswordChar = Not TxbToken.UseSystemPasswordChar
    End Sub

    ''' <summary>
    ''' Settings are saved before the FrmFormaPago dialog opens and reread after it closes, so
    ''' changes made there reach the module variables.
    ''' </summary>
    Private Sub BtnFormaPago_Click(sender As Object, e As EventArgs) Handles BtnFormaPago.Click
        SaveIni(False)
        Dim Frm As New FrmFormaPago
        Frm.ShowDialog()
        ReadIniFile(mPathINIFile, False)
    End Sub

    ''' <summary>
    ''' Sets mode 1, so the chosen file is uploaded inside OFDList_FileOk rather than after
    ''' ShowDialog returns.
    ''' </summary>
    Private Sub BtnSendFile_Click(sender As Object, e As EventArgs) Handles BtnSendFile.Click
        intLeerJson = 1

        OFDList.InitialDirectory = mPathAppDocs + "Data"
        OFDList.FileName = String.Empty
        OFDList.Filter = "json files (*.json)|*.json"


        OFDList.ShowDialog()
    End Sub

    ''' <summary>
    ''' Posts one tickets file and records the result. It returns a readable status line, which is
    ''' also logged, and along the way writes a _sent copy, a response file and SQLite rows. Nothing
    ''' is sent when the configured URI fails VarsSubs.UrlIsValid.
    ''' </summary>
    Public Function UploadFile(filename As String) As String
        Dim outputText As String = String.Empty

        WriteActivityLog("Validando " + mStrUriInsertarFactura, 1, Nothing)
        If VarsSubs.UrlIsValid(mStrUriInsertarFactura) Then

            Try
                If Not File.Exists(filename) Then
                    ' The function returns a String, so a missing file ends the call with the text
                    ' "False".
                    Return False
                End If
                Dim vUltimoFolioEnviado As Integer
                Dim filenameNoExt As String = Path.GetFileNameWithoutExtension(filename)
                Dim fechaventa As Date


                'obtener datos del archivo
                Dim strDirectory As String = mPathAppDocs + "Data\Responses\" + Date.Now.Year.ToString
                Directory.CreateDirectory(strDirectory)

                Dim jsonToSend As String = String.Empty
                Using reader As New StreamReader(filename)
                    jsonToSend = reader.ReadToEnd
                End Using

                ' The sale date comes from the file name, not its contents. The second
                ' underscore-separated part must be yyyyMMdd, as in tickets_<date>_<id>.json or
                ' its _sent copy. Otherwise ParseExact throws and the general catch handles it.
                fechaventa = Date.ParseExact(Path.GetFileNameWithoutExtension(filename).Split("_")(1), "yyyyMMdd", Nothing)

                Dim tbtickets As DataTable = JsonConvert.DeserializeObject(Of DataTable)(jsonToSend)

                ' Clone copies only the schema. Retyping the first column as Integer before
                ' importing makes ImportRow convert that column's values, so they compare as
                ' numbers.
                Dim tbtickets_new As DataTable = tbtickets.Clone
                tbtickets_new.Columns(0).DataType = GetType(Integer)
                For Each row As DataRow In tbtickets.Rows
                    tbtickets_new.ImportRow(row)
                Next

                ' On success ObtenerUltimoFolio returns "True,<actual>,<siguiente>", so part 1 is
                ' the current folio; "True,1500,1501" gives 1500. On failure part 1 is the start
                ' of an error message, and TryParse leaves 0.
                Int32.TryParse(ObtenerUltimoFolio().Split(",")(1), vUltimoFolioEnviado)

                'Eliminar los folios ya facturados
                Dim tbfoliosfacturados As DataTable = GetFoliosFacturados(fechaventa)
                Dim tbticketsporenviar As DataTable = tbtickets_new.Clone
                For Each row As DataRow In tbtickets_new.Rows
                        Dim folsent As Integer = row("folio")
                        ' Interactive sends keep every folio not yet stored locally. Unattended
                        ' sends also require the folio to be above the server's current one.
                        ' Example: tickets 1499 to 1504, current folio 1500 and stored folio 1503
                        ' leave 1501, 1502 and 1504 in an automatic run.
                        If (Not bolAuto OrElse folsent > vUltimoFolioEnviado) Then
                            ' The filter embeds the integer folio, so a folio already stored for
                            ' this date gives a non-empty view and the row is skipped.
                            Dim dv = New DataView(tbfoliosfacturados, "folio = " & folsent, Nothing, DataViewRowState.CurrentRows)
                            Dim dt = dv.ToTable
                            If dt.Rows.Count <= 0 Then
                                tbticketsporenviar.ImportRow(row)
                            End If
                        End If
                Next

                'convertir el newtable a json
                jsonToSend = JsonConvert.SerializeObject(tbticketsporenviar)
                ' Passing the filtered table through JSON and back makes tbtickets_new hold
                ' exactly what is sent, so the figures below describe the sent rows.
                tbtickets_new = JsonConvert.DeserializeObject(Of DataTable)(jsonToSend)

                'Obtener datos para la informacion en sqllite
                Dim primerFolio As Integer = 0
                Dim ultimoFolio As Integer = 0
                Dim totalFolios As Integer = 0

                ' MIN and MAX give DBNull when no row survived the filter, hence the fallbacks to
                ' 0. Sent folios 1501, 1502 and 1504 give 1501, 1504 and a count of 3.
                Dim objFolio As Object = tbtickets_new.Compute("MIN(folio)", "")
                If IsDBNull(objFolio) Then
                    primerFolio = 0
                Else
                    primerFolio = CInt(objFolio)
                End If
                objFolio = tbtickets_new.Compute("MAX(folio)", "")
                If IsDBNull(objFolio) Then
                    ultimoFolio = 0
                Else
                    ultimoFolio = CInt(objFolio)
                End If
                objFolio = tbtickets_new.Compute("COUNT(folio)", "")
                If IsDBNull(objFolio) Then
                    totalFolios = 0
                Else
                    totalFolios = CInt(objFolio)
                End If

                Try
                    Dim filepath As String = Path.GetDirectoryName(filename)
                    ' The filtered payload is saved next to the source as <name>_sent.json. From
                    ' here filename points at that copy, so the status text names it.
                    filename = filepath & "\" & filenameNoExt & "_sent" & ".json"
                    File.WriteAllText(filename, jsonToSend, System.Text.Encoding.UTF8)
                Catch ex As Exception
                    WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
                End Try

                ' Length counts characters of the JSON string; non-ASCII characters take more than
                ' one byte each in UTF-8.
                Dim byteCount = jsonToSend.Length
                Dim contenido = New StringContent(jsonToSend, System.Text.Encoding.UTF8, "application/json")

                ' These ServicePointManager settings are process-wide and are set again before
                ' each request; ObtenerUltimoFolio applies the same values.
                Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                Net.ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999

                ServicePointManager.ServerCertificateValidationCallback = Function(se, cert, chain, sslerror) sslerror = Net.Security.SslPolicyErrors.None

                'posting file
                Dim strtoken = mStrTokenTickets
                ' mBolTesting, toggled by ChkTesting, switches only the token; the target URI
                ' stays the same.
                If mBolTesting Then
                    strtoken = mStrTokenTicketsTesting
                End If

                Dim client As New HttpClient()
                client.DefaultRequestHeaders.Accept.Clear()
                client.Timeout = New TimeSpan(0, 0, timeout)
                ' The token goes in a custom "token" request header, not an Authorization header.
                client.DefaultRequestHeaders.Add("token", strtoken)

                WriteActivityLog("Enviando tickets...", 0, Nothing)
                ' .Result blocks the calling thread, usually the UI thread, until the POST
                ' completes or the timeout elapses.
                Dim response As Net.Http.HttpResponseMessage = client.PostAsync(New Uri(mStrUriInsertarFactura), contenido).Result

                ' The numeric status, for example 200, is kept as text and converted back to
                ' Integer when the envios row is written.
                Dim ls_HttpJsonStatus As String = CInt(response.StatusCode)

                Dim jsonDetalles As String = String.Empty
                Dim jsonFactura As String = String.Empty

                Dim TableFacturnew As New DataTable

                Dim TableFactura As New DataTable
                Dim DetallesTable As New DataTable
                Dim TableFacDetail As New DataTable
                ' Starts as the sent token. It is replaced by messages.token whenever a response
                ' body parses, so envios stores the token the server echoed.
                Dim strtoken_old As String = strtoken
                Dim strJson As String

                If response.IsSuccessStatusCode Then
                    strJson = response.Content.ReadAsStringAsync().Result

                    outputText = "POSTED " + filename + ", " + byteCount.ToString + " bytes."

                    ' A success body must contain messages.data.factura and
                    ' messages.data.detalles. Both are turned back into JSON so they can become
                    ' DataTables below; a missing part throws into the general catch.
                    Dim deserializedresponse As PdvOrders_Structures.ResponseInsertarFacturaCyvelix = JsonConvert.DeserializeObject(Of PdvOrders_Structures.ResponseInsertarFacturaCyvelix)(strJson)

                    strtoken_old = deserializedresponse.messages.token
                    jsonFactura = JsonConvert.SerializeObject(deserializedresponse.messages.data.factura)
                    jsonDetalles = JsonConvert.SerializeObject(deserializedresponse.messages.data.detalles)

                    WriteActivityLog(outputText, 0, Nothing)
                Else
                    ' Error bodies are read as bytes and decoded as UTF-8, then parsed
                    ' best-effort. A body that doesn't match the error shape leaves the sent token
                    ' in place.
                    Dim bytes As Byte() = response.Content.ReadAsByteArrayAsync().Result
                    strJson = System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length)
                    Dim DeserializedResponse As New PdvOrders_Structures.ResponseErrorInsertarFacturaCyvelix
                    Try
                        DeserializedResponse = JsonConvert.DeserializeObject(Of PdvOrders_Structures.ResponseErrorInsertarFacturaCyvelix)(strJson)
                        strtoken_old = DeserializedResponse.messages.token
                    Catch ex As Exception
                    End Try

                    outputText = "Error POSTING file: " + filename + vbNewLine + vbNewLine + CInt(response.StatusCode).ToString + " - " + response.StatusCode.ToString() + vbNewLine + vbNewLine + response.RequestMessage.ToString()

                    WriteActivityLog(outputText, 2, Nothing)
                End If

                ' Marks response files from testing runs by adding _testing_ to their names.
                If mBolTesting Then
                    filenameNoExt += "_testing_"
                End If
                'Save responses to json file
                Dim vNewFilenameResponse As String = strDirectory + "\r-" + filenameNoExt + "_" + CInt(response.StatusCode).ToString + "_" + Date.Now.ToString("yyyyMMddHHmmss") + ".json"
                ' Disposed only after strJson has been read from the content.
                response.Dispose()
                client.Dispose()
                Try
                    File.WriteAllText(vNewFilenameResponse, strJson, System.Text.Encoding.UTF8)
                Catch ex As Exception
                    WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
                End Try

                'Save values in SQLLite
                Dim envioid As Integer = -1

                ' The folio is read again after the send, so envios records the server's current
                ' folio as it stood after this upload.
                Dim vUltimoFolio As Integer
                Int32.TryParse(ObtenerUltimoFolio().Split(",")(1), vUltimoFolio)

                Dim primerFolioFact As Integer = 0
                Dim ultimoFolioFact As Integer = 0
                Dim totalFoliosFact As Integer = 0

                If Not String.IsNullOrEmpty(jsonFactura) Then
                    TableFactura = JsonConvert.DeserializeObject(Of DataTable)(jsonFactura)
                    TableFacturnew = TableFactura.Clone
                    If TableFacturnew.Columns.Count > 0 Then
                        TableFacturnew.Columns(0).DataType = GetType(Integer)
                    End If
                    For Each row As DataRow In TableFactura.Rows
                        TableFacturnew.ImportRow(row)
                    Next
                End If

                ' The detalles rows are the invoiced folios. Their first column is typed Integer,
                ' their folio MIN, MAX and COUNT go into envios, and the rows themselves are
                ' inserted into folios.
                If Not String.IsNullOrEmpty(jsonDetalles) Then
                    DetallesTable = JsonConvert.DeserializeObject(Of DataTable)(jsonDetalles)
                    TableFacDetail = DetallesTable.Clone
                    If TableFacDetail.Columns.Count > 0 Then
                        TableFacDetail.Columns(0).DataType = GetType(Integer)
                    End If
                    For Each row As DataRow In DetallesTable.Rows
                        TableFacDetail.ImportRow(row)
                    Next

                    ' When detalles has no columns there is no folio column to aggregate, so the
                    ' invoiced figures stay 0.
                    If TableFacDetail.Columns.Count > 0 Then
                        Dim objFolioFact As Object = TableFacDetail.Compute("MIN(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            primerFolioFact = 0
                        Else
                            primerFolioFact = CInt(objFolioFact)
                        End If
                        objFolioFact = TableFacDetail.Compute("MAX(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            ultimoFolioFact = 0
                        Else
                            ultimoFolioFact = CInt(objFolioFact)
                        End If
                        objFolioFact = TableFacDetail.Compute("COUNT(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            totalFoliosFact = 0
                        Else
                            totalFoliosFact = CInt(objFolioFact)
                        End If
                    End If
                End If


                ' Links the sent range and count to the server's result. Its rowid becomes the
                ' envio value of each folios row inserted next, or -1 if the insert failed.
                envioid = SaveEnviosSqlLite(fechaventa, primerFolio, ultimoFolio, totalFolios, ls_HttpJsonStatus, vUltimoFolio, strtoken_old, primerFolioFact, ultimoFolioFact, totalFoliosFact)

                ' Stored folios are what GetFoliosFacturados returns for the same sale date on the
                ' next upload, which drops them from later sends.
                SaveFoliosFacturados(TableFacDetail, fechaventa, envioid)


            Catch exweb As HttpException
                outputText = "Http Error: " + exweb.Message
                WriteActivityLog(outputText, 2, exweb)

            Catch ex As Exception
                outputText = "Error: " + ex.Message
                WriteActivityLog(outputText, 2, ex)
            End Try
        Else
            outputText = "URL " + mStrUriInsertarFactura + " no es valido."
            WriteActivityLog("URL " + mStrUriInsertarFactura + " no es valido.", 1, Nothing)
        End If

        Return outputText
    End Function
    ''' <summary>
    ''' Asks the server for its current and next folio by POSTing an empty body to
    ''' /obtenerUltimoFolio on the host of the configured upload URI. It returns
    ''' "True,&lt;actual&gt;,&lt;siguiente&gt;" on success and "False,&lt;message&gt;" otherwise;
    ''' callers split on commas and read part 1.
    ''' </summary>
    Public Function ObtenerUltimoFolio() As String
        Dim respuesta As String = String.Empty

        WriteActivityLog("Validando " + mStrUriInsertarFactura, 1, Nothing)
        If VarsSubs.UrlIsValid(mStrUriInsertarFactura) Then

            Try
                Dim originalUri As New Uri(mStrUriInsertarFactura)
                ' Only the scheme and host are kept, so any port, path or query in the configured
                ' URI is dropped.
                Dim methodUri As String = originalUri.Scheme + "://" + originalUri.Host + "/obtenerUltimoFolio"

                Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                Net.ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999

                ServicePointManager.ServerCertificateValidationCallback = Function(se, cert, chain, sslerror) sslerror = Net.Security.SslPolicyErrors.None

                'posting file
                Dim strtoken = mStrTokenTickets
                If mBolTesting Then
                    strtoken = mStrTokenTicketsTesting
                End If

                Dim client As New HttpClient()
                client.DefaultRequestHeaders.Accept.Clear()
                ' Uses a fixed 160-second timeout, separate from the upload's timeout field.
                client.Timeout = New TimeSpan(0, 0, 160)
                client.DefaultRequestHeaders.Add("token", strtoken)

                WriteActivityLog("Obteniendo ultimo folio...", 0, Nothing)
                Dim response As Net.Http.HttpResponseMessage = client.PostAsync(New Uri(methodUri), Nothing).Result

                Dim strJson As String

                If response.IsSuccessStatusCode Then
                    strJson = response.Content.ReadAsStringAsync().Result

                    Dim deserializedresponse As PdvOrders_Structures.ResponseUltimoFolioCyvelix = JsonConvert.DeserializeObject(Of PdvOrders_Structures.ResponseUltimoFolioCyvelix)(strJson)


                    ' A body without messages.data throws here, and the catch turns that into a
                    ' False result.
                    Dim ls_folioactual As Integer = deserializedresponse.messages.data.actual_folio
                    Dim ls_foliosiguiente As Integer = deserializedresponse.messages.data.siguiente_folio

                    respuesta = "POSTED obtenerUltimoFolio" + " - " + strJson

                    WriteActivityLog(respuesta, 0, Nothing)
                    response.Dispose()
                    client.Dispose()
                    ' The only exit with a True result.
                    Return True.ToString + "," + ls_folioactual.ToString + "," + ls_foliosiguiente.ToString
                Else
                    Dim bytes As Byte() = response.Content.ReadAsByteArrayAsync().Result
                    strJson = System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length)
                    respuesta = "Error POSTING obtenerUltimoFolio: " + vbNewLine + vbNewLine +
                        CInt(response.StatusCode).ToString + " - " + response.StatusCode.ToString() + vbNewLine + vbNewLine +
                        response.RequestMessage.ToString()
                    WriteActivityLog(respuesta, 2, Nothing)
                    response.Dispose()
                    client.Dispose()
                End If

            Catch ex As Exception
                respuesta = "Error: " + ex.Message
                WriteActivityLog(respuesta, 2, ex)
            End Try

        Else
            respuesta = "URL " + mStrUriInsertarFactura + " no es valido."
            WriteActivityLog("URL " + mStrUriInsertarFactura + " no es valido.", 1, Nothing)
        End If


        ' Reached on every path except success (HTTP error, exception or invalid URL), each of
        ' which leaves its text in respuesta.
        Return False.ToString + "," + respuesta
    End Function


    ''' <summary>
    ''' Dispatches on intLeerJson: mode 1 uploads the chosen file and shows the result, and mode 2
    ''' advances the LeerJsonRespuesta replay, whose return value is always empty.
    ''' </summary>
    Private Sub OFDList_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OFDList.FileOk
        OFDList.Dispose()
        If intLeerJson = 1 Then
            Try
                TxbTask.Text = UploadFile(OFDList.FileName)
            Catch ex As Exception
                WriteActivityLog("OFDList_FileOk " + ex.Message, 0, Nothing)
            End Try
            mTicketDate = False
        ElseIf intLeerJson = 2 Then
            TxbTask.Text = LeerJsonRespuesta(OFDList.FileName)

        End If
    End Sub

    ''' <summary>
    ''' Switches the token used by both HTTP calls and persists only the debug setting through
    ''' SaveDebugIniFile.
    ''' </summary>
    Private Sub ChkTesting_CheckedChanged(sender As Object, e As EventArgs) Handles ChkTesting.CheckedChanged

        mBolTesting = ChkTesting.Checked
        SaveDebugIniFile(mPathINIFile)

    End Sub

    ''' <summary>
    ''' ChkTesting is revealed by double-clicking LblInstancia.
    ''' </summary>
    Private Sub LblInstancia_DoubleClick(sender As Object, e As EventArgs) Handles LblInstancia.DoubleClick
        ChkTesting.Visible = True
    End Sub

    ''' <summary>
    ''' Shows the raw "True,..." or "False,..." string. The button is hidden at load.
    ''' </summary>
    Private Sub BtnUltimoFolio_Click(sender As Object, e As EventArgs) Handles BtnUltimoFolio.Click
        TxbTask.Text = ObtenerUltimoFolio()
    End Sub

    ''' <summary>
    ''' Starts the replay in mode 2 at step 1, so the first chosen file is treated as the sent
    ''' tickets JSON.
    ''' </summary>
    Private Sub BtnLeerResp_Click(sender As Object, e As EventArgs) Handles BtnLeerResp.Click
        intLeerJson = 2
        stepj = 1

        OFDList.Title = "Selecciona json enviado:"
        OFDList.InitialDirectory = mPathAppDocs + "Data"
        OFDList.FileName = String.Empty
        OFDList.Filter = "json files (*.json)|*.json"


        OFDList.ShowDialog()
    End Sub
    ''' <summary>
    ''' Rebuilds the SQLite records of a send from files on disk in two passes. Step 1 keeps the
    ''' sent JSON and sale date in fields and reopens the dialog. Choosing the response file fires
    ''' FileOk again and reaches step 2, which computes the same folio figures as UploadFile and
    ''' writes envios and folios rows. A missing file leaves stepj unchanged.
    ''' </summary>
    Public Function LeerJsonRespuesta(filename As String) As String
        Dim fechaventa As String
        If stepj = 1 Then
            If File.Exists(filename) Then
                stepj = 2

                Using reader As New StreamReader(filename)
                    jsonToSend = reader.ReadToEnd
                End Using

                ' Follows the same naming rule as UploadFile: the second underscore-separated part
                ' must be yyyyMMdd.
                fechaventa = Path.GetFileNameWithoutExtension(filename).Split("_")(1)

                dtFechaVenta = Date.ParseExact(fechaventa, "yyyyMMdd", Nothing)

                OFDList.Title = "Selecciona json respuesta:"
                OFDList.InitialDirectory = mPathAppDocs + "Data\Responses\"
                OFDList.FileName = filename
                OFDList.Filter = "json files (*.json)|*.json"
                OFDList.ShowDialog()
            End If

        ElseIf stepj = 2 Then
            If File.Exists(filename) Then

                stepj = 1
                ' Unlike UploadFile, the rows are not filtered against stored folios, so the
                ' figures describe the whole chosen file.
                Dim tbtickets As DataTable = JsonConvert.DeserializeObject(Of DataTable)(jsonToSend)
                Dim tbtickets_new As DataTable = tbtickets.Clone
                tbtickets_new.Columns(0).DataType = GetType(Integer)
                For Each row As DataRow In tbtickets.Rows
                    tbtickets_new.ImportRow(row)
                Next

                Dim primerFolio As Integer = 0
                Dim ultimoFolio As Integer = 0
                Dim totalFolios As Integer = 0

                Dim objFolio As Object = tbtickets_new.Compute("MIN(folio)", "")
                If IsDBNull(objFolio) Then
                    primerFolio = 0
                Else
                    primerFolio = CInt(objFolio)
                End If
                objFolio = tbtickets_new.Compute("MAX(folio)", "")
                If IsDBNull(objFolio) Then
                    ultimoFolio = 0
                Else
                    ultimoFolio = CInt(objFolio)
                End If
                objFolio = tbtickets_new.Compute("COUNT(folio)", "")
                If IsDBNull(objFolio) Then
                    totalFolios = 0
                Else
                    totalFolios = CInt(objFolio)

                End If

                Dim strJson As String = String.Empty

                Using reader As New StreamReader(filename)
                    strJson = reader.ReadToEnd
                End Using
                Dim DeserializedResponse As PdvOrders_Structures.ResponseInsertarFacturaCyvelix = JsonConvert.DeserializeObject(Of PdvOrders_Structures.ResponseInsertarFacturaCyvelix)(strJson)

                ' The status field from the saved body is recorded as codigorespuesta; no HTTP
                ' response exists in a replay.
                Dim ls_HttpJsonStatus As Integer = DeserializedResponse.status
                Dim jsonFactura As String = JsonConvert.SerializeObject(DeserializedResponse.messages.data.factura)
                Dim jsonDetalles As String = JsonConvert.SerializeObject(DeserializedResponse.messages.data.detalles)

                Dim TableFacturnew As New DataTable
                Dim TableFactura As New DataTable
                Dim DetallesTable As New DataTable
                Dim TableFacDetail As New DataTable

                Dim primerFolioFact As Integer = 0
                Dim ultimoFolioFact As Integer = 0
                Dim totalFoliosFact As Integer = 0
                Dim envioid As Integer = -1
                Dim vUltimoFolio As Integer = 0
                ' The folio recorded is the server's current one at replay time, not at the
                ' original send.
                Int32.TryParse(ObtenerUltimoFolio().Split(",")(1), vUltimoFolio)

                Dim strtoken = DeserializedResponse.messages.token

                If Not String.IsNullOrEmpty(jsonFactura) Then
                    TableFactura = JsonConvert.DeserializeObject(Of DataTable)(jsonFactura)
                    TableFacturnew = TableFactura.Clone
                    If TableFacturnew.Columns.Count > 0 Then
                        TableFacturnew.Columns(0).DataType = GetType(Integer)
                    End If
                    For Each row As DataRow In TableFactura.Rows
                        TableFacturnew.ImportRow(row)
                    Next
                End If

                If Not String.IsNullOrEmpty(jsonDetalles) Then
                    DetallesTable = JsonConvert.DeserializeObject(Of DataTable)(jsonDetalles)
                    TableFacDetail = DetallesTable.Clone
                    If TableFacDetail.Columns.Count > 0 Then
                        TableFacDetail.Columns(0).DataType = GetType(Integer)
                    End If
                    For Each row As DataRow In DetallesTable.Rows
                        TableFacDetail.ImportRow(row)
                    Next

                    If TableFacDetail.Columns.Count > 0 Then
                        Dim objFolioFact As Object = TableFacDetail.Compute("MIN(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            primerFolioFact = 0
                        Else
                            primerFolioFact = CInt(objFolioFact)
                        End If
                        objFolioFact = TableFacDetail.Compute("MAX(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            ultimoFolioFact = 0
                        Else
                            ultimoFolioFact = CInt(objFolioFact)
                        End If
                        objFolioFact = TableFacDetail.Compute("COUNT(folio)", "")
                        If IsDBNull(objFolioFact) Then
                            totalFoliosFact = 0
                        Else
                            totalFoliosFact = CInt(objFolioFact)
                        End If
                    End If
                End If

                ' Uses dtFechaVenta, set in step 1, as the sale date for both tables.
                envioid = SaveEnviosSqlLite(dtFechaVenta, primerFolio, ultimoFolio, totalFolios, ls_HttpJsonStatus, vUltimoFolio, strtoken, primerFolioFact, ultimoFolioFact, totalFoliosFact)
                SaveFoliosFacturados(TableFacDetail, dtFechaVenta, envioid)

            End If

        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the folios rows for one sale date, or an empty table if the query fails (the error
    ''' is logged). The date is compared as yyyy-MM-dd HH:mm:ss text, so matches depend on
    ''' SaveFoliosFacturados storing fechaventa in that form.
    ''' </summary>
    Public Function GetFoliosFacturados(salesdate As Date) As DataTable

        Dim myTable As New DataTable

        Try
            strSQLQuery = "SELECT folio, fechaventa, fechaenvio, envio, fecha_fa, descrip, precio_pu, iva_total, precio_pu_con_iva FROM folios WHERE fechaventa = @fechaventa"

            Using con As New SQLiteConnection(mStrSQLiteConnString)
                ' Fill opens and closes the connection itself, so no explicit Open is needed.
                Dim da As New SQLiteDataAdapter(strSQLQuery, con)
                da.SelectCommand.Parameters.AddWithValue("@fechaventa", salesdate.ToString("yyyy-MM-dd HH:mm:ss"))
                da.Fill(myTable)
            End Using
        Catch ex As Exception
            WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
        End Try
        Return myTable

    End Function

    ''' <summary>
    ''' Inserts each detail row into folios inside one transaction and returns how many were
    ''' inserted. Columns are read by position: 0 folio, 1 fecha_fa, 2 descrip, 3 precio_pu, 4
    ''' iva_total, 5 precio_pu_con_iva. An empty table commits nothing and returns 0.
    ''' </summary>
    Public Function SaveFoliosFacturados(dt As DataTable, salesdate As Date, envio As Integer) As Integer
        Dim conta As Integer
        Try
            conta = 0
            strSQLQuery = "INSERT INTO folios (folio, fechaventa, envio, fecha_fa, descrip, precio_pu, iva_total, precio_pu_con_iva)
VALUES (@folio, @fechaventa, @envio, @fecha_fa, @descrip, @precio_pu, @iva_total, @precio_pu_con_iva)"

            Using con As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(strSQLQuery, con)
                    con.Open()
                    ' If any insert throws, Commit is never reached and disposing the transaction
                    ' rolls it back. The returned count then reflects rows attempted, not rows
                    ' kept.
                    Using trans As SQLiteTransaction = con.BeginTransaction
                        For Each row As DataRow In dt.Rows
                            ' Parameters are rebuilt for every row on the same command object.
                            cmd.Parameters.Clear()
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.Add("@folio", DbType.Int32)
                            cmd.Parameters("@folio").Value = row(0)
                            cmd.Parameters.Add("@fechaventa", DbType.DateTime)
                            cmd.Parameters("@fechaventa").Value = salesdate
                            cmd.Parameters.Add("@envio", DbType.Int32)
                            cmd.Parameters("@envio").Value = envio
                            cmd.Parameters.Add("@fecha_fa", DbType.String)
                            cmd.Parameters("@fecha_fa").Value = row(1)
                            cmd.Parameters.Add("@descrip", DbType.String)
                            cmd.Parameters("@descrip").Value = row(2)
                            cmd.Parameters.Add("@precio_pu", DbType.Decimal)
                            cmd.Parameters("@precio_pu").Value = row(3)
                            cmd.Parameters.Add("@iva_total", DbType.Decimal)
                            cmd.Parameters("@iva_total").Value = row(4)
                            cmd.Parameters.Add("@precio_pu_con_iva", DbType.Decimal)
                            cmd.Parameters("@precio_pu_con_iva").Value = row(5)
                            cmd.ExecuteNonQuery()
                            conta += 1
                        Next
                        trans.Commit()
                    End Using
                    con.Close()
                End Using
            End Using
        Catch ex As Exception
            WriteActivityLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), 2, ex)
        End Try
        Return conta
    End Function

    Private Sub BGWTickets_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BGWTickets.DoWork

    End Sub
End Class
