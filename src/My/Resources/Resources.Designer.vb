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
        '''  Looks up a localized string similar to Complete.
        '''</summary>
        Friend ReadOnly Property CbAscOutputFileNameItem0() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time.
        '''</summary>
        Friend ReadOnly Property CbAscOutputFileNameItem1() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend ReadOnly Property CbAscOutputFileNameItem2() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Part number.
        '''</summary>
        Friend ReadOnly Property CbAscOutputFileNameItem3() As String
            Get
                Return ResourceManager.GetString("CbAscOutputFileNameItem3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Normal.
        '''</summary>
        Friend ReadOnly Property CbExcelDesignType0() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User def..
        '''</summary>
        Friend ReadOnly Property CbExcelDesignType1() As String
            Get
                Return ResourceManager.GetString("CbExcelDesignType1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No filter.
        '''</summary>
        Friend ReadOnly Property CbOutputFilter0() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OUT.
        '''</summary>
        Friend ReadOnly Property CbOutputFilter1() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to IN.
        '''</summary>
        Friend ReadOnly Property CbOutputFilter2() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to FUNC.
        '''</summary>
        Friend ReadOnly Property CbOutputFilter3() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to INFO.
        '''</summary>
        Friend ReadOnly Property CbOutputFilter4() As String
            Get
                Return ResourceManager.GetString("CbOutputFilter4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Complete.
        '''</summary>
        Friend ReadOnly Property CbXlOutputFileNameItem0() As String
            Get
                Return ResourceManager.GetString("CbXlOutputFileNameItem0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time.
        '''</summary>
        Friend ReadOnly Property CbXlOutputFileNameItem1() As String
            Get
                Return ResourceManager.GetString("CbXlOutputFileNameItem1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend ReadOnly Property CbXlOutputFileNameItem2() As String
            Get
                Return ResourceManager.GetString("CbXlOutputFileNameItem2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Part number.
        '''</summary>
        Friend ReadOnly Property CbXlOutputFileNameItem3() As String
            Get
                Return ResourceManager.GetString("CbXlOutputFileNameItem3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input.
        '''</summary>
        Friend ReadOnly Property CbXlOutputFileNameItem4() As String
            Get
                Return ResourceManager.GetString("CbXlOutputFileNameItem4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Column() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Column", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend ReadOnly Property Context_Close() As String
            Get
                Return ResourceManager.GetString("Context_Close", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Maximize.
        '''</summary>
        Friend ReadOnly Property Context_Maximize() As String
            Get
                Return ResourceManager.GetString("Context_Maximize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Restore Down.
        '''</summary>
        Friend ReadOnly Property Context_Restore() As String
            Get
                Return ResourceManager.GetString("Context_Restore", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close batch file after conversion {&lt;filename&gt;, &lt;Date&gt;, &lt;Time&gt;, &lt;Mode&gt;}.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb0() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Use original path for exported files.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb1() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export measured and calculated values.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb10() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export original values.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb11() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb11", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in tolerance field IN/OUT.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb12() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb12", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with $ field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb13() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with # field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb14() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb14", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with ! field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb15() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb15", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with * field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb16() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb16", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with / field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb17() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb17", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values in criteria value with = field.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb18() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb18", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export characteristics.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb19() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb19", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Keep automatic created batch file after export {&lt;filename&gt;, &lt;Date&gt;, &lt;Time&gt;}.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb2() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values with dummy format fields.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb20() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb20", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export AVG limits.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb21() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb21", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export max values of subgroup measurements.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb22() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb22", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export min values of subgroup measurements.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb23() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb23", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Replace empty descriptions with entry code names.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb3() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export measured material.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb4() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select characteristics.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb5() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Left alignment for characteristic identifiers.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb6() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select formating.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb7() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export original values in last subgroup.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb8() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb8", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export measured values in last subgroup.
        '''</summary>
        Friend ReadOnly Property DgvAsciiCb9() As String
            Get
                Return ResourceManager.GetString("DgvAsciiCb9", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. ID.
        '''</summary>
        Friend ReadOnly Property DgvCharIDColumn() As String
            Get
                Return ResourceManager.GetString("DgvCharIDColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select.
        '''</summary>
        Friend ReadOnly Property DgvCharProp0() As String
            Get
                Return ResourceManager.GetString("DgvCharProp0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. ID.
        '''</summary>
        Friend ReadOnly Property DgvCharProp1() As String
            Get
                Return ResourceManager.GetString("DgvCharProp1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 1.
        '''</summary>
        Friend ReadOnly Property DgvCharProp10() As String
            Get
                Return ResourceManager.GetString("DgvCharProp10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 2.
        '''</summary>
        Friend ReadOnly Property DgvCharProp11() As String
            Get
                Return ResourceManager.GetString("DgvCharProp11", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 3.
        '''</summary>
        Friend ReadOnly Property DgvCharProp12() As String
            Get
                Return ResourceManager.GetString("DgvCharProp12", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 4.
        '''</summary>
        Friend ReadOnly Property DgvCharProp13() As String
            Get
                Return ResourceManager.GetString("DgvCharProp13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 5.
        '''</summary>
        Friend ReadOnly Property DgvCharProp14() As String
            Get
                Return ResourceManager.GetString("DgvCharProp14", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Att 6.
        '''</summary>
        Friend ReadOnly Property DgvCharProp15() As String
            Get
                Return ResourceManager.GetString("DgvCharProp15", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Product Key 1.
        '''</summary>
        Friend ReadOnly Property DgvCharProp16() As String
            Get
                Return ResourceManager.GetString("DgvCharProp16", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Product Key 2.
        '''</summary>
        Friend ReadOnly Property DgvCharProp17() As String
            Get
                Return ResourceManager.GetString("DgvCharProp17", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Product Key 3.
        '''</summary>
        Friend ReadOnly Property DgvCharProp18() As String
            Get
                Return ResourceManager.GetString("DgvCharProp18", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Class Nr.
        '''</summary>
        Friend ReadOnly Property DgvCharProp19() As String
            Get
                Return ResourceManager.GetString("DgvCharProp19", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Description.
        '''</summary>
        Friend ReadOnly Property DgvCharProp2() As String
            Get
                Return ResourceManager.GetString("DgvCharProp2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Code 1.
        '''</summary>
        Friend ReadOnly Property DgvCharProp20() As String
            Get
                Return ResourceManager.GetString("DgvCharProp20", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Code 2.
        '''</summary>
        Friend ReadOnly Property DgvCharProp21() As String
            Get
                Return ResourceManager.GetString("DgvCharProp21", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Code 3.
        '''</summary>
        Friend ReadOnly Property DgvCharProp22() As String
            Get
                Return ResourceManager.GetString("DgvCharProp22", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Splitting.
        '''</summary>
        Friend ReadOnly Property DgvCharProp23() As String
            Get
                Return ResourceManager.GetString("DgvCharProp23", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Text criteria value.
        '''</summary>
        Friend ReadOnly Property DgvCharProp24() As String
            Get
                Return ResourceManager.GetString("DgvCharProp24", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Creation date.
        '''</summary>
        Friend ReadOnly Property DgvCharProp3() As String
            Get
                Return ResourceManager.GetString("DgvCharProp3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Meas. Names.
        '''</summary>
        Friend ReadOnly Property DgvCharProp4() As String
            Get
                Return ResourceManager.GetString("DgvCharProp4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Assignment no.
        '''</summary>
        Friend ReadOnly Property DgvCharProp5() As String
            Get
                Return ResourceManager.GetString("DgvCharProp5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Units.
        '''</summary>
        Friend ReadOnly Property DgvCharProp6() As String
            Get
                Return ResourceManager.GetString("DgvCharProp6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Presetting.
        '''</summary>
        Friend ReadOnly Property DgvCharProp7() As String
            Get
                Return ResourceManager.GetString("DgvCharProp7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tolerance field IN/OUT.
        '''</summary>
        Friend ReadOnly Property DgvCharProp8() As String
            Get
                Return ResourceManager.GetString("DgvCharProp8", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. Attribute.
        '''</summary>
        Friend ReadOnly Property DgvCharProp9() As String
            Get
                Return ResourceManager.GetString("DgvCharProp9", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Characteristic ID.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel0() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subgroup text.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel1() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Measure.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel10() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Distribution.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel11() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel11", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mean.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel12() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel12", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Historical mean.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel13() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Historical Sigma.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel14() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel14", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tolerance unit.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel15() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel15", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Material no.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel16() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel16", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Char. type.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel17() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel17", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Limit Mode.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel18() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel18", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Creation date.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel19() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel19", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Qdas Nr.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel2() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rejects Threshold.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel20() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel20", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Part.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel21() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel21", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Value Status.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel22() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel22", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Limit Value.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel3() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cumulated.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel4() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Txt-Threshold.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel5() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Userdefined Threshold.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel6() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel7() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Comment.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel8() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel8", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Precision level.
        '''</summary>
        Friend ReadOnly Property DgvReportDataLabel9() As String
            Get
                Return ResourceManager.GetString("DgvReportDataLabel9", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Use original path for exported files.
        '''</summary>
        Friend ReadOnly Property DgvTracesCb1() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Use original sorting of characteristics.
        '''</summary>
        Friend ReadOnly Property DgvTracesCb2() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Create log file for each conversion when import file type is in &apos;IMPORT TRACE LOG FILES&apos; mode..
        '''</summary>
        Friend ReadOnly Property DgvTracesCb3() As String
            Get
                Return ResourceManager.GetString("DgvTracesCb3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel_Report.
        '''</summary>
        Friend ReadOnly Property Excel_ReportName() As String
            Get
                Return ResourceManager.GetString("Excel_ReportName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Exclamation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Exclamation", resourceCulture)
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
        
        '''<summary>
        '''  Looks up a localized string similar to Select Folder.
        '''</summary>
        Friend ReadOnly Property FolderBrowserTitle() As String
            Get
                Return ResourceManager.GetString("FolderBrowserTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HexLogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HexLogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select here a different directory for the output files..
        '''</summary>
        Friend ReadOnly Property Hint_OutputPath() As String
            Get
                Return ResourceManager.GetString("Hint_OutputPath", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Search.
        '''</summary>
        Friend ReadOnly Property Hint_TbSearch() As String
            Get
                Return ResourceManager.GetString("Hint_TbSearch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select here a different directory for the output files..
        '''</summary>
        Friend ReadOnly Property Hint_TbXlOutputPath() As String
            Get
                Return ResourceManager.GetString("Hint_TbXlOutputPath", resourceCulture)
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
        Friend ReadOnly Property Idea() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Idea", resourceCulture)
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
        
        '''<summary>
        '''  Looks up a localized string similar to About.
        '''</summary>
        Friend ReadOnly Property Info_About() As String
            Get
                Return ResourceManager.GetString("Info_About", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to City.
        '''</summary>
        Friend ReadOnly Property Info_City() As String
            Get
                Return ResourceManager.GetString("Info_City", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Quality Solution System Software.
        '''</summary>
        Friend ReadOnly Property Info_Claim() As String
            Get
                Return ResourceManager.GetString("Info_Claim", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Created.
        '''</summary>
        Friend ReadOnly Property Info_Created() As String
            Get
                Return ResourceManager.GetString("Info_Created", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Demo-version of VelviLin.
        '''</summary>
        Friend ReadOnly Property Info_Demo() As String
            Get
                Return ResourceManager.GetString("Info_Demo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Developed by ....
        '''</summary>
        Friend ReadOnly Property Info_DevelopedBy() As String
            Get
                Return ResourceManager.GetString("Info_DevelopedBy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enterprise.
        '''</summary>
        Friend ReadOnly Property Info_Enterprise() As String
            Get
                Return ResourceManager.GetString("Info_Enterprise", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expiration Date.
        '''</summary>
        Friend ReadOnly Property Info_ExpireDate() As String
            Get
                Return ResourceManager.GetString("Info_ExpireDate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Factory.
        '''</summary>
        Friend ReadOnly Property Info_Factory() As String
            Get
                Return ResourceManager.GetString("Info_Factory", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to General Information.
        '''</summary>
        Friend ReadOnly Property Info_General() As String
            Get
                Return ResourceManager.GetString("Info_General", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to the company name.
        '''</summary>
        Friend ReadOnly Property Info_Telmelio() As String
            Get
                Return ResourceManager.GetString("Info_Telmelio", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to the company address.
        '''</summary>
        Friend ReadOnly Property Info_TelmelioAddress() As String
            Get
                Return ResourceManager.GetString("Info_TelmelioAddress", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Licence Information.
        '''</summary>
        Friend ReadOnly Property Info_License() As String
            Get
                Return ResourceManager.GetString("Info_License", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Extensions.
        '''</summary>
        Friend ReadOnly Property Info_LicenseExtent() As String
            Get
                Return ResourceManager.GetString("Info_LicenseExtent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Licensed For.
        '''</summary>
        Friend ReadOnly Property Info_LicenseFor() As String
            Get
                Return ResourceManager.GetString("Info_LicenseFor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Licensing Information.
        '''</summary>
        Friend ReadOnly Property Info_LicenseInfo() As String
            Get
                Return ResourceManager.GetString("Info_LicenseInfo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Type.
        '''</summary>
        Friend ReadOnly Property Info_LicenseType() As String
            Get
                Return ResourceManager.GetString("Info_LicenseType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Version.
        '''</summary>
        Friend ReadOnly Property Info_LicenseVersion() As String
            Get
                Return ResourceManager.GetString("Info_LicenseVersion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;Ok&gt;.
        '''</summary>
        Friend ReadOnly Property Info_Ok() As String
            Get
                Return ResourceManager.GetString("Info_Ok", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Order.
        '''</summary>
        Friend ReadOnly Property Info_Order() As String
            Get
                Return ResourceManager.GetString("Info_Order", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to TelmeLio - For PC-DMIS next version .....
        '''</summary>
        Friend ReadOnly Property Info_PcdNext() As String
            Get
                Return ResourceManager.GetString("Info_PcdNext", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to TelmeLio - For PC-DMIS version 2021x.
        '''</summary>
        Friend ReadOnly Property Info_PcdVersion() As String
            Get
                Return ResourceManager.GetString("Info_PcdVersion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Perpetual.
        '''</summary>
        Friend ReadOnly Property Info_Permanent() As String
            Get
                Return ResourceManager.GetString("Info_Permanent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Single.
        '''</summary>
        Friend ReadOnly Property Info_Single() As String
            Get
                Return ResourceManager.GetString("Info_Single", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subscription.
        '''</summary>
        Friend ReadOnly Property Info_Subscription() As String
            Get
                Return ResourceManager.GetString("Info_Subscription", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Concurrent.
        '''</summary>
        Friend ReadOnly Property Info_Unlimited() As String
            Get
                Return ResourceManager.GetString("Info_Unlimited", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [CradleID].
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Pcd1() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [Maschine] [Cradle Nr.].
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Pcd2() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [Routinetext].
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Pcd3() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Pcd3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to no entry.
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Qdas1() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [Txt-Description].
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Qdas2() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [Assignment Nr.].
        '''</summary>
        Friend ReadOnly Property Lbl_FileData_Qdas3() As String
            Get
                Return ResourceManager.GetString("Lbl_FileData_Qdas3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to City.
        '''</summary>
        Friend ReadOnly Property License_City() As String
            Get
                Return ResourceManager.GetString("License_City", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Company.
        '''</summary>
        Friend ReadOnly Property License_Company() As String
            Get
                Return ResourceManager.GetString("License_Company", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Create.
        '''</summary>
        Friend ReadOnly Property License_Create() As String
            Get
                Return ResourceManager.GetString("License_Create", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Request.
        '''</summary>
        Friend ReadOnly Property License_CreateRequest() As String
            Get
                Return ResourceManager.GetString("License_CreateRequest", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Customer ID.
        '''</summary>
        Friend ReadOnly Property License_Customer() As String
            Get
                Return ResourceManager.GetString("License_Customer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Some information is missing.
        '''</summary>
        Friend ReadOnly Property License_DataMissing() As String
            Get
                Return ResourceManager.GetString("License_DataMissing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to CONTINUE TO WORK WITH DEMO...
        '''</summary>
        Friend ReadOnly Property License_Demo() As String
            Get
                Return ResourceManager.GetString("License_Demo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to EXIT.
        '''</summary>
        Friend ReadOnly Property License_Exit() As String
            Get
                Return ResourceManager.GetString("License_Exit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Floating {Select here, if you want to activate your license in a network with more PCs}. 
        '''</summary>
        Friend ReadOnly Property License_Floating() As String
            Get
                Return ResourceManager.GetString("License_Floating", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Licence Information for VelviLin.
        '''</summary>
        Friend ReadOnly Property License_InfoFor() As String
            Get
                Return ResourceManager.GetString("License_InfoFor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Friend ReadOnly Property License_OK() As String
            Get
                Return ResourceManager.GetString("License_OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Option.
        '''</summary>
        Friend ReadOnly Property License_Options() As String
            Get
                Return ResourceManager.GetString("License_Options", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Order.
        '''</summary>
        Friend ReadOnly Property License_Order() As String
            Get
                Return ResourceManager.GetString("License_Order", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Machine ID.
        '''</summary>
        Friend ReadOnly Property License_PcdLicense() As String
            Get
                Return ResourceManager.GetString("License_PcdLicense", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to I have bought the VelviLin license and want to activate my license {License Actvation}.
        '''</summary>
        Friend ReadOnly Property License_Permanent() As String
            Get
                Return ResourceManager.GetString("License_Permanent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Request.
        '''</summary>
        Friend ReadOnly Property License_Request() As String
            Get
                Return ResourceManager.GetString("License_Request", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to LicenseReq was succesful created and copied into clipboard. Please paste it into an eMail and send it..
        '''</summary>
        Friend ReadOnly Property License_RequestCreated() As String
            Get
                Return ResourceManager.GetString("License_RequestCreated", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Required Fields.
        '''</summary>
        Friend ReadOnly Property License_Required() As String
            Get
                Return ResourceManager.GetString("License_Required", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Send.
        '''</summary>
        Friend ReadOnly Property License_Send() As String
            Get
                Return ResourceManager.GetString("License_Send", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Single {Select here, if you want to activate your license in a network with just one PC}.
        '''</summary>
        Friend ReadOnly Property License_Single() As String
            Get
                Return ResourceManager.GetString("License_Single", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Street.
        '''</summary>
        Friend ReadOnly Property License_Street() As String
            Get
                Return ResourceManager.GetString("License_Street", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Type.
        '''</summary>
        Friend ReadOnly Property License_Subscription() As String
            Get
                Return ResourceManager.GetString("License_Subscription", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Volume.
        '''</summary>
        Friend ReadOnly Property License_Type() As String
            Get
                Return ResourceManager.GetString("License_Type", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ZipCode.
        '''</summary>
        Friend ReadOnly Property License_Zip() As String
            Get
                Return ResourceManager.GetString("License_Zip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Perpetual licence.
        '''</summary>
        Friend ReadOnly Property LicenseType1() As String
            Get
                Return ResourceManager.GetString("LicenseType1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subscription.
        '''</summary>
        Friend ReadOnly Property LicenseType2() As String
            Get
                Return ResourceManager.GetString("LicenseType2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Demo licence.
        '''</summary>
        Friend ReadOnly Property LicenseType3() As String
            Get
                Return ResourceManager.GetString("LicenseType3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Concurrent 2 users.
        '''</summary>
        Friend ReadOnly Property LicenseVolume1() As String
            Get
                Return ResourceManager.GetString("LicenseVolume1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Concurrent 3-5 users.
        '''</summary>
        Friend ReadOnly Property LicenseVolume2() As String
            Get
                Return ResourceManager.GetString("LicenseVolume2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Concurrent infinite userss.
        '''</summary>
        Friend ReadOnly Property LicenseVolume3() As String
            Get
                Return ResourceManager.GetString("LicenseVolume3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ASCIIs of type TRC and SPC can&apos;t exported..
        '''</summary>
        Friend ReadOnly Property Msg_CantExportAscii() As String
            Get
                Return ResourceManager.GetString("Msg_CantExportAscii", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Saved language will be deleted. For that reason the app will be closed..
        '''</summary>
        Friend ReadOnly Property Msg_ChangeLanguage() As String
            Get
                Return ResourceManager.GetString("Msg_ChangeLanguage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fill all characters and attributes in, or select the last open token!!.
        '''</summary>
        Friend ReadOnly Property Msg_CharsNeeded() As String
            Get
                Return ResourceManager.GetString("Msg_CharsNeeded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to VelviLin.exe is running with different user privileges. Apps with other privileges can not change data..
        '''</summary>
        Friend ReadOnly Property Msg_DiffUserPrivileges() As String
            Get
                Return ResourceManager.GetString("Msg_DiffUserPrivileges", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to VelviLin.exe is running with different user privileges. Apps with other privileges can not change data. Close the running VelviLin.exe..
        '''</summary>
        Friend ReadOnly Property Msg_DiffUserPrivilegesCloseApp() As String
            Get
                Return ResourceManager.GetString("Msg_DiffUserPrivilegesCloseApp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One of the output formats (ASCII or Excel Export) have to be checked..
        '''</summary>
        Friend ReadOnly Property Msg_ExportNotChecked() As String
            Get
                Return ResourceManager.GetString("Msg_ExportNotChecked", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Conversion failed because of wrong file content!!.
        '''</summary>
        Friend ReadOnly Property Msg_FileConvertError() As String
            Get
                Return ResourceManager.GetString("Msg_FileConvertError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File can&apos;t reached cause process by other software. Operation is aborted. Please close file in other app..
        '''</summary>
        Friend ReadOnly Property Msg_FileInUse() As String
            Get
                Return ResourceManager.GetString("Msg_FileInUse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File exists not any longer.
        '''</summary>
        Friend ReadOnly Property Msg_FileNotExists() As String
            Get
                Return ResourceManager.GetString("Msg_FileNotExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Folder doesn&apos;t exist..
        '''</summary>
        Friend ReadOnly Property Msg_FolderNotExists() As String
            Get
                Return ResourceManager.GetString("Msg_FolderNotExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Config file can&apos;t be loaded. Since the original configuration has been kept. Possibly the file was corrupted or has been used by another software..
        '''</summary>
        Friend ReadOnly Property Msg_MissingConfig() As String
            Get
                Return ResourceManager.GetString("Msg_MissingConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The Pc Dmis update license key has been rehosted to new VelviLin license key. The client module has to be restartet!!.
        '''</summary>
        Friend ReadOnly Property Msg_Rehosted() As String
            Get
                Return ResourceManager.GetString("Msg_Rehosted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You are already rehosted to VelviLin license key..
        '''</summary>
        Friend ReadOnly Property Msg_RehostLicense() As String
            Get
                Return ResourceManager.GetString("Msg_RehostLicense", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reset application to default settings. Saved language will be deleted. For that reason the app will be restarted..
        '''</summary>
        Friend ReadOnly Property Msg_ResetSettings() As String
            Get
                Return ResourceManager.GetString("Msg_ResetSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to For this operation a second step (Output Settings) is needed to run for results per second = TRUE. Because of maximum speed it is strongly recommend to update to the latest PC-DMIS version 2021x..
        '''</summary>
        Friend ReadOnly Property Msg_ResultTypeSecond() As String
            Get
                Return ResourceManager.GetString("Msg_ResultTypeSecond", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to NET Client can&apos;t connected with PcDmis Client..
        '''</summary>
        Friend ReadOnly Property Msg_RoutineNotConnected() As String
            Get
                Return ResourceManager.GetString("Msg_RoutineNotConnected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please select a batch, it will be imported ......
        '''</summary>
        Friend ReadOnly Property Msg_SelectImport() As String
            Get
                Return ResourceManager.GetString("Msg_SelectImport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please switch to CLASSIC GUI to use MEASUREMENT RESULTS LOG criteria..
        '''</summary>
        Friend ReadOnly Property Msg_SwitchDesign() As String
            Get
                Return ResourceManager.GetString("Msg_SwitchDesign", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to UID was changed by copying the client..
        '''</summary>
        Friend ReadOnly Property Msg_UIDChanged() As String
            Get
                Return ResourceManager.GetString("Msg_UIDChanged", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Configuration file is empty, the original configuration has been kept. Possibly the file was corrupted or has been used by another software..
        '''</summary>
        Friend ReadOnly Property Msg_WrongConfig() As String
            Get
                Return ResourceManager.GetString("Msg_WrongConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please select a file with wrong extension..
        '''</summary>
        Friend ReadOnly Property Msg_WrongFileExten() As String
            Get
                Return ResourceManager.GetString("Msg_WrongFileExten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import-file has wrong sequence (Measurement result starts always with a [HD] token). Conversion for this file will be aborted. Please change your file in the correct kind..
        '''</summary>
        Friend ReadOnly Property Msg_WrongSequence() As String
            Get
                Return ResourceManager.GetString("Msg_WrongSequence", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No License is used.
        '''</summary>
        Friend ReadOnly Property NoLicense() As String
            Get
                Return ResourceManager.GetString("NoLicense", resourceCulture)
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
        Friend ReadOnly Property PcdOnline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PcdOnline", resourceCulture)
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
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Friend ReadOnly Property RMC_Copy() As String
            Get
                Return ResourceManager.GetString("RMC_Copy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Friend ReadOnly Property RMC_DeleteRow() As String
            Get
                Return ResourceManager.GetString("RMC_DeleteRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export all items.
        '''</summary>
        Friend ReadOnly Property RMC_ExportAll() As String
            Get
                Return ResourceManager.GetString("RMC_ExportAll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export last item.
        '''</summary>
        Friend ReadOnly Property RMC_ExportLast() As String
            Get
                Return ResourceManager.GetString("RMC_ExportLast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export selected items.
        '''</summary>
        Friend ReadOnly Property RMC_ExportSelected() As String
            Get
                Return ResourceManager.GetString("RMC_ExportSelected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Paste.
        '''</summary>
        Friend ReadOnly Property RMC_Paste() As String
            Get
                Return ResourceManager.GetString("RMC_Paste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Row() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Row", resourceCulture)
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
        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Search", resourceCulture)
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
        
        '''<summary>
        '''  Looks up a localized string similar to ASCII File exported. &lt;{0}&gt;.
        '''</summary>
        Friend ReadOnly Property Status_AsciiFileExported() As String
            Get
                Return ResourceManager.GetString("Status_AsciiFileExported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Batch can&apos;t be created.
        '''</summary>
        Friend ReadOnly Property Status_BatchCantCreated() As String
            Get
                Return ResourceManager.GetString("Status_BatchCantCreated", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Compare two lists together...
        '''</summary>
        Friend ReadOnly Property Status_CompareTwoLists() As String
            Get
                Return ResourceManager.GetString("Status_CompareTwoLists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file can&apos;t be written..
        '''</summary>
        Friend ReadOnly Property Status_ExcelCantWritten() As String
            Get
                Return ResourceManager.GetString("Status_ExcelCantWritten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file can&apos;t be exported. Number of char cells must be above null..
        '''</summary>
        Friend ReadOnly Property Status_ExcelCharCellsZero() As String
            Get
                Return ResourceManager.GetString("Status_ExcelCharCellsZero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Write file: .....
        '''</summary>
        Friend ReadOnly Property Status_ExcelFileWrite() As String
            Get
                Return ResourceManager.GetString("Status_ExcelFileWrite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file written: &lt;{0}&gt;.
        '''</summary>
        Friend ReadOnly Property Status_ExcelFileWritten() As String
            Get
                Return ResourceManager.GetString("Status_ExcelFileWritten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Important property(s) missing. Apply complete file convertion..
        '''</summary>
        Friend ReadOnly Property Status_ExcelImportantPropsMissing() As String
            Get
                Return ResourceManager.GetString("Status_ExcelImportantPropsMissing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file can&apos;t be exported since no output is selected..
        '''</summary>
        Friend ReadOnly Property Status_ExcelNullOutput() As String
            Get
                Return ResourceManager.GetString("Status_ExcelNullOutput", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Write to excel cell not possible. The row and column values must be positive ......
        '''</summary>
        Friend ReadOnly Property Status_ExcelSheetAndMeasNumNeeded() As String
            Get
                Return ResourceManager.GetString("Status_ExcelSheetAndMeasNumNeeded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Write to excel cell not possible. The sheet name must be filled ....
        '''</summary>
        Friend ReadOnly Property Status_ExcelSheetNameNeeded() As String
            Get
                Return ResourceManager.GetString("Status_ExcelSheetNameNeeded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import file is massive converted. ..
        '''</summary>
        Friend ReadOnly Property Status_FileConverted() As String
            Get
                Return ResourceManager.GetString("Status_FileConverted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Errors in file {}!!.
        '''</summary>
        Friend ReadOnly Property Status_FileConvertError() As String
            Get
                Return ResourceManager.GetString("Status_FileConvertError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File is imported. ..
        '''</summary>
        Friend ReadOnly Property Status_FileImported() As String
            Get
                Return ResourceManager.GetString("Status_FileImported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Errors in imported file. There is no conversion possible!!!!!. ..
        '''</summary>
        Friend ReadOnly Property Status_FileImportError() As String
            Get
                Return ResourceManager.GetString("Status_FileImportError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File is changed and saved. ..
        '''</summary>
        Friend ReadOnly Property Status_FileSaved() As String
            Get
                Return ResourceManager.GetString("Status_FileSaved", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fill data in clone data set... .
        '''</summary>
        Friend ReadOnly Property Status_FillData() As String
            Get
                Return ResourceManager.GetString("Status_FillData", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Get close in loop dimensions .....
        '''</summary>
        Friend ReadOnly Property Status_GetCloseInLoopDimensions() As String
            Get
                Return ResourceManager.GetString("Status_GetCloseInLoopDimensions", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Config file can&apos;t be loaded.Original configuration keeped..
        '''</summary>
        Friend ReadOnly Property Status_MissingConfig() As String
            Get
                Return ResourceManager.GetString("Status_MissingConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Nothing is selected.
        '''</summary>
        Friend ReadOnly Property Status_NotSelected() As String
            Get
                Return ResourceManager.GetString("Status_NotSelected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pc dmis execution is aborted..
        '''</summary>
        Friend ReadOnly Property Status_PcdAbortExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdAbortExecution", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pc Dmis execution ends..
        '''</summary>
        Friend ReadOnly Property Status_PcdEndExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdEndExecution", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PC dmis execution..
        '''</summary>
        Friend ReadOnly Property Status_PcdExecuted() As String
            Get
                Return ResourceManager.GetString("Status_PcdExecuted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PCDmis Result File was not really loaded..
        '''</summary>
        Friend ReadOnly Property Status_PcdMRNotLoaded() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRNotLoaded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PC Dmis Result File is read..
        '''</summary>
        Friend ReadOnly Property Status_PcdMRRead() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PCDmis Result File was read..
        '''</summary>
        Friend ReadOnly Property Status_PcdMRWasRead() As String
            Get
                Return ResourceManager.GetString("Status_PcdMRWasRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Wait for PC Dmis startup...
        '''</summary>
        Friend ReadOnly Property Status_PcdWaitForExecution() As String
            Get
                Return ResourceManager.GetString("Status_PcdWaitForExecution", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Read from file.
        '''</summary>
        Friend ReadOnly Property Status_ReadFromFile() As String
            Get
                Return ResourceManager.GetString("Status_ReadFromFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sort dimensions .....
        '''</summary>
        Friend ReadOnly Property Status_SortDimensions() As String
            Get
                Return ResourceManager.GetString("Status_SortDimensions", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Additional sheet {Input Template} has: 
        '''the first row with header information
        '''the second row with magic numbers.
        '''.
        '''</summary>
        Friend ReadOnly Property ToolTip_Letters() As String
            Get
                Return ResourceManager.GetString("ToolTip_Letters", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The content of {Input Template} must be:
        '''the fully qualified path and name of the PCD file..
        '''</summary>
        Friend ReadOnly Property ToolTip_Numbers() As String
            Get
                Return ResourceManager.GetString("ToolTip_Numbers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The first column with start values (ID-columns) must be: 
        '''Cell A6.
        '''.
        '''</summary>
        Friend ReadOnly Property ToolTip_StartColumn() As String
            Get
                Return ResourceManager.GetString("ToolTip_StartColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The first row with start values (ID-rows) must be:
        '''Cell G1.
        '''.
        '''</summary>
        Friend ReadOnly Property ToolTip_StartRow() As String
            Get
                Return ResourceManager.GetString("ToolTip_StartRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to For details see online user manual..
        '''</summary>
        Friend ReadOnly Property Tooltip1_AlwaysAll() As String
            Get
                Return ResourceManager.GetString("Tooltip1_AlwaysAll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If this checkbox checked a after export file is psoted to target app. (Need correct setting for default app)..
        '''</summary>
        Friend ReadOnly Property ToolTip1_AutoOpenXlTargetFile() As String
            Get
                Return ResourceManager.GetString("ToolTip1_AutoOpenXlTargetFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select batch save path.
        '''</summary>
        Friend ReadOnly Property ToolTip1_BtOutputPath() As String
            Get
                Return ResourceManager.GetString("ToolTip1_BtOutputPath", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Collaps side menu.
        '''</summary>
        Friend ReadOnly Property ToolTip1_CollapsMenu() As String
            Get
                Return ResourceManager.GetString("ToolTip1_CollapsMenu", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If Excel platform allows MS Interop Add-In engine is handled as default..
        '''</summary>
        Friend ReadOnly Property ToolTip1_ExcelInterop() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExcelInterop", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expand side menu.
        '''</summary>
        Friend ReadOnly Property ToolTip1_ExpandMenu() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExpandMenu", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open only the folder with ascii output files.
        '''</summary>
        Friend ReadOnly Property ToolTip1_ExportAscii() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExportAscii", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open only the folder with Excel output files.
        '''</summary>
        Friend ReadOnly Property ToolTip1_ExportExcel() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ExportExcel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If this checkbox is unchecked all filled values for the selected characteristic fields are added into the file name. If this checkbox is checked only the value of the first header field is added into the file name.
        '''</summary>
        Friend ReadOnly Property ToolTip1_HeaderAscii() As String
            Get
                Return ResourceManager.GetString("ToolTip1_HeaderAscii", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If this checkbox is unchecked all filled values for the selected characteristic fields are added into the Excel-Workbook name. If this checkbox is checked only the value of the first header field is added into the Excel-Workbook name.
        '''</summary>
        Friend ReadOnly Property ToolTip1_HeaderExcel() As String
            Get
                Return ResourceManager.GetString("ToolTip1_HeaderExcel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Back to Home.
        '''</summary>
        Friend ReadOnly Property ToolTip1_Home() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Home", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If checkbox is checked all values will be exported. If checkbox is unchecked values ID&apos;s from .. upto will be exported.
        '''</summary>
        Friend ReadOnly Property ToolTip1_IdFrom() As String
            Get
                Return ResourceManager.GetString("ToolTip1_IdFrom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import PC Dmis file(s).
        '''</summary>
        Friend ReadOnly Property ToolTip1_ImportPcd() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportPcd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import Qdas file(s).
        '''</summary>
        Friend ReadOnly Property ToolTip1_ImportQdas() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportQdas", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import Quindos file(s).
        '''</summary>
        Friend ReadOnly Property ToolTip1_ImportQuindos() As String
            Get
                Return ResourceManager.GetString("ToolTip1_ImportQuindos", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Licence Information.
        '''</summary>
        Friend ReadOnly Property ToolTip1_Info() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Info", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load Excel config file.
        '''</summary>
        Friend ReadOnly Property ToolTip1_LoadXlConfig() As String
            Get
                Return ResourceManager.GetString("ToolTip1_LoadXlConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Minimize application to the system tray.
        '''</summary>
        Friend ReadOnly Property ToolTip1_Minimize() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Minimize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Import-file(s) in Viewer or Editor.
        '''</summary>
        Friend ReadOnly Property ToolTip1_OpenFile() As String
            Get
                Return ResourceManager.GetString("ToolTip1_OpenFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open selected import-file(s) folder.
        '''</summary>
        Friend ReadOnly Property ToolTip1_OpenFolder() As String
            Get
                Return ResourceManager.GetString("ToolTip1_OpenFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Check all export conditions at a row (Default conditions: Check out charactersistics always; Check valid only charactersistics with visible status; Check only charactersistics with defined meas results.).
        '''</summary>
        Friend ReadOnly Property ToolTip1_PbSelectAll() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAll", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select export for all critical characteristics (RED) at the current export measurement seleciton.
        '''</summary>
        Friend ReadOnly Property ToolTip1_PbSelectAllCrit() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllCrit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select export for all Not valid charactersistics (Status=INV) at the current export measurement seleciton.
        '''</summary>
        Friend ReadOnly Property ToolTip1_PbSelectAllInv() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllInv", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select export for all valid and OK characteristics (GREEN).
        '''</summary>
        Friend ReadOnly Property ToolTip1_PbSelectAllOk() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllOk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select export for all out of tolerance characteristics (YELLOW) only at current export measurement seleciton.
        '''</summary>
        Friend ReadOnly Property ToolTip1_PbSelectAllOOT() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PbSelectAllOOT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to It is recommended that 2021x users avoid using Command Mode for PC-DMIS.
        '''Use the latest available version and instead the Manual Mode for PC-DMIS which primarily operates  like a normal PC-DMIS execution. All VelviLin export functions work with this mode.
        '''.
        '''</summary>
        Friend ReadOnly Property Tooltip1_PcdCmdModeEx() As String
            Get
                Return ResourceManager.GetString("Tooltip1_PcdCmdModeEx", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Command Mode only avilable for PC-Dmis 2021x and lower version. It is strong recommend to update you PC-Dmis version 2021x.
        '''.
        '''</summary>
        Friend ReadOnly Property Tooltip1_PcdCmdModeExec() As String
            Get
                Return ResourceManager.GetString("Tooltip1_PcdCmdModeExec", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Menu entry for starting PC-DMIS. Can not closed forcely.
        '''</summary>
        Friend ReadOnly Property ToolTip1_PcdOnline() As String
            Get
                Return ResourceManager.GetString("ToolTip1_PcdOnline", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save Excel config file.
        '''</summary>
        Friend ReadOnly Property ToolTip1_SaveXlConfig() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SaveXlConfig", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open Settings.
        '''</summary>
        Friend ReadOnly Property ToolTip1_Settings() As String
            Get
                Return ResourceManager.GetString("ToolTip1_Settings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open only the folder with skipped ascii to xls.
        '''</summary>
        Friend ReadOnly Property ToolTip1_SkippedAsc() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SkippedAsc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open only the folder with skipped xls to ascii.
        '''</summary>
        Friend ReadOnly Property ToolTip1_SkippedXls() As String
            Get
                Return ResourceManager.GetString("ToolTip1_SkippedXls", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  .
        '''</summary>
        Friend ReadOnly Property ToolTip1_TPAxisOnly() As String
            Get
                Return ResourceManager.GetString("ToolTip1_TPAxisOnly", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If this checkbox is checked only one letter instead of x, y or z will be used as identifire for each corresponding axis values..
        '''</summary>
        Friend ReadOnly Property ToolTip1_UseAxisLetter() As String
            Get
                Return ResourceManager.GetString("ToolTip1_UseAxisLetter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If this checkbox is checked a shortcut without special characters will be generated, the file name extension &apos;Part number&apos; will be used instead of &apos;Name&apos;. If there is no entry for &apos;Part number&apos;, 
        '''the original file name will remain..
        '''</summary>
        Friend ReadOnly Property ToolTip1_UseAxisLetterEx() As String
            Get
                Return ResourceManager.GetString("ToolTip1_UseAxisLetterEx", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Check to activate log file for PC Dmis Execution.
        '''</summary>
        Friend ReadOnly Property ToolTip2_ActivateLog() As String
            Get
                Return ResourceManager.GetString("ToolTip2_ActivateLog", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If checkbox checked and a default app for this file type is set, after file conversion this file opens in its asspciated application and starts instantly.
        '''</summary>
        Friend ReadOnly Property ToolTip2_AutoOpenXlTarget() As String
            Get
                Return ResourceManager.GetString("ToolTip2_AutoOpenXlTarget", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select all characteristics (incl. o.t,. ok and nodeviation). Other selection options (i.e. critical, n.valid, out of tolerance or ok) are now disabled..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CharALL() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select critical characteristics (incl. RED only). Other selection options (i.e. o.t, n.valid, out of tolerance or ok) are now disabled..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CharCRIT() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharCRIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select not valid characteristics (incl. BLUE only). Other selection options (i.e. critical, o.t, ok or ok) are now disabled..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CharINV() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharINV", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select tolerance and nodeviation charatcteristics only (GREEN). Other selection options (i.e. critical, o.t, n.valid or out of tolerance) are now disabled..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CharOK() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharOK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select out of tolerance characteristics only (YELLOW). Other selection options (i.e. critical, n.valid, OK or nodeviation) are now disabled..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CharOOT() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CharOOT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Only Create NewParts batchfile and don&apos;t start PC Dmis. No loop case is skipped..
        '''</summary>
        Friend ReadOnly Property ToolTip2_CloseBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_CloseBatch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Check to deactivate log file for PC Dmis Execution.
        '''</summary>
        Friend ReadOnly Property ToolTip2_DeactivateLog() As String
            Get
                Return ResourceManager.GetString("ToolTip2_DeactivateLog", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Show and download file examples from user manual to output filters.
        '''</summary>
        Friend ReadOnly Property ToolTip2_Examples() As String
            Get
                Return ResourceManager.GetString("ToolTip2_Examples", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import batch file, with all settings for PC Dmis dialogs, into presetting.
        '''</summary>
        Friend ReadOnly Property ToolTip2_ImportBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_ImportBatch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save current presettings as batch file to predefined output path.
        '''</summary>
        Friend ReadOnly Property ToolTip2_SaveBatch() As String
            Get
                Return ResourceManager.GetString("ToolTip2_SaveBatch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open the export folder with files.
        '''</summary>
        Friend ReadOnly Property ToolTip2_TbExportPath() As String
            Get
                Return ResourceManager.GetString("ToolTip2_TbExportPath", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If checkbox is checked. The export of visible dimensions is not realized..
        '''</summary>
        Friend ReadOnly Property ToolTip2_TPAxisOnly() As String
            Get
                Return ResourceManager.GetString("ToolTip2_TPAxisOnly", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
