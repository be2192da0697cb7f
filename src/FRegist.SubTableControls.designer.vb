Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Frame4 As System.Windows.Forms.GroupBox
    Public WithEvents subTableName As System.Windows.Forms.ComboBox
    Public WithEvents subTableFlag As System.Windows.Forms.CheckBox
    Public WithEvents Label_subExcelFileName As System.Windows.Forms.Label
    Public WithEvents Label_subTableName As System.Windows.Forms.Label
    Public WithEvents _SSTab1_TabPage3 As System.Windows.Forms.TabPage
    Public WithEvents Label_subTableName2 As System.Windows.Forms.Label
    Public WithEvents Label_subExcelFileName2 As System.Windows.Forms.Label
    Public WithEvents subTableFlag2 As System.Windows.Forms.CheckBox
    Public WithEvents subTableName2 As System.Windows.Forms.ComboBox
    Public WithEvents subTable1LinkName As System.Windows.Forms.ComboBox
    Public WithEvents subTable2LinkName As System.Windows.Forms.ComboBox
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Label_subTable1LinkName As System.Windows.Forms.Label
    Public WithEvents Label_subTable2LinkName As System.Windows.Forms.Label
    Public WithEvents Frame6 As System.Windows.Forms.GroupBox
    Public WithEvents subCsv2Edit As System.Windows.Forms.Button
    Public WithEvents _SSTab1_TabPage4 As System.Windows.Forms.TabPage
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
    Public WithEvents Validity As System.Windows.Forms.CheckBox
    Public WithEvents Ok_Button As System.Windows.Forms.Button
    Public WithEvents ID As System.Windows.Forms.TextBox
    Public WithEvents Label_subject As System.Windows.Forms.Label
    Public WithEvents _Label30_0 As System.Windows.Forms.Label
#End Region 
End Class
