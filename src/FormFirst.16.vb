Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The value of the last DrawLines call, read by Line_Paint.
    ''' </summary>
    Private separateLines As Boolean

    ''' <summary>
    ''' The picture boxes named Line* mark the categories of the pages (their red colour only shows
    ''' them in the designer). With separate they are drawn as a thin line across their cell in the
    ''' accent colour, otherwise they stay empty. They are transparent, so they take the colours of
    ''' the page when the theme changes; RecolorThemes leaves picture boxes alone.
    ''' </summary>
    Private Sub DrawLines(separate As Boolean)
        Try
            separateLines = separate
            For Each line As PictureBox In GetAllControlsOfType(Of PictureBox)(Me)
                If Not line.Name.StartsWith("Line") Then Continue For
                line.BackColor = Color.Transparent
                RemoveHandler line.Paint, AddressOf Line_Paint
                AddHandler line.Paint, AddressOf Line_Paint
                line.Invalidate()
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(DrawLines), MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Line_Paint(sender As Object, e As PaintEventArgs)
        If Not separateLines Then Exit Sub
        Dim line As PictureBox = DirectCast(sender, PictureBox)
        Dim y As Integer = line.Height \ 2
        Using pen As New Pen(Color.FromArgb(0, 151, 186), 1)
            e.Graphics.DrawLine(pen, 0, y, line.Width, y)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the application settings with the window's normal size and position to
    ''' Settings_VelviLin.json and saves My.Settings, so that both are there at the next start
    ''' (the language change restarts the program right after this call).
    ''' </summary>
    Private Sub SaveSettingsBeforeClose()
        Try
            If AppSettings IsNot Nothing Then
                ' A maximized or minimized window keeps its normal bounds in RestoreBounds.
                Dim bounds As Rectangle = If(WindowState = FormWindowState.Normal, Me.Bounds, RestoreBounds)
                AppSettings.General.AppWindow = New Window With {
                    .Width = bounds.Width,
                    .Height = bounds.Height,
                    .LocX = bounds.X,
                    .LocY = bounds.Y}

                JsonHandling.WriteJsonFile(SettingsFile, New Root(AppSettings), False)
            End If

            My.Settings.Save()
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SaveSettingsBeforeClose), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closing the window keeps the settings, except after a run driven by start parameters,
    ''' which changes the settings for that run only. The tray icon is removed with the window.
    ''' </summary>
    Private Sub FormFirst_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If AppStartParameter Is Nothing OrElse Not AppStartParameter.Use Then SaveSettingsBeforeClose()
        If trayIcon IsNot Nothing Then trayIcon.Visible = False
    End Sub

    ''' <summary>
    ''' The keys of the window (KeyPreview is on, so they work whatever control has the focus):
    ''' Ctrl+F opens the search window over the characteristics grid while it has rows.
    ''' </summary>
    Private Sub FormFirst_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            If e.Control AndAlso e.KeyCode = Keys.F Then
                e.Handled = True
                e.SuppressKeyPress = True
                If DgvCharacteristics.RowCount > 0 Then
                    If FormSearch.Visible Then
                        FormSearch.Activate()
                    Else
                        FormSearch.Show(Me)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(FormFirst_KeyDown), MessageBoxIcon.Error)
        End Try
    End Sub

End Class
