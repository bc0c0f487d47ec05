Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Module Mdl_XlDesign1

	Dim PcdFontInstalled As Boolean = False
	Dim ShowProgress As Boolean
	Dim MyChar As List(Of ClsCharacteristics)

	Dim columnDict As List(Of Dictionary(Of String, Integer))

	Dim cnt As Integer
	Dim oCnt As Object(,), oID As Object(,), oSymbol As Object(,), oUnit As Object(,),
		oDate As Object(,), oTime As Object(,),
		oNOM As Object(,), oUTOL As Object(,), oLTOL As Object(,), oMEAS As Object(,),
		oDEV As Object(,), oOOT As Object(,), oCom As Object(,), oFeat As Object(,), oDatum As Object(,)

	Dim oPartDesc(0, 0), oPartAmen(0, 0), oPartNumb(0, 0) As Object

	''' <summary>
	''' Writes the characteristics of the current measurement to an existing sheet
	''' of an existing Excel data file.
	''' </summary>
	Public Function CreateExcelDataXD1(ByVal xFile As String, ByVal xSheet As String, ByVal n As Integer, ByVal s_St As StatusStrip) As Tuple(Of String, String, Boolean)

		Const FncName As String = "CreateExcelDataXD1"

		Dim ee As Boolean = True
		Dim eFileSaved As Boolean = False

		Try
			' This do nothing initializations make sure we don't have any objects left carrying on
			Mdl_XlGeneral.XlApp = Nothing
			Mdl_XlGeneral.XlBooks = Nothing
			Mdl_XlGeneral.XlBook = Nothing
			Mdl_XlGeneral.XlSheets = Nothing
			Mdl_XlGeneral.XlSheet = Nothing
			Mdl_XlGeneral.XlRng = Nothing

			ShowProgress = AppSettings.General.ShowProgress

			' A blank SkippedChar becomes a single space. A skipped characteristic then still
			' leaves a non-empty cell, which the empty-cell checks here treat as occupied.
			If ExcelReport.SkippedChar = "" Then ExcelReport.SkippedChar = " "

			If ShowProgress = ee Then
				Call Mdl_Functions.UpdateProgressBar(s_St, 50)
			Else

				Call UpdateStatusLabel(LangString("Status_ExcelFileWrite"), CType(s_St.Items(0), ToolStripStatusLabel), False)
			End If

			' If Excel is not installed...
			If GetExcelObject() Is Nothing Then Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)

			' If the XLS file doesn't exist then quit...
			If Not XlFileExists(XlFile(xFile, False)) Then Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)

			' Test if the file can be opened.
			If Not IsBookOpen(xFile) Then
				' Look for the edge case where the file was already open by the user.
				If FileWasOpen AndAlso IsBookOpenEx(xFile) Then
					Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)
				End If
				' If it must be open by this application, then try opening it here.
				If Not CanOpenWb(xFile) Then Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)
			End If

			' Switched back on in the Finally block, which covers all exit paths below.
			Call XlsEvents(False)

			' If the workbook is nothing, just quit.
			If XlBook Is Nothing Then Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)

			If ShowProgress Then Call UpdateProgressBar(s_St, 50)

			' Only write to a sheet that already exists.
			If SheetExists(XlBook, xSheet) = ee Then

				' Reset the current measurement set context.
				MeasNumber = Nothing

				XlSheet = CType(XlBook.Sheets(xSheet), Excel.Worksheet)

				PcdFontInstalled = IsFontInstalled("PCDGDTICO")

				' This procedure is called by the general reporting function 
				' as well as by the direct-to-printer reporting function.
				If AppSettings.ExcelReportSetup.ExcelColumnFormat = ee Then

					eFileSaved = ReportByColumn(n, s_St)
				Else
					eFileSaved = ReportByRow(n, s_St)
				End If

				If eFileSaved = ee Then

					' Save the file
					XlBook.Save()

					XlBook.Close()

					eFileSaved = True

					' Excel is quit only when no other workbook is still open in it, so workbooks
					' the user has open keep it running.
					If Not XlBooks.Count > 0 Then XlApp.Quit()

				Else
					XlBook.Close(False)
				End If

			End If
		Catch ex As Exception

			Call StopProgressBar(s_St)

			Call WriteErrorMessage(ex, True, Nothing)

		Finally

			' This runs on every early Return as well, so events are always switched back on and
			' the COM references released.
			Call XlsEvents(True)

			Call ReleaseExcel(True)

		End Try

		' The Boolean is True only when the report was written and the workbook saved; every early
		' exit reports False.
		Return New Tuple(Of String, String, Boolean)(xFile, xSheet, eFileSaved)

	End Function

	Private Function ReportByRow(n As Integer, s_st As StatusStrip) As Boolean

		Const FncName As String = "ReportByRow"

		Dim ee As Boolean = True
		Dim rv As Boolean = False

		Dim sColumn As Integer
		Dim eColumn As Integer
		Dim trgtColumn As Integer
		Dim sRow As Integer
		Dim eRow As Integer
		Dim trgtRow As Integer

		Dim xColType As Boolean

		Try

			' A protected sheet returns False before anything is written, so the caller does not
			' save.
			If XlSheet.ProtectContents Then Return rv

			With ExcelReport

				columnDict = New List(Of Dictionary(Of String, Integer))
				For Each xReport In .Report
					columnDict.Add(ColumnDictionary(xReport.Column))
				Next

				' If the Date column is longer specified that probably the file has
				' been edited, better to discard and quit.
				If columnDict(10) Is Nothing Then Return rv

				' We need the minimum and maximum column numbers.
				' NOTE: Excel column numbers go from 1 to 256; 
				' the variables below are related to 1-based Excel Ranges, not VB Arrays.

				'Set active XLC file to which we will add new measurements
				Const xLcFile As Integer = 0
				Dim myIndex As List(Of Integer) = New List(Of Integer)
				For xReport As Integer = 10 To 12

					If columnDict(xReport) IsNot Nothing Then
						' Only the first mapped column of each entry is used. An empty dictionary
						' yields 0, which the later "> 0" checks treat as unmapped.
						myIndex.Add(columnDict(xReport).Values.ElementAtOrDefault(xLcFile))
					End If

				Next

				'Get min, max and total number of columns
				Dim iniColumn As Integer = myIndex.Where(Function(x) x <> 0).DefaultIfEmpty().Min()
				Dim endColumn As Integer = myIndex.Where(Function(x) x <> 0).DefaultIfEmpty().Max()
				Dim colCount As Integer = myIndex.Where(Function(x) x <> 0).Count

				' Now get the list and parameters.
				If Not GetObjects(False, s_st) Then Return rv

				' These are the first and last columns where we can place the header ID.
				sRow = .Report(6).Row
				' One row per characteristic. For example, with a start row of 5 and 12
				' characteristics, the last row is 16.
				eRow = sRow + MyChar.Count - 1

				' This is where objects begin...
				trgtColumn = columnDict(10).Values.ElementAtOrDefault(xLcFile)

				' Header ID column
				If columnDict(1) IsNot Nothing Then

					trgtColumn = columnDict(1).Values.ElementAtOrDefault(xLcFile)
					If trgtColumn > 0 Then

						XlRng = XlSheet.Range(XlSheet.Cells(sRow, trgtColumn), XlSheet.Cells(eRow, trgtColumn))
						Dim cshValue As Object = XlRng.Value2
						Dim csh As Object(,) = If(TypeOf cshValue Is Object(,), CType(cshValue, Object(,)), New Object(,) {{cshValue}})
						Dim cashID As List(Of String) = csh.Cast(Of Object)().[Select](Function(s) CStr(s)).ToList()

						' CStr keeps empty cells as Nothing. So an ID header with no values at all
						' is filled in, while a header that has any value must match the current
						' characteristics.
						If cashID.Any(Function(v) v IsNot Nothing) Then
							If Not IdSequenceEqual(cashID) Then Return rv
						Else
							WriteColumnRange(columnDict(1), sRow, eRow, oID)
						End If

					End If
				End If

				'Update pointers to new column existing MEAS value
				trgtColumn = columnDict(10).Values.ElementAtOrDefault(xLcFile)

				' Find the xth occurrence of a column type.
				Select Case n

					Case 0

						' Point to first MEAS column on the sheet and walk trhrough it's
						' rows until we find the first empty cell.

						XlRng = XlSheet.Range(XlSheet.Cells(sRow, trgtColumn),
								XlSheet.Cells(sRow, XlSheet.UsedRange.Column + XlSheet.UsedRange.Columns.Count))

						For Each xRng As Excel.Range In XlRng

							If xRng.Value Is Nothing Then

								' If the start row has no empty cell in the scanned range, eColumn
								' stays 0.
								eColumn = xRng.Column
								Exit For

							End If

						Next

					Case Else

						' Find the next available column for this xlc file:
						' sColumn = Col of first file + (offset from previous file * xlcnumbers) - offset back to first file
						eColumn = n * colCount + trgtColumn - colCount

				End Select

				' Save the current measurement set context.
				MeasNumber = New ClsMeasNum With {.SRow = sRow, .SCol = trgtColumn, .Item = trgtColumn,
									.CurNum = n, .NewNum = n, .Offs0 = eColumn, .Offset = colCount, .ColType = xColType}


				' Can this MEAS column be written to?
				If Not CanWriteRange(False) Then Return rv

				' Read back after CanWriteRange so the write uses whatever MeasNumber holds after
				' that check.
				eColumn = MeasNumber.Offs0

				'Write header label row data if any
				If Not HeaderRowReport(eColumn) Then Return rv

				' Now that we have the last column we can proceed writing on the row ranges.
				sColumn = eColumn

				' Write the MEAS values.
				XlRng = XlSheet.Range(XlSheet.Cells(sRow, sColumn),
								  XlSheet.Cells(eRow, sColumn))
				XlRng.Value = oMEAS

				' Only write Date/Time when both are defined to same location.
				If .Report(4).Row = .Report(5).Row Then

					If .Report(4).Use AndAlso .Report(5).Use Then

						XlRng = CType(XlSheet.Cells(CInt(.Report(4).Row), sColumn), Excel.Range)
						XlRng.Value = MyChar(0).StrDate & " " & MyChar(0).StrTime

					End If
				Else

					If .Report(4).Use Then

						' Write the first Date.
						XlRng = CType(XlSheet.Cells(CInt(.Report(4).Row), sColumn), Excel.Range)
						XlRng.Value = oDate
					End If

					If .Report(5).Use Then

						' Write the first time.
						XlRng = CType(XlSheet.Cells(CInt(.Report(5).Row), sColumn), Excel.Range)
						XlRng.Value = oTime
					End If

				End If   ' Row combination


				' Fill the MEAS DEV column if specified.
				If columnDict(11) IsNot Nothing Then

					trgtColumn = columnDict(11).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						' DEV keeps the same distance from MEAS that the template has. For
						' example, with MEAS in column 10, DEV in 11 and this measurement at 14,
						' DEV is written to column 14 + 11 - 10 = 15.
						sColumn = eColumn + trgtColumn - columnDict(10).Values.ElementAtOrDefault(xLcFile)

						XlRng = XlSheet.Range(XlSheet.Cells(sRow, sColumn), XlSheet.Cells(eRow, sColumn))
						XlRng.Value = oDEV

					End If
				End If

				' Do the same for the OOT column, if requested.
				If columnDict(12) IsNot Nothing Then

					trgtColumn = columnDict(12).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						sColumn = eColumn + trgtColumn - columnDict(10).Values.ElementAtOrDefault(xLcFile)

						XlRng = XlSheet.Range(XlSheet.Cells(sRow, sColumn), XlSheet.Cells(eRow, sColumn))
						XlRng.Value = oOOT

					End If

				End If

				' Write range values for UTOL, LTOL, counter and comments 
				WriteColumnRange(columnDict(8), sRow, eRow, oUTOL)
				WriteColumnRange(columnDict(9), sRow, eRow, oLTOL)
				WriteColumnRange(columnDict(0), sRow, eRow, oCnt)

				' Fill the symbol column.
				If columnDict(2) IsNot Nothing Then

					trgtColumn = columnDict(2).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						XlRng = XlSheet.Range(XlSheet.Cells(sRow, trgtColumn),
									XlSheet.Cells(eRow, trgtColumn))

						' We will write to the symbol column ONLY ONCE.
						If CType(XlSheet.Cells(sRow, trgtColumn), Excel.Range).Value Is Nothing Then

							' The symbol font is set only when it is installed; otherwise the
							' symbols keep the sheet's existing font.
							If PcdFontInstalled Then XlRng.Font.Name = "PCDGDTICO"

							XlRng.Value = oSymbol
						End If
					End If
				End If

				' Write range values for units, nominal
				WriteColumnRange(columnDict(3), sRow, eRow, oUnit)
				WriteColumnRange(columnDict(7), sRow, eRow, oNOM)
				WriteColumnRange(columnDict(13), sRow, eRow, oCom)

				If columnDict(16) IsNot Nothing Then

					trgtColumn = columnDict(16).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						trgtRow = .Report(16).Row

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						' The part description goes to one fixed cell and is written only while
						' that cell is empty.
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartDesc
						End If
					End If

				End If

				If columnDict(17) IsNot Nothing Then

					trgtColumn = columnDict(17).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						trgtRow = .Report(17).Row

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartAmen
						End If
					End If
				End If

				If columnDict(18) IsNot Nothing Then

					trgtColumn = columnDict(18).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then

						trgtRow = .Report(18).Row

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartNumb
						End If
					End If
				End If
			End With

			Return True

		Catch ex As Exception

			Call WriteErrorMessage(ex, True, Nothing)

		End Try

		Return False

	End Function

	Private Function ReportByColumn(n As Integer, s_st As StatusStrip) As Boolean

		Const FncName As String = "ReportByColumn"

		Dim ee As Boolean = True
		Dim rv As Boolean = False

		Dim sColumn As Integer
		Dim eColumn As Integer
		Dim trgtColumn As Integer
		Dim eRow As Integer
		Dim trgtRow As Integer

		Try

			' A protected sheet returns False before anything is written, so the caller does not
			' save.
			If XlSheet.ProtectContents Then Return rv

			With ExcelReport

				columnDict = New List(Of Dictionary(Of String, Integer))
				For Each xReport In .Report
					columnDict.Add(ColumnDictionary(xReport.Column))
				Next

				' If the Date column is longer specified that probably the file has
				' been edited, better to discard and quit.
				If columnDict(10) Is Nothing Then Return rv

				' We need the minimum and maximum column numbers.
				' NOTE: Excel column numbers go from 1 to 256; 
				' the variables below are related to 1-based Excel Ranges, not VB Arrays.

				Const xLcFile As Integer = 0

				' Get the minimum and maximum row numbers of measurement rows.
				Dim myIndex As List(Of Integer) = New List(Of Integer)
				For xReport As Integer = 10 To 12

					If .Report(xReport).Use Then
						If CInt(Val(.Report(xReport).Row)) > 0 Then

							myIndex.Add(.Report(xReport).Row)

						End If
					End If

				Next

				'Get min, max and total number of columns
				Dim iniColumn As Integer = myIndex.Where(Function(x) x <> 0).DefaultIfEmpty().Min()
				Dim endColumn As Integer = myIndex.Where(Function(x) x <> 0).DefaultIfEmpty().Max()
				Dim colCount As Integer = myIndex.Where(Function(x) x <> 0).Count

				' Now get the list and parameters.
				If Not GetObjects(True, s_st) Then Return rv

				' These are the first and last columns where _
				' we can place the header ID.
				sColumn = Val(columnDict(6).Values.ElementAtOrDefault(xLcFile))
				' One column per characteristic, counting from the first mapped ID column.
				eColumn = sColumn + MyChar.Count - 1

				' This is where objects begin...
				If Not sColumn > 0 Then Return rv

				trgtRow = .Report(10).Row
				' In column mode trgtColumn holds the ID row number taken from .Report(1).Row, not
				' a column.
				trgtColumn = .Report(1).Row

				If sColumn > 0 Then

					XlRng = XlSheet.Range(XlSheet.Cells(trgtColumn, sColumn), XlSheet.Cells(trgtColumn, eColumn))
					Dim cshValue As Object = XlRng.Value2
					Dim csh As Object(,) = If(TypeOf cshValue Is Object(,), CType(cshValue, Object(,)), New Object(,) {{cshValue}})
					Dim cashID As List(Of String) = csh.Cast(Of Object)().[Select](Function(s) CStr(s)).ToList()

					If cashID.Any(Function(v) v IsNot Nothing) Then

						If Not IdSequenceEqual(cashID) Then Return rv

					Else

						WriteRowRange(trgtColumn, sColumn, eColumn, oID)

					End If

				End If

				'Update pointers to new column existing MEAS value
				trgtRow = .Report(10).Row

				' Find the xth occurrence of a column type.
				Select Case n

					Case 0

						XlRng = XlSheet.Range(XlSheet.Cells(trgtRow, sColumn),
							XlSheet.Cells(Math.Max(trgtRow, XlSheet.UsedRange.Row + XlSheet.UsedRange.Rows.Count), eColumn))

						For Each xRng As Excel.Range In XlRng

							If xRng.Value Is Nothing Then

								eRow = xRng.Row

								Exit For

							End If
						Next

					Case Else

						' Find the next available row for this xlc file:
						' eRow = Row of first file + (offset from previous file * xlcnumbers) - offset back to first file
						eRow = n * colCount + trgtRow - colCount

				End Select

				' Save the current measurement set context.
				MeasNumber = New ClsMeasNum With {.SRow = trgtRow, .SCol = sColumn, .Item = trgtRow,
									.CurNum = n, .NewNum = n, .Offs0 = eRow, .Offset = colCount, .ColType = True}

				' Can this MEAS row be written to?
				If Not CanWriteRange(True) Then Return rv

				' Read back after CanWriteRange so the write uses whatever MeasNumber holds after
				' that check.
				eRow = MeasNumber.Offs0

				'Write header label row data if any
				If Not HeaderRowReport(eRow) Then Return rv

				' Now that we have the last row we can proceed writing on the column ranges.
				trgtRow = eRow

				' Write the MEAS values.
				XlRng = XlSheet.Range(XlSheet.Cells(trgtRow, sColumn),
								XlSheet.Cells(trgtRow, eColumn))
				XlRng.Value = oMEAS


				' Only write Date/Time when both are defined to same location.
				If .Report(4).Column = .Report(5).Column Then

					If .Report(4).Use AndAlso .Report(5).Use Then

						' In column mode the date goes to the measurement row, in the first column
						' mapped for entry 4.
						XlRng = CType(XlSheet.Cells(trgtRow, columnDict(4).Values.ElementAtOrDefault(xLcFile)), Excel.Range)
						XlRng.Value = MyChar(0).StrDate & " " & MyChar(0).StrTime

					End If
				Else

					If .Report(4).Use Then

						' Write the first Date.
						XlRng = CType(XlSheet.Cells(trgtRow, columnDict(4).Values.ElementAtOrDefault(xLcFile)), Excel.Range)
						XlRng.Value = oDate
					End If

					If .Report(5).Use Then

						' Write the first time.
						XlRng = CType(XlSheet.Cells(trgtRow, columnDict(5).Values.ElementAtOrDefault(xLcFile)), Excel.Range)
						XlRng.Value = oTime
					End If

				End If   ' Column combination


				' Fill the MEAS DEV row if specified
				If .Report(11).Use Then
					' trgtColumn holds the DEV row number here.
					trgtColumn = Val(.Report(11).Row)

					If trgtColumn > 0 Then

						' DEV keeps the same row distance from MEAS that the template has,
						' measured from the row picked for this measurement.
						trgtRow = eRow + trgtColumn - CInt(Val(.Report(10).Row))

						XlRng = XlSheet.Range(XlSheet.Cells(trgtRow, sColumn),
											   XlSheet.Cells(trgtRow, eColumn))
						XlRng.Value = oDEV

					End If
				End If

				' Fill the MEAS OOT row if specified
				If .Report(12).Use Then

					trgtColumn = Val(.Report(12).Row)

					If trgtColumn > 0 Then

						trgtRow = eRow + trgtColumn - CInt(Val(.Report(10).Row))

						XlRng = XlSheet.Range(XlSheet.Cells(trgtRow, sColumn),
										  XlSheet.Cells(trgtRow, eColumn))
						XlRng.Value = oOOT

					End If
				End If

				' Write range values for UTOL
				WriteRowRange(CInt(Val(.Report(8).Row)), sColumn, eColumn, oUTOL)
				' Write range values for LTOL
				WriteRowRange(CInt(Val(.Report(9).Row)), sColumn, eColumn, oLTOL)
				' Write range values for Counter
				WriteRowRange(CInt(Val(.Report(0).Row)), sColumn, eColumn, oCnt)

				' Fill the symbol row.
				If .Report(2).Use Then

					trgtRow = CInt(Val(.Report(2).Row))

					If trgtRow > 0 Then

						XlRng = XlSheet.Range(XlSheet.Cells(trgtRow, sColumn),
										  XlSheet.Cells(trgtRow, eColumn))

						' We will write to the symbol row ONLY ONCE.

						If CType(XlSheet.Cells(trgtRow, sColumn), Excel.Range).Value Is Nothing Then

							If PcdFontInstalled Then XlRng.Font.Name = "PCDGDTICO"

							XlRng.Value = oSymbol
						End If
					End If
				End If

				' Write Range values for units
				WriteRowRange(CInt(Val(.Report(3).Row)), sColumn, eColumn, oUnit)
				' Write range values for nominal, Comments
				WriteRowRange(CInt(Val(.Report(7).Row)), sColumn, eColumn, oNOM)
				WriteRowRange(CInt(Val(.Report(13).Row)), sColumn, eColumn, oCom)

				If columnDict(16) IsNot Nothing Then

					trgtColumn = columnDict(16).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then
						' This should be set to a specific cell.
						trgtRow = CInt(Val(.Report(16).Row))

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartDesc
						End If
					End If
				End If

				If columnDict(17) IsNot Nothing Then

					trgtColumn = columnDict(17).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then
						' This should be set to a specific cell.
						trgtRow = CInt(Val(.Report(17).Row))

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartAmen
						End If
					End If
				End If

				If columnDict(18) IsNot Nothing Then
					trgtColumn = columnDict(18).Values.ElementAtOrDefault(xLcFile)

					If trgtColumn > 0 Then
						' This should be set to a specific cell.
						trgtRow = CInt(Val(.Report(18).Row))

						XlRng = CType(XlSheet.Cells(trgtRow, trgtColumn), Excel.Range)
						If XlRng.Value Is Nothing Then

							XlRng.Value = oPartNumb
						End If
					End If
				End If
			End With	' ReportDef
			Return True

		Catch ex As Exception

			Call WriteErrorMessage(ex, True, Nothing)

		End Try

		Return rv

	End Function

	''' <summary>
	''' Constructs the Excel arrays from the filtered characteristics list.
	''' </summary>
	Private Function GetObjects(columnType As Boolean, s_st As StatusStrip) As Boolean

		Const FncName As String = "GetRowObjects"

		Dim ee As Boolean = True
		Dim measLength As Integer
		Dim rowCount As Integer
		Dim columnCount As Integer

		Try

			MyChar = OutputList(myDimensions(ListIndex).ca, ExcelReport.FeatureFilter)

			' A null or empty filtered list returns False, so nothing is written or saved.
			If MyChar Is Nothing OrElse MyChar.Count = 0 Then Return False

			' Create the arrays. Simply add to range of Excel sheet:
			cnt = MyChar.Count - 1

			measLength = cnt

			' The shape must match the target range. In column mode the arrays are one row of N
			' cells (Object(0, N-1)); in row mode they are N rows of one cell. For example, 5
			' characteristics give Object(0, 4) or Object(4, 0).
			Select Case columnType

				Case ee
					rowCount = 0
					columnCount = measLength

				Case Else
					rowCount = measLength
					columnCount = 0

			End Select

			oCnt = New Object(rowCount, columnCount) {}
			oID = New Object(rowCount, columnCount) {}
			oSymbol = New Object(rowCount, columnCount) {}
			oUnit = New Object(rowCount, columnCount) {}
			oDate = New Object(rowCount, columnCount) {}
			oTime = New Object(rowCount, columnCount) {}
			oNOM = New Object(rowCount, columnCount) {}
			oUTOL = New Object(rowCount, columnCount) {}
			oLTOL = New Object(rowCount, columnCount) {}
			oMEAS = New Object(rowCount, columnCount) {}
			oDEV = New Object(rowCount, columnCount) {}
			oOOT = New Object(rowCount, columnCount) {}
			oCom = New Object(rowCount, columnCount) {}
			oFeat = New Object(rowCount, columnCount) {}
			oDatum = New Object(rowCount, columnCount) {}

			oPartDesc = New Object(0, 0) {}
			oPartAmen = New Object(0, 0) {}
			oPartNumb = New Object(0, 0) {}

			For i As Integer = 0 To cnt

				Select Case columnType

					Case ee
						rowCount = 0
						columnCount = i

					Case Else
						rowCount = i
						columnCount = 0

				End Select

				' Unmapped entries still get a 0 or Nothing placeholder so every array keeps one
				' slot per characteristic. The writers skip unmapped entries, so the placeholder
				' is never written.
				oCnt(rowCount, columnCount) = If(columnDict(0) Is Nothing, 0, MyChar(i).DimNumber)
				oID(rowCount, columnCount) = If(columnDict(1) Is Nothing, Nothing, MyChar(i).DisplayID)
				oSymbol(rowCount, columnCount) = If(columnDict(2) Is Nothing, Nothing, GetSymbol(MyChar(i).DimType))

				oUnit(rowCount, columnCount) = If(columnDict(3) Is Nothing, Nothing, MyChar(i).Unit)
				oNOM(rowCount, columnCount) = If(columnDict(7) Is Nothing, 0, MyChar(i).NOM)
				oUTOL(rowCount, columnCount) = If(columnDict(8) Is Nothing, 0, MyChar(i).UTOL)
				oLTOL(rowCount, columnCount) = If(columnDict(9) Is Nothing, 0, MyChar(i).LTOL)
				oCom(rowCount, columnCount) = If(columnDict(13) Is Nothing, Nothing, MyChar(i).Comm)

				' Skipped and unmeasured characteristics are represented on the XLS
				' by the "skipped char".
				If ee = MyChar(i).Skipped OrElse ee = Not MyChar(i).Marked Then

					' Use null versus empty string. The array stays synched with
					' the columns in the worksheet (to same row)
					oMEAS(rowCount, columnCount) = If(columnDict(10) Is Nothing, Nothing, ExcelReport.SkippedChar)
					oDEV(rowCount, columnCount) = If(columnDict(11) Is Nothing, Nothing, ExcelReport.SkippedChar)
					oOOT(rowCount, columnCount) = If(columnDict(12) Is Nothing, Nothing, ExcelReport.SkippedChar)

				Else

					oMEAS(rowCount, columnCount) = If(columnDict(10) Is Nothing, 0, MyChar(i).Meas)
					oDEV(rowCount, columnCount) = If(columnDict(11) Is Nothing, 0, MyChar(i).Dev)
					oOOT(rowCount, columnCount) = If(columnDict(12) Is Nothing, 0, MyChar(i).Oot)

				End If

				If ShowProgress Then Call UpdateProgressBar(s_st, MyChar.Count)

			Next

			With ExcelReport

				' Date and time come only from the first characteristic, and only slot (0, 0) is
				' filled, because they go into a single cell.
				oDate(0, 0) = If(.Report(4).Use, MyChar(0).StrDate, Nothing)
				oTime(0, 0) = If(.Report(5).Use, MyChar(0).StrTime, Nothing)

				oPartDesc(0, 0) = If(.Report(16).Use, myDimensions(ListIndex).DPartDescript, Nothing)
				oPartAmen(0, 0) = If(.Report(17).Use, myDimensions(ListIndex).DPartAmendment, Nothing)
				oPartNumb(0, 0) = If(.Report(18).Use, myDimensions(ListIndex).DPartNumber, Nothing)

			End With

			' And that's it.
			Return True

		Catch ex As Exception

			Call WriteErrorMessage(ex, True, Nothing)

		End Try

		Return False

	End Function

	Private Function IdSequenceEqual(lstXlID As List(Of String)) As Boolean

		Try

			Dim newCashID As List(Of String) = oID.Cast(Of Object).Select(Function(s) CStr(s)).ToList()
			Dim filtered = (From x In MyChar.ToList()
							Where Not lstXlID.Any(Function(t) x.DisplayID.Equals(t))).ToList()

			If filtered.Count > 0 Or newCashID.Count > lstXlID.Count OrElse
				Not MyChar.Select(Function(x) x.DisplayID).SequenceEqual(lstXlID) Then

				Dim wrnString As String = LangString("Msg_WrongSequence")

				' A new TopMost form is the owner so the warning shows in front of other windows
				' while Excel is open.
				ShowOnTop(wrnString, FormTitle(False, False),
								MessageBoxButtons.OK, MessageBoxIcon.Warning)

				Return False

			End If

			Return True

		Catch ex As Exception
			Call WriteErrorMessage(ex, True, Nothing)
		End Try

		Return False

	End Function

	''' <summary>
	''' Coalesces a range of cells along a column.
	''' </summary>
	''' <param name="lDict">The dictionary with all columns of a feature type.</param>
	''' <param name="sRow">The initial Row to write to.</param>
	''' <param name="eRow">The last Excel Row.</param>
	''' <param name="obj">The object containing information to be written to the Excel column.</param>
	Private Sub WriteColumnRange(lDict As Dictionary(Of String, Integer), sRow As Integer,
		eRow As Integer, obj As Object)

		Const xLcFile As Integer = 0

		Try

			If lDict IsNot Nothing Then

				Dim trgtColumn As Integer = lDict.Values.ElementAtOrDefault(xLcFile)

				If trgtColumn > 0 Then

					XlRng = XlSheet.Range(XlSheet.Cells(sRow, trgtColumn), XlSheet.Cells(eRow, trgtColumn))
					' Only the first cell decides. If it is empty the whole range is written; if
					' it holds anything, nothing is written, so existing data in the column is
					' kept.
					If CType(XlSheet.Cells(sRow, trgtColumn), Excel.Range).Value Is Nothing _
						Then XlRng.Value = obj
				End If
			End If

		Catch ex As Exception
			Call WriteErrorMessage(ex, True, Nothing)
		End Try

	End Sub

	''' <summary>
	''' Coalesces a range of cells along a row.
	''' </summary>
	''' <param name="row">The Excel row to write to.</param>
	''' <param name="sColumn">The initial column to write to.</param>
	''' <param name="eColumn">The last column to write to.</param>
	''' <param name="obj">The object containing information to be written to the Excel row.</param>
	Private Sub WriteRowRange(row As Integer, sColumn As Integer, eColumn As Integer, obj As Object)
		Try
			If row > 0 Then

				XlRng = XlSheet.Range(XlSheet.Cells(row, sColumn), XlSheet.Cells(row, eColumn))
				' Coalesce only if the first cell is empty.
				If CType(XlSheet.Cells(row, sColumn), Excel.Range).Value Is Nothing _
					Then XlRng.Value = obj

			End If
		Catch ex As Exception
			Call WriteErrorMessage(ex, True, Nothing)
		End Try

	End Sub

	Public Function CanWriteRange(isColumnType As Boolean) As Boolean

		Const FncName As String = "CanWriteRange"

		Dim ee As Boolean = True, rv As Boolean = True, eAnswer As Boolean = True

		Try
			If isColumnType Then

				' In column mode the cell checked is the MEAS block row in the first ID column; in
				' row mode it is the start row in the MEAS block column.
				XlRng = XlSheet.Cells(MeasNumber.Offs0, MeasNumber.SCol)

			Else

				XlRng = XlSheet.Cells(MeasNumber.SRow, MeasNumber.Offs0)

			End If

			' If XlRng cell is empty then we go ahead.
			If XlRng.Value Is Nothing Then Return rv

			Dim eYesNo As New FormSetNumber

			' The main form is hidden while the dialog is open and shown again afterwards. Only OK
			' allows the occupied slot to be overwritten.
			FormFirst.Hide()

			eAnswer = (eYesNo.ShowDialog() = DialogResult.OK)

			eYesNo.Dispose()
			FormFirst.Show()

			Return eAnswer

		Catch ex As Exception

			Call WriteErrorMessage(ex, True, Nothing)

		End Try

		' Any error while checking counts as "do not write".
		Return False

	End Function

End Module
