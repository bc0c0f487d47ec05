''' <summary>
''' Records the result of one export: the file, copy and sheet used, its number (0 until set), any
''' error text, and the success and repeat-pass flags.
''' </summary>
Public Class XlExport
    Public Property File As String
    Public Property Copy As String
    Public Property Sheet As String
    ''' <summary>
    ''' Brackets are needed because Error is a Visual Basic keyword.
    ''' </summary>
    Public Property [Error] As String
    Public Property Number As Integer
    ''' <summary>
    ''' Seconde occurrence (quand on met à jour plusieurs scripts de comptage).
    ''' </summary>
    Public Property IsSecond As Boolean
    ''' <summary>
    ''' Si la lecture du fichier Excel s'est correctement effectuée.
    ''' </summary>
    Public Property Success As Boolean
End Class
