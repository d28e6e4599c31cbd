<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFormaPago
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DGVPlus = New System.Windows.Forms.DataGridView()
        Me.DGVCMetPag = New System.Windows.Forms.DataGridView()
        Me.DGVFormaPag = New System.Windows.Forms.DataGridView()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.lb1 = New System.Windows.Forms.Label()
        Me.lb2 = New System.Windows.Forms.Label()
        Me.lb3 = New System.Windows.Forms.Label()
        CType(Me.DGVPlus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVCMetPag, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVFormaPag, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVPlus
        '
        Me.DGVPlus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVPlus.Location = New System.Drawing.Point(15, 12)
        Me.DGVPlus.Name = "DGVPlus"
        Me.DGVPlus.Size = New System.Drawing.Size(230, 231)
        Me.DGVPlus.TabIndex = 5
        '
        'DGVCMetPag
        '
        Me.DGVCMetPag.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVCMetPag.Location = New System.Drawing.Point(268, 12)
        Me.DGVCMetPag.Name = "DGVCMetPag"
        Me.DGVCMetPag.Size = New System.Drawing.Size(292, 231)
        Me.DGVCMetPag.TabIndex = 6
        '
        'DGVFormaPag
        '
        Me.DGVFormaPag.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVFormaPag.Location = New System.Drawing.Point(658, 12)
        Me.DGVFormaPag.Name = "DGVFormaPag"
        Me.DGVFormaPag.Size = New System.Drawing.Size(397, 231)
        Me.DGVFormaPag.TabIndex = 7
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(566, 79)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(86, 23)
        Me.BtnAdd.TabIndex = 0
        Me.BtnAdd.Text = "Agregar -->"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.Location = New System.Drawing.Point(566, 149)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(86, 23)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.Text = "<-- Borrar"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'lb1
        '
        Me.lb1.AutoSize = True
        Me.lb1.Location = New System.Drawing.Point(12, 246)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(0, 13)
        Me.lb1.TabIndex = 2
        '
        'lb2
        '
        Me.lb2.AutoSize = True
        Me.lb2.Location = New System.Drawing.Point(327, 246)
        Me.lb2.Name = "lb2"
        Me.lb2.Size = New System.Drawing.Size(0, 13)
        Me.lb2.TabIndex = 3
        '
        'lb3
        '
        Me.lb3.AutoSize = True
        Me.lb3.Location = New System.Drawing.Point(644, 246)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(0, 13)
        Me.lb3.TabIndex = 4
        '
        'FrmFormaPago
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1067, 262)
        Me.Controls.Add(Me.lb3)
        Me.Controls.Add(Me.lb2)
        Me.Controls.Add(Me.lb1)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.DGVFormaPag)
        Me.Controls.Add(Me.DGVCMetPag)
        Me.Controls.Add(Me.DGVPlus)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFormaPago"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Formas de pago Catalogs SAT"
        CType(Me.DGVPlus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVCMetPag, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVFormaPag, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DGVPlus As DataGridView
    Friend WithEvents DGVCMetPag As DataGridView
    Friend WithEvents DGVFormaPag As DataGridView
    Friend WithEvents BtnAdd As Button
    Friend WithEvents BtnDelete As Button
    Friend WithEvents lb1 As Label
    Friend WithEvents lb2 As Label
    Friend WithEvents lb3 As Label
End Class
