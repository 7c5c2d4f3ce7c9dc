Partial Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_ExcelUtility))
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader14 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader15 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader16 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader17 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader18 = New System.Windows.Forms.ColumnHeader
        Me.Timer1 = New System.Windows.Forms.Timer(Me._components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VerifyDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GenerateTextFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ValidateTextFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ADPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMergingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.RecentFilesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AddEditMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ModifyEditMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteEditMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PANModifyDeducteeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteBlankAddedRecordMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAllWithinchallanMainMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.AddMultipleRowMainMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.FilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FilterMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearFilterMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnFreezePanesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SearchDeducteeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HindiDemoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EnglishDemoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.SpreadsheetControl2 = New DevExpress.XtraSpreadsheet.SpreadsheetControl
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.CboDeducteePan = New System.Windows.Forms.ComboBox
        Me.txtNewPAN = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtOLDPan = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.BtnPanClose = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.SpreadsheetControl1 = New DevExpress.XtraSpreadsheet.SpreadsheetControl
        Me.groupBox2 = New System.Windows.Forms.GroupBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.btnImportTemplate = New System.Windows.Forms.Button
        Me.btnExportTemplate = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.BtnImport = New System.Windows.Forms.Button
        Me.cboChallan = New System.Windows.Forms.ComboBox
        Me.pnlErrorList = New System.Windows.Forms.Panel
        Me.LblClose = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LVErrorList = New System.Windows.Forms.ListView
        Me.Serialno = New System.Windows.Forms.ColumnHeader
        Me.Sheetname = New System.Windows.Forms.ColumnHeader
        Me.Rowno = New System.Windows.Forms.ColumnHeader
        Me.Serial_Section = New System.Windows.Forms.ColumnHeader
        Me.Errorname = New System.Windows.Forms.ColumnHeader
        Me.CellColumnno = New System.Windows.Forms.ColumnHeader
        Me.SubItemIndexControl = New System.Windows.Forms.ColumnHeader
        Me.BtnVerifyData = New System.Windows.Forms.Button
        Me.btn_GenerateText = New System.Windows.Forms.Button
        Me.btnADP = New System.Windows.Forms.Button
        Me.btnReValidate = New System.Windows.Forms.Button
        Me.btn_Save = New System.Windows.Forms.Button
        Me.btn_close = New System.Windows.Forms.Button
        Me.groupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.TxtEmpPan = New System.Windows.Forms.TextBox
        Me.BtnClearSearchEmp = New System.Windows.Forms.Button
        Me.BtnSearchEmp = New System.Windows.Forms.Button
        Me.rdoemppan = New System.Windows.Forms.RadioButton
        Me.cboEmployee = New System.Windows.Forms.ComboBox
        Me.rdoNameofEmployee = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.txtPAN = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.BtnClearSearch = New System.Windows.Forms.Button
        Me.BtnSearch = New System.Windows.Forms.Button
        Me.cboChallanNo = New System.Windows.Forms.ComboBox
        Me.rbochallanno = New System.Windows.Forms.RadioButton
        Me.rdoPAN = New System.Windows.Forms.RadioButton
        Me.cboDeductee = New System.Windows.Forms.ComboBox
        Me.rdoNameofParty = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblQTR = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblFinYear = New System.Windows.Forms.Label
        Me.lblAssessName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmsSalarynew = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.AddMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ModifyAddedrecord = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAdd_MenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAddedRecord_Salary_MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsDeductee = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.AddDeducteeMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ModifyDeducteeMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAddedDeducteeMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MarkDeducteeAmtasZeroMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.PanModifyDeducteeMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteBlankAddedRecordMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAllWithinChallanMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.AddmultipleRowMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.Timer2 = New System.Windows.Forms.Timer(Me._components)
        Me.CmsChallanDetails = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.AddChallanMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ModifyChallanMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteAddedChallanMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.BkgdworkerBlockCd = New System.ComponentModel.BackgroundWorker
        Me.MenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.pnlErrorList.SuspendLayout()
        Me.groupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.cmsSalarynew.SuspendLayout()
        Me.cmsDeductee.SuspendLayout()
        Me.CmsChallanDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.DisplayIndex = 0
        Me.ColumnHeader2.Text = "SR.NO"
        Me.ColumnHeader2.Width = 40
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.DisplayIndex = 1
        Me.ColumnHeader3.Text = "Section"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader3.Width = 80
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.DisplayIndex = 2
        Me.ColumnHeader4.Text = "Challan No"
        Me.ColumnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader4.Width = 0
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.DisplayIndex = 3
        Me.ColumnHeader5.Text = "Dc ID"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader5.Width = 0
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.DisplayIndex = 4
        Me.ColumnHeader6.Text = "Qtr"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.DisplayIndex = 5
        Me.ColumnHeader7.Text = "Fin Year"
        Me.ColumnHeader7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.DisplayIndex = 6
        Me.ColumnHeader8.Text = "Challan ID"
        Me.ColumnHeader8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader8.Width = 80
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.DisplayIndex = 7
        Me.ColumnHeader9.Text = "PAN"
        Me.ColumnHeader9.Width = 0
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.DisplayIndex = 8
        Me.ColumnHeader10.Text = "Party_Id"
        Me.ColumnHeader10.Width = 0
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.DisplayIndex = 9
        Me.ColumnHeader11.Text = "Party Name"
        Me.ColumnHeader11.Width = 85
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.DisplayIndex = 10
        Me.ColumnHeader12.Text = "No of ded"
        Me.ColumnHeader12.Width = 50
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.DisplayIndex = 11
        Me.ColumnHeader13.Text = "Employee PAN"
        Me.ColumnHeader13.Width = 0
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.DisplayIndex = 12
        Me.ColumnHeader14.Text = "Employee ID"
        Me.ColumnHeader14.Width = 80
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.DisplayIndex = 13
        Me.ColumnHeader15.Text = "Employee Name"
        Me.ColumnHeader15.Width = 80
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.DisplayIndex = 14
        Me.ColumnHeader16.Text = "Emp ID"
        Me.ColumnHeader16.Width = 50
        '
        'ColumnHeader17
        '
        Me.ColumnHeader17.DisplayIndex = 15
        Me.ColumnHeader17.Text = "Total Amount"
        Me.ColumnHeader17.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader17.Width = 0
        '
        'ColumnHeader18
        '
        Me.ColumnHeader18.DisplayIndex = 16
        Me.ColumnHeader18.Text = "Count"
        Me.ColumnHeader18.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader18.Width = 50
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditMenuItem1, Me.FilterToolStripMenuItem, Me.SearchDeducteeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1259, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VerifyDataToolStripMenuItem, Me.GenerateTextFileToolStripMenuItem, Me.ValidateTextFileToolStripMenuItem, Me.ADPToolStripMenuItem, Me.SaveExcelToolStripMenuItem, Me.FileMergingToolStripMenuItem, Me.ToolStripSeparator1, Me.RecentFilesToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Image = Global.Activation.ImageResources.TextBox_16x16
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.FileToolStripMenuItem.Text = "File "
        '
        'VerifyDataToolStripMenuItem
        '
        Me.VerifyDataToolStripMenuItem.Image = Global.Activation.ImageResources.images2
        Me.VerifyDataToolStripMenuItem.Name = "VerifyDataToolStripMenuItem"
        Me.VerifyDataToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.VerifyDataToolStripMenuItem.Text = "Verify Data"
        '
        'GenerateTextFileToolStripMenuItem
        '
        Me.GenerateTextFileToolStripMenuItem.Image = Global.Activation.ImageResources.textimg
        Me.GenerateTextFileToolStripMenuItem.Name = "GenerateTextFileToolStripMenuItem"
        Me.GenerateTextFileToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.GenerateTextFileToolStripMenuItem.Text = "Generate Text File"
        '
        'ValidateTextFileToolStripMenuItem
        '
        Me.ValidateTextFileToolStripMenuItem.Image = Global.Activation.ImageResources.images4
        Me.ValidateTextFileToolStripMenuItem.Name = "ValidateTextFileToolStripMenuItem"
        Me.ValidateTextFileToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ValidateTextFileToolStripMenuItem.Text = "Re-Validate Text File"
        '
        'ADPToolStripMenuItem
        '
        Me.ADPToolStripMenuItem.Image = Global.Activation.ImageResources.compare1
        Me.ADPToolStripMenuItem.Name = "ADPToolStripMenuItem"
        Me.ADPToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ADPToolStripMenuItem.Text = "ADP"
        '
        'SaveExcelToolStripMenuItem
        '
        Me.SaveExcelToolStripMenuItem.Enabled = False
        Me.SaveExcelToolStripMenuItem.Image = Global.Activation.ImageResources.save
        Me.SaveExcelToolStripMenuItem.Name = "SaveExcelToolStripMenuItem"
        Me.SaveExcelToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.SaveExcelToolStripMenuItem.Text = "Save as Excel"
        '
        'FileMergingToolStripMenuItem
        '
        Me.FileMergingToolStripMenuItem.Image = Global.Activation.ImageResources.filemerge
        Me.FileMergingToolStripMenuItem.Name = "FileMergingToolStripMenuItem"
        Me.FileMergingToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.FileMergingToolStripMenuItem.Text = "File Merging"
        Me.FileMergingToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'RecentFilesToolStripMenuItem1
        '
        Me.RecentFilesToolStripMenuItem1.Name = "RecentFilesToolStripMenuItem1"
        Me.RecentFilesToolStripMenuItem1.Size = New System.Drawing.Size(164, 22)
        Me.RecentFilesToolStripMenuItem1.Text = "Recent Files"
        Me.RecentFilesToolStripMenuItem1.Visible = False
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Image = Global.Activation.ImageResources.CloseButton
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditMenuItem1
        '
        Me.EditMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddEditMenuItem, Me.ModifyEditMenuItem, Me.DeleteEditMenuItem, Me.MarkDeducteeAndDeleteaddSalaryMenuItem, Me.PANModifyDeducteeMenuItem, Me.DeleteBlankAddedRecordMenuItem, Me.DeleteAllWithinchallanMainMenu, Me.AddMultipleRowMainMenu})
        Me.EditMenuItem1.Image = Global.Activation.ImageResources.Edit_16x16
        Me.EditMenuItem1.Name = "EditMenuItem1"
        Me.EditMenuItem1.Size = New System.Drawing.Size(55, 20)
        Me.EditMenuItem1.Text = "Edit"
        '
        'AddEditMenuItem
        '
        Me.AddEditMenuItem.Image = Global.Activation.ImageResources.add
        Me.AddEditMenuItem.Name = "AddEditMenuItem"
        Me.AddEditMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.AddEditMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.AddEditMenuItem.Text = "Add"
        '
        'ModifyEditMenuItem
        '
        Me.ModifyEditMenuItem.Image = Global.Activation.ImageResources.edit
        Me.ModifyEditMenuItem.Name = "ModifyEditMenuItem"
        Me.ModifyEditMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ModifyEditMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.ModifyEditMenuItem.Text = "Modify"
        '
        'DeleteEditMenuItem
        '
        Me.DeleteEditMenuItem.Image = Global.Activation.ImageResources.delete
        Me.DeleteEditMenuItem.Name = "DeleteEditMenuItem"
        Me.DeleteEditMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.DeleteEditMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.DeleteEditMenuItem.Text = "Delete"
        '
        'MarkDeducteeAndDeleteaddSalaryMenuItem
        '
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem.Image = Global.Activation.ImageResources.edit
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem.Name = "MarkDeducteeAndDeleteaddSalaryMenuItem"
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee Amt as Zero"
        '
        'PANModifyDeducteeMenuItem
        '
        Me.PANModifyDeducteeMenuItem.Image = Global.Activation.ImageResources.edit
        Me.PANModifyDeducteeMenuItem.Name = "PANModifyDeducteeMenuItem"
        Me.PANModifyDeducteeMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.PANModifyDeducteeMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.PANModifyDeducteeMenuItem.Text = "PAN Modify Deductee"
        '
        'DeleteBlankAddedRecordMenuItem
        '
        Me.DeleteBlankAddedRecordMenuItem.Image = Global.Activation.ImageResources.delete
        Me.DeleteBlankAddedRecordMenuItem.Name = "DeleteBlankAddedRecordMenuItem"
        Me.DeleteBlankAddedRecordMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.DeleteBlankAddedRecordMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.DeleteBlankAddedRecordMenuItem.Text = "Delete Blank Added Record"
        '
        'DeleteAllWithinchallanMainMenu
        '
        Me.DeleteAllWithinchallanMainMenu.Image = Global.Activation.ImageResources.delete
        Me.DeleteAllWithinchallanMainMenu.Name = "DeleteAllWithinchallanMainMenu"
        Me.DeleteAllWithinchallanMainMenu.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.DeleteAllWithinchallanMainMenu.Size = New System.Drawing.Size(240, 22)
        Me.DeleteAllWithinchallanMainMenu.Text = "Delete All Within Challan "
        '
        'AddMultipleRowMainMenu
        '
        Me.AddMultipleRowMainMenu.Image = Global.Activation.ImageResources.add
        Me.AddMultipleRowMainMenu.Name = "AddMultipleRowMainMenu"
        Me.AddMultipleRowMainMenu.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.AddMultipleRowMainMenu.Size = New System.Drawing.Size(240, 22)
        Me.AddMultipleRowMainMenu.Text = "Add Multiple Rows"
        '
        'FilterToolStripMenuItem
        '
        Me.FilterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FilterMenuItem1, Me.ClearFilterMenuItem, Me.UnFreezePanesToolStripMenuItem})
        Me.FilterToolStripMenuItem.Image = Global.Activation.ImageResources.MasterFilter_16x16
        Me.FilterToolStripMenuItem.Name = "FilterToolStripMenuItem"
        Me.FilterToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.FilterToolStripMenuItem.Text = "Filter"
        '
        'FilterMenuItem1
        '
        Me.FilterMenuItem1.Image = Global.Activation.ImageResources.filter1
        Me.FilterMenuItem1.Name = "FilterMenuItem1"
        Me.FilterMenuItem1.Size = New System.Drawing.Size(156, 22)
        Me.FilterMenuItem1.Text = "Filter"
        '
        'ClearFilterMenuItem
        '
        Me.ClearFilterMenuItem.Image = Global.Activation.ImageResources.Filterclear
        Me.ClearFilterMenuItem.Name = "ClearFilterMenuItem"
        Me.ClearFilterMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.ClearFilterMenuItem.Text = "Clear Filter"
        '
        'UnFreezePanesToolStripMenuItem
        '
        Me.UnFreezePanesToolStripMenuItem.Name = "UnFreezePanesToolStripMenuItem"
        Me.UnFreezePanesToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.UnFreezePanesToolStripMenuItem.Text = "Unfreeze Panes"
        '
        'SearchDeducteeToolStripMenuItem
        '
        Me.SearchDeducteeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HindiDemoMenuItem, Me.EnglishDemoMenuItem})
        Me.SearchDeducteeToolStripMenuItem.Image = Global.Activation.ImageResources.Video_32x32
        Me.SearchDeducteeToolStripMenuItem.Name = "SearchDeducteeToolStripMenuItem"
        Me.SearchDeducteeToolStripMenuItem.Size = New System.Drawing.Size(95, 20)
        Me.SearchDeducteeToolStripMenuItem.Text = "Video Demo"
        '
        'HindiDemoMenuItem
        '
        Me.HindiDemoMenuItem.Name = "HindiDemoMenuItem"
        Me.HindiDemoMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.HindiDemoMenuItem.Text = "Hindi"
        '
        'EnglishDemoMenuItem
        '
        Me.EnglishDemoMenuItem.Name = "EnglishDemoMenuItem"
        Me.EnglishDemoMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.EnglishDemoMenuItem.Text = "English"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SpreadsheetControl2)
        Me.Panel1.Controls.Add(Me.GroupBox5)
        Me.Panel1.Controls.Add(Me.SpreadsheetControl1)
        Me.Panel1.Controls.Add(Me.groupBox2)
        Me.Panel1.Controls.Add(Me.groupBox1)
        Me.Panel1.Location = New System.Drawing.Point(0, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1250, 572)
        Me.Panel1.TabIndex = 2
        '
        'SpreadsheetControl2
        '
        Me.SpreadsheetControl2.Location = New System.Drawing.Point(115, 117)
        Me.SpreadsheetControl2.Name = "SpreadsheetControl2"
        Me.SpreadsheetControl2.Options.Import.Csv.Encoding = CType(resources.GetObject("SpreadsheetControl2.Options.Import.Csv.Encoding"), System.Text.Encoding)
        Me.SpreadsheetControl2.Options.Import.Txt.Encoding = CType(resources.GetObject("SpreadsheetControl2.Options.Import.Txt.Encoding"), System.Text.Encoding)
        Me.SpreadsheetControl2.Size = New System.Drawing.Size(118, 87)
        Me.SpreadsheetControl2.TabIndex = 404
        Me.SpreadsheetControl2.Text = "SpreadsheetControl2"
        Me.SpreadsheetControl2.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.CboDeducteePan)
        Me.GroupBox5.Controls.Add(Me.txtNewPAN)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.txtOLDPan)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.BtnPanClose)
        Me.GroupBox5.Controls.Add(Me.BtnOK)
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(295, 210)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(645, 61)
        Me.GroupBox5.TabIndex = 403
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Pan Modify Deductee"
        Me.GroupBox5.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(9, 38)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(110, 13)
        Me.Label16.TabIndex = 428
        Me.Label16.Text = "Name of Deductee"
        '
        'CboDeducteePan
        '
        Me.CboDeducteePan.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboDeducteePan.FormattingEnabled = True
        Me.CboDeducteePan.Location = New System.Drawing.Point(129, 35)
        Me.CboDeducteePan.Name = "CboDeducteePan"
        Me.CboDeducteePan.Size = New System.Drawing.Size(131, 21)
        Me.CboDeducteePan.TabIndex = 427
        '
        'txtNewPAN
        '
        Me.txtNewPAN.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNewPAN.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewPAN.Location = New System.Drawing.Point(366, 13)
        Me.txtNewPAN.Name = "txtNewPAN"
        Me.txtNewPAN.Size = New System.Drawing.Size(151, 20)
        Me.txtNewPAN.TabIndex = 426
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(271, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(89, 13)
        Me.Label9.TabIndex = 425
        Me.Label9.Text = "New PAN Value"
        '
        'txtOLDPan
        '
        Me.txtOLDPan.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOLDPan.Location = New System.Drawing.Point(129, 14)
        Me.txtOLDPan.Name = "txtOLDPan"
        Me.txtOLDPan.Size = New System.Drawing.Size(132, 20)
        Me.txtOLDPan.TabIndex = 424
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(9, 15)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 13)
        Me.Label8.TabIndex = 423
        Me.Label8.Text = "Old PAN Value"
        '
        'BtnPanClose
        '
        Me.BtnPanClose.BackColor = System.Drawing.Color.Transparent
        Me.BtnPanClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPanClose.Image = Global.Activation.ImageResources.Cancel_16x16
        Me.BtnPanClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnPanClose.Location = New System.Drawing.Point(523, 32)
        Me.BtnPanClose.Name = "BtnPanClose"
        Me.BtnPanClose.Size = New System.Drawing.Size(117, 24)
        Me.BtnPanClose.TabIndex = 422
        Me.BtnPanClose.Text = "Close"
        Me.BtnPanClose.UseVisualStyleBackColor = False
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.Color.Transparent
        Me.BtnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOK.Image = Global.Activation.ImageResources.Apply_16x16
        Me.BtnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOK.Location = New System.Drawing.Point(523, 8)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(117, 24)
        Me.BtnOK.TabIndex = 421
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'SpreadsheetControl1
        '
        Me.SpreadsheetControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpreadsheetControl1.Location = New System.Drawing.Point(0, 86)
        Me.SpreadsheetControl1.Name = "SpreadsheetControl1"
        Me.SpreadsheetControl1.Options.Culture = New System.Globalization.CultureInfo("zh-CN")
        Me.SpreadsheetControl1.Options.HorizontalScrollbar.Visibility = DevExpress.XtraSpreadsheet.SpreadsheetScrollbarVisibility.Hidden
        Me.SpreadsheetControl1.Options.Import.Csv.Encoding = CType(resources.GetObject("SpreadsheetControl1.Options.Import.Csv.Encoding"), System.Text.Encoding)
        Me.SpreadsheetControl1.Options.Import.Txt.Encoding = CType(resources.GetObject("SpreadsheetControl1.Options.Import.Txt.Encoding"), System.Text.Encoding)
        Me.SpreadsheetControl1.Options.VerticalScrollbar.Visibility = DevExpress.XtraSpreadsheet.SpreadsheetScrollbarVisibility.Hidden
        Me.SpreadsheetControl1.Size = New System.Drawing.Size(1250, 205)
        Me.SpreadsheetControl1.TabIndex = 402
        Me.SpreadsheetControl1.Text = "SpreadsheetControl1"
        '
        'groupBox2
        '
        Me.groupBox2.Controls.Add(Me.Label20)
        Me.groupBox2.Controls.Add(Me.Label19)
        Me.groupBox2.Controls.Add(Me.Label18)
        Me.groupBox2.Controls.Add(Me.Label17)
        Me.groupBox2.Controls.Add(Me.Label15)
        Me.groupBox2.Controls.Add(Me.Label14)
        Me.groupBox2.Controls.Add(Me.Label13)
        Me.groupBox2.Controls.Add(Me.Label12)
        Me.groupBox2.Controls.Add(Me.Label11)
        Me.groupBox2.Controls.Add(Me.Label10)
        Me.groupBox2.Controls.Add(Me.btnImportTemplate)
        Me.groupBox2.Controls.Add(Me.btnExportTemplate)
        Me.groupBox2.Controls.Add(Me.Label7)
        Me.groupBox2.Controls.Add(Me.BtnImport)
        Me.groupBox2.Controls.Add(Me.cboChallan)
        Me.groupBox2.Controls.Add(Me.pnlErrorList)
        Me.groupBox2.Controls.Add(Me.BtnVerifyData)
        Me.groupBox2.Controls.Add(Me.btn_GenerateText)
        Me.groupBox2.Controls.Add(Me.btnADP)
        Me.groupBox2.Controls.Add(Me.btnReValidate)
        Me.groupBox2.Controls.Add(Me.btn_Save)
        Me.groupBox2.Controls.Add(Me.btn_close)
        Me.groupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.groupBox2.Location = New System.Drawing.Point(0, 291)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(1250, 281)
        Me.groupBox2.TabIndex = 401
        Me.groupBox2.TabStop = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Location = New System.Drawing.Point(617, 55)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(162, 15)
        Me.Label20.TabIndex = 428
        Me.Label20.Text = "No Name Error but PAN Error"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(393, 55)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(218, 15)
        Me.Label19.TabIndex = 427
        Me.Label19.Text = "No Name Error Highlighted in Yellow"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(551, 284)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(149, 15)
        Me.Label18.TabIndex = 426
        Me.Label18.Text = "Duplicate Error Showing"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Tomato
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(1018, 40)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(183, 15)
        Me.Label17.TabIndex = 425
        Me.Label17.Text = "Current Challan Error Showing"
        Me.Label17.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(38, 41)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(228, 15)
        Me.Label15.TabIndex = 424
        Me.Label15.Text = "No Record-No Name but PAN Error"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(863, 39)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(149, 15)
        Me.Label14.TabIndex = 423
        Me.Label14.Text = "Duplicate Error Showing"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.LemonChiffon
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(671, 39)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(187, 15)
        Me.Label13.TabIndex = 422
        Me.Label13.Text = "Optional Fields Having Values..."
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Tomato
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(515, 38)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(148, 15)
        Me.Label12.TabIndex = 421
        Me.Label12.Text = "Current Challan Error Showing"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(386, 37)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 15)
        Me.Label11.TabIndex = 420
        Me.Label11.Text = "No Name Error Showing"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(273, 37)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(108, 15)
        Me.Label10.TabIndex = 419
        Me.Label10.Text = "No Error Showing"
        '
        'btnImportTemplate
        '
        Me.btnImportTemplate.BackColor = System.Drawing.Color.Transparent
        Me.btnImportTemplate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImportTemplate.Image = Global.Activation.ImageResources.download
        Me.btnImportTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportTemplate.Location = New System.Drawing.Point(135, 7)
        Me.btnImportTemplate.Name = "btnImportTemplate"
        Me.btnImportTemplate.Size = New System.Drawing.Size(153, 28)
        Me.btnImportTemplate.TabIndex = 418
        Me.btnImportTemplate.Text = "Import Template"
        Me.btnImportTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnImportTemplate.UseVisualStyleBackColor = False
        '
        'btnExportTemplate
        '
        Me.btnExportTemplate.BackColor = System.Drawing.Color.Transparent
        Me.btnExportTemplate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportTemplate.Image = Global.Activation.ImageResources.textimg
        Me.btnExportTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportTemplate.Location = New System.Drawing.Point(289, 7)
        Me.btnExportTemplate.Name = "btnExportTemplate"
        Me.btnExportTemplate.Size = New System.Drawing.Size(153, 28)
        Me.btnExportTemplate.TabIndex = 417
        Me.btnExportTemplate.Text = "Export Template"
        Me.btnExportTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportTemplate.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(40, 14)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(243, 15)
        Me.Label7.TabIndex = 416
        Me.Label7.Text = "1) Select Template - Import or Export -->"
        '
        'BtnImport
        '
        Me.BtnImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnImport.Image = Global.Activation.ImageResources.download
        Me.BtnImport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImport.Location = New System.Drawing.Point(442, 6)
        Me.BtnImport.Name = "BtnImport"
        Me.BtnImport.Size = New System.Drawing.Size(170, 28)
        Me.BtnImport.TabIndex = 415
        Me.BtnImport.Text = "2) Import Text File"
        Me.BtnImport.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnImport.UseVisualStyleBackColor = True
        '
        'cboChallan
        '
        Me.cboChallan.FormattingEnabled = True
        Me.cboChallan.Location = New System.Drawing.Point(1084, 193)
        Me.cboChallan.Name = "cboChallan"
        Me.cboChallan.Size = New System.Drawing.Size(109, 21)
        Me.cboChallan.TabIndex = 414
        Me.cboChallan.Visible = False
        '
        'pnlErrorList
        '
        Me.pnlErrorList.Controls.Add(Me.LblClose)
        Me.pnlErrorList.Controls.Add(Me.Label2)
        Me.pnlErrorList.Controls.Add(Me.LVErrorList)
        Me.pnlErrorList.Location = New System.Drawing.Point(9, 77)
        Me.pnlErrorList.Name = "pnlErrorList"
        Me.pnlErrorList.Size = New System.Drawing.Size(1008, 174)
        Me.pnlErrorList.TabIndex = 413
        '
        'LblClose
        '
        Me.LblClose.AutoSize = True
        Me.LblClose.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblClose.Image = Global.Activation.ImageResources.CANCEL1
        Me.LblClose.Location = New System.Drawing.Point(962, 3)
        Me.LblClose.Name = "LblClose"
        Me.LblClose.Size = New System.Drawing.Size(24, 18)
        Me.LblClose.TabIndex = 415
        Me.LblClose.Text = "     "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(253, 15)
        Me.Label2.TabIndex = 414
        Me.Label2.Text = "List of Records failed in Validation....."
        '
        'LVErrorList
        '
        Me.LVErrorList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Serialno, Me.Sheetname, Me.Rowno, Me.Serial_Section, Me.Errorname, Me.CellColumnno, Me.SubItemIndexControl})
        Me.LVErrorList.FullRowSelect = True
        Me.LVErrorList.GridLines = True
        Me.LVErrorList.Location = New System.Drawing.Point(5, 21)
        Me.LVErrorList.Name = "LVErrorList"
        Me.LVErrorList.Size = New System.Drawing.Size(986, 150)
        Me.LVErrorList.TabIndex = 413
        Me.LVErrorList.UseCompatibleStateImageBehavior = False
        Me.LVErrorList.View = System.Windows.Forms.View.Details
        '
        'Serialno
        '
        Me.Serialno.Text = "ID"
        '
        'Sheetname
        '
        Me.Sheetname.Text = "Sheet Name"
        Me.Sheetname.Width = 200
        '
        'Rowno
        '
        Me.Rowno.Text = "Row No"
        Me.Rowno.Width = 100
        '
        'Serial_Section
        '
        Me.Serial_Section.Text = "Serial No./Section"
        Me.Serial_Section.Width = 120
        '
        'Errorname
        '
        Me.Errorname.Text = "Error Description"
        Me.Errorname.Width = 450
        '
        'CellColumnno
        '
        Me.CellColumnno.Text = "Cell/Column No."
        Me.CellColumnno.Width = 0
        '
        'SubItemIndexControl
        '
        Me.SubItemIndexControl.Text = "SubItemIndex"
        Me.SubItemIndexControl.Width = 0
        '
        'BtnVerifyData
        '
        Me.BtnVerifyData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnVerifyData.Image = Global.Activation.ImageResources.images2
        Me.BtnVerifyData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnVerifyData.Location = New System.Drawing.Point(611, 6)
        Me.BtnVerifyData.Name = "BtnVerifyData"
        Me.BtnVerifyData.Size = New System.Drawing.Size(128, 28)
        Me.BtnVerifyData.TabIndex = 410
        Me.BtnVerifyData.Text = "3) Validate Data"
        Me.BtnVerifyData.UseVisualStyleBackColor = True
        '
        'btn_GenerateText
        '
        Me.btn_GenerateText.BackColor = System.Drawing.Color.Transparent
        Me.btn_GenerateText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_GenerateText.Image = Global.Activation.ImageResources.textimg
        Me.btn_GenerateText.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_GenerateText.Location = New System.Drawing.Point(739, 6)
        Me.btn_GenerateText.Name = "btn_GenerateText"
        Me.btn_GenerateText.Size = New System.Drawing.Size(130, 28)
        Me.btn_GenerateText.TabIndex = 409
        Me.btn_GenerateText.Text = "4) Generate Text"
        Me.btn_GenerateText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_GenerateText.UseVisualStyleBackColor = False
        '
        'btnADP
        '
        Me.btnADP.BackColor = System.Drawing.Color.Transparent
        Me.btnADP.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnADP.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnADP.Image = Global.Activation.ImageResources.compare1
        Me.btnADP.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnADP.Location = New System.Drawing.Point(1111, 140)
        Me.btnADP.Name = "btnADP"
        Me.btnADP.Size = New System.Drawing.Size(133, 28)
        Me.btnADP.TabIndex = 407
        Me.btnADP.Text = "Open ADP"
        Me.btnADP.UseVisualStyleBackColor = False
        Me.btnADP.Visible = False
        '
        'btnReValidate
        '
        Me.btnReValidate.BackColor = System.Drawing.Color.Transparent
        Me.btnReValidate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReValidate.Image = Global.Activation.ImageResources.images4
        Me.btnReValidate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReValidate.Location = New System.Drawing.Point(870, 6)
        Me.btnReValidate.Name = "btnReValidate"
        Me.btnReValidate.Size = New System.Drawing.Size(130, 28)
        Me.btnReValidate.TabIndex = 406
        Me.btnReValidate.Text = "Re-Validate Text"
        Me.btnReValidate.UseVisualStyleBackColor = False
        '
        'btn_Save
        '
        Me.btn_Save.BackColor = System.Drawing.Color.Transparent
        Me.btn_Save.Enabled = False
        Me.btn_Save.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Save.Image = Global.Activation.ImageResources.save
        Me.btn_Save.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Save.Location = New System.Drawing.Point(999, 7)
        Me.btn_Save.Name = "btn_Save"
        Me.btn_Save.Size = New System.Drawing.Size(119, 28)
        Me.btn_Save.TabIndex = 377
        Me.btn_Save.Text = "Save"
        Me.btn_Save.UseVisualStyleBackColor = False
        '
        'btn_close
        '
        Me.btn_close.BackColor = System.Drawing.Color.Transparent
        Me.btn_close.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_close.Image = Global.Activation.ImageResources.CloseButton
        Me.btn_close.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_close.Location = New System.Drawing.Point(1118, 7)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(121, 28)
        Me.btn_close.TabIndex = 389
        Me.btn_close.Text = "Exit"
        Me.btn_close.UseVisualStyleBackColor = False
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.GroupBox4)
        Me.groupBox1.Controls.Add(Me.GroupBox3)
        Me.groupBox1.Controls.Add(Me.Label6)
        Me.groupBox1.Controls.Add(Me.Label4)
        Me.groupBox1.Controls.Add(Me.Label5)
        Me.groupBox1.Controls.Add(Me.lblQTR)
        Me.groupBox1.Controls.Add(Me.Label3)
        Me.groupBox1.Controls.Add(Me.lblFinYear)
        Me.groupBox1.Controls.Add(Me.lblAssessName)
        Me.groupBox1.Controls.Add(Me.Label1)
        Me.groupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.groupBox1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBox1.Location = New System.Drawing.Point(0, 0)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(1250, 86)
        Me.groupBox1.TabIndex = 400
        Me.groupBox1.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TxtEmpPan)
        Me.GroupBox4.Controls.Add(Me.BtnClearSearchEmp)
        Me.GroupBox4.Controls.Add(Me.BtnSearchEmp)
        Me.GroupBox4.Controls.Add(Me.rdoemppan)
        Me.GroupBox4.Controls.Add(Me.cboEmployee)
        Me.GroupBox4.Controls.Add(Me.rdoNameofEmployee)
        Me.GroupBox4.Location = New System.Drawing.Point(125, 21)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(645, 61)
        Me.GroupBox4.TabIndex = 392
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Search Employee"
        '
        'TxtEmpPan
        '
        Me.TxtEmpPan.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtEmpPan.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtEmpPan.Location = New System.Drawing.Point(398, 17)
        Me.TxtEmpPan.Name = "TxtEmpPan"
        Me.TxtEmpPan.Size = New System.Drawing.Size(119, 20)
        Me.TxtEmpPan.TabIndex = 427
        '
        'BtnClearSearchEmp
        '
        Me.BtnClearSearchEmp.BackColor = System.Drawing.Color.Transparent
        Me.BtnClearSearchEmp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClearSearchEmp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClearSearchEmp.Location = New System.Drawing.Point(523, 32)
        Me.BtnClearSearchEmp.Name = "BtnClearSearchEmp"
        Me.BtnClearSearchEmp.Size = New System.Drawing.Size(117, 24)
        Me.BtnClearSearchEmp.TabIndex = 422
        Me.BtnClearSearchEmp.Text = "Clear Search"
        Me.BtnClearSearchEmp.UseVisualStyleBackColor = False
        '
        'BtnSearchEmp
        '
        Me.BtnSearchEmp.BackColor = System.Drawing.Color.Transparent
        Me.BtnSearchEmp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchEmp.Image = Global.Activation.ImageResources.Zoom_16x16
        Me.BtnSearchEmp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSearchEmp.Location = New System.Drawing.Point(523, 8)
        Me.BtnSearchEmp.Name = "BtnSearchEmp"
        Me.BtnSearchEmp.Size = New System.Drawing.Size(117, 24)
        Me.BtnSearchEmp.TabIndex = 421
        Me.BtnSearchEmp.Text = "Search"
        Me.BtnSearchEmp.UseVisualStyleBackColor = False
        '
        'rdoemppan
        '
        Me.rdoemppan.AutoSize = True
        Me.rdoemppan.Location = New System.Drawing.Point(307, 16)
        Me.rdoemppan.Name = "rdoemppan"
        Me.rdoemppan.Size = New System.Drawing.Size(85, 20)
        Me.rdoemppan.TabIndex = 420
        Me.rdoemppan.TabStop = True
        Me.rdoemppan.Text = "PAN No."
        Me.rdoemppan.UseVisualStyleBackColor = True
        '
        'cboEmployee
        '
        Me.cboEmployee.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEmployee.FormattingEnabled = True
        Me.cboEmployee.Location = New System.Drawing.Point(170, 16)
        Me.cboEmployee.Name = "cboEmployee"
        Me.cboEmployee.Size = New System.Drawing.Size(131, 21)
        Me.cboEmployee.Sorted = True
        Me.cboEmployee.TabIndex = 418
        '
        'rdoNameofEmployee
        '
        Me.rdoNameofEmployee.AutoSize = True
        Me.rdoNameofEmployee.Location = New System.Drawing.Point(9, 16)
        Me.rdoNameofEmployee.Name = "rdoNameofEmployee"
        Me.rdoNameofEmployee.Size = New System.Drawing.Size(158, 20)
        Me.rdoNameofEmployee.TabIndex = 417
        Me.rdoNameofEmployee.TabStop = True
        Me.rdoNameofEmployee.Text = "Name of Employee"
        Me.rdoNameofEmployee.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtPAN)
        Me.GroupBox3.Controls.Add(Me.TextBox1)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.BtnClearSearch)
        Me.GroupBox3.Controls.Add(Me.BtnSearch)
        Me.GroupBox3.Controls.Add(Me.cboChallanNo)
        Me.GroupBox3.Controls.Add(Me.rbochallanno)
        Me.GroupBox3.Controls.Add(Me.rdoPAN)
        Me.GroupBox3.Controls.Add(Me.cboDeductee)
        Me.GroupBox3.Controls.Add(Me.rdoNameofParty)
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(574, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(665, 61)
        Me.GroupBox3.TabIndex = 391
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Search Deductee"
        '
        'txtPAN
        '
        Me.txtPAN.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPAN.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPAN.Location = New System.Drawing.Point(442, 13)
        Me.txtPAN.Name = "txtPAN"
        Me.txtPAN.Size = New System.Drawing.Size(102, 20)
        Me.txtPAN.TabIndex = 428
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(393, 34)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(82, 20)
        Me.TextBox1.TabIndex = 418
        Me.TextBox1.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(481, 32)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(65, 20)
        Me.Button1.TabIndex = 417
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'BtnClearSearch
        '
        Me.BtnClearSearch.BackColor = System.Drawing.Color.Transparent
        Me.BtnClearSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClearSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClearSearch.Location = New System.Drawing.Point(548, 35)
        Me.BtnClearSearch.Name = "BtnClearSearch"
        Me.BtnClearSearch.Size = New System.Drawing.Size(117, 24)
        Me.BtnClearSearch.TabIndex = 416
        Me.BtnClearSearch.Text = "Clear Search"
        Me.BtnClearSearch.UseVisualStyleBackColor = False
        '
        'BtnSearch
        '
        Me.BtnSearch.BackColor = System.Drawing.Color.Transparent
        Me.BtnSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearch.Image = Global.Activation.ImageResources.Zoom_16x16
        Me.BtnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSearch.Location = New System.Drawing.Point(548, 11)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.Size = New System.Drawing.Size(117, 24)
        Me.BtnSearch.TabIndex = 415
        Me.BtnSearch.Text = "Search"
        Me.BtnSearch.UseVisualStyleBackColor = False
        '
        'cboChallanNo
        '
        Me.cboChallanNo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboChallanNo.FormattingEnabled = True
        Me.cboChallanNo.Location = New System.Drawing.Point(235, 36)
        Me.cboChallanNo.Name = "cboChallanNo"
        Me.cboChallanNo.Size = New System.Drawing.Size(132, 21)
        Me.cboChallanNo.Sorted = True
        Me.cboChallanNo.TabIndex = 17
        '
        'rbochallanno
        '
        Me.rbochallanno.AutoSize = True
        Me.rbochallanno.Location = New System.Drawing.Point(8, 39)
        Me.rbochallanno.Name = "rbochallanno"
        Me.rbochallanno.Size = New System.Drawing.Size(228, 17)
        Me.rbochallanno.TabIndex = 16
        Me.rbochallanno.TabStop = True
        Me.rbochallanno.Text = "Challan No + Date of Deposit + BSR Code"
        Me.rbochallanno.UseVisualStyleBackColor = True
        '
        'rdoPAN
        '
        Me.rdoPAN.AutoSize = True
        Me.rdoPAN.Location = New System.Drawing.Point(368, 14)
        Me.rdoPAN.Name = "rdoPAN"
        Me.rdoPAN.Size = New System.Drawing.Size(74, 17)
        Me.rdoPAN.TabIndex = 14
        Me.rdoPAN.TabStop = True
        Me.rdoPAN.Text = "PAN No."
        Me.rdoPAN.UseVisualStyleBackColor = True
        '
        'cboDeductee
        '
        Me.cboDeductee.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDeductee.FormattingEnabled = True
        Me.cboDeductee.Location = New System.Drawing.Point(235, 13)
        Me.cboDeductee.Name = "cboDeductee"
        Me.cboDeductee.Size = New System.Drawing.Size(131, 21)
        Me.cboDeductee.Sorted = True
        Me.cboDeductee.TabIndex = 12
        '
        'rdoNameofParty
        '
        Me.rdoNameofParty.AutoSize = True
        Me.rdoNameofParty.Location = New System.Drawing.Point(6, 15)
        Me.rdoNameofParty.Name = "rdoNameofParty"
        Me.rdoNameofParty.Size = New System.Drawing.Size(131, 17)
        Me.rdoNameofParty.TabIndex = 11
        Me.rdoNameofParty.TabStop = True
        Me.rdoNameofParty.Text = "Name of Deductee"
        Me.rdoNameofParty.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label6.Location = New System.Drawing.Point(378, 53)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 16)
        Me.Label6.TabIndex = 390
        Me.Label6.Text = "Qtr."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label4.Location = New System.Drawing.Point(276, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 16)
        Me.Label4.TabIndex = 389
        Me.Label4.Text = "Financial Year"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label5.Location = New System.Drawing.Point(515, 53)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 16)
        Me.Label5.TabIndex = 388
        '
        'lblQTR
        '
        Me.lblQTR.AutoSize = True
        Me.lblQTR.BackColor = System.Drawing.Color.Transparent
        Me.lblQTR.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQTR.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblQTR.Location = New System.Drawing.Point(436, 53)
        Me.lblQTR.Name = "lblQTR"
        Me.lblQTR.Size = New System.Drawing.Size(67, 16)
        Me.lblQTR.TabIndex = 387
        Me.lblQTR.Text = "Quarter No"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label3.Location = New System.Drawing.Point(6, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(156, 18)
        Me.Label3.TabIndex = 385
        Me.Label3.Text = "Name of Assessee :"
        '
        'lblFinYear
        '
        Me.lblFinYear.AutoSize = True
        Me.lblFinYear.BackColor = System.Drawing.Color.Transparent
        Me.lblFinYear.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinYear.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblFinYear.Location = New System.Drawing.Point(182, 53)
        Me.lblFinYear.Name = "lblFinYear"
        Me.lblFinYear.Size = New System.Drawing.Size(0, 16)
        Me.lblFinYear.TabIndex = 379
        '
        'lblAssessName
        '
        Me.lblAssessName.AutoSize = True
        Me.lblAssessName.BackColor = System.Drawing.Color.Transparent
        Me.lblAssessName.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAssessName.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblAssessName.Location = New System.Drawing.Point(182, 12)
        Me.lblAssessName.Name = "lblAssessName"
        Me.lblAssessName.Size = New System.Drawing.Size(0, 18)
        Me.lblAssessName.TabIndex = 378
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label1.Location = New System.Drawing.Point(3, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 16)
        Me.Label1.TabIndex = 383
        Me.Label1.Text = "TAN Allotee"
        '
        'cmsSalarynew
        '
        Me.cmsSalarynew.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddMenuItem1, Me.ModifyAddedrecord, Me.DeleteMenuItem1, Me.DeleteAdd_MenuItem1, Me.DeleteAddedRecord_Salary_MenuItem})
        Me.cmsSalarynew.Name = "cmsSalarynew"
        Me.cmsSalarynew.Size = New System.Drawing.Size(207, 114)
        '
        'AddMenuItem1
        '
        Me.AddMenuItem1.Image = Global.Activation.ImageResources.add
        Me.AddMenuItem1.Name = "AddMenuItem1"
        Me.AddMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.AddMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.AddMenuItem1.Text = "Add"
        '
        'ModifyAddedrecord
        '
        Me.ModifyAddedrecord.Image = Global.Activation.ImageResources.edit
        Me.ModifyAddedrecord.Name = "ModifyAddedrecord"
        Me.ModifyAddedrecord.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ModifyAddedrecord.Size = New System.Drawing.Size(206, 22)
        Me.ModifyAddedrecord.Text = "Modify "
        '
        'DeleteMenuItem1
        '
        Me.DeleteMenuItem1.Image = Global.Activation.ImageResources.delete
        Me.DeleteMenuItem1.Name = "DeleteMenuItem1"
        Me.DeleteMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.DeleteMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.DeleteMenuItem1.Text = "Delete"
        '
        'DeleteAdd_MenuItem1
        '
        Me.DeleteAdd_MenuItem1.Image = Global.Activation.ImageResources.delete
        Me.DeleteAdd_MenuItem1.Name = "DeleteAdd_MenuItem1"
        Me.DeleteAdd_MenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.DeleteAdd_MenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.DeleteAdd_MenuItem1.Text = "Delete Blank Added Record"
        '
        'DeleteAddedRecord_Salary_MenuItem
        '
        Me.DeleteAddedRecord_Salary_MenuItem.Image = Global.Activation.ImageResources.delete
        Me.DeleteAddedRecord_Salary_MenuItem.Name = "DeleteAddedRecord_Salary_MenuItem"
        Me.DeleteAddedRecord_Salary_MenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.DeleteAddedRecord_Salary_MenuItem.Size = New System.Drawing.Size(206, 22)
        Me.DeleteAddedRecord_Salary_MenuItem.Text = "Delete"
        '
        'cmsDeductee
        '
        Me.cmsDeductee.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDeducteeMenu, Me.ModifyDeducteeMenuItem1, Me.DeleteAddedDeducteeMenuItem1, Me.MarkDeducteeAmtasZeroMenuItem1, Me.PanModifyDeducteeMenuItem1, Me.DeleteBlankAddedRecordMenu, Me.DeleteAllWithinChallanMenu, Me.AddmultipleRowMenu})
        Me.cmsDeductee.Name = "cmsDeductee"
        Me.cmsDeductee.Size = New System.Drawing.Size(241, 180)
        '
        'AddDeducteeMenu
        '
        Me.AddDeducteeMenu.Image = Global.Activation.ImageResources.add
        Me.AddDeducteeMenu.Name = "AddDeducteeMenu"
        Me.AddDeducteeMenu.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.AddDeducteeMenu.Size = New System.Drawing.Size(240, 22)
        Me.AddDeducteeMenu.Text = "Add"
        '
        'ModifyDeducteeMenuItem1
        '
        Me.ModifyDeducteeMenuItem1.Image = Global.Activation.ImageResources.edit
        Me.ModifyDeducteeMenuItem1.Name = "ModifyDeducteeMenuItem1"
        Me.ModifyDeducteeMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ModifyDeducteeMenuItem1.Size = New System.Drawing.Size(240, 22)
        Me.ModifyDeducteeMenuItem1.Text = "Modify Deductee"
        '
        'DeleteAddedDeducteeMenuItem1
        '
        Me.DeleteAddedDeducteeMenuItem1.Image = Global.Activation.ImageResources.delete
        Me.DeleteAddedDeducteeMenuItem1.Name = "DeleteAddedDeducteeMenuItem1"
        Me.DeleteAddedDeducteeMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.DeleteAddedDeducteeMenuItem1.Size = New System.Drawing.Size(240, 22)
        Me.DeleteAddedDeducteeMenuItem1.Text = "Delete"
        '
        'MarkDeducteeAmtasZeroMenuItem1
        '
        Me.MarkDeducteeAmtasZeroMenuItem1.Image = Global.Activation.ImageResources.edit
        Me.MarkDeducteeAmtasZeroMenuItem1.Name = "MarkDeducteeAmtasZeroMenuItem1"
        Me.MarkDeducteeAmtasZeroMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.MarkDeducteeAmtasZeroMenuItem1.Size = New System.Drawing.Size(240, 22)
        Me.MarkDeducteeAmtasZeroMenuItem1.Text = "Mark Deductee Amt as Zero"
        '
        'PanModifyDeducteeMenuItem1
        '
        Me.PanModifyDeducteeMenuItem1.Image = Global.Activation.ImageResources.edit
        Me.PanModifyDeducteeMenuItem1.Name = "PanModifyDeducteeMenuItem1"
        Me.PanModifyDeducteeMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.PanModifyDeducteeMenuItem1.Size = New System.Drawing.Size(240, 22)
        Me.PanModifyDeducteeMenuItem1.Text = "Pan Modify Deductee"
        '
        'DeleteBlankAddedRecordMenu
        '
        Me.DeleteBlankAddedRecordMenu.Image = Global.Activation.ImageResources.delete
        Me.DeleteBlankAddedRecordMenu.Name = "DeleteBlankAddedRecordMenu"
        Me.DeleteBlankAddedRecordMenu.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.DeleteBlankAddedRecordMenu.Size = New System.Drawing.Size(240, 22)
        Me.DeleteBlankAddedRecordMenu.Text = "Delete Blank Added Record"
        '
        'DeleteAllWithinChallanMenu
        '
        Me.DeleteAllWithinChallanMenu.Image = Global.Activation.ImageResources.Cancel_16x16
        Me.DeleteAllWithinChallanMenu.Name = "DeleteAllWithinChallanMenu"
        Me.DeleteAllWithinChallanMenu.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.DeleteAllWithinChallanMenu.Size = New System.Drawing.Size(240, 22)
        Me.DeleteAllWithinChallanMenu.Text = "Delete All Within Challan "
        '
        'AddmultipleRowMenu
        '
        Me.AddmultipleRowMenu.Image = Global.Activation.ImageResources.add
        Me.AddmultipleRowMenu.Name = "AddmultipleRowMenu"
        Me.AddmultipleRowMenu.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.AddmultipleRowMenu.Size = New System.Drawing.Size(240, 22)
        Me.AddmultipleRowMenu.Text = "Add Multiple Rows"
        '
        'Timer2
        '
        Me.Timer2.Interval = 2000
        '
        'CmsChallanDetails
        '
        Me.CmsChallanDetails.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddChallanMenuItem1, Me.ModifyChallanMenuItem1, Me.DeleteAddedChallanMenuItem1})
        Me.CmsChallanDetails.Name = "CmsChallanDetails"
        Me.CmsChallanDetails.Size = New System.Drawing.Size(208, 70)
        '
        'AddChallanMenuItem1
        '
        Me.AddChallanMenuItem1.Image = Global.Activation.ImageResources.add
        Me.AddChallanMenuItem1.Name = "AddChallanMenuItem1"
        Me.AddChallanMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.AddChallanMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.AddChallanMenuItem1.Text = "Add"
        '
        'ModifyChallanMenuItem1
        '
        Me.ModifyChallanMenuItem1.Image = Global.Activation.ImageResources.edit
        Me.ModifyChallanMenuItem1.Name = "ModifyChallanMenuItem1"
        Me.ModifyChallanMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ModifyChallanMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.ModifyChallanMenuItem1.Text = "Modify Challan"
        '
        'DeleteAddedChallanMenuItem1
        '
        Me.DeleteAddedChallanMenuItem1.Image = Global.Activation.ImageResources.Cancel_16x16
        Me.DeleteAddedChallanMenuItem1.Name = "DeleteAddedChallanMenuItem1"
        Me.DeleteAddedChallanMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.DeleteAddedChallanMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.DeleteAddedChallanMenuItem1.Text = "Cancel Deducted Challan"
        '
        'Frm_ExcelUtility
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(1259, 581)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Frm_ExcelUtility"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Frm_ExcelUtility"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.groupBox2.ResumeLayout(False)
        Me.groupBox2.PerformLayout()
        Me.pnlErrorList.ResumeLayout(False)
        Me.pnlErrorList.PerformLayout()
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.cmsSalarynew.ResumeLayout(False)
        Me.cmsDeductee.ResumeLayout(False)
        Me.CmsChallanDetails.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
