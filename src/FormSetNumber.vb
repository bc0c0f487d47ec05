Imports System.Globalization
Imports System.Threading
Imports VelviLin.Interop
Imports VelviLin.Progress

Public Class FormSetNumber
    ''' <summary>
    ''' Setting the UI culture before InitializeComponent makes the ComponentResourceManager calls
    ''' there load the label and button texts for UICultureName; set afterwards, the texts would
    ''' stay in the previous culture.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(UICultureName)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' A new ExcelPro gets the source's Book and Sheet, so ResultOk assigns CellSelection on this
    ''' instance rather than on sourcePro.
    ''' </summary>
    Public Sub New(sourcePro As ExcelPro)
        ' This call is required by the designer.
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(UICultureName)
        InitializeComponent()

        Current = New ExcelPro With {.Book = sourcePro.Book, .Sheet = sourcePro.Sheet}
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The value is only compared with ThemeLight below to choose which way the exclamation
        ' icon is recolored.
        Dim lightTheme = True
        Try
            RecolorThemes(TlpSetNumber, Nothing)

#Region "Add Drag Event of Child Controls"
            ' Drag child Control Code Area
            AddHandler PbMsg.MouseDown, AddressOf Frm_MouseDown

            ' Sharing the form's drag handlers with the icon, label and panel lets a
            ' press-and-drag anywhere on them move the dialog.
            AddHandler PbMsg.MouseMove, AddressOf Frm_MouseMove
            AddHandler LblMsg.MouseDown, AddressOf Frm_MouseDown

            AddHandler LblMsg.MouseMove, AddressOf Frm_MouseMove
            AddHandler TlpSetNumber.MouseDown, AddressOf Frm_MouseDown

            AddHandler TlpSetNumber.MouseMove, AddressOf Frm_MouseMove
            With PbMsg

                If AppSettings.General.ThemeLight = lightTheme Then
                    .Image = RecolorImage(.Image, Color.White, Color.FromArgb(255, 9, 60, 67))

                Else
                    .Image = RecolorImage(.Image, Color.FromArgb(255, 9, 60, 67), Color.White)
                End If

            End With
#End Region

#Region "Add Actions for Controls"

            ' Add action to text Input
            AddHandler TbMeasNumber.KeyPress, AddressOf Digit_KeyPress

            ' The untouched template is kept so ResultOk can fill the {0} and {1} placeholders
            ' again later; replacing them in LblMsg.Text would leave no placeholders to fill.
            original = LblMsg.Text
            ' For example, a template "Number {0} replaces {1}" with NewNum 5 and CurNum 3 becomes
            ' "Number 5 replaces 3".
            LblMsg.Text = original.Replace("{0}", MeasNumber.NewNum).Replace("{1}", MeasNumber.CurNum)

            ' Focus on TEXTBOX
            TbMeasNumber.Focus()
#End Region


        Catch ex As Exception
            ex.WriteErrorMessage(True, "Form_Load", MessageBoxIcon.Error)
        End Try
    End Sub


