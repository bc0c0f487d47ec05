Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports VelviLin.CustControl
Imports System.Collections.Generic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Imports System.Linq


Namespace Garrolor.Automation

''' <summary>
''' Lists the registered PCDLRN.Application versions from HKEY_CLASSES_ROOT, with their 32- and
''' 64-bit local server paths.
''' </summary>
Public Class RegisteredPcdlrnVersions
  Implements IRegisteredPcdlrnVersions

  Private _RegisterdVersions As List(Of IRegInfo)

  Public Property RegisterdVersions As List(Of IRegInfo)
    Get
      Return _RegisterdVersions
    End Get
    Private Set(value As List(Of IRegInfo))
      _RegisterdVersions = value
    End Set
  End Property

    ''' <summary>
    ''' The constructor is private, so instances come only from here, and each call reads the
    ''' registry once.
    ''' </summary>
    Public Shared Function CreateRegisteredPcdlrnVersions() As IRegisteredPcdlrnVersions
    Return New RegisteredPcdlrnVersions
    End Function


    ''' <summary>
    ''' Reloads the list if it is Nothing. Returns Nothing when no entry is marked current.
    ''' </summary>
    Public ReadOnly Property CurrentVersion As IRegInfo Implements IRegisteredPcdlrnVersions.CurrentVersion
        Get
            If RegisterdVersions Is Nothing Then RegisterdVersions = ReadPcdlrnApplicationInfoList()
            Return RegisterdVersions.FirstOrDefault(Function(i_Info) i_Info.IsCurrent)
        End Get
    End Property

    Private Sub New()
    RegisterdVersions = ReadPcdlrnApplicationInfoList()
    End Sub


    ''' <summary>
    ''' Replaces the list with new objects, so entries fetched earlier keep their old values.
    ''' </summary>
    Public Sub Refresh() Implements IRegisteredPcdlrnVersions.Refresh
    RegisterdVersions = ReadPcdlrnApplicationInfoList()
  End Sub

  ''' <summary>
  ''' A single registered version also counts as more than one when it has both a 32-bit and a
  ''' 64-bit server.
  ''' </summary>
  Public ReadOnly Property HasMoreThanOnePCDMIS() As Boolean Implements IRegisteredPcdlrnVersions.HasMoreThanOnePCDMIS
    Get
      If RegisterdVersions Is Nothing Then RegisterdVersions = ReadPcdlrnApplicationInfoList()

      If RegisterdVersions.Count > 1 Then
        Return True
      Else
        If RegisterdVersions.Count = 1 Then
          Return RegisterdVersions(0).Has32BitServer AndAlso RegisterdVersions(0).Has64BitServer
        Else
          Return False
        End If
      End If
    End Get
  End Property

  ''' <summary>
  ''' The 32-bit view builds the list and the 64-bit view only fills in paths, so a class registered
  ''' only in the 64-bit view never appears.
  ''' </summary>
  Private Function ReadPcdlrnApplicationInfoList() As List(Of IRegInfo)
    Dim al_Tmp As List(Of IRegInfo) = ReadPcdlrnApplicationInfoList32Bit()

    Return UpdatePcdlrnApplicationInfoList64Bit(al_Tmp)
  End Function

  ''' <summary>
  ''' Returns Nothing when the key, its CLSID subkey or that subkey's default value is missing. The
  ''' CLSID match for IsCurrent ignores case.
  ''' </summary>
  Private Function FindRegistryInfo(ByVal i_S As String, ByRef i_TheRootKey As RegistryKey, ByVal i_CurrentClassId As String) As IRegInfo
    Dim lo_pri As RegInfo = Nothing
    Dim lb_IsCurrent As Boolean = i_S.Equals("PCDLRN.Application") ' compare against known values, not on translated string

    'versioning info
    Dim lo_vRKey As RegistryKey = i_TheRootKey.OpenSubKey(i_S)
    If Not lo_vRKey Is Nothing Then
      'get clsid information
      Dim lo_cRKey As RegistryKey = lo_vRKey.OpenSubKey("CLSID")
      If Not lo_cRKey Is Nothing Then
        Dim ls_clsid As String = CStr(lo_cRKey.GetValue(""))
        If Object.Equals(ls_clsid, Nothing) Then
          ls_clsid = "Unknown"
        Else
          lo_pri = CreateRegInfo32(i_S, ls_clsid, ls_clsid.Equals(i_CurrentClassId, StringComparison.InvariantCultureIgnoreCase), i_TheRootKey)
        End If
        lo_cRKey.Close()
      End If

      lo_vRKey.Close()
    End If

    Return lo_pri
  End Function

  Private Function ReadPcdlrnApplicationInfoList32Bit() As List(Of IRegInfo)

    Dim lo_theRootKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32)
    Dim lo_pri As IRegInfo
    Dim lo_regInfoList As List(Of IRegInfo) = New List(Of IRegInfo)
    Dim ls_subKeys() As String = lo_theRootKey.GetSubKeyNames()
    Dim ls_CurrentClassId As String = ""
    ' Contains matches versioned names as well as the unversioned key itself.
    Dim thePcdLrnApps = ls_subKeys.Where(Function(i_S) i_S.Contains("PCDLRN.Application"))

    ' The unversioned key is read first so its CLSID is known before the loop marks the current
    ' version. At this point the current id is still empty.
    lo_pri = FindRegistryInfo("PCDLRN.Application", lo_theRootKey, ls_CurrentClassId)
    If Not lo_pri Is Nothing Then
      ls_CurrentClassId = lo_pri.ClassId
    End If

    ' The unversioned key is skipped here, so the current version appears once, under its
    ' versioned name.
    For Each ls_S As String In thePcdLrnApps.Where(Function(i_S) Not i_S.Equals("PCDLRN.Application"))

      lo_pri = FindRegistryInfo(ls_S, lo_theRootKey, ls_CurrentClassId)
      If Not lo_pri Is Nothing Then
        lo_regInfoList.Add(lo_pri)
      End If

    Next

        lo_theRootKey.Close()
        Return lo_regInfoList

    End Function

    ''' <summary>
    ''' Returns an empty string when the CLSID, its class key, LocalServer32 or its default value is
    ''' missing, or the value is a single character.
    ''' </summary>
    Private Function GetLocalServerPath(i_TheRootKey As RegistryKey, i_ClassId As String) As String
        'get clsid information
        Dim lo_cRKey As RegistryKey = i_TheRootKey.OpenSubKey("CLSID")
        Dim ls_LocalServerPath As String = ""
        If Not lo_cRKey Is Nothing Then
            Dim lo_classKey As RegistryKey = lo_cRKey.OpenSubKey(i_ClassId)
            If Not lo_classKey Is Nothing Then
                Dim lo_localServerKey As RegistryKey = lo_classKey.OpenSubKey("LocalServer32")
                Dim localServer As String = CStr(lo_localServerKey?.GetValue("")) 'This contains the path to a server EXE path.
                If Not Object.Equals(localServer, Nothing) AndAlso localServer.Length > 1 Then
                    ' Strips surrounding double quotes, so "C:\App\x.exe" with quotes becomes
                    ' C:\App\x.exe without them.
                    ls_LocalServerPath = localServer.Trim(Chr(&H22))
                End If
                lo_classKey.Close()
            End If

            lo_cRKey.Close()
        End If

        Return ls_LocalServerPath
    End Function

    Private Function CreateRegInfo32(i_Name As String, i_ClassId As String, i_IsCurrent As Boolean, i_TheRootKey As RegistryKey) As RegInfo
        Dim ls_LocalServerPath As String = GetLocalServerPath(i_TheRootKey, i_ClassId)
        Return New RegInfo With {
          .Name = i_Name,
          .ClassId = i_ClassId,
          .IsCurrent = i_IsCurrent,
          .LocalServerPath_x32 = ls_LocalServerPath
          }

    End Function

    ''' <summary>
    ''' Updates the entries in place and returns the same list. Returns Nothing when the list is
    ''' Nothing.
    ''' </summary>
    Private Function UpdatePcdlrnApplicationInfoList64Bit(i_TheList As List(Of IRegInfo)) As List(Of IRegInfo)
        If i_TheList Is Nothing Then
            Return Nothing
        End If
        'get the 64 bit keys
        Dim theRootKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64)
        If theRootKey Is Nothing Then
            Return Nothing
        End If

        For Each item As IRegInfo In i_TheList

            ' Set to an empty string when the 64-bit view has no LocalServer32 path for this
            ' CLSID.
            item.LocalServerPath_x64 = GetLocalServerPath(theRootKey, item.ClassId)

        Next

        theRootKey.Close()

        Return i_TheList
    End Function

