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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbSvrSql = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbUri = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxbToken = New System.Windows.Forms.TextBox()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ChkTesting = New System.Windows.Forms.CheckBox()
        Me.BtnSendFile = New System.Windows.Forms.Button()
        Me.BtnFormaPago = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DtpSale = New System.Windows.Forms.DateTimePicker()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.TxbTask = New System.Windows.Forms.TextBox()
        Me.BtnCrear = New System.Windows.Forms.Button()
        Me.OFDList = New System.Windows.Forms.OpenFileDialog()
        Me.BGWTickets = New System.ComponentModel.BackgroundWorker()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Instancia:"
        '
        'TxbSvrSql
        '
        Me.TxbSvrSql.Location = New System.Drawing.Point(74, 13)
        Me.TxbSvrSql.Name = "TxbSvrSql"
        Me.TxbSvrSql.Size = New System.Drawing.Size(400, 20)
        Me.TxbSvrSql.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(42, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "URI:"
        '
        'TxbUri
        '
        Me.TxbUri.Location = New System.Drawing.Point(74, 42)
        Me.TxbUri.Name = "TxbUri"
        Me.TxbUri.Size = New System.Drawing.Size(400, 20)
        Me.TxbUri.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(30, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Token:"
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
        Me.GroupBox10.Controls.Add(Me.Button2)
        Me.GroupBox10.Controls.Add(Me.Button1)
        Me.GroupBox10.Controls.Add(Me.ChkTesting)
        Me.GroupBox10.Controls.Add(Me.BtnSendFile)
        Me.GroupBox10.Controls.Add(Me.BtnFormaPago)
        Me.GroupBox10.Controls.Add(Me.Label5)
        Me.GroupBox10.Controls.Add(Me.DtpSale)
        Me.GroupBox10.Controls.Add(Me.BtnSend)
        Me.GroupBox10.Controls.Add(Me.Label4)
        Me.GroupBox10.Controls.Add(Me.BtnSave)
        Me.GroupBox10.Controls.Add(Me.TxbTask)
        Me.GroupBox10.Controls.Add(Me.Label2)
        Me.GroupBox10.Controls.Add(Me.TxbSvrSql)
        Me.GroupBox10.Controls.Add(Me.TxbToken)
        Me.GroupBox10.Controls.Add(Me.Label3)
        Me.GroupBox10.Controls.Add(Me.TxbUri)
        Me.GroupBox10.Controls.Add(Me.BtnCrear)
        Me.GroupBox10.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(561, 231)
        Me.GroupBox10.TabIndex = 131
        Me.GroupBox10.TabStop = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(9, 125)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(105, 23)
        Me.Button2.TabIndex = 46
        Me.Button2.Text = "leerResp"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(120, 125)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(128, 23)
        Me.Button1.TabIndex = 45
        Me.Button1.Text = "obtenerUltimoFolio"
        Me.Button1.UseVisualStyleBackColor = True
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
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Consolas", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 105)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 18)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Fecha Venta:"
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

    Friend WithEvents Label2 As Label
    Friend WithEvents TxbSvrSql As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxbUri As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxbToken As TextBox
    Friend WithEvents BtnSave As Button
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents TxbTask As TextBox
    Friend WithEvents BtnCrear As Button
    Friend WithEvents BtnSend As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents DtpSale As DateTimePicker
    Friend WithEvents BtnFormaPago As Button
    Friend WithEvents BtnSendFile As Button
    Friend WithEvents OFDList As OpenFileDialog
    Friend WithEvents ChkTesting As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents BGWTickets As System.ComponentModel.BackgroundWorker

End Class
