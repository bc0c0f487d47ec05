''' <summary>
''' Holds the numbers ResultOk uses to map a measurement number to a cell: Item is the first index,
''' Offset the step per number, and Offs0 the derived index.
''' </summary>
Public Class ClsMeasNum
    Private _ColType As Boolean, _Item As Integer, _SRow As Integer, _SCol As Integer, _CurNum As Integer, _NewNum As Integer, _Offset As Integer, _Offs0 As Integer
    ''' <summary>
    ''' True means Offs0 is a row index under the fixed column SCol; False means Offs0 is a column
    ''' index on the fixed row SRow.
    ''' </summary>
    Public Property ColType As Boolean
        Get
            Return _ColType
        End Get
        Set(ByVal value As Boolean)
            _ColType = value
        End Set
    End Property
    Public Property Item As Integer
        Get
            Return _Item
        End Get
        Set(ByVal value As Integer)
            _Item = value
        End Set
    End Property
    Public Property SRow As Integer
        Get
            Return _SRow
        End Get

        Set(ByVal value As Integer)
            _SRow = value
        End Set
    End Property
    Public Property SCol As Integer
        Get
            Return _SCol
        End Get
        Set(ByVal value As Integer)
            _SCol = value
        End Set
    End Property
    ''' <summary>
    ''' The number from the previous attempt; ResultOk compares NewNum with it to accept a repeated
    ''' entry on an occupied cell.
    ''' </summary>
    Public Property CurNum As Integer
        Get
            Return _CurNum
        End Get
        Set(ByVal value As Integer)
            _CurNum = value
        End Set
    End Property
    Public Property NewNum As Integer
        Get
            Return _NewNum
        End Get
        Set(ByVal value As Integer)
            _NewNum = value
        End Set
    End Property
    Public Property Offset As Integer
        Get
            Return _Offset
        End Get
        Set(ByVal value As Integer)
            _Offset = value
        End Set
    End Property
    ''' <summary>
    ''' Written by ResultOk as NewNum * Offset + Item - Offset before each cell lookup.
    ''' </summary>
    Public Property Offs0 As Integer
        Get
            Return _Offs0
        End Get
        Set(ByVal value As Integer)
            _Offs0 = value
        End Set
    End Property
End Class
Friend Class Current


End Class
