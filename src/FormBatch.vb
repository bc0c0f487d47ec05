Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The batch window (settings page, BtBatch). A batch is a command file that starts this program
''' with start parameters, for example from a PC-DMIS routine; its presettings are the start
''' parameters of ClsStartParameter, one row each (key, value). The window fills them from the
''' parameters of the current run, imports them from a batch file (ImpBatch) and saves them as a
''' batch file (SaveBatch).
''' </summary>
Public Class FormBatch

    ''' <summary>
    ''' Batch files are offered in this folder under the working folder.
    ''' </summary>
    Private ReadOnly Property BatchFolder As String
        Get
            Return Path.Combine(WorkingPath, "Batch")
        End Get
    End Property

    Private Sub FormBatch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Text = FormTitle(False)
            PbImportBatch.Image = My.Resources.ImpBatch
            PbSaveBatch.Image = My.Resources.SaveBatch
            ToolTipBatch.SetToolTip(PbImportBatch, LangString("ToolTip2_ImportBatch"))
            ToolTipBatch.SetToolTip(PbSaveBatch, LangString("ToolTip2_SaveBatch"))

            FillPresettings(AppStartParameter)
            RecolorThemes(SplitContBatch.Panel2)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(FormBatch_Load), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One row per start parameter (all properties of ClsStartParameter but Use) with the value of
    ''' sp. Values that mean "not given" (Nothing, False, the Null import/export/filter, -1) show
    ''' as empty cells.
    ''' </summary>
    Private Sub FillPresettings(sp As ClsStartParameter)
        DgvBatch.Rows.Clear()
        For Each prop In GetType(ClsStartParameter).GetProperties()
            If prop.Name = NameOf(ClsStartParameter.Use) Then Continue For
            Dim value As Object = If(sp Is Nothing, Nothing, prop.GetValue(sp))
            Dim text As String = value?.ToString
            If TypeOf value Is Boolean AndAlso Not CBool(value) Then text = Nothing
            If TypeOf value Is Integer AndAlso CInt(value) = -1 Then text = Nothing
            ' The filter is read back only as a number.
            If TypeOf value Is FilterType Then text = CInt(value).ToString
            If value IsNot Nothing AndAlso value.GetType.IsEnum AndAlso CInt(value) = 0 Then text = Nothing
            DgvBatch.Rows.Add(prop.Name, text)
        Next
        DgvBatch.ClearSelection()
    End Sub

    ''' <summary>
    ''' The command line of the presettings: the program in quotes, then Key:Value for each filled
    ''' row, or the bare key for a switch (True). Arguments with spaces are quoted.
    ''' </summary>
    Private Function CommandLine() As String
        Dim args As New List(Of String) From {$"""{Application.ExecutablePath}"""}
        For Each row As DataGridViewRow In DgvBatch.Rows
            Dim key As String = row.Cells(0).Value?.ToString
            Dim value As String = row.Cells(1).Value?.ToString?.Trim
            If String.IsNullOrEmpty(key) OrElse String.IsNullOrEmpty(value) Then Continue For
            Dim arg As String = If(value.Equals("True", StringComparison.OrdinalIgnoreCase), key, $"{key}:{value}")
            args.Add(If(arg.Contains(" "), $"""{arg}""", arg))
        Next
        Return String.Join(" ", args)
    End Function

    ''' <summary>
    ''' Saves the presettings as a batch file; the dialog opens in the batch folder. The file first
    ''' changes to the program folder, where the program looks for its licence file.
    ''' </summary>
    Private Sub PbSaveBatch_Click(sender As Object, e As EventArgs) Handles PbSaveBatch.Click
        Try
            DgvBatch.EndEdit()
            Directory.CreateDirectory(BatchFolder)
            Using sfd As New SaveFileDialog With {
                .Filter = "Batch files (*.bat)|*.bat",
                .InitialDirectory = BatchFolder,
                .FileName = "VelviLin.bat"}
                If sfd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                File.WriteAllLines(sfd.FileName, {"@echo off", $"cd /d ""{Application.StartupPath}""", CommandLine()})
                UpdateStatusLabel($"{LangString("Status_FileSaved")} <{sfd.FileName}>", StatusBatch, False)
            End Using
        Catch ex As Exception
            UpdateStatusLabel(LangString("Status_BatchCantCreated"), StatusBatch, True)
            WriteErrorMessage(ex, False, NameOf(PbSaveBatch_Click), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the presettings of a batch file: the line that starts this program is split into its
    ''' arguments (quotes kept together), and each Key:Value or bare Key fills the row of that key.
    ''' Rows the file does not name are emptied.
    ''' </summary>
    Private Sub PbImportBatch_Click(sender As Object, e As EventArgs) Handles PbImportBatch.Click
        Try
            Using ofd As New OpenFileDialog With {
                .Title = LangString("Msg_SelectImport"),
                .Filter = "Batch files (*.bat;*.cmd)|*.bat;*.cmd",
                .InitialDirectory = If(Directory.Exists(BatchFolder), BatchFolder, WorkingPath)}
                If ofd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

                Dim exe As String = Path.GetFileName(Application.ExecutablePath)
                Dim line As String = File.ReadAllLines(ofd.FileName).
                    FirstOrDefault(Function(l) l.IndexOf(exe, StringComparison.OrdinalIgnoreCase) > -1)
                If line Is Nothing Then
                    UpdateStatusLabel($"{LangString("Status_FileImportError")} <{ofd.FileName}>", StatusBatch, True)
                    Exit Sub
                End If

                Dim args = Regex.Matches(line, "(""[^""]*""|\S+)").Cast(Of Match).
                    Select(Function(m) m.Value.Trim(""""c)).ToList
                Dim start As Integer = args.FindIndex(Function(a) a.EndsWith(exe, StringComparison.OrdinalIgnoreCase))
                Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each arg In args.Skip(start + 1)
                    Dim colon As Integer = arg.IndexOf(":"c)
                    Dim key As String = If(colon > -1, arg.Substring(0, colon), arg)
                    values(key) = If(colon > -1, arg.Substring(colon + 1), "True")
                Next

                For Each row As DataGridViewRow In DgvBatch.Rows
                    Dim value As String = Nothing
                    values.TryGetValue(row.Cells(0).Value?.ToString, value)
                    row.Cells(1).Value = value
                Next
                UpdateStatusLabel($"{LangString("Status_FileImported")} <{ofd.FileName}>", StatusBatch, False)
            End Using
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(PbImportBatch_Click), MessageBoxIcon.Error)
        End Try
    End Sub

End Class
