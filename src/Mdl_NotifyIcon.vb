Module Mdl_NotifyIcon

    ''' <summary>
    ''' The one form that every registered tray icon controls; a later call to NotifyHandler
    ''' replaces it for all icons.
    ''' </summary>
    Private frm As Form

    ''' <summary>
    ''' Shared dark-theme menu font, created once and reused by every menu.
    ''' </summary>
    Private ReadOnly menuFont As New Font("Open Sans", 9, FontStyle.Regular)

    Public Sub NotifyHandler(nf As NotifyIcon)
        ' The icon's Tag must already hold the form, and this must run before any mouse press,
        ' because the handlers read frm without checking it.
        frm = nf.Tag
        AddHandler nf.MouseDown, AddressOf NotifyIcon_MouseDown
    End Sub

    ''' <summary>
    ''' Runs on every mouse press, so the menu is built anew each time and its first label follows
    ''' the window's current state.
    ''' </summary>
    Private Sub NotifyIcon_MouseDown(sender As Object, e As MouseEventArgs)
        Try
            Dim myNotifyIcon As NotifyIcon = DirectCast(sender, NotifyIcon)
            Dim cms As New ContextMenuStrip With {.Padding = New Padding(0), .Margin = New Padding(0), .ShowCheckMargin = False, .AutoSize = True}
            Dim txt As String = Nothing
            ' A maximized window is offered Restore; normal or minimized windows are offered
            ' Maximize.
            If frm.WindowState = FormWindowState.Maximized Then
                txt = LangString("Context_Restore", False)
            Else
                txt = LangString("Context_Maximize", False)
            End If
            cms.Items.AddRange(New ToolStripItem() {New ToolStripMenuItem(txt), New ToolStripMenuItem(LangString("Context_Close", False))})
            For Each item As ToolStripMenuItem In cms.Items
                ' Only the dark theme gets custom colours, font and hover handlers; the light
                ' theme keeps the default look.
                If AppSettings.General.ThemeLight = False Then
                    item.ForeColor = Color.White
                    item.BackColor = Color.FromArgb(19, 46, 53)
                    item.Font = menuFont
                    AddHandler item.MouseEnter, AddressOf Item_MouseEnter
                    AddHandler item.MouseLeave, AddressOf Item_MouseLeave
                End If
                AddHandler item.Click, AddressOf MenuChoice
            Next

            ' Replaces whatever menu the icon held, so the new items show on this click.
            Dim oldCms As ContextMenuStrip = myNotifyIcon.ContextMenuStrip
            myNotifyIcon.ContextMenuStrip = cms
            If oldCms IsNot Nothing Then oldCms.Dispose()

        Catch ex As Exception
            WriteErrorMessage(ex, True, "NotifyIcon_MouseDown", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the chosen action by comparing the item's text with the same language strings used to
    ''' build the menu.
    ''' </summary>
    Private Sub MenuChoice(sender As Object, e As EventArgs)
        Try
            Dim tsm As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If tsm.Text.Equals(LangString("Context_Maximize", False)) Then
                frm.WindowState = FormWindowState.Maximized
                ' A hidden window is shown after its state is set.
                If Not frm.Visible Then
                    frm.Visible = True
                End If
            ElseIf tsm.Text.Equals(LangString("Context_Restore", False)) Then
                frm.WindowState = FormWindowState.Normal
                If Not frm.Visible Then
                    frm.Visible = True
                End If
            ElseIf tsm.Text.Equals(LangString("Context_Close", False)) Then
                Application.Exit()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "MenuChoice", MessageBoxIcon.Hand)
        End Try
    End Sub

End Module
