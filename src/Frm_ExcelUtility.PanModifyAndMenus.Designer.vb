Partial Class Frm_ExcelUtility
	Inherits System.Windows.Forms.Form

    Friend WithEvents ModifyDeducteeMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteAddedDeducteeMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarkDeducteeAmtasZeroMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanModifyDeducteeMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtOLDPan As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BtnPanClose As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents CmsChallanDetails As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddChallanMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModifyChallanMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteAddedChallanMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModifyEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarkDeducteeAndDeleteaddSalaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PANModifyDeducteeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtNewPAN As System.Windows.Forms.TextBox
    Friend WithEvents DeleteAddedRecord_Salary_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TxtEmpPan As System.Windows.Forms.TextBox
	Friend WithEvents txtPAN As System.Windows.Forms.TextBox
    Friend WithEvents HindiDemoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglishDemoMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents Label16 As System.Windows.Forms.Label
	Friend WithEvents CboDeducteePan As System.Windows.Forms.ComboBox
	Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents DeleteBlankAddedRecordMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteBlankAddedRecordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMergingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BkgdworkerBlockCd As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents DeleteAllWithinChallanMenu As System.Windows.Forms.ToolStripMenuItem
End Class
