' Supplies a plain result-count holder and two owner-drawn WinForms controls. CustomRadioButton
' replaces the base painting entirely: on each paint it clears the control, draws the radio circle
' and its text, and picks colors from its fields according to the Enabled and Checked state.
' CustomTextBox keeps the native text box painting and then draws a colored border over it
' whenever a WM_PAINT message arrives. In both controls the property setters force a repaint, so a
' new color or size shows at once.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports VelviLin.CustControl
Imports System.Collections.Generic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Linq

Namespace Result
''' <summary>
''' Plain integer tallies with no logic of their own; each one starts at zero.
''' </summary>
Public Class ClsResults
    Public Property Bad As Integer
    Public Property Crit As Integer
    Public Property Ok As Integer
    Public Property Inv As Integer
    Public Property All As Integer
End Class
End Namespace

Namespace CustControl

Public Class CustomRadioButton
    Inherits RadioButton

    ''' <summary>
    ''' These defaults are read directly by OnPaint, so changing a field here changes how every new
    ''' instance looks.
    ''' </summary>
    Private checkedColorField As System.Drawing.Color = Color.FromArgb(255, 0, 151, 186)
    Private unCheckedColorField As System.Drawing.Color = Color.FromArgb(255, 32, 81, 95)
    Private disabledForeColorField As System.Drawing.Color = Color.FromArgb(255, 100, 119, 123)
    Private disabledBackColorField As System.Drawing.Color = Color.FromArgb(255, 26, 63, 74)
    Private disabledCheckedBackColorField As System.Drawing.Color = Color.FromArgb(255, 14, 105, 127)
    Private uncheckedSolidStyleField As Boolean = False

    ''' <summary>
    ''' Each color setter calls Invalidate, so the control repaints with the new value at the next
    ''' paint pass.
    ''' </summary>
    Public Property CheckedColor() As Color
        Get
            Return Me.checkedColorField
        End Get
        Set(ByVal value As Color)
            Me.checkedColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property UnCheckedColor() As Color
        Get
            Return Me.unCheckedColorField
        End Get
        Set(ByVal value As Color)
            Me.unCheckedColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledForeColor() As Color
        Get
            Return Me.disabledForeColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledForeColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledBackColor() As Color
        Get
            Return Me.disabledBackColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledBackColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledCheckedBackColor() As Color
        Get
            Return Me.disabledCheckedBackColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledCheckedBackColorField = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The DefaultValue attribute matches the field initializer, so the designer leaves a False
    ''' value out of the generated code.
    ''' </summary>
    <DefaultValue(False)> _
    Public Property UncheckedSolidStyle() As Boolean
        Get
            Return Me.uncheckedSolidStyleField
        End Get
        Set(ByVal value As Boolean)
            Me.uncheckedSolidStyleField = value
            Me.Invalidate()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' A minimum height of 21 leaves room for the 14-pixel circle, which OnPaint centers
        ' vertically. A width of 0 leaves the width unconstrained.
        Me.MinimumSize = New Size(0, 21)
        Me.Padding = New Padding(10, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' MyBase.OnPaint is never called, so this method draws the background, the circle and the text
    ''' itself.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        Dim graphic As Graphics = pevent.Graphics
        graphic.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim radioDiameter As Single = 14.0F
        Dim checkDiameter As Single = 8.0F
        Dim radioRect As New RectangleF()
        radioRect.X = 0.5F
        ' This centers the circle vertically, e.g. Height 21 gives Y = 3.5. The dot then gets X =
        ' 0.5 + 3 = 3.5 and Y = 6.5, so it sits concentric inside the 14-pixel ring.
        radioRect.Y = (Me.Height - radioDiameter) / 2
        radioRect.Width = radioDiameter
        radioRect.Height = radioDiameter
        Dim checkRect As New RectangleF()
        checkRect.X = radioRect.X + (radioRect.Width - checkDiameter) / 2
        checkRect.Y = (Me.Height - checkDiameter) / 2
        checkRect.Width = checkDiameter
        checkRect.Height = checkDiameter
        Dim col As Color = Me.checkedColorField
        Dim col2 As Color = Me.unCheckedColorField
        Dim col3 As Color = Me.ForeColor

        ' When disabled, all three colors are swapped for the disabled set. col is used for both
        ' the checked ring and its inner dot.
        If Not Me.Enabled Then
            col3 = Me.DisabledForeColor
            col2 = Me.DisabledBackColor
            col = Me.DisabledCheckedBackColor
        End If

        Using checkPen As New Pen(col, 1.6F)
            Using checkBrush As New SolidBrush(col)
                Using textBrush As New SolidBrush(col3)
                    ' The whole surface is cleared first because no base painting ran to erase the
                    ' previous frame.
                    graphic.Clear(Me.BackColor)

                    If Me.Checked Then
                        graphic.DrawEllipse(checkPen, radioRect)
                        graphic.FillEllipse(checkBrush, checkRect)
                    Else
                        ' An unchecked button is shown either as a solid disc in col2 or as a col2
                        ' outline, depending on UncheckedSolidStyle.
                        If Me.uncheckedSolidStyleField Then
                            Using uncheckedBrush As New SolidBrush(col2)
                                graphic.FillEllipse(uncheckedBrush, radioRect)
                            End Using
                        Else
                            ' The checked-state pen is reused by recoloring it; this is safe
                            ' because the checked branch did not run.
                            checkPen.Color = col2
                            graphic.DrawEllipse(checkPen, radioRect)
                        End If
                    End If

                    ' Text starts at x = 14 + 6 = 20 and is centered vertically by its measured
                    ' height, e.g. Height 21 and text height 13 give y = 4.
                    graphic.DrawString(Me.Text, Me.Font, textBrush, radioDiameter + 6.0F, CSng((Me.Height - TextRenderer.MeasureText(Me.Text, Me.Font).Height) / 2))
                End Using
            End Using
        End Using
    End Sub
