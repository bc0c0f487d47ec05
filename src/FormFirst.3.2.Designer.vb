Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    Friend WithEvents PboxGreen As PictureBox
    Friend WithEvents PboxYellow As PictureBox
    Friend WithEvents PboxRed As PictureBox
    Friend WithEvents PboxAll As PictureBox
    Friend WithEvents TbGreen As CustControl.CustomTextBox
    Friend WithEvents TbYellow As CustControl.CustomTextBox
    Friend WithEvents TbRed As CustControl.CustomTextBox
End Class
