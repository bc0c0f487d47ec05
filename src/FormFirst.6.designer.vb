Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFirst))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SplitContBase = New System.Windows.Forms.SplitContainer()
        Me.PbPcdOnline = New System.Windows.Forms.PictureBox()
        Me.PbImportPcd = New System.Windows.Forms.PictureBox()
        Me.PbOpenFile = New System.Windows.Forms.PictureBox()
        Me.PbOpenFolder = New System.Windows.Forms.PictureBox()
        Me.PbInfo = New System.Windows.Forms.PictureBox()
        Me.PbImportQuindos = New System.Windows.Forms.PictureBox()
        Me.PbImportQdas = New System.Windows.Forms.PictureBox()
        Me.PbExportExcel = New System.Windows.Forms.PictureBox()
        Me.PbExportAscii = New System.Windows.Forms.PictureBox()
        Me.PbSettings = New System.Windows.Forms.PictureBox()
        Me.PbHome = New System.Windows.Forms.PictureBox()
        Me.SplitContInfo = New System.Windows.Forms.SplitContainer()
        Me.PanelInfo = New System.Windows.Forms.Panel()
        Me.TlpInfoHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.PboxHexLogo = New System.Windows.Forms.PictureBox()
        Me.LblInfo = New System.Windows.Forms.Label()
        Me.PanInfo = New System.Windows.Forms.Panel()
        Me.TlpInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblInfoAbout = New System.Windows.Forms.Label()
        Me.BtManual = New System.Windows.Forms.Button()
        Me.LineInfo0 = New System.Windows.Forms.PictureBox()
        Me.LblLicInfo = New System.Windows.Forms.Label()
        Me.LblLicOwner = New System.Windows.Forms.Label()
        Me.LblLicCity = New System.Windows.Forms.Label()
        Me.LblInfo1 = New System.Windows.Forms.Label()
        Me.LblLicOrderNo = New System.Windows.Forms.Label()
        Me.LblLicType = New System.Windows.Forms.Label()
        Me.LblLicExpiration = New System.Windows.Forms.Label()
        Me.LblAboutApp = New System.Windows.Forms.Label()
        Me.LblLicVersion = New System.Windows.Forms.Label()
        Me.LblLicVolume = New System.Windows.Forms.Label()
        Me.LblLicOptions = New System.Windows.Forms.Label()
        Me.LblLicKey = New System.Windows.Forms.Label()
        Me.PanLic = New System.Windows.Forms.Panel()
        Me.BtLicRequest = New System.Windows.Forms.Button()
        Me.BtLicRehost = New System.Windows.Forms.Button()
        Me.LineInfo1 = New System.Windows.Forms.PictureBox()
        Me.LineInfo2 = New System.Windows.Forms.PictureBox()
        Me.LblFramework = New System.Windows.Forms.Label()
        Me.SplitContHome = New System.Windows.Forms.SplitContainer()
        Me.TlpHomeHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.LblHome = New System.Windows.Forms.Label()
        Me.PbExcelReportDesign = New System.Windows.Forms.PictureBox()
        Me.TlpHome = New System.Windows.Forms.TableLayoutPanel()
        Me.DgvCharacteristicProperties = New System.Windows.Forms.DataGridView()
        Me.DgvCharacteristicsCol1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvCharacteristicsCol2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Hidden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LineHome2 = New System.Windows.Forms.PictureBox()
        Me.LineHome1 = New System.Windows.Forms.PictureBox()
        Me.LblTotal = New System.Windows.Forms.Label()
        Me.DgvCharacteristics = New System.Windows.Forms.DataGridView()
        Me.CharCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CharColor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CharCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CharName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CharNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LblPartNumber = New System.Windows.Forms.Label()
        Me.TbPartNumber = New CustControl.CustomTextBox()
        Me.DgvHeader = New System.Windows.Forms.DataGridView()
        Me.DgvHeaderTraceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvHeaderTraceValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvHeaderTraceDescr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TbPartAmendmentStatus = New CustControl.CustomTextBox()
        Me.LblPartAmendmentStatus = New System.Windows.Forms.Label()
        Me.TbPartDescription = New CustControl.CustomTextBox()
        Me.LblPartDescription = New System.Windows.Forms.Label()
        Me.LblFileName = New System.Windows.Forms.Label()
        Me.LblCharacteristics = New System.Windows.Forms.Label()
        Me.LblCharacteristicValues = New System.Windows.Forms.Label()
        Me.CbFileName = New VelviLin.CustomComboBox()
        Me.PanAmpel = New System.Windows.Forms.Panel()
        Me.PboxInvalid = New System.Windows.Forms.PictureBox()
        Me.TbInvalid = New CustControl.CustomTextBox()
        Me.PboxAll = New System.Windows.Forms.PictureBox()
        Me.PboxRed = New System.Windows.Forms.PictureBox()
        Me.PboxGreen = New System.Windows.Forms.PictureBox()
        Me.TbRed = New CustControl.CustomTextBox()
        Me.PboxYellow = New System.Windows.Forms.PictureBox()
        Me.TbAll = New CustControl.CustomTextBox()
        Me.TbGreen = New CustControl.CustomTextBox()
        Me.TbYellow = New CustControl.CustomTextBox()
        Me.LblCurrentCfg = New System.Windows.Forms.Label()
        Me.TbCurrentCfg = New CustControl.CustomTextBox()
        Me.ChbAlwaysAll = New System.Windows.Forms.CheckBox()
        Me.PanHeaderData = New System.Windows.Forms.Panel()
        Me.RbExcel = New VelviLin.CustControl.CustomRadioButton()
        Me.RbAscii = New VelviLin.CustControl.CustomRadioButton()
        Me.LblHeader = New System.Windows.Forms.Label()
        Me.LineHome0 = New System.Windows.Forms.PictureBox()
        Me.SplitContSettings = New System.Windows.Forms.SplitContainer()
        Me.TlpSettingsHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSettings = New System.Windows.Forms.Label()
        Me.PanSettings = New System.Windows.Forms.Panel()
        Me.TlpSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.LblAsciiHeader1 = New System.Windows.Forms.Label()
        Me.LblExcelHeader = New System.Windows.Forms.Label()
        Me.LineEndQdas = New System.Windows.Forms.PictureBox()
        Me.LblAsciiHeader = New System.Windows.Forms.Label()
        Me.BtResetSettings = New System.Windows.Forms.Button()
        Me.LblInvAsc = New System.Windows.Forms.Label()
        Me.TbActionLimit = New CustControl.CustomTextBox()
        Me.CbDecimalPlaces = New VelviLin.CustomComboBox()
        Me.ChbTruePos = New System.Windows.Forms.CheckBox()
        Me.BtExcel = New System.Windows.Forms.Button()
        Me.BtBatch = New System.Windows.Forms.Button()
        Me.LineSet0 = New System.Windows.Forms.PictureBox()
        Me.LblAscConfig = New System.Windows.Forms.Label()
        Me.LineExcelHeader = New System.Windows.Forms.PictureBox()
        Me.LineEndAsci = New System.Windows.Forms.PictureBox()
        Me.CbDateFormat = New VelviLin.CustomComboBox()
        Me.LblDateFormat = New System.Windows.Forms.Label()
        Me.PanOutputFile = New System.Windows.Forms.Panel()
        Me.LblOutputFile = New System.Windows.Forms.Label()
        Me.LblProgress = New System.Windows.Forms.Label()
        Me.TbInvAsc = New CustControl.CustomTextBox()
        Me.PanOutPath = New System.Windows.Forms.Panel()
        Me.TbOutputPath = New CustControl.CustomTextBox()
        Me.BtOutputPath = New System.Windows.Forms.Button()
        Me.PanThemes = New System.Windows.Forms.Panel()
        Me.TogButTheme = New CustControl.CustomToggleButton()
        Me.LblThemeDark = New System.Windows.Forms.Label()
        Me.CbAsciFileExtension = New VelviLin.CustomComboBox()
        Me.ChbUseOutputFileCounter = New System.Windows.Forms.CheckBox()
        Me.LineEndGeneral = New System.Windows.Forms.PictureBox()
        Me.PanAsciiConfig = New System.Windows.Forms.Panel()
        Me.BtSaveAscConfig = New System.Windows.Forms.Button()
        Me.BtLoadAscConfig = New System.Windows.Forms.Button()
        Me.TbAsciiConfig = New CustControl.CustomTextBox()
        Me.LblOutputFileSeparator = New System.Windows.Forms.Label()
        Me.TbInvXls = New CustControl.CustomTextBox()
        Me.BtAdvanced = New System.Windows.Forms.Button()
        Me.LblLanguage = New System.Windows.Forms.Label()
        Me.LblThemes = New System.Windows.Forms.Label()
        Me.LblGeneral = New System.Windows.Forms.Label()
        Me.CbLanguage = New VelviLin.CustomComboBox()
        Me.CbAsciiFileSeparator = New VelviLin.CustomComboBox()
        Me.LblAsciiFileSeparator = New System.Windows.Forms.Label()
        Me.PanReportFormat = New System.Windows.Forms.Panel()
        Me.RbDimInRows = New VelviLin.CustControl.CustomRadioButton()
        Me.RbDimInColumns = New VelviLin.CustControl.CustomRadioButton()
        Me.DgvReportData = New System.Windows.Forms.DataGridView()
        Me.DgvReportDataCol1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvReportDataCol2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DgvReportDataCol3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvReportDataCol4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ExcelReportBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DgvXlHeaderTraces = New System.Windows.Forms.DataGridView()
        Me.XlTraceFieldName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XlTraceFieldUse = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.XlTraceFieldCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XlTraceFieldRow = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HeaderTraceFieldBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DgvAsciiValues = New System.Windows.Forms.DataGridView()
        Me.DgvAsciiValuesColID = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.AsciiValuesBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DgvAscHeaderTraces = New System.Windows.Forms.DataGridView()
        Me.HeaderNameAscii = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HeaderDescriptAscii = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AsciiHeaderBindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.LblAscii = New System.Windows.Forms.Label()
        Me.LblOutputPath = New System.Windows.Forms.Label()
        Me.LblAdvanced = New System.Windows.Forms.Label()
        Me.LblOutputFileName = New System.Windows.Forms.Label()
        Me.TlpAsciiOutputFile = New System.Windows.Forms.TableLayoutPanel()
        Me.CbOutputFileName1 = New VelviLin.CustomComboBox()
        Me.CbOutputFileName2 = New VelviLin.CustomComboBox()
        Me.CbOutputFileName3 = New VelviLin.CustomComboBox()
        Me.CbOutputFileName4 = New VelviLin.CustomComboBox()
        Me.CbOutputFileName5 = New VelviLin.CustomComboBox()
        Me.LblExcel = New System.Windows.Forms.Label()
        Me.LblFeatureFilterExcel = New System.Windows.Forms.Label()
        Me.CbFeatureFilterExcel = New VelviLin.CustomComboBox()
        Me.lblExcelDesignType = New System.Windows.Forms.Label()
        Me.CbExcelDesignType = New VelviLin.CustomComboBox()
        Me.DgvXlGeneralTraces = New System.Windows.Forms.DataGridView()
        Me.TFProperty = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TFName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CbFeatureFilterAscii = New VelviLin.CustomComboBox()
        Me.LblFeatureFilterAscii = New System.Windows.Forms.Label()
        Me.LblAsciFileExtension = New System.Windows.Forms.Label()
        Me.LblUseOutputFileCounter = New System.Windows.Forms.Label()
        Me.CbOutputFileSeparator = New VelviLin.CustomComboBox()
        Me.TlpAdvanced = New System.Windows.Forms.TableLayoutPanel()
        Me.ChbShowProgress = New System.Windows.Forms.CheckBox()
        Me.ChbUseAxisLetter = New System.Windows.Forms.CheckBox()
        Me.ChbUseAxisLetterEx = New System.Windows.Forms.CheckBox()
        Me.LineEndExcelHeader = New System.Windows.Forms.PictureBox()
        Me.LineEndXlTraces = New System.Windows.Forms.PictureBox()
        Me.LineEndAdvanced = New System.Windows.Forms.PictureBox()
        Me.LineAsciiHeader = New System.Windows.Forms.PictureBox()
        Me.LineEndAsciiHeader = New System.Windows.Forms.PictureBox()
        Me.PanExcelConfig = New System.Windows.Forms.Panel()
        Me.BtSaveXlConfig = New System.Windows.Forms.Button()
        Me.BtLoadXlConfig = New System.Windows.Forms.Button()
        Me.TbConfigFile = New CustControl.CustomTextBox()
        Me.LblCfgReportData = New System.Windows.Forms.Label()
        Me.LblInvXls = New System.Windows.Forms.Label()
        Me.LblOutputFileNameExample = New System.Windows.Forms.Label()
        Me.LblQdas = New System.Windows.Forms.Label()
        Me.LblIdFrom = New System.Windows.Forms.Label()
        Me.LblIdSeparator = New System.Windows.Forms.Label()
        Me.TlpQdas = New System.Windows.Forms.TableLayoutPanel()
        Me.CbIdSeparator = New VelviLin.CustomComboBox()
        Me.CbIdFrom1 = New VelviLin.CustomComboBox()
        Me.CbIdFrom2 = New VelviLin.CustomComboBox()
        Me.CbIdFrom3 = New VelviLin.CustomComboBox()
        Me.TlpPcd = New System.Windows.Forms.TableLayoutPanel()
        Me.ChbMultilineComments = New System.Windows.Forms.CheckBox()
        Me.RbPcdCmdModeEx = New VelviLin.CustControl.CustomRadioButton()
        Me.RbPcdCmdModeExec = New VelviLin.CustControl.CustomRadioButton()
        Me.RbPcdCmdModeDefault = New VelviLin.CustControl.CustomRadioButton()
        Me.ChbMinimizeToTray = New System.Windows.Forms.CheckBox()
        Me.LblMultilineComments = New System.Windows.Forms.Label()
        Me.LblPcdCmdMode = New System.Windows.Forms.Label()
        Me.LblAxLetter = New System.Windows.Forms.Label()
        Me.LblDecimalPlaces = New System.Windows.Forms.Label()
        Me.LblActionLimit = New System.Windows.Forms.Label()
        Me.LblBatch = New System.Windows.Forms.Label()
        Me.LineEndPcd = New System.Windows.Forms.PictureBox()
        Me.LblPcd = New System.Windows.Forms.Label()
        Me.LblTruePos = New System.Windows.Forms.Label()
        Me.LblMinimizeToTray = New System.Windows.Forms.Label()
        Me.BtAscii = New System.Windows.Forms.Button()
        Me.BtPcd = New System.Windows.Forms.Button()
        Me.BtQdas = New System.Windows.Forms.Button()
        Me.LineEndExcel = New System.Windows.Forms.PictureBox()
        Me.BtGeneral = New System.Windows.Forms.Button()
        Me.LblResetSettings = New System.Windows.Forms.Label()
        Me.LblSelectChars = New System.Windows.Forms.Label()
        Me.LblExcelHeader1 = New System.Windows.Forms.Label()
        Me.LblXlTraces = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StStripFirst = New System.Windows.Forms.StatusStrip()
        Me.StatusFirst = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgresBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerStartArgs = New System.Windows.Forms.Timer(Me.components)
        Me.TimerExportExcel = New System.Windows.Forms.Timer(Me.components)
        Me.TimerImportFromQdas = New System.Windows.Forms.Timer(Me.components)
        Me.TimerPcdEndExecution = New System.Windows.Forms.Timer(Me.components)
        Me.AsciiHeaderBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.AscHeaderTraceFieldsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.SplitContBase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContBase.Panel1.SuspendLayout()
        Me.SplitContBase.Panel2.SuspendLayout()
        Me.SplitContBase.SuspendLayout()
        CType(Me.PbPcdOnline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbImportPcd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbOpenFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbOpenFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbImportQuindos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbImportQdas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbExportExcel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbExportAscii, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbHome, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContInfo.Panel1.SuspendLayout()
        Me.SplitContInfo.Panel2.SuspendLayout()
        Me.SplitContInfo.SuspendLayout()
        Me.PanelInfo.SuspendLayout()
        Me.TlpInfoHeader.SuspendLayout()
        CType(Me.PboxHexLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanInfo.SuspendLayout()
        Me.TlpInfo.SuspendLayout()
        CType(Me.LineInfo0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanLic.SuspendLayout()
        CType(Me.LineInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineInfo2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContHome, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContHome.Panel1.SuspendLayout()
        Me.SplitContHome.Panel2.SuspendLayout()
        Me.SplitContHome.SuspendLayout()
        Me.TlpHomeHeader.SuspendLayout()
        CType(Me.PbExcelReportDesign, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TlpHome.SuspendLayout()
        CType(Me.DgvCharacteristicProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineHome2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineHome1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvCharacteristics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanAmpel.SuspendLayout()
        CType(Me.PboxInvalid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PboxAll, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PboxRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PboxGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PboxYellow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanHeaderData.SuspendLayout()
        CType(Me.LineHome0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContSettings.Panel1.SuspendLayout()
        Me.SplitContSettings.Panel2.SuspendLayout()
        Me.SplitContSettings.SuspendLayout()
        Me.TlpSettingsHeader.SuspendLayout()
        Me.PanSettings.SuspendLayout()
        Me.TlpSettings.SuspendLayout()
        CType(Me.LineEndQdas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineSet0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineExcelHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineEndAsci, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanOutputFile.SuspendLayout()
        Me.PanOutPath.SuspendLayout()
        Me.PanThemes.SuspendLayout()
        CType(Me.LineEndGeneral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanAsciiConfig.SuspendLayout()
        Me.PanReportFormat.SuspendLayout()
        CType(Me.DgvReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExcelReportBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvXlHeaderTraces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderTraceFieldBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvAsciiValues, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AsciiValuesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvAscHeaderTraces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AsciiHeaderBindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TlpAsciiOutputFile.SuspendLayout()
        CType(Me.DgvXlGeneralTraces, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TlpAdvanced.SuspendLayout()
        CType(Me.LineEndExcelHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineEndXlTraces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineEndAdvanced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineAsciiHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineEndAsciiHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanExcelConfig.SuspendLayout()
        Me.TlpQdas.SuspendLayout()
        Me.TlpPcd.SuspendLayout()
        CType(Me.LineEndPcd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineEndExcel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StStripFirst.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.AsciiHeaderBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AscHeaderTraceFieldsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContBase
        '
        Me.SplitContBase.Cursor = System.Windows.Forms.Cursors.VSplit
        resources.ApplyResources(Me.SplitContBase, "SplitContBase")
        Me.SplitContBase.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContBase.ForeColor = System.Drawing.Color.White
        Me.SplitContBase.Name = "SplitContBase"
        '
        'SplitContBase.Panel1
        '
        Me.SplitContBase.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.SplitContBase.Panel1.Controls.Add(Me.PbPcdOnline)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbImportPcd)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbOpenFile)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbOpenFolder)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbInfo)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbImportQuindos)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbImportQdas)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbExportExcel)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbExportAscii)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbSettings)
        Me.SplitContBase.Panel1.Controls.Add(Me.PbHome)
        Me.SplitContBase.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.SplitContBase.Panel1.ForeColor = System.Drawing.Color.White
        '
        'SplitContBase.Panel2
        '
        Me.SplitContBase.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(53, Byte), Integer))
        Me.SplitContBase.Panel2.Controls.Add(Me.SplitContInfo)
        Me.SplitContBase.Panel2.Controls.Add(Me.SplitContHome)
        Me.SplitContBase.Panel2.Controls.Add(Me.SplitContSettings)
        Me.SplitContBase.Panel2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.SplitContBase.Panel2, "SplitContBase.Panel2")
        Me.SplitContBase.Panel2.ForeColor = System.Drawing.Color.White
        Me.SplitContBase.TabStop = False
        '
        'PbPcdOnline
        '
        resources.ApplyResources(Me.PbPcdOnline, "PbPcdOnline")
        Me.PbPcdOnline.Name = "PbPcdOnline"
        Me.PbPcdOnline.TabStop = False
        '
        'PbImportPcd
        '
        resources.ApplyResources(Me.PbImportPcd, "PbImportPcd")
        Me.PbImportPcd.Name = "PbImportPcd"
        Me.PbImportPcd.TabStop = False
        '
        'PbOpenFile
        '
        resources.ApplyResources(Me.PbOpenFile, "PbOpenFile")
        Me.PbOpenFile.Image = My.Resources.Resources.OpenFile
        Me.PbOpenFile.Name = "PbOpenFile"
        Me.PbOpenFile.TabStop = False
        '
        'PbOpenFolder
        '
        resources.ApplyResources(Me.PbOpenFolder, "PbOpenFolder")
        Me.PbOpenFolder.Image = My.Resources.Resources.OpenFolder
        Me.PbOpenFolder.Name = "PbOpenFolder"
        Me.PbOpenFolder.TabStop = False
        '
        'PbInfo
        '
        resources.ApplyResources(Me.PbInfo, "PbInfo")
        Me.PbInfo.Name = "PbInfo"
        Me.PbInfo.TabStop = False
        '
        'PbImportQuindos
        '
        resources.ApplyResources(Me.PbImportQuindos, "PbImportQuindos")
        Me.PbImportQuindos.Name = "PbImportQuindos"
        Me.PbImportQuindos.TabStop = False
        '
        'PbImportQdas
        '
        resources.ApplyResources(Me.PbImportQdas, "PbImportQdas")
        Me.PbImportQdas.Name = "PbImportQdas"
        Me.PbImportQdas.TabStop = False
        '
        'PbExportExcel
        '
        resources.ApplyResources(Me.PbExportExcel, "PbExportExcel")
        Me.PbExportExcel.Name = "PbExportExcel"
        Me.PbExportExcel.TabStop = False
        '
        'PbExportAscii
        '
        resources.ApplyResources(Me.PbExportAscii, "PbExportAscii")
        Me.PbExportAscii.Name = "PbExportAscii"
        Me.PbExportAscii.TabStop = False
        '
        'PbSettings
        '
        resources.ApplyResources(Me.PbSettings, "PbSettings")
        Me.PbSettings.Name = "PbSettings"
        Me.PbSettings.TabStop = False
        '
        'PbHome
        '
        resources.ApplyResources(Me.PbHome, "PbHome")
        Me.PbHome.Name = "PbHome"
        Me.PbHome.TabStop = False
        '
        'SplitContInfo
        '
        Me.SplitContInfo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        resources.ApplyResources(Me.SplitContInfo, "SplitContInfo")
        Me.SplitContInfo.Name = "SplitContInfo"
        '
        'SplitContInfo.Panel1
        '
        Me.SplitContInfo.Panel1.Controls.Add(Me.PanelInfo)
        '
        'SplitContInfo.Panel2
        '
        Me.SplitContInfo.Panel2.Controls.Add(Me.PanInfo)
        resources.ApplyResources(Me.SplitContInfo.Panel2, "SplitContInfo.Panel2")
        Me.SplitContInfo.TabStop = False
        '
        'PanelInfo
        '
        Me.PanelInfo.Controls.Add(Me.TlpInfoHeader)
        resources.ApplyResources(Me.PanelInfo, "PanelInfo")
        Me.PanelInfo.Name = "PanelInfo"
        '
        'TlpInfoHeader
        '
        resources.ApplyResources(Me.TlpInfoHeader, "TlpInfoHeader")
        Me.TlpInfoHeader.Controls.Add(Me.PboxHexLogo, 1, 0)
        Me.TlpInfoHeader.Controls.Add(Me.LblInfo, 0, 0)
        Me.TlpInfoHeader.Name = "TlpInfoHeader"
        '
        'PboxHexLogo
        '
        resources.ApplyResources(Me.PboxHexLogo, "PboxHexLogo")
        Me.PboxHexLogo.Name = "PboxHexLogo"
        Me.PboxHexLogo.TabStop = False
        '
        'LblInfo
        '
        resources.ApplyResources(Me.LblInfo, "LblInfo")
        Me.LblInfo.Name = "LblInfo"
        '
        'PanInfo
        '
        Me.PanInfo.Controls.Add(Me.TlpInfo)
        resources.ApplyResources(Me.PanInfo, "PanInfo")
        Me.PanInfo.Name = "PanInfo"
        '
        'TlpInfo
        '
        resources.ApplyResources(Me.TlpInfo, "TlpInfo")
        Me.TlpInfo.Controls.Add(Me.LblInfoAbout, 0, 1)
        Me.TlpInfo.Controls.Add(Me.BtManual, 0, 19)
        Me.TlpInfo.Controls.Add(Me.LineInfo0, 0, 0)
        Me.TlpInfo.Controls.Add(Me.LblLicInfo, 0, 7)
        Me.TlpInfo.Controls.Add(Me.LblLicOwner, 0, 9)
        Me.TlpInfo.Controls.Add(Me.LblLicCity, 0, 10)
        Me.TlpInfo.Controls.Add(Me.LblInfo1, 1, 3)
        Me.TlpInfo.Controls.Add(Me.LblLicOrderNo, 0, 11)
        Me.TlpInfo.Controls.Add(Me.LblLicType, 0, 13)
        Me.TlpInfo.Controls.Add(Me.LblLicExpiration, 0, 16)
        Me.TlpInfo.Controls.Add(Me.LblAboutApp, 1, 1)
        Me.TlpInfo.Controls.Add(Me.LblLicVersion, 0, 12)
        Me.TlpInfo.Controls.Add(Me.LblLicVolume, 0, 14)
        Me.TlpInfo.Controls.Add(Me.LblLicOptions, 0, 15)
        Me.TlpInfo.Controls.Add(Me.LblLicKey, 0, 8)
        Me.TlpInfo.Controls.Add(Me.PanLic, 1, 7)
        Me.TlpInfo.Controls.Add(Me.LineInfo1, 0, 5)
        Me.TlpInfo.Controls.Add(Me.LineInfo2, 0, 17)
        Me.TlpInfo.Controls.Add(Me.LblFramework, 1, 2)
        Me.TlpInfo.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TlpInfo.Name = "TlpInfo"
        '
        'LblInfoAbout
        '
        resources.ApplyResources(Me.LblInfoAbout, "LblInfoAbout")
        Me.LblInfoAbout.Name = "LblInfoAbout"
        '
        'BtManual
        '
        Me.BtManual.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        resources.ApplyResources(Me.BtManual, "BtManual")
        Me.BtManual.Name = "BtManual"
        Me.BtManual.UseVisualStyleBackColor = True
        '
        'LineInfo0
        '
        Me.LineInfo0.BackColor = System.Drawing.Color.Red
        Me.TlpInfo.SetColumnSpan(Me.LineInfo0, 2)
        resources.ApplyResources(Me.LineInfo0, "LineInfo0")
        Me.LineInfo0.Name = "LineInfo0"
        Me.LineInfo0.TabStop = False
        '
        'LblLicInfo
        '
        resources.ApplyResources(Me.LblLicInfo, "LblLicInfo")
        Me.LblLicInfo.Name = "LblLicInfo"
        '
        'LblLicOwner
        '
        resources.ApplyResources(Me.LblLicOwner, "LblLicOwner")
        Me.LblLicOwner.Name = "LblLicOwner"
        '
        'LblLicCity
        '
        resources.ApplyResources(Me.LblLicCity, "LblLicCity")
        Me.LblLicCity.Name = "LblLicCity"
        '
        'LblInfo1
        '
        Me.LblInfo1.AutoEllipsis = True
        resources.ApplyResources(Me.LblInfo1, "LblInfo1")
        Me.LblInfo1.Name = "LblInfo1"
        '
        'LblLicOrderNo
        '
        resources.ApplyResources(Me.LblLicOrderNo, "LblLicOrderNo")
        Me.LblLicOrderNo.Name = "LblLicOrderNo"
        '
        'LblLicType
        '
        resources.ApplyResources(Me.LblLicType, "LblLicType")
        Me.LblLicType.Name = "LblLicType"
        '
        'LblLicExpiration
        '
        resources.ApplyResources(Me.LblLicExpiration, "LblLicExpiration")
        Me.LblLicExpiration.Name = "LblLicExpiration"
        '
        'LblAboutApp
        '
        Me.LblAboutApp.AutoEllipsis = True
        resources.ApplyResources(Me.LblAboutApp, "LblAboutApp")
        Me.LblAboutApp.Name = "LblAboutApp"
        '
        'LblLicVersion
        '
        resources.ApplyResources(Me.LblLicVersion, "LblLicVersion")
        Me.LblLicVersion.Name = "LblLicVersion"
        '
        'LblLicVolume
        '
        resources.ApplyResources(Me.LblLicVolume, "LblLicVolume")
        Me.LblLicVolume.Name = "LblLicVolume"
        '
        'LblLicOptions
        '
        resources.ApplyResources(Me.LblLicOptions, "LblLicOptions")
        Me.LblLicOptions.Name = "LblLicOptions"
        '
        'LblLicKey
        '
        resources.ApplyResources(Me.LblLicKey, "LblLicKey")
        Me.LblLicKey.Name = "LblLicKey"
        '
        'PanLic
        '
        Me.PanLic.Controls.Add(Me.BtLicRequest)
        Me.PanLic.Controls.Add(Me.BtLicRehost)
        resources.ApplyResources(Me.PanLic, "PanLic")
        Me.PanLic.Name = "PanLic"
        '
        'BtLicRequest
        '
        resources.ApplyResources(Me.BtLicRequest, "BtLicRequest")
        Me.BtLicRequest.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtLicRequest.Name = "BtLicRequest"
        Me.BtLicRequest.UseVisualStyleBackColor = True
        '
        'BtLicRehost
        '
        resources.ApplyResources(Me.BtLicRehost, "BtLicRehost")
        Me.BtLicRehost.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtLicRehost.Name = "BtLicRehost"
        Me.BtLicRehost.UseVisualStyleBackColor = True
        '
        'LineInfo1
        '
        Me.LineInfo1.BackColor = System.Drawing.Color.Red
        Me.TlpInfo.SetColumnSpan(Me.LineInfo1, 2)
        resources.ApplyResources(Me.LineInfo1, "LineInfo1")
        Me.LineInfo1.Name = "LineInfo1"
        Me.LineInfo1.TabStop = False
        '
        'LineInfo2
        '
        Me.LineInfo2.BackColor = System.Drawing.Color.Red
        Me.TlpInfo.SetColumnSpan(Me.LineInfo2, 2)
        resources.ApplyResources(Me.LineInfo2, "LineInfo2")
        Me.LineInfo2.Name = "LineInfo2"
        Me.LineInfo2.TabStop = False
        '
        'LblFramework
        '
        Me.LblFramework.AutoEllipsis = True
        resources.ApplyResources(Me.LblFramework, "LblFramework")
        Me.LblFramework.Name = "LblFramework"
        '
        'SplitContHome
        '
        Me.SplitContHome.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        resources.ApplyResources(Me.SplitContHome, "SplitContHome")
        Me.SplitContHome.Name = "SplitContHome"
        '
        'SplitContHome.Panel1
        '
        Me.SplitContHome.Panel1.Controls.Add(Me.TlpHomeHeader)
        '
        'SplitContHome.Panel2
        '
        Me.SplitContHome.Panel2.Controls.Add(Me.TlpHome)
        resources.ApplyResources(Me.SplitContHome.Panel2, "SplitContHome.Panel2")
        Me.SplitContHome.TabStop = False
        '
        'TlpHomeHeader
        '
        resources.ApplyResources(Me.TlpHomeHeader, "TlpHomeHeader")
        Me.TlpHomeHeader.Controls.Add(Me.LblHome, 0, 0)
        Me.TlpHomeHeader.Controls.Add(Me.PbExcelReportDesign, 1, 0)
        Me.TlpHomeHeader.Name = "TlpHomeHeader"
        '
        'LblHome
        '
        resources.ApplyResources(Me.LblHome, "LblHome")
        Me.LblHome.Name = "LblHome"
        '
        'PbExcelReportDesign
        '
        resources.ApplyResources(Me.PbExcelReportDesign, "PbExcelReportDesign")
        Me.PbExcelReportDesign.Name = "PbExcelReportDesign"
        Me.PbExcelReportDesign.TabStop = False
        '
        'TlpHome
        '
        resources.ApplyResources(Me.TlpHome, "TlpHome")
        Me.TlpHome.Controls.Add(Me.DgvCharacteristicProperties, 2, 14)
        Me.TlpHome.Controls.Add(Me.LineHome2, 0, 12)
        Me.TlpHome.Controls.Add(Me.LineHome1, 0, 6)
        Me.TlpHome.Controls.Add(Me.LblTotal, 1, 11)
        Me.TlpHome.Controls.Add(Me.DgvCharacteristics, 0, 14)
        Me.TlpHome.Controls.Add(Me.LblPartNumber, 0, 5)
        Me.TlpHome.Controls.Add(Me.TbPartNumber, 1, 5)
        Me.TlpHome.Controls.Add(Me.DgvHeader, 1, 9)
        Me.TlpHome.Controls.Add(Me.TbPartAmendmentStatus, 1, 4)
        Me.TlpHome.Controls.Add(Me.LblPartAmendmentStatus, 0, 4)
        Me.TlpHome.Controls.Add(Me.TbPartDescription, 1, 3)
        Me.TlpHome.Controls.Add(Me.LblPartDescription, 0, 3)
        Me.TlpHome.Controls.Add(Me.LblFileName, 0, 2)
        Me.TlpHome.Controls.Add(Me.LblCharacteristics, 0, 13)
        Me.TlpHome.Controls.Add(Me.LblCharacteristicValues, 2, 13)
        Me.TlpHome.Controls.Add(Me.CbFileName, 1, 2)
        Me.TlpHome.Controls.Add(Me.PanAmpel, 2, 11)
        Me.TlpHome.Controls.Add(Me.LblCurrentCfg, 0, 8)
        Me.TlpHome.Controls.Add(Me.TbCurrentCfg, 1, 8)
        Me.TlpHome.Controls.Add(Me.ChbAlwaysAll, 0, 11)
        Me.TlpHome.Controls.Add(Me.PanHeaderData, 0, 9)
        Me.TlpHome.Controls.Add(Me.LineHome0, 0, 0)
        Me.TlpHome.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TlpHome.Name = "TlpHome"
        '
        'DgvCharacteristicProperties
        '
        Me.DgvCharacteristicProperties.AllowUserToAddRows = False
        Me.DgvCharacteristicProperties.AllowUserToDeleteRows = False
        Me.DgvCharacteristicProperties.AllowUserToResizeRows = False
        Me.DgvCharacteristicProperties.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DgvCharacteristicProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvCharacteristicProperties.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvCharacteristicsCol1, Me.DgvCharacteristicsCol2, Me.Hidden})
        Me.TlpHome.SetColumnSpan(Me.DgvCharacteristicProperties, 2)
        resources.ApplyResources(Me.DgvCharacteristicProperties, "DgvCharacteristicProperties")
        Me.DgvCharacteristicProperties.MultiSelect = False
        Me.DgvCharacteristicProperties.Name = "DgvCharacteristicProperties"
        Me.DgvCharacteristicProperties.RowHeadersVisible = False
        Me.DgvCharacteristicProperties.RowTemplate.Height = 25
        Me.DgvCharacteristicProperties.TabStop = False
        '
        'DgvCharacteristicsCol1
        '
        Me.DgvCharacteristicsCol1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        Me.DgvCharacteristicsCol1.DefaultCellStyle = DataGridViewCellStyle3
        resources.ApplyResources(Me.DgvCharacteristicsCol1, "DgvCharacteristicsCol1")
        Me.DgvCharacteristicsCol1.Name = "DgvCharacteristicsCol1"
        Me.DgvCharacteristicsCol1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvCharacteristicsCol1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DgvCharacteristicsCol2
        '
        Me.DgvCharacteristicsCol2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        Me.DgvCharacteristicsCol2.DefaultCellStyle = DataGridViewCellStyle4
        resources.ApplyResources(Me.DgvCharacteristicsCol2, "DgvCharacteristicsCol2")
        Me.DgvCharacteristicsCol2.Name = "DgvCharacteristicsCol2"
        Me.DgvCharacteristicsCol2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvCharacteristicsCol2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Hidden
        '
        resources.ApplyResources(Me.Hidden, "Hidden")
        Me.Hidden.Name = "Hidden"
        '
        'LineHome2
        '
        Me.LineHome2.BackColor = System.Drawing.Color.Red
        Me.TlpHome.SetColumnSpan(Me.LineHome2, 4)
        resources.ApplyResources(Me.LineHome2, "LineHome2")
        Me.LineHome2.Name = "LineHome2"
        Me.LineHome2.TabStop = False
        '
        'LineHome1
        '
        Me.LineHome1.BackColor = System.Drawing.Color.Red
        Me.TlpHome.SetColumnSpan(Me.LineHome1, 4)
        resources.ApplyResources(Me.LineHome1, "LineHome1")
        Me.LineHome1.Name = "LineHome1"
        Me.LineHome1.TabStop = False
        '
        'LblTotal
        '
        resources.ApplyResources(Me.LblTotal, "LblTotal")
        Me.LblTotal.Name = "LblTotal"
        '
        'DgvCharacteristics
        '
        Me.DgvCharacteristics.AllowUserToAddRows = False
        Me.DgvCharacteristics.AllowUserToResizeRows = False
        Me.DgvCharacteristics.BackgroundColor = System.Drawing.Color.White
        Me.DgvCharacteristics.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvCharacteristics.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CharCount, Me.CharColor, Me.CharCheck, Me.CharName, Me.CharNum})
        Me.TlpHome.SetColumnSpan(Me.DgvCharacteristics, 2)
        resources.ApplyResources(Me.DgvCharacteristics, "DgvCharacteristics")
        Me.DgvCharacteristics.MultiSelect = False
        Me.DgvCharacteristics.Name = "DgvCharacteristics"
        Me.DgvCharacteristics.RowHeadersVisible = False
        Me.DgvCharacteristics.RowTemplate.Height = 25
        Me.DgvCharacteristics.TabStop = False
        Me.DgvCharacteristics.Tag = ""
        '
        'CharCount
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.Format = "N0"
        DataGridViewCellStyle5.NullValue = "0"
        Me.CharCount.DefaultCellStyle = DataGridViewCellStyle5
        resources.ApplyResources(Me.CharCount, "CharCount")
        Me.CharCount.Name = "CharCount"
        Me.CharCount.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CharCount.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'CharColor
        '
        resources.ApplyResources(Me.CharColor, "CharColor")
        Me.CharColor.Name = "CharColor"
        Me.CharColor.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CharColor.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'CharCheck
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle6.NullValue = False
        Me.CharCheck.DefaultCellStyle = DataGridViewCellStyle6
        Me.CharCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.CharCheck, "CharCheck")
        Me.CharCheck.Name = "CharCheck"
        Me.CharCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'CharName
        '
        Me.CharName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.Black
        Me.CharName.DefaultCellStyle = DataGridViewCellStyle7
        resources.ApplyResources(Me.CharName, "CharName")
        Me.CharName.Name = "CharName"
        Me.CharName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CharName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'CharNum
        '
        Me.CharNum.FillWeight = 5.0!
        resources.ApplyResources(Me.CharNum, "CharNum")
        Me.CharNum.Name = "CharNum"
        '
        'LblPartNumber
        '
        resources.ApplyResources(Me.LblPartNumber, "LblPartNumber")
        Me.LblPartNumber.Name = "LblPartNumber"
        '
        'TbPartNumber
        '
        resources.ApplyResources(Me.TbPartNumber, "TbPartNumber")
        Me.TbPartNumber.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartNumber.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbPartNumber.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartNumber.BorderSize = 1
        Me.TbPartNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TlpHome.SetColumnSpan(Me.TbPartNumber, 3)
        Me.TbPartNumber.Name = "TbPartNumber"
        Me.TbPartNumber.ReadOnly = True
        Me.TbPartNumber.TabStop = False
        '
        'DgvHeader
        '
        Me.DgvHeader.AllowUserToAddRows = False
        Me.DgvHeader.AllowUserToDeleteRows = False
        Me.DgvHeader.AllowUserToResizeRows = False
        Me.DgvHeader.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DgvHeader.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DgvHeader.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvHeader.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvHeaderTraceName, Me.DgvHeaderTraceValue, Me.DgvHeaderTraceDescr})
        Me.TlpHome.SetColumnSpan(Me.DgvHeader, 3)
        resources.ApplyResources(Me.DgvHeader, "DgvHeader")
        Me.DgvHeader.Name = "DgvHeader"
        Me.DgvHeader.RowHeadersVisible = False
        Me.DgvHeader.RowTemplate.Height = 25
        Me.DgvHeader.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DgvHeader.TabStop = False
        Me.DgvHeader.Tag = ""
        '
        'DgvHeaderTraceName
        '
        Me.DgvHeaderTraceName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.Black
        Me.DgvHeaderTraceName.DefaultCellStyle = DataGridViewCellStyle8
        resources.ApplyResources(Me.DgvHeaderTraceName, "DgvHeaderTraceName")
        Me.DgvHeaderTraceName.Name = "DgvHeaderTraceName"
        Me.DgvHeaderTraceName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvHeaderTraceName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DgvHeaderTraceValue
        '
        Me.DgvHeaderTraceValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        Me.DgvHeaderTraceValue.DefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.DgvHeaderTraceValue, "DgvHeaderTraceValue")
        Me.DgvHeaderTraceValue.Name = "DgvHeaderTraceValue"
        Me.DgvHeaderTraceValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvHeaderTraceValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DgvHeaderTraceDescr
        '
        Me.DgvHeaderTraceDescr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DgvHeaderTraceDescr, "DgvHeaderTraceDescr")
        Me.DgvHeaderTraceDescr.Name = "DgvHeaderTraceDescr"
        '
        'TbPartAmendmentStatus
        '
        resources.ApplyResources(Me.TbPartAmendmentStatus, "TbPartAmendmentStatus")
        Me.TbPartAmendmentStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartAmendmentStatus.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbPartAmendmentStatus.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartAmendmentStatus.BorderSize = 1
        Me.TbPartAmendmentStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TlpHome.SetColumnSpan(Me.TbPartAmendmentStatus, 3)
        Me.TbPartAmendmentStatus.Name = "TbPartAmendmentStatus"
        Me.TbPartAmendmentStatus.ReadOnly = True
        Me.TbPartAmendmentStatus.TabStop = False
        '
        'LblPartAmendmentStatus
        '
        resources.ApplyResources(Me.LblPartAmendmentStatus, "LblPartAmendmentStatus")
        Me.LblPartAmendmentStatus.Name = "LblPartAmendmentStatus"
        '
        'TbPartDescription
        '
        resources.ApplyResources(Me.TbPartDescription, "TbPartDescription")
        Me.TbPartDescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartDescription.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbPartDescription.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbPartDescription.BorderSize = 1
        Me.TbPartDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TlpHome.SetColumnSpan(Me.TbPartDescription, 3)
        Me.TbPartDescription.Name = "TbPartDescription"
        Me.TbPartDescription.ReadOnly = True
        Me.TbPartDescription.TabStop = False
        '
        'LblPartDescription
        '
        resources.ApplyResources(Me.LblPartDescription, "LblPartDescription")
        Me.LblPartDescription.Name = "LblPartDescription"
        '
        'LblFileName
        '
        resources.ApplyResources(Me.LblFileName, "LblFileName")
        Me.LblFileName.Name = "LblFileName"
        '
        'LblCharacteristics
        '
        resources.ApplyResources(Me.LblCharacteristics, "LblCharacteristics")
        Me.LblCharacteristics.Name = "LblCharacteristics"
        '
        'LblCharacteristicValues
        '
        resources.ApplyResources(Me.LblCharacteristicValues, "LblCharacteristicValues")
        Me.TlpHome.SetColumnSpan(Me.LblCharacteristicValues, 2)
        Me.LblCharacteristicValues.Name = "LblCharacteristicValues"
        '
        'CbFileName
        '
        Me.CbFileName.ArrowColor = System.Drawing.Color.White
        Me.CbFileName.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbFileName.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbFileName.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TlpHome.SetColumnSpan(Me.CbFileName, 3)
        resources.ApplyResources(Me.CbFileName, "CbFileName")
        Me.CbFileName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.CbFileName.EnableMouseScroll = True
        Me.CbFileName.FormattingEnabled = True
        Me.CbFileName.Name = "CbFileName"
        Me.CbFileName.TabStop = False
        '
        'PanAmpel
        '
        Me.TlpHome.SetColumnSpan(Me.PanAmpel, 2)
        Me.PanAmpel.Controls.Add(Me.PboxInvalid)
        Me.PanAmpel.Controls.Add(Me.TbInvalid)
        Me.PanAmpel.Controls.Add(Me.PboxAll)
        Me.PanAmpel.Controls.Add(Me.PboxRed)
        Me.PanAmpel.Controls.Add(Me.PboxGreen)
        Me.PanAmpel.Controls.Add(Me.TbRed)
        Me.PanAmpel.Controls.Add(Me.PboxYellow)
        Me.PanAmpel.Controls.Add(Me.TbAll)
        Me.PanAmpel.Controls.Add(Me.TbGreen)
        Me.PanAmpel.Controls.Add(Me.TbYellow)
        resources.ApplyResources(Me.PanAmpel, "PanAmpel")
        Me.PanAmpel.Name = "PanAmpel"
        '
        'PboxInvalid
        '
        resources.ApplyResources(Me.PboxInvalid, "PboxInvalid")
        Me.PboxInvalid.BackColor = System.Drawing.Color.Silver
        Me.PboxInvalid.Name = "PboxInvalid"
        Me.PboxInvalid.TabStop = False
        Me.PboxInvalid.Tag = "4"
        '
        'TbInvalid
        '
        resources.ApplyResources(Me.TbInvalid, "TbInvalid")
        Me.TbInvalid.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvalid.BorderColor = System.Drawing.Color.Silver
        Me.TbInvalid.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvalid.BorderSize = 1
        Me.TbInvalid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbInvalid.ForeColor = System.Drawing.Color.White
        Me.TbInvalid.Name = "TbInvalid"
        Me.TbInvalid.ReadOnly = True
        Me.TbInvalid.TabStop = False
        Me.TbInvalid.Tag = "4"
        '
        'PboxAll
        '
        resources.ApplyResources(Me.PboxAll, "PboxAll")
        Me.PboxAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.PboxAll.Name = "PboxAll"
        Me.PboxAll.TabStop = False
        Me.PboxAll.Tag = "0"
        '
        'PboxRed
        '
        Me.PboxRed.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.PboxRed, "PboxRed")
        Me.PboxRed.Name = "PboxRed"
        Me.PboxRed.TabStop = False
        Me.PboxRed.Tag = "3"
        '
        'PboxGreen
        '
        Me.PboxGreen.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        resources.ApplyResources(Me.PboxGreen, "PboxGreen")
        Me.PboxGreen.Name = "PboxGreen"
        Me.PboxGreen.TabStop = False
        Me.PboxGreen.Tag = "1"
        '
        'TbRed
        '
        Me.TbRed.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbRed.BorderColor = System.Drawing.Color.Red
        Me.TbRed.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbRed.BorderSize = 1
        Me.TbRed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbRed, "TbRed")
        Me.TbRed.ForeColor = System.Drawing.Color.White
        Me.TbRed.Name = "TbRed"
        Me.TbRed.ReadOnly = True
        Me.TbRed.TabStop = False
        Me.TbRed.Tag = "3"
        '
        'PboxYellow
        '
        Me.PboxYellow.BackColor = System.Drawing.Color.Yellow
        resources.ApplyResources(Me.PboxYellow, "PboxYellow")
        Me.PboxYellow.Name = "PboxYellow"
        Me.PboxYellow.TabStop = False
        Me.PboxYellow.Tag = "2"
        '
        'TbAll
        '
        resources.ApplyResources(Me.TbAll, "TbAll")
        Me.TbAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbAll.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbAll.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbAll.BorderSize = 1
        Me.TbAll.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbAll.ForeColor = System.Drawing.Color.White
        Me.TbAll.Name = "TbAll"
        Me.TbAll.ReadOnly = True
        Me.TbAll.TabStop = False
        Me.TbAll.Tag = "0"
        '
        'TbGreen
        '
        Me.TbGreen.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbGreen.BorderColor = System.Drawing.Color.Lime
        Me.TbGreen.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbGreen.BorderSize = 1
        Me.TbGreen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbGreen, "TbGreen")
        Me.TbGreen.ForeColor = System.Drawing.Color.White
        Me.TbGreen.Name = "TbGreen"
        Me.TbGreen.ReadOnly = True
        Me.TbGreen.TabStop = False
        Me.TbGreen.Tag = "1"
        '
        'TbYellow
        '
        Me.TbYellow.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbYellow.BorderColor = System.Drawing.Color.Yellow
        Me.TbYellow.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbYellow.BorderSize = 1
        Me.TbYellow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbYellow, "TbYellow")
        Me.TbYellow.ForeColor = System.Drawing.Color.White
        Me.TbYellow.Name = "TbYellow"
        Me.TbYellow.ReadOnly = True
        Me.TbYellow.TabStop = False
        Me.TbYellow.Tag = "2"
        '
        'LblCurrentCfg
        '
        resources.ApplyResources(Me.LblCurrentCfg, "LblCurrentCfg")
        Me.LblCurrentCfg.Name = "LblCurrentCfg"
        '
        'TbCurrentCfg
        '
        resources.ApplyResources(Me.TbCurrentCfg, "TbCurrentCfg")
        Me.TbCurrentCfg.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbCurrentCfg.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbCurrentCfg.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbCurrentCfg.BorderSize = 1
        Me.TbCurrentCfg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TlpHome.SetColumnSpan(Me.TbCurrentCfg, 3)
        Me.TbCurrentCfg.Name = "TbCurrentCfg"
        Me.TbCurrentCfg.ReadOnly = True
        Me.TbCurrentCfg.TabStop = False
        '
        'ChbAlwaysAll
        '
        resources.ApplyResources(Me.ChbAlwaysAll, "ChbAlwaysAll")
        Me.ChbAlwaysAll.Name = "ChbAlwaysAll"
        Me.ChbAlwaysAll.UseVisualStyleBackColor = True
        '
        'PanHeaderData
        '
        Me.PanHeaderData.Controls.Add(Me.RbExcel)
        Me.PanHeaderData.Controls.Add(Me.RbAscii)
        Me.PanHeaderData.Controls.Add(Me.LblHeader)
        resources.ApplyResources(Me.PanHeaderData, "PanHeaderData")
        Me.PanHeaderData.Name = "PanHeaderData"
        '
        'RbExcel
        '
        resources.ApplyResources(Me.RbExcel, "RbExcel")
        Me.RbExcel.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbExcel.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbExcel.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbExcel.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbExcel.Name = "RbExcel"
        Me.RbExcel.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbExcel.UseVisualStyleBackColor = True
        '
        'RbAscii
        '
        resources.ApplyResources(Me.RbAscii, "RbAscii")
        Me.RbAscii.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbAscii.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbAscii.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbAscii.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbAscii.Name = "RbAscii"
        Me.RbAscii.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbAscii.UseVisualStyleBackColor = True
        '
        'LblHeader
        '
        resources.ApplyResources(Me.LblHeader, "LblHeader")
        Me.LblHeader.Name = "LblHeader"
        '
        'LineHome0
        '
        Me.LineHome0.BackColor = System.Drawing.Color.Red
        Me.TlpHome.SetColumnSpan(Me.LineHome0, 4)
        resources.ApplyResources(Me.LineHome0, "LineHome0")
        Me.LineHome0.Name = "LineHome0"
        Me.LineHome0.TabStop = False
        '
        'SplitContSettings
        '
        Me.SplitContSettings.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        resources.ApplyResources(Me.SplitContSettings, "SplitContSettings")
        Me.SplitContSettings.Name = "SplitContSettings"
        '
        'SplitContSettings.Panel1
        '
        Me.SplitContSettings.Panel1.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar
        Me.SplitContSettings.Panel1.Controls.Add(Me.TlpSettingsHeader)
        '
        'SplitContSettings.Panel2
        '
        resources.ApplyResources(Me.SplitContSettings.Panel2, "SplitContSettings.Panel2")
        Me.SplitContSettings.Panel2.Controls.Add(Me.PanSettings)
        Me.SplitContSettings.TabStop = False
        '
        'TlpSettingsHeader
        '
        resources.ApplyResources(Me.TlpSettingsHeader, "TlpSettingsHeader")
        Me.TlpSettingsHeader.Controls.Add(Me.LblSettings, 0, 0)
        Me.TlpSettingsHeader.Name = "TlpSettingsHeader"
        '
        'LblSettings
        '
        resources.ApplyResources(Me.LblSettings, "LblSettings")
        Me.LblSettings.Name = "LblSettings"
        '
        'PanSettings
        '
        resources.ApplyResources(Me.PanSettings, "PanSettings")
        Me.PanSettings.Controls.Add(Me.TlpSettings)
        Me.PanSettings.Name = "PanSettings"
        '
        'TlpSettings
        '
        resources.ApplyResources(Me.TlpSettings, "TlpSettings")
        Me.TlpSettings.Controls.Add(Me.LblAsciiHeader1, 0, 37)
        Me.TlpSettings.Controls.Add(Me.LblExcelHeader, 0, 48)
        Me.TlpSettings.Controls.Add(Me.LineEndQdas, 0, 9)
        Me.TlpSettings.Controls.Add(Me.LblAsciiHeader, 0, 36)
        Me.TlpSettings.Controls.Add(Me.BtResetSettings, 1, 22)
        Me.TlpSettings.Controls.Add(Me.LblInvAsc, 0, 34)
        Me.TlpSettings.Controls.Add(Me.TbActionLimit, 1, 20)
        Me.TlpSettings.Controls.Add(Me.CbDecimalPlaces, 1, 19)
        Me.TlpSettings.Controls.Add(Me.ChbTruePos, 1, 11)
        Me.TlpSettings.Controls.Add(Me.BtExcel, 1, 42)
        Me.TlpSettings.Controls.Add(Me.BtBatch, 1, 21)
        Me.TlpSettings.Controls.Add(Me.LineSet0, 0, 0)
        Me.TlpSettings.Controls.Add(Me.LblAscConfig, 0, 25)
        Me.TlpSettings.Controls.Add(Me.LineExcelHeader, 1, 47)
        Me.TlpSettings.Controls.Add(Me.LineEndAsci, 0, 41)
        Me.TlpSettings.Controls.Add(Me.CbDateFormat, 1, 4)
        Me.TlpSettings.Controls.Add(Me.LblDateFormat, 0, 4)
        Me.TlpSettings.Controls.Add(Me.PanOutputFile, 0, 27)
        Me.TlpSettings.Controls.Add(Me.LblProgress, 0, 17)
        Me.TlpSettings.Controls.Add(Me.TbInvAsc, 1, 34)
        Me.TlpSettings.Controls.Add(Me.PanOutPath, 1, 26)
        Me.TlpSettings.Controls.Add(Me.PanThemes, 1, 2)
        Me.TlpSettings.Controls.Add(Me.CbAsciFileExtension, 1, 29)
        Me.TlpSettings.Controls.Add(Me.ChbUseOutputFileCounter, 1, 31)
        Me.TlpSettings.Controls.Add(Me.LineEndGeneral, 0, 5)
        Me.TlpSettings.Controls.Add(Me.PanAsciiConfig, 1, 25)
        Me.TlpSettings.Controls.Add(Me.LblOutputFileSeparator, 0, 30)
        Me.TlpSettings.Controls.Add(Me.TbInvXls, 1, 46)
        Me.TlpSettings.Controls.Add(Me.BtAdvanced, 1, 16)
        Me.TlpSettings.Controls.Add(Me.LblLanguage, 0, 3)
        Me.TlpSettings.Controls.Add(Me.LblThemes, 0, 2)
        Me.TlpSettings.Controls.Add(Me.LblGeneral, 0, 1)
        Me.TlpSettings.Controls.Add(Me.CbLanguage, 1, 3)
        Me.TlpSettings.Controls.Add(Me.CbAsciiFileSeparator, 1, 33)
        Me.TlpSettings.Controls.Add(Me.LblAsciiFileSeparator, 0, 33)
        Me.TlpSettings.Controls.Add(Me.PanReportFormat, 0, 55)
        Me.TlpSettings.Controls.Add(Me.DgvReportData, 1, 55)
        Me.TlpSettings.Controls.Add(Me.DgvXlHeaderTraces, 1, 49)
        Me.TlpSettings.Controls.Add(Me.DgvAsciiValues, 1, 40)
        Me.TlpSettings.Controls.Add(Me.DgvAscHeaderTraces, 1, 37)
        Me.TlpSettings.Controls.Add(Me.LblAscii, 0, 24)
        Me.TlpSettings.Controls.Add(Me.LblOutputPath, 0, 26)
        Me.TlpSettings.Controls.Add(Me.LblAdvanced, 0, 16)
        Me.TlpSettings.Controls.Add(Me.LblOutputFileName, 0, 28)
        Me.TlpSettings.Controls.Add(Me.TlpAsciiOutputFile, 1, 28)
        Me.TlpSettings.Controls.Add(Me.LblExcel, 0, 42)
        Me.TlpSettings.Controls.Add(Me.LblFeatureFilterExcel, 0, 45)
        Me.TlpSettings.Controls.Add(Me.CbFeatureFilterExcel, 1, 45)
        Me.TlpSettings.Controls.Add(Me.lblExcelDesignType, 0, 44)
        Me.TlpSettings.Controls.Add(Me.CbExcelDesignType, 1, 44)
        Me.TlpSettings.Controls.Add(Me.DgvXlGeneralTraces, 1, 52)
        Me.TlpSettings.Controls.Add(Me.CbFeatureFilterAscii, 1, 32)
        Me.TlpSettings.Controls.Add(Me.LblFeatureFilterAscii, 0, 32)
        Me.TlpSettings.Controls.Add(Me.LblAsciFileExtension, 0, 29)
        Me.TlpSettings.Controls.Add(Me.LblUseOutputFileCounter, 0, 31)
        Me.TlpSettings.Controls.Add(Me.CbOutputFileSeparator, 1, 30)
        Me.TlpSettings.Controls.Add(Me.TlpAdvanced, 1, 17)
        Me.TlpSettings.Controls.Add(Me.LineEndExcelHeader, 1, 50)
        Me.TlpSettings.Controls.Add(Me.LineEndXlTraces, 1, 53)
        Me.TlpSettings.Controls.Add(Me.LineEndAdvanced, 0, 23)
        Me.TlpSettings.Controls.Add(Me.LineAsciiHeader, 1, 35)
        Me.TlpSettings.Controls.Add(Me.LineEndAsciiHeader, 1, 38)
        Me.TlpSettings.Controls.Add(Me.PanExcelConfig, 1, 43)
        Me.TlpSettings.Controls.Add(Me.LblCfgReportData, 0, 43)
        Me.TlpSettings.Controls.Add(Me.LblInvXls, 0, 46)
        Me.TlpSettings.Controls.Add(Me.LblOutputFileNameExample, 1, 27)
        Me.TlpSettings.Controls.Add(Me.LblQdas, 0, 6)
        Me.TlpSettings.Controls.Add(Me.LblIdFrom, 0, 7)
        Me.TlpSettings.Controls.Add(Me.LblIdSeparator, 0, 8)
        Me.TlpSettings.Controls.Add(Me.TlpQdas, 1, 7)
        Me.TlpSettings.Controls.Add(Me.TlpPcd, 1, 12)
        Me.TlpSettings.Controls.Add(Me.LblMultilineComments, 0, 12)
        Me.TlpSettings.Controls.Add(Me.LblPcdCmdMode, 0, 14)
        Me.TlpSettings.Controls.Add(Me.LblAxLetter, 0, 18)
        Me.TlpSettings.Controls.Add(Me.LblDecimalPlaces, 0, 19)
        Me.TlpSettings.Controls.Add(Me.LblActionLimit, 0, 20)
        Me.TlpSettings.Controls.Add(Me.LblBatch, 0, 21)
        Me.TlpSettings.Controls.Add(Me.LineEndPcd, 0, 15)
        Me.TlpSettings.Controls.Add(Me.LblPcd, 0, 10)
        Me.TlpSettings.Controls.Add(Me.LblTruePos, 0, 11)
        Me.TlpSettings.Controls.Add(Me.LblMinimizeToTray, 0, 13)
        Me.TlpSettings.Controls.Add(Me.BtAscii, 1, 24)
        Me.TlpSettings.Controls.Add(Me.BtPcd, 1, 10)
        Me.TlpSettings.Controls.Add(Me.BtQdas, 1, 6)
        Me.TlpSettings.Controls.Add(Me.LineEndExcel, 0, 56)
        Me.TlpSettings.Controls.Add(Me.BtGeneral, 1, 1)
        Me.TlpSettings.Controls.Add(Me.LblResetSettings, 0, 22)
        Me.TlpSettings.Controls.Add(Me.LblSelectChars, 0, 39)
        Me.TlpSettings.Controls.Add(Me.LblExcelHeader1, 0, 49)
        Me.TlpSettings.Controls.Add(Me.LblXlTraces, 0, 51)
        Me.TlpSettings.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TlpSettings.Name = "TlpSettings"
        '
        'LblAsciiHeader1
        '
        resources.ApplyResources(Me.LblAsciiHeader1, "LblAsciiHeader1")
        Me.LblAsciiHeader1.Name = "LblAsciiHeader1"
        '
        'LblExcelHeader
        '
        resources.ApplyResources(Me.LblExcelHeader, "LblExcelHeader")
        Me.LblExcelHeader.Name = "LblExcelHeader"
        '
        'LineEndQdas
        '
        Me.LineEndQdas.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndQdas, 2)
        resources.ApplyResources(Me.LineEndQdas, "LineEndQdas")
        Me.LineEndQdas.Name = "LineEndQdas"
        Me.LineEndQdas.TabStop = False
        '
        'LblAsciiHeader
        '
        resources.ApplyResources(Me.LblAsciiHeader, "LblAsciiHeader")
        Me.LblAsciiHeader.Name = "LblAsciiHeader"
        '
        'BtResetSettings
        '
        resources.ApplyResources(Me.BtResetSettings, "BtResetSettings")
        Me.BtResetSettings.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtResetSettings.Name = "BtResetSettings"
        Me.BtResetSettings.TabStop = False
        Me.BtResetSettings.UseVisualStyleBackColor = True
        '
        'LblInvAsc
        '
        resources.ApplyResources(Me.LblInvAsc, "LblInvAsc")
        Me.LblInvAsc.Name = "LblInvAsc"
        '
        'TbActionLimit
        '
        Me.TbActionLimit.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbActionLimit.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbActionLimit.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbActionLimit.BorderSize = 1
        Me.TbActionLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbActionLimit, "TbActionLimit")
        Me.TbActionLimit.Name = "TbActionLimit"
        '
        'CbDecimalPlaces
        '
        Me.CbDecimalPlaces.ArrowColor = System.Drawing.Color.White
        Me.CbDecimalPlaces.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbDecimalPlaces.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbDecimalPlaces.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbDecimalPlaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbDecimalPlaces.EnableMouseScroll = False
        resources.ApplyResources(Me.CbDecimalPlaces, "CbDecimalPlaces")
        Me.CbDecimalPlaces.FormattingEnabled = True
        Me.CbDecimalPlaces.Name = "CbDecimalPlaces"
        '
        'ChbTruePos
        '
        resources.ApplyResources(Me.ChbTruePos, "ChbTruePos")
        Me.ChbTruePos.Name = "ChbTruePos"
        Me.ChbTruePos.UseVisualStyleBackColor = True
        '
        'BtExcel
        '
        resources.ApplyResources(Me.BtExcel, "BtExcel")
        Me.BtExcel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtExcel.Name = "BtExcel"
        Me.BtExcel.TabStop = False
        Me.BtExcel.UseCompatibleTextRendering = True
        Me.BtExcel.UseVisualStyleBackColor = False
        '
        'BtBatch
        '
        Me.BtBatch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        resources.ApplyResources(Me.BtBatch, "BtBatch")
        Me.BtBatch.Name = "BtBatch"
        Me.BtBatch.UseVisualStyleBackColor = True
        '
        'LineSet0
        '
        Me.LineSet0.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineSet0, 2)
        resources.ApplyResources(Me.LineSet0, "LineSet0")
        Me.LineSet0.Name = "LineSet0"
        Me.LineSet0.TabStop = False
        '
        'LblAscConfig
        '
        resources.ApplyResources(Me.LblAscConfig, "LblAscConfig")
        Me.LblAscConfig.Name = "LblAscConfig"
        '
        'LineExcelHeader
        '
        Me.LineExcelHeader.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.LineExcelHeader, "LineExcelHeader")
        Me.LineExcelHeader.Name = "LineExcelHeader"
        Me.LineExcelHeader.TabStop = False
        '
        'LineEndAsci
        '
        Me.LineEndAsci.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndAsci, 2)
        resources.ApplyResources(Me.LineEndAsci, "LineEndAsci")
        Me.LineEndAsci.Name = "LineEndAsci"
        Me.LineEndAsci.TabStop = False
        '
        'CbDateFormat
        '
        Me.CbDateFormat.ArrowColor = System.Drawing.Color.White
        Me.CbDateFormat.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbDateFormat.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbDateFormat.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbDateFormat.EnableMouseScroll = False
        resources.ApplyResources(Me.CbDateFormat, "CbDateFormat")
        Me.CbDateFormat.FormattingEnabled = True
        Me.CbDateFormat.Name = "CbDateFormat"
        '
        'LblDateFormat
        '
        resources.ApplyResources(Me.LblDateFormat, "LblDateFormat")
        Me.LblDateFormat.Name = "LblDateFormat"
        '
        'PanOutputFile
        '
        Me.PanOutputFile.Controls.Add(Me.LblOutputFile)
        resources.ApplyResources(Me.PanOutputFile, "PanOutputFile")
        Me.PanOutputFile.Name = "PanOutputFile"
        '
        'LblOutputFile
        '
        resources.ApplyResources(Me.LblOutputFile, "LblOutputFile")
        Me.LblOutputFile.Name = "LblOutputFile"
        '
        'LblProgress
        '
        resources.ApplyResources(Me.LblProgress, "LblProgress")
        Me.LblProgress.Name = "LblProgress"
        '
        'TbInvAsc
        '
        Me.TbInvAsc.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvAsc.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbInvAsc.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvAsc.BorderSize = 1
        Me.TbInvAsc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbInvAsc, "TbInvAsc")
        Me.TbInvAsc.Name = "TbInvAsc"
        '
        'PanOutPath
        '
        Me.PanOutPath.Controls.Add(Me.TbOutputPath)
        Me.PanOutPath.Controls.Add(Me.BtOutputPath)
        resources.ApplyResources(Me.PanOutPath, "PanOutPath")
        Me.PanOutPath.Name = "PanOutPath"
        '
        'TbOutputPath
        '
        resources.ApplyResources(Me.TbOutputPath, "TbOutputPath")
        Me.TbOutputPath.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbOutputPath.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbOutputPath.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbOutputPath.BorderSize = 1
        Me.TbOutputPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbOutputPath.Name = "TbOutputPath"
        Me.TbOutputPath.TabStop = False
        '
        'BtOutputPath
        '
        resources.ApplyResources(Me.BtOutputPath, "BtOutputPath")
        Me.BtOutputPath.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtOutputPath.Name = "BtOutputPath"
        Me.BtOutputPath.UseVisualStyleBackColor = True
        '
        'PanThemes
        '
        Me.PanThemes.Controls.Add(Me.TogButTheme)
        Me.PanThemes.Controls.Add(Me.LblThemeDark)
        resources.ApplyResources(Me.PanThemes, "PanThemes")
        Me.PanThemes.Name = "PanThemes"
        '
        'TogButTheme
        '
        resources.ApplyResources(Me.TogButTheme, "TogButTheme")
        Me.TogButTheme.Name = "TogButTheme"
        Me.TogButTheme.OffBackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.TogButTheme.OffToggleColor = System.Drawing.Color.White
        Me.TogButTheme.OnBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TogButTheme.OnToggleColor = System.Drawing.Color.White
        Me.TogButTheme.TabStop = False
        Me.TogButTheme.UseVisualStyleBackColor = True
        '
        'LblThemeDark
        '
        resources.ApplyResources(Me.LblThemeDark, "LblThemeDark")
        Me.LblThemeDark.Name = "LblThemeDark"
        '
        'CbAsciFileExtension
        '
        Me.CbAsciFileExtension.ArrowColor = System.Drawing.Color.White
        Me.CbAsciFileExtension.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbAsciFileExtension.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbAsciFileExtension.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbAsciFileExtension.EnableMouseScroll = False
        resources.ApplyResources(Me.CbAsciFileExtension, "CbAsciFileExtension")
        Me.CbAsciFileExtension.FormattingEnabled = True
        Me.CbAsciFileExtension.Items.AddRange(New Object() {resources.GetString("CbAsciFileExtension.Items"), resources.GetString("CbAsciFileExtension.Items1")})
        Me.CbAsciFileExtension.Name = "CbAsciFileExtension"
        '
        'ChbUseOutputFileCounter
        '
        resources.ApplyResources(Me.ChbUseOutputFileCounter, "ChbUseOutputFileCounter")
        Me.ChbUseOutputFileCounter.Name = "ChbUseOutputFileCounter"
        Me.ChbUseOutputFileCounter.UseVisualStyleBackColor = True
        '
        'LineEndGeneral
        '
        Me.LineEndGeneral.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndGeneral, 2)
        resources.ApplyResources(Me.LineEndGeneral, "LineEndGeneral")
        Me.LineEndGeneral.Name = "LineEndGeneral"
        Me.LineEndGeneral.TabStop = False
        '
        'PanAsciiConfig
        '
        Me.PanAsciiConfig.Controls.Add(Me.BtSaveAscConfig)
        Me.PanAsciiConfig.Controls.Add(Me.BtLoadAscConfig)
        Me.PanAsciiConfig.Controls.Add(Me.TbAsciiConfig)
        resources.ApplyResources(Me.PanAsciiConfig, "PanAsciiConfig")
        Me.PanAsciiConfig.Name = "PanAsciiConfig"
        '
        'BtSaveAscConfig
        '
        resources.ApplyResources(Me.BtSaveAscConfig, "BtSaveAscConfig")
        Me.BtSaveAscConfig.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtSaveAscConfig.Name = "BtSaveAscConfig"
        Me.BtSaveAscConfig.UseVisualStyleBackColor = True
        '
        'BtLoadAscConfig
        '
        resources.ApplyResources(Me.BtLoadAscConfig, "BtLoadAscConfig")
        Me.BtLoadAscConfig.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtLoadAscConfig.Name = "BtLoadAscConfig"
        Me.BtLoadAscConfig.UseVisualStyleBackColor = True
        '
        'TbAsciiConfig
        '
        Me.TbAsciiConfig.AllowDrop = True
        resources.ApplyResources(Me.TbAsciiConfig, "TbAsciiConfig")
        Me.TbAsciiConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbAsciiConfig.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbAsciiConfig.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbAsciiConfig.BorderSize = 1
        Me.TbAsciiConfig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbAsciiConfig.Name = "TbAsciiConfig"
        Me.TbAsciiConfig.ReadOnly = True
        Me.TbAsciiConfig.TabStop = False
        '
        'LblOutputFileSeparator
        '
        resources.ApplyResources(Me.LblOutputFileSeparator, "LblOutputFileSeparator")
        Me.LblOutputFileSeparator.Name = "LblOutputFileSeparator"
        '
        'TbInvXls
        '
        Me.TbInvXls.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvXls.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbInvXls.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbInvXls.BorderSize = 1
        Me.TbInvXls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TbInvXls, "TbInvXls")
        Me.TbInvXls.Name = "TbInvXls"
        '
        'BtAdvanced
        '
        resources.ApplyResources(Me.BtAdvanced, "BtAdvanced")
        Me.BtAdvanced.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtAdvanced.Name = "BtAdvanced"
        Me.BtAdvanced.TabStop = False
        Me.BtAdvanced.UseCompatibleTextRendering = True
        Me.BtAdvanced.UseVisualStyleBackColor = False
        '
        'LblLanguage
        '
        resources.ApplyResources(Me.LblLanguage, "LblLanguage")
        Me.LblLanguage.Name = "LblLanguage"
        '
        'LblThemes
        '
        resources.ApplyResources(Me.LblThemes, "LblThemes")
        Me.LblThemes.Name = "LblThemes"
        '
        'LblGeneral
        '
        resources.ApplyResources(Me.LblGeneral, "LblGeneral")
        Me.LblGeneral.Name = "LblGeneral"
        '
        'CbLanguage
        '
        Me.CbLanguage.ArrowColor = System.Drawing.Color.White
        Me.CbLanguage.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbLanguage.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbLanguage.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbLanguage, "CbLanguage")
        Me.CbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbLanguage.EnableMouseScroll = False
        Me.CbLanguage.FormattingEnabled = True
        Me.CbLanguage.Items.AddRange(New Object() {resources.GetString("CbLanguage.Items"), resources.GetString("CbLanguage.Items1"), resources.GetString("CbLanguage.Items2"), resources.GetString("CbLanguage.Items3"), resources.GetString("CbLanguage.Items4")})
        Me.CbLanguage.Name = "CbLanguage"
        '
        'CbAsciiFileSeparator
        '
        Me.CbAsciiFileSeparator.ArrowColor = System.Drawing.Color.White
        Me.CbAsciiFileSeparator.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbAsciiFileSeparator.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbAsciiFileSeparator.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbAsciiFileSeparator.EnableMouseScroll = False
        resources.ApplyResources(Me.CbAsciiFileSeparator, "CbAsciiFileSeparator")
        Me.CbAsciiFileSeparator.FormattingEnabled = True
        Me.CbAsciiFileSeparator.Items.AddRange(New Object() {resources.GetString("CbAsciiFileSeparator.Items"), resources.GetString("CbAsciiFileSeparator.Items1"), resources.GetString("CbAsciiFileSeparator.Items2")})
        Me.CbAsciiFileSeparator.Name = "CbAsciiFileSeparator"
        '
        'LblAsciiFileSeparator
        '
        resources.ApplyResources(Me.LblAsciiFileSeparator, "LblAsciiFileSeparator")
        Me.LblAsciiFileSeparator.Name = "LblAsciiFileSeparator"
        '
        'PanReportFormat
        '
        Me.PanReportFormat.Controls.Add(Me.RbDimInRows)
        Me.PanReportFormat.Controls.Add(Me.RbDimInColumns)
        resources.ApplyResources(Me.PanReportFormat, "PanReportFormat")
        Me.PanReportFormat.Name = "PanReportFormat"
        '
        'RbDimInRows
        '
        resources.ApplyResources(Me.RbDimInRows, "RbDimInRows")
        Me.RbDimInRows.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbDimInRows.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbDimInRows.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbDimInRows.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbDimInRows.Name = "RbDimInRows"
        Me.RbDimInRows.TabStop = True
        Me.RbDimInRows.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbDimInRows.UseVisualStyleBackColor = True
        '
        'RbDimInColumns
        '
        resources.ApplyResources(Me.RbDimInColumns, "RbDimInColumns")
        Me.RbDimInColumns.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbDimInColumns.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbDimInColumns.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbDimInColumns.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbDimInColumns.Name = "RbDimInColumns"
        Me.RbDimInColumns.TabStop = True
        Me.RbDimInColumns.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbDimInColumns.UseVisualStyleBackColor = True
        '
        'DgvReportData
        '
        Me.DgvReportData.AllowUserToAddRows = False
        Me.DgvReportData.AllowUserToDeleteRows = False
        Me.DgvReportData.AllowUserToResizeColumns = False
        Me.DgvReportData.AllowUserToResizeRows = False
        Me.DgvReportData.AutoGenerateColumns = False
        Me.DgvReportData.BackgroundColor = System.Drawing.Color.White
        Me.DgvReportData.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DgvReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvReportData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvReportDataCol1, Me.DgvReportDataCol2, Me.DgvReportDataCol3, Me.DgvReportDataCol4})
        Me.DgvReportData.DataSource = Me.ExcelReportBindingSource
        resources.ApplyResources(Me.DgvReportData, "DgvReportData")
        Me.DgvReportData.MultiSelect = False
        Me.DgvReportData.Name = "DgvReportData"
        Me.DgvReportData.RowHeadersVisible = False
        Me.DgvReportData.RowTemplate.Height = 25
        Me.DgvReportData.ShowCellToolTips = False
        '
        'DgvReportDataCol1
        '
        Me.DgvReportDataCol1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DgvReportDataCol1.DataPropertyName = "Description"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DgvReportDataCol1.DefaultCellStyle = DataGridViewCellStyle10
        resources.ApplyResources(Me.DgvReportDataCol1, "DgvReportDataCol1")
        Me.DgvReportDataCol1.Name = "DgvReportDataCol1"
        Me.DgvReportDataCol1.ReadOnly = True
        Me.DgvReportDataCol1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DgvReportDataCol2
        '
        Me.DgvReportDataCol2.DataPropertyName = "Use"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.NullValue = False
        Me.DgvReportDataCol2.DefaultCellStyle = DataGridViewCellStyle11
        Me.DgvReportDataCol2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.DgvReportDataCol2, "DgvReportDataCol2")
        Me.DgvReportDataCol2.Name = "DgvReportDataCol2"
        Me.DgvReportDataCol2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DgvReportDataCol3
        '
        Me.DgvReportDataCol3.DataPropertyName = "Column"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DgvReportDataCol3.DefaultCellStyle = DataGridViewCellStyle12
        resources.ApplyResources(Me.DgvReportDataCol3, "DgvReportDataCol3")
        Me.DgvReportDataCol3.Name = "DgvReportDataCol3"
        Me.DgvReportDataCol3.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DgvReportDataCol4
        '
        Me.DgvReportDataCol4.DataPropertyName = "Row"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DgvReportDataCol4.DefaultCellStyle = DataGridViewCellStyle13
        resources.ApplyResources(Me.DgvReportDataCol4, "DgvReportDataCol4")
        Me.DgvReportDataCol4.Name = "DgvReportDataCol4"
        Me.DgvReportDataCol4.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'ExcelReportBindingSource
        '
        Me.ExcelReportBindingSource.DataSource = GetType(Excel_Report)
        '
        'DgvXlHeaderTraces
        '
        Me.DgvXlHeaderTraces.AllowUserToResizeColumns = False
        Me.DgvXlHeaderTraces.AllowUserToResizeRows = False
        Me.DgvXlHeaderTraces.AutoGenerateColumns = False
        Me.DgvXlHeaderTraces.BackgroundColor = System.Drawing.Color.White
        Me.DgvXlHeaderTraces.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DgvXlHeaderTraces.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvXlHeaderTraces.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.XlTraceFieldName, Me.XlTraceFieldUse, Me.XlTraceFieldCol, Me.XlTraceFieldRow})
        Me.DgvXlHeaderTraces.DataSource = Me.HeaderTraceFieldBindingSource
        resources.ApplyResources(Me.DgvXlHeaderTraces, "DgvXlHeaderTraces")
        Me.DgvXlHeaderTraces.MultiSelect = False
        Me.DgvXlHeaderTraces.Name = "DgvXlHeaderTraces"
        Me.DgvXlHeaderTraces.RowHeadersVisible = False
        Me.DgvXlHeaderTraces.RowTemplate.Height = 25
        Me.DgvXlHeaderTraces.ShowCellToolTips = False
        '
        'XlTraceFieldName
        '
        Me.XlTraceFieldName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.XlTraceFieldName.DataPropertyName = "Name"
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XlTraceFieldName.DefaultCellStyle = DataGridViewCellStyle14
        resources.ApplyResources(Me.XlTraceFieldName, "XlTraceFieldName")
        Me.XlTraceFieldName.Name = "XlTraceFieldName"
        Me.XlTraceFieldName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'XlTraceFieldUse
        '
        Me.XlTraceFieldUse.DataPropertyName = "Use"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.NullValue = False
        Me.XlTraceFieldUse.DefaultCellStyle = DataGridViewCellStyle9
        Me.XlTraceFieldUse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.XlTraceFieldUse, "XlTraceFieldUse")
        Me.XlTraceFieldUse.Name = "XlTraceFieldUse"
        Me.XlTraceFieldUse.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'XlTraceFieldCol
        '
        Me.XlTraceFieldCol.DataPropertyName = "XlColumn"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XlTraceFieldCol.DefaultCellStyle = DataGridViewCellStyle2
        resources.ApplyResources(Me.XlTraceFieldCol, "XlTraceFieldCol")
        Me.XlTraceFieldCol.Name = "XlTraceFieldCol"
        Me.XlTraceFieldCol.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'XlTraceFieldRow
        '
        Me.XlTraceFieldRow.DataPropertyName = "XlRow"
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XlTraceFieldRow.DefaultCellStyle = DataGridViewCellStyle15
        resources.ApplyResources(Me.XlTraceFieldRow, "XlTraceFieldRow")
        Me.XlTraceFieldRow.Name = "XlTraceFieldRow"
        Me.XlTraceFieldRow.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'HeaderTraceFieldBindingSource
        '
        Me.HeaderTraceFieldBindingSource.DataSource = GetType(XlHeaderTraceField)
        '
        'DgvAsciiValues
        '
        Me.DgvAsciiValues.AllowUserToResizeColumns = False
        Me.DgvAsciiValues.AllowUserToResizeRows = False
        Me.DgvAsciiValues.AutoGenerateColumns = False
        Me.DgvAsciiValues.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DgvAsciiValues.BackgroundColor = System.Drawing.Color.White
        Me.DgvAsciiValues.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DgvAsciiValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvAsciiValues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvAsciiValuesColID})
        Me.DgvAsciiValues.DataSource = Me.AsciiValuesBindingSource
        resources.ApplyResources(Me.DgvAsciiValues, "DgvAsciiValues")
        Me.DgvAsciiValues.MultiSelect = False
        Me.DgvAsciiValues.Name = "DgvAsciiValues"
        Me.DgvAsciiValues.RowTemplate.Height = 25
        Me.DgvAsciiValues.ShowCellToolTips = False
        Me.DgvAsciiValues.TabStop = False
        '
        'DgvAsciiValuesColID
        '
        Me.DgvAsciiValuesColID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DgvAsciiValuesColID.DataPropertyName = "ID"
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Open Sans", 9.0!)
        Me.DgvAsciiValuesColID.DefaultCellStyle = DataGridViewCellStyle16
        Me.DgvAsciiValuesColID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.DgvAsciiValuesColID, "DgvAsciiValuesColID")
        Me.DgvAsciiValuesColID.Name = "DgvAsciiValuesColID"
        Me.DgvAsciiValuesColID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'AsciiValuesBindingSource
        '
        Me.AsciiValuesBindingSource.DataSource = GetType(Asc_Values)
        '
        'DgvAscHeaderTraces
        '
        Me.DgvAscHeaderTraces.AllowUserToResizeColumns = False
        Me.DgvAscHeaderTraces.AllowUserToResizeRows = False
        Me.DgvAscHeaderTraces.AutoGenerateColumns = False
        Me.DgvAscHeaderTraces.BackgroundColor = System.Drawing.Color.White
        Me.DgvAscHeaderTraces.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvAscHeaderTraces.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HeaderNameAscii, Me.HeaderDescriptAscii})
        Me.DgvAscHeaderTraces.DataSource = Me.AsciiHeaderBindingSource1
        resources.ApplyResources(Me.DgvAscHeaderTraces, "DgvAscHeaderTraces")
        Me.DgvAscHeaderTraces.MultiSelect = False
        Me.DgvAscHeaderTraces.Name = "DgvAscHeaderTraces"
        Me.DgvAscHeaderTraces.RowHeadersVisible = False
        Me.DgvAscHeaderTraces.RowTemplate.Height = 25
        Me.DgvAscHeaderTraces.ShowCellToolTips = False
        '
        'HeaderNameAscii
        '
        Me.HeaderNameAscii.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.HeaderNameAscii.DataPropertyName = "Name"
        resources.ApplyResources(Me.HeaderNameAscii, "HeaderNameAscii")
        Me.HeaderNameAscii.Name = "HeaderNameAscii"
        '
        'HeaderDescriptAscii
        '
        Me.HeaderDescriptAscii.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.HeaderDescriptAscii.DataPropertyName = "Description"
        resources.ApplyResources(Me.HeaderDescriptAscii, "HeaderDescriptAscii")
        Me.HeaderDescriptAscii.Name = "HeaderDescriptAscii"
        '
        'AsciiHeaderBindingSource1
        '
        Me.AsciiHeaderBindingSource1.DataSource = GetType(Asc_Header)
        '
        'LblAscii
        '
        resources.ApplyResources(Me.LblAscii, "LblAscii")
        Me.LblAscii.Name = "LblAscii"
        '
        'LblOutputPath
        '
        resources.ApplyResources(Me.LblOutputPath, "LblOutputPath")
        Me.LblOutputPath.Name = "LblOutputPath"
        '
        'LblAdvanced
        '
        resources.ApplyResources(Me.LblAdvanced, "LblAdvanced")
        Me.LblAdvanced.Name = "LblAdvanced"
        '
        'LblOutputFileName
        '
        resources.ApplyResources(Me.LblOutputFileName, "LblOutputFileName")
        Me.LblOutputFileName.Name = "LblOutputFileName"
        '
        'TlpAsciiOutputFile
        '
        resources.ApplyResources(Me.TlpAsciiOutputFile, "TlpAsciiOutputFile")
        Me.TlpAsciiOutputFile.Controls.Add(Me.CbOutputFileName1, 0, 0)
        Me.TlpAsciiOutputFile.Controls.Add(Me.CbOutputFileName2, 1, 0)
        Me.TlpAsciiOutputFile.Controls.Add(Me.CbOutputFileName3, 2, 0)
        Me.TlpAsciiOutputFile.Controls.Add(Me.CbOutputFileName4, 3, 0)
        Me.TlpAsciiOutputFile.Controls.Add(Me.CbOutputFileName5, 4, 0)
        Me.TlpAsciiOutputFile.Name = "TlpAsciiOutputFile"
        '
        'CbOutputFileName1
        '
        Me.CbOutputFileName1.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileName1.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileName1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileName1.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbOutputFileName1, "CbOutputFileName1")
        Me.CbOutputFileName1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileName1.EnableMouseScroll = False
        Me.CbOutputFileName1.FormattingEnabled = True
        Me.CbOutputFileName1.Name = "CbOutputFileName1"
        '
        'CbOutputFileName2
        '
        Me.CbOutputFileName2.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileName2.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileName2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileName2.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbOutputFileName2, "CbOutputFileName2")
        Me.CbOutputFileName2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileName2.EnableMouseScroll = False
        Me.CbOutputFileName2.FormattingEnabled = True
        Me.CbOutputFileName2.Name = "CbOutputFileName2"
        '
        'CbOutputFileName3
        '
        Me.CbOutputFileName3.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileName3.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileName3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileName3.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbOutputFileName3, "CbOutputFileName3")
        Me.CbOutputFileName3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileName3.EnableMouseScroll = False
        Me.CbOutputFileName3.FormattingEnabled = True
        Me.CbOutputFileName3.Name = "CbOutputFileName3"
        '
        'CbOutputFileName4
        '
        Me.CbOutputFileName4.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileName4.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileName4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileName4.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbOutputFileName4, "CbOutputFileName4")
        Me.CbOutputFileName4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileName4.EnableMouseScroll = False
        Me.CbOutputFileName4.FormattingEnabled = True
        Me.CbOutputFileName4.Name = "CbOutputFileName4"
        '
        'CbOutputFileName5
        '
        Me.CbOutputFileName5.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileName5.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileName5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileName5.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbOutputFileName5, "CbOutputFileName5")
        Me.CbOutputFileName5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileName5.EnableMouseScroll = False
        Me.CbOutputFileName5.FormattingEnabled = True
        Me.CbOutputFileName5.Name = "CbOutputFileName5"
        '
        'LblExcel
        '
        resources.ApplyResources(Me.LblExcel, "LblExcel")
        Me.LblExcel.Name = "LblExcel"
        '
        'LblFeatureFilterExcel
        '
        resources.ApplyResources(Me.LblFeatureFilterExcel, "LblFeatureFilterExcel")
        Me.LblFeatureFilterExcel.Name = "LblFeatureFilterExcel"
        '
        'CbFeatureFilterExcel
        '
        Me.CbFeatureFilterExcel.ArrowColor = System.Drawing.Color.White
        Me.CbFeatureFilterExcel.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbFeatureFilterExcel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbFeatureFilterExcel.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbFeatureFilterExcel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbFeatureFilterExcel.EnableMouseScroll = False
        resources.ApplyResources(Me.CbFeatureFilterExcel, "CbFeatureFilterExcel")
        Me.CbFeatureFilterExcel.FormattingEnabled = True
        Me.CbFeatureFilterExcel.Name = "CbFeatureFilterExcel"
        '
        'lblExcelDesignType
        '
        resources.ApplyResources(Me.lblExcelDesignType, "lblExcelDesignType")
        Me.lblExcelDesignType.Name = "lblExcelDesignType"
        '
        'CbExcelDesignType
        '
        Me.CbExcelDesignType.ArrowColor = System.Drawing.Color.White
        Me.CbExcelDesignType.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbExcelDesignType.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbExcelDesignType.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbExcelDesignType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbExcelDesignType.EnableMouseScroll = False
        resources.ApplyResources(Me.CbExcelDesignType, "CbExcelDesignType")
        Me.CbExcelDesignType.FormattingEnabled = True
        Me.CbExcelDesignType.Name = "CbExcelDesignType"
        '
        'DgvXlGeneralTraces
        '
        Me.DgvXlGeneralTraces.AllowUserToResizeColumns = False
        Me.DgvXlGeneralTraces.AllowUserToResizeRows = False
        Me.DgvXlGeneralTraces.BackgroundColor = System.Drawing.Color.White
        Me.DgvXlGeneralTraces.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.DgvXlGeneralTraces.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvXlGeneralTraces.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TFProperty, Me.TFName})
        resources.ApplyResources(Me.DgvXlGeneralTraces, "DgvXlGeneralTraces")
        Me.DgvXlGeneralTraces.MultiSelect = False
        Me.DgvXlGeneralTraces.Name = "DgvXlGeneralTraces"
        Me.DgvXlGeneralTraces.RowHeadersVisible = False
        Me.DgvXlGeneralTraces.RowTemplate.Height = 25
        '
        'TFProperty
        '
        Me.TFProperty.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TFProperty.DefaultCellStyle = DataGridViewCellStyle17
        Me.TFProperty.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.TFProperty, "TFProperty")
        Me.TFProperty.Name = "TFProperty"
        Me.TFProperty.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'TFName
        '
        Me.TFName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.TFName, "TFName")
        Me.TFName.Name = "TFName"
        Me.TFName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'CbFeatureFilterAscii
        '
        Me.CbFeatureFilterAscii.ArrowColor = System.Drawing.Color.White
        Me.CbFeatureFilterAscii.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbFeatureFilterAscii.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbFeatureFilterAscii.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbFeatureFilterAscii.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbFeatureFilterAscii.EnableMouseScroll = False
        resources.ApplyResources(Me.CbFeatureFilterAscii, "CbFeatureFilterAscii")
        Me.CbFeatureFilterAscii.FormattingEnabled = True
        Me.CbFeatureFilterAscii.Name = "CbFeatureFilterAscii"
        '
        'LblFeatureFilterAscii
        '
        resources.ApplyResources(Me.LblFeatureFilterAscii, "LblFeatureFilterAscii")
        Me.LblFeatureFilterAscii.Name = "LblFeatureFilterAscii"
        '
        'LblAsciFileExtension
        '
        resources.ApplyResources(Me.LblAsciFileExtension, "LblAsciFileExtension")
        Me.LblAsciFileExtension.Name = "LblAsciFileExtension"
        '
        'LblUseOutputFileCounter
        '
        resources.ApplyResources(Me.LblUseOutputFileCounter, "LblUseOutputFileCounter")
        Me.LblUseOutputFileCounter.Name = "LblUseOutputFileCounter"
        '
        'CbOutputFileSeparator
        '
        Me.CbOutputFileSeparator.ArrowColor = System.Drawing.Color.White
        Me.CbOutputFileSeparator.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileSeparator.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbOutputFileSeparator.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbOutputFileSeparator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbOutputFileSeparator.EnableMouseScroll = False
        resources.ApplyResources(Me.CbOutputFileSeparator, "CbOutputFileSeparator")
        Me.CbOutputFileSeparator.FormattingEnabled = True
        Me.CbOutputFileSeparator.Items.AddRange(New Object() {resources.GetString("CbOutputFileSeparator.Items"), resources.GetString("CbOutputFileSeparator.Items1"), resources.GetString("CbOutputFileSeparator.Items2"), resources.GetString("CbOutputFileSeparator.Items3"), resources.GetString("CbOutputFileSeparator.Items4"), resources.GetString("CbOutputFileSeparator.Items5")})
        Me.CbOutputFileSeparator.Name = "CbOutputFileSeparator"
        '
        'TlpAdvanced
        '
        resources.ApplyResources(Me.TlpAdvanced, "TlpAdvanced")
        Me.TlpAdvanced.Controls.Add(Me.ChbShowProgress, 0, 0)
        Me.TlpAdvanced.Controls.Add(Me.ChbUseAxisLetter, 0, 1)
        Me.TlpAdvanced.Controls.Add(Me.ChbUseAxisLetterEx, 1, 1)
        Me.TlpAdvanced.Name = "TlpAdvanced"
        Me.TlpSettings.SetRowSpan(Me.TlpAdvanced, 2)
        '
        'ChbShowProgress
        '
        resources.ApplyResources(Me.ChbShowProgress, "ChbShowProgress")
        Me.ChbShowProgress.Name = "ChbShowProgress"
        Me.ChbShowProgress.UseVisualStyleBackColor = True
        '
        'ChbUseAxisLetter
        '
        resources.ApplyResources(Me.ChbUseAxisLetter, "ChbUseAxisLetter")
        Me.ChbUseAxisLetter.Name = "ChbUseAxisLetter"
        Me.ChbUseAxisLetter.UseVisualStyleBackColor = True
        '
        'ChbUseAxisLetterEx
        '
        resources.ApplyResources(Me.ChbUseAxisLetterEx, "ChbUseAxisLetterEx")
        Me.TlpAdvanced.SetColumnSpan(Me.ChbUseAxisLetterEx, 2)
        Me.ChbUseAxisLetterEx.Name = "ChbUseAxisLetterEx"
        Me.ChbUseAxisLetterEx.UseVisualStyleBackColor = False
        '
        'LineEndExcelHeader
        '
        Me.LineEndExcelHeader.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.LineEndExcelHeader, "LineEndExcelHeader")
        Me.LineEndExcelHeader.Name = "LineEndExcelHeader"
        Me.LineEndExcelHeader.TabStop = False
        '
        'LineEndXlTraces
        '
        Me.LineEndXlTraces.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.LineEndXlTraces, "LineEndXlTraces")
        Me.LineEndXlTraces.Name = "LineEndXlTraces"
        Me.LineEndXlTraces.TabStop = False
        '
        'LineEndAdvanced
        '
        Me.LineEndAdvanced.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndAdvanced, 2)
        resources.ApplyResources(Me.LineEndAdvanced, "LineEndAdvanced")
        Me.LineEndAdvanced.Name = "LineEndAdvanced"
        Me.LineEndAdvanced.TabStop = False
        '
        'LineAsciiHeader
        '
        Me.LineAsciiHeader.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.LineAsciiHeader, "LineAsciiHeader")
        Me.LineAsciiHeader.Name = "LineAsciiHeader"
        Me.LineAsciiHeader.TabStop = False
        '
        'LineEndAsciiHeader
        '
        Me.LineEndAsciiHeader.BackColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.LineEndAsciiHeader, "LineEndAsciiHeader")
        Me.LineEndAsciiHeader.Name = "LineEndAsciiHeader"
        Me.LineEndAsciiHeader.TabStop = False
        '
        'PanExcelConfig
        '
        Me.PanExcelConfig.Controls.Add(Me.BtSaveXlConfig)
        Me.PanExcelConfig.Controls.Add(Me.BtLoadXlConfig)
        Me.PanExcelConfig.Controls.Add(Me.TbConfigFile)
        resources.ApplyResources(Me.PanExcelConfig, "PanExcelConfig")
        Me.PanExcelConfig.Name = "PanExcelConfig"
        '
        'BtSaveXlConfig
        '
        resources.ApplyResources(Me.BtSaveXlConfig, "BtSaveXlConfig")
        Me.BtSaveXlConfig.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtSaveXlConfig.Name = "BtSaveXlConfig"
        Me.BtSaveXlConfig.UseVisualStyleBackColor = True
        '
        'BtLoadXlConfig
        '
        resources.ApplyResources(Me.BtLoadXlConfig, "BtLoadXlConfig")
        Me.BtLoadXlConfig.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtLoadXlConfig.Name = "BtLoadXlConfig"
        Me.BtLoadXlConfig.UseVisualStyleBackColor = True
        '
        'TbConfigFile
        '
        Me.TbConfigFile.AllowDrop = True
        resources.ApplyResources(Me.TbConfigFile, "TbConfigFile")
        Me.TbConfigFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbConfigFile.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbConfigFile.BorderDisabledColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbConfigFile.BorderSize = 1
        Me.TbConfigFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbConfigFile.Name = "TbConfigFile"
        Me.TbConfigFile.ReadOnly = True
        Me.TbConfigFile.TabStop = False
        '
        'LblCfgReportData
        '
        resources.ApplyResources(Me.LblCfgReportData, "LblCfgReportData")
        Me.LblCfgReportData.Name = "LblCfgReportData"
        '
        'LblInvXls
        '
        resources.ApplyResources(Me.LblInvXls, "LblInvXls")
        Me.LblInvXls.Name = "LblInvXls"
        '
        'LblOutputFileNameExample
        '
        resources.ApplyResources(Me.LblOutputFileNameExample, "LblOutputFileNameExample")
        Me.LblOutputFileNameExample.Name = "LblOutputFileNameExample"
        '
        'LblQdas
        '
        resources.ApplyResources(Me.LblQdas, "LblQdas")
        Me.LblQdas.Name = "LblQdas"
        '
        'LblIdFrom
        '
        resources.ApplyResources(Me.LblIdFrom, "LblIdFrom")
        Me.LblIdFrom.Name = "LblIdFrom"
        '
        'LblIdSeparator
        '
        resources.ApplyResources(Me.LblIdSeparator, "LblIdSeparator")
        Me.LblIdSeparator.Name = "LblIdSeparator"
        '
        'TlpQdas
        '
        resources.ApplyResources(Me.TlpQdas, "TlpQdas")
        Me.TlpQdas.Controls.Add(Me.CbIdSeparator, 0, 1)
        Me.TlpQdas.Controls.Add(Me.CbIdFrom1, 0, 0)
        Me.TlpQdas.Controls.Add(Me.CbIdFrom2, 1, 0)
        Me.TlpQdas.Controls.Add(Me.CbIdFrom3, 2, 0)
        Me.TlpQdas.Name = "TlpQdas"
        Me.TlpSettings.SetRowSpan(Me.TlpQdas, 2)
        '
        'CbIdSeparator
        '
        Me.CbIdSeparator.ArrowColor = System.Drawing.Color.White
        Me.CbIdSeparator.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbIdSeparator.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbIdSeparator.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbIdSeparator, "CbIdSeparator")
        Me.CbIdSeparator.EnableMouseScroll = False
        Me.CbIdSeparator.FormattingEnabled = True
        Me.CbIdSeparator.Name = "CbIdSeparator"
        '
        'CbIdFrom1
        '
        Me.CbIdFrom1.ArrowColor = System.Drawing.Color.White
        Me.CbIdFrom1.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbIdFrom1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbIdFrom1.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbIdFrom1, "CbIdFrom1")
        Me.CbIdFrom1.EnableMouseScroll = False
        Me.CbIdFrom1.FormattingEnabled = True
        Me.CbIdFrom1.Name = "CbIdFrom1"
        '
        'CbIdFrom2
        '
        Me.CbIdFrom2.ArrowColor = System.Drawing.Color.White
        Me.CbIdFrom2.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbIdFrom2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbIdFrom2.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbIdFrom2, "CbIdFrom2")
        Me.CbIdFrom2.EnableMouseScroll = False
        Me.CbIdFrom2.FormattingEnabled = True
        Me.CbIdFrom2.Name = "CbIdFrom2"
        '
        'CbIdFrom3
        '
        Me.CbIdFrom3.ArrowColor = System.Drawing.Color.White
        Me.CbIdFrom3.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.CbIdFrom3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.CbIdFrom3.BorderFocusColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        resources.ApplyResources(Me.CbIdFrom3, "CbIdFrom3")
        Me.CbIdFrom3.EnableMouseScroll = False
        Me.CbIdFrom3.FormattingEnabled = True
        Me.CbIdFrom3.Name = "CbIdFrom3"
        '
        'TlpPcd
        '
        resources.ApplyResources(Me.TlpPcd, "TlpPcd")
        Me.TlpPcd.Controls.Add(Me.ChbMultilineComments, 0, 0)
        Me.TlpPcd.Controls.Add(Me.RbPcdCmdModeEx, 2, 2)
        Me.TlpPcd.Controls.Add(Me.RbPcdCmdModeExec, 1, 2)
        Me.TlpPcd.Controls.Add(Me.RbPcdCmdModeDefault, 0, 2)
        Me.TlpPcd.Controls.Add(Me.ChbMinimizeToTray, 0, 1)
        Me.TlpPcd.Name = "TlpPcd"
        Me.TlpSettings.SetRowSpan(Me.TlpPcd, 3)
        '
        'ChbMultilineComments
        '
        resources.ApplyResources(Me.ChbMultilineComments, "ChbMultilineComments")
        Me.TlpPcd.SetColumnSpan(Me.ChbMultilineComments, 3)
        Me.ChbMultilineComments.Name = "ChbMultilineComments"
        Me.ChbMultilineComments.UseVisualStyleBackColor = True
        '
        'RbPcdCmdModeEx
        '
        resources.ApplyResources(Me.RbPcdCmdModeEx, "RbPcdCmdModeEx")
        Me.RbPcdCmdModeEx.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbPcdCmdModeEx.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbPcdCmdModeEx.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbPcdCmdModeEx.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbPcdCmdModeEx.Name = "RbPcdCmdModeEx"
        Me.RbPcdCmdModeEx.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbPcdCmdModeEx.UseVisualStyleBackColor = True
        '
        'RbPcdCmdModeExec
        '
        resources.ApplyResources(Me.RbPcdCmdModeExec, "RbPcdCmdModeExec")
        Me.RbPcdCmdModeExec.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbPcdCmdModeExec.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbPcdCmdModeExec.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbPcdCmdModeExec.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbPcdCmdModeExec.Name = "RbPcdCmdModeExec"
        Me.RbPcdCmdModeExec.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbPcdCmdModeExec.UseVisualStyleBackColor = True
        '
        'RbPcdCmdModeDefault
        '
        resources.ApplyResources(Me.RbPcdCmdModeDefault, "RbPcdCmdModeDefault")
        Me.RbPcdCmdModeDefault.CheckedColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.RbPcdCmdModeDefault.DisabledBackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.RbPcdCmdModeDefault.DisabledCheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(14, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.RbPcdCmdModeDefault.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RbPcdCmdModeDefault.Name = "RbPcdCmdModeDefault"
        Me.RbPcdCmdModeDefault.UnCheckedColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.RbPcdCmdModeDefault.UseVisualStyleBackColor = True
        '
        'ChbMinimizeToTray
        '
        resources.ApplyResources(Me.ChbMinimizeToTray, "ChbMinimizeToTray")
        Me.TlpPcd.SetColumnSpan(Me.ChbMinimizeToTray, 3)
        Me.ChbMinimizeToTray.Name = "ChbMinimizeToTray"
        Me.ChbMinimizeToTray.UseVisualStyleBackColor = True
        '
        'LblMultilineComments
        '
        resources.ApplyResources(Me.LblMultilineComments, "LblMultilineComments")
        Me.LblMultilineComments.Name = "LblMultilineComments"
        '
        'LblPcdCmdMode
        '
        resources.ApplyResources(Me.LblPcdCmdMode, "LblPcdCmdMode")
        Me.LblPcdCmdMode.Name = "LblPcdCmdMode"
        '
        'LblAxLetter
        '
        resources.ApplyResources(Me.LblAxLetter, "LblAxLetter")
        Me.LblAxLetter.Name = "LblAxLetter"
        '
        'LblDecimalPlaces
        '
        resources.ApplyResources(Me.LblDecimalPlaces, "LblDecimalPlaces")
        Me.LblDecimalPlaces.Name = "LblDecimalPlaces"
        '
        'LblActionLimit
        '
        resources.ApplyResources(Me.LblActionLimit, "LblActionLimit")
        Me.LblActionLimit.Name = "LblActionLimit"
        '
        'LblBatch
        '
        resources.ApplyResources(Me.LblBatch, "LblBatch")
        Me.LblBatch.Name = "LblBatch"
        '
        'LineEndPcd
        '
        Me.LineEndPcd.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndPcd, 2)
        resources.ApplyResources(Me.LineEndPcd, "LineEndPcd")
        Me.LineEndPcd.Name = "LineEndPcd"
        Me.LineEndPcd.TabStop = False
        '
        'LblPcd
        '
        resources.ApplyResources(Me.LblPcd, "LblPcd")
        Me.LblPcd.Name = "LblPcd"
        '
        'LblTruePos
        '
        resources.ApplyResources(Me.LblTruePos, "LblTruePos")
        Me.LblTruePos.Name = "LblTruePos"
        '
        'LblMinimizeToTray
        '
        resources.ApplyResources(Me.LblMinimizeToTray, "LblMinimizeToTray")
        Me.LblMinimizeToTray.Name = "LblMinimizeToTray"
        '
        'BtAscii
        '
        resources.ApplyResources(Me.BtAscii, "BtAscii")
        Me.BtAscii.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtAscii.Name = "BtAscii"
        Me.BtAscii.TabStop = False
        Me.BtAscii.UseCompatibleTextRendering = True
        Me.BtAscii.UseVisualStyleBackColor = False
        '
        'BtPcd
        '
        resources.ApplyResources(Me.BtPcd, "BtPcd")
        Me.BtPcd.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtPcd.Name = "BtPcd"
        Me.BtPcd.TabStop = False
        Me.BtPcd.UseCompatibleTextRendering = True
        Me.BtPcd.UseVisualStyleBackColor = False
        '
        'BtQdas
        '
        resources.ApplyResources(Me.BtQdas, "BtQdas")
        Me.BtQdas.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtQdas.Name = "BtQdas"
        Me.BtQdas.TabStop = False
        Me.BtQdas.UseCompatibleTextRendering = True
        Me.BtQdas.UseVisualStyleBackColor = False
        '
        'LineEndExcel
        '
        Me.LineEndExcel.BackColor = System.Drawing.Color.Red
        Me.TlpSettings.SetColumnSpan(Me.LineEndExcel, 2)
        resources.ApplyResources(Me.LineEndExcel, "LineEndExcel")
        Me.LineEndExcel.Name = "LineEndExcel"
        Me.LineEndExcel.TabStop = False
        '
        'BtGeneral
        '
        resources.ApplyResources(Me.BtGeneral, "BtGeneral")
        Me.BtGeneral.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.BtGeneral.Name = "BtGeneral"
        Me.BtGeneral.TabStop = False
        Me.BtGeneral.UseCompatibleTextRendering = True
        Me.BtGeneral.UseVisualStyleBackColor = False
        '
        'LblResetSettings
        '
        resources.ApplyResources(Me.LblResetSettings, "LblResetSettings")
        Me.LblResetSettings.Name = "LblResetSettings"
        '
        'LblSelectChars
        '
        resources.ApplyResources(Me.LblSelectChars, "LblSelectChars")
        Me.LblSelectChars.Name = "LblSelectChars"
        '
        'LblExcelHeader1
        '
        resources.ApplyResources(Me.LblExcelHeader1, "LblExcelHeader1")
        Me.LblExcelHeader1.Name = "LblExcelHeader1"
        '
        'LblXlTraces
        '
        resources.ApplyResources(Me.LblXlTraces, "LblXlTraces")
        Me.LblXlTraces.Name = "LblXlTraces"
        '
        'ToolTip1
        '
        Me.ToolTip1.Tag = ""
        '
        'StStripFirst
        '
        Me.StStripFirst.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        resources.ApplyResources(Me.StStripFirst, "StStripFirst")
        Me.StStripFirst.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StStripFirst.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusFirst, Me.ProgresBar})
        Me.StStripFirst.Name = "StStripFirst"
        Me.StStripFirst.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StStripFirst.Tag = ""
        '
        'StatusFirst
        '
        Me.StatusFirst.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        resources.ApplyResources(Me.StatusFirst, "StatusFirst")
        Me.StatusFirst.ForeColor = System.Drawing.Color.White
        Me.StatusFirst.Name = "StatusFirst"
        '
        'ProgresBar
        '
        resources.ApplyResources(Me.ProgresBar, "ProgresBar")
        Me.ProgresBar.ForeColor = System.Drawing.Color.GreenYellow
        Me.ProgresBar.Name = "ProgresBar"
        Me.ProgresBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteRowToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStripDeleteRow"
        '
        'DeleteRowToolStripMenuItem
        '
        Me.DeleteRowToolStripMenuItem.Name = "DeleteRowToolStripMenuItem"
        resources.ApplyResources(Me.DeleteRowToolStripMenuItem, "DeleteRowToolStripMenuItem")
        '
        'AsciiHeaderBindingSource
        '
        Me.AsciiHeaderBindingSource.DataSource = GetType(Asc_Header)
        '
        'AscHeaderTraceFieldsBindingSource
        '
        Me.AscHeaderTraceFieldsBindingSource.DataSource = GetType(TraceFields)
        '
        'FormFirst
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StStripFirst)
        Me.Controls.Add(Me.SplitContBase)
        Me.KeyPreview = True
        Me.Name = "FormFirst"
        Me.SplitContBase.Panel1.ResumeLayout(False)
        Me.SplitContBase.Panel2.ResumeLayout(False)
        CType(Me.SplitContBase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContBase.ResumeLayout(False)
        CType(Me.PbPcdOnline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbImportPcd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbOpenFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbOpenFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbImportQuindos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbImportQdas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbExportExcel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbExportAscii, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbHome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContInfo.Panel1.ResumeLayout(False)
        Me.SplitContInfo.Panel2.ResumeLayout(False)
        CType(Me.SplitContInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContInfo.ResumeLayout(False)
        Me.PanelInfo.ResumeLayout(False)
        Me.TlpInfoHeader.ResumeLayout(False)
        Me.TlpInfoHeader.PerformLayout()
        CType(Me.PboxHexLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanInfo.ResumeLayout(False)
        Me.PanInfo.PerformLayout()
        Me.TlpInfo.ResumeLayout(False)
        Me.TlpInfo.PerformLayout()
        CType(Me.LineInfo0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanLic.ResumeLayout(False)
        CType(Me.LineInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineInfo2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContHome.Panel1.ResumeLayout(False)
        Me.SplitContHome.Panel2.ResumeLayout(False)
        CType(Me.SplitContHome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContHome.ResumeLayout(False)
        Me.TlpHomeHeader.ResumeLayout(False)
        Me.TlpHomeHeader.PerformLayout()
        CType(Me.PbExcelReportDesign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TlpHome.ResumeLayout(False)
        Me.TlpHome.PerformLayout()
        CType(Me.DgvCharacteristicProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineHome2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineHome1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvCharacteristics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanAmpel.ResumeLayout(False)
        Me.PanAmpel.PerformLayout()
        CType(Me.PboxInvalid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PboxAll, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PboxRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PboxGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PboxYellow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanHeaderData.ResumeLayout(False)
        Me.PanHeaderData.PerformLayout()
        CType(Me.LineHome0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContSettings.Panel1.ResumeLayout(False)
        Me.SplitContSettings.Panel1.PerformLayout()
        Me.SplitContSettings.Panel2.ResumeLayout(False)
        CType(Me.SplitContSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContSettings.ResumeLayout(False)
        Me.TlpSettingsHeader.ResumeLayout(False)
        Me.TlpSettingsHeader.PerformLayout()
        Me.PanSettings.ResumeLayout(False)
        Me.PanSettings.PerformLayout()
        Me.TlpSettings.ResumeLayout(False)
        Me.TlpSettings.PerformLayout()
        CType(Me.LineEndQdas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineSet0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineExcelHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineEndAsci, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanOutputFile.ResumeLayout(False)
        Me.PanOutputFile.PerformLayout()
        Me.PanOutPath.ResumeLayout(False)
        Me.PanOutPath.PerformLayout()
        Me.PanThemes.ResumeLayout(False)
        Me.PanThemes.PerformLayout()
        CType(Me.LineEndGeneral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanAsciiConfig.ResumeLayout(False)
        Me.PanAsciiConfig.PerformLayout()
        Me.PanReportFormat.ResumeLayout(False)
        Me.PanReportFormat.PerformLayout()
        CType(Me.DgvReportData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExcelReportBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvXlHeaderTraces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderTraceFieldBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvAsciiValues, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AsciiValuesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvAscHeaderTraces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AsciiHeaderBindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TlpAsciiOutputFile.ResumeLayout(False)
        CType(Me.DgvXlGeneralTraces, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TlpAdvanced.ResumeLayout(False)
        Me.TlpAdvanced.PerformLayout()
        CType(Me.LineEndExcelHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineEndXlTraces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineEndAdvanced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineAsciiHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineEndAsciiHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanExcelConfig.ResumeLayout(False)
        Me.PanExcelConfig.PerformLayout()
        Me.TlpQdas.ResumeLayout(False)
        Me.TlpPcd.ResumeLayout(False)
        Me.TlpPcd.PerformLayout()
        CType(Me.LineEndPcd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineEndExcel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StStripFirst.ResumeLayout(False)
        Me.StStripFirst.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.AsciiHeaderBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AscHeaderTraceFieldsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
