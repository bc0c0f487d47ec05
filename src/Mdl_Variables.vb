' Holds the program's shared state as public module fields that the rest of the application reads
' and writes directly, instead of passing values between methods. Start-up argument parsing in
' StartArgs sets the run flags here and may replace ExcelReport and write into AppSettings. Fields
' without an initializer start as Nothing, False or zero until something assigns them.
Imports VelviLin.Garrolor.Automation
Imports Engine_PCDLRN
Imports PCDLRN
Imports Engine_PCDLRN.License
Imports System.ComponentModel
Imports System.Reflection

Module Mdl_Declarations

    Public WorkingPath As String
    Public LicenseValid As Boolean

    Public PcdComments As List(Of String)

    ''' <summary>
    ''' AutoExit, DebugMode, PcdOnline and ShowSettingsPage are set to True by StartArgs when their
    ''' switch appears; nothing in StartArgs sets them back to False, so a failed old-style parse
    ''' keeps any flag it already set.
    ''' </summary>
    Public AutoExit As Boolean
    Public DebugMode As Boolean
    Public PcdOnline As Boolean
    ''' <summary>
    ''' Written by HasStartParameter: True unless NoPcDmis is set and every start parameter value is
    ''' empty.
    ''' </summary>
    Public UseStartArgs As Boolean
    Public ShowSettingsPage As Boolean

    ''' <summary>
    ''' Matches the first entry of Cultures, so the default interface language is the first one in
    ''' the language box.
    ''' </summary>
    Public UICulture As String = "en-US"

    ''' <summary>
    ''' CalculateOldArgs writes AppSettings.ExcelReportSetup.ExcelConfigFile for a .cfg config, so
    ''' this must be assigned before InitArgs runs; if it is Nothing, the exception is swallowed and
    ''' every start parameter is reset to empty.
    ''' </summary>
    Public AppSettings As ApplicationSettings

    Public AsciiReport As AsciiDesign

    ''' <summary>
    ''' CalculateOldArgs replaces this with the result of converting a .cfg config to JSON when no
    ''' matching .json file exists yet.
    ''' </summary>
    Public ExcelReport As ExcelDesign

    Public Options As VelviLin.Available.Options

    Public Nameless As String = "NameLess"
    Public Dim_ItemCounter As Integer = 1
    Public MaxCbxOutputFileName As Integer = 5

    ''' <summary>
    ''' Evaluated when the module is first accessed: the major part of the running executable's file
    ''' version, for example 7 for file version 7.2.0.0.
    ''' </summary>
    Public LicenseVersion As Integer = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath).FileMajorPart

    Public SettingsFile As String

    ''' <summary>
    ''' Set by the NOPCD switch; when True, UseStartArgs depends on whether any start parameter has
    ''' a value.
    ''' </summary>
    Public NoPcDmis As Boolean

    ''' <summary>
    ''' Starts at -1 rather than 0, so the unset state differs from a valid first index.
    ''' </summary>
    Public ListIndex As Integer = -1

    Public ImportFiles As List(Of String)
    Public ImportFrom As String = ""

    Public MasterSheet As String = "Master"

    Public ResultColorIndex As Integer = 1

    Public AsciiOutputFolder As String = Nothing

    Public SettingsRowsSize As List(Of Integer)

    Public AllDimensions As BindingList(Of CharacteristicsList)
    Public UsedDimensions As List(Of CharacteristicsList)
    Public UsedCharList As List(Of Characteristic)
    Public FileTraces As List(Of List(Of ClsTrace))

    Public Data As List(Of String)

    Public DimResult As VelviLin.Result.ClsResults

    Public UsePcdOnline As Boolean

    Public SystemDate As String
    Public SystemTime As String

    Public MeasNumber As ClsMeasNum

    '-Reading PCD------------------------------
    Public CloseInLoop As Boolean

    ''' <summary>
    ''' Single shared bundle of PCDLRN automation objects. Because PCD_ is a Structure, copying Pcd
    ''' into a local copies the five references, and assigning a field on that copy leaves Pcd
    ''' unchanged.
    ''' </summary>
    Public Pcd As PCD_
    Public Structure PCD_
        Public App As PCDLRN.Application
        Public Part As PCDLRN.PartProgram
        Public Cmds As PCDLRN.Commands
        Public Cmd As PCDLRN.Command
        Public ExCmds As PCDLRN.ExecutedCommands
    End Structure

    Public FirstPcdCmdReaded As Boolean

    Public PcdDimCmd As List(Of ClassDimension)
    Public PcdDim_Cmds As List(Of ClassDimension)
    Public PcdTraceFieldCmd As ClassTracefield

    '------------------------------------------------------------------------------


    Public PcdTraces As BindingList(Of ClsTrace)
    Public PcdAssignments As BindingList(Of ClsAssignment)
    Public PcdDimPar As PCDMIS
    Public PosReporting As ClsPosReporting

    '------------------------------------------------------------------------------

    Public AppStartParameter As ClsStartParameter

    ''' <summary>
    ''' The interface languages, in the order of the language box; My.Settings.UILanguage is the
    ''' index of the one in use.
    ''' </summary>
    Public Cultures As New List(Of String) From {"en-US", "de-DE", "fr-FR", "it-IT", "es-ES"}
    Public UICultureName As String = "en-US"
    Public OSCulture As Globalization.CultureInfo

    Public IsBeta As Boolean
    Public HideApp As Boolean
    Public PcdFontInstalled As Boolean
    Public LicFileName As String
    Public LogFileName As String

    Public LicenseInfo As LicenseInfos

    Public AppInformations As MSGBoxComments_ApplicationInformations

End Module