End Class

Public Class CustomTextBox
    Inherits TextBox


    ''' <summary>
    ''' DrawBorder uses the second color when the control is disabled, not when it merely lacks
    ''' focus.
    ''' </summary>
    Private myBorderCol As Color = Color.FromArgb(0, 151, 186)
    Private myBorderDisabledCol As Color = Color.FromArgb(27, 60, 68)
    Private myBorderSize As Integer = 1

    ''' <summary>
    ''' 15 is the Win32 WM_PAINT message id (0x000F).
    ''' </summary>
    Private Const WM_PAINT As Integer = 15

    ''' <summary>
    ''' These window DC calls let DrawBorder paint over the native text box drawing. Each GetDC must
    ''' be matched by a ReleaseDC.
    ''' </summary>
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Get set border color
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return myBorderCol
        End Get
        Set(value As Color)
            myBorderCol = value
            ' Refresh repaints immediately, which sends WM_PAINT and so redraws the border with
            ' the new value.
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get set unfocused border color
    ''' </summary>
    Public Property BorderDisabledColor() As Color
        Get
            Return myBorderDisabledCol
        End Get
        Set(value As Color)
            myBorderDisabledCol = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get set border size
    ''' </summary>
    Public Property BorderSize() As Integer
        Get
            Return myBorderSize
        End Get
        Set(value As Integer)
            myBorderSize = value
            Me.Refresh()
        End Set
    End Property

    Public Sub New()
        ' WndProc draws the custom border only in FixedSingle style, so this setting is needed for
        ' the border to appear.
        Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Draw textbox border
    ''' </summary>
    ''' <param name="m">Message object by reference</param>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The base handles the message first, so the border is drawn on top of the native painting
        ' rather than being overwritten by it.
        MyBase.WndProc(m)

        Try

            ' Exceptions from drawing are caught and written to Debug output, so they do not
            ' escape the window procedure.
            If Me.BorderStyle = BorderStyle.FixedSingle Then

                'Draw textbox border
                If m.Msg = WM_PAINT Then
                    DrawBorder()
                End If

            End If

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("Error in WndProc " & ex.Message)
            System.Diagnostics.Debug.WriteLine("StackTrace " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Draw border. Override if needed
    ''' </summary>
    Protected Overridable Sub DrawBorder()
        Dim hdc As IntPtr
        hdc = GetDC(Handle)
        Dim g = Graphics.FromHdc(hdc)

        ' One is subtracted because DrawRectangle covers the right and bottom edge pixels; a width
        ' of 100 draws columns 0 to 99.
        Dim rect = New Rectangle(0, 0, Width - 1, Height - 1)
        Dim clr As Pen

        If Me.Enabled Then
            clr = New Pen(myBorderCol, myBorderSize) ' Border color
        Else
            clr = New Pen(myBorderDisabledCol, myBorderSize) ' Border color
        End If

        g.DrawRectangle(clr, rect)

        clr.Dispose()
        g.Dispose()

        ReleaseDC(Handle, hdc)
    End Sub

End Class
End Namespace
