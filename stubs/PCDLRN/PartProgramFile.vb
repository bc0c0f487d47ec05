' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: reads a part
' program from its text file.
'
' One command a line:  TYPE KEY=VALUE KEY=VALUE ...
'  - TYPE is an OBTYPE name (DIMENSION, FEATURE, PART_HEADER, LOOP_START, COMMENT, ...) or a number.
'  - A VALUE with spaces is written in double quotes; inside them \" is a quote and \\ a backslash.
'  - A KEY may be written several times; GetText(field, n) answers its n-th value.
'  - A line "+ KEY=VALUE ..." is one more run of the command above it (a loop pass): it has the
'    fields of that command, with the keys it names replaced.
'  - Empty lines and lines starting with # are skipped. Keys and type names ignore case.
' A command without UID= has the number of its line as UID.

Namespace PCDLRN

    Friend Module PartProgramFile

        ''' <summary>Reads the part program file at fullPath.</summary>
        Public Function Read(fullPath As String) As PartProgram
            Dim program As New PartProgram(fullPath)
            Dim lines() As String = File.ReadAllLines(fullPath, Encoding.UTF8)
            Dim last As Command = Nothing
            Dim lastRuns As List(Of Command) = Nothing

            For i As Integer = 0 To lines.Length - 1
                Dim lineNo As Integer = i + 1
                Dim text As String = lines(i).Trim()
                If text = "" OrElse text.StartsWith("#") Then Continue For

                Dim tokens As List(Of KeyValuePair(Of String, String)) = Split(text, fullPath, lineNo)
                Dim kind As String = tokens(0).Key
                If tokens(0).Value IsNot Nothing Then Throw Bad(fullPath, lineNo, "a line starts with the command type, not with " & kind & "=")

                Dim fields As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                Dim given As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                For Each token As KeyValuePair(Of String, String) In tokens.Skip(1)
                    If token.Value Is Nothing Then Throw Bad(fullPath, lineNo, "'" & token.Key & "' has no =VALUE")
                    If Not given.ContainsKey(token.Key) Then given(token.Key) = New List(Of String)
                    given(token.Key).Add(token.Value)
                Next

                If kind = "+" Then
                    If last Is Nothing Then Throw Bad(fullPath, lineNo, "a '+' line needs a command above it")
                    For Each key As String In last.FieldKeys
                        fields(key) = New List(Of String)(last.Values(key))
                    Next
                    For Each pair As KeyValuePair(Of String, List(Of String)) In given
                        fields(pair.Key) = pair.Value
                    Next
                    Dim run As New Command(program, last.Type, fields, lastRuns)
                    run.Position = last.Position
                    Continue For
                End If

                Dim type As OBTYPE
                If Not [Enum].TryParse(kind, True, type) Then Throw Bad(fullPath, lineNo, "unknown command type " & kind)
                For Each pair As KeyValuePair(Of String, List(Of String)) In given
                    fields(pair.Key) = pair.Value
                Next
                If Not fields.ContainsKey("UID") Then fields("UID") = New List(Of String) From {lineNo.ToString(CultureInfo.InvariantCulture)}

                lastRuns = New List(Of Command)
                last = New Command(program, type, fields, lastRuns) With {.Position = program.CommandList.Count}
                program.CommandList.Add(last)
            Next
            Return program
        End Function

        ''' <summary>1, TRUE or YES is True; 0, FALSE or NO is False.</summary>
        Public Function ParseFlag(text As String) As Boolean
            Select Case text.Trim().ToUpperInvariant()
                Case "1", "TRUE", "YES"
                    Return True
                Case "0", "FALSE", "NO"
                    Return False
            End Select
            Throw New FormatException("'" & text & "' is not 1 or 0 (TRUE or FALSE).")
        End Function

        ''' <summary>
        ''' Splits a line into KEY=VALUE pairs; a word without = comes back with Value Nothing.
        ''' </summary>
        Private Function Split(text As String, fullPath As String, lineNo As Integer) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Dim i As Integer = 0
            Do
                While i < text.Length AndAlso Char.IsWhiteSpace(text(i))
                    i += 1
                End While
                If i >= text.Length Then Exit Do

                Dim start As Integer = i
                While i < text.Length AndAlso Not Char.IsWhiteSpace(text(i)) AndAlso text(i) <> "="c
                    i += 1
                End While
                Dim key As String = text.Substring(start, i - start)
                If key = "" Then Throw Bad(fullPath, lineNo, "= without a key")
                If i >= text.Length OrElse text(i) <> "="c Then
                    result.Add(New KeyValuePair(Of String, String)(key, Nothing))
                    Continue Do
                End If

                i += 1
                Dim value As New StringBuilder
                If i < text.Length AndAlso text(i) = """"c Then
                    i += 1
                    Dim closed As Boolean = False
                    While i < text.Length
                        Dim c As Char = text(i)
                        If c = "\"c AndAlso i + 1 < text.Length AndAlso (text(i + 1) = """"c OrElse text(i + 1) = "\"c) Then
                            value.Append(text(i + 1))
                            i += 2
                        ElseIf c = """"c Then
                            closed = True
                            i += 1
                            Exit While
                        Else
                            value.Append(c)
                            i += 1
                        End If
                    End While
                    If Not closed Then Throw Bad(fullPath, lineNo, "a quoted value of " & key & " is not closed")
                Else
                    While i < text.Length AndAlso Not Char.IsWhiteSpace(text(i))
                        value.Append(text(i))
                        i += 1
                    End While
                End If
                result.Add(New KeyValuePair(Of String, String)(key, value.ToString()))
            Loop
            Return result
        End Function

        Private Function Bad(fullPath As String, lineNo As Integer, message As String) As Exception
            Return New InvalidDataException($"{fullPath}, line {lineNo}: {message}")
        End Function

    End Module

End Namespace
