' Edits a two-column mapping of item names found in a sample received mail to field names of a
' database table, kept as a text definition file. On load, setDataGrid fills the grid from the
' file selected by FRegist.ExcelFileFlag, then getFldName lists the target table's columns from
' the database schema. The user selects text in the sample mail to set a row's item name and
' clicks a listed column to set its field name. OK and the Exit menu write the rows back to the
' same file; Cancel closes without writing. The sample text lives in strReadMail, which Load shows
' and Read_Button appends to.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Text

''' <summary>
''' File names, table names and connection settings are read from FRegist each time a handler needs
''' them rather than being cached, so changes there take effect on the next load or save.
''' </summary>
Friend Class FGrid
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Blanks both cells of the current row with DBNull; the save loop then skips the row because
	''' Convert.ToString of DBNull is empty. With no current row, CurrentRow is Nothing and the
	''' error is ignored.
	''' </summary>
	Private Sub Clear_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Clear_Button.Click
		Try
			DataGridView1.CurrentRow.Cells(0).Value = System.DBNull.Value
			DataGridView1.CurrentRow.Cells(1).Value = System.DBNull.Value
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Saves only when the grid has rows; with zero rows nothing is written and the form stays
	''' open, since Me.Close sits inside the If.
	''' </summary>
	Private Sub CLOSE_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CLOSE_Button.Click
		If DataGridView1.Rows.Count <> 0 Then
			Dim strExFileName As String = ""
			' Option Strict is Off, so the flag text is compared as a number: "2" picks the second
			' file name. A value other than 1, 2 or 3 leaves the name empty, and FileOpen then
			' fails into the Catch.
			Select Case FRegist.ExcelFileFlag.Text
				Case 1
					strExFileName = FRegist.ExcelFileName.Text
				Case 2
					strExFileName = FRegist.subExcelFileName.Text
				Case 3
					strExFileName = FRegist.subExcelFileName2.Text
			End Select

			Dim cnt As Integer
			Dim buff As StringBuilder = New StringBuilder()
			Try
				For cnt = 0 To DataGridView1.Rows.Count - 1
					If Not String.IsNullOrEmpty(Convert.ToString(DataGridView1.Rows(cnt).Cells(0).Value)) Then
						' Each pair is written as two quoted fields and CRLF, the format
						' setDataGrid reads back. Rows with an empty or cleared item name are left out.
						buff.Append("""" & DataGridView1.Rows(cnt).Cells(0).Value.ToString & """" & "," & """" & Convert.ToString(DataGridView1.Rows(cnt).Cells(1).Value) & """" & vbCrLf)
					End If
				Next
				' Written with the file functions that read it back (setDataGrid, getExcelFieldName),
				' so both use one encoding: the system's on Windows, UTF-8 under Mono.
				Dim intFileNo As Integer = FreeFile()
				' OpenMode.Output replaces the whole file. Print, unlike PrintLine, adds no
				' newline, so the last line ends with the CRLF appended in the loop.
				FileOpen(intFileNo, strExFileName, OpenMode.Output)
				Print(intFileNo, buff.ToString)
				FileClose(intFileNo)
				MessageBox.Show("定義ファイルを保存しました。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
			Catch ex As Exception
				MessageBox.Show("定義ファイルを保存できませんでした。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try
			' Closing also happens after the failure message, so unsaved edits are dropped once
			' the error box is dismissed.
			Me.Close()
		End If
	End Sub

	Private Sub Cancel_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel_Button.Click
		Me.Close()
	End Sub

	''' <summary>
	''' The placeholder row for new entries is skipped because the grid does not allow removing it.
	''' </summary>
	Private Sub Delete_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Delete_Button.Click
		Dim row As DataGridViewRow
		For Each row In DataGridView1.SelectedRows
			If Not row.IsNewRow Then
				DataGridView1.Rows.Remove(row)
			End If
		Next
	End Sub

	''' <summary>
	''' The grid is filled before the field list. Both calls swallow their own errors, so the form
	''' still opens with an empty grid or list when the file or database cannot be read.
	''' </summary>
	Private Sub FGrid_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call setDataGrid()
		Call getFldName()
		' Len of Nothing is 0, so nothing is shown before any sample has been read.
		If Len(strReadMail) > 0 Then RichTextBox1.Text = strReadMail
		ToolTip1.SetToolTip(DataGridView1, "受信メールのどの項目名の値をデータベースのどのフィールドに出力するかを関連付けます。")
		ToolTip1.SetToolTip(ListView1, "出力先として利用出来るフィールド名の一覧です。")
		ToolTip1.SetToolTip(RichTextBox1, "受信処理対象となるメールのサンプルテキストを読み込んで表示します。")
	End Sub

	''' <summary>
	''' Loads the definition file chosen by the same flag switch as the save handlers into the grid,
	''' one row per line.
	''' </summary>
	Private Sub setDataGrid()
		Dim intFileNo As Integer = 0
		Try

			Dim strExFileName As String = ""
			Select Case FRegist.ExcelFileFlag.Text
				Case 1
					strExFileName = FRegist.ExcelFileName.Text
				Case 2
					strExFileName = FRegist.subExcelFileName.Text
				Case 3
					strExFileName = FRegist.subExcelFileName2.Text
			End Select

			DataGridView1.Rows.Clear()
			' A missing file is created empty so the Input open below succeeds and the first load
			' shows an empty grid.
			If System.IO.File.Exists(strExFileName) = False Then
				Dim sw As New System.IO.StreamWriter(strExFileName, True, System.Text.Encoding.GetEncoding("Shift_Jis"))
				sw.Close()
			End If
			intFileNo = FreeFile() 'ファイル番号取得
			FileOpen(intFileNo, strExFileName, OpenMode.Input)
			Dim rCnt As Integer = 0
			Do Until EOF(intFileNo)
				Dim strData As String = LineInput(intFileNo)
				Dim strSplitData() As String = strData.Split(","c)
				' The grid was cleared above, so rCnt is the index of the row just added.
				DataGridView1.Rows.Add()
				' Each line is split on commas and the first and last character of each field are
				' dropped to remove its quotes, e.g. "氏名","NAME" gives 氏名 and NAME. A line with
				' fewer than two fields throws, and the Catch closes the file and ends loading with
				' only the earlier rows kept.
				DataGridView1.Rows(rCnt).Cells(0).Value = strSplitData(0).Substring(1, strSplitData(0).Length - 2)
				DataGridView1.Rows(rCnt).Cells(1).Value = strSplitData(1).Substring(1, strSplitData(1).Length - 2)
				rCnt = rCnt + 1
			Loop
			' Width leaves room for the row numbers drawn in CellPainting.
			DataGridView1.RowHeadersWidth = 30
			FileClose(intFileNo)
		Catch ex As Exception
			' intFileNo is still 0 if the failure happened before FreeFile, and then there is no
			' file to close.
			If intFileNo > 0 Then FileClose(intFileNo)
		End Try
	End Sub

	''' <summary>
	''' Column index -1 is the row header. The handler paints it normally and then draws a 1-based
	''' number, so row index 0 shows "1".
	''' </summary>
	Private Sub DataGridView1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
		'行番号を描く
		If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
			'セルを描画する
			e.Paint(e.ClipBounds, DataGridViewPaintParts.All)

			'行番号を描画する範囲を決定する
			'e.AdvancedBorderStyleやe.CellStyle.Paddingは
			'適宜考慮する必要がある
			Dim indexRect As Rectangle = e.CellBounds
			' Shrinks the area by 2 pixels on each side so the number does not touch the header
			' border.
			indexRect.Inflate(-2, -2)
			'行番号を描画する
			TextRenderer.DrawText(e.Graphics, _
				(e.RowIndex + 1).ToString(), _
				e.CellStyle.Font, _
				indexRect, _
				e.CellStyle.ForeColor, _
				TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
			'描画が完了したことを知らせる
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Insert adds an empty row at the current row's index, which pushes the current row down by
	''' one.
	''' </summary>
	Private Sub DataGridView1_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
		If (e.KeyCode = Keys.Insert) Then
			'Insertキーが押されたら新しい行を挿入する
			DataGridView1.Rows.Insert(DataGridView1.CurrentRow.Index, 1)
		End If
	End Sub

	''' <summary>
	''' Sets only the field-name column; the item name typed or picked from the mail is kept.
	''' </summary>
	Private Sub ListView1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListView1.Click
		If Me.ListView1.FocusedItem.Text <> "" Then
			DataGridView1.CurrentRow.Cells(1).Value = Me.ListView1.FocusedItem.Text
		End If
	End Sub

	''' <summary>
	''' Empties the grid only; the file is unchanged until a save writes the remaining rows.
	''' </summary>
	Public Sub mnuAllClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllClear.Click
		DataGridView1.Rows.Clear()
	End Sub

	Public Sub mnuClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuClear.Click
		Try
			DataGridView1.CurrentRow.Cells(0).Value = System.DBNull.Value
			DataGridView1.CurrentRow.Cells(1).Value = System.DBNull.Value
		Catch ex As Exception
		End Try
	End Sub

	Public Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click
		Dim row As DataGridViewRow
		For Each row In DataGridView1.SelectedRows
			If Not row.IsNewRow Then
				DataGridView1.Rows.Remove(row)
			End If
		Next
	End Sub

	''' <summary>
	''' Unlike OK, this closes even when the grid has no rows. In that case nothing is written and
	''' no message is shown.
	''' </summary>
	Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
		If DataGridView1.Rows.Count <> 0 Then
			Dim strExFileName As String = ""
			Select Case FRegist.ExcelFileFlag.Text
				Case 1
					strExFileName = FRegist.ExcelFileName.Text
				Case 2
					strExFileName = FRegist.subExcelFileName.Text
				Case 3
					strExFileName = FRegist.subExcelFileName2.Text
			End Select

			Dim cnt As Integer
			Dim buff As StringBuilder = New StringBuilder()
			Try
				For cnt = 0 To DataGridView1.Rows.Count - 1
					' Rows whose name cell compares equal to Nothing are skipped. With Option
					' Strict Off, an empty string also compares equal.
					If Not DataGridView1.Rows(cnt).Cells(0).Value = Nothing Then
						buff.Append("""" & DataGridView1.Rows(cnt).Cells(0).Value.ToString & """" & "," & """" & DataGridView1.Rows(cnt).Cells(1).Value.ToString & """" & vbCrLf)
					End If
				Next
				' The file is written before "saved" is shown, as OK does.
				Dim intFileNo As Integer = FreeFile()
				FileOpen(intFileNo, strExFileName, OpenMode.Output)
				Print(intFileNo, buff.ToString)
				FileClose(intFileNo)
				MessageBox.Show("定義ファイルを保存しました。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
			Catch ex As Exception
				MessageBox.Show("定義ファイルを保存できませんでした。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try
		End If
		Me.Close()
	End Sub

	Public Sub mnuRowAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRowAdd.Click
		DataGridView1.Rows.Add()
	End Sub

	Public Sub mnuRowInsert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRowInsert.Click
		DataGridView1.Rows.Insert(DataGridView1.CurrentRow.Index, 1)
	End Sub

	''' <summary>
	''' Reads a plain text file chosen by the user as the sample mail. FilterIndex 2 starts the
	''' dialog on all files.
	''' </summary>
	Private Sub Read_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Read_Button.Click
		Try
			Dim OFD As New OpenFileDialog()
			OFD.Title = "定義ファイル設定メール読込"
			OFD.FileName = ""
			OFD.Filter = "テキストファイル(*.txt)|*.txt|すべてのファイル (*.*)|*.*"
			OFD.FilterIndex = 2
			OFD.RestoreDirectory = True

			If OFD.ShowDialog() = DialogResult.OK Then
				Dim fName As String = OFD.FileName
				Dim intFileNo As Integer = FreeFile() 'ファイル番号取得
				FileOpen(intFileNo, fName, OpenMode.Input)
				Do Until EOF(intFileNo)
					Dim strData As String = LineInput(intFileNo)
					' Appends rather than replaces, so reading two files shows both texts one
					' after the other, each line ending in CRLF.
					strReadMail = strReadMail & strData & ControlChars.CrLf
				Loop
				FileClose(intFileNo)
				RichTextBox1.Text = strReadMail
			End If
			OFD.Dispose()

		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Selecting text in the sample copies it into the item-name column of the current row, the
	''' counterpart of ListView1_Click for the field column.
	''' </summary>
	Private Sub RichTextBox1_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles RichTextBox1.MouseUp
		If RichTextBox1.SelectedText <> "" Then
			Try
				DataGridView1.CurrentRow.Cells(0).Value = RichTextBox1.SelectedText
			Catch ex As Exception
			End Try
		End If
	End Sub

	Private Sub RowAdd_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RowAdd_Button.Click
		Try
			DataGridView1.Rows.Add()
		Catch ex As Exception
		End Try
	End Sub

	Private Sub RowInsert_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RowInsert_Button.Click
		Try
			DataGridView1.Rows.Insert(DataGridView1.CurrentRow.Index, 1)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Builds an OLE DB or DSN connection string from FRegist.dbFileType. 0 and 1 are
	''' password-protected database files, 10 and 11 spreadsheet files, 20 and 21 servers with
	''' integrated or user/password login, 30 a server with quoted credentials, and 40 and 50 a DSN.
	''' Any other type returns an empty string, and opening then fails inside getFldName's Catch.
	''' </summary>
	Private Function setGridConnectionString() As String
		Dim strConnectionString As String = ""
		Select Case FRegist.dbFileType.Text
			Case 0
				strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(FRegist.defFileName.Text) & ";Jet OLEDB:Database Password=" & FRegist.dbPasswd.Text & ";"
			Case 1
				strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(FRegist.defFileName.Text) & ";Jet OLEDB:Database Password=" & FRegist.dbPasswd.Text & ";"
			Case 10 : strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(FRegist.defFileName.Text) & ";Extended Properties=Excel 8.0;"
			Case 11 : strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(FRegist.defFileName.Text) & ";Extended Properties=" & """Excel 12.0;HDR=YES"";"
			Case 20 : strConnectionString = "Provider=SQLOLEDB;Server=" & Trim(FRegist.defServerName.Text) & ";Database=" & Trim(FRegist.defDatabaseName.Text) & ";Persist Security Info=FALSE;Integrated Security=SSPI"
			Case 21 : strConnectionString = "PROVIDER=SQLOLEDB;Data Source=" & Trim(FRegist.defServerName.Text) & ";Initial catalog=" & Trim(FRegist.defDatabaseName.Text) & ";User ID=" & FRegist.dbUserID.Text & ";Password=" & FRegist.dbPasswd.Text & ";"
			Case 30 : strConnectionString = "Provider=MSDAORA.1;Data Source=" & "'" & FRegist.defServerName.Text & "';User ID=" & "'" & FRegist.dbUserID.Text & "';Password=" & "'" & FRegist.dbPasswd.Text & "'"
			Case 40 : strConnectionString = "Provider=MSDASQL;DSN=" & Trim(FRegist.defServerName.Text) & ";UID=" & FRegist.dbUserID.Text & ";PWD=" & FRegist.dbPasswd.Text & ";"
			Case 50 : strConnectionString = "Provider=MSDASQL;DSN=" & Trim(FRegist.defServerName.Text) & ";UID=" & FRegist.dbUserID.Text & ";PWD=" & FRegist.dbPasswd.Text & ";"
		End Select
		setGridConnectionString = strConnectionString
	End Function

	''' <summary>
	''' Lists the column names of the target table in ListView1. Types 40 and 50 take the ODBC path;
	''' the other listed types take the OLE DB path.
	''' </summary>
	Private Sub getFldName()
		Try
			Select Case FRegist.dbFileType.Text
				Case 0, 1, 10, 11, 20, 21, 30
					'(OLE) データベース接続設定
					Dim cnn As New OleDbConnection(setGridConnectionString())
					Dim schemaT As DataTable
					Dim tableName As String = ""
					cnn.Open() 'データベースオープン
					Select Case FRegist.ExcelFileFlag.Text
						Case 1
							tableName = FRegist.defTableName.Text
						Case 2
							tableName = FRegist.subTableName.Text
						Case 3
							tableName = FRegist.subTableName2.Text
					End Select
					Select Case FRegist.dbFileType.Text
						Case 10, 11
							' Spreadsheet sheets are exposed as tables whose names end in "$", so
							' a sheet named Sheet1 is queried as Sheet1$.
							tableName = tableName & "$"
					End Select

					ListView1.Items.Clear()
					' The restriction array is catalog, schema, table and column, so only the
					' chosen table's columns are returned. Column 3 of the result is COLUMN_NAME.
					schemaT = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tableName, Nothing})
					' The schema DataTable is already filled in memory, so the connection can
					' close before the rows are read.
					cnn.Close() 'データベースクローズ
					Dim r As DataRow
					For Each r In schemaT.Rows
						Dim Item_ As String = r(3)
						Me.ListView1.Items.Add(New ListViewItem(Item_))
					Next

				Case 40, 50
					'(ODBC) データベース接続設定
					Dim cnn As New OdbcConnection(setGridConnectionString())
					Dim schemaT As DataTable
					Dim tableName As String = ""
					cnn.Open() 'データベースオープン
					Select Case FRegist.ExcelFileFlag.Text
						Case 1
							tableName = FRegist.defTableName.Text
						Case 2
							tableName = FRegist.subTableName.Text
						Case 3
							tableName = FRegist.subTableName2.Text
					End Select
					Select Case FRegist.dbFileType.Text
						Case 10, 11
							tableName = tableName & "$"
					End Select

					ListView1.Items.Clear()
					' The ODBC Columns collection takes catalog, schema and table restrictions,
					' and its fourth column, index 3, is again the column name.
					schemaT = cnn.GetSchema("Columns", New String() {Nothing, Nothing, tableName})
					cnn.Close() 'データベースクローズ
					Dim r As DataRow
					For Each r In schemaT.Rows
						Dim Item_ As String = r(3)
						Me.ListView1.Items.Add(New ListViewItem(Item_))
					Next
			End Select

		Catch ex As Exception
		End Try
	End Sub

End Class
