' Designer half of a Windows Forms form that holds an ADODB connection, two recordsets, a byte
' counter, a test button and rich text boxes for file names and a save folder; the constructor
' builds the controls.
#Region "インポート"
Imports System.ComponentModel
Imports System.Runtime.InteropServices 'Excel操作用
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FRegist
#Region "DBオブジェクト定義"
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Created with the form, so it is never Nothing, though it still needs Open before it can run
	''' queries.
	''' </summary>
	Private DataEnvironment1 As New ADODB.Connection

#End Region

	Dim regist As ADODB.Recordset
	Dim NotDataCnt As Byte
	Dim rst As ADODB.Recordset

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

#Region "Windows フォーム デザイナは、このフォームが継承するクラス メンバを生成するために必要です。"
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' The container is released only on explicit disposal, and only when the designer created
		' one.
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
#End Region
	Friend WithEvents TestButton As System.Windows.Forms.Button
	Friend WithEvents defFileName As System.Windows.Forms.RichTextBox
	Friend WithEvents ExcelFileName As System.Windows.Forms.RichTextBox
	Friend WithEvents subExcelFileName As System.Windows.Forms.RichTextBox
	Friend WithEvents subExcelFileName2 As System.Windows.Forms.RichTextBox
	Friend WithEvents AttachSaveFolder As System.Windows.Forms.RichTextBox
End Class
