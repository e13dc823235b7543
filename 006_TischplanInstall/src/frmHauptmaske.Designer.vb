Partial Class frmHauptmaske
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnBeenden As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoClient As System.Windows.Forms.RadioButton
    Friend WithEvents rdoServer As System.Windows.Forms.RadioButton
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlAuswahl As System.Windows.Forms.Panel
    Friend WithEvents rdoMsde As System.Windows.Forms.RadioButton
    Friend WithEvents rdUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExpr As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdbUpdateMSDE As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSQL As System.Windows.Forms.RadioButton
    Friend WithEvents rdRestoreDB As System.Windows.Forms.RadioButton

    'Hinweis: Die folgende Prozedur wird vom Windows-Formular-Designer benötigt.
    'Das Bearbeiten ist mit dem Windows-Formular-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rdoClient = New System.Windows.Forms.RadioButton
        Me.rdoServer = New System.Windows.Forms.RadioButton
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnBeenden = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pnlAuswahl = New System.Windows.Forms.Panel
        Me.rdbUpdateMSDE = New System.Windows.Forms.RadioButton
        Me.rdoExpr = New System.Windows.Forms.RadioButton
        Me.rdoSQL = New System.Windows.Forms.RadioButton
        Me.rdoMsde = New System.Windows.Forms.RadioButton
        Me.rdUpdate = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.rdRestoreDB = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.pnlAuswahl.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoClient
        '
        Me.rdoClient.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoClient.ForeColor = System.Drawing.Color.Lime
        Me.rdoClient.Location = New System.Drawing.Point(65, 16)
        Me.rdoClient.Name = "rdoClient"
        Me.rdoClient.Size = New System.Drawing.Size(240, 24)
        Me.rdoClient.TabIndex = 0
        Me.rdoClient.Text = "Tischplan-Client-Installation"
        Me.rdoClient.Visible = False
        '
        'rdoServer
        '
        Me.rdoServer.BackColor = System.Drawing.SystemColors.Desktop
        Me.rdoServer.Checked = True
        Me.rdoServer.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoServer.ForeColor = System.Drawing.Color.Lime
        Me.rdoServer.Location = New System.Drawing.Point(65, 56)
        Me.rdoServer.Name = "rdoServer"
        Me.rdoServer.Size = New System.Drawing.Size(240, 24)
        Me.rdoServer.TabIndex = 1
        Me.rdoServer.TabStop = True
        Me.rdoServer.Text = "Tischplan-Server-Installation"
        Me.rdoServer.UseVisualStyleBackColor = False
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOk.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnOk.Location = New System.Drawing.Point(24, 28)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(100, 32)
        Me.btnOk.TabIndex = 41
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnBeenden
        '
        Me.btnBeenden.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnBeenden.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBeenden.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBeenden.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBeenden.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnBeenden.Location = New System.Drawing.Point(152, 28)
        Me.btnBeenden.Name = "btnBeenden"
        Me.btnBeenden.Size = New System.Drawing.Size(100, 32)
        Me.btnBeenden.TabIndex = 42
        Me.btnBeenden.Text = "Beenden"
        Me.btnBeenden.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox1.Controls.Add(Me.btnBeenden)
        Me.GroupBox1.Controls.Add(Me.btnOk)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Gold
        Me.GroupBox1.Location = New System.Drawing.Point(65, 281)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(342, 80)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        '
        'pnlAuswahl
        '
        Me.pnlAuswahl.Controls.Add(Me.rdRestoreDB)
        Me.pnlAuswahl.Controls.Add(Me.rdbUpdateMSDE)
        Me.pnlAuswahl.Controls.Add(Me.rdoExpr)
        Me.pnlAuswahl.Controls.Add(Me.rdoSQL)
        Me.pnlAuswahl.Controls.Add(Me.rdoMsde)
        Me.pnlAuswahl.Location = New System.Drawing.Point(65, 136)
        Me.pnlAuswahl.Name = "pnlAuswahl"
        Me.pnlAuswahl.Size = New System.Drawing.Size(342, 147)
        Me.pnlAuswahl.TabIndex = 55
        Me.pnlAuswahl.Visible = False
        '
        'rdbUpdateMSDE
        '
        Me.rdbUpdateMSDE.Enabled = False
        Me.rdbUpdateMSDE.ForeColor = System.Drawing.Color.Gold
        Me.rdbUpdateMSDE.Location = New System.Drawing.Point(44, 83)
        Me.rdbUpdateMSDE.Name = "rdbUpdateMSDE"
        Me.rdbUpdateMSDE.Size = New System.Drawing.Size(244, 24)
        Me.rdbUpdateMSDE.TabIndex = 3
        Me.rdbUpdateMSDE.Text = "Update MSDE to SQLEXPRESS"
        '
        'rdoExpr
        '
        Me.rdoExpr.ForeColor = System.Drawing.Color.Gold
        Me.rdoExpr.Location = New System.Drawing.Point(24, 53)
        Me.rdoExpr.Name = "rdoExpr"
        Me.rdoExpr.Size = New System.Drawing.Size(154, 24)
        Me.rdoExpr.TabIndex = 2
        Me.rdoExpr.Text = "SQLExpress Edition"
        '
        'rdoSQL
        '
        Me.rdoSQL.ForeColor = System.Drawing.Color.Gold
        Me.rdoSQL.Location = New System.Drawing.Point(144, 8)
        Me.rdoSQL.Name = "rdoSQL"
        Me.rdoSQL.Size = New System.Drawing.Size(120, 24)
        Me.rdoSQL.TabIndex = 1
        Me.rdoSQL.Text = "SQL-SERVER"
        '
        'rdoMsde
        '
        Me.rdoMsde.Checked = True
        Me.rdoMsde.ForeColor = System.Drawing.Color.Gold
        Me.rdoMsde.Location = New System.Drawing.Point(24, 8)
        Me.rdoMsde.Name = "rdoMsde"
        Me.rdoMsde.Size = New System.Drawing.Size(104, 24)
        Me.rdoMsde.TabIndex = 0
        Me.rdoMsde.TabStop = True
        Me.rdoMsde.Text = "MSDE"
        '
        'rdUpdate
        '
        Me.rdUpdate.BackColor = System.Drawing.SystemColors.Desktop
        Me.rdUpdate.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdUpdate.ForeColor = System.Drawing.Color.Lime
        Me.rdUpdate.Location = New System.Drawing.Point(65, 95)
        Me.rdUpdate.Name = "rdUpdate"
        Me.rdUpdate.Size = New System.Drawing.Size(240, 24)
        Me.rdUpdate.TabIndex = 56
        Me.rdUpdate.Text = "Tischplan - Update Programm"
        Me.rdUpdate.UseVisualStyleBackColor = False
        Me.rdUpdate.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Cornsilk
        Me.Label1.Location = New System.Drawing.Point(62, 364)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 16)
        Me.Label1.TabIndex = 57
        Me.Label1.Text = "Label1"
        '
        'rdRestoreDB
        '
        Me.rdRestoreDB.ForeColor = System.Drawing.Color.Gold
        Me.rdRestoreDB.Location = New System.Drawing.Point(24, 115)
        Me.rdRestoreDB.Name = "rdRestoreDB"
        Me.rdRestoreDB.Size = New System.Drawing.Size(228, 24)
        Me.rdRestoreDB.TabIndex = 4
        Me.rdRestoreDB.Text = "RestoreTischplan SQLEXPR"
        '
        'frmHauptmaske
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.BackColor = System.Drawing.SystemColors.Desktop
        Me.CancelButton = Me.btnBeenden
        Me.ClientSize = New System.Drawing.Size(458, 389)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rdUpdate)
        Me.Controls.Add(Me.pnlAuswahl)
        Me.Controls.Add(Me.rdoServer)
        Me.Controls.Add(Me.rdoClient)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmHauptmaske"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tischplan installieren"
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlAuswahl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
