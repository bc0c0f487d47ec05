' Declares five grid column fields on the designer-generated FormFirst form, all WithEvents so the
' class can attach handlers to them with Handles clauses.
Imports System.ComponentModel
Imports VelviLin.ConfigData
Imports VelviLin.Enums
Imports VelviLin.STypes
Imports System.Runtime.InteropServices
Imports VelviLin.Defaults
Imports PCDLRN
Imports VelviLin.CustControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents CharCount As DataGridViewTextBoxColumn
    Friend WithEvents CharColor As DataGridViewTextBoxColumn
    ''' <summary>
    ''' The only checkbox column among these fields; the others are text columns.
    ''' </summary>
    Friend WithEvents CharCheck As DataGridViewCheckBoxColumn
    Friend WithEvents CharName As DataGridViewTextBoxColumn
    Friend WithEvents CharNum As DataGridViewTextBoxColumn

End Class
