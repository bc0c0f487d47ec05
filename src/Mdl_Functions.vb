Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Math
Imports Engine
Imports Engine_PCDLRN
Imports Microsoft.Win32
Imports VelviLin.JsonHandling
Imports VelviLin.XlGlobal

''' <summary>
''' Shared helpers for the report tool's forms and output pipeline, working on global state such as
''' AppSettings, the loaded report designs and the dimension lists selected by ListIndex. Theme and
''' image helpers recolour panels, grids and icons, and key-press handlers attached to text boxes
''' limit what can be typed into row and column fields. Characteristics get display ids from
''' CalculateDisplayId and grades from GetQuantity, which CellColor turns into colours. OutputList
''' then applies the feature filter, the selection and true-position axis removal, in that order.
''' The remaining helpers check paths and write rights, move progress and status updates onto the UI
''' thread, check the licence, screens and Excel, and append to the log file. Most methods catch
''' their own exceptions, report them through WriteErrorMessage and return a neutral default.
''' </summary>
Module Mdl_Functions
   ''' <summary>
   ''' Treats percent as a position on a scale from black (0) through the unchanged colour (0.5) to
   ''' white (1), and keeps alpha. Above 0.5 each channel moves toward 255 by (percent - 0.5) * 2 of
   ''' the remaining gap; below 0.5 it is scaled by percent * 2. Example: R = 100 at 0.75 gives 155
   ''' * 0.5 + 100 = 177.5, which CInt rounds to 178; at 0.25 it gives 50. Percent must stay within
   ''' 0 to 1, otherwise channels leave 0 to 255 and Color.FromArgb throws.
   ''' </summary>
   Public Function ChangeColor(ByVal Col As Color, ByVal percent As Double) As Color
      ' source: https://stackoverflow.com/questions/6722882/lighten-or-darken-colors-in-net
      Select Case percent
         Case 0.5
            Return Col
         Case > 0.5
            Return Color.FromArgb(Col.A,
                                  CInt((255 - Col.R) * ((percent - 0.5) * 2) + Col.R),
                                  CInt((255 - Col.G) * ((percent - 0.5) * 2) + Col.G),
                                  CInt((255 - Col.B) * ((percent - 0.5) * 2) + Col.B))
         Case Else
            Return Color.FromArgb(Col.A,
                                  CInt(Col.R * percent * 2),
                                  CInt(Col.G * percent * 2),
                                  CInt(Col.B * percent * 2))
      End Select
   End Function

   ''' <summary>
   ''' Picks a contrasting colour for text on ColorValue. The colour is packed into one number with
   ''' RGB, then split again into the parts named nRed, nGreen and nBlue by dividing by 65536 and
   ''' 256. A weighted sum (nGreen times 5, nBlue times 2, nRed once) above 1024 counts as light and
   ''' returns DarkColor; otherwise LightColor is returned. On an exception the error is reported
   ''' and the result is the default, empty Color.
   ''' </summary>
   Public Function AdjustColor(ByVal ColorValue As Color,
                               Optional ByVal DarkColor As Color = Nothing,
                               Optional ByVal LightColor As Color = Nothing) As Color
      ' source: http://www.dailydoseofexcel.com/archives/2010/07/02/custom-color-contrast-function-vba-macro/
      ' return dark if given color is light, else returns light

      Try
         ' Color is a structure, so an omitted optional argument arrives as the empty Color, and
         ' this comparison replaces it with the default.
         If DarkColor = Nothing Then DarkColor = Color.Black
         If LightColor = Nothing Then LightColor = Color.White

         Dim nColor As Long = RGB(ColorValue.R, ColorValue.G, ColorValue.B)

         Dim nRed As Long = nColor \ 65536
         Dim nAdj As Long = CInt(nRed * 65536.0)
         Dim nGreen As Long = (nColor - nAdj) \ 256
         Dim nBlue As Long = nColor - nAdj - CInt(nGreen * 256)

         Dim nRed2 As Long = nRed
         Dim nGreen2 As Long = nGreen * 5
         Dim nBlue2 As Long = Int(nBlue) * 2

         If (nRed2 + nGreen2 + nBlue2) > 1024 Then
            Return DarkColor
         Else
            Return LightColor
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(AdjustColor), MessageBoxIcon.Error)
      End Try
   End Function

   ''' <summary>
   ''' Applies the light or dark theme to a panel and to every control nested in it, as returned by
   ''' ListControls. Grids get theme colours through DgvFormat, double buffering and a CellEnter
   ''' handler. Picture boxes keep their colours, and every other control gets plain back and fore
   ''' colours. Controls in except are skipped, but table layout panels still get double buffering,
   ''' because that is switched on before the exception list is checked.
   ''' </summary>
   Public Sub RecolorThemes(ByVal panel As Panel, Optional except As List(Of Control) = Nothing)
      'als Ausnahme angeführte Controls werden von der Einfärbung ausgenommen

      If AppSettings.General.ThemeLight Then
         panel.BackColor = Color.White
      Else
         panel.BackColor = Color.FromArgb(19, 46, 53)
      End If

      For Each ctr As Control In ListControls(panel)

         'Doublebuffering für TableLayoutPanel aktivieren
         If TypeOf ctr Is TableLayoutPanel Then CType(ctr, TableLayoutPanel).DoubleBufferedTlp(True)

         ' Except Liste anwenden (ControlList)
         If except?.Contains(ctr) Then Continue For

         If AppSettings.General.ThemeLight Then

            If TypeOf ctr Is CustomComboBox Then CType(ctr, CustomComboBox).ArrowColor = Color.Black
            If TypeOf ctr Is DataGridView Then
               DgvFormat(CType(ctr, DataGridView), Color.Black, Color.White,
                         Color.White, Color.FromArgb(255, 240, 240, 240), Color.White, False)
               DoubleBuffered(CType(ctr, DataGridView), True)

               'Save current RowHeight in Tag
               Dim containerTlp As TableLayoutPanel = TryCast(ctr.Parent, TableLayoutPanel)
               If containerTlp IsNot Nothing Then
                  ' The Tag keeps the grid's original row height in the parent layout. Val of an
                  ' empty or non-numeric Tag is 0, so the height is captured only once, and later
                  ' recolouring passes do not overwrite it with a collapsed height.
                  If Val(ctr.Tag) <= 0 Then
                     ctr.Tag = containerTlp.RowStyles(containerTlp.GetRow(ctr)).Height
                  End If
               End If

               AddHandler CType(ctr, DataGridView).CellEnter, AddressOf Dgv_CellEnter
            ElseIf TypeOf ctr Is PictureBox Then
               ' do nothing
            Else
               ' Every remaining control type, including labels, text boxes and nested containers,
               ' gets black on white.
               ctr.BackColor = Color.White
               ctr.ForeColor = Color.Black
            End If
         Else

            If TypeOf ctr Is CustomComboBox Then CType(ctr, CustomComboBox).ArrowColor = Color.White
            ' The dark branch mirrors the light one, with white text on the same dark background
            ' that was given to the panel.
            If TypeOf ctr Is DataGridView Then
               DgvFormat(CType(ctr, DataGridView), Color.White, Color.FromArgb(19, 46, 53),
                         Color.FromArgb(31, 56, 63), Color.FromArgb(63, 83, 90), Color.FromArgb(10, 50, 50), False)
               DoubleBuffered(CType(ctr, DataGridView), True)

               'Save current RowHeight in Tag
               Dim containerTlp As TableLayoutPanel = TryCast(ctr.Parent, TableLayoutPanel)
               If containerTlp IsNot Nothing Then
                  ' Same one-time capture of the original row height as in the light branch.
                  If Val(ctr.Tag) <= 0 Then
                     ctr.Tag = containerTlp.RowStyles(containerTlp.GetRow(ctr)).Height
                  End If
               End If

               AddHandler CType(ctr, DataGridView).CellEnter, AddressOf Dgv_CellEnter
            ElseIf TypeOf ctr Is PictureBox Then
               ' do nothing
            Else
               ctr.BackColor = Color.FromArgb(19, 46, 53)
               ctr.ForeColor = Color.White
            End If
         End If

      Next

   End Sub

   ''' <summary>
   ''' Colours the text by the state at the time of the call, so it has to be called again whenever
   ''' Checked changes.
   ''' </summary>
   Public Sub SetCheckBoxFormat(ByRef chb As CheckBox, ByVal CheckedColor As Color, ByVal UnCheckedColor As Color)

      Try
         Select Case chb.Checked
            Case True
               chb.ForeColor = CheckedColor
            Case Else
               chb.ForeColor = UnCheckedColor
         End Select
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(SetCheckBoxFormat), MessageBoxIcon.Error)
      End Try

   End Sub

   ''' <summary>
   ''' Shifts every pixel by the difference between newColor and baseColor, using the translation
   ''' row of a ColorMatrix. Pixels exactly of baseColor come out as newColor, and other pixels are
   ''' shifted by the same amount and clamped. Example: base black and new (0, 151, 186) add 151/255
   ''' to green and 186/255 to blue, so black strokes take that colour while white areas stay white.
   ''' Alpha is untouched; a missing image or an error gives Nothing.
   ''' </summary>
   Public Function RecolorImage(ByVal img As Image, ByVal baseColor As Color, ByVal newColor As Color) As Bitmap
      ' Zum recolor der Bilder müssen die 'spezifischen' Farben zuerst auf eine andere Farbe gesetzt werden (temp)
      ' https://www.codeproject.com/Questions/225711/Bitmap-Color-Replacement-in-Visual-basic-net

      Try
         If img IsNot Nothing Then
            ' The fifth row is the translation vector. CInt lifts the first operand to Integer, so
            ' the difference of two byte channels can be negative.
            Dim cMatrix As New ColorMatrix( ' zur Erklärung siehe Kapitel Settings - Colormatrix auf codeproject.com
                  New Single()() _
                  {
                     New Single() {1, 0, 0, 0, 0},          ' Red
                     New Single() {0, 1, 0, 0, 0},          ' Green
                     New Single() {0, 0, 1, 0, 0},          ' Blue
                     New Single() {0, 0, 0, 1, 0},          ' alpha --> Transparenz
                     New Single() {(CInt(newColor.R) - baseColor.R) / 255.0F,
                                   (CInt(newColor.G) - baseColor.G) / 255.0F,
                                   (CInt(newColor.B) - baseColor.B) / 255.0F, 0, 1}
                  })
            Dim attrs As New ImageAttributes()
            attrs.SetColorMatrix(cMatrix)

            ' The new bitmap has the source size and the image is drawn at 1:1 pixel scale, so no
            ' resampling takes place.
            Dim bmp As New Bitmap(img.Width, img.Height)
            ' Draw the image onto the new bitmap.
            Using gr As Graphics = Graphics.FromImage(bmp)
               gr.DrawImage(img,
                            New Rectangle(0, 0, img.Width, img.Height),
                            0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attrs)
            End Using

            Return bmp
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(RecolorImage), MessageBoxIcon.Error)
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Unlike RecolorImage, this version replaces only pixels whose colour equals baseColor exactly,
   ''' through a single-entry remap table, and draws all other pixels unchanged. The target image is
   ''' created from the GDI bitmap handle of a blank bitmap of the same size and then drawn on. An
   ''' error gives Nothing.
   ''' </summary>
   Public Function RecolorImage2(ByVal img As Image, ByVal baseColor As Color, ByVal newColor As Color) As Image

      Try
         Dim cMap(0) As Imaging.ColorMap
         cMap(0) = New Imaging.ColorMap With {
               .OldColor = baseColor,
               .NewColor = newColor
            }
         Dim Attr As New Imaging.ImageAttributes
         Attr.SetRemapTable(cMap)
         Dim w As Integer = img.Width
         Dim h As Integer = img.Height
         Dim bm As New Bitmap(w, h)
         Dim hBmp As IntPtr = bm.GetHbitmap
         Dim img2 As Image = Image.FromHbitmap(hBmp)
         DeleteObject(hBmp)
         bm.Dispose()
         Using g As Graphics = Graphics.FromImage(img2)
            g.DrawImage(img, New Rectangle(0, 0, w, h), 0, 0, w, h, GraphicsUnit.Pixel, Attr)
         End Using
         Return img2
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(RecolorImage2), MessageBoxIcon.Error)
      End Try
      Return Nothing

   End Function

   Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

   'https://www.c-sharpcorner.com/UploadFile/2d5c4b/convert-forecolor-of-icons-to-a-given-color/
   Public Function InvertImageColors(ByVal img As Image,
                                     ByVal fromColor As Color) As Image
      ' Each channel becomes colorFlag minus its value, but not below 0, and alpha is kept. With Color.White the
      ' flag is 255, so a channel of 200 becomes 55; with Color.Gray the flag is 100, and any
      ' other fromColor leaves it at 0. The work is done pixel by pixel on a new Bitmap built from
      ' img, so the input image itself is not changed.
      Dim colorFlag As Integer
      'Needs a bitmap instance of the input image
      Dim bitmapImage As New Bitmap(img)
      'Traverse through the complete set of pixels in the image

      Select Case fromColor
         Case Color.White
            colorFlag = 255
         Case Color.Gray
            colorFlag = 100
      End Select

      For y As Integer = 0 To bitmapImage.Height - 1
         For x As Integer = 0 To bitmapImage.Width - 1
            'Fetch color from each pixel
            Dim pixelColor As Color = bitmapImage.GetPixel(x, y)
            'Invert color and write to pixel
            pixelColor = Color.FromArgb(pixelColor.A,
                                        Max(0, colorFlag - pixelColor.R),
                                        Max(0, colorFlag - pixelColor.G),
                                        Max(0, colorFlag - pixelColor.B))
            bitmapImage.SetPixel(x, y, pixelColor)
         Next
      Next y

      Return bitmapImage
   End Function

   ''' <summary>
   ''' Maps the grade from GetQuantity to a cell colour: 1 green, 2 yellow, 3 red, 4 silver. Any
   ''' other value falls back to the green used for 1.
   ''' </summary>
   Public Function CellColor(ByVal myChar As Characteristic) As Color
      Select Case myChar.Quantity
         Case 1
            Return Color.FromArgb(0, 192, 0)
         Case 2
            Return Color.Yellow
         Case 3
            Return Color.Red
         Case 4
            Return Color.Silver
         Case Else
            Return Color.FromArgb(0, 192, 0)
      End Select
   End Function

   ''' <summary>
   ''' Recursively collects the descendants whose runtime type is exactly T, so derived types do not
   ''' match; GetAllControlsOfType uses TypeOf instead. Deeper descendants come before the direct
   ''' children in the result, and the sequence is evaluated lazily each time it is enumerated.
   ''' </summary>
   Public Function GetAllControls(Of T)(ByVal container As Control) As IEnumerable(Of Control)
      Dim controls As IEnumerable(Of Control) = container.Controls.Cast(Of Control)()
      Return controls.SelectMany(Function(ctl) GetAllControls(Of T)(ctl)).Concat(controls).Where(Function(ctl) ctl.GetType() Is GetType(T))
   End Function

   ''' <summary>
   ''' Returns every descendant: first the direct children, then, for each child, its own
   ''' descendants, recursively. The sequence is lazy, so it reflects the control tree at the moment
   ''' it is enumerated.
   ''' </summary>
   Public Function ListControls(ByVal control As Control) As IEnumerable(Of Control)
      Dim childControls As IEnumerable(Of Control) = control.Controls.Cast(Of Control)()
      Return childControls.Concat(childControls.SelectMany(Function(x) ListControls(x)))
   End Function

   ''' <summary>
   ''' Builds the list eagerly in depth-first order, each control before its children; TypeOf also
   ''' matches subclasses of T.
   ''' </summary>
   Public Function GetAllControlsOfType(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
      Dim lst As New List(Of T)

      For Each ctr As Control In parent.Controls
         If TypeOf ctr Is T Then lst.Add(CType(ctr, T))
         If ctr.HasChildren Then lst.AddRange(GetAllControlsOfType(Of T)(ctr))
      Next

      Return lst
   End Function

   ''' <summary>
   ''' Collapses or expands one row of a TableLayoutPanel. The row height is set, and every direct
   ''' child placed in that row is hidden for a height of 0 or less and shown otherwise. iRow must
   ''' be a valid RowStyles index.
   ''' </summary>
   Public Sub ControlVisibility(ByVal tlp As TableLayoutPanel, ByVal iRow As Integer, ByVal rowHight As Single)
      '--> Row im TableLayoutpanel comPressen oder Expanden - je nach rowHight
      tlp.RowStyles(iRow).Height = rowHight

      '--> Controls deaktivieren, wenn Row leer ist (in der TableLayoutpanel)
      For Each ctr As Control In tlp.Controls
         Select Case ctr Is Nothing
            Case False
               If tlp.GetRow(ctr) = iRow Then
                  ctr.Visible = rowHight > 0
               End If
         End Select
      Next

   End Sub

   ''' <summary>
   ''' Flips Enabled on each direct child, so a second call restores the previous state and children
   ''' that differed before still differ.
   ''' </summary>
   Public Sub ChangeCtrStatus(ByVal tlp As TableLayoutPanel)

      Try
         For Each ctr As Control In tlp.Controls
            ctr.Enabled = Not ctr.Enabled
         Next
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(ChangeCtrStatus), MessageBoxIcon.Error)
      End Try
   End Sub

   ''' <summary>
   ''' Handler pair for menu items: dark text while the pointer is over the item, and white again
   ''' when it leaves.
   ''' </summary>
   Public Sub Item_MouseEnter(sender As Object, e As EventArgs)
      CType(sender, ToolStripMenuItem).ForeColor = Color.Black
   End Sub

   Public Sub Item_MouseLeave(sender As Object, e As EventArgs)
      CType(sender, ToolStripMenuItem).ForeColor = Color.White
   End Sub

   ''' <summary>
   ''' Calculates a drop-down width wide enough for the longest entry. The type of the first item
   ''' decides how all items are measured: strings and integers by their text, key-value pairs by
   ''' their Value. The result can be narrower than the box itself. An empty list or any other item
   ''' type leaves the box width unchanged.
   ''' </summary>
   Public Function CbDropDownWidth(ByVal cb As ComboBox) As Integer

      Dim width As Integer = cb.Width

      Try

         If cb.Items.Count > 0 Then
            ' More items than MaxDropDownItems bring up a vertical scroll bar, so 17 pixels are
            ' reserved for it. Example: 12 items with MaxDropDownItems 8 and a longest text of 140
            ' pixels give 157.
            Dim vertScrollBarWidth As Integer = If(cb.Items.Count > cb.MaxDropDownItems, 17, 0)

            Select Case cb.Items(0).GetType()
               Case GetType(String)
                  width = CInt(Aggregate x As String In cb.Items
                               Into Max(TextRenderer.MeasureText(x, cb.Font).Width)) + vertScrollBarWidth
               Case GetType(Integer)
                  width = CInt(Aggregate x As Integer In cb.Items
                               Into Max(TextRenderer.MeasureText(x, cb.Font).Width)) + vertScrollBarWidth
               Case GetType(KeyValuePair(Of String, String))
                  width = CInt(Aggregate x As KeyValuePair(Of String, String) In cb.Items
                               Into Max(TextRenderer.MeasureText(x.Value.ToString(), cb.Font).Width)) + vertScrollBarWidth
               Case GetType(KeyValuePair(Of Integer, String))
                  width = CInt(Aggregate x As KeyValuePair(Of Integer, String) In cb.Items
                               Into Max(TextRenderer.MeasureText(x.Value.ToString(), cb.Font).Width)) + vertScrollBarWidth
            End Select

         End If


      Catch ex As Exception
         Stop
      End Try

      Return width

   End Function

   ''' <summary>
   ''' Chooses a file-data caption by import type. PCD uses the Lbl_FileData_Pcd keys and every
   ''' other import the Lbl_FileData_Qdas keys, with lblIndex appended, so index 2 gives
   ''' Lbl_FileData_Pcd2. If the lookup throws, the label keeps its current text.
   ''' </summary>
   Public Function FileDataLabeling(ByVal lbl As Label, ByVal lblIndex As Integer) As String

      Try
         If Not AppSettings.Import = ImportType.PCD Then
            Return LangString("Lbl_FileData_Qdas" & lblIndex, False)
         Else
            Return LangString("Lbl_FileData_Pcd" & lblIndex, False)
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(FileDataLabeling), MessageBoxIcon.Error)
      End Try

      Return lbl.Text
   End Function

   ''' <summary>
   ''' Toggles Enabled on the picture boxes placed directly in Panel1, leaving the active one
   ''' untouched. A second call with the same active box restores the earlier state.
   ''' </summary>
   Public Sub LockUnlock(ByVal sp As SplitContainer, ByVal pbAct As PictureBox)
      ' alle PictureBoxen disablen, ausgenommen des aktivierten Buttons (anklickbar aber keine Aktion)

      For Each pbox As PictureBox In From t In sp.Panel1.Controls Where TypeOf t Is PictureBox Select t
         If Not pbox Is pbAct Then
            pbox.Enabled = Not pbox.Enabled
         End If
      Next

   End Sub

   ''' <summary>
   ''' Accepts backspace (8), asterisk (42), comma (44), minus (45) and the digits 0 to 9 (48 to
   ''' 57). Any other key is marked handled, so it never reaches the text box.
   ''' </summary>
   Public Sub RowA_KeyPress(sender As Object, e As KeyPressEventArgs)
      If e.KeyChar = ControlChars.Back Then Exit Sub
      Select Case Asc(e.KeyChar)
         Case 8, 42, 44, 45 ' *,-
         Case 48 To 57

         Case Else
            e.Handled = True
      End Select
   End Sub

   ''' <summary>
   ''' Same filter as RowA_KeyPress without the asterisk, so only digits, commas and minus signs get
   ''' through.
   ''' </summary>
   Public Sub RowB_KeyPress(sender As Object, e As KeyPressEventArgs)
      If e.KeyChar = ControlChars.Back Then Exit Sub
      Select Case Asc(e.KeyChar)
         Case 8, 44, 45 ' ,-
         Case 48 To 57

         Case Else
            e.Handled = True
      End Select
   End Sub

   ''' <summary>
   ''' Allows the letters a to z in either case, digits, comma, minus and asterisk, and turns typed
   ''' letters into capitals. A letter outside a to z, such as an accented one, is rejected by the
   ''' first test.
   ''' </summary>
   Public Sub ColumnA_KeyPress(sender As Object, e As KeyPressEventArgs)
      Dim validLetters As String = "abcdefghijklmnopqrstuvwxyz,-*"
      If e.KeyChar = ControlChars.Back Then Exit Sub

      If Not validLetters.Contains(e.KeyChar.ToString.ToLower) AndAlso
               Not Char.IsDigit(e.KeyChar) Then
         e.Handled = True
      End If

      If Char.IsLetter(e.KeyChar) Then
         e.KeyChar = Char.ToUpper(e.KeyChar)
      End If
   End Sub

   ''' <summary>
   ''' Same as ColumnA_KeyPress without the asterisk.
   ''' </summary>
   Public Sub ColumnB_KeyPress(sender As Object, e As KeyPressEventArgs)
      Dim validLetters As String = "abcdefghijklmnopqrstuvwxyz,-"
      If e.KeyChar = ControlChars.Back Then Exit Sub

      If Not validLetters.Contains(e.KeyChar.ToString.ToLower) AndAlso
               Not Char.IsDigit(e.KeyChar) Then
         e.Handled = True
      End If

      If Char.IsLetter(e.KeyChar) Then
         e.KeyChar = Char.ToUpper(e.KeyChar)
      End If
   End Sub

   ''' <summary>
   ''' Letters a to z and digits only, with letters capitalised; comma, minus and asterisk are
   ''' rejected.
   ''' </summary>
   Public Sub ColumnC_KeyPress(sender As Object, e As KeyPressEventArgs)
      Dim validLetters As String = "abcdefghijklmnopqrstuvwxyz"
      If e.KeyChar = ControlChars.Back Then Exit Sub

      If Not validLetters.Contains(e.KeyChar.ToString.ToLower) AndAlso
               Not Char.IsDigit(e.KeyChar) Then
         e.Handled = True
      End If

      If Char.IsLetter(e.KeyChar) Then
         e.KeyChar = Char.ToUpper(e.KeyChar)
      End If
   End Sub

   ''' <summary>
   ''' Only digits 0 to 9 and backspace pass.
   ''' </summary>
   Public Sub Digit_KeyPress(sender As Object, e As KeyPressEventArgs)
      If e.KeyChar = ControlChars.Back Then Exit Sub
      Select Case Asc(e.KeyChar)
         Case 8
         Case 48 To 57

         Case Else
            e.Handled = True
      End Select
   End Sub

   ''' <summary>
   ''' Filters nothing; it only capitalises letters as they are typed, including letters outside a
   ''' to z.
   ''' </summary>
   Public Sub Words_KeyPress(sender As Object, e As KeyPressEventArgs)
      If e.KeyChar = ControlChars.Back Then Exit Sub
      If Char.IsLetter(e.KeyChar) Then
         e.KeyChar = Char.ToUpper(e.KeyChar)
      End If

   End Sub

   ''' <summary>
   ''' The items are key-value pairs whose Key names an XlDesignType member, and that key is parsed
   ''' back into the enum. With no selection the default pair has a Nothing key and Enum.Parse
   ''' throws. A key that names no member throws as well, so a selection is required.
   ''' </summary>
   Public Function GetSelectedXlDesignType(ByVal cb As CustomComboBox) As XlDesignType
      Dim selection = cb.SelectedItem
      Dim entry As KeyValuePair(Of String, String) = If(selection Is Nothing, Nothing, CType(selection, KeyValuePair(Of String, String)))
      Return CType([Enum].Parse(GetType(XlDesignType), entry.Key), XlDesignType)
   End Function

   ''' <summary>
   ''' Loads an ASCII design from a JSON configuration file and repairs the output file name parts
   ''' of designs saved with an older row layout. A missing file or any exception yields a new
   ''' design with only ConfigType set to ASCII.
   ''' </summary>
   Public Function GetAsciiReport(ByVal cfgFile As String) As AsciiDesign
      Dim design As AsciiDesign

      Try
         If File.Exists(cfgFile) Then
            design = ReadJsonFile(Of AsciiDesign)(cfgFile)

            ' ab dem ladn von template müssen die Rows gleich viel sein wie im default template
            ' hier wird das Lenght fehlende Element in [Feature Is length... korrigiert,
            ' da die Rows alphabetisch sortiert werden
            Dim lstRows = design.OutputFile?.Name

            ' A design without OutputFile or Name skips the repair, because the null-propagated
            ' count does not compare as true. Entries equal to one of the date or time words are
            ' collected with their positions. The first match is replaced by the localised text of
            ' CbAscOutputFileNameItem3, a second match is blanked, and the last entry is dropped.
            ' Example: five parts with Date at position 1 and Time at 2 end as four parts, with
            ' the localised text at 1 and an empty string at 2.
            If lstRows?.Count > 4 Then

               Dim features As New List(Of String) From {"Date", "Datum", "Data", "Time", "Uhrzeit", "Heure", "Volta", "Tijd"}
               Dim dic As New Dictionary(Of Integer, String)

               'mehr als 4 Rows sind in OutputFile.Name
               For i As Integer = 0 To lstRows.Count - 1
                  If features.Contains(lstRows(i)) Then dic.Add(i, lstRows(i))
               Next

               If dic.Count > 0 Then
                  lstRows(dic.Keys(0)) = LangString("CbAscOutputFileNameItem3", False)
                  If dic.Count > 1 Then lstRows(dic.Keys(1)) = ""
                  lstRows.Remove(lstRows.Last)

               End If
            End If

            Return design
         End If


      Catch ex As UnauthorizedAccessException
         WriteErrorMessage(ex, True, NameOf(GetAsciiReport), MessageBoxIcon.Error)
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(GetAsciiReport), MessageBoxIcon.Error)
      End Try

      'exception --> default Design
      Return New AsciiDesign With {.ConfigType = ConfigType.ASCII}

   End Function

   ''' <summary>
   ''' Loads an Excel design from JSON and brings older files up to the current report layout. A
   ''' ConfigType left at its zero value is taken as EXCEL. When Report holds fewer entries than
   ''' XlPropName has names, entries for Axis and BON are inserted at those members' positions in
   ''' the enum name order. Example: a 20-entry file against 22 names gets Axis inserted at its
   ''' index, then BON, giving 22 entries. A missing file or an error returns a new, default
   ''' ExcelDesign.
   ''' </summary>
   Public Function GetExcelReport(ByVal cfgFile As String) As ExcelDesign
      Dim design As ExcelDesign

      Try
         If File.Exists(cfgFile) Then

            design = ReadJsonFile(Of ExcelDesign)(cfgFile)

            With design
               If .ConfigType = Nothing Then .ConfigType = ConfigType.EXCEL

               If .ConfigType = ConfigType.EXCEL Then
                  Dim ie As Integer = [Enum].GetNames(GetType(XlPropName)).Length
                  If .Report.Count < ie Then

                     Dim eNames As List(Of String) = [Enum].GetNames(GetType(XlPropName)).ToList
                     Dim ia As Integer = eNames.IndexOf(XlPropName.Axis.ToString)
                     .Report.Insert(ia, New Excel_Report With {.Name = XlPropName.Axis, .Description = XlPropName.Axis.ToString})
                     Dim ib As Integer = eNames.IndexOf(XlPropName.BON.ToString)
                     .Report.Insert(ib, New Excel_Report With {.Name = XlPropName.BON, .Description = XlPropName.BON.ToString})
                  End If
               End If
            End With
            Return design
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(GetExcelReport), MessageBoxIcon.Error)
      End Try
      Return New ExcelDesign


   End Function

   ''' <summary>
   ''' Returns a new list holding the entries at positions 11, 12 and 13 of report, which must
   ''' therefore have at least 14 entries.
   ''' </summary>
   Public Function ImportantOutputProperties(ByVal report As BindingList(Of ReportRange)) As BindingList(Of ReportRange)
      Return New BindingList(Of ReportRange) From {report(11), report(12), report(13)}
   End Function

   ''' <summary>
   ''' Grades a characteristic: 4 for skipped, 3 for out of tolerance, 2 when the deviation uses
   ''' more of the tolerance than the action limit allows, and 1 otherwise or on error. The action
   ''' limit is a percentage from the advanced settings and defaults to 100 when it does not parse.
   ''' Order matters: a zero tolerance band returns 1 before the OOT flag is looked at.
   ''' </summary>
   Public Function GetQuantity(ByVal curChar As Characteristic) As Integer
      Try


         Dim oot As Double
         Dim actionLimit As Double = If(Double.TryParse(AppSettings.Advanced.ActionLimit, oot),
                                        Double.Parse(AppSettings.Advanced.ActionLimit), 100)
         If curChar.Skipped Then Return 4 '--> Inverted

         Dim tolerance As Double = curChar.UTOL - curChar.LTOL
         ' median is the centre of the tolerance zone, NOM + (UTOL + LTOL) / 2, with UTOL and LTOL
         ' taken as offsets from the nominal.
         Dim median As Double = (curChar.NOM + curChar.UTOL + curChar.NOM + curChar.LTOL) / 2
         Dim stringDev As Double = curChar.MEAS - median

         ' Returning here also keeps the percentage formulas below from dividing by a zero band.
         If tolerance = 0 Then Return 1

         ' check Quantity
         ' Quantity 3: oot
         If curChar.OOT <> 0 Then Return 3

         'Prüfen Deviation vs SymTolerance (Tolerance - Symbol wartet auf PF)
         ' Eliptisch gegen Grenzwert: devPct>grw --> 2; ausserhalb
         ' Eliptisch in Grenzen: devPct<=grw --> 1;  ok

         Dim TolerancePct As Double
         Select Case curChar.DimType
            Case "SYMMETRY", "PERPENDICULARITY", "ANGULARITY", "CONCENTRICITY",
                 "COAXIALITY", "CYLINDRICITY", "PARALLELISM", "POSITION",
                 "TRUE_DIAM_LOCATION", "PROFILE_LINE", "PROFILE_SURFACE",
                 "FLATNESS", "FLATNESS_LOCATION", "TRUE_FLATNESS_LOCATION",
                 "CIRCULARITY", "RUNOUT", "TOTAL_RUNOUT", "CIRCULAR_RUNOUT",
                 "ROUNDNESS", "ROUNDNESS_LOCATION", "TRUE_ROUNDNESS_LOCATION",
                 "STRAIGHTNESS", "STRAIGHTNESS_LOCATION", "TRUE_STRAIGHTNESS_LOCATION"

               ' Form and position tolerances compare the absolute deviation with the band widened
               ' by any bonus. Example: DEV 0.03, band 0.05 and BONUS 0.01 give 0.03 * 100 / 0.06
               ' = 50 percent.
               TolerancePct = Abs(curChar.DEV) * 100 / (tolerance + curChar.BONUS)

            Case Else
               ' Size tolerances compare the distance from the zone centre with half the band, so
               ' reaching either limit counts as 100 percent. Example: NOM 10, UTOL 0.1, LTOL -0.1
               ' and MEAS 10.08 give 0.08 * 100 / 0.2 * 2 = 80 percent. That is grade 1 with the
               ' default limit of 100 and grade 2 with a limit of 75.
               TolerancePct = Abs(stringDev) * 100 / (tolerance) * 2

         End Select

         Return If(TolerancePct > actionLimit, 2, 1)

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(GetQuantity), MessageBoxIcon.Error)
      End Try
      Return 1
   End Function

   ''' <summary>
   ''' Translates a K2009 code, passed as text, into the feature type names used elsewhere, for
   ''' example in the form and position list of GetQuantity. 250 and 251 both give TEMPERATURE, and
   ''' an unknown or empty code gives an empty string.
   ''' </summary>
   Public Function QdasK2009(ByVal kValue As String) As String

      Select Case kValue
         Case "100"
            Return "STRAIGHTNESS"
         Case "101"
            Return "FLATNESS"
         Case "102"
            Return "CIRCULARITY"
         Case "103"
            Return "CYLINDRICITY"

         Case "104"
            Return "PROFILE_LINE"
         Case "105"
            Return "PROFILE_SURFACE"

         Case "106"
            Return "ANGULARITY"
         Case "107"
            Return "PERPENDICULARITY"
         Case "108"
            Return "PARALLELISM"

         Case "109"
            Return "POSITION"
         Case "110"
            Return "CONCENTRICITY"
         Case "111"
            Return "SYMMETRY"
         Case "112"
            Return "CIRCULAR_RUNOUT"
         Case "113"
            Return "TOTAL_RUNOUT"

         Case "117"
            Return "LOCATION"
         Case "120"
            Return "X_LOCATION"
         Case "121"
            Return "Y_LOCATION"
         Case "122"
            Return "Z_LOCATION"

         Case "200"
            Return "DISTANCE"
         Case "201"
            Return "R_LOCATION"
         Case "202"
            Return "D_LOCATION"
         Case "203"
            Return "ANGLE"
         Case "206"
            Return "A_LOCATION"

         Case "230"
            Return "THICKNESS_GAGE"
         Case "250"
            Return "TEMPERATURE"
         Case "251"
            Return "TEMPERATURE"

         Case "663"
            Return "COAXIALITY"

         Case Else
            Return ""

      End Select

   End Function

   ''' <summary>
   ''' Same kind of lookup for QUINDOS imports, with its own set of names. Codes 0 and 541 both give
   ''' FORM, while 250 and 251 give different names. Unknown codes give an empty string.
   ''' </summary>
   Public Function QuindosK2009(ByVal kValue As String) As String

      Select Case kValue
         Case "0"
            Return "FORM"
         Case "100"
            Return "STRTNS"
         Case "101"
            Return "FLATNS"
         Case "102"
            Return "RNDNES"
         Case "103"
            Return "CYLFRM"

         Case "106"
            Return "ANGRTY"
         Case "107"
            Return "SQRNES"
         Case "108"
            Return "PARALL"

         Case "109"
            Return "POSITN"
         Case "110"
            Return "CONCENTRICITY"
         Case "111"
            Return "SYMTRY"
         Case "112"
            Return "RADRUN"
         Case "113"
            Return "RADRUN_T"

         Case "118"
            Return "AXIRUN"

         Case "120"
            Return "X"
         Case "121"
            Return "Y"
         Case "122"
            Return "Z"

         Case "150"
            Return "Rz"
         Case "151"
            Return "Rt"
         Case "152"
            Return "Ra"
         Case "154"
            Return "Rk"
         Case "155"
            Return "Rpk"
         Case "156"
            Return "Rvk"
         Case "158"
            Return "Rmax"
         Case "161"
            Return "Mr1"
         Case "162"
            Return "Mr2"

         Case "200"
            Return "DISTANCE"
         Case "201"
            Return "RA"
         Case "202"
            Return "DM"
         Case "203"
            Return "ANGLE"
         Case "206"
            Return "CONANG"

         Case "250"
            Return "TEMP"
         Case "251"
            Return "TEMPERATURE"

         Case "541"
            Return "FORM"
         Case "602"
            Return "fu"

         Case "604"
            Return "Fp"
         Case "606"
            Return "Rp"

         Case "621"
            Return "ffb"
         Case "631"
            Return "ffa"
         Case "632"
            Return "fHa"

         Case "641"
            Return "Ca"
         Case "642"
            Return "Cb"
         Case "651"
            Return "fHb"

         Case "660"
            Return "Fr"

         Case "663"
            Return "COAXTY"

         Case "800"
            Return "T"

         Case Else
            Return ""

      End Select

   End Function

   ''' <summary>
   ''' Builds a display id from the keys in kList, in their order, joined with the configured id
   ''' separator. K2001, K2002 and K2003 come straight from KField. Any other key is matched,
   ''' ignoring case, against the part of each trace name in the current file before a slash, and
   ''' the match at position DimNumber - 1 is taken. Example: keys K2001 and K2003 holding A12 and
   ''' Bore, with separator _, give A12_Bore. If no key yields an entry, or a lookup throws, the
   ''' first non-empty of K2001, K2002 and K2003 is returned, else Nothing.
   ''' </summary>
   Public Function QdasDisplayID(ByVal item As Characteristic, ByVal kList As List(Of String)) As String
      ' es können auch alle 3 Werte in der KField.String angegeben sein
      ' DisplayId ist K2003 (FeatureID), u. U auch K2001 + K2002
      Try
         Dim idList As New List(Of String)
         For Each keyVal As String In kList
            Select Case keyVal
               Case "K2001"
                  idList.Add(item.KField.K2001)
                  Continue For
               Case "K2002"
                  idList.Add(item.KField.K2002)
                  Continue For
               Case "K2003"
                  idList.Add(item.KField.K2003)
                  Continue For
            End Select

            ' KField
            Dim idField = FileTraces(ListIndex).
                          Select(Function(x, i) New With {x.Name, x.Value}).
                          Where(Function(y) y.Name.ToUpper.Split("/"c)(0) = keyVal.ToUpper).ToList
            ' Fewer matching trace entries than DimNumber make the index throw; the exception is
            ' caught below and the fallback ids are used.
            If idField.Count > 0 Then
               ' The dimension number is the item.FeatureNumber (i. e. 1 - 20), not the dimension Id
               idList.Add(idField(item.DimNumber - 1).Value)
            End If

         Next
         If idList.Count > 0 Then
            Return String.Join(AppSettings.QDAS.IdSeparator, idList)
         End If


      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(QdasDisplayID), MessageBoxIcon.Error)
      End Try

      ' force an ID (if first non-zero ID exists
      If Not String.IsNullOrEmpty(item.KField.K2001) Then
         Return item.KField.K2001
      ElseIf Not String.IsNullOrEmpty(item.KField.K2002) Then
         Return item.KField.K2002
      ElseIf Not String.IsNullOrEmpty(item.KField.K2003) Then
         Return item.KField.K2003
      End If

      Return Nothing
   End Function

   ''' <summary>
   ''' Assigns DisplayID to every characteristic of the dimension list at ListIndex, according to
   ''' the import type. For QDAS imports the configured id keys, minus empty entries, feed
   ''' QdasDisplayID, and FullID gets the same value. PCD and QUINDOS use GetDisplayID, and PCD
   ''' imports also pass each characteristic through ChangeValuesInternalPosReporting. Other import
   ''' types and an empty list leave the characteristics unchanged.
   ''' </summary>
   Public Sub CalculateDisplayId()
      ' Erzeugt Feld DisplayId in curChar

      Try
         ' DisplayId erzeugen
         If AllDimensions IsNot Nothing AndAlso AllDimensions(ListIndex).Characteristics.Count > 0 Then
            Select Case AppSettings.Import
               Case ImportType.QDAS
                  ' Priority Qdas-Fields; if both fields empty --> keyValue as string
                  Dim kList As List(Of String) = AppSettings.QDAS.QdasIdFrom.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

                  For Each curChar As Characteristic In AllDimensions(ListIndex).Characteristics
                     curChar.DisplayID = QdasDisplayID(curChar, kList)
                     curChar.FullID = curChar.DisplayID
                  Next
               Case ImportType.PCD, ImportType.QUINDOS
                  For Each curChar As Characteristic In AllDimensions(ListIndex).Characteristics
                     curChar.DisplayID = GetDisplayID(curChar)
                     If AppSettings.Import = ImportType.PCD Then ChangeValuesInternalPosReporting(curChar)
                  Next
            End Select
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(CalculateDisplayId), MessageBoxIcon.Error)
      End Try
   End Sub

   ''' <summary>
   ''' Returns True only when the directory exists after the call, creating it if needed. Only paths
   ''' containing the drive separator :\ or, on Unix, starting with / are considered, so relative or
   ''' UNC paths, empty strings and Nothing give False. Doubled backslashes are collapsed first, so D:\\Out becomes D:\Out.
   ''' </summary>
   Public Function CanCreatePath(ByVal sPath As String) As Boolean
      'Überprüfung ob Pfad existiert
      Try
         If Not String.IsNullOrEmpty(sPath) Then
            If sPath.Contains(":\") OrElse sPath.StartsWith("/") Then
               sPath = sPath.Replace("\\", "\")
               If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
               Return Directory.Exists(sPath)
            End If
         End If
      Catch ex As UnauthorizedAccessException
         ' Missing rights are shown together with the path, and other errors go through the
         ' general error report; both end in False.
         ShowErrorMessage(ex, sPath, False)
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(CanCreatePath), MessageBoxIcon.Error)
      End Try
      Return False

   End Function

   ''' <summary>
   ''' The target folder must exist or be creatable through CanCreatePath; the permission check is
   ''' then delegated to UserAccessRights, built and queried with WorkingPath. Errors are shown in a
   ''' topmost message box and give False.
   ''' </summary>
   Public Function CanWriteFile(ByVal sFile As String) As Boolean
      ' if user has writing permission for folder of sFile

      Try
         If CanCreatePath(Path.GetDirectoryName(sFile)) Then
            Dim FileAccess = New UserAccessRights(WorkingPath)
            Return FileAccess.DirectoryPermissionsExist(WorkingPath, sFile)
         End If
      Catch ex As Exception
            ShowOnTop(ex.Message, Application.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return False
   End Function
   ''' <summary>
   ''' Evaluates the access rules that apply to the current Windows user: the file's own rules when
   ''' the file exists, otherwise those of its folder. Explicit and inherited rules are both read.
   ''' Any matching Deny returns False at once, and True needs at least one matching Allow. Any
   ''' exception, such as a missing folder or no right to read the rules, gives False.
   ''' </summary>
   Public Function HasWritePermission(ByVal FilePath As String) As Boolean
      ' if user has writing permission for folder of sFile
      ' 2. Methode von AI geliefert:

      Try
         Dim fileSecurity As FileSystemSecurity = Nothing
         If File.Exists(FilePath) Then
            fileSecurity = File.GetAccessControl(FilePath)
         Else
            fileSecurity = Directory.GetAccessControl(Path.GetDirectoryName(FilePath))
         End If

         Dim accessRules As AuthorizationRuleCollection = fileSecurity.GetAccessRules(True, True, GetType(NTAccount))
         Dim currentUser As New WindowsPrincipal(WindowsIdentity.GetCurrent())
         Dim hasAccess As Boolean = False

         For Each rule As FileSystemAccessRule In accessRules
            ' FileSystemRights.Write combines several write bits, so a rule that grants or denies
            ' any one of them counts.
            If (rule.FileSystemRights And FileSystemRights.Write) <> 0 Then
               ' Rules whose SID cannot be translated into an account name keep their S-1- form
               ' and are matched through a SecurityIdentifier; all other rules are matched by
               ' account name.
               If rule.IdentityReference.Value.StartsWith("S-1-") Then
                  Dim sid As New SecurityIdentifier(rule.IdentityReference.Value)
                  If currentUser.IsInRole(sid) Then
                     If rule.AccessControlType = AccessControlType.Deny Then
                        Return False
                     ElseIf rule.AccessControlType = AccessControlType.Allow Then
                        hasAccess = True
                     End If
                  End If
               Else
                  If currentUser.IsInRole(rule.IdentityReference.Value) Then
                     If rule.AccessControlType = AccessControlType.Deny Then
                        Return False
                     ElseIf rule.AccessControlType = AccessControlType.Allow Then
                        hasAccess = True
                     End If
                  End If
               End If
            End If
         Next

         Return hasAccess
      Catch
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Checks that the report entry at position 7 of the Excel design is in use and placed: a
   ''' column report needs its Row, and any other direction needs its Column. Otherwise a topmost
   ''' warning is shown and False is returned; errors also give False.
   ''' </summary>
   Public Function CharacteristicsAvailable() As Boolean
      Try
         With ExcelReport.Report(7)
            Select Case ExcelReport.ReportFormat
               Case XlDirection.Column

                  ' Or evaluates both sides. Comparing Row with an empty string also matches
                  ' Nothing in Visual Basic.
                  If Not .Use Or .Row = "" Then
                        ShowOnTop(LangString("Msg_CharsNeeded", False), FormTitle(True),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                     Return False
                  Else
                     Return True
                  End If

               Case Else

                  If Not .Use Or .Column = "" Then
                        ShowOnTop(LangString("Msg_CharsNeeded", False), FormTitle(True),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                     Return False
                  Else
                     Return True
                  End If

            End Select

         End With

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(CharacteristicsAvailable), MessageBoxIcon.Error)
      End Try

      Return False

   End Function

   ''' <summary>
   ''' Switches the status strip from text to progress display. The label at Items(0) is hidden, and
   ''' the bar at Items(1) is reset, shown and stretched to the parent width minus 35 pixels.
   ''' Nothing happens unless ShowProgress is set. From a worker thread the changes are passed to
   ''' the UI thread with Invoke, which blocks until they are done.
   ''' </summary>
   Public Sub StartProgressBar(ByVal sSt As StatusStrip)

      If AppSettings.Advanced.ShowProgress Then

         ' Aufruf von einem Thread
         Dim tLbl As ToolStripStatusLabel = sSt.Items(0)
         Dim tPb As ToolStripProgressBar = sSt.Items(1)

         If sSt.Parent.InvokeRequired Then
            sSt.Parent.Invoke(Sub()
                                 tLbl.Visible = False
                                 tPb.Value = 0
                                 tPb.Visible = True
                                 tPb.Size = New Size(sSt.Parent.Width - 35, sSt.Items(1).Height)
                              End Sub)
         Else
            tLbl.Visible = False
            tPb.Value = 0
            tPb.Visible = True
            tPb.Size = New Size(sSt.Parent.Width - 35, sSt.Items(1).Height)
         End If

      End If
   End Sub

   ''' <summary>
   ''' Counterpart to StartProgressBar and run whatever ShowProgress says: shows the label again and
   ''' resets and hides the bar, on the UI thread when needed.
   ''' </summary>
   Public Sub StopProgressBar(ByVal sSt As StatusStrip)

      'Aufruf vom selben Thread oder vom UI Thread
      Dim tLbl As ToolStripStatusLabel = sSt.Items(0)
      Dim tPb As ToolStripProgressBar = sSt.Items(1)

      If sSt.Parent.InvokeRequired Then
         sSt.Parent.Invoke(Sub()
                              tLbl.Visible = True
                              tPb.Value = 0
                              tPb.Visible = False
                           End Sub)
      Else
         tLbl.Visible = True
         tPb.Value = 0
         tPb.Visible = False
      End If
   End Sub

   ''' <summary>
   ''' Advances the bar one step toward max, which is set again on every call. Once the value
   ''' reaches the maximum, further calls change nothing, so with max 50 and 60 calls the bar stops
   ''' at 50. Errors are reported without stopping the caller.
   ''' </summary>
   Public Sub UpdateProgressBar(ByVal sSt As StatusStrip, ByVal max As Integer)
      Try
         Dim tPb As ToolStripProgressBar = sSt.Items(1)
         tPb.Maximum = max

         If tPb.Value = tPb.Maximum Then Exit Sub

         If sSt.Parent.InvokeRequired Then
            sSt.Parent.Invoke(Sub()
                                 tPb.Value += 1
                              End Sub)
         Else
            tPb.Value += 1
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(UpdateProgressBar), MessageBoxIcon.Error)
      End Try
   End Sub

   ''' <summary>
   ''' Entry point for status text from any thread. The label's strip must sit directly on a Form,
   ''' and that form is used to pass the call to UpdateStatus on the UI thread.
   ''' </summary>
   Public Sub UpdateStatusLabel(ByVal sLine As String, ByVal tssl As ToolStripStatusLabel, Optional ByVal IsError As Boolean = False)

      Try
         Dim frm As Form = CType(tssl.GetCurrentParent.Parent, Form)

         If frm.InvokeRequired Then
            frm.Invoke(Sub()
                          UpdateStatus(sLine, tssl, IsError)
                       End Sub)
         Else
            UpdateStatus(sLine, tssl, IsError)
         End If

      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(UpdateStatusLabel), MessageBoxIcon.Error)
      End Try

   End Sub

   ''' <summary>
   ''' Sets the text and colours the strip red for errors, blue otherwise. On the form named
   ''' FormFirst it also handles the open-folder picture box. The box is hidden on error, and shown
   ''' when the text names an existing file between angle brackets whose extension is not .cfg or
   ''' .json. In this method it is hidden only in the error branch.
   ''' </summary>
   Private Sub UpdateStatus(sLine As String, ByVal tssl As ToolStripStatusLabel, ByVal isError As Boolean)

      Try
         tssl.Text = sLine

         Dim frm As Form = CType(tssl.GetCurrentParent.Parent, Form)
         ' Searches the whole form recursively for PbOpenFolder; forms without it skip the
         ' picture box logic.
         Dim pboxOpenFolder As PictureBox = If(frm?.Controls.Find("PbOpenFolder", True).FirstOrDefault(), Nothing)

         Select Case isError
            Case True
               tssl.GetCurrentParent.BackColor = Color.Red
               If frm?.Name.ToUpper = "FORMFIRST" AndAlso Not pboxOpenFolder Is Nothing Then
                  pboxOpenFolder.Visible = False
               End If
            Case Else
               tssl.GetCurrentParent.BackColor = Color.FromArgb(0, 151, 186)
               Try

                  If frm?.Name.ToUpper = "FORMFIRST" AndAlso Not pboxOpenFolder Is Nothing Then
                     Select Case tssl.Text
                        Case ""

                        Case Else
                           Dim workStr = tssl.Text
                           ' Takes the text between the first < and the first >, so Saved
                           ' <D:\Out\part.xlsx> yields D:\Out\part.xlsx. Text without both
                           ' brackets makes Substring throw; the inner Catch swallows that and the
                           ' picture box stays as it was.
                           Dim fileName As String = workStr.Substring(workStr.IndexOf("<") + 1, workStr.IndexOf(">") - workStr.IndexOf("<") - 1)
                           If File.Exists(fileName) Then
                              Select Case Path.GetExtension(fileName).ToUpper
                                 Case ".CFG", ".JSON"

                                 Case Else
                                    pboxOpenFolder.Visible = True
                              End Select
                           End If

                     End Select

                  End If

               Catch ex As Exception
               End Try
         End Select
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(UpdateStatus), MessageBoxIcon.Error)
      Finally
         ' Runs after errors too, so the new text and colour are painted at once.
         tssl.Owner.Refresh()
      End Try

   End Sub

   ''' <summary>
   ''' With multi-line comments each dimension item has its own entry, chosen by the 1-based
   ''' DimItemCounter: comments a, b, c with counter 2 give b, and too few entries give Nothing.
   ''' Otherwise all comments are joined without a separator, so a, b, c give abc.
   ''' </summary>
   Public Function GetComment(ByVal cDim As Characteristic) As String

      Try

         Select Case AppSettings.PCDMIS.MultiLineComments
            Case True
               If cDim.Comments.Count >= cDim.DimItemCounter Then
                  Return cDim.Comments(cDim.DimItemCounter - 1)
               Else
                  Exit Try
               End If
            Case Else
               Return String.Join("", cDim.Comments)
         End Select

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(GetComment), MessageBoxIcon.Error)
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Filters a copy of the list by output type, ignoring case, so the caller's list is not
   ''' touched. 0 drops REPORT and NONE, 1 drops STATS and NONE, 3 keeps only NONE, 4 keeps
   ''' everything, and 2 and any other value drop only NONE. A characteristic without OutType
   ''' compares as an empty string, so it passes every filter except 3. Nothing or an error gives an
   ''' empty list.
   ''' </summary>
   Public Function OutputByFeatureFilter(ByVal dimensionsList As List(Of Characteristic), ByVal filter As Integer) As List(Of Characteristic)

      ' Output ASCII
      Try
         If dimensionsList IsNot Nothing Then
            Dim result = dimensionsList.ToList

            Select Case filter
               Case 0
                  'Report -->
                  result = result.Where(Function(x) x.OutType?.ToUpper <> "REPORT" AndAlso x.OutType?.ToUpper <> "NONE").ToList
               Case 1
                  'Stats-Grafik -->
                  result = result.Where(Function(x) x.OutType?.ToUpper <> "STATS" AndAlso x.OutType?.ToUpper <> "NONE").ToList
               Case 2
                  'NONE -->
                  result = result.Where(Function(x) x.OutType?.ToUpper <> "NONE").ToList
               Case 3
                  'NICHT Nominale -->
                  result = result.Where(Function(x) x.OutType?.ToUpper = "NONE").ToList

               Case 4
                  ' Filter greift unwirksam
               Case Else
                  'nur Stats-Grafik -->
                  result = result.Where(Function(x) x.OutType?.ToUpper <> "NONE").ToList

            End Select

            Return result

         End If
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(OutputByFeatureFilter), MessageBoxIcon.Error)

      End Try
      Return New List(Of Characteristic)

   End Function

   ''' <summary>
   ''' Keeps only the characteristics marked Selected, in their order; Nothing in, or an error,
   ''' gives Nothing out.
   ''' </summary>
   Public Function OutputBySelected(ByVal dimensionsList As List(Of Characteristic)) As List(Of Characteristic)
      ' select nicht bei Quindos
      ' select bei Qdas und bei Pcdmis wird in Import-Routine festgelegt --> all selected
      '(function GetSelected(sLine) ... AppSettings.PCDmis.importSelectedOnly)

      Try
         If dimensionsList IsNot Nothing Then
            Return dimensionsList.Where(Function(x) x.Selected).ToList
         End If

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(OutputBySelected), MessageBoxIcon.Error)
      End Try

      Return Nothing
   End Function

   ''' <summary>
   ''' Removes, in place, every true-position entry except the combined result. Geometric-tolerance
   ''' commands keep POSITION, and feature-control-frame and legacy commands keep
   ''' TRUE_DIAM_LOCATION. The same list instance is returned, also after an error.
   ''' </summary>
   Public Function RemoveTruePosAxis(ByVal myList As List(Of Characteristic)) As List(Of Characteristic)
      ' Entfernt die Achsen zu True Position Werten - nur die zusammengefasste TP wird erhalten/anagezeigt
      Try
         myList.RemoveAll(Function(x) (x.IsGeoTolCommand AndAlso x.IsTruePosition AndAlso Not x.DimType = "POSITION") _
                             Or (x.IsFcfCommand AndAlso x.IsTruePosition AndAlso Not x.DimType = "TRUE_DIAM_LOCATION") _
                             Or (x.IsLegacyCommand AndAlso x.IsTruePosition AndAlso Not x.DimType = "TRUE_DIAM_LOCATION"))

         Return myList
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(RemoveTruePosAxis), MessageBoxIcon.Error)
         Return myList
      End Try
   End Function

   ''' <summary>
   ''' Produces the characteristics to export in three steps whose order matters: the feature filter
   ''' of the active export design, then the selection, then, for PCD imports with OutputTPAxisOnly,
   ''' removal of true-position axes. When the export type is neither ASCII nor EXCEL, the filter
   ''' stays -1 and the feature filter is skipped. The empty starting list is then passed on, so the
   ''' result is empty.
   ''' </summary>
   Public Function OutputList(ByVal dimensionsList As List(Of Characteristic)) As List(Of Characteristic)

      Try
         Dim Filter As Integer = -1
         Dim result As New List(Of Characteristic)

         If AppSettings.Export = ExportType.ASCII Then
            Filter = AsciiReport.FeatureFilter
         ElseIf AppSettings.Export = ExportType.EXCEL Then
            Filter = ExcelReport.FeatureFilter
         End If

         If Filter > -1 Then
            result = OutputByFeatureFilter(dimensionsList, Filter)
         End If
         result = OutputBySelected(result)
         If AppSettings.Import = ImportType.PCD AndAlso AppSettings.PCDMIS.OutputTPAxisOnly Then
            result = RemoveTruePosAxis(result)
         End If

         Return result

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(OutputList), MessageBoxIcon.Error)
      End Try
      Return New List(Of Characteristic)

   End Function

   ''' <summary>
   ''' When the program was started with parameters and a result type is given, the comma-separated
   ''' names INV, OOT, CRIT and OK, in any case, become a code. Its digits are the matching
   ''' GetQuantity grades 4, 3, 2 and 1 in descending order. Only the tested combinations are
   ''' recognised: OK,OOT gives 31, and all four names give 432 because the first test already
   ''' matches. A single name gives its grade, while anything else, such as INV,OOT or names with
   ''' spaces after the commas, gives 0. Without start parameters the quantity index from the
   ''' settings is returned.
   ''' </summary>
   Public Function SelectedQuantity(ByVal resultType As String) As Integer

      Try
         If AppStartParameter.Use AndAlso resultType IsNot Nothing Then
            Dim types As List(Of String) = resultType.ToUpper.Split(","c).ToList
            If types.Contains("INV") AndAlso types.Contains("OOT") AndAlso types.Contains("CRIT") Then Return 432
            If types.Contains("INV") AndAlso types.Contains("OOT") AndAlso types.Contains("OK") Then Return 431
            If types.Contains("INV") AndAlso types.Contains("CRIT") AndAlso types.Contains("OK") Then Return 421
            If types.Contains("OOT") AndAlso types.Contains("CRIT") Then Return 32
            If types.Contains("OOT") AndAlso types.Contains("OK") Then Return 31
            If types.Contains("CRIT") AndAlso types.Contains("OK") Then Return 21
            Select Case resultType.ToUpper
               Case "INV"
                  Return 4
               Case "OOT"
                  Return 3
               Case "CRIT"
                  Return 2
               Case "OK"
                  Return 1
               Case Else
                  Return 0
            End Select
         Else
            Return AppSettings.General.QuantityIndex
         End If

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(SelectedQuantity), MessageBoxIcon.Error)
      End Try
      Return 0
   End Function

   ''' <summary>
   ''' True when the current Windows identity is in the built-in Administrators role; with User
   ''' Account Control this holds only in an elevated process.
   ''' </summary>
   Function IsAdmin() As Boolean

      Dim id As WindowsIdentity = WindowsIdentity.GetCurrent()
      Dim principal As New WindowsPrincipal(id)
      Return principal.IsInRole(WindowsBuiltInRole.Administrator)
   End Function

   ''' <summary>
   ''' GetProcessesByName expects the name without path or .exe extension; the result is True when
   ''' at least one such process is running.
   ''' </summary>
   Public Function ProcesRunning(ByVal ProcesID As String) As Boolean
      Return Process.GetProcessesByName(ProcesID).Length > 0
   End Function

   ''' <summary>
   ''' An invalid format string in the settings makes ToString throw, and yyyy-MM-dd is used
   ''' instead.
   ''' </summary>
   Public Function GetDateFormat(ByVal d As Date) As String

      Try
         Return d.ToString(AppSettings.General.DateFormat)
      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(GetDateFormat), MessageBoxIcon.Error)
      End Try

      Return d.ToString("yyyy-MM-dd")

   End Function

   ''' <summary>
   ''' Reads the licence or licence request file through License and keeps the outcome in the global
   ''' LicenseInfo. Valid may be Nothing, and only an explicit value is returned, so an undetermined
   ''' licence and any error both count as invalid.
   ''' </summary>
   Function CheckLicense() As Boolean

      Try
         Dim lic As New Engine_PCDLRN.License

         LicenseInfo = New Engine_PCDLRN.License.LicenseInfos
         LicenseInfo = lic.ReadLicenseOrLicenseRequestFile(AppInformations)

         If Not LicenseInfo.Valid Is Nothing Then
            Return CBool(LicenseInfo.Valid)
         End If

      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(CheckLicense), MessageBoxIcon.Error)

      End Try

      Return False

   End Function

   ''' <summary>
   ''' GDI+ substitutes a default family when the requested font is not installed, so the created
   ''' font's name differs from the requested one; the comparison, ignoring case, detects that.
   ''' </summary>
   Function IsFontInstalled(ByVal fontName As String) As Boolean
      Using fontNew As New Font(fontName, 8)
         Return String.Compare(fontName, fontNew.Name, StringComparison.InvariantCultureIgnoreCase) = 0
      End Using
   End Function

   Public Function Screens() As Integer
      Return System.Windows.Forms.Screen.AllScreens.Length
   End Function

   ''' <summary>
   ''' Decides whether a saved window position and size can be restored. With one screen, a position
   ''' more than 8 pixels left of or above the origin is rejected. A size more than 16 pixels larger
   ''' than the primary screen is rejected, and so is a position farther than the primary screen's
   ''' width or height plus 8 from the origin. Example: on a 1920 x 1080 primary screen a width of
   ''' 1936 passes and 1937 fails. Errors leave the answer True.
   ''' </summary>
   Public Function CanUseWindowSettings(ByVal w As Window) As Boolean
      ' Surface pro = 2736 x 1824
      Try
         If System.Windows.Forms.Screen.AllScreens.Length <= 1 Then
            If w.LocX < -8 OrElse w.LocY < -8 Then
               Return False
            End If
         End If
         If w.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width + 16 OrElse
                 w.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height + 16 Then
            Return False
         End If
         If Math.Abs(w.LocX) > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width + 8 OrElse
                 Math.Abs(w.LocY) > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height + 8 Then
            Return False

         End If

      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(CanUseWindowSettings), MessageBoxIcon.Error)

      End Try
      Return True

   End Function

   ''' <summary>
   ''' Looks below sPath for a settings file with the same name as SettingsFile and puts it in
   ''' place. Subfolders are searched, top level only, in the reverse of the order GetDirectories
   ''' returns, and the first match is copied. Without a match, a file lying directly in sPath is
   ''' moved instead. Neither File.Copy nor MoveFile overwrites here, so an existing SettingsFile
   ''' makes them throw, and the method reports the error and returns False.
   ''' </summary>
   Public Function CopySettings(ByVal sPath As String) As Boolean
      ' ab Window 7 gäbe es die Funktion [Kopieren in settings fehlgeschlagen, Zugriff verweigert]

      Try
         Dim folders As String() = Directory.GetDirectories(sPath)
         For Each folder As String In folders.Reverse
            ' nur das .json File in den Folder-Ebenen
            For Each jsonFile In Directory.GetFiles(folder, "*.json", SearchOption.TopDirectoryOnly).ToList()
               If Path.GetFileName(jsonFile).Equals(Path.GetFileName(SettingsFile)) Then
                  File.Copy(jsonFile, SettingsFile)
                  Return File.Exists(SettingsFile)
               End If
            Next
         Next


         If File.Exists(Path.Combine(sPath, Path.GetFileName(SettingsFile))) Then
            My.Computer.FileSystem.MoveFile(Path.Combine(sPath, Path.GetFileName(SettingsFile)), SettingsFile)
         End If

         Return File.Exists(SettingsFile)
      Catch ex As Exception
         WriteErrorMessage(ex, True, NameOf(CopySettings), MessageBoxIcon.Error)
      End Try

      Return False
   End Function

   ''' <summary>
   ''' Detects Excel through the registry: the Excel.Application class under HKEY_CLASSES_ROOT must
   ''' have a CurVer subkey with a default value. The NoExcel start parameter forces False. A
   ''' missing CurVer key makes the null-conditional chain yield Nothing, and a missing default
   ''' value makes ToString throw; both end in False.
   ''' </summary>
   Public Function ExcelInstalled() As Boolean
      Try
         If Not AppStartParameter.NoExcel Then
            Using excelKey = My.Computer.Registry.ClassesRoot.OpenSubKey("Excel.Application", False)
               If excelKey IsNot Nothing Then
                  Using excelVers As RegistryKey = excelKey.OpenSubKey("CurVer", False)

                     Return Not excelVers?.GetValue("").ToString Is Nothing
                  End Using
               End If
            End Using
         End If
      Catch ex As Exception
         WriteErrorMessage(ex, False, NameOf(ExcelInstalled), MessageBoxIcon.Error)
      End Try

      Return False
   End Function

   ''' <summary>
   ''' Reads this assembly's TargetFrameworkAttribute and returns the value of its first named
   ''' argument as text. If the attribute or the argument is absent, the exception is swallowed and
   ''' Nothing is returned.
   ''' </summary>
   Public Function AssemblyFrameWork() As String

      Try
         Return Assembly.GetExecutingAssembly.CustomAttributes.FirstOrDefault(Function(a) a.AttributeType Is GetType(Runtime.Versioning.TargetFrameworkAttribute)).NamedArguments(0).TypedValue.Value.ToString
      Catch ex As Exception
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Returns the log path in WorkingPath after deleting any existing log there, so the next write
   ''' starts a fresh file. Access problems are shown in a topmost message box titled with this
   ''' method's name, taken from the current stack frame, and give Nothing.
   ''' </summary>
   Public Function GetLogFileName() As String
      ' create old logfile name

      Dim methodName As String = New StackTrace().GetFrame(0).GetMethod().Name

      Try
         Dim logFile As String = Path.Combine(WorkingPath, "VelviLin.log")
         If File.Exists(logFile) Then File.Delete(logFile)

         Return logFile

      Catch ex As UnauthorizedAccessException
            ShowOnTop(ex.Message, methodName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Catch ex As Exception
            ShowOnTop(ex.Message, methodName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return Nothing

   End Function

   ''' <summary>
   ''' Appends one entry to the log. A new file first gets a header line with the product name and
   ''' version, the version extended by the executable's private build part. The first line of the
   ''' entry gets a timestamp and a PRC: tag naming the calling member, unless it already starts
   ''' with PRC:. Example: called from LoadFile with the text Opened, the file receives //
   ''' d.MMM.yyyy HH:mm:ss; PRC: LoadFile, then Opened on its own line. The caller's list is changed
   ''' in place, and an empty list throws and ends in a message box.
   ''' </summary>
   Public Sub WriteLogFile(ByVal logText As List(Of String), <CallerMemberName> Optional caller As String = Nothing)

      Try
         Dim strDate As String = String.Format("{0} {1}", Format(Today, "d.MMM.yyyy"), Format(TimeOfDay, "HH:mm:ss"))

         ' Falls back to the default log path when GetLogFileName was not called or returned
         ' Nothing.
         If String.IsNullOrEmpty(LogFileName) Then
            LogFileName = Path.Combine(WorkingPath, "VelviLin.log")
         End If

         If Not File.Exists(LogFileName) Then
            ' add info to 1. line
            Using writer As New StreamWriter(LogFileName, True)
               Dim BuildNumber As String = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath).FilePrivatePart.ToString()
               Dim appVersion = System.Windows.Forms.Application.ProductVersion & "." & BuildNumber

               ' append to existing File
               writer.WriteLine($"/// {System.Windows.Forms.Application.ProductName} {appVersion} ///")
            End Using
         End If

         ' The tag is inserted before the timestamp is added, so the timestamp lands on the PRC
         ' line, which becomes the first line written.
         If Not logText(0).StartsWith("PRC:") Then logText.Insert(0, String.Format("PRC: {0}", caller))
         logText(0) = String.Format("// {0}; {1}", strDate, logText(0))

         File.AppendAllLines(LogFileName, logText)

      Catch ex As Exception
         MessageBox.Show(ex.Message, "Error writing log file", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

End Module
