' Edits the structure of a Microsoft Access database file through the ACE OLE DB provider, in a
' Windows Forms dialog. Choosing a file loads its table names into AccessTable, and any change of
' the table text loads that table's column names into FldList through getFldList. The buttons
' create or drop a table, add one typed field or a fixed set of four fields, or drop a field. Each
' button handler opens its own connection, runs CREATE, DROP or ALTER statements built with
' QuoteName, closes the connection and reloads the matching list. After fields are added,
' AccessDBNullUpdate uses ADOX to let text columns store zero-length strings.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FAccessFile
    Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Adds four fixed fields to the chosen table: autonumber ID, Yes/No SendCheck, 64-character
	''' CustomerName and 255-character MailAddress. All four ALTER statements share one Try with no
	''' transaction. If one fails, for example because the field already exists, the rest are
	''' skipped, but the statements already run stay applied.
	''' </summary>
	Private Sub AddFld_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddFld.Click
		Dim strAccFile As String
		Dim strAccTable As String
		Dim cmdSQL As String = ""
		Dim Conn As System.Data.OleDb.OleDbConnection
		Dim Comm As System.Data.OleDb.OleDbCommand
		
		'ファイル名が指定されているかチェック_
		If Trim(AccessFile.Text)<>"" Then
			strAccFile = AccessFile.Text
		Else
			MessageBox.show("ファイル名を指定してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'テーブル名が指定されているかチェック_
		If Trim(AccessTable.Text)<>"" Then
			strAccTable = AccessTable.Text
		Else
			MessageBox.show("テーブル名が指定されていません", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'アクセス接続文字列作成(Access2007～用)_
		cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
		Conn = New System.Data.OleDb.OleDbConnection(cmdSQL)
		
		Try
			Conn.Open()
			
			'オートナンバー型フィールドID追加_
			cmdSQL = "ALTER TABLE " & QuoteName(strAccTable) & " ADD ID Counter(1)"
			Comm = New System.Data.OleDb.OleDbCommand(cmdSQL, Conn)
			Comm.ExecuteNonQuery()
			Comm.Dispose()
			
			'YesNo型フィールドSendCheck追加_
			cmdSQL = "ALTER TABLE " & QuoteName(strAccTable) & " ADD SendCheck BIT"
			Comm = New System.Data.OleDb.OleDbCommand(cmdSQL, Conn)
			Comm.ExecuteNonQuery()
			Comm.Dispose()
			
			'テキストフィールドCustomerName追加_
			cmdSQL = "ALTER TABLE " & QuoteName(strAccTable) & " ADD CustomerName TEXT(64)"
			Comm = New System.Data.OleDb.OleDbCommand(cmdSQL, Conn)
			Comm.ExecuteNonQuery()
			Comm.Dispose()
			
			'テキストフィールドMailAddress追加_
			cmdSQL = "ALTER TABLE " & QuoteName(strAccTable) & " ADD MailAddress TEXT(255)"
			Comm = New System.Data.OleDb.OleDbCommand(cmdSQL, Conn)
			Comm.ExecuteNonQuery()
			Comm.Dispose()
			
			' Runs only when all four ALTER statements succeeded, and opens its own ADOX
			' connection while Conn is still open.
			AccessDBNullUpdate(strAccFile, strAccTable)
			
		Catch exc As Exception
			MessageBox.show("フィールド作成時にエラーが発生しました", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Finally reloads the field list even after an error, so the list shows whichever
			' fields were actually created.
			If Conn IsNot Nothing Then Conn.Close()
			getFldList
		End Try
		
	End Sub
	
	Private Sub Command_Ok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Ok.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' Validates the file, table, field name and type, then maps FldType's Japanese label to a Jet
	''' SQL type: autonumber becomes Counter(1), text becomes TEXT(n), memo becomes TEXT with no
	''' length, number becomes LONG, date/time becomes DATETIME, currency becomes CURRENCY and
	''' Yes/No becomes BIT.
	''' </summary>
	Private Sub addField_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles addField.Click
		Dim strAccFile As String
		Dim strAccTable As String
		Dim strAccFld As String = ""
		Dim strAccFldType As String
		Dim strAccFldSize As String
		Dim strAddCMD As String
		Dim cmdSQL As String = ""
		Dim Conn As System.Data.OleDb.OleDbConnection
		Dim Comm As System.Data.OleDb.OleDbCommand
		
		
		'ファイル名が指定されているかチェック_
		If Trim(AccessFile.Text)<>"" Then
			strAccFile = AccessFile.Text
		Else
			MessageBox.show("ファイル名を指定してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'テーブル名が指定されているかチェック_
		If Trim(AccessTable.Text)<>"" Then
			strAccTable = AccessTable.Text
		Else
			MessageBox.show("テーブル名が指定されていません", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'追加するフィールド名指定チェック_
		If Trim(FldName.Text)<>"" Then
			strAccFld = FldName.Text
		Else 
			MessageBox.show("追加するフィールド名が指定されていません", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'addfldtypeおよびsizeチェック_
		If Trim(FldType.Text)<>"" Then
			strAccFldType = FldType.Text
		Else
			MessageBox.show("フィールドのデータ型を指定してください", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'アクセス接続文字列作成(Access2007～用)_
		cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
		Conn = New System.Data.OleDb.OleDbConnection(cmdSQL)
		
		Try
			Conn.Open()
			
			' A label outside this list falls to Case Else and adds nothing, yet the zero-length
			' update and the list refresh still run.
			Select Case FldType.Text
				Case "オートナンバー"
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " Counter(1)"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "テキスト型"
					If Trim(FldSize.Text)<>"" Then
						' With Option Strict Off the text is converted to Double for both
						' comparisons, and And evaluates both sides. "10" passes, while "0" and
						' "300" are rejected. Non-numeric text such as "abc" throws, and the Catch
						' shows the add-field error. Exit Sub inside the Try still runs Finally,
						' so the connection closes and the field list reloads.
						If FldSize.Text > 0 And FldSize.Text <= 255 Then
							' The Short conversion rounds a fraction (12.7 gives 13), but
							' FldSize_Leave normally floors the value before this point.
							strAccFldSize = CType(FldSize.Text, Short)
						Else
							MessageBox.show("テキスト型のフィールドサイズは、0～255までの数字を入力してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
							FldSize.Text = ""
							FldSize.Focus
							Exit Sub
						End If
					Else
						MessageBox.show("テキスト型のフィールドはサイズを数値で指定してください", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
						FldSize.Focus
						Exit Sub
					End If
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " TEXT(" & strAccFldSize & ")"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "メモ型"
					' TEXT with no length is the form used here for the memo type, unlike the
					' sized TEXT(n) of the text case.
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " TEXT"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "数値型"
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " LONG"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "日付/時刻型"
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " DATETIME"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "通貨型"
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " CURRENCY"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case "Yes/No型"
					strAddCMD = "ALTER TABLE " & QuoteName(strAccTable) & " ADD " & QuoteName(strAccFld) & " BIT"
					Comm = New System.Data.OleDb.OleDbCommand(strAddCMD, Conn)
					Comm.ExecuteNonQuery()
					Comm.Dispose()
					
				Case Else
			End Select
			
			AccessDBNullUpdate(strAccFile, strAccTable)
			
		Catch exc As Exception
			MessageBox.show("フィールド追加の際にエラーが発生しました", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Conn IsNot Nothing Then Conn.Close()
			getFldList
		End Try
		
	End Sub
	
	''' <summary>
	''' Fills AccessTable with table names read from the OLE DB schema rowset. The fourth
	''' restriction, "TABLE", limits the rows to ordinary tables. Items are cleared only after the
	''' schema query succeeds, so on failure the previous names remain.
	''' </summary>
	Private Sub getTableList()
		Dim strAccFile As String
		
		Dim cmdSQL As String = ""
		
		strAccFile = AccessFile.Text
		
		Dim Conn As New System.Data.OleDb.OleDbConnection
		
		Try
			cmdSQL = ""
			
			'ACCESS2007以降で作成したファイルにせつぞくする場合
			cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
			
			
			Conn.ConnectionString = cmdSQL
			Conn.Open()
			
			'テーブル一覧の取得
			'（注意）SchemaGuid.TablesにてTABLE（通常のテーブル）だけでなく、SYSTEM TABLEも含まれてます。
			Dim dt As DataTable = Conn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables,
			                      New Object() {Nothing, Nothing, Nothing, "TABLE"})
			Conn.Close()
			AccessTable.Items.Clear
			For Each dRow As DataRow In dt.Rows
				' Index 2 of a Tables schema row is the TABLE_NAME column.
				AccessTable.Items.Add(dRow(2))
			Next
			
		Catch exc As Exception
			    MessageBox.show("テーブル名一覧取得時にエラーが発生しました" & Chr(13) & Chr(10) & "原因としてお使いのパソコンに" & "'Microsoft.ACE.OLEDB.12.0' プロバイダーがインストールされていない可能性があります。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Conn IsNot Nothing Then Conn.Close()
		End Try
		
	End Sub
	
	Private Sub delField_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles delField.Click
		Dim strAccFile As String
		Dim strAccTable As String
		Dim strAccFld As String
		Dim cmdSQL As String = ""
		Dim Conn As System.Data.OleDb.OleDbConnection
		Dim Comm As System.Data.OleDb.OleDbCommand
		
		
		'ファイル名が指定されているかチェック_
		If Trim(AccessFile.Text)<>"" Then
			strAccFile = AccessFile.Text
		Else
			MessageBox.show("ファイル名を指定してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'テーブル名が指定されているかチェック_
		If Trim(AccessTable.Text)<>"" Then
			strAccTable = AccessTable.Text
		Else
			MessageBox.show("Table名が指定されていません", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'削除するフィールド名指定チェック_
		If FldList.Text<>DBNull.Value.ToString Then
			strAccFld = FldList.Text
		Else
			MessageBox.show("削除するフィールド名を選択してください", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'アクセス接続文字列作成(Access2007～用)_
		cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
		Conn = New System.Data.OleDb.OleDbConnection(cmdSQL)
		
		Try
			Conn.Open()
			' The field name comes from FldList's text, so a name typed there rather than picked
			' is dropped as given. Finally reloads the list either way.
			cmdSQL = "ALTER TABLE " & QuoteName(strAccTable) & " DROP " & QuoteName(strAccFld)
			Comm = New System.Data.OleDb.OleDbCommand(cmdSQL, Conn)
			Comm.ExecuteNonQuery()
			Comm.Dispose()
			
		Catch exc As Exception
			MessageBox.show("フィールド削除時にエラーが発生しました" & Chr(13) & Chr(10) & "原因としてお使いのパソコンに" & "'Microsoft.ACE.OLEDB.12.0' プロバイダーがインストールされていない可能性があります。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Conn IsNot Nothing Then Conn.Close()
			getFldList
		End Try
		
	End Sub
	
	''' <summary>
	''' Reads column names by filling a DataSet with SELECT * on the table. The adapter opens and
	''' closes the connection itself, and it also loads every row. An empty table still yields its
	''' columns. Errors are swallowed, and Clear runs only after Fill succeeds, so an unknown or
	''' partly typed table name leaves the previous list in place.
	''' </summary>
	Private Sub getFldList()
		Dim strAccFile As String
		Dim strAccTable As String
		
		Dim cmdSQL As String = ""
		Dim indx As Integer
		
		strAccFile = AccessFile.Text
		strAccTable = AccessTable.Text
		
		Dim Conn As New System.Data.OleDb.OleDbConnection
		Dim Comm As New System.Data.OleDb.OleDbCommand
		Dim rowSet As New DataSet("GETDBFLD")
		
		Dim rowTable As DataTable
		
		Try
			cmdSQL = ""
			
			'ACCESS2007以降で作成したファイルにせつぞくする場合
			cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
			
			
			Conn.ConnectionString = cmdSQL
			cmdSQL = "SELECT * FROM " & QuoteName(strAccTable)
			Dim DA As New System.Data.OleDb.OleDbDataAdapter(cmdSQL, Conn)
			DA.Fill(rowSet, "TAccessTable")
			rowTable = rowSet.Tables("TAccessTable")
			
			FldList.Items.Clear()
			For indx = 0 To rowTable.Columns.Count - 1
				FldList.Items.Add(rowTable.Columns(indx).ColumnName)
			Next 
			
		Catch exc As Exception
			
		Finally
			If Conn IsNot Nothing Then Conn.Close()
		End Try
		
	End Sub
	
	''' <summary>
	''' Clears every input and list on close, so no file, table or field choice carries over if this
	''' instance is shown again.
	''' </summary>
	Private Sub FAccessFile_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		AccessFile.Text = ""
		AccessTable.Items.Clear()
		AccessTable.Text = ""
		FldSize.Text = ""
		FldType.Text = ""
		FldName.Text = ""
		FldList.Items.Clear()
	End Sub
	
	Private Sub OpenFileDialog_OpenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileDialog_OpenButton.Click
		
		'新しいインスタンスを生成する（デザイナで追加していれば必要なし）
		Dim ofd As New OpenFileDialog()
		
		'[ファイルの種類]に表示される選択肢を指定する
		ofd.Title = "データファイル選択"
		ofd.FileName = ""
		ofd.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access ﾃﾞｰﾀﾍﾞｰｽ (*.accd*)|*.accd*"
		' FilterIndex is 1-based, so 2 preselects the Access filter, whose *.accd* pattern matches
		' .accdb and similar extensions. Picking a file loads its tables at once.
		ofd.FilterIndex = 2
		ofd.RestoreDirectory = True
		
		
		'ファイル名を選択させる
		If ofd.ShowDialog() = DialogResult.OK Then
			AccessFile.Text = ofd.FileName
			getTableList()
		End If
		
		'後始末
		ofd.Dispose()
		
	End Sub
	
	''' <summary>
	''' The size box is shown only for the text type, matching addField, which reads FldSize only in
	''' that case.
	''' </summary>
	Private Sub FldType_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FldType.TextChanged
		If FldType.Text = "テキスト型" Then
			FldSize.Visible = True
			FldSizeLabel.Visible = True
		Else
			FldSize.Visible = False
			FldSizeLabel.Visible = False
		End If
	End Sub
	
	''' <summary>
	''' Fires for picked and typed text alike, so each keystroke triggers a reload. Partial names
	''' fail quietly inside getFldList.
	''' </summary>
	Private Sub AccessTable_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccessTable.TextChanged
		getFldList()
	End Sub
	
	''' <summary>
	''' Opens an ADOX catalog on the file and, for every column of the table whose type is
	''' adVarWChar (text) or adLongVarWChar (memo), sets the Jet "Allow Zero Length" property to
	''' True. This covers all text columns of the table, not only the ones just added. It is called
	''' after both field-adding handlers.
	''' </summary>
	Private Sub AccessDBNullUpdate(ByVal strAccFile As String, ByVal strAccTable As String)
		Dim cmdSQL As String
		Dim cata As ADOX.Catalog
		Dim col As New ADOX.Column
		
		If Trim(strAccFile) = "" Then
			MessageBox.show("ファイル名を指定してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		If Trim(strAccTable) = "" Then
			MessageBox.show("テーブル名が指定されていません", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		Try
			cmdSQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strAccFile & ";"
			cata = New ADOX.Catalog
			cata.let_ActiveConnection(cmdSQL)
			For Each col In cata.Tables(strAccTable).Columns
				If col.Type = ADOX.DataTypeEnum.adVarWChar Or col.Type = ADOX.DataTypeEnum.adLongVarWChar Then
					' Looks the column up again by name in the catalog's table before setting the
					' provider property.
					col = cata.Tables(strAccTable).Columns(col.Name)
					col.Properties("Jet OLEDB:Allow Zero Length").Value = True
				End If
			Next
			
		Catch exc As Exception
			MessageBox.show("空文字列の許可時にエラーが発生しました", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Closes the ADO connection held by the catalog, so the database file is not left open
			' after returning.
			If cata IsNot Nothing AndAlso cata.ActiveConnection IsNot Nothing Then cata.ActiveConnection.Close()
			cata = Nothing
			col = Nothing
		End Try
		
	End Sub
	
	''' <summary>
	''' Normalises the size when the box loses focus. Non-numeric, non-blank text becomes 0 with a
	''' message, a negative value becomes 0, and any other number is floored. For example "12.7"
	''' becomes "12", "-3" becomes "0" and "abc" becomes "0", while blank text stays blank. A
	''' resulting 0 is still rejected by addField's greater-than-zero check.
	''' </summary>
	Private Sub FldSize_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FldSize.Leave
		' フィールドサイズの値を取得する_
		If ClassValidation.IsNumeric(Me.FldSize.Text) = True Then
			
			'数値に変換してから数値型であれば入力可能な0以上の数値かをチェック_
			If CDbl(Me.FldSize.Text) < 0 Then
				MessageBox.show("0以上の数値を入力してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Me.FldSize.Text = 0
			Else
				'入力値が整数になっているか確認小数点があれば整数に丸める_
				Dim dblSize As Double = CDbl(Me.FldSize.Text)
				' The value is non-negative here, so Floor simply drops the fraction: 12.7 gives
				' 12.
				Dim lngSize As Double = Math.Floor(dblSize)
				Me.FldSize.Text = lngSize
			End If
			
		Else
			'数値ではない場合、空でなければ0にセット_
			If FldSize.Text <> "" Then
				MessageBox.show("数値を入力してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Me.FldSize.Text = 0
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Creates a table named by AccessTable's text, with no column list, then closes the
	''' connection, reloads the table list and confirms. On failure the Catch closes the connection
	''' and reports the error.
	''' </summary>
	Private Sub AddTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTable.Click
		
		Dim connStr As String
		Dim Conn As System.Data.OleDb.OleDbConnection
		Dim Comm As System.Data.OleDb.OleDbCommand
		
		connStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & AccessFile.Text & ";" & ";" & "Jet OLEDB:Engine Type=6;"
		
		Conn = New System.Data.OleDb.OleDbConnection(connStr)
		
		Try
			Conn.Open()
			Comm = New System.Data.OleDb.OleDbCommand("CREATE TABLE " & QuoteName(AccessTable.Text), Conn)
			Comm.ExecuteNonQuery()
			Conn.Close()
			getTableList
			MessageBox.show("テーブルを作成しました。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As Exception
			Conn.Close()
			MessageBox.show("テーブル作成でエラーが発生しました", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub
	
	''' <summary>
	''' Drops the named table together with all its rows, reloads the table list, and closes the
	''' connection on both the success and the error path.
	''' </summary>
	Private Sub DelTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelTable.Click
		Dim connStr As String
		Dim Conn As System.Data.OleDb.OleDbConnection
		Dim Comm As System.Data.OleDb.OleDbCommand
		
		connStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & AccessFile.Text & ";" & ";" & "Jet OLEDB:Engine Type=6;"
		
		Conn = New System.Data.OleDb.OleDbConnection(connStr)
		
		Try
			Conn.Open()
			Comm = New System.Data.OleDb.OleDbCommand("DROP TABLE " & QuoteName(AccessTable.Text), Conn)
			Comm.ExecuteNonQuery()
			Conn.Close()
			getTableList
			MessageBox.show("テーブルを削除しました。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As Exception
			Conn.Close()
			MessageBox.show("テーブル削除でエラーが発生しました", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

    ''' <summary>
    ''' TextUpdate fires only when the user types into the combo's edit box, not when an item is
    ''' picked. Wiping the text here keeps FldType limited to list items, so addField's Select Case
    ''' sees only known labels.
    ''' </summary>
    Private Sub FldType_TextUpdate(sender As Object, e As EventArgs) Handles FldType.TextUpdate
        FldType.Text = ""
    End Sub

	''' <summary>
	''' Wraps a table or field name in brackets for every SQL statement in this form. Every "]" is
	''' removed first because one inside the name would end the bracketed name early, so "Sales]X"
	''' becomes "[SalesX]".
	''' </summary>
	Private Function QuoteName(ByVal strName As String) As String
		'テーブル名・フィールド名を角かっこで囲む_
		Return "[" & Replace(strName, "]", "") & "]"
	End Function
End Class
