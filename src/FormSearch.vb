' Searches the main form's characteristics grid for the typed text and selects a matching cell.
' Each button click or Enter press jumps to the next match whose displayed text has not been shown
' yet. A list tracks those texts and is reset whenever the search text changes.
Imports System.Threading
Imports System.Globalization

Public Class FormSearch

    ''' <summary>
    ''' Stores texts rather than cells, so a second cell with an already shown text is never
    ''' selected.
    ''' </summary>
    Private showedItemsList As List(Of String)

    Sub New()
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(UICultureName)
        InitializeComponent()
    End Sub

    Private Sub FormSearch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            RecolorThemes(PanSearch)

            Dim gridView As DataGridView = FormFirst.DgvCharacteristics
            Dim desktopLocation As Point = gridView.PointToScreen(Point.Empty)
            ' Places the form 10 pixels left of and 90 pixels above the grid's top-left screen
            ' corner.
            Me.Location = New Point(desktopLocation.X - 10, desktopLocation.Y - 90)

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub TbSearch_TextChanged(sender As Object, e As EventArgs) Handles TbSearch.TextChanged
        ' A fresh list restarts the cycle from the first match.
        showedItemsList = New List(Of String)
    End Sub

    Private Sub BtSearch_Click(sender As Object, e As EventArgs) Handles BtSearch.Click
        SearchCharacteristic()
    End Sub

    Private Sub TbSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles TbSearch.KeyDown
        If e.KeyCode = Keys.Enter Then SearchCharacteristic()
    End Sub

    Private Sub SearchCharacteristic()
        Try


            Dim grid As DataGridView = FormFirst.DgvCharacteristics
            If Not grid.Visible Then ShowHomePage()

            If TbSearch.Text.Length > 0 Then
                ' Takes cells row by row, left to right, and compares them in upper case, so
                ' matching ignores case.
                Dim cells As DataGridViewCell() = grid.Rows.Cast(Of DataGridViewRow).SelectMany(Function(row) row.Cells.Cast(Of DataGridViewCell)).Where(
                    Function(cell)
                        Return CStr(cell.FormattedValue).ToUpper.Contains(TbSearch.Text.ToUpper)
                    End Function).ToArray

                If cells.Count > 0 Then
                    ' For "red" over cells "Red", "Dark red", "Red", presses select the first then
                    ' the second cell. Later presses change nothing.
                    For Each item As DataGridViewCell In cells
                        If Not showedItemsList.Contains(CStr(item.FormattedValue)) Then
                            grid.ClearSelection()
                            grid.CurrentCell = item
                            ' Scrolls so the matching row is the top visible row.
                            grid.FirstDisplayedScrollingRowIndex = item.RowIndex
                            item.Selected = True
                            showedItemsList.Add(CStr(item.FormattedValue))
                            Exit For
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub


    Private Sub ShowHomePage()
        Try
            ' Errors here are ignored, so the search still runs.
            FormFirst.ShowPage(FormFirst.SplitContHome)

        Catch
        End Try
    End Sub

End Class
