Imports System.ComponentModel

Namespace CustControl
''' <summary>CustomRadioButton control can be used as a drop in replacement for the standard RadioButton</summary>
Public Class CustomRadioButton : Inherits RadioButton

    ''' <summary>
    ''' Default colors for the checked ring and dot, and for the unchecked ring or disk. OnPaint
    ''' swaps in the three disabled colors below whenever the control is disabled.
    ''' </summary>
    Private checkedColorField As Color = Color.FromArgb(255, 0, 151, 186)
    Private unCheckedColorField As Color = Color.FromArgb(255, 32, 81, 95)
    Private disabledForeColorField As Color = Color.FromArgb(255, 100, 119, 123)
    Private disabledBackColorField As Color = Color.FromArgb(255, 26, 63, 74)
    Private disabledCheckedBackColorField As Color = Color.FromArgb(255, 14, 105, 127)
    ''' <summary>
    ''' When True, an unchecked button is painted as a filled disk instead of an outlined ring.
    ''' </summary>
    Private uncheckedSolidStyleField As Boolean = False

    Public Property CheckedColor As Color
        Get
            Return checkedColorField
        End Get
        Set(ByVal Value As Color)
            checkedColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property UnCheckedColor As Color
        Get
            Return unCheckedColorField
        End Get
        Set(ByVal Value As Color)
            unCheckedColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property DisabledForeColor As Color
        Get
            Return disabledForeColorField
        End Get
        Set(ByVal Value As Color)
            disabledForeColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property DisabledBackColor As Color
        Get
            Return disabledBackColorField
        End Get
        Set(ByVal Value As Color)
            disabledBackColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property DisabledCheckedBackColor As Color
        Get
            Return disabledCheckedBackColorField
        End Get
        Set(ByVal Value As Color)
            disabledCheckedBackColorField = Value
            Invalidate()
        End Set
    End Property

    <DefaultValue(False)>
    Public Property UncheckedSolidStyle As Boolean
        Get
            Return uncheckedSolidStyleField
        End Get
        Set(ByVal Value As Boolean)
            uncheckedSolidStyleField = Value
            Invalidate()
        End Set
    End Property

#Region " Constructors "
    ''' <summary>
    ''' The 21-pixel minimum height leaves room to center the 14-pixel circle with a margin above
    ''' and below it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MinimumSize = New Size(0, 21)
        Padding = New Padding(10, 0, 0, 0)
    End Sub
#End Region

    ''' <summary>
    ''' Paints the whole control itself without calling the base paint. It clears to BackColor first
    ''' so no part of the standard glyph remains.
    ''' </summary>
    <DebuggerStepThrough()>
    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        Dim graph As Graphics = pevent.Graphics
        graph.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Dim ButtonSize As Single = 14
        Dim CheckSize As Single = 8

        Dim ButtonRect As RectangleF = New RectangleF()
        ButtonRect.X = 0.5!
        ButtonRect.Y = (Height - ButtonSize) / 2
        ButtonRect.Width = ButtonSize
        ButtonRect.Height = ButtonSize

        ' The dot is centered inside the circle. At Height 21 the circle starts at Y 3.5 and the
        ' dot at Y 6.5. The dot's X is 0.5 + (14 - 8) / 2 = 3.5, so both share the center (7.5,
        ' 10.5).
        Dim CheckRect As RectangleF = New RectangleF()
        CheckRect.X = ButtonRect.X + CSng(ButtonRect.Width - CheckSize) / 2
        CheckRect.Y = (Height - CheckSize) / 2
        CheckRect.Width = CheckSize
        CheckRect.Height = CheckSize

        ' BColor paints the checked ring and dot, EColor the unchecked ring or disk, and TColor
        ' the text.
        Dim BColor As Color = checkedColorField
        Dim EColor As Color = unCheckedColorField

        Dim TColor As Color = ForeColor

        ' The disabled state overrides all three colors, so none of the enabled colors shows while
        ' Enabled is False.
        If Not Enabled Then
            TColor = DisabledForeColor
            EColor = DisabledBackColor
            BColor = DisabledCheckedBackColor
        End If

        Using borderPen As Pen = New Pen(BColor, 1.6!)
            Using checkBrush As SolidBrush = New SolidBrush(BColor)
                Using btn_aa As SolidBrush = New SolidBrush(TColor)
                    graph.Clear(BackColor)
                    If Checked Then
                        graph.DrawEllipse(borderPen, ButtonRect)
                        graph.FillEllipse(checkBrush, CheckRect)
                    ElseIf uncheckedSolidStyleField Then
                        Using solidBrush As SolidBrush = New SolidBrush(EColor)
                            graph.FillEllipse(solidBrush, ButtonRect)
                        End Using
                    Else
                        ' The same pen is recolored for the unchecked outline, so the 1.6 width is
                        ' identical in both states.
                        borderPen.Color = EColor
                        graph.DrawEllipse(borderPen, ButtonRect)
                    End If

                    ' The text starts 6 pixels right of the 14-pixel circle, at X 20. It is
                    ' centered vertically using the height TextRenderer measures for the current
                    ' Text and Font.
                    graph.DrawString(
                        Text, Font,
                        btn_aa,
                        ButtonSize + 6,
                        CSng((Height - (TextRenderer.MeasureText(Text, Font)).Height) / 2))
                End Using
            End Using
        End Using
    End Sub
End Class
End Namespace
