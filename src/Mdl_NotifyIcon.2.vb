''' <summary>
''' Builds and handles the tray icon's right-click menu for a single form. NotifyHandler takes the
''' form from the icon's Tag into the module-wide frm and subscribes to the icon's MouseDown. Each
''' mouse down builds a new two-item menu, styled dark unless the light theme is on. MenuChoice then
''' maximizes, restores or exits based on the clicked item's text. Exceptions in both handlers go to
''' WriteErrorMessage.
''' </summary>
Module Mdl_NotifyIcon
    Dim frm As Form
    Dim menuFont As New Font("Open Sans", 9, FontStyle.Regular)
    Public Sub NotifyHandler(nf As NotifyIcon)
        ' Tag must hold a Form. Because frm is shared by the whole module, registering a second
        ' icon redirects every menu to that icon's form.
        frm = nf.Tag
        AddHandler nf.MouseDown, AddressOf NotifyIcon_MouseDown
    End Sub

    Private Sub NotifyIcon_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim nf As NotifyIcon = sender
            ' The menu is rebuilt on every mouse down, so its first label follows the current
            ' window state: a maximized form gets Restore, any other state gets Maximize.
            Dim cmStrip As New ContextMenuStrip With {
                  .Padding = New Padding(0),
                  .Margin = New Padding(0),
                  .ShowCheckMargin = False,
                  .AutoSize = True
                }

            Dim strMaximize As String = Nothing
            If frm.WindowState = FormWindowState.Maximized Then
                strMaximize = LangString("Context_Restore")
            Else
                strMaximize = LangString("Context_Maximize")
            End If

            cmStrip.Items.AddRange(New ToolStripItem() {
                                 New ToolStripMenuItem(strMaximize),
                                 New ToolStripMenuItem(LangString("Context_Close"))
            })

            For Each MenuEntry As ToolStripMenuItem In cmStrip.Items
                If AppSettings.General.ThemeLight = False Then
                    MenuEntry.ForeColor = System.Drawing.Color.White
                    MenuEntry.BackColor = System.Drawing.Color.FromArgb(19, 46, 53)
                    MenuEntry.Font = menuFont
                    AddHandler MenuEntry.MouseEnter, AddressOf Item_MouseEnter
                    AddHandler MenuEntry.MouseLeave, AddressOf Item_MouseLeave
                End If
                AddHandler MenuEntry.Click, AddressOf MenuChoice
            Next

            ' The new strip is attached before the old one is disposed, so the icon never holds a
            ' disposed menu; on the first click oldStrip is Nothing.
            Dim oldStrip As ContextMenuStrip = nf.ContextMenuStrip
            nf.ContextMenuStrip = cmStrip
            If oldStrip IsNot Nothing Then oldStrip.Dispose()
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

    Private Sub MenuChoice(sender As Object, e As EventArgs)
        Try
            Dim currentItem As ToolStripMenuItem = sender
            ' Dispatch compares the item's text against the localized strings again, so it depends
            ' on LangString returning the same text as when the menu was built.
            If currentItem.Text.Equals(LangString("Context_Maximize")) Then
                frm.WindowState = FormWindowState.Maximized
                ' Changing WindowState alone leaves a hidden form invisible, so the form is shown
                ' as well.
                If frm.Visible = False Then
                    frm.Visible = True
                End If
            ElseIf currentItem.Text.Equals(LangString("Context_Restore")) Then
                frm.WindowState = FormWindowState.Normal
                If frm.Visible = False Then
                    frm.Visible = True
                End If
            ElseIf currentItem.Text.Equals(LangString("Context_Close")) Then
                Application.Exit()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub
End Module
