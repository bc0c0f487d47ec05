Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    Friend WithEvents TbConfigFile As CustControl.CustomTextBox
    Friend WithEvents CbOutputFileName5 As CustomComboBox
End Class
