' Dialog that asks for a new number, checks it against the shared MeasNumber record and the Excel
' sheet, and closes with OK or Cancel. On load, the message template is filled with the new and
' current numbers. The OK button and the Enter key both run ResultOk, which writes NewNum and
' Offs0 back into MeasNumber and decides whether the dialog may close. The label, picture box and
' layout panel send their mouse events to the same handlers, so the window can be dragged by its
' content.
Imports System.Threading
Imports System.Globalization
Public Class FormSetNumber
    ''' <summary>
    ''' Form location and screen cursor position captured at mouse down; MouseMove shifts the form
    ''' by how far the cursor has travelled since then.
    ''' </summary>
    Private nStartPos, nDragPos As Point
    ''' <summary>
    ''' Label text with its {0} and {1} placeholders still unfilled, kept so the message can be
    ''' filled again after each rejected entry.
    ''' </summary>
    Private original As String

    Public Sub New()
        ' The culture is set before InitializeComponent so that localized resources load in the
        ' chosen UI language.
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(UICulture)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            RecolorThemes(TlpSetNumber)
            AddHandler PbMsg.MouseDown, AddressOf Frm_MouseDown
            AddHandler PbMsg.MouseMove, AddressOf Frm_MouseMove
            AddHandler LblMsg.MouseDown, AddressOf Frm_MouseDown
            AddHandler LblMsg.MouseMove, AddressOf Frm_MouseMove
            AddHandler TlpSetNumber.MouseDown, AddressOf Frm_MouseDown
            AddHandler TlpSetNumber.MouseMove, AddressOf Frm_MouseMove
            Dim Light As Boolean = AppSettings.General.ThemeLight
            Select Case Light
                Case True
                    PbMsg.Image = My.Resources.ExclamationLight
                Case False
                    PbMsg.Image = My.Resources.ExclamationDark
            End Select
            AddHandler TbMeasNumber.KeyPress, AddressOf OnlyDigits_KeyPress
            original = LblMsg.Text
            LblMsg.Text = original.Replace("{0}", MeasNumber.NewNum).Replace("{1}", MeasNumber.CurNum)
            TbMeasNumber.Focus()
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
#Region "Location Form"
    Private Sub Frm_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If (e.Button = MouseButtons.Left) Then
            nStartPos = Me.Location
            nDragPos = Me.PointToScreen(New Point(e.X, e.Y))
        End If
    End Sub
    Private Sub Frm_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If (e.Button = MouseButtons.Left) Then
            Dim intDif As Point = Me.PointToScreen(New Point(e.X, e.Y))
            ' Example: start (100,100) and drag point (300,200); a cursor at (310,205) moves the
            ' form to (110,105).
            Me.Location = New Point(nStartPos.X + intDif.X - nDragPos.X, nStartPos.Y + intDif.Y - nDragPos.Y)
        End If
    End Sub
#End Region
    Private Sub BtOk_Click(sender As Object, e As EventArgs) Handles BtOk.Click
        Dim R = ResultOk()
        If R = DialogResult.OK Then
            Me.Close()
        End If
    End Sub

    Private Function ResultOk() As DialogResult
        Try
            With MeasNumber
                ' Val reads leading digits; empty or non-numeric text gives 0, which skips every
                ' check and returns the form's current DialogResult unchanged.
                .NewNum = Val(TbMeasNumber.Text)
                If .NewNum > 0 Then
                    ' Cell index of the new number: NewNum=3, Offset=2, Item=5 gives 3*2+5-2=9,
                    ' meaning row 9 when ColType is True and column 9 otherwise.
                    .Offs0 = .NewNum * .Offset + .Item - .Offset

                    Select Case .ColType
                        Case True
                            XlRng = XlSheet.Cells(.Offs0, .SCol)
                        Case False
                            XlRng = XlSheet.Cells(.SRow, .Offs0)
                    End Select

                    ' An empty target cell is accepted; an occupied one is accepted only when the
                    ' number is unchanged.
                    Select Case XlRng.Value Is Nothing
                        Case True
                            DialogResult = DialogResult.OK
                        Case Else
                            Select Case .NewNum = .CurNum
                                Case True
                                    DialogResult = DialogResult.OK
                                Case Else
                                    ' Occupied target: the message is filled again with the
                                    ' rejected number, None keeps the dialog open, and the text is
                                    ' selected for retyping.
                                    LblMsg.Text = original.Replace("{0}", .NewNum).Replace("{1}", MeasNumber.CurNum)
                                    DialogResult = DialogResult.None
                                    TbMeasNumber.SelectAll()
                            End Select
                    End Select
                End If
            End With
            Return DialogResult
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            ' Errors are reported and return Cancel, which both callers treat as not OK, so
            ' neither of them closes the form.
            Return DialogResult.Cancel
        End Try

    End Function

    Private Sub BtCancel_Click(sender As Object, e As EventArgs) Handles BtCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Enter acts like the OK button and runs the same check.
        If e.KeyCode = Keys.Enter Then
            Dim R = ResultOk()
            If R = DialogResult.OK Then
                Me.Close()
            End If
        End If
    End Sub
End Class
