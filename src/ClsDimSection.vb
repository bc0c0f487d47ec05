Imports Telerik.Windows.Documents.Spreadsheet.Model

''' <summary>
''' Ties a string-to-integer item dictionary to the ClsLoop that governs it, with an InLoop flag.
''' </summary>
Public Class ClsDimSection
    ''' <summary>
    ''' Contiene tutto ciò che riguarda le dimensioni inziali e finali di una sezione suddivisa in campi
    ''' 1)  la prima dimensione (start) che determina la sezione delle dimensioni
    ''' 2)  l'ultima dimensione (endNo) che è la prima dopo la sezione delle dimensioni
    ''' 3)  le dimensioni intermedie possono essere start, end, skipped o used perchè rientrano in campi di una stessa caratteristica
    ''' </summary>

    Public Property Items() As Dictionary(Of String, Integer)
    Public Property [Loop] As ClsLoop
    Public Property InLoop As Boolean

    ''' <summary>
    ''' The summary reads Type, ID and End from Loop and the count of Items, so both must be set
    ''' before calling it or a NullReferenceException follows.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{[Loop].Type}; {[Loop].ID}>; Items={Items.Count}>; End={[Loop].[End]}>"
    End Function
End Class
