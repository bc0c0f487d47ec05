Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    Friend WithEvents PanExcelConfig As Panel
    Friend WithEvents PanAsciiConfig As Panel
    Friend WithEvents TbAsciiConfig As CustControl.CustomTextBox
    Friend WithEvents PboxInvalid As PictureBox

End Class
