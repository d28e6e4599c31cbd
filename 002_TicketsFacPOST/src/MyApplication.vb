Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Opens FrmMain as the application's main form at start.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            MainForm = New FrmMain
        End Sub
    End Class
End Namespace
