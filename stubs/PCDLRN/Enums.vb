' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: the enumerations.
' The numbers PART_HEADER 196, DATDEF_COMMAND 213, GAGE_FEATURE 2117, THICKNESS_GAGE 2119 and the
' loop commands 70, 71, 73, 74 are the ones the program compares command types with as plain numbers;
' the other numbers only need to differ from them and from each other.

Namespace PCDLRN

    ''' <summary>
    ''' Type of a command. In a part program file the first word of a line is one of these names (or a
    ''' plain number for any other command).
    ''' </summary>
    Public Enum OBTYPE
        LOOP_START = 70
        LOOP_END = 71
        GOTO_COMMAND = 73
        IF_GOTO_COMMAND = 74
        PART_HEADER = 196
        DATDEF_COMMAND = 213
        GAGE_FEATURE = 2117
        THICKNESS_GAGE = 2119
        ASME_TOLERANCE_COMMAND = 2130
        ISO_TOLERANCE_COMMAND = 2131
        ASME_SIZE_COMMAND = 2132
        ISO_SIZE_COMMAND = 2133
        ''' <summary>A dimension (IsDimension).</summary>
        DIMENSION = 1100
        ''' <summary>A measured feature, which dimensions name in FEATURE.</summary>
        FEATURE = 600
        ''' <summary>A constructed feature (IsConstructedFeature).</summary>
        CONSTRUCTED_FEATURE = 650
        ''' <summary>A comment (IsComment).</summary>
        COMMENT = 3
        ''' <summary>A trace field (IsTraceField).</summary>
        TRACEFIELD = 4
        ''' <summary>An assignment, a flow-control command with a left and a right side.</summary>
        ASSIGNMENT = 5
    End Enum

    ''' <summary>
    ''' Command type named the other way; compared with a command's Type, so a datum definition is
    ''' PCM_CMD_DATUM.
    ''' </summary>
    Public Enum CmdType
        PCM_CMD_DATUM = OBTYPE.DATDEF_COMMAND
    End Enum

    ''' <summary>
    ''' Field of a command. Command.GetText(field, typeIndex) answers the value written in the part
    ''' program file under the field's name.
    ''' </summary>
    Public Enum ENUM_FIELD_TYPES
        ' Fields the program reads itself.
        DEST_EXPR = 1
        START_NUM = 2
        END_NUM = 3
        SKIP_NUM = 4
        MODE_TYPE = 5
        UID = 6
        REF_ID = 7
        POS_REPT_DISPLAY_OPTION = 8
        POS_REPORT_AXIS_X = 9
        POS_REPORT_AXIS_Y = 10
        POS_REPORT_AXIS_Z = 11
        ' Fields of dimensions and trace fields, read through the Engine stand-in.
        DIM_TYPE = 20
        AXIS = 21
        NOMINAL = 22
        MEASURED = 23
        PLUS_TOL = 24
        MINUS_TOL = 25
        BONUS = 26
        MIN = 27
        MAX = 28
        MODIFIER = 29
        FEATURE = 30
        DATUM = 31
        UNIT = 32
        OUTPUT_TYPE = 33
        TRACE_NAME = 40
        TRACE_VALUE = 41
    End Enum

End Namespace
