''' <summary>
''' A combo box with a coloured border (BorderFocusColor while it has the focus) and a coloured
''' drop-down arrow, painted over the native control after every WM_PAINT. With EnableMouseScroll
''' False the mouse wheel does not change the selection.
''' </summary>
Public Class CustomComboBox : Inherits ComboBox

    Private Const WM_PAINT As Integer = &HF

    Private myBorderCol As Color = Color.FromArgb(0, 151, 186)
    Private myBorderFocusCol As Color = Color.FromArgb(0, 151, 186)
    Private myArrowCol As Color = Color.White

    Public Property BorderColor() As Color
        Get
            Return myBorderCol
        End Get
        Set(ByVal value As Color)
            myBorderCol = value
            Invalidate()
        End Set
    End Property

    Public Property BorderFocusColor() As Color
        Get
            Return myBorderFocusCol
        End Get
        Set(ByVal value As Color)
            myBorderFocusCol = value
            Invalidate()
        End Set
    End Property

    Public Property ArrowColor() As Color
        Get
            Return myArrowCol
        End Get
        Set(ByVal value As Color)
            myArrowCol = value
            Invalidate()
        End Set
    End Property

    Public Property EnableMouseScroll As Boolean = True

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)

        If m.Msg = WM_PAINT Then
            Try
                Using g As Graphics = Graphics.FromHwnd(Handle)
                    Using borderPen As New Pen(If(Focused, myBorderFocusCol, myBorderCol))
                        g.DrawRectangle(borderPen, 0, 0, Width - 1, Height - 1)
                    End Using

                    ' The arrow is a small triangle centred in the button area at the right edge.
                    Dim buttonWidth As Integer = SystemInformation.VerticalScrollBarWidth
                    Dim cx As Integer = Width - buttonWidth \ 2 - 1
                    Dim cy As Integer = Height \ 2
                    Using arrowBrush As New SolidBrush(myArrowCol)
                        g.FillPolygon(arrowBrush, New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
                    End Using
                End Using
            Catch ex As Exception
            End Try
        End If
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        If EnableMouseScroll Then
            MyBase.OnMouseWheel(e)
        ElseIf TypeOf e Is HandledMouseEventArgs Then
            CType(e, HandledMouseEventArgs).Handled = True
        End If
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        MyBase.OnGotFocus(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        Invalidate()
    End Sub

End Class