#Region "Form  Move"

    ''' <summary>
    ''' The form's Location and the screen position of the pointer, both recorded at the press.
    ''' </summary>
    Private nStartPos, nDragPos As Point
    Private original As String

    Private Sub Frm_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            nStartPos = Location
            ' The event coordinates come from whichever control was pressed but are converted by
            ' the form, and MouseMove converts them the same way, so the error cancels in the
            ' difference.
            nDragPos = PointToScreen(New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub Frm_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim nCurPos As Point = PointToScreen(New Point(e.X, e.Y))
            ' For example, with a start Location of (100,100), a press at (150,120) and the
            ' pointer now at (160,130), the form moves to (110,110).
            Location = New Point(nStartPos.X + nCurPos.X - nDragPos.X, nStartPos.Y + nCurPos.Y - nDragPos.Y)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' OK button when Mouse Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtOk_Click(sender As Object, e As EventArgs) Handles BtOk.Click
        If ResultOk() = DialogResult.OK Then Close()
    End Sub

    ''' <summary>
    ''' Sets the form's DialogResult and returns it: OK when the mapped cell is empty or the number
    ''' repeats the previous attempt, None when a warning is shown, and Cancel after an exception.
    ''' </summary>
    Private Function ResultOk() As DialogResult
        Dim byColumn = True
        Try
            With MeasNumber

                ' Val reads only the leading number, so "12ab" gives 12 and "" gives 0; CInt
                ' rounds, so "3.7" gives 4, and a value too large for Integer throws.
                .NewNum = CInt(Val(TbMeasNumber.Text))

                ' With zero or a negative number there is no lookup, and the form's DialogResult
                ' is returned unchanged.
                If .NewNum > 0 Then
                    ' This equals (NewNum - 1) * Offset + Item; with Offset 3, Item 5 and NewNum 4
                    ' it gives 14.
                    .Offs0 = .NewNum * .Offset + .Item - .Offset
                    ' When ExcelReport is Nothing, the null-conditional result is Nothing, which
                    ' If treats as False, so the loaded-workbook branch runs.
                    If ExcelReport?.UseExcelInterop Then
                        Select Case .ColType

                            Case byColumn

                                ' When ColType is True, Offs0 is the row, joined to the fixed
                                ' column SCol; otherwise it is the column on the fixed row SRow.
                                XlRng = XlSheet(ColumnName(.SCol.ToString) & .Offs0)
                            Case Else
                                XlRng = XlSheet(ColumnName(.Offs0.ToString) & .SRow)
                        End Select
                        ' A missing range also yields True here and is accepted like an empty
                        ' cell.
                        Select Case XlRng?.Value Is Nothing

                            Case True
                                DialogResult = DialogResult.OK

                            Case Else

                                ' Check compare new number input and current number
                                Select Case .NewNum = .CurNum

                                    Case True
                                        DialogResult = DialogResult.OK
                                    Case Else
                                        ' DialogResult None keeps the dialog open, and SelectAll
                                        ' lets the next keystroke replace the entry.
                                        LblMsg.Text = original.Replace("{0}", .NewNum).Replace("{1}", .CurNum)
                                        DialogResult = DialogResult.None
                                        ' Focus on TEXTBOX
                                        TbMeasNumber.SelectAll()
                                End Select
                        End Select
                    Else
                        Select Case .ColType

                            Case byColumn

                                Current.CellSelection = Current.Sheet.Cells(.Offs0, .SCol)
                            Case Else
                                Current.CellSelection = Current.Sheet.Cells(.SRow, .Offs0)
                        End Select
                        Select Case Current.IsEmpty(Current.CellSelection)

                            Case True
                                DialogResult = DialogResult.OK

                            Case Else

                                ' Check compare new number input and current number
                                Select Case .NewNum = .CurNum

                                    Case True
                                        DialogResult = DialogResult.OK
                                    Case Else
                                        LblMsg.Text = original.Replace("{0}", .NewNum).Replace("{1}", .CurNum)
                                        DialogResult = DialogResult.None
                                        ' Focus on TEXTBOX
                                        TbMeasNumber.SelectAll()
                                End Select
                        End Select

                    End If

                End If
                ' This runs on every attempt, so after a warning for 7, entering 7 again matches
                ' CurNum and is accepted.
                .CurNum = .NewNum
            End With
            Return DialogResult

        Catch ex As Exception
            ex.WriteErrorMessage(True, "ResultOk", MessageBoxIcon.Error)
        End Try
        ' Reached only after an exception; the callers close the dialog only on OK, so it stays
        ' open.
        Return DialogResult.Cancel
    End Function

    Private Sub BtCancel_Click(sender As Object, e As EventArgs) Handles BtCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    ''' <summary>
    ''' Event macro key down Enter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview lets the form see Enter before the text box does; Enter runs the same check
        ' as the OK button, and Escape is ignored.
        Select Case e.KeyCode
            Case Keys.Escape

            Case Keys.Enter
                If ResultOk() = DialogResult.OK Then Close()
        End Select
    End Sub

    Private _Current As ExcelPro
    Private Property Current As ExcelPro
        Get
            Return _Current
        End Get
        Set(value As ExcelPro)
            _Current = value
        End Set
    End Property

End Class
