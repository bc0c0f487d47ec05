' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: the application
' object, its events and the execution of the active part program.
'
' Environment variables (read in the process that uses these classes):
'   PCDLRN_PARTPROGRAM    path of the part program text file; unset or missing: no part program open
'   PCDLRN_EXECUTE_AFTER  seconds; when set, an execution of the active part program starts that long
'                         after a handler is added to ApplicationEvents while it had none
'   PCDLRN_EXECUTE_STEP   milliseconds each executed command takes (default 100)

Namespace PCDLRN

    ''' <summary>
    ''' The running application. Every instance shows the same one: the same part program, events and
    ''' visibility.
    ''' </summary>
    <ProgId("PCDLRN.Application"), Guid("25F8C913-351E-4663-A5E7-54B20D48660E")>
    Public Class Application

        ''' <summary>
        ''' The part program in the file PCDLRN_PARTPROGRAM names, read again when the name or the
        ''' file's time changes; Nothing when the variable is unset or the file is missing.
        ''' </summary>
        Public ReadOnly Property ActivePartProgram As PartProgram
            Get
                Return Host.ActivePartProgram()
            End Get
        End Property

        Public ReadOnly Property ApplicationEvents As ApplicationObjectEvents
            Get
                Return Host.Events
            End Get
        End Property

        ''' <summary>Kept for the caller; there is no window to show.</summary>
        Public Property Visible As Boolean
            Get
                Return Host.Visible
            End Get
            Set(value As Boolean)
                Host.Visible = value
            End Set
        End Property

        ''' <summary>The stand-in is always ready: True at once.</summary>
        Public Function WaitUntilReady(timeOut As Integer) As Boolean
            Return True
        End Function

    End Class

    Public Delegate Sub OnStartExecutionEventHandler(PartProg As PartProgram)
    Public Delegate Sub OnObjectExecutedEventHandler(PartProg As PartProgram, Command As Command)
    Public Delegate Sub OnEndExecutionEventHandler(PartProg As PartProgram, TerminationType As Integer)

    ''' <summary>
    ''' Events of an execution, raised on the execution's own thread: OnStartExecution, then
    ''' OnObjectExecuted for each command run, then OnEndExecution with TerminationType 1 (ended
    ''' normally). Adding a handler while there is none starts an execution when
    ''' PCDLRN_EXECUTE_AFTER is set.
    ''' </summary>
    Public Class ApplicationObjectEvents

        Private ReadOnly gate As New Object
        Private startHandlers As OnStartExecutionEventHandler
        Private executedHandlers As OnObjectExecutedEventHandler
        Private endHandlers As OnEndExecutionEventHandler

        Friend Sub New()
        End Sub

        Public Custom Event OnStartExecution As OnStartExecutionEventHandler
            AddHandler(value As OnStartExecutionEventHandler)
                SyncLock gate
                    Dim first As Boolean = Not HasHandlers()
                    startHandlers = CType([Delegate].Combine(startHandlers, value), OnStartExecutionEventHandler)
                    If first Then Host.ScheduleExecution()
                End SyncLock
            End AddHandler
            RemoveHandler(value As OnStartExecutionEventHandler)
                SyncLock gate
                    startHandlers = CType([Delegate].Remove(startHandlers, value), OnStartExecutionEventHandler)
                End SyncLock
            End RemoveHandler
            RaiseEvent(PartProg As PartProgram)
                Dim handlers As OnStartExecutionEventHandler
                SyncLock gate
                    handlers = startHandlers
                End SyncLock
                If handlers IsNot Nothing Then handlers(PartProg)
            End RaiseEvent
        End Event

        Public Custom Event OnObjectExecuted As OnObjectExecutedEventHandler
            AddHandler(value As OnObjectExecutedEventHandler)
                SyncLock gate
                    Dim first As Boolean = Not HasHandlers()
                    executedHandlers = CType([Delegate].Combine(executedHandlers, value), OnObjectExecutedEventHandler)
                    If first Then Host.ScheduleExecution()
                End SyncLock
            End AddHandler
            RemoveHandler(value As OnObjectExecutedEventHandler)
                SyncLock gate
                    executedHandlers = CType([Delegate].Remove(executedHandlers, value), OnObjectExecutedEventHandler)
                End SyncLock
            End RemoveHandler
            RaiseEvent(PartProg As PartProgram, Command As Command)
                Dim handlers As OnObjectExecutedEventHandler
                SyncLock gate
                    handlers = executedHandlers
                End SyncLock
                If handlers IsNot Nothing Then handlers(PartProg, Command)
            End RaiseEvent
        End Event

        Public Custom Event OnEndExecution As OnEndExecutionEventHandler
            AddHandler(value As OnEndExecutionEventHandler)
                SyncLock gate
                    Dim first As Boolean = Not HasHandlers()
                    endHandlers = CType([Delegate].Combine(endHandlers, value), OnEndExecutionEventHandler)
                    If first Then Host.ScheduleExecution()
                End SyncLock
            End AddHandler
            RemoveHandler(value As OnEndExecutionEventHandler)
                SyncLock gate
                    endHandlers = CType([Delegate].Remove(endHandlers, value), OnEndExecutionEventHandler)
                End SyncLock
            End RemoveHandler
            RaiseEvent(PartProg As PartProgram, TerminationType As Integer)
                Dim handlers As OnEndExecutionEventHandler
                SyncLock gate
                    handlers = endHandlers
                End SyncLock
                If handlers IsNot Nothing Then handlers(PartProg, TerminationType)
            End RaiseEvent
        End Event

        Private Function HasHandlers() As Boolean
            Return startHandlers IsNot Nothing OrElse executedHandlers IsNot Nothing OrElse endHandlers IsNot Nothing
        End Function

        ' A handler's exception goes to standard error and the execution goes on, as a COM event
        ' source does not stop for a failing sink.

        Friend Sub RaiseStart(part As PartProgram)
            Try
                RaiseEvent OnStartExecution(part)
            Catch ex As Exception
                Console.Error.WriteLine("PCDLRN stand-in: OnStartExecution handler failed: " & ex.ToString())
            End Try
        End Sub

        Friend Sub RaiseObjectExecuted(part As PartProgram, cmd As Command)
            Try
                RaiseEvent OnObjectExecuted(part, cmd)
            Catch ex As Exception
                Console.Error.WriteLine("PCDLRN stand-in: OnObjectExecuted handler failed: " & ex.ToString())
            End Try
        End Sub

        Friend Sub RaiseEnd(part As PartProgram, terminationType As Integer)
            Try
                RaiseEvent OnEndExecution(part, terminationType)
            Catch ex As Exception
                Console.Error.WriteLine("PCDLRN stand-in: OnEndExecution handler failed: " & ex.ToString())
            End Try
        End Sub

    End Class

    ''' <summary>The state of the one running application, shared by all Application objects.</summary>
    Friend NotInheritable Class Host

        Friend Shared ReadOnly Events As New ApplicationObjectEvents
        Friend Shared Property Visible As Boolean = True

        Private Shared ReadOnly gate As New Object
        Private Shared loaded As PartProgram
        Private Shared loadedPath As String
        Private Shared loadedTime As Date
        Private Shared executionPending As Boolean

        Friend Shared Function ActivePartProgram() As PartProgram
            Dim name As String = Environment.GetEnvironmentVariable("PCDLRN_PARTPROGRAM")
            If String.IsNullOrWhiteSpace(name) Then Return Nothing
            Dim fullPath As String = Path.GetFullPath(name)
            If Not File.Exists(fullPath) Then Return Nothing
            Dim time As Date = File.GetLastWriteTimeUtc(fullPath)
            SyncLock gate
                If loaded Is Nothing OrElse loadedPath <> fullPath OrElse loadedTime <> time Then
                    loaded = PartProgramFile.Read(fullPath)
                    loadedPath = fullPath
                    loadedTime = time
                End If
                Return loaded
            End SyncLock
        End Function

        ''' <summary>
        ''' With PCDLRN_EXECUTE_AFTER set and no execution waiting, starts a thread that waits that many
        ''' seconds and then executes the active part program (when one is open).
        ''' </summary>
        Friend Shared Sub ScheduleExecution()
            Dim after As String = Environment.GetEnvironmentVariable("PCDLRN_EXECUTE_AFTER")
            If String.IsNullOrWhiteSpace(after) Then Return
            Dim seconds As Double = Double.Parse(after, NumberStyles.Float, CultureInfo.InvariantCulture)
            SyncLock gate
                If executionPending Then Return
                executionPending = True
            End SyncLock
            Dim worker As New Thread(Sub()
                                         Thread.Sleep(TimeSpan.FromSeconds(Math.Max(seconds, 0)))
                                         Try
                                             Dim part As PartProgram = ActivePartProgram()
                                             If part IsNot Nothing Then Execute(part)
                                         Finally
                                             SyncLock gate
                                                 executionPending = False
                                             End SyncLock
                                         End Try
                                     End Sub) With {.IsBackground = True, .Name = "PCDLRN execution"}
            worker.Start()
        End Sub

        ''' <summary>
        ''' Runs the part program: OnStartExecution, then each marked, not skipped command run in
        ''' execution order (recorded in ExecutedCommands, then OnObjectExecuted), then OnEndExecution
        ''' with TerminationType 1.
        ''' </summary>
        Friend Shared Sub Execute(part As PartProgram)
            Dim stepText As String = Environment.GetEnvironmentVariable("PCDLRN_EXECUTE_STEP")
            Dim stepMs As Integer = If(String.IsNullOrWhiteSpace(stepText), 100, Integer.Parse(stepText, NumberStyles.Integer, CultureInfo.InvariantCulture))
            Dim executed As ExecutedCommands = part.StartExecution()

            Events.RaiseStart(part)
            For Each run As Command In ExecutionOrder(part.CommandList)
                If Not run.Marked OrElse run.Skipped Then Continue For
                If stepMs > 0 Then Thread.Sleep(stepMs)
                executed.Add(run)
                Events.RaiseObjectExecuted(part, run)
            Next
            Events.RaiseEnd(part, 1)
        End Sub

        ''' <summary>
        ''' The command runs in the order they execute. Between a LOOP_START and its LOOP_END the body
        ''' runs pass by pass: pass n runs the n-th run of each body command that has one, for as many
        ''' passes as the body command with the most runs has. Every other command runs all its runs
        ''' one after the other.
        ''' </summary>
        Private Shared Function ExecutionOrder(list As List(Of Command)) As List(Of Command)
            Dim order As New List(Of Command)
            Dim i As Integer = 0
            While i < list.Count
                Dim cmd As Command = list(i)
                If cmd.Type <> OBTYPE.LOOP_START Then
                    For n As Integer = 1 To cmd.Count
                        order.Add(cmd.Item(n))
                    Next
                    i += 1
                    Continue While
                End If

                ' Find the matching LOOP_END (nested loops counted); without one the body runs to the end.
                Dim depth As Integer = 0
                Dim j As Integer = i + 1
                While j < list.Count
                    If list(j).Type = OBTYPE.LOOP_START Then depth += 1
                    If list(j).Type = OBTYPE.LOOP_END Then
                        If depth = 0 Then Exit While
                        depth -= 1
                    End If
                    j += 1
                End While

                Dim body As List(Of Command) = list.GetRange(i + 1, j - i - 1)
                Dim passes As Integer = If(body.Count = 0, 1, body.Max(Function(c) c.Count))
                order.Add(cmd)
                For pass As Integer = 1 To passes
                    For Each bodyCmd As Command In body
                        If pass <= bodyCmd.Count Then order.Add(bodyCmd.Item(pass))
                    Next
                Next
                If j < list.Count Then order.Add(list(j))
                i = j + 1
            End While
            Return order
        End Function

    End Class

End Namespace
