' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: one command of the
' active part program, with its comment and flow-control views. Everything a command answers comes
' from its line in the part program file (see PartProgramFile.vb).

Namespace PCDLRN

    ''' <summary>
    ''' One command. A command that runs several times (in a loop) has one instance per run: Count
    ''' says how many, Item(n) gives the n-th. The first instance is the command itself.
    ''' </summary>
    Public Class Command

        Private ReadOnly fields As Dictionary(Of String, List(Of String))
        Private ReadOnly owner As PartProgram
        Private ReadOnly runs As List(Of Command)

        Friend Sub New(program As PartProgram, commandType As OBTYPE, lineFields As Dictionary(Of String, List(Of String)), instances As List(Of Command))
            owner = program
            Type = commandType
            fields = lineFields
            runs = instances
            runs.Add(Me)
        End Sub

        ''' <summary>Place of the command in its part program, 0-based.</summary>
        Friend Property Position As Integer

        Public ReadOnly Property Type As OBTYPE

        ''' <summary>The ID= of the line; empty when the line has none.</summary>
        Public ReadOnly Property ID As String
            Get
                Return If(Value("ID", 0), "")
            End Get
        End Property

        ''' <summary>MARKED=0 unmarks a command; commands are marked otherwise.</summary>
        Public ReadOnly Property Marked As Boolean
            Get
                Return Flag("MARKED", True)
            End Get
        End Property

        ''' <summary>SKIPPED=1 skips a command (or one run of it).</summary>
        Public ReadOnly Property Skipped As Boolean
            Get
                Return Flag("SKIPPED", False)
            End Get
        End Property

        Public ReadOnly Property IsDimension As Boolean
            Get
                Return Type = OBTYPE.DIMENSION
            End Get
        End Property

        Public ReadOnly Property IsFCFCommand As Boolean
            Get
                Select Case Type
                    Case OBTYPE.ASME_TOLERANCE_COMMAND, OBTYPE.ISO_TOLERANCE_COMMAND, OBTYPE.ASME_SIZE_COMMAND, OBTYPE.ISO_SIZE_COMMAND
                        Return True
                End Select
                Return False
            End Get
        End Property

        Public ReadOnly Property IsConstructedFeature As Boolean
            Get
                Return Type = OBTYPE.CONSTRUCTED_FEATURE OrElse Type = OBTYPE.GAGE_FEATURE
            End Get
        End Property

        Public ReadOnly Property IsComment As Boolean
            Get
                Return Type = OBTYPE.COMMENT
            End Get
        End Property

        Public ReadOnly Property IsTraceField As Boolean
            Get
                Return Type = OBTYPE.TRACEFIELD
            End Get
        End Property

        Public ReadOnly Property IsFlowControl As Boolean
            Get
                Select Case Type
                    Case OBTYPE.ASSIGNMENT, OBTYPE.LOOP_START, OBTYPE.LOOP_END, OBTYPE.GOTO_COMMAND, OBTYPE.IF_GOTO_COMMAND
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>The comment view of a comment command; Nothing for other commands.</summary>
        Public ReadOnly Property CommentCommand As CommentCmd
            Get
                Return If(IsComment, New CommentCmd(Me), Nothing)
            End Get
        End Property

        ''' <summary>The flow-control view of a flow-control command; Nothing for other commands.</summary>
        Public ReadOnly Property FlowControlCommand As FlowControlCmd
            Get
                Return If(IsFlowControl, New FlowControlCmd(Me), Nothing)
            End Get
        End Property

        ''' <summary>How many times the command runs: 1 plus the number of its "+" lines.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return runs.Count
            End Get
        End Property

        ''' <summary>The index-th run of the command (1-based); Nothing when there is no such run.</summary>
        Public Function Item(index As Integer) As Command
            If index < 1 OrElse index > runs.Count Then Return Nothing
            Return runs(index - 1)
        End Function

        ''' <summary>
        ''' A field as a value: an Integer when the text is a whole number, else the text; Nothing when
        ''' the field is not there.
        ''' </summary>
        Default Public ReadOnly Property FieldValue(field As ENUM_FIELD_TYPES, typeIndex As Integer) As Object
            Get
                Dim text As String = Value(field.ToString(), typeIndex)
                Dim number As Integer
                If text IsNot Nothing AndAlso Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, number) Then Return number
                Return text
            End Get
        End Property

        ''' <summary>
        ''' The text of a field; empty when the command has no such field. A field written several
        ''' times on a line has typeIndex 1 for the first, 2 for the second and so on; 0 is the first.
        ''' </summary>
        Public Function GetText(field As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As String
            Return If(Value(field.ToString(), typeIndex), "")
        End Function

        ''' <summary>The same as GetText.</summary>
        Public Function GetTextValue(field As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As String
            Return GetText(field, typeIndex)
        End Function

        ''' <summary>A toggle field as a whole number; 0 (off) when the command has no such field.</summary>
        Public Function GetToggleValue(field As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As Integer
            Dim text As String = Value(field.ToString(), typeIndex)
            If text Is Nothing Then Return 0
            Return Integer.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The next command of the part program; Nothing after the last.</summary>
        Public Function GetNext() As Command
            Return owner.CommandAt(runs(0).Position + 1)
        End Function

        ''' <summary>The typeIndex-th value written under key, or Nothing.</summary>
        Friend Function Value(key As String, typeIndex As Integer) As String
            Dim list As List(Of String) = Nothing
            If Not fields.TryGetValue(key, list) Then Return Nothing
            Dim n As Integer = Math.Max(typeIndex, 1)
            If n > list.Count Then Return Nothing
            Return list(n - 1)
        End Function

        ''' <summary>The keys written on the command's line.</summary>
        Friend ReadOnly Property FieldKeys As IEnumerable(Of String)
            Get
                Return fields.Keys
            End Get
        End Property

        ''' <summary>All values written under key, or an empty list.</summary>
        Friend Function Values(key As String) As List(Of String)
            Dim list As List(Of String) = Nothing
            If fields.TryGetValue(key, list) Then Return list
            Return New List(Of String)
        End Function

        Private Function Flag(key As String, absent As Boolean) As Boolean
            Dim text As String = Value(key, 0)
            If text Is Nothing Then Return absent
            Return PartProgramFile.ParseFlag(text)
        End Function

    End Class

    ''' <summary>The comment view of a comment command.</summary>
    Public Class CommentCmd

        Private ReadOnly cmd As Command

        Friend Sub New(command As Command)
            cmd = command
        End Sub

        ''' <summary>COMMENTTYPE= of the line, a number; 0 when the line has none.</summary>
        Public ReadOnly Property CommentType As Integer
            Get
                Dim text As String = cmd.Value("COMMENTTYPE", 0)
                If text Is Nothing Then Return 0
                Return Integer.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>The COMMENT= values of the line, one line of text each, joined with CR LF.</summary>
        Public ReadOnly Property Comment As String
            Get
                Return String.Join(vbCrLf, cmd.Values("COMMENT"))
            End Get
        End Property

    End Class

    ''' <summary>The flow-control view of a flow-control command, such as an assignment.</summary>
    Public Class FlowControlCmd

        Private ReadOnly cmd As Command

        Friend Sub New(command As Command)
            cmd = command
        End Sub

        ''' <summary>LEFT= of the line; empty when the line has none.</summary>
        Public Function GetLeftSideOfExpression() As String
            Return If(cmd.Value("LEFT", 0), "")
        End Function

        ''' <summary>RIGHT= of the line; empty when the line has none.</summary>
        Public Function GetRightSideOfExpression() As String
            Return If(cmd.Value("RIGHT", 0), "")
        End Function

    End Class

End Namespace
