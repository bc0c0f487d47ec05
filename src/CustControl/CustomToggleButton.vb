Imports System.ComponentModel

Namespace CustControl
Public Class CustomToggleButton : Inherits CheckBox

    ''' <summary>
    ''' Off and on colors for the track and the round knob. SolidStyle decides whether the track is
    ''' filled or only outlined.
    ''' </summary>
    Private offBackColorField As Color = Color.FromArgb(44, 109, 124)
    Private offToggleColorField As Color = Color.White
    Private on_BackColorField As Color = Color.FromArgb(0, 151, 186)
    Private on_ToggleColorField As Color = Color.White
    Private solidStyleField As Boolean = True

    <Category("Code Advance")>
    Public Property OnBackColor As Color
        Get
            Return on_BackColorField
        End Get
        Set(ByVal Value As Color)
            on_BackColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property OnToggleColor As Color
        Get
            Return on_ToggleColorField
        End Get
        Set(ByVal Value As Color)
            on_ToggleColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property OffBackColor As Color
        Get
            Return offBackColorField
        End Get
        Set(ByVal Value As Color)
            offBackColorField = Value
            Invalidate()
        End Set
    End Property

    Public Property OffToggleColor As Color
        Get
            Return offToggleColorField
        End Get
        Set(ByVal Value As Color)
            offToggleColorField = Value
            Invalidate()
        End Set
    End Property

    <DefaultValue(True)>
    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get

        Set(ByVal Value As String)

        End Set
    End Property

    <DefaultValue(True)>
    Public Property SolidStyle As Boolean
        Get
            Return solidStyleField
        End Get
        Set(ByVal Value As Boolean)
            solidStyleField = Value
            Invalidate()
        End Set
    End Property

#Region " Constructors "

    Public Sub New()
        ' At the minimum size of 36 by 18, the track's ends are 17-pixel circles and the knob is
        ' 13 pixels, so the knob has separate left and right positions.
        MinimumSize = New Size(36, 18)
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Builds a pill outline from a left half-circle sweeping from 90 to 270 degrees and a right
    ''' half-circle from 270 to 450. CloseFigure joins them with straight top and bottom edges. At
    ''' Width 36 and Height 18, both arcs use 17-pixel squares, at X 0 and X 17.
    ''' </summary>
    Private Function GetFigurePath() As Drawing2D.GraphicsPath
        Dim TBRect = Height - 1
        Dim RectLeft As Rectangle = New Rectangle(0, 0, TBRect, TBRect)
        Dim RectRight As Rectangle = New Rectangle(Width - TBRect - 2, 0, TBRect, TBRect)

        Dim pth As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
        pth.StartFigure()
        pth.AddArc(RectLeft, 90, 180)
        pth.AddArc(RectRight, 270, 180)
        pth.CloseFigure()
        Return pth
    End Function

    <DebuggerStepThrough()>
    Protected Overrides Sub OnPaint(ByVal pEvent As PaintEventArgs)

        ' e is True, so the Select Case below takes its first branch exactly when Checked is True.
        Dim e = True

        ' The knob is 5 pixels smaller than the height and sits at Y 2, which leaves a margin
        ' inside the track.
        Dim ToggleSize As Integer = Height - 5

        pEvent.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        pEvent.Graphics.Clear(BackColor)

        Dim _OnBackColor = OnBackColor
        Dim _onBackColor1 = on_BackColorField
        Dim _onToggleColor = on_ToggleColorField
        Dim _offBackColor = OffBackColor
        Dim _offBackColor1 = offBackColorField
        Dim _offToggleColor = offToggleColorField
        Dim _borderColor = Color.FromArgb(64, 64, 64)

        ' When disabled, the outline and knob are painted dark gray. The solid fill uses the field
        ' colors captured above, which this block does not change.
        If Not Enabled Then
            _OnBackColor = _borderColor
            _onToggleColor = _borderColor
            _offBackColor = _borderColor
            _offToggleColor = _borderColor
        End If

        Select Case Checked
            Case e
                'DRAW IN CHECKED STATE

                If solidStyleField Then
                    Using br As New SolidBrush(_onBackColor1), pth As Drawing2D.GraphicsPath = GetFigurePath()
                        pEvent.Graphics.FillPath(br, pth)
                    End Using
                Else
                    Using pn As New Pen(_OnBackColor, 2), pth As Drawing2D.GraphicsPath = GetFigurePath()
                        pEvent.Graphics.DrawPath(pn, pth)
                    End Using
                End If

                ' The checked knob sits at the right, at X = Width - Height + 1. For example, 36 -
                ' 18 + 1 = 19, so a 13-pixel knob ends at X 32.
                Using br As New SolidBrush(_onToggleColor)
                    pEvent.Graphics.FillEllipse(br, New Rectangle(Width - Height + 1, 2, ToggleSize, ToggleSize))
                End Using
            Case Else
                'DRAW IN UNCHECKED STATE

                If solidStyleField Then
                    Using br As New SolidBrush(_offBackColor1), pth As Drawing2D.GraphicsPath = GetFigurePath()
                        pEvent.Graphics.FillPath(br, pth)
                    End Using
                Else
                    Using pn As New Pen(_offBackColor, 2), pth As Drawing2D.GraphicsPath = GetFigurePath()
                        pEvent.Graphics.DrawPath(pn, pth)
                    End Using
                End If

                ' The unchecked knob sits at the left, 2 pixels in from the left and top edges.
                Using br As New SolidBrush(_offToggleColor)
                    pEvent.Graphics.FillEllipse(br, New Rectangle(2, 2, ToggleSize, ToggleSize))
                End Using
        End Select
    End Sub

#End Region

End Class
End Namespace
