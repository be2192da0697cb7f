' Shows the event log table in a grid and lets the user delete single rows, delete every row or
' export the rows to a CSV file. Load fills the form's one DataSet from the event log database and
' binds the grid to its table. Column widths are recomputed from the window width whenever a
' resize ends while the grid is bound. Each delete path asks first, runs a DELETE on a new OleDb
' connection and only then removes the row from the grid. The CSV export refills the same DataSet,
' which also refreshes the bound grid.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb


Friend Class FLogData
	Inherits System.Windows.Forms.Form
	
	' Disposed, so that the menu opens a new window each time: under Mono the grid of a window opened
	' again shows none of the rows its Load reads.
	Private Sub FLogData_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		Me.Dispose()
	End Sub	
	
	''' <summary>
	''' Holds the one EventLog table that both Load and the CSV export fill and that the grid is
	''' bound to, so clearing it also empties the grid.
	''' </summary>
	Private dtSetLog As DataSet = New DataSet("EventLog")
	
	Private Sub FLogData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim objectCnn As OleDbConnection = New OleDbConnection
		Dim objectCm As OleDbCommand = New OleDbCommand
		Dim strCommand As String
		
		' Any error here is swallowed: the grid simply stays empty, and the Finally still closes
		' the connection.
		Try
			objectCnn.ConnectionString = setEVLogConnectionString()
			' Descending ID puts the highest IDs at the top of the grid.
			strCommand = "SELECT * From eventLog ORDER BY ID DESC;"
			objectCm.Connection = objectCnn
			objectCnn.Open()
			
			' Cleared first so that a second fill does not add rows on top of the ones already
			' held.
			dtSetLog.Clear()
			Dim adapter As OleDbDataAdapter = New OleDbDataAdapter(strCommand, objectCnn)
			adapter.Fill(dtSetLog, "EventLog")
			
			DataGridView1.DataSource = dtSetLog.Tables("EventLog")
			' Automatic sizing is turned off because ColumnsWidthControl sets each width by hand.
			DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
			
			ColumnsWidthControl()
			
		Catch ex As Exception
		Finally
			objectCnn.Close()
		End Try
	End Sub
	
	Private Sub ColumnsWidthControl()
		
		'見出し列サイズ
		DataGridView1.RowHeadersWidth = 25
		
		'列幅サイズ
		Dim w, ac_w, re_w, sub_w As Short
		' The three text columns share what is left after 230 pixels; e.g. a client width of 1030
		' gives w = 800, split 240, 320 and 240, with CShort rounding each share.
		w = CShort(Me.ClientSize.Width - 230)
		ac_w = CShort(w * 0.3)
		re_w = CShort(w * 0.4)
		sub_w = CShort(w * 0.3)
		
		With DataGridView1
			' Each name must be a column of the loaded table, since Columns(name) gives Nothing
			' for a missing one and the width assignment then fails.
			.Columns("ID").Width = 50
			.Columns("DATE").Width = 130
			.Columns("account").Width = ac_w
			.Columns("Result").Width = re_w
			.Columns("subject").Width = sub_w
			
			.Columns("rtnOK").Visible = False
			.Columns("rtnNG").Visible = False
			.Columns("delOK").Visible = False
			.Columns("delNG").Visible = False
		End With		
	End Sub
	
	Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click
		If System.Windows.Forms.MessageBox.Show("イベントログを全て削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		
		Dim objectCnn As OleDbConnection = New OleDbConnection
		Dim objectCm As OleDbCommand = New OleDbCommand
		
		Try
			objectCnn.ConnectionString = setEVLogConnectionString()
			objectCm.Connection = objectCnn
			objectCnn.Open()
			' Every row is removed from the database; the DataSet still holds the old rows, but
			' the grid is unbound below so they are no longer shown.
			objectCm.CommandText = "DELETE From eventLog"
			objectCm.ExecuteNonQuery()
			
			DataGridView1.DataSource = Nothing
			DataGridView1.Refresh()
			
			MessageBox.Show("イベントログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			
		Catch ex As Exception
			MessageBox.Show("イベントログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not objectCnn Is Nothing Then
				objectCnn.Close()
			End If
		End Try
	End Sub
	
	Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub
	
	Private Sub FLogData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
		' After a full delete the grid has no source and so no named columns, which is why widths
		' are set only while it is bound.
		If DataGridView1.DataSource IsNot Nothing Then ColumnsWidthControl()
	End Sub
	
	Private Sub FLogData_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
		' Keeps the grid filling the client area below the top 26 pixels.
		DataGridView1.SetBounds(0, 26, Me.ClientSize.Width, Me.ClientSize.Height - 26, BoundsSpecified.All)
	End Sub
	
	Private Sub DataGridView1_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
		' Cancelling keeps the row in the grid when the user declines or the DELETE fails;
		' otherwise the grid removes it itself.
		e.Cancel = Not DataGridView1SelectedDelete()
	End Sub
	
	' Mono's grid removes the rows selected by their header on Delete without raising UserDeletingRow,
	' so the key is taken here and goes the menu's way: the prompt, the DELETE, then the grid row.
	Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DataGridView1.KeyDown
		If e.KeyCode <> Keys.Delete OrElse DataGridView1.SelectedRows.Count = 0 Then Exit Sub
		e.Handled = True
		' Turning off the grid's own deletion stops a second removal; it stays off for the rest of
		' this window's life, so every later Delete key comes here.
		DataGridView1.AllowUserToDeleteRows = False
		mnuDelete_Click(sender, e)
	End Sub
	
	Private Function DataGridView1SelectedDelete() As Boolean
		If System.Windows.Forms.MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
			Return False
		End If
		
		Dim objectCnn As OleDbConnection = New OleDbConnection
		Dim objectCm As OleDbCommand = New OleDbCommand
		
		Try
			objectCnn.ConnectionString = setEVLogConnectionString()
			objectCm.Connection = objectCnn
			objectCnn.Open()
			' OleDb binds ? placeholders by position, so the name @ID is not used; only the
			' current row's ID is deleted, even when several rows are selected.
			objectCm.CommandText = "DELETE From eventLog WHERE ID = ?"
			objectCm.Parameters.AddWithValue("@ID", DataGridView1.CurrentRow.Cells("ID").Value)
			objectCm.ExecuteNonQuery()
			' True means the command ran, even if no row had that ID; after an error the function
			' falls out of the Try and returns False.
			Return True
		Catch ex As Exception
			MessageBox.Show("イベントログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not objectCnn Is Nothing Then
				objectCnn.Close()
			End If
		End Try
	End Function
	
	Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
		If Not DataGridView1SelectedDelete() Then Exit Sub
		Dim selectedRow As Integer
		' The binding manager's list follows the grid's row order, so the same index picks the
		' same table row.
		selectedRow = DataGridView1.CurrentRow.Index
		' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
		' the binding manager removes the table row on both.
		' A cell left in edit would have Mono's grid drop the row below instead of this one.
		DataGridView1.CancelEdit()
		BindingContext(DataGridView1.DataSource).RemoveAt(selectedRow)
		
	End Sub
	
	Private Sub mnuCsvEXport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCsvEXport.Click
		
		Dim MyConnection As System.Data.OleDb.OleDbConnection = New OleDbConnection(setLogConnectionString())
		
		Try
			' The warning appears before every export, whether or not the user goes on to save.
			MessageBox.Show("出力したファイルをEXcelで開くと「SYLK: ファイル形式が正しくありません。」というメッセージが" & vbNewLine & _
						"表示され開くことができません。" & vbNewLine & vbNewLine & "この現象は、CSVファイルの1行目の先頭のデータが「ID」で始まるためにExcelがSYLK形式のファイルと" & vbNewLine & "誤認識してしまうためです。" & vbNewLine & _
						"ファイルは正しく出力されていますのでテキストエディタ等で開いてご利用ください。" & vbNewLine & _
						"Excelで開く場合は、事前にテキストエディタで開き「ID」をダブルコーテーションで囲むか別名にしてください。", "CSV出力に際しての注意事項", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			
			dtSetLog.Clear()
			' The adapter opens and closes the connection itself, and this query has no ORDER BY,
			' so the bound grid is refilled in whatever order the database returns.
			Dim adapter = New OleDbDataAdapter("SELECT * FROM eventlog", MyConnection)
			adapter.Fill(dtSetLog, "EventLog")
			
			Dim sfdTest As New SaveFileDialog()
			sfdTest.Title = "CSV出力"
			
			' SysFileType 1 starts the dialog in the folder in strCommonAppDataPath, any other
			' value in the one in strAppDataPath.
			If SysFileType = 1 Then
				sfdTest.InitialDirectory = strCommonAppDataPath & "\"
			Else
				sfdTest.InitialDirectory = strAppDataPath & "\"
			End If
			
			' The default name carries today's date as yyyyMMdd.
			sfdTest.FileName = "eventlog" & Now.ToString("yyyyMMdd") & ".csv"
			sfdTest.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
			' Filter indexes count from 1, so 2 preselects the all-files entry.
			sfdTest.FilterIndex = 2
			sfdTest.RestoreDirectory = True
			
			Dim FileName As String
			If sfdTest.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				FileName = sfdTest.FileName
				
				ExportCSV(dtSetLog, "EventLog", FileName)
			Else
				FileName = ""
				' On cancel the Finally still closes the connection, and no completion message is
				' shown.
				Exit Sub
			End If
			
			sfdTest.Dispose()
			
			MessageBox.Show("イベントログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			
		Catch ex As Exception
			MessageBox.Show("イベントログをCSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			'  Close the connection to the database
			If Not MyConnection Is Nothing Then
				MyConnection.Close()
			End If
		End Try
	End Sub
End Class
