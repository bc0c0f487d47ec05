Imports System.ComponentModel
Imports VelviLin.UnitIni
Imports Newtonsoft.Json.Linq
Imports Engine
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsx
Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports VelviLin.UnitReporting
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.Xls
Imports System.Media

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Unlike the WithEvents fields, this NotifyIcon cannot be named in a Handles clause, so its
    ''' events need AddHandler. A NotifyIcon that is neither hidden nor disposed can leave a stale
    ''' icon in the notification area after the process ends, until the pointer passes over it.
    ''' </summary>
    Private trayIcon As NotifyIcon
    Friend WithEvents BtQdas As Button
    Friend WithEvents BtExcel As Button
    Friend WithEvents LineEndExcel As PictureBox
    Friend WithEvents BtGeneral As Button
    Friend WithEvents LblResetSettings As Label
    Friend WithEvents LblExcelConnection As Label
    Friend WithEvents ChbExcelInterop As CheckBox
    Friend WithEvents LblInternalPosReporting As Label
    Friend WithEvents ChbInternalPosReporting As CheckBox
    Friend WithEvents DgvReportDataCol1 As DataGridViewTextBoxColumn
    Friend WithEvents DgvReportDataCol2 As DataGridViewCheckBoxColumn
    Friend WithEvents DgvReportDataCol3 As DataGridViewTextBoxColumn
    Friend WithEvents DgvReportDataCol4 As DataGridViewTextBoxColumn
    Friend WithEvents XlTraceFieldName As DataGridViewTextBoxColumn
    Friend WithEvents XlTraceFieldUse As DataGridViewCheckBoxColumn
    Friend WithEvents XlTraceFieldCol As DataGridViewTextBoxColumn
    Friend WithEvents XlTraceFieldRow As DataGridViewTextBoxColumn
    Friend WithEvents PanDateFormat As Panel
    Friend WithEvents LbDateFormatExample As Label
    Friend WithEvents LbXlOutputPath As Label
    Friend WithEvents LbXlOutputFile As Label
    Friend WithEvents LbXlOutputFileNameExample As Label
    Friend WithEvents TbXlOutputPath As CustControl.CustomTextBox
    Friend WithEvents BtXlOutputPath As Button
    Friend WithEvents LbXlOutputFileName As Label
    Friend WithEvents TlpXlOutputFile As TableLayoutPanel
    Friend WithEvents CbXlOutputFileName1 As CustomComboBox
    Friend WithEvents CbXlOutputFileName2 As CustomComboBox
    Friend WithEvents CbXlOutputFileName3 As CustomComboBox
    Friend WithEvents CbXlOutputFileName4 As CustomComboBox
    Friend WithEvents CbXlOutputFileName5 As CustomComboBox
    Friend WithEvents LbXlOutputFileSeparator As Label
    Friend WithEvents CbXlOutputFileSeparator As CustomComboBox
    Friend WithEvents LbUseXlOutputFileCounter As Label
    Friend WithEvents ChbUseXlOutputFileCounter As CheckBox
    Friend WithEvents LblAutoOpenTargetFile As Label
    Friend WithEvents ChbAutoOpenTargetFile As CheckBox
    Friend WithEvents TbSearch As CustControl.SearchBox
    Friend WithEvents ChbUseAxisLetterEx As CheckBox
    Friend WithEvents DgvCharacteristicsCol1 As DataGridViewTextBoxColumn
    Friend WithEvents DgvCharacteristicsCol2 As DataGridViewTextBoxColumn
    Friend WithEvents Hidden As DataGridViewTextBoxColumn
    ''' <summary>
    ''' A LinkLabel only reports a click through its LinkClicked event; anything that opens is up to
    ''' the handler. LinkVisited stays False unless code sets it.
    ''' </summary>
    Friend WithEvents LnkReadme As LinkLabel
    Friend WithEvents LnkManual As LinkLabel
    Friend WithEvents LbSheetName As Label
    Friend WithEvents TbSheetName As CustControl.CustomTextBox
    Friend WithEvents LnkIdeaCentre As LinkLabel
    Friend WithEvents TlpLicense As TableLayoutPanel
#Region " Variable Declarations "
    ''' <summary>
    ''' Starts as Nothing. VB string operators and Len treat Nothing like a zero-length string, but
    ''' calling an instance member such as Trim on it throws NullReferenceException.
    ''' </summary>
    Private routineName As String
    ''' <summary>
    ''' These three Boolean instance fields start as False whenever a FormFirst instance is created,
    ''' and they keep their values for the life of that instance.
    ''' </summary>
    Private formIsLoaded As Boolean
    Private fromUserChanged As Boolean
    Private settingsPageLoaded As Boolean
    ''' <summary>
    ''' Stays Nothing until a list is assigned, so calling Add or Contains before that throws
    ''' NullReferenceException. Once created, a List(Of String) accepts duplicate entries and keeps
    ''' them in insertion order.
    ''' </summary>
    Private showedItems As List(Of String)
    'PCDmis
    ''' <summary>
    ''' Defaults to 0 until assigned, so a 0 here cannot by itself be told apart from a value that
    ''' was never set.
    ''' </summary>
    Private PcdTerminationType As Integer
    'Form Closing
    Private timerCloseApp As Timer
    Private timerCloseInLoop As Timer
    ''' <summary>
    ''' FormWindowState's default is Normal, whose underlying value is 0, so this field reads as
    ''' Normal until something assigns Minimized or Maximized.
    ''' </summary>
    Private winStateBeforeMinimize As FormWindowState
    'Language
    Private dataGrd As DataGridView
    ''' <summary>
    ''' Holds Nothing until a DataGridViewCellStyle is assigned, so reading properties such as
    ''' BackColor from it before then throws NullReferenceException.
    ''' </summary>
    Private pcdCellStyle As DataGridViewCellStyle
    ''' <summary>
    ''' Color is a structure whose default is Color.Empty, not Black, so IsEmpty stays True until a
    ''' real colour is stored here.
    ''' </summary>
    Private searchBoxOriginalBorderColor As Color
#End Region
End Class
