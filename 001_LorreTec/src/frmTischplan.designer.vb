Partial Class frmTischplan
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlNummernblock As System.Windows.Forms.Panel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoRaumeinstellung As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBitmapeinstellung As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents btnScreenshot As System.Windows.Forms.Button
    Friend WithEvents btnF As System.Windows.Forms.Button
    Friend WithEvents btnZ As System.Windows.Forms.Button
    Friend WithEvents btnK As System.Windows.Forms.Button
    Friend WithEvents btnC As System.Windows.Forms.Button
    Friend WithEvents btnS As System.Windows.Forms.Button
    Friend WithEvents btnTENC As System.Windows.Forms.Button
    Friend WithEvents btnTEN9 As System.Windows.Forms.Button
    Friend WithEvents btnTEN8 As System.Windows.Forms.Button
    Friend WithEvents btnTEN6 As System.Windows.Forms.Button
    Friend WithEvents btnTEN5 As System.Windows.Forms.Button
    Friend WithEvents btnTEN4 As System.Windows.Forms.Button
    Friend WithEvents btnTEN3 As System.Windows.Forms.Button
    Friend WithEvents btnTEN2 As System.Windows.Forms.Button
    Friend WithEvents btnTEN1 As System.Windows.Forms.Button
    Friend WithEvents btnTENK As System.Windows.Forms.Button
    Friend WithEvents btnTEN0 As System.Windows.Forms.Button
    Friend WithEvents btnTEN7 As System.Windows.Forms.Button
    Friend WithEvents btnTENOK As System.Windows.Forms.Button
    Friend WithEvents txtTischeingabealt As System.Windows.Forms.TextBox
    Friend WithEvents txtTischeingabe As System.Windows.Forms.TextBox
    Friend WithEvents pnlTEeingabe As System.Windows.Forms.Panel
    Friend WithEvents btnbelTischev As System.Windows.Forms.Button
    Friend WithEvents btnbelTischez As System.Windows.Forms.Button
    Public WithEvents timerBelegteTische As System.Windows.Forms.Timer
    Friend WithEvents btnBonst As System.Windows.Forms.Button
    Friend WithEvents btnName As System.Windows.Forms.Button
    Friend WithEvents chkTiBedG As System.Windows.Forms.CheckBox
    Public WithEvents tmTw As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnInfo As System.Windows.Forms.Button

End Class
