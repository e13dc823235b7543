Partial Class frmMessagebox
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnJa As System.Windows.Forms.Button
    Friend WithEvents btnNein As System.Windows.Forms.Button
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnJa = New System.Windows.Forms.Button
        Me.btnNein = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(64, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 18)
        Me.Label1.TabIndex = 0
        '
        'btnJa
        '
        Me.btnJa.BackColor = System.Drawing.SystemColors.Control
        Me.btnJa.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnJa.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnJa.Location = New System.Drawing.Point(65, 88)
        Me.btnJa.Name = "btnJa"
        Me.btnJa.Size = New System.Drawing.Size(120, 32)
        Me.btnJa.TabIndex = 1
        Me.btnJa.Text = "Ja"
        Me.btnJa.UseVisualStyleBackColor = False
        '
        'btnNein
        '
        Me.btnNein.BackColor = System.Drawing.SystemColors.Control
        Me.btnNein.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnNein.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNein.Location = New System.Drawing.Point(208, 88)
        Me.btnNein.Name = "btnNein"
        Me.btnNein.Size = New System.Drawing.Size(128, 32)
        Me.btnNein.TabIndex = 2
        Me.btnNein.Text = "Nein"
        Me.btnNein.UseVisualStyleBackColor = False
        '
        'frmMessagebox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(392, 144)
        Me.Controls.Add(Me.btnNein)
        Me.Controls.Add(Me.btnJa)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMessagebox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
