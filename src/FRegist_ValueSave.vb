' Checks the registration form's required inputs before saving, and fills the table-name dropdown
' from the database the form points at. TextCheck applies each rule in a fixed order. It counts
' every gap in the class field NotDataCnt and remembers only the last failing control, which it
' uses for the message and for focus. Opening the table dropdown picks a listing routine by the
' dbFileType code and clears the field-name boxes that depend on the table. It then replaces the
' combo items with names read through a connection built by setDefConnectionString, and each
' routine closes that connection in Finally.
Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Returns 0 when every applicable required input is filled and 1 otherwise. Which inputs are
	''' required depends on ReceiveMode, dbFileType, the Subject options, ContentTypeCheck,
	''' RcvMethod and the two sub-table check boxes. Only one message is shown per call, however
	''' many inputs are empty.
	''' </summary>
	Private Function TextCheck() As Short
		Dim chkErrText As String
		' Declared as Object, so the later .name and .Focus() calls are late-bound. It stays
		' Nothing only when no check fails, and it is read only when NotDataCnt is above zero.
		Dim chkErrControl As Object = Nothing
        Dim chkSettingType As Byte = 0
		
		' NotDataCnt is a class field, not a local, so it must be reset here or counts from
		' earlier calls would make a valid form fail.
		NotDataCnt = 0 
        chkErrText = "" 
		Try
            If SettingName.Text.Trim = "" Then
                chkErrControl = SettingName
                chkErrText = "設定名" 
                NotDataCnt = NotDataCnt + 1
            End If 
            '件名（手動選択）
            If Option3.Checked Or Option4.Checked Then
                If subject.Text.Trim() = "" Then
                    chkErrControl = subject 
                    chkErrText = "件名（Subject）" 
                    NotDataCnt = NotDataCnt + 1
                End If 
            End If
            '各種入力項目の必須チェック
            Select Case ReceiveMode.Text
                Case "1" 
                    If MarkList.Text.Trim = "" Then
                        chkErrControl = MarkList
                        chkErrText = "区切り記号" 
                        NotDataCnt = NotDataCnt + 1
                    End If 
					
                Case "2" 
                    If ExcelFileName.Text.Trim() = "" Then
                        ' An empty ExcelFileName is reported against subCsvEdit, so the message
                        ' and focus go to that control rather than to the text box that was
                        ' checked.
                        chkErrControl = subCsvEdit 
                        chkErrText = "データベースタグ:定義ファイル名" 
                        NotDataCnt = NotDataCnt + 1
                    End If   
                Case "3" 
                    If MessageFld.Text.Trim() = "" Then
                        chkErrControl = MessageFld
                        chkErrText = "本文出力フィールド名" 
                        NotDataCnt = NotDataCnt + 1
                    End If   
                Case "4" 
                    If CollateTypeList.Text.Trim = "" Then
                        chkErrControl = CollateTypeList
                        chkErrText = "照合方法" 
                        NotDataCnt = NotDataCnt + 1
                    End If 
                    If CollateFld.Text.Trim = "" Then
                        chkErrControl = CollateFld
                        chkErrText = "照合対象フィールド名" 
                        NotDataCnt = NotDataCnt + 1
                    End If 
					
                    If MarkFld.Text.Trim = "" Then
                        chkErrControl = MarkFld
                        chkErrText = "照合結果反映フィールド名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
            End Select
            'データベースの種類にかかわらず必須のもの
            If dbFileType.Text.Trim = "" Then
                chkErrControl = dbFileType
                chkErrText = "データベースの種類" 
                NotDataCnt = NotDataCnt + 1
            End If 
            ' Codes 0, 1, 10 and 11 are file-based and need a file and a table. Codes 20 and 21
            ' need a server and a database. Codes 30, 40 and 50 need only defServerName, with the
            ' label varying by type.
            Select Case dbFileType.Text
                Case "0", "1", "10", "11"
                    'Access・SQLite・Ex-Access・Excel(.xlsx)
                    If defTableName.Text.Trim = "" Then
                        chkErrControl = defTableName
                        chkErrText = "テーブル名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                    If defFileName.Text.Trim = "" Then
                        chkErrControl = defFileName
                        chkErrText = "データベースファイル名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "20", "21"
                    'SQLServer・MySQL
                    If defServerName.Text.Trim = "" Then
                        chkErrControl = defServerName
                        chkErrText = "サーバー名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                    If defDatabaseName.Text.Trim = "" Then
                        chkErrControl = defDatabaseName
                        chkErrText = "データベース名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "30"
                    'Oracle
                    If defServerName.Text.Trim = "" Then
                        chkErrControl = defServerName
                        chkErrText = "サーバー名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "40" 
                    'Excel(.xls)
                    If defServerName.Text.Trim = "" Then
                        chkErrControl = defServerName
                        chkErrText = "データソース名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "50" 
                    'PostgreSQL
                    If defServerName.Text.Trim = "" Then
                        chkErrControl = defServerName
                        chkErrText = "データソース名" 
                        NotDataCnt = NotDataCnt + 1
                    End If
            End Select
            'Content-Typeが無い場合の文字コード
            If ContentTypeCheck.CheckState = CheckState.Checked Then
                If Charset.Text.Trim() = "" Then
                    chkErrControl = Charset 
                    chkErrText = "Content-Typeが無い場合の文字コード" 
                    NotDataCnt = NotDataCnt + 1
                End If
            End If
            'Subjectの認識方法
            If Option3.Checked = False And Option4.Checked = False And Option5.Checked = False Then
                chkErrControl = Option3
                chkErrText = "Subjectの認識方法"
                NotDataCnt = NotDataCnt + 1
            End If
            'IMAP or POP3による取り込み
            If RcvMethod.Text = 0 Then
                If POP3Port.Text.Trim = "" Then
                    chkErrControl = POP3Port
                    chkErrText = "POP3ポート番号"
                    NotDataCnt = NotDataCnt + 1
                Else
                    chkSettingType = chkSettingType + 1
                End If
                If POP3PassWord.Text.Trim = "" Then
                    chkErrControl = POP3PassWord
                    chkErrText = "パスワード"
                    NotDataCnt = NotDataCnt + 1
                End If
                If POP3Account.Text.Trim = "" Then
                    chkErrControl = POP3Account
                    chkErrText = "アカウント"
                    NotDataCnt = NotDataCnt + 1
                End If
                If POP3Server.Text.Trim = "" Then
                    chkErrControl = POP3Server
                    chkErrText = "POP3サーバー名"
                    NotDataCnt = NotDataCnt + 1
                End If
            Else
                If FileFolder.Text.Trim = "" Then
                    chkErrControl = FileFolder
                    chkErrText = "コンバートフォルダ"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            'サブテーブル1入力チェック
            If subTableFlag.CheckState = CheckState.Checked Then
                If mainLinkName.Text.Trim() = "" Then
                    chkErrControl = mainLinkName
                    chkErrText = "サブテーブル1テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subLinkName.Text.Trim() = "" Then
                    chkErrControl = subLinkName
                    chkErrText = "サブテーブル1テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subTableName.Text.Trim() = "" Then
                    chkErrControl = subTableName
                    chkErrText = "サブテーブル1テーブル名"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subExcelFileName.Text.Trim() = "" Then
                    chkErrControl = subExcelFileName
                    chkErrText = "サブテーブル1定義ファイル名"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            'サブテーブル2入力チェック
            If subTableFlag2.CheckState = CheckState.Checked Then
                If subTable1LinkName.Text.Trim() = "" Then
                    chkErrControl = subTable1LinkName
                    chkErrText = "サブテーブル2テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subTable2LinkName.Text.Trim() = "" Then
                    chkErrControl = subTable2LinkName
                    chkErrText = "サブテーブル2テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subTableName2.Text.Trim() = "" Then
                    chkErrControl = subTableName2
                    chkErrText = "サブテーブル2テーブル名"
                    NotDataCnt = NotDataCnt + 1
                End If
                If subExcelFileName2.Text.Trim() = "" Then
                    chkErrControl = subExcelFileName2
                    chkErrText = "サブテーブル2定義ファイル名"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If
            ' Because each failure overwrites chkErrControl and chkErrText, the last failure in
            ' check order wins. For example, if both SettingName and POP3Server are empty,
            ' NotDataCnt is 2, and the message and focus name POP3サーバー名.
            If NotDataCnt > 0 Then
                Select Case chkErrControl.name
                    ' The control's name picks the wording: 入力 for typed fields, 選択 for chosen
                    ' ones, and the combined 入力(選択) for any name in neither list, such as
                    ' POP3Server, Charset or FileFolder.
                    Case "SettingName", "subject", "defFileName", "defServerName", "defDatabaseName", "defServerName", "POP3Port", "strPop3Password", "Email", "server"
                        MessageBox.Show("「" & chkErrText & "」を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case "MarkList", "subCsvEdit", "MessageFld", "CollateTypeList", "CollateFld", "MarkFld", "dbFileType", "defTableName", "Option3", "mainLinkName", "subLinkName", "subTableName", "subExcelFileName", "subTable1LinkName", "subTable2LinkName", "subTableName2", "subExcelFileName2"
                        MessageBox.Show("「" & chkErrText & "」を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                        MessageBox.Show("「" & chkErrText & "」を入力(選択)してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
                ' Focus moves the user straight to the last-found empty input so it can be
                ' corrected.
                chkErrControl.Focus()
                TextCheck = 1 
            Else
                TextCheck = 0 
            End If
			
		Catch ex As Exception
			' Any exception counts as a failed check. No message is shown and focus is not moved,
			' so the caller sees only the return value.
			TextCheck = 1 
		End Try
	End Function

	''' <summary>
	''' Choosing another table makes the collate and mark field names stale, so they are emptied.
	''' MessageFld is left as it is here.
	''' </summary>
	Private Sub defTableName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles defTableName.SelectedIndexChanged
        CollateFld.Text = "" 
        MarkFld.Text = "" 
    End Sub
    '==============================================================================================
    '処 理 名：defTableName_DropDown
    '機能説明：キー設定タイプのコンボボックスがドロップダウンされる前に発生
    '内    容：選択された値により、テーブル名を取得して表示する
    '==============================================================================================
    Private Sub defTableName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles defTableName.DropDown

        ' The listing routine is chosen by the dbFileType code. An unlisted or empty code does
        ' nothing, and the dropdown opens with whatever items it already had.
        Select Case dbFileType.Text
            Case "0", "1"
                'Access・SQLite
                If Len(Trim(defFileName.Text)) > 0 Then
                    ' The field-name boxes are cleared before the list is fetched, so they are
                    ' emptied even if the fetch then fails.
                    Call clearTableText()
                    Call getTableName(defTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
            Case "10", "11"
                'Excel
                If Len(Trim(defFileName.Text)) > 0 Then
                    Call clearTableText()
                    Call getTableNameEXL(defTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
            Case "20", "21"
                'SQLServer・MySQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    Call clearTableText()
                    Call getTableName(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Case "30"
                'Oracle
                If Len(Trim(defServerName.Text)) > 0 Then
                    Call clearTableText()
                    Call getTableNameORA(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Case "40" 
                'Excel(.xls)
                If Len(Trim(defServerName.Text)) > 0 Then
                    Call clearTableText()
                    ' Code 40 lists tables through the ODBC routine, which runs "show tables" on
                    ' the server named in defServerName.
                    Call getTableNameMySQL(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Case "50"
                'PostgreSQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    Call clearTableText()
                    Call getTableNamePostgre(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
        End Select
    End Sub
    '==============================================================================================
    '処 理 名：clearTableText
    '機能説明：テーブル名が変更された場合、設定されているフィールド名をクリアする処理
    '内    容：テーブル名が変更された場合、設定されているフィールド名をクリアする
    '==============================================================================================
    Private Sub clearTableText()

        Try
            ' These three boxes hold field names that belong to the current table and are not
            ' valid for another. Any exception while clearing is ignored.
            MessageFld.Text = "" 
            CollateFld.Text = "" 
            MarkFld.Text = "" 

        Catch ex As Exception

        End Try
    End Sub
    '==============================================================================================
    '処 理 名：getTableName
    '機能説明：テーブル名一覧を取得して表示する処理
    '内    容：テーブル名一覧を取得する
    '==============================================================================================
    Private Sub getTableName(ByVal TargetComboBox As ComboBox)
        ' Used for codes 0, 1, 20 and 21. It lists tables through OLE DB schema information
        ' instead of a query, so the same code serves every provider the connection string can
        ' name.
        Dim MyDcn As New OleDb.OleDbConnection
        Dim MyTable As DataTable
        Dim Myrow As DataRow

        Try
            'DBに接続
            MyDcn.ConnectionString = setDefConnectionString() 
            MyDcn.Open()
            'スキーマテーブルを取得
            MyTable = MyDcn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})   
            ' The schema DataTable is disconnected, so the connection can be closed before the
            ' rows are read.
            MyDcn.Close()

            ' The old items are cleared only after the schema has been fetched. On an error the
            ' previous list stays in place.
            TargetComboBox.Items.Clear() 
            'テーブル名一覧表を作成
            For Each Myrow In MyTable.Rows
                ' Column index 2 of the Tables schema rowset is TABLE_NAME.
                TargetComboBox.Items.Add(Myrow.Item(2))
            Next
        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not MyDcn Is Nothing Then
                ' Close also runs after the early close above. Closing an already closed
                ' connection is allowed, so both paths end with the connection released.
                MyDcn.Close() 'データベースの開放
            End If
        End Try
    End Sub
    '==============================================================================================
    '処 理 名：getTableNameEXL
    '機能説明：テーブル名一覧を取得して表示する処理
    '内    容：テーブル名一覧を取得する(エクセルのワークシート名はシート名+"$")
    '==============================================================================================
    Private Sub getTableNameEXL(ByVal TargetComboBox As ComboBox)
        ' Works like getTableName, but keeps only sheet entries and strips their suffix before
        ' adding them.
        Dim MyDcn As New OleDb.OleDbConnection
        Dim MyTable As DataTable
        Dim Myrow As DataRow
        Dim strSheetName As String
        Dim lngSheetNameLen As Integer
        Try
            'DBに接続
            MyDcn.ConnectionString = setDefConnectionString() 
            MyDcn.Open()
            'スキーマテーブルを取得
            MyTable = MyDcn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})   
            MyDcn.Close()

            TargetComboBox.Items.Clear()
            'テーブル名一覧表を作成
            For Each Myrow In MyTable.Rows
                ' OLE DB reports Excel sheets as the sheet name followed by "$", so "Sheet1$"
                ' becomes "Sheet1". A table name with no "$", such as a named range, is not a sheet
                ' and is left out.
                lngSheetNameLen = Myrow.Item(2).IndexOf(Chr(36)) 
                If lngSheetNameLen < 0 Then Continue For

                strSheetName = Myrow.Item(2).Substring(0, lngSheetNameLen)
                TargetComboBox.Items.Add(strSheetName) 
            Next
        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not MyDcn Is Nothing Then
                MyDcn.Close() 'データベースの開放
            End If
        End Try
    End Sub
    '==============================================================================================
    '処 理 名：getTableNameORA
    '機能説明：テーブル名一覧を取得して表示する処理
    '内    容：テーブル名一覧を取得する
    '==============================================================================================
    Private Sub getTableNameORA(ByVal TargetComboBox As ComboBox)
        ' Used for code 30. It reads names with a query, because the dropdown should show only the
        ' tables owned by the connected user.
        Dim MyDcn As New OleDb.OleDbConnection

        Try
            'DBに接続
            MyDcn.ConnectionString = setDefConnectionString() 
            MyDcn.Open()

            'データリーダーオブジェクト
            Dim DReader As OleDb.OleDbDataReader
            'コマンドオブジェクト
            Dim Dcmd As New OleDb.OleDbCommand

            'コマンドオブジェクトの設定
            Dcmd.Connection = MyDcn
            ' USER_TABLES holds the tables owned by the user the connection string logs in as, one
            ' name per row.
            Dcmd.CommandText = "SELECT TABLE_NAME FROM USER_TABLES"

            DReader = Dcmd.ExecuteReader()
            Dim strTableName As String

            TargetComboBox.Items.Clear() 
            'テーブル名一覧表を作成
            While DReader.Read()
                strTableName = DReader.Item("TABLE_NAME").ToString()
                TargetComboBox.Items.Add(strTableName) 
            End While
            ' The reader is closed before Finally closes the connection.
            DReader.Close()

        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not MyDcn Is Nothing Then
                MyDcn.Close() 'データベースの開放
            End If
        End Try
    End Sub
    '==============================================================================================
    '処 理 名：getTableNameMySQL
    '機能説明：テーブル名一覧を取得して表示する処理
    '内    容：テーブル名一覧を取得する
    '==============================================================================================
    Private Sub getTableNameMySQL(ByVal TargetComboBox As ComboBox)
        ' Uses ODBC rather than OLE DB, so setDefConnectionString must return an ODBC-style string
        ' for this dbFileType.
        Dim MyDcn As New Odbc.OdbcConnection

        Try
            'DBに接続
            MyDcn.ConnectionString = setDefConnectionString()

            MyDcn.Open()
            'データリーダーオブジェクト
            Dim DReader As Odbc.OdbcDataReader
            'コマンドオブジェクト
            Dim Dcmd As New Odbc.OdbcCommand

            'コマンドオブジェクトの設定
            Dcmd.Connection = MyDcn
            ' "show tables" returns a single column whose header includes the database name, so
            ' the column is read by position rather than by name.
            Dcmd.CommandText = "show tables"

            DReader = Dcmd.ExecuteReader()

            Dim strTableName As String
            TargetComboBox.Items.Clear() 
            'テーブル名一覧表を作成

            While DReader.Read()
                strTableName = DReader.Item(0).ToString()

                TargetComboBox.Items.Add(strTableName) 
            End While
            DReader.Close()

        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not MyDcn Is Nothing Then
                MyDcn.Close() 'データベースの開放
            End If
        End Try
    End Sub
End Class
