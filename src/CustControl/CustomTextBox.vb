Imports System.Drawing.Drawing2D

Namespace CustControl
Public Class CustomTextBox : Inherits TextBox

#Region "API"
    Private Const WM_PAINT As Integer = &HF
    ''' <summary>
    ''' Window device-context functions, used to draw the border straight onto the control after the
    ''' native paint.
    ''' </summary>
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

#End Region

#Region "Variables"

    'Must Use
    Private myBorderCol As Color = Color.FromArgb(0, 151, 186)
    ''' <summary>
    ''' Border colors and pen width used by DrawBorder. The disabled color is chosen whenever
    ''' Enabled is False.
    ''' </summary>
    Private myBorderDisabledCol As Color = Color.FromArgb(27, 60, 68)
    Private myBorderSize As Int32 = 1

    'Additional
    Private m_Hint As String
#End Region

#Region "Properties"

    'Must Use
    Public Property BorderColor() As Color
        Get
            Return myBorderCol
        End Get
        Set(ByVal value As Color)
            myBorderCol = value
            Me.Refresh()
        End Set
    End Property

    Public Property BorderDisabledColor() As Color
        Get
            Return myBorderDisabledCol
        End Get
        Set(ByVal value As Color)
            myBorderDisabledCol = value
            Me.Refresh()
        End Set
    End Property

    Public Property BorderSize() As Int32
        Get
            Return myBorderSize
        End Get
        Set(ByVal value As Int32)
            myBorderSize = value
            Me.Refresh()
        End Set
    End Property

    'Additional
    Public Property Hint() As String
        Get
            ' Placeholder text, drawn in gray italics only while the box is empty and unfocused.
            Return m_Hint
        End Get
        Set(ByVal value As String)
            m_Hint = value
            Invalidate()
        End Set
    End Property


#End Region

#Region "Constructors"

    Public Sub New()
        ' DrawBorder runs only while BorderStyle is FixedSingle, so this default turns the custom
        ' border on.
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Lets the native control paint first, then draws the custom border and the hint on top, so
    ''' both are redrawn after every WM_PAINT.
    ''' </summary>
    <DebuggerStepThrough()>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)

        ' Any exception raised while drawing is caught and dropped, so a drawing failure does not
        ' propagate out of WndProc.
        Try

            If BorderStyle = Windows.Forms.BorderStyle.FixedSingle Then
                If m.Msg = WM_PAINT Then
                    DrawBorder()
                End If
            End If

            'Additional
            If m.Msg = WM_PAINT Then
                ' The hint appears only when three conditions hold: no focus, empty Text and a
                ' non-empty Hint. Typing or focusing the box hides it on the next paint.
                If Not Focused Then
                    If String.IsNullOrEmpty(MyBase.Text) Then
                        If Not String.IsNullOrEmpty(Hint) Then
                            Dim _font = New Font(Font.FontFamily, Font.Size, FontStyle.Italic)
                            Dim _pos = New Point(ClientRectangle.Location)
                            ' Offsets the hint 5 pixels from the left and twice the border width
                            ' from the top, for example 2 pixels with BorderSize 1.
                            _pos.X += 5
                            _pos.Y += BorderSize * 2
                            Dim _size = New Size(ClientRectangle.Size)
                            Dim _rec = New Rectangle(_pos, _size)
                            Using g = CreateGraphics()
                                ' Drawing with BackColor as the background covers whatever the
                                ' native paint left in that area.
                                TextRenderer.DrawText(g, Hint, _font, _rec, SystemColors.GrayText, BackColor, TextFormatFlags.Default)
                            End Using
                            _font.Dispose()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    <DebuggerStepThrough()>
    Protected Overridable Sub DrawBorder()

        ' The Graphics is built over a DC from GetDC. It is disposed before ReleaseDC returns the
        ' DC, because it uses that handle until it is disposed.
        Dim mP As IntPtr = GetDC(Handle)
        Dim mG As Graphics = Graphics.FromHdc(mP)
        ' Width - 1 and Height - 1 keep the right and bottom edges of a 1-pixel outline inside the
        ' control.
        Dim ClientBRight As Rectangle = New Rectangle(0, 0, Width - 1, Height - 1)

        Dim currentBorderPen As Pen

        If Enabled Then
            currentBorderPen = New Pen(myBorderCol, myBorderSize)
        Else
            currentBorderPen = New Pen(myBorderDisabledCol, myBorderSize)
        End If

        mG.DrawRectangle(currentBorderPen, ClientBRight)
        currentBorderPen.Dispose()
        mG.Dispose()
        ReleaseDC(Handle, mP)

    End Sub

    'Additional
    <DebuggerStepThrough()>
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        ' Reassigning Hint runs its setter, which calls Invalidate. An empty box therefore
        ' repaints and shows its hint once focus leaves.
        If String.IsNullOrEmpty(Text) Then
            Hint = Hint
        End If
        MyBase.OnLeave(e)
    End Sub

#End Region

End Class
End Namespace
