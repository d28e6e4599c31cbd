Imports System.Data.SQLite

''' <summary>
''' Settings and helpers shared by the program's forms: the INI file, the connection strings,
''' the local SQLite database and the activity log.
''' </summary>
Public Module VarsSubs
    Public RunningSystem As String = "Tickets"
    ''' <summary>
    ''' Trimming before appending makes the path end in exactly one separator, whether or not
    ''' BaseDirectory already had one.
    ''' </summary>
    Public mPathAppDocs As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
    Public mPathINIFile As String = mPathAppDocs + "TicketsPOST.ini"
    ''' <summary>
    ''' The local SQLite database lives beside the program, next to the INI file.
    ''' </summary>
    Public mStrSQLiteConnString As String = "Data Source=" + mPathAppDocs + "TicketsPOST.db;"

    Public mStrPdvSvrSQL As String = String.Empty
    Public mStrBDPdvConn As String = String.Empty
    Public mStrUriInsertarFactura As String = String.Empty
    Public mStrTokenTickets As String = String.Empty
    Public mStrTokenTicketsTesting As String = String.Empty
    ''' <summary>The Testing state as a CheckState value (0 or 1), so the check box takes it as it is.</summary>
    Public mBolDebug As Integer
    ''' <summary>
    ''' SaveDebugIniFile writes Debug from this flag, while SaveIniFile writes it from mBolDebug.
    ''' </summary>
    Public mBolTesting As Boolean

    Public strSQLQuery As String
    Public dtTicketsPlu As DataTable
    Public dtTicketsc_formapago As DataTable
    Public dtTicketsFormaspago As DataTable
    Public mTicketDate As Boolean
    Public mDate As String
    Public mCancelDate As Boolean

    ''' <summary>
    ''' The database name, user and password are private and reach other code only through
    ''' mStrBDPdvConn.
    ''' </summary>
    Dim mStrPdvBD, mStrPdvUser, mStrPdvPassword As String

    ''' <summary>
    ''' With onlyDebug set, only Debug is read: the connection string and the local database are
    ''' left untouched. Any missing key throws KeyNotFoundException, which is logged, and the
    ''' function returns False.
    ''' </summary>
    Public Function ReadIniFile(path As String, onlyDebug As Boolean) As Boolean
        Try
            Dim ini As Dictionary(Of String, String) = ReadIniSection(path)
            ' A Debug value that is not a whole number throws here and makes the read fail.
            mBolDebug = CInt(ini("Debug"))
            If onlyDebug Then Return True
            mStrPdvSvrSQL = ini("Instancia")
            mStrPdvBD = ini("BaseDatos")
            mStrPdvUser = ini("Usuario")
            mStrPdvPassword = ini("Password")
            mStrUriInsertarFactura = ini("UriInsertarFactura")
            mStrTokenTickets = ini("Token")
            mStrTokenTicketsTesting = ini("TokenTesting")
            mStrBDPdvConn = "Data Source=" + mStrPdvSvrSQL + ";Initial Catalog=" + mStrPdvBD + ";User ID=" + mStrPdvUser + ";Password=" + mStrPdvPassword + ";"
            ' This runs only after every key has been read, so a database failure also returns
            ' False.
            CreateSQLiteDatabase()
            Return True
        Catch ex As Exception
            WriteActivityLog("ReadIniFile " + path, 2, ex)
            Return False
        End Try
    End Function

    Public Function SaveIniFile(path As String) As Boolean
        ' Only these four keys are set. BaseDatos, Usuario, Password and TokenTesting keep their
        ' file values because UpdateIniFile starts from the section as read.
        Return UpdateIniFile(path, "Instancia", mStrPdvSvrSQL, "UriInsertarFactura", mStrUriInsertarFactura, "Token", mStrTokenTickets, "Debug", mBolDebug.ToString)
    End Function

    Public Function SaveDebugIniFile(path As String) As Boolean
        ' The Boolean is stored as "1" or "0", the form ReadIniFile's CInt expects.
        Return UpdateIniFile(path, "Debug", If(mBolTesting, "1", "0"))
    End Function

    ''' <summary>Sets the keys given as name, value, name, value... in the INI's section, keeping the others.</summary>
    Private Function UpdateIniFile(path As String, ParamArray namesAndValues() As String) As Boolean
        Try
            Dim ini As Dictionary(Of String, String) = ReadIniSection(path)
            ' Arguments are taken in pairs. An odd count indexes past the end, and that is caught
            ' and returns False.
            For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                ini(namesAndValues(i)) = namesAndValues(i + 1)
            Next
            ' Only this section is written back, so other sections and comment lines in the file
            ' are not kept.
            Dim lines As New List(Of String) From {"[" + RunningSystem + "]"}
            lines.AddRange(ini.Select(Function(kv) kv.Key + "=" + kv.Value))
            File.WriteAllLines(path, lines)
            Return True
        Catch ex As Exception
            WriteActivityLog("Saving " + path, 2, ex)
            Return False
        End Try
    End Function

    ''' <summary>The key=value lines of the section named RunningSystem; a missing file or section throws.</summary>
    Private Function ReadIniSection(path As String) As Dictionary(Of String, String)
        Dim ini As Dictionary(Of String, String) = Nothing
        ' A missing file throws here; callers catch it and return False.
        For Each line As String In File.ReadAllLines(path)
            line = line.Trim
            If line.StartsWith("[") Then
                ' A second header after the wanted one ends the section.
                If ini IsNot Nothing Then Exit For
                ' Header and key matching ignore case, so "[tickets]" and "debug=" also match.
                If line.Equals("[" + RunningSystem + "]", StringComparison.OrdinalIgnoreCase) Then ini = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ElseIf ini IsNot Nothing AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                ' The split is at the first "=", so "Password=a=b" gives "a=b". A repeated key
                ' keeps its last value.
                ini(line.Substring(0, line.IndexOf("=")).Trim) = line.Substring(line.IndexOf("=") + 1).Trim
            End If
        Next
        If ini Is Nothing Then Throw New InvalidDataException("No section [" + RunningSystem + "] in " + path)
        Return ini
    End Function

    ''' <summary>Creates the local database from the schema script beside the program when it is missing.</summary>
    Private Sub CreateSQLiteDatabase()
        Dim builder As New SQLiteConnectionStringBuilder(mStrSQLiteConnString)
        ' Only existence is checked; an existing file is never rebuilt from the script.
        If File.Exists(builder.DataSource) Then Exit Sub
        Using con As New SQLiteConnection(mStrSQLiteConnString)
            con.Open()
            ' The whole schema script runs as one command text.
            Using cmd As New SQLiteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TicketsPOST.sql")), con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Appends a timestamped line to the day's log file under mPathAppDocs; level 0 info, 1 warning, 2 error.</summary>
    Public Sub WriteActivityLog(text As String, level As Integer, ex As Exception)
        Try
            ' The level is clamped, so 5 logs as ERROR and -1 as INFO.
            Dim line As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " [" + {"INFO", "WARN", "ERROR"}(Math.Min(Math.Max(level, 0), 2)) + "] " + text
            If ex IsNot Nothing Then line += " - " + ex.ToString
            Directory.CreateDirectory(mPathAppDocs + "Logs")
            ' One log file per day, named by RunningSystem and the date.
            File.AppendAllText(mPathAppDocs + "Logs\" + RunningSystem + "_" + DateTime.Now.ToString("yyyyMMdd") + ".log", line + Environment.NewLine)
        Catch
        End Try
    End Sub

    Public Function UrlIsValid(url As String) As Boolean
        Dim uri As Uri = Nothing
        Return Uri.TryCreate(url, UriKind.Absolute, uri) AndAlso (uri.Scheme = Uri.UriSchemeHttp OrElse uri.Scheme = Uri.UriSchemeHttps)
    End Function

    ''' <summary>Trims every text cell and drops the prefix, in any case, from the column names.</summary>
    Public Function Trim_Datatable_RenameColumn(dt As DataTable, prefix As String) As DataTable
        For Each row As DataRow In dt.Rows
            For Each col As DataColumn In dt.Columns
                ' Only string columns are trimmed; null cells stay null.
                If col.DataType Is GetType(String) AndAlso Not IsDBNull(row(col)) Then row(col) = CStr(row(col)).Trim
            Next
        Next
        For Each col As DataColumn In dt.Columns
            ' The prefix check ignores case, so "PdvTicket_folio" and "pdvticket_folio" both
            ' become "folio".
            If col.ColumnName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then col.ColumnName = col.ColumnName.Substring(prefix.Length)
        Next
        Return dt
    End Function
End Module
