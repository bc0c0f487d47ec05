Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    Friend WithEvents HeaderDescriptAscii As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DgvHeaderTraceName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DgvHeaderTraceValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DgvHeaderTraceDescr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanHeaderData As System.Windows.Forms.Panel
    Friend WithEvents LblPcdCmdMode As System.Windows.Forms.Label
    Friend WithEvents LblHeader As Label
    Friend WithEvents CbDateFormat As CustomComboBox
    Friend WithEvents LblDateFormat As Label
    Friend WithEvents LblIdSeparator As Label
    Friend WithEvents CbIdSeparator As CustomComboBox
    Friend WithEvents CbIdFrom2 As CustomComboBox
    Friend WithEvents CbIdFrom3 As CustomComboBox

    Friend WithEvents LineInfo2 As PictureBox
    Friend WithEvents LineInfo1 As PictureBox
    Friend WithEvents LineHome2 As PictureBox
    Friend WithEvents LineHome1 As PictureBox
    Friend WithEvents LineExcelHeader As PictureBox
    Friend WithEvents LineEndAsci As PictureBox
    Friend WithEvents LineEndAdvanced As PictureBox
    Friend WithEvents LineEndGeneral As PictureBox
    Friend WithEvents LineEndExcelHeader As PictureBox
    Friend WithEvents LineEndXlTraces As PictureBox
    Friend WithEvents LineAsciiHeader As PictureBox
    Friend WithEvents LineEndAsciiHeader As PictureBox
    Friend WithEvents LineInfo0 As PictureBox
    Friend WithEvents LineHome0 As PictureBox
    Friend WithEvents LineSet0 As PictureBox
    Friend WithEvents LblAscConfig As Label
    Friend WithEvents BtSaveAscConfig As Button
    Friend WithEvents BtLoadAscConfig As Button
    Friend WithEvents TbAsciiConfigFile As CustControl.CustomTextBox
    Friend WithEvents LblTruePos As Label
    Friend WithEvents ChbTruePos As CheckBox
    Friend WithEvents PbInvalid As PictureBox
    Friend WithEvents TbInvalid As CustControl.CustomTextBox
    Friend WithEvents LblInvAsc As Label
    Friend WithEvents TbInvAsc As CustControl.CustomTextBox
    Friend WithEvents LblQdas As Label
    Friend WithEvents TlpQdas As TableLayoutPanel
    Friend WithEvents LblPcd As Label
    Friend WithEvents TlpPcd As TableLayoutPanel
    Friend WithEvents LineEndQdas As PictureBox
    Friend WithEvents LineEndPcd As PictureBox
    Friend WithEvents LblFramework As Label
    Friend WithEvents PbOpenFile As PictureBox
    Friend WithEvents RbExcel As CustControl.CustomRadioButton
    Friend WithEvents RbAscii As CustControl.CustomRadioButton
    Friend WithEvents RbDimInRows As CustControl.CustomRadioButton
    Friend WithEvents RbDimInColumns As CustControl.CustomRadioButton
    Friend WithEvents RbPcdCmdModeEx As CustControl.CustomRadioButton
    Friend WithEvents RbPcdCmdModeExec As CustControl.CustomRadioButton
    Friend WithEvents RbPcdCmdModeDefault As CustControl.CustomRadioButton
    Friend WithEvents PanSettings As System.Windows.Forms.Panel
    Friend WithEvents PanInfo As System.Windows.Forms.Panel
    Friend WithEvents BtAscii As Button
    Friend WithEvents BtPcd As Button

End Class
