Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO

Namespace CfgToJson
''' <summary>
''' Turns a line-based export configuration into an ExcelDesign layout and saves it as JSON. Convert
''' reads the file into a list, takes the orientation flag from Lines(12), and collects every line
''' after the [KOPFDATEN] marker as a header field name. It then creates one Excel_Report per entry
''' of DescriptXlReportDesign and fills each from a fixed list position. Positions from 22 onward
''' shift with the number n of header fields, because the 2n row and column entries for those fields
''' come first. A file that is empty, has an unknown flag or throws yields an empty ExcelDesign and
''' no JSON file.
''' </summary>
Module Mdl_ConvertCfgToJson

  ''' <summary>
  ''' Example for n = 2: field rows sit at 22 and 23, field columns at 24 and 25, report 0 at 26,
  ''' plot peak at 27 and 28, test result at 29 and 30, valley at 31 and 32, and sort data at 33 and
  ''' 34.
  ''' </summary>
  Public Function Convert(ByVal cfgFile As String) As ExcelDesign
    Try
      '
      '' Datei einlesen
      Dim Lines As List(Of String) = ReadFile(cfgFile)
      ' Nothing or an empty list skips straight to the empty ExcelDesign at the end, so no JSON is
      ' written.
      If Lines IsNot Nothing AndAlso Lines.Count > 0 Then
        '
        Dim cTarget As String = "NOTUSED"
        ' Keys are the list indices of the lines after the marker, and values are the field names;
        ' the count n of this dictionary drives every shifting offset below.
        Dim lHeaderTraceFields As New Dictionary(Of Integer, String)
        '
        Dim ReportFormat As XlDirection
        '
        Select Case Lines(12)
          Case "-1" : ReportFormat = XlDirection.Row
          Case "0" : ReportFormat = XlDirection.Column
          ' Any flag other than -1 or 0 returns before the layout is built or saved.
          Case Else : Return New ExcelDesign
        End Select
        '
        For i As Integer = 0 To Lines.Count - 1
          ' The match is made after trimming and upper-casing, so [Kopfdaten] with surrounding
          ' spaces also counts.
          If Lines(i).Trim.ToUpper = "[KOPFDATEN]" Then
            For iXl As Integer = i + 1 To Lines.Count - 1
              ' Every remaining line to the end of the file becomes a field, blank ones included.
              lHeaderTraceFields.Add(iXl, Lines(iXl))
            Next
            ' Only the first marker is used.
            Exit For
          End If
        Next
        '
        '' Layout erstellen
        Dim Layout As New ExcelDesign With {.ReportFormat = ReportFormat, .ConfigType = ConfigType.EXCEL}
        '
        '' Reportdefinitionen eintragen
        Dim lDescr As List(Of String) = DescriptXlReportDesign.Values.ToList
        For iPane As Integer = 0 To lDescr.Count - 1
          ' The loop index is both the XlPropName value and the list position, so Layout.Report(k)
          ' below addresses enum value k. Positions 2 and 14 are never filled later and keep Use
          ' False with empty cells.
          Dim newReport As New Excel_Report With {.Name = CType(iPane, XlPropName), .Description = lDescr(iPane), .Use = False, .Column = "", .Row = ""}
          Layout.Report.Add(newReport)
        Next
        '
        Dim iStart As Integer
        Dim iIn As Integer
        ''
        '' [Untergrund.Reportnummer und Datei]
        iStart = 22 + lHeaderTraceFields.Count * 2
        ' Report 0 sits right after the 2n field entries, for example at 22 with no fields or at
        ' 28 with three.
        With Layout.Report(0)
          ' Upper-casing makes the NOTUSED test case-insensitive; a match leaves Use False and
          ' both cells empty.
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Ausgabedatei
        iStart = 2
        With Layout.Report(1)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Versuchskopf
        iStart = 8
        With Layout.Report(3)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Kopfdaten
        iStart = 21
        ' The Kopfdaten block reads the fixed Lines(21), just before the field rows start at 22.
        With Layout.Report(4)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Varianten
        iStart = 13
        ' Unlike the other blocks, Varianten and the following block store their value on the
        ' crossing axis: Row for column format, Column for row format.
        With Layout.Report(5)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Row = Lines(iStart)
            Else
              .Column = Lines(iStart)
            End If
          End If
        End With
        ''
        '' SchluesselPruefergebnis
        iStart = 14
        With Layout.Report(6)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Row = Lines(iStart)
            Else
              .Column = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Aufzeichnung
        If ReportFormat = XlDirection.Column Then
          ' In column format the recording block gets a range "a-b" built from Lines(11) and
          ' Lines(10), so 20 and 3 give "20-3". It is skipped when Lines(10) is NOTUSED.
          iIn = 11 : iStart = iIn
          If Lines(iStart - 1).ToUpper <> cTarget Then
            With Layout.Report(7)
              .Use = True
              .Row = String.Join("-", Lines(iStart), Lines(iStart - 1))
            End With
          End If
          iIn = 7 : iStart = iIn
          ' The test and the value both read Lines(7).
          If Lines(iStart).ToUpper <> cTarget Then
            With Layout.Report(11)
              .Use = True
              .Column = Lines(iStart)
            End With
          End If
        Else
          ' Row format swaps the two targets: report 7 takes the single Lines(7) as its column,
          ' and report 11 gets the joined range as its row.
          iIn = 7 : iStart = iIn
          If Lines(iStart).ToUpper <> cTarget Then
            With Layout.Report(7)
              .Use = True
              .Column = Lines(iStart)
            End With
          End If
          iIn = 11 : iStart = iIn
          If Lines(iStart - 1).ToUpper <> cTarget Then
            With Layout.Report(11)
              .Use = True
              .Row = String.Join("-", Lines(iStart), Lines(iStart - 1))
            End With
          End If
        End If
        ''
        '' Statistik
        iStart = 5
        With Layout.Report(8)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' MeasValueBlock
        iStart = 6
        With Layout.Report(9)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' TimestampBlock
        iStart = 9
        With Layout.Report(10)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' MittelwertBlock
        iStart = 1
        With Layout.Report(12)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' TimestampMittel
        iStart = 0
        With Layout.Report(13)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' Klassen
        iStart = 3
        With Layout.Report(15)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
            Else
              .Row = Lines(iStart)
            End If
          End If
        End With
        ''
        '' KlassenHit
        iStart = 15
        With Layout.Report(16)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
              ' The follow-up lines are compared upper-cased too, so NOTUSED in any case drops them.
              ' For example, B, C, NOTUSED gives "B,C".
              If Lines(iStart + 1).ToUpper <> cTarget Then .Column = String.Join(",", .Column, Lines(iStart + 1))
              If Lines(iStart + 2).ToUpper <> cTarget Then .Column = String.Join(",", .Column, Lines(iStart + 2))
            Else
              .Row = Lines(iStart)
              If Lines(iStart + 1).ToUpper <> cTarget Then .Row = String.Join(",", .Row, Lines(iStart + 1))
              If Lines(iStart + 2).ToUpper <> cTarget Then .Row = String.Join(",", .Row, Lines(iStart + 2))
            End If
          End If
        End With
        ''
        '' Budget
        iStart = 18
        With Layout.Report(17)
          If Lines(iStart).ToUpper <> cTarget Then
            .Use = True
            If ReportFormat = XlDirection.Column Then
              .Column = Lines(iStart)
              ' This is the same three-line comma join as above, read from Lines(18) to Lines(20).
              If Lines(iStart + 1).ToUpper <> cTarget Then .Column = String.Join(",", .Column, Lines(iStart + 1))
              If Lines(iStart + 2).ToUpper <> cTarget Then .Column = String.Join(",", .Column, Lines(iStart + 2))
            Else
              .Row = Lines(iStart)
              If Lines(iStart + 1).ToUpper <> cTarget Then .Row = String.Join(",", .Row, Lines(iStart + 1))
              If Lines(iStart + 2).ToUpper <> cTarget Then .Row = String.Join(",", .Row, Lines(iStart + 2))
            End If
          End If
        End With
        ''
        '' Plotblock Extremwerte Spitze
        iStart = 23 + lHeaderTraceFields.Count * 2
        '
        If lHeaderTraceFields.Count > 0 AndAlso iStart <= lHeaderTraceFields.Keys(0) - 2 Then
          ' Reached only when there are header fields and 23 + 2n is at least two below the first
          ' stored key. For example, with n = 3 the start of 29 needs the marker at index 30 or
          ' later.
          With Layout.Report(18)
            If Lines(iStart).ToUpper <> cTarget Then
              .Use = True
              ' Plot blocks ignore the orientation: the first line is the row and the next one is
              ' the column.
              .Column = Lines(iStart + 1)
              .Row = Lines(iStart)
            End If
          End With
          ''
          '' Plotblock Extremwerte Tal
          iStart = 27 + lHeaderTraceFields.Count * 2
          ' The valley pair follows the test result pair, which sits between them at 25 + 2n.
          With Layout.Report(19)
            If Lines(iStart).ToUpper <> cTarget Then
              .Use = True
              .Column = Lines(iStart + 1)
              .Row = Lines(iStart)
            End If
          End With
          ''
          '' Plotblock Pruefergebnis
          iStart = 25 + lHeaderTraceFields.Count * 2
          With Layout.Report(20)
            If Lines(iStart).ToUpper <> cTarget Then
              .Use = True
              .Column = Lines(iStart + 1)
              .Row = Lines(iStart)
            End If
          End With
          ''
          '' SortierdatenMinimum
          iStart = 29 + lHeaderTraceFields.Count * 2
          ' Sort data reverses the pair order, reading the column first and then the row.
          With Layout.Report(21)
            If Lines(iStart).ToUpper <> cTarget Then
              .Use = True
              .Column = Lines(iStart)
              .Row = Lines(iStart + 1)
            End If
          End With
          ''
          '' SortierdatenMaximum
          iStart = 29 + lHeaderTraceFields.Count * 2
          ' This reads the same pair as the minimum, so both reports get identical cells.
          With Layout.Report(22)
            If Lines(iStart).ToUpper <> cTarget Then
              .Use = True
              .Column = Lines(iStart)
              .Row = Lines(iStart + 1)
            End If
          End With
        End If
        '
        If lHeaderTraceFields.Count > 0 Then
          Dim lHeaderTraceFieldsJson As New XlTraceFields
          ' ind counts only accepted fields, so it addresses the entry AddNew has just created and
          ' skipped fields leave no gap.
          Dim ind As Integer = 0
          For iXl As Integer = 0 To lHeaderTraceFields.Count - 1
            iStart = iXl + 22
            If Lines(iStart).ToUpper <> cTarget Then
              lHeaderTraceFieldsJson.HeaderTraceFields.AddNew
              ' The name is the iXl-th line collected after the marker.
              lHeaderTraceFieldsJson.HeaderTraceFields.Item(ind).Name = lHeaderTraceFields.Values(iXl)
              lHeaderTraceFieldsJson.HeaderTraceFields.Item(ind).Use = True
              ' Every VM in the cell text is replaced by an asterisk.
              lHeaderTraceFieldsJson.HeaderTraceFields.Item(ind).XlColumn = Lines(iStart + lHeaderTraceFields.Count).Replace("VM", "*")
              lHeaderTraceFieldsJson.HeaderTraceFields.Item(ind).XlRow = Lines(iStart).Replace("VM", "*")
              ind += 1
            End If
          Next
          '
          '' Writes list
          Layout.TraceFields.HeaderTraceFields = lHeaderTraceFieldsJson.HeaderTraceFields
        End If
        '
        ' nur wenn Report > 0
        If Layout.Report IsNot Nothing AndAlso Layout.Report.Count > 0 Then
          ' Schreiben
          VelviLin.JsonHandling.Mdl_JsonHandling.WriteJsonFile(Path.ChangeExtension(cfgFile, ".json"), Layout, False)
          '
          Return Layout
        End If
      End If
    Catch ex As Exception
      ' Any failure, including an index past the end of a short file, is reported through
      ' WriteErrorMessage with the hand icon and then falls through to the empty ExcelDesign.
      WriteErrorMessage(ex, False, "Convert", MessageBoxIcon.Hand)
    End Try
    '
    Return New ExcelDesign
  End Function

End Module
End Namespace
