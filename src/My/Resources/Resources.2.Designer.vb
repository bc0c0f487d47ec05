Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VelviLin.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property __() As String
            Get
                Return ResourceManager.GetString(" ", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Admin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Admin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AsciiInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AsciiInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem0() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem1() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem2() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem3() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem4() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbAscOutputFileNameItem5() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType0() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType1() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType2() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType3() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType4() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbExcelDesignType5() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbOutputFilter0() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbOutputFilter1() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbOutputFilter2() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbOutputFilter3() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CbOutputFilter4() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CloseDark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CloseDark", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ColumnDark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ColumnDark", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ColumnLight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ColumnLight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Context_Close() As String
            Get
                Return ResourceManager.GetString("Context_Close", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Context_Maximize() As String
            Get
                Return ResourceManager.GetString("Context_Maximize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Context_Restore() As String
            Get
                Return ResourceManager.GetString("Context_Restore", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb0() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb1() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb10() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb10", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb11() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb11", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb12() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb12", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb13() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb13", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb14() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb14", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb15() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb15", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb16() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb16", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb17() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb17", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb18() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb18", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb19() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb19", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb2() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb20() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb20", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb21() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb21", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb22() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb22", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb23() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb23", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb3() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb4() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb5() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb6() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb7() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb8() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvAsciiCb9() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb9", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel0() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel1() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel10() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel10", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel11() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel11", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel12() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel12", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel13() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel13", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel14() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel14", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel15() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel15", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel16() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel16", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel17() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel17", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel18() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel18", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel19() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel19", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel2() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel20() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel20", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel21() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel21", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel22() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel22", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel23() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel23", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel24() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel24", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel3() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel4() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel5() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel6() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel7() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel8() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvCharLabel9() As String
            Get
                Return ResourceManager.GetString("DgvCharLabel9", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel0() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel1() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel10() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel10", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel11() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel11", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel12() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel12", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel13() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel13", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel14() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel14", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel15() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel15", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel16() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel16", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel17() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel17", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel18() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel18", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel19() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel19", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel2() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel20() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel20", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel3() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel4() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel5() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel6() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel7() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel8() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvReportDataLabel9() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel9", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvTracesCb1() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvTracesCb2() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DgvTracesCb3() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Excel_ReportName() As String
            Get
                Return ResourceManager.GetString("Excel_ReportName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExcelInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExcelInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExclamationDark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExclamationDark", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExclamationLight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExclamationLight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExpAscii() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExpAscii", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExpExcel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExpExcel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderBrowserTitle() As String
            Get
                Return ResourceManager.GetString("FolderBrowserTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HexDark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HexDark", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HexLight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HexLight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Home() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Home", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImpBatch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImpBatch", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImpPcd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImpPcd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImpQdas() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImpQdas", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImpQuindos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImpQuindos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Info() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Info", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Info_About() As String
            Get
                Return ResourceManager.GetString("Info_About", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_City() As String
            Get
                Return ResourceManager.GetString("Info_City", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Claim() As String
            Get
                Return ResourceManager.GetString("Info_Claim", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Created() As String
            Get
                Return ResourceManager.GetString("Info_Created", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Demo() As String
            Get
                Return ResourceManager.GetString("Info_Demo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_DevelopedBy() As String
            Get
                Return ResourceManager.GetString("Info_DevelopedBy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Enterprise() As String
            Get
                Return ResourceManager.GetString("Info_Enterprise", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_ExpireDate() As String
            Get
                Return ResourceManager.GetString("Info_ExpireDate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Factory() As String
            Get
                Return ResourceManager.GetString("Info_Factory", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_General() As String
            Get
                Return ResourceManager.GetString("Info_General", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Hxg() As String
            Get
                Return ResourceManager.GetString("Info_Hxg", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_HxgAddress() As String
            Get
                Return ResourceManager.GetString("Info_HxgAddress", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_License() As String
            Get
                Return ResourceManager.GetString("Info_License", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_LicenseExtent() As String
            Get
                Return ResourceManager.GetString("Info_LicenseExtent", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_LicenseFor() As String
            Get
                Return ResourceManager.GetString("Info_LicenseFor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_LicenseInfo() As String
            Get
                Return ResourceManager.GetString("Info_LicenseInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_LicenseType() As String
            Get
                Return ResourceManager.GetString("Info_LicenseType", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_LicenseVersion() As String
            Get
                Return ResourceManager.GetString("Info_LicenseVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Ok() As String
            Get
                Return ResourceManager.GetString("Info_Ok", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Order() As String
            Get
                Return ResourceManager.GetString("Info_Order", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_PcdNext() As String
            Get
                Return ResourceManager.GetString("Info_PcdNext", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_PcdVersion() As String
            Get
                Return ResourceManager.GetString("Info_PcdVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Permanent() As String
            Get
                Return ResourceManager.GetString("Info_Permanent", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Single() As String
            Get
                Return ResourceManager.GetString("Info_Single", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Subscription() As String
            Get
                Return ResourceManager.GetString("Info_Subscription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Info_Unlimited() As String
            Get
                Return ResourceManager.GetString("Info_Unlimited", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Pcd1() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Pcd2() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Pcd3() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Qdas1() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Qdas2() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Lbl_FileData_Qdas3() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_City() As String
            Get
                Return ResourceManager.GetString("License_City", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Company() As String
            Get
                Return ResourceManager.GetString("License_Company", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Create() As String
            Get
                Return ResourceManager.GetString("License_Create", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_CreateRequest() As String
            Get
                Return ResourceManager.GetString("License_CreateRequest", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Customer() As String
            Get
                Return ResourceManager.GetString("License_Customer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Demo() As String
            Get
                Return ResourceManager.GetString("License_Demo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Exit() As String
            Get
                Return ResourceManager.GetString("License_Exit", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Floating() As String
            Get
                Return ResourceManager.GetString("License_Floating", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_InfoFor() As String
            Get
                Return ResourceManager.GetString("License_InfoFor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_OK() As String
            Get
                Return ResourceManager.GetString("License_OK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Options() As String
            Get
                Return ResourceManager.GetString("License_Options", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Order() As String
            Get
                Return ResourceManager.GetString("License_Order", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Permanent() As String
            Get
                Return ResourceManager.GetString("License_Permanent", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Request() As String
            Get
                Return ResourceManager.GetString("License_Request", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Send() As String
            Get
                Return ResourceManager.GetString("License_Send", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Single() As String
            Get
                Return ResourceManager.GetString("License_Single", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Street() As String
            Get
                Return ResourceManager.GetString("License_Street", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Subscription() As String
            Get
                Return ResourceManager.GetString("License_Subscription", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Type() As String
            Get
                Return ResourceManager.GetString("License_Type", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property License_Zip() As String
            Get
                Return ResourceManager.GetString("License_Zip", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseType1() As String
            Get
                Return ResourceManager.GetString("LicenseType1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseType2() As String
            Get
                Return ResourceManager.GetString("LicenseType2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseType3() As String
            Get
                Return ResourceManager.GetString("LicenseType3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseVolume1() As String
            Get
                Return ResourceManager.GetString("LicenseVolume1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseVolume2() As String
            Get
                Return ResourceManager.GetString("LicenseVolume2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseVolume3() As String
            Get
                Return ResourceManager.GetString("LicenseVolume3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LogoWhite() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LogoWhite", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_CantExportAscii() As String
            Get
                Return ResourceManager.GetString("Msg_CantExportAscii", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_ChangeLanguage() As String
            Get
                Return ResourceManager.GetString("Msg_ChangeLanguage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_CharsNeeded() As String
            Get
                Return ResourceManager.GetString("Msg_CharsNeeded", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_DiffUserPrivileges() As String
            Get
                Return ResourceManager.GetString("Msg_DiffUserPrivileges", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_DiffUserPrivilegesCloseApp() As String
            Get
                Return ResourceManager.GetString("Msg_DiffUserPrivilegesCloseApp", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_ExportNotChecked() As String
            Get
                Return ResourceManager.GetString("Msg_ExportNotChecked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_FileConvertError() As String
            Get
                Return ResourceManager.GetString("Msg_FileConvertError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_FileInUse() As String
            Get
                Return ResourceManager.GetString("Msg_FileInUse", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_FileNotExists() As String
            Get
                Return ResourceManager.GetString("Msg_FileNotExists", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_FolderNotExists() As String
            Get
                Return ResourceManager.GetString("Msg_FolderNotExists", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_MissingConfig() As String
            Get
                Return ResourceManager.GetString("Msg_MissingConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_Rehosted() As String
            Get
                Return ResourceManager.GetString("Msg_Rehosted", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_RehostLicense() As String
            Get
                Return ResourceManager.GetString("Msg_RehostLicense", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_ResetSettings() As String
            Get
                Return ResourceManager.GetString("Msg_ResetSettings", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_ResultTypeSecond() As String
            Get
                Return ResourceManager.GetString("Msg_ResultTypeSecond", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_SelectImport() As String
            Get
                Return ResourceManager.GetString("Msg_SelectImport", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_SwitchDesign() As String
            Get
                Return ResourceManager.GetString("Msg_SwitchDesign", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_UIDChanged() As String
            Get
                Return ResourceManager.GetString("Msg_UIDChanged", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_WrongConfig() As String
            Get
                Return ResourceManager.GetString("Msg_WrongConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_WrongFileExten() As String
            Get
                Return ResourceManager.GetString("Msg_WrongFileExten", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Msg_WrongSequence() As String
            Get
                Return ResourceManager.GetString("Msg_WrongSequence", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OpenFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenFile", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OpenFolder() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenFolder", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PcdInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PcdInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PcdOnline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PcdOnline", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PcdOnlineInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PcdOnlineInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PcdOnlineStart() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PcdOnlineStart", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property QdasInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("QdasInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property QuindosInactive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("QuindosInactive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_Copy() As String
            Get
                Return ResourceManager.GetString("RMC_Copy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_DeleteRow() As String
            Get
                Return ResourceManager.GetString("RMC_DeleteRow", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_ExportAll() As String
            Get
                Return ResourceManager.GetString("RMC_ExportAll", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_ExportLast() As String
            Get
                Return ResourceManager.GetString("RMC_ExportLast", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_ExportSelected() As String
            Get
                Return ResourceManager.GetString("RMC_ExportSelected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RMC_Paste() As String
            Get
                Return ResourceManager.GetString("RMC_Paste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RowDark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RowDark", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RowLight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RowLight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SaveBatch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveBatch", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Settings() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Settings", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Status_AsciiFileExported() As String
            Get
                Return ResourceManager.GetString("Status_AsciiFileExported", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_BatchCantCreated() As String
            Get
                Return ResourceManager.GetString("Status_BatchCantCreated", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_ExcelCantWritten() As String
            Get
                Return ResourceManager.GetString("Status_ExcelCantWritten", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_ExcelFileWrite() As String
            Get
                Return ResourceManager.GetString("Status_ExcelFileWrite", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_ExcelFileWritten() As String
            Get
                Return ResourceManager.GetString("Status_ExcelFileWritten", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_FileConverted() As String
            Get
                Return ResourceManager.GetString("Status_FileConverted", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_FileConvertError() As String
            Get
                Return ResourceManager.GetString("Status_FileConvertError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_FileImported() As String
            Get
                Return ResourceManager.GetString("Status_FileImported", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_FileImportError() As String
            Get
                Return ResourceManager.GetString("Status_FileImportError", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_FileSaved() As String
            Get
                Return ResourceManager.GetString("Status_FileSaved", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_MissingConfig() As String
            Get
                Return ResourceManager.GetString("Status_MissingConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_NotSelected() As String
            Get
                Return ResourceManager.GetString("Status_NotSelected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdAbortExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdAbortExecution", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdEndExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdEndExecution", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdExecuted() As String
            Get
                Return ResourceManager.GetString("Status_PcdExecuted", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdMRNotLoaded() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRNotLoaded", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdMRRead() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRRead", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdMRWasRead() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRWasRead", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Status_PcdWailForExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdWailForExecution", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Tooltip1_AlwaysAll() As String
            Get
                Return ResourceManager.GetString("Tooltip1_AlwaysAll", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_BtOutputPath() As String
            Get
                Return ResourceManager.GetString("ToolTip1_BtOutputPath", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_CollapsMenu() As String
            Get
                Return ResourceManager.GetString("ToolTip1_CollapsMenu", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ExpandMenu() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExpandMenu", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ExportAscii() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExportAscii", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ExportExcel() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExportExcel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_HeaderAscii() As String
            Get
                Return ResourceManager.GetString("ToolTip1_HeaderAscii", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_HeaderExcel() As String
            Get
                Return ResourceManager.GetString("ToolTip1_HeaderExcel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_Home() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Home", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_IdFrom() As String
            Get
                Return ResourceManager.GetString("ToolTip1_IdFrom", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ImportPcd() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportPcd", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ImportQdas() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportQdas", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_ImportQuindos() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportQuindos", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_Info() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Info", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_LoadXlConfig() As String
            Get
                Return ResourceManager.GetString("ToolTip1_LoadXlConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_Minimize() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Minimize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_OpenFile() As String
            Get
                Return ResourceManager.GetString("ToolTip1_OpenFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_OpenFolder() As String
            Get
                Return ResourceManager.GetString("ToolTip1_OpenFolder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PbSelectAll() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAll", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PbSelectAllCrit() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllCrit", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PbSelectAllInv() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllInv", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PbSelectAllOk() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllOk", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PbSelectAllOOT() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllOOT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Tooltip1_PcdCmdModeEx() As String
            Get
                Return ResourceManager.GetString("Tooltip1_PcdCmdModeEx", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Tooltip1_PcdCmdModeExec() As String
            Get
                Return ResourceManager.GetString("Tooltip1_PcdCmdModeExec", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_PcdOnline() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PcdOnline", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_SaveXlConfig() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SaveXlConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_Settings() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Settings", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_SkippedAsc() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SkippedAsc", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_SkippedXls() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SkippedXls", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_TPAxisOnly() As String
            Get
                Return ResourceManager.GetString("ToolTip1_TPAxisOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_UseAxisLetter() As String
            Get
                Return ResourceManager.GetString("ToolTip1_UseAxisLetter", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip1_UseAxisLetterEx() As String
            Get
                Return ResourceManager.GetString("ToolTip1_UseAxisLetterEx", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CharALL() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharALL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CharCRIT() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharCRIT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CharINV() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharINV", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CharOK() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharOK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CharOOT() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharOOT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_CloseBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CloseBatch", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_Examples() As String
            Get
                Return ResourceManager.GetString("ToolTip2_Examples", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_ImportBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_ImportBatch", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_SaveBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_SaveBatch", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ToolTip2_TPAxisOnly() As String
            Get
                Return ResourceManager.GetString("ToolTip2_TPAxisOnly", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
