' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: the part program
' read from its text file, its settings, its commands and the commands its last execution ran.

Namespace PCDLRN

    ''' <summary>
    ''' A part program, read from the file PCDLRN_PARTPROGRAM names. Part name, revision, serial number
    ''' and settings come from the PART_HEADER line.
    ''' </summary>
    Public Class PartProgram

        Private ReadOnly source As String
        Private ReadOnly list As New List(Of Command)
        Private ReadOnly cmds As Commands
        Private executed As New ExecutedCommands

        Friend Sub New(fullPath As String)
            source = fullPath
            cmds = New Commands(list)
        End Sub

        ''' <summary>The commands in file order (filled by PartProgramFile).</summary>
        Friend ReadOnly Property CommandList As List(Of Command)
            Get
                Return list
            End Get
        End Property

        Public ReadOnly Property Commands As Commands
            Get
                Return cmds
            End Get
        End Property

        ''' <summary>What the last execution ran, in the order it ran; empty before the first one.</summary>
        Public ReadOnly Property ExecutedCommands As ExecutedCommands
            Get
                Return executed
            End Get
        End Property

        ''' <summary>The file name of the part program file.</summary>
        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(source)
            End Get
        End Property

        ''' <summary>The full path of the part program file.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return source
            End Get
        End Property

        Public ReadOnly Property PartName As String
            Get
                Return HeaderValue("PARTNAME")
            End Get
        End Property

        Public ReadOnly Property RevisionNumber As String
            Get
                Return HeaderValue("REVISIONNUMBER")
            End Get
        End Property

        Public ReadOnly Property SerialNumber As String
            Get
                Return HeaderValue("SERIALNUMBER")
            End Get
        End Property

        Public ReadOnly Property PartProgramSettings As PartProgramSettings
            Get
                Dim text As String = HeaderValue("MINUSTOLERANCESSHOWNEGATIVE")
                Return New PartProgramSettings(text <> "" AndAlso PartProgramFile.ParseFlag(text))
            End Get
        End Property

        ''' <summary>The command at a 0-based place, or Nothing.</summary>
        Friend Function CommandAt(position As Integer) As Command
            If position < 0 OrElse position >= list.Count Then Return Nothing
            Return list(position)
        End Function

        ''' <summary>Starts a new list of executed commands for an execution.</summary>
        Friend Function StartExecution() As ExecutedCommands
            executed = New ExecutedCommands
            Return executed
        End Function

        Private Function HeaderValue(key As String) As String
            Dim header As Command = list.FirstOrDefault(Function(c) c.Type = OBTYPE.PART_HEADER)
            Return If(header?.Value(key, 0), "")
        End Function

    End Class

    ''' <summary>Settings of a part program.</summary>
    Public Class PartProgramSettings

        Friend Sub New(minusNegative As Boolean)
            MinusTolerancesShowNegative = minusNegative
        End Sub

        ''' <summary>MINUSTOLERANCESSHOWNEGATIVE=1 on the PART_HEADER line.</summary>
        Public ReadOnly Property MinusTolerancesShowNegative As Boolean

    End Class

    ''' <summary>The commands of a part program in file order; Item and the loop count from 1.</summary>
    Public Class Commands
        Implements IEnumerable

        Private ReadOnly list As List(Of Command)

        Friend Sub New(commandList As List(Of Command))
            list = commandList
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>
        ''' By number (1-based) or, given a String, by ID (the first command with that ID, ignoring
        ''' case). Nothing when there is no such command.
        ''' </summary>
        Public Function Item(nameOrIndex As Object) As Command
            If nameOrIndex Is Nothing Then Return Nothing
            If TypeOf nameOrIndex Is String Then
                Dim id As String = CStr(nameOrIndex)
                If id = "" Then Return Nothing
                Return list.FirstOrDefault(Function(c) String.Equals(c.ID, id, StringComparison.OrdinalIgnoreCase))
            End If
            Dim index As Integer = CInt(nameOrIndex)
            If index < 1 OrElse index > list.Count Then Return Nothing
            Return list(index - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function

    End Class

    ''' <summary>The command runs of the last execution in the order they ran; Item counts from 1.</summary>
    Public Class ExecutedCommands

        Private ReadOnly list As New List(Of Command)

        Public ReadOnly Property Count As Integer
            Get
                SyncLock list
                    Return list.Count
                End SyncLock
            End Get
        End Property

        ''' <summary>The index-th run (1-based); Nothing when there is no such run.</summary>
        Public Function Item(index As Object) As Command
            Dim n As Integer = CInt(index)
            SyncLock list
                If n < 1 OrElse n > list.Count Then Return Nothing
                Return list(n - 1)
            End SyncLock
        End Function

        Friend Sub Add(cmd As Command)
            SyncLock list
                list.Add(cmd)
            End SyncLock
        End Sub

    End Class

End Namespace
