' Rebuilds the characteristic list from the active part program's commands and compares it with
' the list held before the rebuild. The original CharacteristicsEx is copied first, then
' CharacteristicsEx is reset and ReadPcdCommand runs on each command. The result is taken from
' AllDimensions(0). Entries whose UniqueID was not in the copy are marked skipped, and every entry
' has its loop suffixes removed.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml
Imports VelviLin.Mdl_Declarations
Imports VelviLin.Mdl_Extensions
Imports VelviLin.Mdl_Functions
Imports VelviLin.Mdl_Language
Imports VelviLin.Mdl_PcdCommands
Imports VelviLin.Mdl_PcdCommandsEx
Imports VelviLin.Mdl_ValidationMain

Module Mdl_PcdCommandsExLoop

    Public Function CloseInLoopCommands(tssl As ToolStripStatusLabel) As BindingList(Of Characteristic)
        ' The copy is taken before CharacteristicsEx is replaced below. It serves as the reference
        ' set for the UniqueID check and as the fallback return value.
        Dim chars As List(Of Characteristic) = _
            CharacteristicsEx.ToList

        Try
            If Not Pcd.App Is Nothing Then
                Pcd.Part = Pcd.App.ActivePartProgram
                If Not Pcd.Part Is Nothing Then
                    Pcd.Cmds = Pcd.Part.Commands
                    If Not Pcd.Cmds Is Nothing Then

                        If AppSettings.Advanced.ShowProgress Then
                        Else
                            UpdateStatusLabel(LangString("Status_GetCloseInLoopDimensions", False), tssl, False)
                        End If
                        CharacteristicsEx = New BindingList(Of Characteristic)

                        ' Commands are read by index from 1 through Count inclusive.
                        For i As Integer = 1 To Pcd.Cmds.Count
                            ReadPcdCommand(Pcd.Cmds.Item(i), False, 0, False)
                        Next

                        Dim allChars As List(Of Characteristic) = _
                            AllDimensions(0).Characteristics.ToList
                        For Each c As Characteristic In allChars
                            ' An entry with no UniqueID match in the earlier copy gets Skipped set
                            ' and Quantity set to 4. RemoveLoop runs for matched and unmatched
                            ' entries alike.
                            If Not chars.Any(Function(x) x.UniqueID.Equals(c.UniqueID)) Then
                                c.Skipped = True
                                c.Quantity = 4
                            End If
                            RemoveLoop(c)
                        Next

                        Return New BindingList(Of Characteristic)(allChars)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "CloseInLoopCommands", MessageBoxIcon.Error)
        End Try

        ' This is reached when the app, part or commands are Nothing, or after an exception has
        ' been reported.
        Return New BindingList(Of Characteristic)(chars)

    End Function

    Private Function RemoveLoop(ByRef c As Characteristic) As Characteristic
        Try
            ' The ID decides for all three fields. For example, "DIM1(*)[3]" becomes "DIM1", while
            ' an ID not ending in "]" leaves FullID and DisplayID unchanged.
            If c.ID.EndsWith("]") Then
                c.ID = System.Text.RegularExpressions.Regex.Replace(c.ID, "\([*]\)|\[[^\s\]]*\]", "")
                c.FullID = System.Text.RegularExpressions.Regex.Replace(c.FullID, "\([*]\)|\[[^\s\]]*\]", "")
                c.DisplayID = System.Text.RegularExpressions.Regex.Replace(c.DisplayID, "\([*]\)|\[[^\s\]]*\]", "")
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "RemoveLoop", MessageBoxIcon.Error)
        End Try
        Return c
    End Function

End Module
