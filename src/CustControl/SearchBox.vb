Imports System.Runtime.InteropServices

Namespace CustControl
''' <summary>
''' TextBox with a painted border, a gray italic hint while empty and unfocused, and an optional
''' clickable icon that starts a search.
''' </summary>
Public Class SearchBox
    Inherits TextBox

#Region "Declarations"
    ''' <summary>
    ''' Defaults used until BorderColor or BorderDisabledColor is set; Enabled decides which one
    ''' DrawBorder uses.
    ''' </summary>
    Private myBorderCol As Color = Color.FromArgb(0, 151, 186)
    Private myBorderDisabledCol As Color = Color.FromArgb(27, 60, 68)
    Private myBorderSize As Integer = 1
    Private m_Hint As String

    Private pb As PictureBox
    Dim _Image As Image

    Private Const WM_PAINT As Integer = &HF

#End Region

#Region "Properties"
    Public Property BorderColor As Color
        Get
            Return myBorderCol
        End Get
        Set(value As Color)
            myBorderCol = value
            Refresh()
        End Set
    End Property

    Public Property BorderDisabledColor As Color
        Get
            Return myBorderDisabledCol
        End Get
        Set(value As Color)
            myBorderDisabledCol = value
            Refresh()
        End Set
    End Property

    Public Property BorderSize As Integer
        Get
            Return myBorderSize
        End Get
        Set(value As Integer)

            myBorderSize = value
            Refresh()

        End Set
    End Property

    Public Property Hint As String
        Get
            Return m_Hint
        End Get
        Set(value As String)
            m_Hint = value
            Invalidate()
        End Set
    End Property

    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(value As Image)
            _Image = value
            Invalidate()
        End Set
    End Property


#End Region

#Region "Constructors"

    Public Sub New()

        ' FixedSingle is needed for the custom border, since WndProc calls DrawBorder only in that
        ' style.
        BorderStyle = BorderStyle.FixedSingle
    End Sub

#End Region

#Region "Private methods"

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Base processing runs first so the native paint finishes before the border and hint are
        ' drawn over it.
        MyBase.WndProc(m)
        Try

            If BorderStyle = BorderStyle.FixedSingle AndAlso m.Msg = WM_PAINT Then
                DrawBorder()
            End If

            ' The hint shows only while unfocused, with empty Text and a non-empty Hint; with
            ' BorderSize 1 it starts 5 pixels right of and 2 below the client origin.
            If m.Msg = WM_PAINT AndAlso Not Focused AndAlso String.IsNullOrEmpty(Text) AndAlso Not String.IsNullOrEmpty(Hint) Then

                Using myFont As New Font(Font.FontFamily, Font.Size, FontStyle.Italic)
                Dim myPosition As Point = ClientRectangle.Location
                myPosition.X += 5
                myPosition.Y += 2 * BorderSize

                Dim myTextRect As New Rectangle(myPosition, ClientRectangle.Size)

                Using g As Graphics = CreateGraphics()
                    TextRenderer.DrawText(g, Hint, myFont, myTextRect, SystemColors.GrayText, BackColor, TextFormatFlags.Left)
                End Using
                End Using
            End If

            ' Runs on the first message of any kind after Image is set, and only once, since pb
            ' then stays assigned.
            If pb Is Nothing AndAlso Image IsNot Nothing Then
                pb = New PictureBox With {
                 .Margin = New Padding(2),
                 .Size = New Size(Height - 6, Height - 6),
                 .BorderStyle = BorderStyle.None,
                 .Anchor = AnchorStyles.Right,
                 .Cursor = Cursors.Hand,
                 .Image = Me.Image
            }

                'Create tooltips
                Dim resMan = My.Resources.ResourceManager
                Dim toolTip1 As New ToolTip() With
                {
                    .ShowAlways = True,
                    .InitialDelay = 300
                }

                ' Tooltip text comes from the Hint_TbSearch resource in the culture named by
                ' UICultureName.
                toolTip1.SetToolTip(pb, resMan.GetString("Hint_TbSearch", Globalization.CultureInfo.GetCultureInfo(UICultureName)))

                AddHandler pb.MouseDown, AddressOf Pb_MouseDown

                Controls.Add(pb)
                ' The picture box width is shifted into the high 16 bits of the last argument,
                ' e.g. width 20 gives 20 << 16 = 1310720.
                SendMessage(Handle, &HD3, CType(2, IntPtr), CType(pb.Width << 16, IntPtr))
            End If

        Catch ex As Exception
        End Try

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overridable Sub DrawBorder()
        Dim ptrDc As IntPtr = GetDC(Handle)
        Dim g As Graphics = Graphics.FromHdc(ptrDc)
        ' Width - 1 and Height - 1 keep the right and bottom edges inside the control, because
        ' DrawRectangle covers one pixel more than the given size.
        Dim rectBorder As New Rectangle(0, 0, Width - 1, Height - 1)
        Dim penBorder As Pen

        If Enabled Then
            penBorder = New Pen(myBorderCol, myBorderSize)
        Else
            penBorder = New Pen(myBorderDisabledCol, myBorderSize)
        End If

        g.DrawRectangle(penBorder, rectBorder)

        ' Pen, Graphics and DC are released on every call because this runs on each paint message.
        penBorder.Dispose()
        g.Dispose()
        Call ReleaseDC(Handle, ptrDc)

        If pb IsNot Nothing Then
            ' The icon stays square and inset 3 pixels: Height 26 and Width 200 give a 20 by 20
            ' box at X 200 - 20 - 2 = 178, Y 3, with Margin.Right 2.
            pb.Size = New Size(Height - 6, Height - 6)
            pb.Location = New Point(Width - pb.Width - pb.Margin.Right, 3)
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub Pb_MouseDown(sender As Object, e As MouseEventArgs)
        ' Only a left press starts the search; pressing Enter in the box below starts the same
        ' search.
        If e.Button = MouseButtons.Left Then
            FormFirst.SearchCharacteristic()
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Enter Then
            FormFirst.SearchCharacteristic()
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        ' Leaving clears the text, and reassigning Hint runs its setter, whose Invalidate repaints
        ' the now empty control so the hint shows again.
        Text = Nothing
        Hint = Hint
        MyBase.OnLeave(e)
    End Sub

#End Region

#Region "APIs"
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function ReleaseDC(hwnd As IntPtr, hdc As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function GetDC(hwnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function SendMessage(hWnd As IntPtr, ByVal wMsg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function
#End Region

End Class
End Namespace
