' Holds a bindable list of characteristic objects, plus a set of open-file dialog options whose
' text settings default to empty strings.
Imports System.ComponentModel
Imports VelviLin.CustControl

Public Class IdSheetRng
    Public Xrng As New BindingList(Of ClsCharacteristics)
End Class

Public Class OpenFileDlg


    Public Property MultiSelect As Boolean
    Public Property Filter As String = ""
    Public Property InitDir As String = ""
    Public Property DefaultExt As String = ""

End Class
