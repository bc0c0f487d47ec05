Imports VelviLin.JsonHandling

Namespace CfgToJson
''' <summary>
''' Maps fixed line positions of a cfg file onto a report layout and header trace fields. All line
''' numbers in these comments are zero-based indexes into the file's lines.
''' </summary>
Module Mdl_ConvertCfgToJson
    Public Function Convert(cfgFile As String) As ExcelDesign
        Try
            Dim myExcelDesign As ExcelDesign
            ' An empty or unread file skips straight to the empty result, without logging.
            Dim myConfig As List(Of String) = ReadFile(cfgFile)
            If myConfig IsNot Nothing AndAlso myConfig.Count > 0 Then

                ' Marker for an unused field. Each check upper-cases the cfg line first, so
                ' "notused" or "NotUsed" also match, but a line with surrounding spaces does not,
                ' because lines are not trimmed.
                Dim con As String = "NOTUSED"
                Dim zeile As Integer
                Dim myTags As New Dictionary(Of Integer, String)
                Dim myReportFormat As String
                Select Case myConfig(12)
                    Case "-1"
                        myReportFormat = "ROW"
                    Case "0"
                        myReportFormat = "COLUMN"
                    Case Else
                        Return New ExcelDesign
                End Select

                ' Only the first [KOPFDATEN] marker counts, matched trimmed and
                ' case-insensitively. Every later line becomes a tag, keyed by its line index.
                For i = 0 To myConfig.Count - 1
                    If myConfig(i).Trim.ToUpper = "[KOPFDATEN]" Then
                        For j = i + 1 To myConfig.Count - 1
                            ' Each index j is added once, so Add never meets a duplicate key. n
                            ' counts every line that ReadFile returned after the marker, blank
                            ' ones included.
                            myTags.Add(j, myConfig(j))
                        Next
                        ' Leaving the outer loop means a second marker, which has already been
                        ' stored as a tag, is never treated as a marker.
                        Exit For
                    End If
                Next

                ' ConfigType is always "Excel". The branches below test the local myReportFormat
                ' rather than this property.
                myExcelDesign = New ExcelDesign With {.ReportFormat = myReportFormat, .ConfigType = "Excel"}

                'INTITIALISIERUNG REPORT
                Dim myRepDesc As List(Of String) = DescriptReportDesign()

                ' Entries are addressed below by position 0 to 20, so the order of this list
                ' decides which field each line fills. It needs at least 21 entries.
                For i = 0 To myRepDesc.Count - 1
                    ' Every entry starts unused with empty Column and Row, and any field left
                    ' alone below keeps that state in the JSON.
                    Dim myReadTagInfo As New Excel_Report With {.Description = myRepDesc(i), .Use = False, .Column = "", .Row = ""}
                    myExcelDesign.Report.Add(myReadTagInfo)
                Next

                'REPORT/UBERSCHRIFT
                zeile = 22 + myTags.Count * 2
                With myExcelDesign.Report(0)
                    ' Each field is compared upper-cased against "NOTUSED". A line holding that
                    ' marker leaves the entry at Use False with empty Row and Column.
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/DATENART
                zeile = 2
                With myExcelDesign.Report(1)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/EDIABAS SATZ
                zeile = 8
                With myExcelDesign.Report(2)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/FEHLER
                zeile = 21
                With myExcelDesign.Report(3)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/DATEN
                zeile = 13
                ' Unlike most fields, data and info store the ROW-format value in Row and the
                ' COLUMN-format value in Column.
                With myExcelDesign.Report(4)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Row = myConfig(zeile)
                        Else
                            .Column = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/INFO
                zeile = 14
                With myExcelDesign.Report(5)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Row = myConfig(zeile)
                        Else
                            .Column = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/DATUM/UHRZEIT
                If myReportFormat = "ROW" Then

                    'Datum Column, Uhrzeit Row
                    zeile = 11
                    If myConfig(zeile - 1).ToUpper <> con Then
                        With myExcelDesign.Report(6) 'Datum
                            .Use = True
                            .Row = String.Join("-", myConfig(zeile), myConfig(zeile - 1))
                        End With
                    End If
                    zeile = 7
                    If myConfig(zeile).ToUpper <> con Then
                        With myExcelDesign.Report(10) 'Uhrzeit
                            .Use = True
                            .Column = myConfig(zeile)
                        End With
                    End If
                Else

                    'Neu: Datum Row, Uhrzeit Column
                    zeile = 7
                    If myConfig(zeile).ToUpper <> con Then
                        With myExcelDesign.Report(6) 'Datum
                            .Use = True
                            .Column = myConfig(zeile)
                        End With
                    End If
                    zeile = 11
                    If myConfig(zeile - 1).ToUpper <> con Then
                        With myExcelDesign.Report(10) 'Uhrzeit
                            .Use = True
                            .Row = String.Join("-", myConfig(zeile), myConfig(zeile - 1))
                        End With
                    End If
                End If

                'REPORT /AUFTRAGSNUMMER
                zeile = 5
                With myExcelDesign.Report(7)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KOMMENTAR
                zeile = 6
                With myExcelDesign.Report(8)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KOMMENTAR2
                zeile = 9
                With myExcelDesign.Report(9)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KMCDICKE
                zeile = 1
                With myExcelDesign.Report(11)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KMCNAME
                zeile = 0
                With myExcelDesign.Report(12)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KMCHALBDICKE
                zeile = 3
                With myExcelDesign.Report(13)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                        Else
                            .Row = myConfig(zeile)
                        End If
                    End If
                End With

                'REPORT/KMCGLWERT
                zeile = 15
                With myExcelDesign.Report(14)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                            If myConfig(zeile + 1).ToUpper <> con Then .Column = String.Join(",", .Column, myConfig(zeile + 1))
                            If myConfig(zeile + 2).ToUpper <> con Then .Column = String.Join(",", .Column, myConfig(zeile + 2))
                        Else
                            .Row = myConfig(zeile)
                            If myConfig(zeile + 1).ToUpper <> con Then .Row = String.Join(",", .Row, myConfig(zeile + 1))
                            If myConfig(zeile + 2).ToUpper <> con Then .Row = String.Join(",", .Row, myConfig(zeile + 2))
                        End If
                    End If
                End With

                'REPORT/KMCTOLERANZ
                zeile = 18
                With myExcelDesign.Report(15)
                    If myConfig(zeile).ToUpper <> con Then
                        .Use = True
                        If myReportFormat = "ROW" Then
                            .Column = myConfig(zeile)
                            If myConfig(zeile + 1).ToUpper <> con Then .Column = String.Join(",", .Column, myConfig(zeile + 1))
                            If myConfig(zeile + 2).ToUpper <> con Then .Column = String.Join(",", .Column, myConfig(zeile + 2))
                        Else
                            .Row = myConfig(zeile)
                            If myConfig(zeile + 1).ToUpper <> con Then .Row = String.Join(",", .Row, myConfig(zeile + 1))
                            If myConfig(zeile + 2).ToUpper <> con Then .Row = String.Join(",", .Row, myConfig(zeile + 2))
                        End If
                    End If
                End With

                'REPORT/KMCEGZAEHLER
                zeile = 23 + myTags.Count * 2
                If myTags.Count > 0 Then
                    If zeile <= myTags.Keys(0) - 2 Then
                        With myExcelDesign.Report(16)
                            If myConfig(zeile).ToUpper <> con Then
                                .Use = True
                                .Column = myConfig(zeile + 1)
                                .Row = myConfig(zeile)
                            End If
                        End With
                        zeile = 27 + myTags.Count * 2
                        With myExcelDesign.Report(17)
                            If myConfig(zeile).ToUpper <> con Then
                                .Use = True
                                .Column = myConfig(zeile + 1)
                                .Row = myConfig(zeile)
                            End If
                        End With

                        'REPORT/DATUM
                        zeile = 25 + myTags.Count * 2
                        With myExcelDesign.Report(18)
                            If myConfig(zeile).ToUpper <> con Then
                                .Use = True
                                .Column = myConfig(zeile + 1)
                                .Row = myConfig(zeile)
                            End If
                        End With

                        'REPORT/ZEIT
                        zeile = 29 + myTags.Count * 2
                        ' Time and the second date read the same two lines, 29+2n and the next.
                        ' Unlike entries 16 to 18, they store the first of these lines as Column
                        ' and the second as Row.
                        With myExcelDesign.Report(19)
                            If myConfig(zeile).ToUpper <> con Then
                                .Use = True
                                .Column = myConfig(zeile)
                                .Row = myConfig(zeile + 1)
                            End If
                        End With

                        'REPORT/DATUM
                        zeile = 29 + myTags.Count * 2
                        ' Entry 20 reads the same two lines with the same checks as entry 19, so
                        ' both end with equal Use, Column and Row.
                        With myExcelDesign.Report(20)
                            If myConfig(zeile).ToUpper <> con Then
                                .Use = True
                                .Column = myConfig(zeile)
                                .Row = myConfig(zeile + 1)
                            End If
                        End With
                    End If
                End If

                ' The trace list is built in a fresh XlTraceFields and handed over as a whole once
                ' the loop ends.
                If myTags.Count > 0 Then
                    Dim myXLTraceFields As New XlTraceFields
                    Dim lastIndex As Integer = 0
                    For i = 0 To myTags.Count - 1
                        ' A tag's row is at 22+i and its column exactly n lines further on.
                        ' Skipped tags add no entry, so lastIndex keeps the list dense instead of
                        ' following i.
                        zeile = i + 22

                        If myConfig(zeile).ToUpper <> con Then
                            ' AddNew appends an entry that is then filled through lastIndex. This
                            ' relies on the collection in the fresh XlTraceFields starting empty.
                            myXLTraceFields.HeaderTraceFields.AddNew()
                            myXLTraceFields.HeaderTraceFields(lastIndex).Name = myTags.Values(i)
                            myXLTraceFields.HeaderTraceFields(lastIndex).Use = True
                            myXLTraceFields.HeaderTraceFields(lastIndex).XlColumn = myConfig(zeile + myTags.Count).Replace("VM", "*")
                            myXLTraceFields.HeaderTraceFields(lastIndex).XlRow = myConfig(zeile).Replace("VM", "*")
                            lastIndex += 1
                        End If
                    Next
                    ' With no tags this assignment is skipped, and the design keeps whatever
                    ' HeaderTraceFields it was created with.
                    myExcelDesign.TraceFields.HeaderTraceFields = myXLTraceFields.HeaderTraceFields
                End If

                ' Report holds one entry per description, so JSON is written whenever
                ' DescriptReportDesign returned any. Too few descriptions would already have
                ' thrown on an index above and ended in the catch.
                If myExcelDesign.Report IsNot Nothing AndAlso myExcelDesign.Report.Count > 0 Then
                    ' The JSON is written beside the cfg file under the same name, with only the
                    ' extension changed.
                    Dim strJsonFile As String = System.IO.Path.ChangeExtension(cfgFile, ".json")
                    ' ChangeExtension replaces only the last extension, so "a.b.cfg" is saved as
                    ' "a.b.json".
                    WriteJsonFile(Of ExcelDesign)(strJsonFile, myExcelDesign, False)
                    Return myExcelDesign
                End If
            End If
        Catch ex As Exception
            ' Any index or read failure is logged here and an empty design is returned, with no
            ' JSON written. This includes a file too short for the fixed line positions.
            WriteErrorMessage(ex, False)
        End Try
        ' Reached for an empty or unread file, an empty Report list, or after a logged exception.
        Return New ExcelDesign
    End Function
End Module
End Namespace