End Class
End Namespace

Namespace Result
Public Class ClsResults
    Public Property Bad As Integer
    Public Property Crit As Integer
    Public Property Ok As Integer
    Public Property Inv As Integer
    Public Property All As Integer
End Class
End Namespace

Namespace CustControl

''' <summary>
''' Radio button painted entirely by hand in theme colours. Every colour setter repaints at once.
''' </summary>
Public Class CustomRadioButton
    Inherits RadioButton

    Private checkedColorField As System.Drawing.Color = Color.FromArgb(255, 0, 151, 186)
    Private unCheckedColorField As System.Drawing.Color = Color.FromArgb(255, 32, 81, 95)
    Private disabledForeColorField As System.Drawing.Color = Color.FromArgb(255, 100, 119, 123)
    Private disabledBackColorField As System.Drawing.Color = Color.FromArgb(255, 26, 63, 74)
    Private disabledCheckedBackColorField As System.Drawing.Color = Color.FromArgb(255, 14, 105, 127)
    Private uncheckedSolidStyleField As Boolean = False

    Public Property CheckedColor() As Color
        Get
            Return Me.checkedColorField
        End Get
        Set(ByVal value As Color)
            Me.checkedColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property UnCheckedColor() As Color
        Get
            Return Me.unCheckedColorField
        End Get
        Set(ByVal value As Color)
            Me.unCheckedColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledForeColor() As Color
        Get
            Return Me.disabledForeColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledForeColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledBackColor() As Color
        Get
            Return Me.disabledBackColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledBackColorField = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DisabledCheckedBackColor() As Color
        Get
            Return Me.disabledCheckedBackColorField
        End Get
        Set(ByVal value As Color)
            Me.disabledCheckedBackColorField = value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(False)> _
    Public Property UncheckedSolidStyle() As Boolean
        Get
            Return Me.uncheckedSolidStyleField
        End Get
        Set(ByVal value As Boolean)
            Me.uncheckedSolidStyleField = value
            Me.Invalidate()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' The minimum height of 21 leaves room for the 14 px circle.
        Me.MinimumSize = New Size(0, 21)
        Me.Padding = New Padding(10, 0, 0, 0)
    End Sub

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        Dim graphic As Graphics = pevent.Graphics
        graphic.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim radioDiameter As Single = 14.0F
        Dim checkDiameter As Single = 8.0F
        Dim radioRect As New RectangleF()
        radioRect.X = 0.5F
        ' With Height 21, the circle sits at X 0.5, Y 3.5 and the dot at X 3.5, Y 6.5, so both
        ' share one centre.
        radioRect.Y = (Me.Height - radioDiameter) / 2
        radioRect.Width = radioDiameter
        radioRect.Height = radioDiameter
        Dim checkRect As New RectangleF()
        checkRect.X = radioRect.X + (radioRect.Width - checkDiameter) / 2
        checkRect.Y = (Me.Height - checkDiameter) / 2
        checkRect.Width = checkDiameter
        checkRect.Height = checkDiameter
        Dim col As Color = Me.checkedColorField
        Dim col2 As Color = Me.unCheckedColorField
        Dim col3 As Color = Me.ForeColor

        ' A disabled control swaps all three colours, including the text colour.
        If Not Me.Enabled Then
            col3 = Me.DisabledForeColor
            col2 = Me.DisabledBackColor
            col = Me.DisabledCheckedBackColor
        End If

        Using checkPen As New Pen(col, 1.6F)
            Using checkBrush As New SolidBrush(col)
                Using textBrush As New SolidBrush(col3)
                    ' The whole face is cleared first, because the base class does not paint here.
                    graphic.Clear(Me.BackColor)

                    If Me.Checked Then
                        graphic.DrawEllipse(checkPen, radioRect)
                        graphic.FillEllipse(checkBrush, checkRect)
                    Else
                        If Me.uncheckedSolidStyleField Then
                            graphic.FillEllipse(New SolidBrush(col2), radioRect)
                        Else
                            ' The pen is reused for the unchecked outline, so its colour is
                            ' switched here.
                            checkPen.Color = col2
                            graphic.DrawEllipse(checkPen, radioRect)
                        End If
                    End If

                    ' Text starts at 20 px, 6 px right of the circle, and is centred vertically on
                    ' its measured height.
                    graphic.DrawString(Me.Text, Me.Font, textBrush, radioDiameter + 6.0F, CSng((Me.Height - TextRenderer.MeasureText(Me.Text, Me.Font).Height) / 2))
                End Using
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Text box that draws its own border over the native one after each paint.
''' </summary>
Public Class CustomTextBox
    Inherits TextBox


    Private myBorderCol As Color = Color.FromArgb(0, 151, 186)
    Private myBorderDisabledCol As Color = Color.FromArgb(27, 60, 68)
    Private myBorderSize As Integer = 1

    ''' <summary>
    ''' Win32 WM_PAINT message (0x000F).
    ''' </summary>
    Private Const WM_PAINT As Integer = 15

    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Get set border color
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return myBorderCol
        End Get
        Set(value As Color)
            myBorderCol = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get set unfocused border color
    ''' </summary>
    Public Property BorderDisabledColor() As Color
        Get
            Return myBorderDisabledCol
        End Get
        Set(value As Color)
            myBorderDisabledCol = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get set border size
    ''' </summary>
    Public Property BorderSize() As Integer
        Get
            Return myBorderSize
        End Get
        Set(value As Integer)
            ' Takes effect on the next paint, since this setter does not repaint.
            myBorderSize = value
        End Set
    End Property

    Public Sub New()
        Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Draw textbox border
    ''' </summary>
    ''' <param name="m">Message object by reference</param>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The base paints first, so the border is drawn on top of it.
        MyBase.WndProc(m)

        ' Errors while drawing go only to debug output, so painting never throws.
        Try

            ' Any BorderStyle other than FixedSingle turns off the custom border.
            If Me.BorderStyle = BorderStyle.FixedSingle Then

                'Draw textbox border
                If m.Msg = WM_PAINT Then
                    DrawBorder()
                End If

            End If

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("Error in WndProc " & ex.Message)
            System.Diagnostics.Debug.WriteLine("StackTrace " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Draw border. Override if needed
    ''' </summary>
    Protected Overridable Sub DrawBorder()
        ' The Graphics is disposed before ReleaseDC, and every GetDC must be paired with a
        ' ReleaseDC.
        Dim hdc As IntPtr
        hdc = GetDC(Handle)
        Dim g = Graphics.FromHdc(hdc)

        ' DrawRectangle covers width plus one pixels, so a 100x20 box gets a 99x19 rectangle
        ' ending on its last pixel.
        Dim rect = New Rectangle(0, 0, Width - 1, Height - 1)
        Dim clr As Pen

        ' BorderDisabledColor applies when the control is disabled, not when it loses focus.
        If Me.Enabled Then
            clr = New Pen(myBorderCol, myBorderSize) ' Border color
        Else
            clr = New Pen(myBorderDisabledCol, myBorderSize) ' Border color
        End If

        g.DrawRectangle(clr, rect)

        clr.Dispose()
        g.Dispose()

        ReleaseDC(Handle, hdc)
    End Sub

End Class
End Namespace
