Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    Friend WithEvents TimerExportExcel As System.Windows.Forms.Timer
    Friend WithEvents TimerImportFromQdas As System.Windows.Forms.Timer
    Friend WithEvents PanLic As System.Windows.Forms.Panel
    Friend WithEvents CbExcelDesignType As VelviLin.CustomComboBox
    Friend WithEvents BtManual As System.Windows.Forms.Button
    Friend WithEvents PanOutPath As System.Windows.Forms.Panel
    Friend WithEvents PanOutputFile As System.Windows.Forms.Panel
End Class
