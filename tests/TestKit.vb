Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh INI, local database and task store for each test, the point-of-sale rows put
''' in the SQL Server stand-in, and reaching the forms' controls and handlers as a user's clicks do.
''' The stand-ins are started by tests/run.sh.
''' </summary>
Public Module TestKit
    Private ReadOnly shippedIni As String = File.ReadAllText(mPathAppDocs + "TicketsPOST.shipped.ini")

    Public Sub Fresh()
        File.WriteAllText(mPathINIFile, shippedIni)
        mBolTesting = False
        SQLiteConnection.ClearAllPools()
        File.Delete(mPathAppDocs + "TicketsPOST.db")
        File.Delete(mPathAppDocs + "Microsoft.Win32.TaskScheduler.tasks")
        If Directory.Exists(mPathAppDocs + "Data") Then Directory.Delete(mPathAppDocs + "Data", True)
        ReadIniFile(mPathINIFile, False)
    End Sub

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Calls a form's own (private) handler or method, as the event it handles would.</summary>
    Public Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    Public Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>Runs the action while any message box or file dialog it opens is closed; returns how many were.</summary>
    Public Function DismissingDialogs(action As Action) As Integer
        Dim closed As Integer = 0
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If f.GetType().Assembly IsNot GetType(TicketsFacPOST.FrmMain).Assembly Then f.Close() : closed += 1
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return closed
    End Function

    Public Sub PdvExecute(sql As String, ParamArray values() As Object)
        Using con As New SqlConnection(mStrBDPdvConn)
            Using cmd As New SqlCommand(sql, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The rows of a local query, each as its values joined by "|".</summary>
    Public Function Rows(sql As String) As String()
        Return LocalQuery(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    Public Function LocalQuery(sql As String) As DataTable
        Dim dt As New DataTable
        Using con As New SQLiteConnection(mStrSQLiteConnString)
            Call New SQLiteDataAdapter(sql, con).Fill(dt)
        End Using
        Return dt
    End Function
End Module
