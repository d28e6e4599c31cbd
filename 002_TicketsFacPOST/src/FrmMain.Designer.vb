<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblInstancia = New System.Windows.Forms.Label()
        Me.TxbSvrSql = New System.Windows.Forms.TextBox()
        Me.LblUri = New System.Windows.Forms.Label()
        Me.TxbUri = New System.Windows.Forms.TextBox()
        Me.LblToken = New System.Windows.Forms.Label()
        Me.TxbToken = New System.Windows.Forms.TextBox()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.BtnLeerResp = New System.Windows.Forms.Button()
        Me.BtnUltimoFolio = New System.Windows.Forms.Button()
        Me.ChkTesting = New System.Windows.Forms.CheckBox()
        Me.BtnSendFile = New System.Windows.Forms.Button()
        Me.BtnFormaPago = New System.Windows.Forms.Button()
        Me.LblFechaVenta = New System.Windows.Forms.Label()
        Me.DtpSale = New System.Windows.Forms.DateTimePicker()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.TxbTask = New System.Windows.Forms.TextBox()
        Me.BtnCrear = New System.Windows.Forms.Button()
        Me.OFDList = New System.Windows.Forms.OpenFileDialog()
        Me.BGWTickets = New System.ComponentModel.BackgroundWorker()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblInstancia
        '
        Me.LblInstancia.AutoSize = True
        Me.LblInstancia.Location = New System.Drawing.Point(7, 16)
        Me.LblInstancia.Name = "LblInstancia"
        Me.LblInstancia.Size = New System.Drawing.Size(67, 13)
        Me.LblInstancia.TabIndex = 3
        Me.LblInstancia.Text = "Instancia:"
        '
        'TxbSvrSql
        '
        Me.TxbSvrSql.Location = New System.Drawing.Point(74, 13)
        Me.TxbSvrSql.Name = "TxbSvrSql"
        Me.TxbSvrSql.Size = New System.Drawing.Size(400, 20)
        Me.TxbSvrSql.TabIndex = 2
        '
        'LblUri
        '
        Me.LblUri.AutoSize = True
        Me.LblUri.Location = New System.Drawing.Point(42, 45)
        Me.LblUri.Name = "LblUri"
        Me.LblUri.Size = New System.Drawing.Size(31, 13)
        Me.LblUri.TabIndex = 5
        Me.LblUri.Text = "URI:"
        '
        'TxbUri
        '
        Me.TxbUri.Location = New System.Drawing.Point(74, 42)
        Me.TxbUri.Name = "TxbUri"
        Me.TxbUri.Size = New System.Drawing.Size(400, 20)
        Me.TxbUri.TabIndex = 4
        '
        'LblToken
        '
        Me.LblToken.AutoSize = True
        Me.LblToken.Location = New System.Drawing.Point(30, 71)
        Me.LblToken.Name = "LblToken"
        Me.LblToken.Size = New System.Drawing.Size(43, 13)
        Me.LblToken.TabIndex = 7
        Me.LblToken.Text = "Token:"
        '
        'TxbToken
        '
        Me.TxbToken.Location = New System.Drawing.Point(74, 68)
        Me.TxbToken.Name = "TxbToken"
        Me.TxbToken.Size = New System.Drawing.Size(400, 20)
        Me.TxbToken.TabIndex = 6
        Me.TxbToken.UseSystemPasswordChar = True
        Me.TxbToken.WordWrap = False
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(480, 11)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 23)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.Text = "Grabar."
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.BtnLeerResp)
        Me.GroupBox10.Controls.Add(Me.BtnUltimoFolio)
        Me.GroupBox10.Controls.Add(Me.ChkTesting)
        Me.GroupBox10.Controls.Add(Me.BtnSendFile)
        Me.GroupBox10.Controls.Add(Me.BtnFormaPago)
        Me.GroupBox10.Controls.Add(Me.LblFechaVenta)
        Me.GroupBox10.Controls.Add(Me.DtpSale)
        Me.GroupBox10.Controls.Add(Me.BtnSend)
        Me.GroupBox10.Controls.Add(Me.LblToken)
        Me.GroupBox10.Controls.Add(Me.BtnSave)
        Me.GroupBox10.Controls.Add(Me.TxbTask)
        Me.GroupBox10.Controls.Add(Me.LblInstancia)
        Me.GroupBox10.Controls.Add(Me.TxbSvrSql)
        Me.GroupBox10.Controls.Add(Me.TxbToken)
        Me.GroupBox10.Controls.Add(Me.LblUri)
        Me.GroupBox10.Controls.Add(Me.TxbUri)
        Me.GroupBox10.Controls.Add(Me.BtnCrear)
        Me.GroupBox10.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(561, 231)
        Me.GroupBox10.TabIndex = 131
        Me.GroupBox10.TabStop = False
        '
        'BtnLeerResp
        '
        Me.BtnLeerResp.Location = New System.Drawing.Point(9, 125)
        Me.BtnLeerResp.Name = "BtnLeerResp"
        Me.BtnLeerResp.Size = New System.Drawing.Size(105, 23)
        Me.BtnLeerResp.TabIndex = 46
        Me.BtnLeerResp.Text = "leerResp"
        Me.BtnLeerResp.UseVisualStyleBackColor = True
        '
        'BtnUltimoFolio
        '
        Me.BtnUltimoFolio.Location = New System.Drawing.Point(120, 125)
        Me.BtnUltimoFolio.Name = "BtnUltimoFolio"
        Me.BtnUltimoFolio.Size = New System.Drawing.Size(128, 23)
        Me.BtnUltimoFolio.TabIndex = 45
        Me.BtnUltimoFolio.Text = "obtenerUltimoFolio"
        Me.BtnUltimoFolio.UseVisualStyleBackColor = True
        '
        'ChkTesting
        '
        Me.ChkTesting.AutoSize = True
        Me.ChkTesting.Location = New System.Drawing.Point(481, 137)
        Me.ChkTesting.Name = "ChkTesting"
        Me.ChkTesting.Size = New System.Drawing.Size(68, 17)
        Me.ChkTesting.TabIndex = 44
        Me.ChkTesting.Text = "Testing"
        Me.ChkTesting.UseVisualStyleBackColor = True
        Me.ChkTesting.Visible = False
        '
        'BtnSendFile
        '
        Me.BtnSendFile.Location = New System.Drawing.Point(369, 101)
        Me.BtnSendFile.Name = "BtnSendFile"
        Me.BtnSendFile.Size = New System.Drawing.Size(100, 47)
        Me.BtnSendFile.TabIndex = 43
        Me.BtnSendFile.Text = "Enviar Archivo ya generado"
        Me.BtnSendFile.UseVisualStyleBackColor = True
        '
        'BtnFormaPago
        '
        Me.BtnFormaPago.Location = New System.Drawing.Point(480, 56)
        Me.BtnFormaPago.Name = "BtnFormaPago"
        Me.BtnFormaPago.Size = New System.Drawing.Size(75, 34)
        Me.BtnFormaPago.TabIndex = 42
        Me.BtnFormaPago.Text = "Formas de Pago"
        Me.BtnFormaPago.UseVisualStyleBackColor = True
        '
        'LblFechaVenta
        '
        Me.LblFechaVenta.AutoSize = True
        Me.LblFechaVenta.Font = New System.Drawing.Font("Consolas", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFechaVenta.Location = New System.Drawing.Point(10, 105)
        Me.LblFechaVenta.Name = "LblFechaVenta"
        Me.LblFechaVenta.Size = New System.Drawing.Size(104, 18)
        Me.LblFechaVenta.TabIndex = 41
        Me.LblFechaVenta.Text = "Fecha Venta:"
        '
        'DtpSale
        '
        Me.DtpSale.CalendarFont = New System.Drawing.Font("Consolas", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpSale.Enabled = False
        Me.DtpSale.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpSale.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtpSale.Location = New System.Drawing.Point(120, 101)
        Me.DtpSale.Name = "DtpSale"
        Me.DtpSale.Size = New System.Drawing.Size(128, 23)
        Me.DtpSale.TabIndex = 40
        '
        'BtnSend
        '
        Me.BtnSend.Location = New System.Drawing.Point(258, 101)
        Me.BtnSend.Name = "BtnSend"
        Me.BtnSend.Size = New System.Drawing.Size(101, 47)
        Me.BtnSend.TabIndex = 26
        Me.BtnSend.Text = "Generar y Enviar Archivo"
        Me.BtnSend.UseVisualStyleBackColor = True
        '
        'TxbTask
        '
        Me.TxbTask.Location = New System.Drawing.Point(9, 157)
        Me.TxbTask.Multiline = True
        Me.TxbTask.Name = "TxbTask"
        Me.TxbTask.ReadOnly = True
        Me.TxbTask.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxbTask.Size = New System.Drawing.Size(546, 68)
        Me.TxbTask.TabIndex = 22
        '
        'BtnCrear
        '
        Me.BtnCrear.Location = New System.Drawing.Point(480, 101)
        Me.BtnCrear.Name = "BtnCrear"
        Me.BtnCrear.Size = New System.Drawing.Size(75, 34)
        Me.BtnCrear.TabIndex = 10
        Me.BtnCrear.Text = "Crear Tarea"
        Me.BtnCrear.UseVisualStyleBackColor = True
        '
        'OFDList
        '
        Me.OFDList.FileName = "OpenFileDialog1"
        '
        'BGWTickets
        '
        Me.BGWTickets.WorkerReportsProgress = True
        Me.BGWTickets.WorkerSupportsCancellation = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 255)
        Me.Controls.Add(Me.GroupBox10)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TicketsPOST"
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblInstancia As Label
    Friend WithEvents TxbSvrSql As TextBox
    Friend WithEvents LblUri As Label
    Friend WithEvents TxbUri As TextBox
    Friend WithEvents LblToken As Label
    Friend WithEvents TxbToken As TextBox
    Friend WithEvents BtnSave As Button
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents TxbTask As TextBox
    Friend WithEvents BtnCrear As Button
    Friend WithEvents BtnSend As Button
    Friend WithEvents LblFechaVenta As Label
    Friend WithEvents DtpSale As DateTimePicker
    Friend WithEvents BtnFormaPago As Button
    Friend WithEvents BtnSendFile As Button
    Friend WithEvents OFDList As OpenFileDialog
    Friend WithEvents ChkTesting As CheckBox
    Friend WithEvents BtnUltimoFolio As Button
    Friend WithEvents BtnLeerResp As Button
    Friend WithEvents BGWTickets As System.ComponentModel.BackgroundWorker

End Class
