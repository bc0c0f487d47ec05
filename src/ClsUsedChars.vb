Imports System.ComponentModel

''' <summary>
''' Wraps a bindable list of ClsUsedCharacteristics; the parameterless constructor leaves Source as
''' Nothing, so code that binds it must use the list constructor or set Source itself.
''' </summary>
Public Class ClsUsedChars

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(allChars As BindingList(Of Characteristic))
        Source = GetUsedSource(allChars)
    End Sub

#End Region

    Public Property Source As BindingList(Of ClsUsedCharacteristics)

    Private Function GetUsedSource(allChars As BindingList(Of Characteristic)) As BindingList(Of ClsUsedCharacteristics)
        Return New BindingList(Of ClsUsedCharacteristics)
    End Function

End Class

Public Class ClsUsedCharacteristics

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(chars As Characteristic)
        Characteristic = chars
    End Sub

#End Region

#Region "Public Properties"

    Public Property Characteristic As Characteristic

    Public Property ColCounter As Integer

    Public Property CharColor As Color

    Public Property IsSelected As Boolean

    ''' <summary>
    ''' Joins CharID and the characteristic's text with one space, e.g. CharID "7" and a
    ''' characteristic shown as "Flatness" gives "7 Flatness"; a Nothing Characteristic yields "7 "
    ''' because interpolation renders Nothing as empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{CharID} {Characteristic}"
    End Function

    Public Property CharID As String

    Public Property CharCounter As Integer
#End Region

End Class
