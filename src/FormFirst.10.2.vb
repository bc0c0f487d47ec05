' Fills the form's home view from the currently indexed dimension set (myDimensions(ListIndex)):
' part header boxes, a characteristics grid, a property grid for one characteristic, and the
' traffic-light totals. The selected result type is a number whose decimal digits each name a
' quantity, and those digits decide which characteristics are checked or listed and which
' traffic-light picture boxes get a raised border. FillData runs the fill on the UI thread, and
' ClearHome empties the same controls. The grid-building routines index rows from zero, so
' DgvCharacteristics must be empty before they run.
Imports System.Threading
Imports Engine
Imports Newtonsoft.Json
Imports Text = System.Text
Imports VelviLin.Result

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "Fill Components"

    Private Sub ClearHome()
        Try
            CbFileName.Items.Clear()
            CbFileName.Text = ""
            CbFileName.DropDownStyle = ComboBoxStyle.Simple

            For Each txt As TextBox In TlpHome.Controls.Cast(Of Object).Where(Function(t) TypeOf t Is TextBox).Select(Function(t) t)
                txt.Text = ""
            Next
            LblTotal.Visible = False
            PanAmpel.Visible = False
            PbOpenFile.Visible = False
            PbOpenFolder.Visible = False
            LblCharacteristics.Visible = False
            LblCharacteristicValues.Visible = False

            ' The handler is detached while the header grid is cleared so Dgv_RowsRemoved does not
            ' run for the removed rows; it is reattached afterwards.
            RemoveHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved
            DgvHeader.Rows.Clear()
            DgvCharacteristics.Rows.Clear()
            DgvCharacteristicProperties.Rows.Clear()

            LblCharacteristics.Visible = True
            LblCharacteristicValues.Visible = True
            AddHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved

            Thread.Sleep(100)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a dimension set exists and its current entry has at least one
    ''' characteristic; it returns False when either check fails or an exception is caught.
    ''' DimResult is reset first so the traffic-light counters start from zero.
    ''' </summary>
    Private Function FillData() As Boolean
        Try
            DimResult = New ClsResults

            If myDimensions IsNot Nothing Then
                If myDimensions(ListIndex).ca.Count > 0 Then
                    ' Invoke is synchronous, so the grids are filled before True is returned,
                    ' whichever thread called this.
                    If Me.InvokeRequired Then
                        Me.Invoke(Sub()
                                      GetDimData()

                                      ' CreateCharDgv writes to Rows(i) for the row it has just
                                      ' added, so the grid must start empty.
                                      DgvCharacteristics.Rows.Clear()

                                      FillCharacteristicsData()
                                  End Sub)
                    Else
                        GetDimData()
                        DgvCharacteristics.Rows.Clear()
                        FillCharacteristicsData()
                    End If

                    Return True
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

        Return False
    End Function
#End Region

#Region "Characteristics"
    Private Sub FillCharacteristicsData()
        Try
            TbPartDescription.Text = myDimensions(ListIndex).DPartDescript
            TbPartAmendmentStatus.Text = myDimensions(ListIndex).DPartAmendment
            TbPartNumber.Text = myDimensions(ListIndex).DPartNumber


            ' The result type comes from the start parameters. Its digits become the quantity
            ' filter, for example 13 gives {"1","3"}.
            Dim selectedResult As Integer = GetSelectedResult(StartArgs.StartParameter("ResultType"))
            Dim srl As List(Of String) = SelectedResultList(selectedResult)

            GetDisplayId()
            ' With AlwaysAllCharacteristics, every characteristic gets a row and the filter only
            ' sets the check box. Otherwise, only the matching characteristics are listed.
            If AppSettings.General.AlwaysAllCharacteristics Then
                CreateCharDgv(selectedResult, srl)
            Else
                CreateCharDgvDependsQuantity(selectedResult, srl, True)
            End If

            'Labeling Us Border depends on selected Quantity
            For Each pb As PictureBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                ' Each traffic-light picture box carries its quantity digit in Tag, so boxes named
                ' by the filter get the raised border.
                If srl.Contains(pb.Tag.ToString) Then
                    pb.BorderStyle = BorderStyle.Fixed3D
                Else
                    pb.BorderStyle = BorderStyle.None
                End If
            Next

            RecolorAmpelBorder()

            TbRed.Text = DimResult.Bad.ToString
            TbYellow.Text = DimResult.Crit.ToString
            TbGreen.Text = DimResult.Ok.ToString
            TbInvalid.Text = DimResult.Inv.ToString
            ' All is recomputed here as the sum of the four counters rather than counted on its
            ' own.
            DimResult.All = DimResult.Bad + DimResult.Crit + DimResult.Ok + DimResult.Inv
            TbAll.Text = DimResult.All.ToString

            LblTotal.Visible = True
            PanAmpel.Visible = True

            FillHeaderTraces(DgvHeader)

            PrepareDgvChar(DgvCharacteristicProperties)

            If DgvCharacteristics.RowCount > 0 Then
                ' Cell 4 holds the zero-based dimension index (DimNumber - 1), so the first row's
                ' properties are shown. With no rows, the value column is blanked instead.
                Dim index As Integer = DgvCharacteristics.Rows(0).Cells(4).Value
                DgvCharValuesFill(DgvCharacteristicProperties, index)
            Else
                With DgvCharacteristicProperties
                    For i As Integer = 0 To .RowCount - 1
                        .Rows(i).Cells(1).Value = ""
                    Next
                End With
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            ResetAmpel()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the function name as its return variable. -1 yields {"-1"}, 0 yields {"0"}, and any
    ''' other value is split into its decimal digits, so 132 yields {"1","3","2"}. On an exception,
    ''' the list built so far is returned.
    ''' </summary>
    Private Function SelectedResultList(selResult As Integer) As List(Of String)
        SelectedResultList = New List(Of String)

        Try
            Select Case selResult
                Case -1
                    SelectedResultList.Add(selResult.ToString)
                Case Else
                    SelectedResultList = selResult.ToString.ToCharArray.Select(Function(x) x.ToString).ToList
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Reapplies the quantity filter after the selection changes. When rbIdChanged is True, the
    ''' Display IDs in column 3 are rewritten as well.
    ''' </summary>
    Private Sub FillCharsDependsQuantity(Optional rbIdChanged As Boolean = False)
        Try
            If myDimensions IsNot Nothing Then
                Dim dgv As DataGridView = DgvCharacteristics
                Dim selectedResult As Integer = SelectedQuantity()
                Dim srl As List(Of String) = SelectedResultList(selectedResult)

                If AppSettings.General.AlwaysAllCharacteristics Then
                    ' The grid is updated in place only when its row count still equals the number
                    ' of characteristics. Otherwise it is cleared and rebuilt, which is required
                    ' because CreateCharDgv indexes rows from zero.
                    If dgv.RowCount = myDimensions(ListIndex).ca.Count Then
                        dgv.SuspendLayout()
                        Dim caL As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList

                        For i As Integer = 0 To caL.Count - 1
                            If rbIdChanged Then dgv.Rows(i).Cells(3).Value = caL(i).DisplayID
                            ' -1 unchecks every row, 0 checks every row, and any other value
                            ' checks the rows whose quantity is one of its digits. The check state
                            ' is copied back to Selected so the model matches the grid.
                            Select Case selectedResult
                                Case -1
                                    dgv.Rows(i).Cells(2).Value = False
                                Case 0
                                    dgv.Rows(i).Cells(2).Value = True
                                Case Else
                                    dgv.Rows(i).Cells(2).Value = srl.Contains(caL(i).Quantity.ToString)
                            End Select
                            caL(i).Selected = dgv.Rows(i).Cells(2).Value
                        Next
                        dgv.ResumeLayout()
                    Else
                        dgv.Rows.Clear()
                        CreateCharDgv(selectedResult, srl)
                    End If
                Else
                    ' determineQuantity is False here, so the Quantity values already stored on
                    ' the characteristics are reused rather than recomputed.
                    CreateCharDgvDependsQuantity(selectedResult, srl, False)
                End If

                If dgv.RowCount > 0 Then
                    ' Moves the current cell to the first row and shows that characteristic's
                    ' properties, keeping the property grid in step with the new list.
                    dgv.CurrentCell = dgv.Rows(0).Cells(0)
                    Dim index As Integer = CInt(dgv.Rows(0).Cells(4).Value)
                    DgvCharValuesFill(DgvCharacteristicProperties, index)
                Else
                    With DgvCharacteristicProperties
                        For i As Integer = 0 To .RowCount - 1
                            .Rows(i).Cells(1).Value = ""
                        Next
                    End With
                End If

                For Each pb As PictureBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                    If srl.Contains(pb.Tag.ToString) Then
                        pb.BorderStyle = BorderStyle.Fixed3D
                    Else
                        pb.BorderStyle = BorderStyle.None
                    End If
                Next
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per characteristic. Column 0 holds a one-based running number, column 3 the
    ''' Display ID, column 4 the zero-based dimension index, column 2 the check box, and column 1 a
    ''' color by quantity.
    ''' </summary>
    Private Sub CreateCharDgv(selectedResult As Integer, srl As List(Of String))
        Try
            Dim cBlocks As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList
            ' When OutputTPAxisOnly is set, the list passes through RemoveTruePosAxis, so the row
            ' count can differ from ca.Count.
            If AppSettings.General.OutputTPAxisOnly = True Then cBlocks = RemoveTruePosAxis(cBlocks)

            With DgvCharacteristics
                .SuspendLayout()
                For i As Integer = 0 To cBlocks.Count - 1
                    .Rows.Add()
                    .Rows(i).Cells(0).Value = i + 1
                    .Rows(i).Cells(3).Value = cBlocks(i).DisplayID
                    .Rows(i).Cells(4).Value = cBlocks(i).DimNumber - 1

                    ' The quantity is determined before the check box and color are set, since
                    ' both read it. Val turns a non-numeric ActionLimit setting into 0.
                    GetQuantity(cBlocks(i).DimNumber - 1, Val(AppSettings.General.ActionLimit))

                    Dim chk As DataGridViewCell = .Rows(i).Cells(2)
                    Select Case selectedResult
                        Case -1
                            chk.Value = False
                        Case 0
                            chk.Value = True
                        Case Else
                            chk.Value = srl.Contains(cBlocks(i).Quantity.ToString)
                    End Select
                    cBlocks(i).Selected = chk.Value

                    'Color Characteristics depends on Quantity
                    Dim cel As DataGridViewCell = .Rows(i).Cells(1)
                    cel.Style.BackColor = CellColor(cBlocks(i))
                Next
                .ResumeLayout()
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid with only the characteristics that pass the filter and passes each of them
    ''' to FillChars. Characteristics left out are marked as not selected, so Selected reflects the
    ''' filter in both cases.
    ''' </summary>
    Private Sub CreateCharDgvDependsQuantity(selectedResult As Integer, srl As List(Of String), determineQuantity As Boolean)
        Try
            DgvCharacteristics.Rows.Clear()

            Dim chList As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList
            If AppSettings.General.OutputTPAxisOnly = True Then chList = RemoveTruePosAxis(chList)

            For i As Integer = 0 To chList.Count - 1
                If determineQuantity Then
                    GetQuantity(chList(i).DimNumber - 1, Val(AppSettings.General.ActionLimit))

                End If
                Select Case selectedResult
                    ' 0 lists everything. Any other value, including -1, lists a characteristic
                    ' only when its quantity text is one of the filter strings.
                    Case 0
                        FillChars(chList(i))
                        chList(i).Selected = True
                    Case Else
                        If srl.Contains(chList(i).Quantity.ToString) Then
                            FillChars(chList(i))
                            chList(i).Selected = True
                        Else
                            chList(i).Selected = False
                        End If
                End Select
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region


End Class
