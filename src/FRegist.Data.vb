' Moves mail settings between this form's controls and the ConnectRule table of an OLE DB
' database. FormDataClear resets the controls to blank defaults. DataAddition builds one new
' ConnectRule row from the controls and inserts it. DataChange loads the row whose SettingName
' equals TargetSetting and overwrites its columns from the same controls. Both write paths pass
' passwords through Cryptogram.Encrypt using the shared CryptFlag and CryptPasswd values, and on
' failure they show a message box and return -1; ID_TextChanged keeps accountNo in step with the
' ID box.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Puts the entry controls back to an empty state before a new setting is typed in. Text boxes
	''' become empty strings, check boxes Unchecked and lists lose their selection; POP3Port alone
	''' gets a value, 110. RcvMethod, ReceiveMode, MarkType, dbFileType, CollateType and the
	''' outgoing-mail controls are not touched here, so they keep whatever they held.
	''' </summary>
	Private Sub FormDataClear()

		' Any exception stops the reset at the failing control and is swallowed, so the controls
		' after it can keep their old values with no sign of it.
		Try
			Validity.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ SettingName.Text には既定値がありません。'"'に割り当てられました。 ア
			SettingName.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subject.Text には既定値がありません。'"'に割り当てられました。 ア
			subject.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ POP3Server.Text には既定値がありません。'"'に割り当てられました。 ア
			POP3Server.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ POP3Account.Text には既定値がありません。'"'に割り当てられました。 ア
			POP3Account.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ POP3PassWord.Text には既定値がありません。'"'に割り当てられました。 ア
			POP3PassWord.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ POP3Port.Text には既定値がありません。'"110"に割り当てられました。 ア
			POP3Port.Text = "110"
			SSLCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
			ApopCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ FileFolder.Text には既定値がありません。'"'に割り当てられました。 ア
			FileFolder.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subMode.Text には既定値がありません。'"'に割り当てられました。 ア
			subMode.Text = ""
			MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked
			NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Unchecked
			ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ Charset.Text には既定値がありません。'"'に割り当てられました。 ア
			Charset.Text = ""
			HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Unchecked
			CollateTypeList.SelectedIndex = -1
			MarkList.SelectedIndex = -1
			RM2Option.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ DatabaseType.Text には既定値がありません。'"'に割り当てられました。 ア
			DatabaseType.Text = ""
			' Combo boxes get both steps: the Text is emptied and SelectedIndex set to -1, so
			' neither a typed value nor a chosen item survives.
			DatabaseType.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ defFileName.Text には既定値がありません。'"'に割り当てられました。 ア
			defFileName.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ defServerName.Text には既定値がありません。'"'に割り当てられました。 ア
			defServerName.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ defDatabaseName.Text には既定値がありません。'"'に割り当てられました。 ア
			defDatabaseName.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ dbUserID.Text には既定値がありません。'"'に割り当てられました。 ア
			dbUserID.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ dbPasswd.Text には既定値がありません。'"'に割り当てられました。 ア
			dbPasswd.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ defTableName.Text には既定値がありません。'"'に割り当てられました。 ア
			defTableName.Text = ""
			defTableName.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ ExcelFileName.Text には既定値がありません。'"'に割り当てられました。 ア
			ExcelFileName.Text = ""
			' The field-choice lists are only deselected; SelectedIndex -1 leaves their items
			' loaded for the next pick.
			MessageFld.SelectedIndex = -1
			CollateFld.SelectedIndex = -1
			MarkFld.SelectedIndex = -1
			subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subTableName.Text には既定値がありません。'"'に割り当てられました。 ア
			subTableName.Text = ""
			subTableName.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subExcelFileName.Text には既定値がありません。'"'に割り当てられました。 ア
			subExcelFileName.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subLinkName.Text には既定値がありません。'"'に割り当てられました。 ア
			subLinkName.Text = ""
			subLinkName.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ mainLinkName.Text には既定値がありません。'"'に割り当てられました。 ア
			mainLinkName.Text = ""
			mainLinkName.SelectedIndex = -1
			subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subTableName2.Text には既定値がありません。'"'に割り当てられました。 ア
			subTableName2.Text = ""
			subTableName2.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subExcelFileName2.Text には既定値がありません。'"'に割り当てられました。 ア
			subExcelFileName2.Text = ""
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subTable2LinkName.Text には既定値がありません。'"'に割り当てられました。 ア
			subTable2LinkName.Text = ""
			subTable2LinkName.SelectedIndex = -1
			'UPGRADE_ISSUE: テキスト ボックス プロパティ subTable1LinkName.Text には既定値がありません。'"'に割り当てられました。 ア
			subTable1LinkName.Text = ""
			subTable1LinkName.SelectedIndex = -1
			Charset.SelectedIndex = -1
			AttachSaveFolder.Text = ""
			AttachSaveField1.SelectedIndex = -1
			AttachSaveField2.SelectedIndex = -1
			AttachSaveField3.SelectedIndex = -1
			AttachSaveField4.SelectedIndex = -1
			AttachSaveField5.SelectedIndex = -1

		Catch ex As Exception

		End Try

	End Sub
	''' <summary>
	''' Saves the form through DataAddition for open modes 0, 1 and 2 alike; any other
	''' intFRegistOpenMode value saves nothing. The 0 or -1 result is dropped, so a caller learns of
	''' a failure only from the message box DataAddition shows.
	''' </summary>
	Private Sub SetRegistData()
		Try

			Select Case intFRegistOpenMode
				Case 0, 2
					DataAddition()
				Case 1
					DataAddition()
			End Select

		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Inserts one ConnectRule row built from the current control values and returns 0, or shows an
	''' error box and returns -1 if any step throws. Empty boxes map to fixed defaults rather than
	''' DBNull: most become empty strings, while ReceiveMethod, Separator, SubjectMode and
	''' CollateType get 0, TableMode and dbFileType get 1, Pop3Port gets 110 and SMTPPort gets 25.
	''' </summary>
	Public Function DataAddition() As Short

		' svCrypt carries each plaintext password into Cryptogram.Encrypt and is reused for all
		' three passwords.
		Dim svCrypt As String
		Dim row As DataRow
		Dim ds As New DataSet("RuleSet")
		Dim adapter As OleDb.OleDbDataAdapter
		Dim accessConnection As OleDb.OleDbConnection

		' The connection is created before Try so the Finally block can always reach it; Fill
		' opens and closes it by itself when it is closed.
		accessConnection = New OleDb.OleDbConnection(setDefNbitConnectionString)

		Try

			' Fill reads all ConnectRule rows into a table named TRegist; the new row takes that
			' table's schema, and the adapter's SELECT is what the command builder later turns
			' into an INSERT.
			adapter = New OleDb.OleDbDataAdapter("SELECT * FROM ConnectRule", accessConnection)
			'データを取得
			adapter.Fill(ds, "TRegist")

			'データを追加
			row = ds.Tables("TRegist").NewRow()

			'行を追加
			If Not String.IsNullOrEmpty(SettingName.Text) Then
				row("SettingName") = SettingName.Text
			Else
				row("SettingName") = ""
			End If

			If Not String.IsNullOrEmpty(subject.Text) Then
				row("MailSubject") = subject.Text
			Else
				row("MailSubject") = ""
			End If

			' vbTrue is -1 and Not -1 is 0, so with Option Strict Off the Boolean from
			' IsNullOrEmpty is compared with 0 and the test passes when it returns False, the same
			' as the Not IsNullOrEmpty form used elsewhere.
			If String.IsNullOrEmpty(RcvMethod.Text) = Not vbTrue Then
				row("ReceiveMethod") = RcvMethod.Text
			Else
				row("ReceiveMethod") = 0
			End If

			If Not String.IsNullOrEmpty(POP3Server.Text) Then
				row("Pop3Server") = POP3Server.Text
			Else
				row("Pop3Server") = ""
			End If

			If Not String.IsNullOrEmpty(POP3Account.Text) Then
				row("Pop3Account") = POP3Account.Text
			Else
				row("Pop3Account") = ""
			End If

			' The plain password never reaches the row: CryptFlag is set to "Pass", the text goes
			' to Cryptogram.Encrypt, and the stored value is read from the shared CryptPasswd
			' right after. The three steps must stay together in this order, because the dbPasswd
			' and SMTPPasswd branches below reuse the same CryptFlag and CryptPasswd.
			If Not String.IsNullOrEmpty(POP3PassWord.Text) Then
				CryptFlag = "Pass"
				svCrypt = POP3PassWord.Text
				Call Cryptogram.Encrypt(svCrypt)
				'暗号化した新しいidをConnectRuleのPOP3Passwordフィールドへ更新
				row("Pop3Password") = CryptPasswd
			Else
				row("Pop3Password") = ""
			End If

			If Not String.IsNullOrEmpty(FileFolder.Text) Then
				row("ConvertFolder") = FileFolder.Text
			Else
				row("ConvertFolder") = ""
			End If

			' CheckState is written as its enum value, so Unchecked stores 0, Checked 1 and
			' Indeterminate 2.
			row("Validity") = Validity.CheckState
			row("MailDelete") = MailDelete.CheckState

			If Not String.IsNullOrEmpty(ReceiveMode.Text) Then
				row("TableMode") = ReceiveMode.Text
			Else
				row("TableMode") = 1
			End If
			row("TeigiOption") = RM2Option.CheckState
			If Not String.IsNullOrEmpty(MarkType.Text) Then
				row("Separator") = MarkType.Text
			Else
				row("Separator") = 0
			End If

			If Not String.IsNullOrEmpty(defFileName.Text) Then
				row("FileName") = defFileName.Text
			Else
				row("FileName") = ""
			End If
			If Not String.IsNullOrEmpty(defTableName.Text) Then
				row("TableName") = defTableName.Text
			Else
				row("TableName") = ""
			End If
			If Not String.IsNullOrEmpty(ExcelFileName.Text) Then
				row("ExcelFileName") = ExcelFileName.Text
			Else
				row("ExcelFileName") = ""
			End If
			row("subTableFlag") = subTableFlag.CheckState
			If Not String.IsNullOrEmpty(subLinkName.Text) Then
				row("subLinkName") = subLinkName.Text
			Else
				row("subLinkName") = ""
			End If
			If Not String.IsNullOrEmpty(subExcelFileName.Text) Then
				row("subExcelFileName") = subExcelFileName.Text
			Else
				row("subExcelFileName") = ""
			End If
			If Not String.IsNullOrEmpty(subTableName.Text) Then
				row("subTableName") = subTableName.Text
			Else
				row("subTableName") = ""
			End If
			If Not String.IsNullOrEmpty(mainLinkName.Text) Then
				row("mainLinkName") = mainLinkName.Text
			Else
				row("mainLinkName") = ""
			End If
			row("subTableFlag2") = subTableFlag2.CheckState
			If Not String.IsNullOrEmpty(subTable2LinkName.Text) Then
				row("subTable2LinkName") = subTable2LinkName.Text
			Else
				row("subTable2LinkName") = ""
			End If
			If Not String.IsNullOrEmpty(subExcelFileName2.Text) Then
				row("subExcelFileName2") = subExcelFileName2.Text
			Else
				row("subExcelFileName2") = ""
			End If
			If Not String.IsNullOrEmpty(subTableName2.Text) Then
				row("subTableName2") = subTableName2.Text
			Else
				row("subTableName2") = ""
			End If
			If Not String.IsNullOrEmpty(subTable1LinkName.Text) Then
				row("subTable1LinkName") = subTable1LinkName.Text
			Else
				row("subTable1LinkName") = ""
			End If
			' The port text is stored as typed. If the column is not a text column and the text
			' cannot convert, for example "abc", the assignment throws and the whole insert ends
			' in the Catch with -1.
			If Not String.IsNullOrEmpty(POP3Port.Text) Then
				row("Pop3Port") = POP3Port.Text
			Else
				row("Pop3Port") = 110
			End If
			row("POPSSL") = SSLCheck.CheckState
			row("Apop") = ApopCheck.CheckState

			If Not String.IsNullOrEmpty(MarkFld.Text) Then
				row("MarkFld") = MarkFld.Text
			Else
				row("MarkFld") = ""
			End If
			If Not String.IsNullOrEmpty(CollateFld.Text) Then
				row("CollateFld") = CollateFld.Text
			Else
				row("CollateFld") = ""
			End If
			If Not String.IsNullOrEmpty(subMode.Text) Then
				row("SubjectMode") = subMode.Text
			Else
				row("SubjectMode") = 0
			End If

			If Not String.IsNullOrEmpty(dbFileType.Text) Then
				row("dbFileType") = dbFileType.Text
			Else
				row("dbFileType") = CInt(1)
			End If

			' Same encryption steps as for the POP3 password; CryptPasswd now holds this
			' password's result in place of the earlier one.
			If Not String.IsNullOrEmpty(dbPasswd.Text) Then
				CryptFlag = "Pass"
				svCrypt = dbPasswd.Text
				Call Cryptogram.Encrypt(svCrypt)
				row("dbPassword") = CryptPasswd
			Else
				row("dbPassword") = ""
			End If

			If Not String.IsNullOrEmpty(defServerName.Text) Then
				row("ServerName") = defServerName.Text
			Else
				row("ServerName") = ""
			End If
			If Not String.IsNullOrEmpty(defDatabaseName.Text) Then
				row("DatabaseName") = defDatabaseName.Text
			Else
				row("DatabaseName") = ""
			End If
			If Not String.IsNullOrEmpty(dbUserID.Text) Then
				row("dbUserID") = dbUserID.Text
			Else
				row("dbUserID") = ""
			End If

			''*******雛型*******MessageFldかヘッダ情報どちらかのフィールド名を記入
			If Not String.IsNullOrEmpty(MessageFld.Text) Then
				row("MessageFld") = MessageFld.Text
			Else
				row("MessageFld") = ""
			End If

			If Not String.IsNullOrEmpty(CollateType.Text) Then
				row("CollateType") = CollateType.Text
			Else
				row("CollateType") = 0
			End If
			row("ContentTypeCheck") = ContentTypeCheck.CheckState

			row("HeaderPickOut") = HeaderPickOut.CheckState
			row("NewMsgOnly") = NewMsgOnly.CheckState
			If Not String.IsNullOrEmpty(Charset.Text) Then
				row("CharsetText") = Charset.Text
			Else
				row("CharsetText") = ""
			End If
			' '' '' ''添付ファイル保存先フォルダ名と格納する添付ファイル数に応じた保存先ベースフィールド名を登録
			If AttachSaveFolder.Text.Length > 0 Then
				row("AttachFolder") = AttachSaveFolder.Text
			Else
				row("AttachFolder") = ""
			End If
			If AttachSaveFolder.Text <> "" Then
				row("AttachFolder") = AttachSaveFolder.Text
			Else
				row("AttachFolder") = ""
			End If

			' The five attachment field names are stored independently; a blank one stores an
			' empty string, so any subset of the five may be set.
			If AttachSaveField1.Text <> "" Then
				row("AttachField1") = AttachSaveField1.Text
			Else
				row("AttachField1") = ""
			End If
			If AttachSaveField2.Text <> "" Then
				row("AttachField2") = AttachSaveField2.Text
			Else
				row("AttachField2") = ""
			End If
			If AttachSaveField3.Text <> "" Then
				row("AttachField3") = AttachSaveField3.Text
			Else
				row("AttachField3") = ""
			End If
			If AttachSaveField4.Text <> "" Then
				row("AttachField4") = AttachSaveField4.Text
			Else
				row("AttachField4") = ""
			End If
			If AttachSaveField5.Text <> "" Then
				row("AttachField5") = AttachSaveField5.Text
			Else
				row("AttachField5") = ""
			End If

			' ''送信メール設定関連
			row("SendErrorMail") = SendErrorMail.CheckState
			If FromAddress.Text <> "" Then
				row("FromAddress") = FromAddress.Text
			Else
				row("FromAddress") = ""
			End If
			If ToAddress.Text <> "" Then
				row("ToAddress") = ToAddress.Text
			Else
				row("ToAddress") = ""
			End If
			If SMTPServer.Text <> "" Then
				row("SMTPServer") = SMTPServer.Text
			Else
				row("SMTPServer") = ""
			End If
			row("SMTPAuth") = SMTPAuth.CheckState
			If SMTPAccount.Text <> "" Then
				row("SMTPAccount") = SMTPAccount.Text
			Else
				row("SMTPAccount") = ""
			End If
			' Encrypted with the same CryptFlag, Encrypt and CryptPasswd sequence, after the two
			' earlier passwords have already been read out of CryptPasswd.
			If Not String.IsNullOrEmpty(SMTPPasswd.Text) Then
				CryptFlag = "Pass"
				svCrypt = SMTPPasswd.Text
				Call Cryptogram.Encrypt(svCrypt)
				row("SMTPPasswd") = CryptPasswd
			Else
				row("SMTPPasswd") = ""
			End If
			If Not String.IsNullOrEmpty(SMTPPort.Text) Then
				row("SMTPPort") = SMTPPort.Text
			Else
				row("SMTPPort") = 25
			End If
			' No control feeds SettingState; every new row starts at 0.
			row("SettingState") = 0 '最初の起動は受信設定として行う

			' Only this added row has RowState Added; the rows loaded by Fill stay Unchanged, so
			' Update sends a single INSERT.
			ds.Tables("TRegist").Rows.Add(row)

			' The builder is never used by name, but creating it attaches it to the adapter so
			' that Update can generate the INSERT from the SELECT; without this line Update has no
			' insert command and fails.
			Dim cb As New OleDb.OleDbCommandBuilder(adapter)
			'管理テーブルへの更新（INSERT文が自動的に作成）
			adapter.Update(ds, "TRegist")

			' 0 tells callers the row was saved; -1 below tells them an error box has already been
			' shown.
			DataAddition = 0

		Catch ex As Exception
			' The box uses _AssemblyName as its title; the exception detail in ex is neither shown
			' nor kept.
			MessageBox.Show("受信メール設定の追加の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			DataAddition = -1
		Finally
			' The connection is closed on both the success and the failure path; Close on an
			' already closed connection does nothing.
			If accessConnection IsNot Nothing Then
				accessConnection.Close()
			End If
		End Try


	End Function

	''' <summary>
	''' Overwrites the ConnectRule row whose SettingName matches TargetSetting with the current
	''' control values and returns 0, or shows an error box and returns -1. It works on Rows(0)
	''' only: if no row matches, Rows(0) throws and the method returns -1, and if several match,
	''' only the first is changed. Its empty-box defaults mostly follow DataAddition, but an empty
	''' ReceiveMode, MarkType or subMode stores an empty string here instead of 1, 0 and 0.
	''' </summary>
	Private Function DataChange() As Short

		Dim ds As New DataSet("RuleSet")
		Dim adapter As OleDb.OleDbDataAdapter
		Dim accessConnection As OleDb.OleDbConnection
		Dim svCrypt As String

		accessConnection = New OleDb.OleDbConnection(setDefNbitConnectionString)

		Try

			'変数TargetSettingに格納されている中の文字列"'"を"'"に置き換える
			TargetSetting = Replace(TargetSetting, "'", "'")

			' The setting name goes in as an OLE DB positional parameter (?), so a quote inside
			' TargetSetting is sent as data, not as part of the SQL text.
			adapter = New OleDb.OleDbDataAdapter("SELECT * FROM ConnectRule WHERE (((ConnectRule.SettingName)=?))", accessConnection)
			adapter.SelectCommand.Parameters.AddWithValue("@SettingName", TargetSetting)
			'データを取得
			adapter.Fill(ds, "TRegist")

			If Not String.IsNullOrEmpty(SettingName.Text) Then
				' SettingName may be changed here too; the row was found by TargetSetting, so a
				' rename works as long as TargetSetting still holds the name from before the edit.
				ds.Tables("TRegist").Rows(0).Item("SettingName") = SettingName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("SettingName") = ""
			End If

			If Not String.IsNullOrEmpty(subject.Text) Then
				ds.Tables("TRegist").Rows(0).Item("MailSubject") = subject.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("MailSubject") = ""
			End If

			' This plain Not IsNullOrEmpty test behaves the same as the vbTrue comparison in
			' DataAddition.
			If Not String.IsNullOrEmpty(RcvMethod.Text) Then
				ds.Tables("TRegist").Rows(0).Item("ReceiveMethod") = RcvMethod.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("ReceiveMethod") = 0
			End If

			If Not String.IsNullOrEmpty(POP3Server.Text) Then
				ds.Tables("TRegist").Rows(0).Item("Pop3Server") = POP3Server.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("Pop3Server") = ""
			End If

			If Not String.IsNullOrEmpty(POP3Account.Text) Then
				ds.Tables("TRegist").Rows(0).Item("Pop3Account") = POP3Account.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("Pop3Account") = ""
			End If

			' An empty password box clears the stored Pop3Password rather than keeping the old
			' encrypted value; a filled box is encrypted through CryptFlag, Encrypt and
			' CryptPasswd as in DataAddition.
			If Not String.IsNullOrEmpty(POP3PassWord.Text) Then
				CryptFlag = "Pass"
				svCrypt = POP3PassWord.Text
				Call Cryptogram.Encrypt(svCrypt)
				'暗号化した新しいidをConnectRuleのPOP3Passwordフィールドへ更新
				ds.Tables("TRegist").Rows(0).Item("Pop3Password") = CryptPasswd
			Else
				ds.Tables("TRegist").Rows(0).Item("Pop3Password") = ""
			End If

			If Not String.IsNullOrEmpty(FileFolder.Text) Then
				ds.Tables("TRegist").Rows(0).Item("ConvertFolder") = FileFolder.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("ConvertFolder") = ""
			End If

			ds.Tables("TRegist").Rows(0).Item("Validity") = Validity.CheckState

			ds.Tables("TRegist").Rows(0).Item("MailDelete") = MailDelete.CheckState

			If Not String.IsNullOrEmpty(ReceiveMode.Text) Then
				ds.Tables("TRegist").Rows(0).Item("TableMode") = ReceiveMode.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("TableMode") = ""
			End If
			ds.Tables("TRegist").Rows(0).Item("TeigiOption") = RM2Option.CheckState

			If Not String.IsNullOrEmpty(MarkType.Text) Then
				ds.Tables("TRegist").Rows(0).Item("Separator") = MarkType.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("Separator") = ""
			End If

			If Not String.IsNullOrEmpty(defFileName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("FileName") = defFileName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("FileName") = ""
			End If
			If Not String.IsNullOrEmpty(defTableName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("TableName") = defTableName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("TableName") = ""
			End If
			If Not String.IsNullOrEmpty(ExcelFileName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("ExcelFileName") = ExcelFileName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("ExcelFileName") = ""
			End If
			ds.Tables("TRegist").Rows(0).Item("subTableFlag") = subTableFlag.CheckState
			If Not String.IsNullOrEmpty(subLinkName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subLinkName") = subLinkName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subLinkName") = ""
			End If
			If Not String.IsNullOrEmpty(subExcelFileName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subExcelFileName") = subExcelFileName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subExcelFileName") = ""
			End If
			If Not String.IsNullOrEmpty(subTableName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subTableName") = subTableName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subTableName") = ""
			End If
			If Not String.IsNullOrEmpty(mainLinkName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("mainLinkName") = mainLinkName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("mainLinkName") = ""
			End If
			ds.Tables("TRegist").Rows(0).Item("subTableFlag2") = subTableFlag2.CheckState
			If Not String.IsNullOrEmpty(subTable2LinkName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subTable2LinkName") = subTable2LinkName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subTable2LinkName") = ""
			End If
			If Not String.IsNullOrEmpty(subExcelFileName2.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subExcelFileName2") = subExcelFileName2.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subExcelFileName2") = ""
			End If
			If Not String.IsNullOrEmpty(subTableName2.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subTableName2") = subTableName2.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subTableName2") = ""
			End If
			If Not String.IsNullOrEmpty(subTable1LinkName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("subTable1LinkName") = subTable1LinkName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("subTable1LinkName") = ""
			End If

			' As in DataAddition, the port text is stored as typed and an empty box falls back to
			' 110.
			If Not String.IsNullOrEmpty(POP3Port.Text) Then
				ds.Tables("TRegist").Rows(0).Item("Pop3Port") = POP3Port.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("Pop3Port") = 110
			End If
			ds.Tables("TRegist").Rows(0).Item("POPSSL") = SSLCheck.CheckState
			ds.Tables("TRegist").Rows(0).Item("Apop") = ApopCheck.CheckState

			If Not String.IsNullOrEmpty(MarkFld.Text) Then
				ds.Tables("TRegist").Rows(0).Item("MarkFld") = MarkFld.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("MarkFld") = ""
			End If
			If Not String.IsNullOrEmpty(CollateFld.Text) Then
				ds.Tables("TRegist").Rows(0).Item("CollateFld") = CollateFld.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("CollateFld") = ""
			End If

			If Not String.IsNullOrEmpty(subMode.Text) Then
				ds.Tables("TRegist").Rows(0).Item("SubjectMode") = subMode.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("SubjectMode") = ""
			End If

			If Not String.IsNullOrEmpty(dbFileType.Text) Then
				ds.Tables("TRegist").Rows(0).Item("dbFileType") = dbFileType.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("dbFileType") = CInt(1)
			End If

			' An empty dbPasswd box likewise blanks the stored database password instead of
			' leaving it unchanged.
			If Not String.IsNullOrEmpty(dbPasswd.Text) Then
				CryptFlag = "Pass"
				svCrypt = dbPasswd.Text
				Call Cryptogram.Encrypt(svCrypt)
				ds.Tables("TRegist").Rows(0).Item("dbPassword") = CryptPasswd
			Else
				ds.Tables("TRegist").Rows(0).Item("dbPassword") = ""
			End If

			If Not String.IsNullOrEmpty(defServerName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("ServerName") = defServerName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("ServerName") = ""
			End If
			If Not String.IsNullOrEmpty(defDatabaseName.Text) Then
				ds.Tables("TRegist").Rows(0).Item("DatabaseName") = defDatabaseName.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("DatabaseName") = ""
			End If
			If Not String.IsNullOrEmpty(dbUserID.Text) Then
				ds.Tables("TRegist").Rows(0).Item("dbUserID") = dbUserID.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("dbUserID") = ""
			End If

			''*******雛型*******MessageFldかヘッダ情報どちらかのフィールド名を記入
			If Not String.IsNullOrEmpty(MessageFld.Text) Then
				ds.Tables("TRegist").Rows(0).Item("MessageFld") = MessageFld.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("MessageFld") = ""
			End If

			If Not String.IsNullOrEmpty(CollateType.Text) Then
				ds.Tables("TRegist").Rows(0).Item("CollateType") = CollateType.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("CollateType") = 0
			End If
			ds.Tables("TRegist").Rows(0).Item("ContentTypeCheck") = ContentTypeCheck.CheckState

			ds.Tables("TRegist").Rows(0).Item("HeaderPickOut") = HeaderPickOut.CheckState
			ds.Tables("TRegist").Rows(0).Item("NewMsgOnly") = NewMsgOnly.CheckState
			If Not String.IsNullOrEmpty(Charset.Text) Then
				ds.Tables("TRegist").Rows(0).Item("CharsetText") = Charset.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("CharsetText") = ""
			End If

			' '' '' ''添付ファイル保存先フォルダ名と格納する添付ファイル数に応じた保存先ベースフィールド名を登録
			If Not String.IsNullOrEmpty(AttachSaveFolder.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachFolder") = AttachSaveFolder.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachFolder") = ""
			End If

			If Not String.IsNullOrEmpty(AttachSaveField1.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachField1") = AttachSaveField1.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachField1") = ""
			End If
			If Not String.IsNullOrEmpty(AttachSaveField2.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachField2") = AttachSaveField2.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachField2") = ""
			End If
			If Not String.IsNullOrEmpty(AttachSaveField3.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachField3") = AttachSaveField3.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachField3") = ""
			End If
			If Not String.IsNullOrEmpty(AttachSaveField4.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachField4") = AttachSaveField4.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachField4") = ""
			End If
			If Not String.IsNullOrEmpty(AttachSaveField5.Text) Then
				ds.Tables("TRegist").Rows(0).Item("AttachField5") = AttachSaveField5.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("AttachField5") = ""
			End If

			' ''送信メール設定関連
			ds.Tables("TRegist").Rows(0).Item("SendErrorMail") = SendErrorMail.CheckState
			If Not String.IsNullOrEmpty(FromAddress.Text) Then
				ds.Tables("TRegist").Rows(0).Item("FromAddress") = FromAddress.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("FromAddress") = ""
			End If
			If Not String.IsNullOrEmpty(ToAddress.Text) Then
				ds.Tables("TRegist").Rows(0).Item("ToAddress") = ToAddress.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("ToAddress") = ""
			End If
			If Not String.IsNullOrEmpty(SMTPServer.Text) Then
				ds.Tables("TRegist").Rows(0).Item("SMTPServer") = SMTPServer.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("SMTPServer") = ""
			End If
			ds.Tables("TRegist").Rows(0).Item("SMTPAuth") = SMTPAuth.CheckState
			If Not String.IsNullOrEmpty(SMTPAccount.Text) Then
				ds.Tables("TRegist").Rows(0).Item("SMTPAccount") = SMTPAccount.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("SMTPAccount") = ""
			End If
			' An empty SMTPPasswd box likewise blanks the stored SMTP password.
			If Not String.IsNullOrEmpty(SMTPPasswd.Text) Then
				CryptFlag = "Pass"
				svCrypt = SMTPPasswd.Text
				Call Cryptogram.Encrypt(svCrypt)
				ds.Tables("TRegist").Rows(0).Item("SMTPPasswd") = CryptPasswd
			Else
				ds.Tables("TRegist").Rows(0).Item("SMTPPasswd") = ""
			End If
			If Not String.IsNullOrEmpty(SMTPPort.Text) Then
				ds.Tables("TRegist").Rows(0).Item("SMTPPort") = SMTPPort.Text
			Else
				ds.Tables("TRegist").Rows(0).Item("SMTPPort") = 25
			End If
			' SettingState is reset to 0 on every save, even if the row held another value before.
			ds.Tables("TRegist").Rows(0).Item("SettingState") = 0 '最初の起動は受信設定として行う

			' As in DataAddition, the builder must exist before Update. Here it derives an UPDATE
			' command from the SELECT, which the OLE DB command builder can do only when the
			' result set includes a primary key or unique column. The one Modified row is then
			' written with a single UPDATE.
			Dim cb As New OleDb.OleDbCommandBuilder(adapter)
			'管理テーブルへの更新（INSERT文が自動的に作成）
			adapter.Update(ds, "TRegist")

			DataChange = 0

		Catch ex As Exception
			MessageBox.Show("受信メール設定の更新の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			DataChange = -1
		Finally
			If accessConnection IsNot Nothing Then
				accessConnection.Close()
			End If
		End Try

	End Function


	''' <summary>
	''' Keeps accountNo equal to the number typed in ID. CInt accepts numeric text and rounds it, so
	''' "12" gives 12 and "3.6" gives 4. Text that cannot convert, including an empty box or a value
	''' beyond the Integer range, raises an error and the handler sets accountNo to 0.
	''' </summary>
	Private Sub ID_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ID.TextChanged
		On Error GoTo ErrorHandler

		accountNo = CInt(ID.Text)

		Exit Sub
ErrorHandler: 
		accountNo = 0
		Exit Sub
	End Sub

	''' <summary>
	''' Each opening of the CollateFld drop-down runs getCollateFld first, before the user picks an
	''' item.
	''' </summary>
	Private Sub CollateFld_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateFld.DropDown
		Call getCollateFld()
	End Sub

End Class
