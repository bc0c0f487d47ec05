' Stand-in for the maker's Engine_PCDLRN library (namespace Engine_PCDLRN), which no registry serves:
' the reader that turns PC-DMIS commands into dimension rows and trace fields. It reads the commands
' through the PC-DMIS automation interface (assembly PCDLRN) and its fields.

Imports System.Globalization
Imports PCDLRN

Namespace Engine_PCDLRN

    ''' <summary>One dimension row of a PC-DMIS command, e.g. one axis of a location.</summary>
    Public Class ClassDimension
        Public Property ID As String
        Public Property DimensionType As String
        Public Property AxisLetter As String
        Public Property AxisLetterExtended As String
        Public Property Nominal As Double
        Public Property Measured As Double
        Public Property UTol As Double
        Public Property LTol As Double
        Public Property Deviation As Double
        Public Property OutOfTol As Double
        Public Property Bonus As Double
        Public Property Min As Double
        Public Property Max As Double
        Public Property Modifikator As String
        Public Property Feat1 As String
        Public Property Feat2 As String
        Public Property Feat3 As String
        Public Property Datum1 As String
        Public Property Datum2 As String
        Public Property Datum3 As String
        Public Property Unit As String
        Public Property OutputType As String
        Public Property Symbol As String
        Public Property IsFCFCommand As Boolean
        Public Property IsSIZECommand As Boolean
        Public Property IsGEOTOLCommand As Boolean
        Public Property IsLegacyCommand As Boolean
        Public Property IsTruePosition As Boolean
        Public Property UIDHigh As Integer
        Public Property UIDLow As Integer
        Public Property Marked As Boolean
        Public Property Skipped As Boolean
    End Class

    ''' <summary>Name and value of a trace field command.</summary>
    Public Class ClassTracefield
        Public Property Name As String
        Public Property Value As String
    End Class

    ''' <summary>
    ''' Reads dimension rows and trace fields out of PC-DMIS commands.
    ''' </summary>
    Public Class PCDMIS

        ''' <summary>
        ''' The dimension rows of a command: one row for each AXIS value it has, or a single row when
        ''' it has no AXIS but a DIM_TYPE or MEASURED value, and none otherwise (e.g. a feature).
        ''' A field written once applies to every row, a field written once per row gives each row
        ''' its own value; FEATURE and DATUM give Feat1..3 and Datum1..3. index 1 or higher reads that
        ''' run of the command, a lower index the command as given; the rows of a run of a command
        ''' that runs more than once carry its pass number in their ID (DIA2[2]). path and the keys
        ''' are taken and not needed. Nothing when there is no command (or no such run).
        ''' </summary>
        Public Function DimensionCommand(path As String, cmd As Command, Optional index As Integer = -1,
                                         Optional dimensionKey As String = Nothing, Optional geoTolKey As String = Nothing) As List(Of ClassDimension)
            Dim source As Command = RunOf(cmd, index)
            If source Is Nothing Then Return Nothing

            Dim rows As New List(Of ClassDimension)
            Dim rowCount As Integer = ValueCount(source, ENUM_FIELD_TYPES.AXIS)
            If rowCount = 0 AndAlso (source.GetText(ENUM_FIELD_TYPES.DIM_TYPE) <> "" OrElse source.GetText(ENUM_FIELD_TYPES.MEASURED) <> "") Then
                rowCount = 1
            End If

            Dim isGeoTol As Boolean = source.Type = OBTYPE.ASME_TOLERANCE_COMMAND OrElse source.Type = OBTYPE.ISO_TOLERANCE_COMMAND
            Dim isSize As Boolean = source.Type = OBTYPE.ASME_SIZE_COMMAND OrElse source.Type = OBTYPE.ISO_SIZE_COMMAND
            Dim uidHigh As Integer = 0
            Dim uidLow As Integer = 0
            SplitUid(source.GetText(ENUM_FIELD_TYPES.UID), uidHigh, uidLow)

            For row As Integer = 1 To rowCount
                Dim dimType As String = RowText(source, ENUM_FIELD_TYPES.DIM_TYPE, row)
                If dimType = "" Then dimType = source.Type.ToString()
                Dim axis As String = RowText(source, ENUM_FIELD_TYPES.AXIS, row)

                Dim item As New ClassDimension With {
                    .ID = RunId(source),
                    .DimensionType = dimType,
                    .AxisLetter = axis,
                    .AxisLetterExtended = axis,
                    .Nominal = RowNumber(source, ENUM_FIELD_TYPES.NOMINAL, row),
                    .Measured = RowNumber(source, ENUM_FIELD_TYPES.MEASURED, row),
                    .UTol = RowNumber(source, ENUM_FIELD_TYPES.PLUS_TOL, row),
                    .LTol = RowNumber(source, ENUM_FIELD_TYPES.MINUS_TOL, row),
                    .Bonus = RowNumber(source, ENUM_FIELD_TYPES.BONUS, row),
                    .Min = RowNumber(source, ENUM_FIELD_TYPES.MIN, row),
                    .Max = RowNumber(source, ENUM_FIELD_TYPES.MAX, row),
                    .Modifikator = RowText(source, ENUM_FIELD_TYPES.MODIFIER, row),
                    .Feat1 = TextOrNothing(source, ENUM_FIELD_TYPES.FEATURE, 1),
                    .Feat2 = TextOrNothing(source, ENUM_FIELD_TYPES.FEATURE, 2),
                    .Feat3 = TextOrNothing(source, ENUM_FIELD_TYPES.FEATURE, 3),
                    .Datum1 = TextOrNothing(source, ENUM_FIELD_TYPES.DATUM, 1),
                    .Datum2 = TextOrNothing(source, ENUM_FIELD_TYPES.DATUM, 2),
                    .Datum3 = TextOrNothing(source, ENUM_FIELD_TYPES.DATUM, 3),
                    .Unit = RowText(source, ENUM_FIELD_TYPES.UNIT, row),
                    .OutputType = RowText(source, ENUM_FIELD_TYPES.OUTPUT_TYPE, row),
                    .Symbol = String.Empty,
                    .IsLegacyCommand = source.IsDimension,
                    .IsGEOTOLCommand = isGeoTol,
                    .IsSIZECommand = isSize,
                    .IsFCFCommand = source.IsFCFCommand AndAlso Not isGeoTol,
                    .IsTruePosition = dimType = "POSITION" OrElse dimType Like "TRUE_*_LOCATION",
                    .UIDHigh = uidHigh,
                    .UIDLow = uidLow,
                    .Marked = source.Marked,
                    .Skipped = source.Skipped
                }
                ' The deviation is measured minus nominal; out of tolerance is how far the measured
                ' value lies beyond nominal + plus tolerance + bonus or below nominal + minus tolerance
                ' (the minus tolerance with its sign, as the part program writes it: -0.1).
                item.Deviation = item.Measured - item.Nominal
                Dim upper As Double = item.Nominal + item.UTol + item.Bonus
                Dim lower As Double = item.Nominal + item.LTol
                If item.Measured > upper Then
                    item.OutOfTol = item.Measured - upper
                ElseIf item.Measured < lower Then
                    item.OutOfTol = item.Measured - lower
                End If
                ' When the part program shows minus tolerances as negative, an FCF size command hands
                ' its minus tolerance with the other sign (0.1 for -0.1); its out of tolerance stays as above.
                If item.IsFCFCommand AndAlso New Application().ActivePartProgram?.PartProgramSettings.MinusTolerancesShowNegative = True Then item.LTol *= -1
                rows.Add(item)
            Next
            Return rows
        End Function

        ''' <summary>
        ''' Name and value of a trace field command (TRACE_NAME, TRACE_VALUE); Nothing for any other
        ''' command. index as in DimensionCommand; path and key are taken and not needed.
        ''' </summary>
        Public Function TraceFieldCommand(path As String, cmd As Command, Optional index As Integer = -1,
                                          Optional traceKey As String = Nothing) As ClassTracefield
            Dim source As Command = RunOf(cmd, index)
            If source Is Nothing OrElse Not source.IsTraceField Then Return Nothing
            Return New ClassTracefield With {
                .Name = source.GetText(ENUM_FIELD_TYPES.TRACE_NAME),
                .Value = source.GetText(ENUM_FIELD_TYPES.TRACE_VALUE)
            }
        End Function

        ''' <summary>
        ''' The ID of a command run: each run of a command that runs more than once (in a loop)
        ''' carries its pass number, e.g. DIA2[2] for the second pass; other commands their ID.
        ''' </summary>
        Private Shared Function RunId(cmd As Command) As String
            For pass As Integer = 1 To If(cmd.Count > 1, cmd.Count, 0)
                If cmd.Item(pass) Is cmd Then Return $"{cmd.ID}[{pass}]"
            Next
            Return cmd.ID
        End Function

        Private Shared Function RunOf(cmd As Command, index As Integer) As Command
            If cmd Is Nothing OrElse index < 1 Then Return cmd
            Return cmd.Item(index)
        End Function

        ''' <summary>How many values the field has (1-based typeIndex until the first empty one).</summary>
        Private Shared Function ValueCount(cmd As Command, field As ENUM_FIELD_TYPES) As Integer
            Dim count As Integer = 0
            While cmd.GetText(field, count + 1) <> ""
                count += 1
            End While
            Return count
        End Function

        ''' <summary>The row-th value of the field, else its first value, else "".</summary>
        Private Shared Function RowText(cmd As Command, field As ENUM_FIELD_TYPES, row As Integer) As String
            Dim text As String = cmd.GetText(field, row)
            If text = "" AndAlso row > 1 Then text = cmd.GetText(field, 1)
            Return text
        End Function

        ''' <summary>RowText as a number (invariant culture); 0 when the field is not there.</summary>
        Private Shared Function RowNumber(cmd As Command, field As ENUM_FIELD_TYPES, row As Integer) As Double
            Dim text As String = RowText(cmd, field, row)
            If text = "" Then Return 0
            Dim number As Double
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            Throw New FormatException($"{cmd.ID}: {field} '{text}' is not a number.")
        End Function

        Private Shared Function TextOrNothing(cmd As Command, field As ENUM_FIELD_TYPES, typeIndex As Integer) As String
            Dim text As String = cmd.GetText(field, typeIndex)
            Return If(text = "", Nothing, text)
        End Function

        ''' <summary>Splits a numeric UID into its high and low 32 bits; a missing or other UID gives 0, 0.</summary>
        Private Shared Sub SplitUid(text As String, ByRef high As Integer, ByRef low As Integer)
            Dim uid As Long
            If Not Long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, uid) Then Return
            Dim bytes() As Byte = BitConverter.GetBytes(uid)
            low = BitConverter.ToInt32(bytes, 0)
            high = BitConverter.ToInt32(bytes, 4)
        End Sub

    End Class

End Namespace
