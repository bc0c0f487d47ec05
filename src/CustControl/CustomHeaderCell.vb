Namespace CustControl
''' <summary>
''' Row header cell that sizes itself to its text and draws that text over a background-only base
''' paint.
''' </summary>
Public Class CustomHeaderCell
    Inherits DataGridViewRowHeaderCell
    ''' <summary>
    ''' Width is the measured header text plus left and right padding, while height stays the base
    ''' cell's; e.g. text 38 pixels wide with padding 3 and 3 gives width 44. String.Format turns a
    ''' Nothing formatted value into an empty string before measuring.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As _
     System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
        ' get the cell preferred size 
        Dim baseSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' measure the header text 
        Dim headerText As Size = TextRenderer.MeasureText(String.Format("{0}", Me.DataGridView.Rows(rowIndex).HeaderCell.FormattedValue), cellStyle.Font)

        ' get the padding for a cell 
        Dim padding As Padding = cellStyle.Padding
        ' set the width 
        Return New Size(headerText.Width + padding.Left + padding.Right, baseSize.Height)
    End Function
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        ' Only Background is passed, so the base class draws no header glyph, base text, border or
        ' error icon; the text drawn next is the cell's only content.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (DataGridViewPaintParts.Background))

        ' look into the formatted value 
        TextRenderer.DrawText(graphics, String.Format("{0}", formattedValue), cellStyle.Font, cellBounds, _
           cellStyle.ForeColor)

    End Sub
End Class
End Namespace
