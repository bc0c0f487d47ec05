Imports Telerik.Windows.Documents.Spreadsheet.Model

''' <summary>
''' Holds file-dialog options with empty-string defaults, and a ClsPosReporting record of a use
''' flag, an integer and axis names.
''' </summary>
Public Class OpenFileDlg
    Public Property MultiSelect As Boolean
    Public Property Filter As String = ""
    Public Property InitDir As String = ""
    Public Property DefaultExt As String = "" 'xlsx o txt...
End Class


Public Class ClsPosReporting
    Public Property Use As Boolean
    Public Property Data As Integer
    Public Property Axes() As String()

    Public Overrides Function ToString() As String
        ' Needs Axes to be set before it is called.
        Return $"AXIS: {String.Join(",", Axes)} - USE: {Use} - DATA: {Data}"
    End Function
End Class
