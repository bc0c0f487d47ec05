''' <summary>
''' Describes one loop of numbered items through its ID, LoopType, start and end numbers, counters,
''' skipped numbers and flags.
''' </summary>
Public Class ClsLoop

    Public Property ID() As String
    Public Property Type() As LoopType
    Public Property StartNo() As Integer
    Public Property EndNo() As Integer
    Public Property UsedCounter() As Integer
    ''' <summary>
    ''' anche da qui c'è usedCounter, 
    ''' ma se in loop eseguo come da vb-rubrica
    ''' seppure il counter funzione solo il total item start = A1
    ''' anche con A1 multipli (con 4 fori)
    ''' </summary>
    ''' <returns></returns>
    Public Property SkipNo() As List(Of Integer)
    Public Property Start() As Boolean
    Public Property [End]() As Boolean
    ''' <summary>
    ''' Each entry is itself a ClsLoop, so loops can nest as a tree to any depth.
    ''' </summary>
    Public Property [SubLoop]() As List(Of ClsLoop)
    Public Property Items() As Dictionary(Of String, Integer)


    ''' <summary>
    ''' Needs Items to be set, because the item count is part of the text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{Type}; {ID}>; Items={Items.Count}>; End={[End]}>"
    End Function

End Class
