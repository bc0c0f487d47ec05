Imports System.IO

''' <summary>
''' Turns the process's command-line arguments into one object holding the import source, export
''' format, filter, file paths and switches. GetAppStartParameters is the entry point: it drops the
''' executable name, picks a parsing style, hands the arguments to OldParameters (fixed positions,
''' slash-prefixed) or NewParameters (Key:Value pairs), then sets Use through HasStartParameter.
''' Each parser returns a new instance rather than filling the one it is called on. An exception
''' inside a parser yields an instance with all defaults. The property names double as accepted
''' keys, found by reflection.
''' </summary>
Public Class ClsStartParameter
  Public Property Use As Boolean
  Public Property Import As ImportType = ImportType.Null
  Public Property Export As ExportType = ExportType.Null
  Public Property Filter As FilterType = FilterType.Null
  Public Property ResultType As String
  Public Property SecondResultType As String
  ''' <summary>
  ''' -1 means not given; NewParameters replaces it only with a parsable integer, so PcdCmdMode:2
  ''' gives 2 and PcdCmdMode:x leaves -1.
  ''' </summary>
  Public Property PcdCmdMode As Integer = -1
  ''' <summary>
  ''' Also -1 when absent, but a TPAxisOnly key whose value is not a number, such as a bare
  ''' TPAxisOnly argument, sets 1.
  ''' </summary>
  Public Property TPAxisOnly As Integer = -1
  Public Property QdasFile As String
  Public Property QuindosFile As String
  Public Property ExcelFile As String
  Public Property SecondExcelFile As String
  Public Property AsciiConfig As String
  Public Property ExcelConfig As String
  Public Property OutputPath As String
  Public Property QdasMeasNum As String
  Public Property Logging As Boolean
  Public Property AutoExit As Boolean
  Public Property PcdOnline As Boolean
  Public Property NoExcel As Boolean
  Public Property NoPcDmis As Boolean
  Public Property Settings As Boolean
  Public Property OpenExcelFile As Boolean

  Public Function GetAppStartParameters() As ClsStartParameter
    Dim sp As New ClsStartParameter
    Try
      ' Skip(1) drops the executable path, so p(0) is the first user argument; OldParameters
      ' indexes into this array.
      Dim p = Environment.GetCommandLineArgs.Skip(1).ToArray
      If Debugger.IsAttached Then
        ' Under a debugger, every "^" followed by a line break is removed from each argument, and
        ' arguments left blank are dropped.
        p = p.Select(Function(x) x.Replace($"^{ControlChars.NewLine}", "")).
            Where(Function(i) Not String.IsNullOrWhiteSpace(i)).
            ToArray()
      End If
      Dim oldPars As Boolean = p.Any(Function(x) x.Contains("/"c))
      If oldPars Then
        Dim props = New ClsStartParameter().GetType().GetProperties.Select(Function(x) x.Name).ToArray
        Dim newProps = p.Select(Function(x) x.Split(":"c)(0)).ToArray
        ' A slash anywhere suggests the legacy style, but new style wins if any argument's text
        ' before its first colon names a property (ignoring case) or a flag word; e.g. Import:PCD
        ' with ExcelFile:C:/r.xlsx contains a slash but still goes to NewParameters.
        Dim ok = newProps.Intersect(props, StringComparer.InvariantCultureIgnoreCase).ToArray
        Dim otherProps As String() = {"LOG", "LOGGING", "DEBUG", "SETTINGS", "SHOWSETTINGS"}
        If ok.Length > 0 OrElse otherProps.Any(Function(x) newProps.Contains(x, StringComparer.InvariantCultureIgnoreCase)) Then
          oldPars = False
        End If
      End If

      If p.Length > 0 Then
        sp = If(oldPars, OldParameters(p), NewParameters(p))
      End If

      sp.Use = HasStartParameter(sp)
    Catch ex As Exception : Debugger.Break()
    End Try

    Return sp
  End Function

  Private Function Props() As String()
    Dim sp As New ClsStartParameter
    If sp Is Nothing Then Return Nothing

    Return sp.GetType().GetProperties.Select(Function(x) x.Name).ToArray
  End Function

  Private Function NewParameters(p As String()) As ClsStartParameter
    Dim sp As New ClsStartParameter
    Try
      ' The key is the text before the first colon and the value is everything after it, so
      ' ExcelFile:C:\r.xlsx gives C:\r.xlsx, and a bare LOG is both key and value. Duplicate keys
      ' of the same case make ToDictionary throw, and the catch then returns defaults.
      Dim dic = p.ToDictionary(Function(x) x.Split(":"c)(0), Function(v) v.Substring(v.IndexOf(":"c) + 1))
      For Each kvp In dic
        Dim cSw As String = kvp.Key.ToUpper
        Select Case cSw
          Case "IMPORT"
            Dim imp As ImportType
            ' When no prefix matches, imp keeps the enum's zero value, which is still assigned.
            Select Case True
              Case kvp.Value.ToUpper.StartsWith("PCD") : imp = ImportType.PCD
              Case kvp.Value.ToUpper.StartsWith("QDA") : imp = ImportType.QDAS
              Case kvp.Value.ToUpper.StartsWith("QUI") : imp = ImportType.QUINDOS
            End Select
            sp.Import = imp
          Case "EXPORT"
            ' Only values starting with EXC give EXCEL; anything else, even empty, gives ASCII.
            Dim exp As ExportType = If(kvp.Value.ToUpper.StartsWith("EXC"), ExportType.EXCEL, ExportType.ASCII)
            sp.Export = exp
          Case "FILTER"
            Dim fVal = kvp.Value
            Dim nVal As Integer
            ' The integer check keeps CType from throwing on text, so Filter:2 becomes FilterType
            ' value 2, while Filter:BOTH is ignored and Filter stays Null.
            If Integer.TryParse(fVal, nVal) Then
              Dim filter As FilterType = CType(kvp.Value, FilterType)
              sp.Filter = filter
            End If
          Case "LOG", "LOGGING", "DEBUG"
            sp.Logging = True
          Case "SHOWSETTINGS", "SETTINGS"
            sp.Settings = True
          Case "ONLINE"
            sp.PcdOnline = True
          Case "TPAXISONLY"
            sp.TPAxisOnly = If(Integer.TryParse(kvp.Value, Nothing), Integer.Parse(kvp.Value), 1)
          Case Else
            ' Other keys match property names ignoring case. Boolean properties become True
            ' whatever the value, so AutoExit:no still sets AutoExit. Integer properties take the
            ' value only if it parses, the rest take the raw string, and unknown keys are ignored.
            Dim ppr = sp.GetType().GetProperty(kvp.Key, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.IgnoreCase)
            If ppr IsNot Nothing AndAlso dic.Keys.Contains(ppr.Name, StringComparer.InvariantCultureIgnoreCase) Then
              If ppr.PropertyType Is GetType(Boolean) Then
                ppr.SetValue(sp, True)
              ElseIf ppr.PropertyType Is GetType(Integer) Then
                If Integer.TryParse(kvp.Value, Nothing) Then
                  ppr.SetValue(sp, Integer.Parse(kvp.Value))
                End If
              Else
                ppr.SetValue(sp, kvp.Value)
              End If
            End If
        End Select
      Next
    Catch ex As Exception : Debugger.Break()
      sp = New ClsStartParameter
    End Try
    Return sp
  End Function

  ''' <summary>
  ''' Fills the instance it is called on, and its result is always False. The Contains check needs
  ''' keys in the property's exact case, although the lookup after it ignores case.
  ''' </summary>
  Private Function CalculateArgs(p As String()) As Boolean
    Try
      Dim d = p.ToDictionary(Function(x) x.Split(":"c)(0), Function(v) v.Substring(v.IndexOf(":"c) + 1))
      For Each prop In Props()
        Dim ppr = Me.GetType().GetProperty(prop, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.IgnoreCase)
        If ppr IsNot Nothing AndAlso d.Keys.Contains(ppr.Name) Then
          Dim par = d.FirstOrDefault(Function(x) x.Key.ToUpper.Equals(ppr.Name.ToUpper))
          If ppr.PropertyType Is GetType(Boolean) Then
            ppr.SetValue(Me, True)
          ElseIf ppr.PropertyType Is GetType(Integer) Then
            Dim int As Integer
            If Integer.TryParse(par.Value, int) Then
              Dim i As Integer = Integer.Parse(par.Value)
              ppr.SetValue(Me, i)
            End If
          ElseIf ppr.PropertyType Is GetType(ImportType) Then
            Dim imp As ImportType
            Select Case True
              Case par.Value.ToUpper.StartsWith("PCD") : imp = ImportType.PCD
              Case par.Value.ToUpper.StartsWith("QDA") : imp = ImportType.QDAS
              Case par.Value.ToUpper.StartsWith("QUI") : imp = ImportType.QUINDOS
            End Select
            ppr.SetValue(Me, imp)
          ElseIf ppr.PropertyType Is GetType(ExportType) Then
            Dim exp = If(par.Value.ToUpper.StartsWith("EXC"), ExportType.EXCEL, ExportType.ASCII)
            ppr.SetValue(Me, exp)
          ElseIf ppr.PropertyType Is GetType(FilterType) Then
            ppr.SetValue(Me, CType(par.Value, FilterType))
          Else
            ppr.SetValue(Me, par.Value)
          End If
        End If
      Next
    Catch ex As Exception : Debugger.Break()
    End Try
    Return False
  End Function

  ''' <summary>
  ''' pp is compared with the upper-cased argument, so it must be upper case; FILTER matches both
  ''' filter:1 and /Filter:1.
  ''' </summary>
  Private Function ParFound(s As String, pp As String) As Boolean
    Return s.ToUpper.StartsWith(pp) OrElse s.ToUpper.StartsWith("/" & pp)
  End Function

  Public Function HasStartParameter(sp As ClsStartParameter) As Boolean
    ' A settings request always reports no start parameters, whatever else was passed.
    If sp.Settings Then Return False
    Dim strProps = sp.GetType.GetProperties.Where(Function(x) x.PropertyType Is GetType(String)).ToDictionary(Function(x) x.Name, Function(y) y.GetValue(sp)?.ToString)
    Dim hasFiles As Boolean = strProps.Any(Function(x) Not String.IsNullOrEmpty(x.Value))
    ' AndAlso binds tighter than OrElse, so any Export other than 0 gives True by itself, while
    ' Import counts only when some string property is non-empty.
    Return hasFiles AndAlso sp.Import <> 0 OrElse sp.Export <> 0
  End Function

  Private Function OldParameters(p As String()) As ClsStartParameter
    Dim sp As New ClsStartParameter
    Try
      ' Arguments are positional: p(0) is the mode switch, p(1) the Excel file, p(2) the config,
      ' p(3) the result option, then the second file and filter. Without the Excel file and config
      ' the export is ASCII.
      Select Case p(0).ToUpper
        Case "/A"
          sp.AutoExit = True
          sp.Import = ImportType.PCD

        Case "/O"
          sp.AutoExit = True
          sp.PcdOnline = True

        Case "/M"
          sp.AutoExit = True
          sp.Import = ImportType.PCD

        Case "/Q"
          sp.Import = ImportType.QDAS
      End Select

      If p.Length > 2 AndAlso p(1) IsNot Nothing AndAlso p(2) IsNot Nothing Then
        sp.Export = ExportType.EXCEL
        ' Text after the first slash is kept, so /C:\r.xlsx gives C:\r.xlsx; with no slash,
        ' IndexOf returns -1 and the whole argument is kept.
        sp.ExcelFile = p(1).Substring(p(1).IndexOf("/") + 1)
        Dim sCfg As String = p(2).Substring(p(2).IndexOf("/") + 1)
        ' A .cfg file is converted to a .json file of the same name unless that file exists, and
        ' the .json path is used. A .json path is used only if it exists, and other extensions
        ' leave ExcelConfig unset.
        Select Case Path.GetExtension(sCfg).ToUpper
          Case ".CFG"
            Dim jCfg = Path.ChangeExtension(sCfg, ".json")
            If Not File.Exists(jCfg) Then CfgToJson.Mdl_ConvertCfgToJson.Convert(sCfg)
            sp.ExcelConfig = jCfg
          Case ".JSON"
            If File.Exists(sCfg) Then sp.ExcelConfig = sCfg
        End Select
      Else
        sp.Export = ExportType.ASCII
      End If

      If p.Length > 3 AndAlso p(3) IsNot Nothing Then

        ' The filter argument is p(4) normally, p(5) for ALO because p(4) holds the second Excel
        ' file.
        Dim filterIndex As Integer = 0
        Select Case p(3).Substring(p(3).IndexOf("/") + 1).ToUpper

          Case "ALL"
            filterIndex = 4

          Case "ALO"
            filterIndex = 5
            sp.SecondResultType = "OOT,CRIT"
            If p.Length > 4 AndAlso Not String.IsNullOrEmpty(p(4)) AndAlso File.Exists(p(4)) Then
              sp.SecondExcelFile = p(4)
            End If

          Case "OOT"
            filterIndex = 4
            sp.ResultType = "OOT"
          Case Else
            filterIndex = 4
        End Select
        ' BOTH applies once a result option is present and is replaced only when the filter
        ' argument exists; e.g. six arguments with ALO read p(5), where /3 gives STAT.
        sp.Filter = FilterType.BOTH
        If filterIndex > 0 AndAlso p.Length > filterIndex Then
          ' Split takes the text after the first slash, so an argument without one throws and the
          ' catch returns defaults.
          sp.Filter = ChangeFilter(p(filterIndex).Split("/"c)(1))
        End If
      End If


    Catch ex As Exception : Debugger.Break()
      sp = New ClsStartParameter
    End Try
    Return sp
  End Function

  Private Function ChangeFilter(oldFilter As String) As FilterType
    Try
      ' Legacy codes 1, 2 and 3 map to BOTH, REPORT and STAT; any other text falls back to BOTH.
      Select Case oldFilter
        Case "1"
          Return FilterType.BOTH
        Case "2"
          Return FilterType.REPORT
        Case "3"
          Return FilterType.STAT
        Case Else
          Return FilterType.BOTH
      End Select
    Catch ex As Exception : Debugger.Break()
    End Try
    Return FilterType.BOTH
  End Function
End Class
