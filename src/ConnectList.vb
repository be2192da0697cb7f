' Manages the ConnectRule table of incoming-mail settings through ListView1. On load, and again
' after each delete or state change, it reads every row and turns ReceiveMethod, SettingState and
' Validity into a method label and a 有効/無効/不可 status, then colours each row by that status. The
' new, change and copy buttons and a double-click open the FRegist dialog after putting the
' selected name into the shared TargetSetting and a mode number (0, 1 or 2) into
' intFRegistOpenMode. The validity check loads each setting into shared module variables through
' getSettingData, tests the mail source and the target table, and writes the result back as
' SettingState. Each database step opens its own connection from setDefNbitConnectionString and
' closes it in Finally.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
''' <summary>
''' The fourth sub-item of each row holds the status text, and several handlers read that text back
''' to choose SQL and row colours. The exact strings 有効, 無効 and 不可 therefore act as state shared
''' between the handlers.
''' </summary>
Friend Class ConnectList
	Inherits System.Windows.Forms.Form
	Private Sub CloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Deletes every selected setting by name after a confirmation, then rebuilds the list from the
	''' table. An exception while checking the selection is treated the same as having no selection.
	''' </summary>
	Private Sub DeleteRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeleteRuleButton.Click
		Dim CnctionName As String
		Dim intCounter As Short

		Try
			If ListView1.SelectedItems.Count = 0 Then
				MessageBox.Show("削除する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			If MessageBox.Show("選択した受信メール設定を削除しますか?", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) =  _
				System.Windows.Forms.DialogResult.Cancel Then
				Exit Sub
			End If
		Catch exc As Exception
			MessageBox.Show("削除する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End Try

        Dim MyDE As OleDbConnection = New OleDbConnection

        Try
			MyDE.ConnectionString = setDefNbitConnectionString()
            MyDE.Open()

            Dim cmd As OleDbCommand = New OleDbCommand

            cmd.Connection = MyDE

            ' The selected items are read before the list is cleared further down; clearing first
            ' would leave nothing to delete. The single command object is reused, so its
            ' parameters are cleared on each pass and exactly one value is bound to the ?
            ' placeholder.
            For Each iTy As ListViewItem In ListView1.SelectedItems
                TargetSetting = iTy.SubItems(0).Text
                TargetSetting = Replace(TargetSetting, "'", "'", 1)
                cmd.CommandText = "Delete FROM ConnectRule WHERE" & _
                                    " (((ConnectRule.SettingName)=?));"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@SettingName", TargetSetting)
                cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()
            ' This reload has no ORDER BY, but the load handler sets the ListView to ascending
            ' sort, so rows still appear ordered by the setting name in the first column.
            cmd.CommandText = "SELECT SettingName, MailSubject, ReceiveMethod, Validity, SettingState" & _
                                    " FROM ConnectRule;"

            Dim PopQueryTable2 As OleDbDataReader = cmd.ExecuteReader

            ListView1.Items.Clear()
            Dim strJoinText() As String
            Dim resultStr As String
            Dim strResult As String

            Do While PopQueryTable2.Read
                CnctionName = PopQueryTable2.Item("SettingName").ToString
                resultStr = PopQueryTable2.Item("MailSubject").ToString

                ' Only ReceiveMethod 0 is labelled メールサーバー; any other value, such as 1, is
                ' labelled emlファイル. The subject read just above is overwritten here, so the
                ' subject column is filled by reading the field again when the row is built.
                resultStr = "メールサーバー"
                If PopQueryTable2.Item("ReceiveMethod") = 0 Then
                    resultStr = "メールサーバー"
                Else
                    resultStr = "emlファイル"
                End If

				' A NULL or -1 SettingState gives 不可 whatever Validity holds; otherwise Validity
				' True gives 有効 and False gives 無効. For example, SettingState 0 with Validity
				' False shows 無効, while SettingState -1 with Validity True still shows 不可.
				strResult = "有効"
				If IsDBNull(PopQueryTable2.Item("SettingState")) = True Then
					strResult = "不可"
				Else
					If PopQueryTable2.Item("SettingState") = -1 Then
						strResult = "不可"
					Else
						If PopQueryTable2.Item("Validity") = True Then
							strResult = "有効"
						Else
							strResult = "無効"
						End If
					End If
				End If
				strJoinText = New String() {CnctionName, PopQueryTable2.Item("MailSubject").ToString, resultStr, strResult}

                ListView1.Items.Add(New ListViewItem(strJoinText))
            Loop

            PopQueryTable2.Close()

            ' Gold marks 有効 and LightGray marks 不可. 無効 rows need no colour set because every item
            ' was created new after the Clear and has the default background.
            For intCounter = 0 To ListView1.Items.Count - 1
                If ListView1.Items(intCounter).SubItems(3).Text = "有効" Then
                    ListView1.Items(intCounter).BackColor = Color.Gold
                ElseIf ListView1.Items(intCounter).SubItems(3).Text = "不可" Then
                    ListView1.Items(intCounter).BackColor = Color.LightGray
                End If
            Next
        Catch exc As Exception
            ' A failed delete and a failed reload both land here. If the failure comes after
            ' Clear, the list is left empty or only partly filled.
            MessageBox.Show("受信メール設定リスト取得時にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            MyDE?.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the ListView to full-row, gridlined detail view and fills it with the same
    ''' row-to-status mapping that the delete and state-change handlers use when they refresh.
    ''' </summary>
    Private Sub ConnectList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim CnctionName As String
        Dim PopQueryTable As OleDbDataReader
        Dim intCounter As Short

        Dim MyDE2 As OleDbConnection = New OleDbConnection

        Try
			MyDE2.ConnectionString = setDefNbitConnectionString()
            MyDE2.Open()

            Dim cmd As OleDbCommand = New OleDbCommand

            cmd.Connection = MyDE2
            ' ORDER BY ID fixes the reader order. Sorting is set to Ascending just below, so the
            ' ListView reorders items by their first-column text as they are added.
            cmd.CommandText = "SELECT SettingName, MailSubject, ReceiveMethod, Validity, SettingState" &
                                " FROM ConnectRule ORDER BY ID;"

            PopQueryTable = cmd.ExecuteReader

            ListView1.FullRowSelect = True
            ListView1.GridLines = True
            ListView1.Sorting = SortOrder.Ascending
            ListView1.View = View.Details
            ListView1.Items.Clear()
            Dim strJoinText() As String
            Dim resultStr As String
            Dim strResult As String

			Do While PopQueryTable.Read
				CnctionName = PopQueryTable.Item("SettingName").ToString
				resultStr = "メールサーバー"
				If PopQueryTable.Item("ReceiveMethod") = 0 Then
					resultStr = "メールサーバー"
				Else
					resultStr = "emlファイル"
				End If

				strResult = "有効"
				If IsDBNull(PopQueryTable.Item("SettingState")) = True Then
					strResult = "不可"
				Else
					If PopQueryTable.Item("SettingState") = -1 Then
						strResult = "不可"
					Else
						If PopQueryTable.Item("Validity") = True Then
							strResult = "有効"
						Else
							strResult = "無効"
						End If
					End If
				End If
				strJoinText = New String() {CnctionName, PopQueryTable.Item("MailSubject").ToString, resultStr, strResult}

                ListView1.Items.Add(New ListViewItem(strJoinText))
            Loop

            PopQueryTable.Close()

            For intCounter = 0 To ListView1.Items.Count - 1
                If ListView1.Items(intCounter).SubItems(3).Text = "有効" Then
                    ListView1.Items(intCounter).BackColor = Color.Gold
                ElseIf ListView1.Items(intCounter).SubItems(3).Text = "不可" Then
                    ListView1.Items(intCounter).BackColor = Color.LightGray
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            MyDE2?.Close()
        End Try
    End Sub

    Private Sub ConnectList_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Close()
    End Sub


    ''' <summary>
    ''' Opens FRegist in mode 1 for the double-clicked row. With no selection, SelectedItems(0)
    ''' throws and the empty Catch ignores it, so nothing happens.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListView1.DoubleClick
        Try
            TargetSetting = ListView1.SelectedItems(0).Text

            If TargetSetting = "" Then
                MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

			intFRegistOpenMode = 1

			FRegist.ShowDialog()
		Catch exc As Exception
		End Try
	End Sub

    ''' <summary>
    ''' Toggles the state of each selected setting according to its displayed status, then reloads
    ''' the list. 有効 turns Validity off. 不可 turns Validity off and sets SettingState to -1. 無効 turns
    ''' Validity on without touching SettingState.
    ''' </summary>
    Private Sub ChangeCondition_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeCondition.Click
        Dim CnctionName As String
        Dim intCounter As Short
        Dim SQLCMD As String

        Try
            If ListView1.SelectedItems.Count = 0 Then
                MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch exc As Exception
            MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Dim MyDE As OleDbConnection = New OleDbConnection

        Try
			MyDE.ConnectionString = setDefNbitConnectionString()
            MyDE.Open()

            Dim cmd As OleDbCommand = New OleDbCommand

            cmd.Connection = MyDE

            For Each iTy As ListViewItem In ListView1.SelectedItems
                TargetSetting = iTy.SubItems(0).Text

                ' The decision uses the status shown in the list, so it reflects the last load or
                ' check rather than what the table holds now.
                Dim strCondition = iTy.SubItems(3).Text
                TargetSetting = Replace(TargetSetting, "'", "'", 1)
                If strCondition = "有効" Then
                    SQLCMD = "UPDATE ConnectRule SET Validity = False " & _
                                "WHERE (((ConnectRule.SettingName)=?));"
                ElseIf strCondition = "不可" Then
                    SQLCMD = "UPDATE ConnectRule SET Validity = False, SettingState = -1 " & _
                                "WHERE (((ConnectRule.SettingName)=?));"
                Else
                    ' Example: a row shown as 無効 with SettingState 0 gets Validity True and
                    ' reappears as 有効 in gold. A 不可 row stays 不可 after its update because its
                    ' SettingState becomes -1.
                    SQLCMD = "UPDATE ConnectRule SET Validity = True " & _
                                "WHERE (((ConnectRule.SettingName)=?));"
                End If

                cmd.CommandText = SQLCMD
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@SettingName", TargetSetting)
                cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT SettingName, MailSubject, ReceiveMethod, Validity, SettingState" & _
                                " FROM ConnectRule ORDER BY ID;"

            Dim PopQueryTable2 As OleDbDataReader = cmd.ExecuteReader

            ListView1.Items.Clear()
            Dim strJoinText() As String
            Dim resultStr As String
            Dim strResult As String

            Do While PopQueryTable2.Read
                CnctionName = PopQueryTable2.Item("SettingName").ToString
                resultStr = PopQueryTable2.Item("MailSubject").ToString

                resultStr = "メールサーバー"
                If PopQueryTable2.Item("ReceiveMethod") = 0 Then
                    resultStr = "メールサーバー"
                Else
                    resultStr = "emlファイル"
                End If

				strResult = "有効"
				If IsDBNull(PopQueryTable2.Item("SettingState")) = True Then
					strResult = "不可"
				Else
					If PopQueryTable2.Item("SettingState") = -1 Then
						strResult = "不可"
					Else
						If PopQueryTable2.Item("Validity") = True Then
							strResult = "有効"
						Else
							strResult = "無効"
						End If
					End If
				End If
				strJoinText = New String() {CnctionName, PopQueryTable2.Item("MailSubject").ToString, resultStr, strResult}

                ListView1.Items.Add(New ListViewItem(strJoinText))
            Loop

            PopQueryTable2.Close()

            For intCounter = 0 To ListView1.Items.Count - 1
                If ListView1.Items(intCounter).SubItems(3).Text = "有効" Then
                    ListView1.Items(intCounter).BackColor = Color.Gold
                ElseIf ListView1.Items(intCounter).SubItems(3).Text = "不可" Then
                    ListView1.Items(intCounter).BackColor = Color.LightGray
                End If
            Next

		Catch exc As Exception
			' Any failed update or reload ends here. Updates already run for earlier selected rows
			' stay in the table, because the statements run one by one with no transaction.
			MessageBox.Show("受信メール設定の状態変更の際にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			MyDE?.Close()
		End Try

	End Sub

	''' <summary>
	''' Opens FRegist in mode 0 with TargetSetting emptied, so no existing setting name is passed
	''' in. Unlike the other openers, this one shows the full exception text on failure.
	''' </summary>
	Private Sub NewRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewRuleButton.Click

		Try
			TargetSetting = ""

			intFRegistOpenMode = 0

			FRegist.ShowDialog()
		Catch exc As Exception
			MessageBox.Show(exc.ToString, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Opens FRegist in mode 1 for the first selected row. An empty selection throws at
	''' SelectedItems(0) and is reported by the Catch message, not by the empty-name check.
	''' </summary>
	Private Sub ChangeRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeRuleButton.Click

		Try
			TargetSetting = ListView1.SelectedItems(0).Text

			' This check only catches a selected row whose first-column text is empty.
			If TargetSetting = "" Then
				MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			intFRegistOpenMode = 1

			FRegist.ShowDialog()
		Catch exc As Exception
			MessageBox.Show("対象となる受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Opens FRegist in mode 2 for the first selected row. As in the change handler, an empty
	''' selection throws and is reported from the Catch.
	''' </summary>
	Private Sub CopyRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CopyRuleButton.Click
		Try
			TargetSetting = ListView1.SelectedItems(0).Text

			If TargetSetting = "" Then
				MessageBox.Show("コピーする受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			intFRegistOpenMode = 2

			FRegist.ShowDialog()
		Catch exc As Exception
			MessageBox.Show("コピー元となる送信設定が選択されていません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

    ''' <summary>
    ''' Loads one ConnectRule row, chosen by setting name, into shared module variables that the
    ''' validity check reads afterwards, and returns 0. It returns -1 after a message when
    ''' bppRule.nbs is missing from the folder chosen by SysFileType: strCommonAppDataPath when it
    ''' is 1, strAppDataPath otherwise. There is no Catch, so a query or conversion error reaches
    ''' the caller after Finally closes the connection. With no matching row, the shared variables
    ''' keep their earlier values and 0 is still returned.
    ''' </summary>
    Private Function getSettingData(ByRef tmpAccount As String) As Short
        If SysFileType = 1 Then
            If Not IO.File.Exists(strCommonAppDataPath & "\bppRule.nbs") Then
                MessageBox.Show(strCommonAppDataPath & "\bppRule.nbsファイルがありません。ご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return (-1)
            End If
		ElseIf (Not IO.File.Exists(strAppDataPath & "\bppRule.nbs")) Then
			MessageBox.Show(strAppDataPath & "\bppRule.nbsファイルがありません。ご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return (-1)
		End If

		Dim tmpDS As New DataSet("T_Setting")
		Dim Buf As String
		Dim tmpCryptFlag As String

		Dim MyCnS As New OleDbConnection
		Try
		MyCnS.ConnectionString = setDefNbitConnectionString()
		MyCnS.Open()

		Dim cmd As OleDbCommand = New OleDbCommand
		cmd.Connection = MyCnS
		cmd.CommandText = "SELECT * FROM ConnectRule WHERE" & _
							" (((ConnectRule.SettingName)=?));"
		' The name is bound as a parameter, so quotes in it need no escaping in the SQL text.
		cmd.Parameters.AddWithValue("@SettingName", tmpAccount)

		Dim PopQueryTable As Common.DbDataReader = cmd.ExecuteReader
		While PopQueryTable.Read
			' An empty POP3Port falls back to 110. A non-numeric value makes CInt throw, which
			' ends the whole read.
			If String.IsNullOrEmpty(PopQueryTable.Item("POP3Port").ToString) = True Then
				POP3PortNum = 110
			Else
				POP3PortNum = CInt(PopQueryTable.Item("POP3Port").ToString)
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("Pop3Account").ToString) = True Then
				strPop3Account = ""
			Else
				strPop3Account = PopQueryTable.Item("Pop3Account").ToString.Trim
			End If

			If PopQueryTable.Item("POPSSL") = True Then
				blnSslReceive = True
			Else
				blnSslReceive = False
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("ReceiveMethod")) = True Then
				RcvMethod = 0
			Else
				RcvMethod = PopQueryTable.Item("ReceiveMethod")
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("Pop3Server").ToString) = True Then
				strPOP3ServerName = ""
			Else
				strPOP3ServerName = PopQueryTable.Item("Pop3Server").ToString.Trim
			End If

			' CryptFlag is set to "Pass" before Decrypt is called, and the result is then taken
			' from OrgPasswd rather than from Buf. The dbPassword read below repeats the same
			' order.
			CryptFlag = "Pass"
			Buf = PopQueryTable.Item("Pop3Password").ToString.Trim
			Cryptogram.Decrypt(Buf)
			strPop3Password = OrgPasswd

			If PopQueryTable.Item("Apop") = True Then
				Apop = 1
			Else
				Apop = 0
			End If

			If IsDBNull(PopQueryTable.Item("ConvertFolder").ToString) = True Then
				strConvertFolder = ""
			Else
				strConvertFolder = PopQueryTable.Item("ConvertFolder").ToString.Trim
            End If
            ' emlフォルダ名とデータベースファイル名・テーブル名を取得
            If String.IsNullOrEmpty(PopQueryTable.Item("FileName").ToString) = True Then
                tableFileName = ""
            Else
                tableFileName = PopQueryTable.Item("FileName").ToString.Trim
            End If
            If String.IsNullOrEmpty(PopQueryTable.Item("TableName").ToString) = True Then
                tableName = ""
            Else
                tableName = PopQueryTable.Item("TableName").ToString.Trim
            End If

            ' CShort parses the flag. The validity check uses it to choose ODBC for 40 and 50 and
            ' the bracketed table form for 10 and 11.
            If String.IsNullOrEmpty(PopQueryTable.Item("dbFileType").ToString) = True Then
                dbFileTypeFlag = 0
            Else
                dbFileTypeFlag = CShort(PopQueryTable.Item("dbFileType").ToString)
            End If
			If String.IsNullOrEmpty(PopQueryTable.Item("dbPassword").ToString) = True Then
				dbPassword = ""
			Else
				' OrgPasswd still holds the POP3 password at this point, so it is cleared before
				' the second Decrypt call.
				Buf = ""
				OrgPasswd = ""
				CryptFlag = "Pass"
				Buf = PopQueryTable.Item("dbPassword").ToString.Trim
				Cryptogram.Decrypt(Buf)
				dbPassword = OrgPasswd
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("ServerName").ToString) = True Then
				ServerName = ""
			Else
				ServerName = PopQueryTable.Item("ServerName").ToString.Trim
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("DatabaseName").ToString) = True Then
				DatabaseName = ""
			Else
				DatabaseName = PopQueryTable.Item("DatabaseName").ToString.Trim
			End If

			If String.IsNullOrEmpty(PopQueryTable.Item("dbUserID").ToString) = True Then
				dbUserID = ""
			Else
				dbUserID = PopQueryTable.Item("dbUserID").ToString.Trim
			End If
		End While
		Finally
		MyCnS.Close()
		End Try

		Return (0)
	End Function

    ''' <summary>
    ''' Re-evaluates every listed setting in order and stores the outcome. A row becomes 不可 when its
    ''' mail source test fails or its table cannot be counted; otherwise it keeps 有効 or becomes 無効.
    ''' The wait cursor is set before the OK test, but the check itself runs only on OK.
    ''' </summary>
    Private Sub CheckValid_Click(sender As Object, e As EventArgs) Handles CheckValid.Click
        Dim iCnt As Integer
        Dim ret As Short
        Dim ConString As String
        Dim mySeleCmd As String
        Dim cntCmd As DbCommand
        Dim myCn1 As DbConnection = Nothing
        Dim myCn2 As DbConnection = Nothing
        Dim qCmd As OleDbCommand
        Dim strResultr As String
        Dim strJoinText() As String
        Dim li As ListViewItem
        Dim iTy As ListViewItem

        Dim dlgResult As DialogResult = MessageBox.Show("受信メール設定の有効性をチェックします。" & vbCrLf & "時間がかかる場合がありますが実行しますか？", "確認", MessageBoxButtons.OKCancel,
                           MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

        Cursor.Current = Cursors.WaitCursor

        If dlgResult = DialogResult.OK Then

            For iCnt = 0 To ListView1.Items.Count - 1   ' 000
                li = ListView1.Items(iCnt)
                ' ListViewから設定名取得
                ' 設定テーブルからデータ取得（共通）
                Try
                    ' getSettingData must run first, because RcvMethod, strConvertFolder,
                    ' dbFileTypeFlag and tableName below are the values it just loaded for this
                    ' row. A missing file or read error skips the row completely, including the
                    ' SettingState save, and leaves its status text unchanged.
                    If getSettingData(li.Text) <> 0 Then
                        Continue For
                    End If
                Catch exc As Exception
                    Continue For
                End Try
                ' 以降、同じボタン押下時の操作
                ret = 0
                ' ReceiveMethod 0 is tested with POP3ConnectTest(1), and a -1 result marks the row
                ' 不可. Any other method only needs a non-empty ConvertFolder.
                If RcvMethod = 0 Then
                    ret = POP3ConnectTest(1)
                Else    ' RcvMethod = 1 emlファイル取り込み
                    If strConvertFolder = "" Then
                        ret = -1
                    End If
                End If

                If ret = -1 Then
                    ListView1.Items(iCnt).SubItems(3).Text = "不可"
                Else ' データベース接続チェック
                Try
                    ConString = setConnectionString()

                    ' Flags 40 and 50 use ODBC and every other value uses OLE DB. Both are held in
                    ' the common DbConnection and DbCommand types, so the rest of the test is
                    ' shared.
                    If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                        myCn1 = New Odbc.OdbcConnection(ConString)
                        cntCmd = New Odbc.OdbcCommand
                    Else
                        myCn1 = New OleDb.OleDbConnection(ConString)
                        cntCmd = New OleDb.OleDbCommand
                    End If

                    cntCmd.Connection = myCn1
                    myCn1.Open()
                    mySeleCmd = Nothing

                    ' テーブルからレコード数を取得する
                    mySeleCmd = "SELECT Count(*) FROM " & If(dbFileTypeFlag = 10 Or dbFileTypeFlag = 11, "[" & tableName & "$]", tableName)
                    ' For flags 10 and 11 the table name is wrapped as [name$]. For example,
                    ' tableName Sheet1 with flag 10 gives SELECT Count(*) FROM [Sheet1$], while
                    ' flag 0 gives SELECT Count(*) FROM Sheet1.
                    cntCmd.CommandText = mySeleCmd

                    ' The count itself is not used; only the success of the query matters.
                    strResultr = cntCmd.ExecuteScalar
                    ' A passing test never promotes a row to 有効. 有効 stays 有効, while 無効 or an
                    ' earlier 不可 becomes 無効, and enabling is left to the state-change button.
                    If ListView1.Items(iCnt).SubItems(3).Text <> "有効" Then
                        ListView1.Items(iCnt).SubItems(3).Text = "無効"
                    End If

                Catch exc As Exception
                    ' A failure in building the connection string, opening the connection or
                    ' running the count marks the row 不可.
                    ListView1.Items(iCnt).SubItems(3).Text = "不可"
                Finally
                    If myCn1 IsNot Nothing Then
                        myCn1.Close()
                    End If
                End Try
            End If
                ' This save runs for every row that got past getSettingData, whether its tests
                ' passed or failed.
                Try
                    qCmd = New OleDbCommand
                    myCn2 = New OleDbConnection(setDefNbitConnectionString)
                    qCmd = New OleDbCommand
                    qCmd.Connection = myCn2
                    myCn2.Open()

                    ' SettingState is written: -1 for 不可 and 0 otherwise. A 無効 row also has
                    ' Validity cleared so it stays 無効 on reload; enabling is left for 状態変更.
                    If ListView1.Items(iCnt).SubItems(3).Text = "不可" Then
                        qCmd.CommandText = "UPDATE ConnectRule SET SettingState= -1 WHERE SettingName = ?;"
                    ElseIf ListView1.Items(iCnt).SubItems(3).Text = "無効" Then
                        qCmd.CommandText = "UPDATE ConnectRule SET SettingState= 0, Validity = False WHERE SettingName = ?;"
                    Else
                        qCmd.CommandText = "UPDATE ConnectRule SET SettingState= 0 WHERE SettingName = ?;"
                    End If
                    qCmd.Parameters.AddWithValue("@SettingName", ListView1.Items(iCnt).Text)
                    qCmd.ExecuteNonQuery()

                Catch exc As Exception
                    ' A failed save is reported for that setting alone, and the loop goes on to
                    ' the next row.
                    MessageBox.Show("受信メール設定「" & ListView1.Items(iCnt).Text & "」の状態保存の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    If myCn2 IsNot Nothing Then
                        myCn2.Close()
                    End If
                End Try
            Next      ' 000

            ' Here the rows keep their old items instead of being rebuilt. 無効 rows are therefore
            ' reset to White, to drop any Gold or LightGray left from before the check.
            For iCnt = 0 To ListView1.Items.Count - 1
                If ListView1.Items(iCnt).SubItems(3).Text = "有効" Then
                    ListView1.Items(iCnt).BackColor = Color.Gold
                ElseIf ListView1.Items(iCnt).SubItems(3).Text = "不可" Then
                    ListView1.Items(iCnt).BackColor = Color.LightGray
                Else
                    ListView1.Items(iCnt).BackColor = Color.White
                End If
            Next
        End If
        Cursor.Current = Cursors.Default

    End Sub

 
  Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub
End Class
