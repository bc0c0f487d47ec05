Imports System.ComponentModel
Imports System.IO
Imports VelviLin.XlGlobal
Imports VelviLin.Progress
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Progress
''' <summary>
''' Builds a filled inspection report workbook entirely inside the constructor. The constructor
''' stores the status strip, the progress setting and the used characteristic list. It then calls
''' CreateExcelDataXD2, which prepares the workbook copy, selects or adds the report sheet and
''' checks the configured ranges. Depending on the column-format setting, it hands those ranges to
''' ReportByRow or ReportByColumn. Both layout methods read the same range list by fixed index from
''' 0 to 20, write one characteristic per row or per column starting at the anchor in slot 7, and
''' write date, time and part details only on the first pass. The export, with its Error, Success,
''' UsedSheet and Copy updated, is exposed through XlsData.
''' </summary>
Public Class ExcelDesign2

    ''' <summary>
    ''' Set in the constructor with the export's MasterSheet and UsedSheet. Its Book and Sheet are
    ''' assigned in CreateExcelDataXD2 and SetReportSheet, and every cell write below goes through
    ''' them.
    ''' </summary>
    Public XL As ExcelPro
    ''' <summary>
    ''' Read once from the advanced settings. When False, neither the midpoint update nor the
    ''' per-characteristic updates reach the status strip.
    ''' </summary>
    Private ReadOnly showProgress As Boolean
    Private ReadOnly statStrip As StatusStrip
    ''' <summary>
    ''' Reference to UsedCharList taken in the constructor. Its order decides placement: the
    ''' characteristic at index i goes i rows or columns after the anchor and gets the ID i + 1.
    ''' </summary>
    Private ReadOnly outputChars As List(Of Characteristic)

    ''' <summary>
    ''' Leaves XL, the read-only fields and XlsData unset, so this overload builds no workbook.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The order of these steps matters. statStrip, showProgress and outputChars are read inside
    ''' CreateExcelDataXD2 and the layout methods, so they must be assigned before XlsData is
    ''' computed. Being ReadOnly, they can only be set in a constructor anyway.
    ''' </summary>
    Public Sub New(export As XlExport, s_St As StatusStrip)
        XL = New ExcelPro With
            {
                .MasterSheet = export.MasterSheet,
                .UsedSheet = export.UsedSheet
            }
        statStrip = s_St
        showProgress = AppSettings.Advanced.ShowProgress
        outputChars = UsedCharList
        ' All of the work happens here. Exceptions inside the build are caught there, so the
        ' export comes back with its state updated and no exception leaves the constructor.
        XlsData = CreateExcelDataXD2(export)
    End Sub

    ''' <summary>
    ''' Holds the result of the constructor's build. Callers read Error, Success, UsedSheet and Copy
    ''' from it.
    ''' </summary>
    Public Property XlsData() As XlExport

    ''' <summary>
    ''' Returns the same export object it received, updated in place. A second export goes through
    ''' SaveSecondXlFile. Otherwise the template is copied and opened, and the report sheet is
    ''' selected. The ranges are then checked and filled, and the book is saved only after a
    ''' complete fill. Any exception stops the progress bar, shows the error and still returns the
    ''' export.
    ''' </summary>
    Private Function CreateExcelDataXD2(export As XlExport) As XlExport
        Try
            Select Case export.IsSecond
                Case True
                    ' A failed second-file save ends the build at once, skipping the range check,
                    ' the filling and the save.
                    If Not XL.SaveSecondXlFile(export, export.MasterSheet, False) Then
                        Return export
                    End If
                Case Else
                    ' The copy is opened only when it exists. UsedSheet is switched to
                    ' XL.MasterSheet first, so that name is what OpenExcelBook receives.
                    If CopyXD2File(export) Then
                        export.UsedSheet = XL.MasterSheet
                        XL.Book = XL.OpenExcelBook(export.Copy, export.UsedSheet, False)
                        ' When the open returns Nothing, SetReportSheet is skipped and so is the
                        ' whole filling block below. Success is then left as it was.
                        If XL.Book IsNot Nothing Then SetReportSheet(XL.Book, export.MasterSheet)
                    End If
            End Select

            If XL.Book IsNot Nothing Then
                ' A fixed value of 50 is sent once the book is available. The layout methods send
                ' further updates per characteristic.
                If showProgress Then Call UpdateProgressBar(statStrip, 50)
                'Add report to XLWorkbook based on Export.XlReportRange
                Dim xlReport As BindingList(Of ReportRange) = export.XlReportRange(ExcelReport)
                'Preview Error Message Before Assigning Characteristics in the WorkBook
                export.Error = export.EvaluateErrorString(xlReport)
                ' Range problems are reported before any cell is written, so an invalid layout
                ' leaves the copy unfilled and unsaved.
                If export.Error IsNot Nothing Then Return export
                'Add Characteristic Values to Report
                Select Case AppSettings.EXCEL.ExcelColumnFormat
                    Case True
                        export.Success = ReportByColumn(xlReport)
                    Case False
                        export.Success = ReportByRow(xlReport)
                End Select
                ' Recorded even when filling failed, so the caller always sees which sheet was
                ' targeted.
                export.UsedSheet = XL.Sheet.Name
                ' Only a sheet that filled without error is saved. Copy is replaced by the book's
                ' name first, so the save and the caller use the same name.
                If export.Success Then
                    export.Copy = XL.Book.Name
                    export.Success = XL.SaveExcelBook(export.Copy, False, Nothing)
                End If
            End If

        Catch ex As Exception
            ' Stops the bar so the status strip is not left mid-progress when an exception breaks
            ' off the build.
            Call StopProgressBar(statStrip)
            Call ex.WriteErrorMessage(True, "CreateExcelDataXD2", MessageBoxIcon.Error)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Makes sure a workbook exists at the copy path and returns whether it does. The template
    ''' overwrites any existing copy only when the template exists and its path differs from the
    ''' copy path. Otherwise creation is handed to CreateExcelBook and its result is returned.
    ''' Access-denied and all other errors are shown the same way and yield False.
    ''' </summary>
    Private Function CopyXD2File(export As XlExport) As Boolean
        Try
            Select Case File.Exists(export.File) AndAlso Not export.File.Equals(export.Copy)
                Case True
                    File.Copy(export.File, export.Copy, True)
                Case Else
                    Return XL.CreateExcelBook(export.Copy, export.MasterSheet)
            End Select
            ' After a copy, success is judged by the file actually being present at the copy path.
            Return File.Exists(export.Copy)
        Catch ex1 As UnauthorizedAccessException
            Call ex1.WriteErrorMessage(True, "CopyXD2File", MessageBoxIcon.Error)
        Catch ex As Exception
            Call ex.WriteErrorMessage(True, "CopyXD2File", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Points XL.Sheet at the named sheet, or adds the sheet when the book lacks it, and shows any
    ''' error without passing it on.
    ''' </summary>
    Private Sub SetReportSheet(ByVal wb As Workbook, ByVal sheet As String)
        Try
            Select Case XL.ExcelSheetExists(wb, sheet)
                Case True
                    XL.Sheet = wb.Worksheets(sheet)
                Case False
                    Call XL.AddExcelSheet(wb, sheet, False, -1)
            End Select
            ' Runs after both branches, so whichever sheet ended up in XL.Sheet carries exactly
            ' the requested name.
            XL.Sheet.Name = sheet
        Catch ex As Exception
            Call ex.WriteErrorMessage(True, "SetReportSheet", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one characteristic per sheet row. The row comes from the first cell of range 7: if
    ''' that cell is at row 10, the characteristic at i = 3 goes to row 13 with ID 4. Every other
    ''' field uses its range's first-cell column on that row. Date, time and part details use their
    ''' range's own cell and are written only while i is 0. Returns True after all characteristics
    ''' are written, or False after showing an error.
    ''' </summary>
    Private Function ReportByRow(report As BindingList(Of ReportRange)) As Boolean
        Try
            Dim row As Integer = 0
            'Find the first Column By Filter Not EmptyRange
            Dim columns As Integer = (From x In ImportantOutputProperties(report)
                                      Where x.Cells IsNot Nothing
                                      From i In x.Cells
                                      Where i.Column > 0
                                      Select i.Column).Min
            'Must Set Values for Date and Time and Part Details
            Dim colValue = report(7)
            ' The header receives the leftmost used column, which is the smallest column above 0
            ' among the cells of the important output ranges. For example, cells in columns 2, 5
            ' and 7 give 2. If no such cell exists, Min on an empty sequence throws, so nothing is
            ' written and the method returns False.
            Call XL.HeaderReport(False, columns)

            'ReportLoop Range Values and Insert Values
            For i As Integer = 0 To outputChars.Count - 1
                ' Range 7 is read again on every pass because colValue is reused for each field
                ' below.
                colValue = report(7)
                row = i + colValue.Cells(0).Row
                Dim iChar As Characteristic = outputChars(i)

                'ID
                colValue = report(0)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    ' The ID is a 1-based sequence number stored as a number, independent of the
                    ' characteristic's display label.
                    value?.SetValue(CDbl(i + 1))
                End If

                'Label
                colValue = report(1)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.DisplayID)
                End If

                'Axis
                colValue = report(2)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.AxLetter)
                End If

                'Symbol
                colValue = report(3)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    If value IsNot Nothing Then
                        ' When the symbol font flag is off, the symbol cell is left untouched,
                        ' both its font and its value.
                        If PcdFontInstalled Then
                            value.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                            value.SetValue(iChar.Symbol)
                        End If
                    End If
                End If

                'Unit
                colValue = report(4)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.Unit)
                End If

                ' Set Date And Time For First Row Only
                If i <= 0 Then
                    Dim nDate As New CombineDateAndTime(report, True)
                    ' When Combine is True, the date, a space and the time are written together as
                    ' text into the first cell of range 5. Otherwise each is written through
                    ' WriteDateTime into its own range's cell, but only when that cell's row and
                    ' column are not negative.
                    Select Case nDate.Combine
                        Case True
                            Dim c = report(5).Cells(0)
                            Dim val As CellSelection = XL.Sheet.Cells(c.Row, c.Column)
                            val.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
                        Case False
                            'DATE
                            colValue = report(5)
                            If colValue.Cells IsNot Nothing Then
                                If colValue.Cells(0).Row > -1 AndAlso colValue.Cells(0).Column > -1 Then
                                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                                    Call XL.WriteDateTime(value, iChar.StrDate, Nothing)
                                End If
                            End If

                            'TIME
                            colValue = report(6)
                            If colValue.Cells IsNot Nothing Then
                                If colValue.Cells(0).Row > -1 AndAlso colValue.Cells(0).Column > -1 Then
                                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                                    Call XL.WriteDateTime(value, iChar.StrTime, Nothing)
                                End If
                            End If
                    End Select
                End If

                'NOM
                colValue = report(8)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.NOM)
                End If

                'UTOL
                colValue = report(9)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.UTOL)
                End If

                'LTOL
                colValue = report(10)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.LTOL)
                End If

                'MEAS
                colValue = report(11)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    ' Select Case True runs the first case whose expression is True. A
                    ' characteristic that is skipped or not marked therefore gets the skipped
                    ' placeholder. Only measured ones get the CellFontPro styling and the MEAS
                    ' value. DEV and OOT follow the same rule, while Bonus and Comment are always
                    ' written.
                    Select Case True
                        Case iChar.Skipped, Not iChar.Marked
                            value.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            Call XL.CellFontPro(value, iChar)
                            value?.SetValue(iChar.MEAS)
                    End Select
                End If

                'DEV
                colValue = report(12)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    Select Case True
                        Case iChar.Skipped, Not iChar.Marked
                            value?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            value?.SetValue(iChar.DEV)
                    End Select
                End If

                'OOT
                colValue = report(13)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    Select Case True
                        Case iChar.Skipped, Not iChar.Marked
                            value?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            value?.SetValue(iChar.OOT)
                    End Select
                End If

                'Bonus
                colValue = report(14)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.BONUS)
                End If

                'Comment
                colValue = report(15)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.Comm)
                End If

                'Features
                colValue = report(16)
                ' When the range has no cells, Cells?.Count yields Nothing, and comparing Nothing
                ' with 0 is not True, so the block is skipped. Up to three cells each give a
                ' column on the same row for Feat1 to Feat3, and any further cells are ignored.
                If colValue.Cells?.Count > 0 Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.Feat1)

                    If colValue.Cells.Count > 1 Then
                        Dim value2 As CellSelection = XL.Sheet.Cells(row, colValue.Cells(1).Column)
                        value2?.SetValue(iChar.Feat2)
                        If colValue.Cells.Count > 2 Then
                            Dim value3 As CellSelection = XL.Sheet.Cells(row, colValue.Cells(2).Column)
                            value3?.SetValue(iChar.Feat3)
                        End If
                    End If
                End If

                'Datum
                colValue = report(17)
                ' Follows the same one-to-three cell pattern as the features, for Datum1 to
                ' Datum3.
                If colValue.Cells?.Count > 0 Then
                    Dim value As CellSelection = XL.Sheet.Cells(row, colValue.Cells(0).Column)
                    value?.SetValue(iChar.Datum1)
                    If colValue.Cells.Count > 1 Then
                        Dim value2 As CellSelection = XL.Sheet.Cells(row, colValue.Cells(1).Column)
                        value2?.SetValue(iChar.Datum2)
                        If colValue.Cells.Count > 2 Then
                            Dim value3 As CellSelection = XL.Sheet.Cells(row, colValue.Cells(2).Column)
                            value3?.SetValue(iChar.Datum3)
                        End If
                    End If
                End If

                'Dimension Part Details Once
                If i <= 0 Then
                    'Dimension PartDescript Value
                    colValue = report(18)
                    ' Description, amendment and part number come from the AllDimensions entry at
                    ' ListIndex. Each is written once at its range's own cell, not on the
                    ' characteristic row.
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartDescript)
                    End If
                    'Dimension PartAmendment Value
                    colValue = report(19)
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartAmendment)
                    End If
                    'Dimension PartNumber Value
                    colValue = report(20)
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartNumber)
                    End If
                End If

                ' Called once per characteristic, always with the total count as its argument.
                If showProgress Then Call UpdateProgressBar(statStrip, outputChars.Count)
            Next
            Return True
        Catch ex As Exception
            Call ex.WriteErrorMessage(True, "ReportByRow", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Works like ReportByRow with rows and columns swapped. The first-cell column of range 7 sets
    ''' the column: if it is 3, the characteristic at i = 2 lands in column 5. Each field then uses
    ''' its range's first-cell row. Feature and datum cells supply rows, so their values stack down
    ''' the characteristic's column. The header is written after the loop rather than before it.
    ''' </summary>
    Private Function ReportByColumn(report As BindingList(Of ReportRange)) As Boolean
        'Report Values as Columns
        Try
            Dim col As Integer
            Dim colValue = report(7)
            For i As Integer = 0 To outputChars.Count - 1
                colValue = report(7)
                col = i + colValue.Cells(0).Column
                Dim iChar As Characteristic = outputChars(i)

                'ID
                colValue = report(0)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(CDbl(i + 1))
                End If

                'Label
                colValue = report(1)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.DisplayID)
                End If

                'Axis
                colValue = report(2)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.AxLetter)
                End If

                'Symbol
                colValue = report(3)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    If value IsNot Nothing Then
                        If PcdFontInstalled Then
                            value.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                            value.SetValue(iChar.Symbol)
                        End If
                    End If
                End If

                'Unit
                colValue = report(4)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.Unit)
                End If

                ' Set Date And Time For First Column Only
                If i <= 0 Then
                    Dim nDate As New CombineDateAndTime(report, True)
                    Select Case nDate.Combine
                        Case True
                            Dim c = report(5).Cells(0)
                            Dim val As CellSelection = XL.Sheet.Cells(c.Row, c.Column)
                            ' Uses the same first-pass date and time rule as the row layout: one
                            ' combined text cell, or two separately written cells.
                            val.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
                        Case False
                            'DATE
                            colValue = report(5)
                            If colValue.Cells IsNot Nothing Then
                                If colValue.Cells(0).Row > -1 AndAlso colValue.Cells(0).Column > -1 Then
                                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                                    Call XL.WriteDateTime(value, iChar.StrDate, Nothing)
                                End If
                            End If

                            'TIME
                            colValue = report(6)
                            If colValue.Cells IsNot Nothing Then
                                If colValue.Cells(0).Row > -1 AndAlso colValue.Cells(0).Column > -1 Then
                                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                                    Call XL.WriteDateTime(value, iChar.StrTime, Nothing)
                                End If
                            End If
                    End Select
                End If

                'NOM
                colValue = report(8)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.NOM)
                End If

                'UTOL
                colValue = report(9)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.UTOL)
                End If

                'LTOL
                colValue = report(10)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.LTOL)
                End If

                'MEAS
                colValue = report(11)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    Select Case True
                        ' As in the row layout, skipped or unmarked characteristics get the
                        ' placeholder, and only measured ones get CellFontPro styling and the MEAS
                        ' value.
                        Case iChar.Skipped, Not iChar.Marked
                            value.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            Call XL.CellFontPro(value, iChar)
                            value.SetValue(iChar.MEAS)
                    End Select
                End If

                'DEV
                colValue = report(12)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    Select Case True
                        Case iChar.Skipped, Not iChar.Marked
                            value?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            value?.SetValue(iChar.DEV)
                    End Select
                End If

                'OOT
                colValue = report(13)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    Select Case True
                        Case iChar.Skipped, Not iChar.Marked
                            value?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            value?.SetValue(iChar.OOT)
                    End Select
                End If

                'Bonus
                colValue = report(14)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.BONUS)
                End If

                'Comment
                colValue = report(15)
                If colValue.Cells IsNot Nothing Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.Comm)
                End If

                'Features
                colValue = report(16)
                If colValue.Cells?.Count > 0 Then
                    ' In this layout each extra feature cell gives a row in the same column. The
                    ' datum block below works the same way.
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.Feat1)
                    If colValue.Cells.Count > 1 Then
                        Dim value2 As CellSelection = XL.Sheet.Cells(colValue.Cells(1).Row, col)
                        value2?.SetValue(iChar.Feat2)
                        If colValue.Cells.Count > 2 Then
                            Dim value3 As CellSelection = XL.Sheet.Cells(colValue.Cells(2).Row, col)
                            value3?.SetValue(iChar.Feat3)
                        End If
                    End If
                End If

                'Datum
                colValue = report(17)
                If colValue.Cells?.Count > 0 Then
                    Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, col)
                    value?.SetValue(iChar.Datum1)
                    If colValue.Cells.Count > 1 Then
                        Dim value2 As CellSelection = XL.Sheet.Cells(colValue.Cells(1).Row, col)
                        value2?.SetValue(iChar.Datum2)
                        If colValue.Cells.Count > 2 Then
                            Dim value3 As CellSelection = XL.Sheet.Cells(colValue.Cells(2).Row, col)
                            value3?.SetValue(iChar.Datum3)
                        End If
                    End If
                End If

                'Dimension Part Details Once
                If i <= 0 Then
                    'Dimension PartDescript Value
                    colValue = report(18)
                    ' Part details ignore the column offset and go to each range's own cell, only
                    ' on the first pass.
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartDescript)
                    End If
                    'Dimension PartAmendment Value
                    colValue = report(19)
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartAmendment)
                    End If
                    'Dimension PartNumber Value
                    colValue = report(20)
                    If colValue.Cells IsNot Nothing Then
                        Dim value As CellSelection = XL.Sheet.Cells(colValue.Cells(0).Row, colValue.Cells(0).Column)
                        value?.SetValue(AllDimensions(ListIndex).DPartNumber)
                    End If
                End If

                If showProgress Then Call UpdateProgressBar(statStrip, outputChars.Count)
            Next

            'Set Header Values
            Dim lastColumn As Integer = XL.Sheet.UsedCellRange.GetLastRow.ToIndex.RowIndex
            Call XL.HeaderReport(True, lastColumn + 1)
            Return True

        Catch ex As Exception
            ' Any failure shows the error and returns False, which makes CreateExcelDataXD2 skip
            ' the save.
            Call ex.WriteErrorMessage(True, "ReportByColumn", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

End Class
End Namespace
