Partial Class frmProperty
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang der Auflistung.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ppgButton As System.Windows.Forms.PropertyGrid
    Friend WithEvents btnUebernehmen As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button


    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist NICHT möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ppgButton = New System.Windows.Forms.PropertyGrid()
        Me.btnUebernehmen = New System.Windows.Forms.Button()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ppgButton
        '
        Me.ppgButton.CommandsBackColor = System.Drawing.Color.Bisque
        Me.ppgButton.CommandsVisibleIfAvailable = True
        Me.ppgButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ppgButton.LargeButtons = False
        Me.ppgButton.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.ppgButton.Location = New System.Drawing.Point(6, 7)
        Me.ppgButton.Name = "ppgButton"
        Me.ppgButton.Size = New System.Drawing.Size(208, 224)
        Me.ppgButton.TabIndex = 0
        Me.ppgButton.Text = "PropertyGrid"
        Me.ppgButton.ViewBackColor = System.Drawing.SystemColors.Window
        Me.ppgButton.ViewForeColor = System.Drawing.SystemColors.WindowText
        '
        'btnUebernehmen
        '
        Me.btnUebernehmen.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUebernehmen.Location = New System.Drawing.Point(114, 234)
        Me.btnUebernehmen.Name = "btnUebernehmen"
        Me.btnUebernehmen.Size = New System.Drawing.Size(100, 25)
        Me.btnUebernehmen.TabIndex = 1
        Me.btnUebernehmen.Text = "Übernehmen"
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAbbrechen.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbbrechen.Location = New System.Drawing.Point(6, 234)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(100, 25)
        Me.btnAbbrechen.TabIndex = 2
        Me.btnAbbrechen.Text = "Abbrechen"
        '
        'frmProperty
        '
        Me.AcceptButton = Me.btnUebernehmen
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.PaleGreen
        Me.CancelButton = Me.btnAbbrechen
        Me.ClientSize = New System.Drawing.Size(216, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnUebernehmen)
        Me.Controls.Add(Me.ppgButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "frmProperty"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
