' Fills the field drop-downs of the FRegist form with the column names of the table chosen on the
' form, and handles the selection and button events that go with them. Every reader of the target
' data goes through setDefConnectionString, which turns the code in dbFileType and the file,
' server and login text boxes into a connection string. The field-list methods then open an ODBC
' or OLE DB connection for the same code and read only the column metadata of a SELECT * query.
' Other routines read the ConnectRule table to fill ConnectList's list view and to check whether a
' setting name is already taken. The collate-type and collate-field handlers keep the collate and
' mark fields in the pairing each collate type requires.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    '*==========================================================================================
    '*　　機能：接続先DBに応じた接続文字列の生成
    '*　戻り値：e
    '*  機能説明：
    '*==========================================================================================
    Private Function setDefConnectionString() As String
        ' Stays empty for any dbFileType code not listed below, so callers then receive an empty
        ' connection string.
        Dim dbConStr As String = ""
        ' dbFileType holds a code as text that picks the provider: 0 and 1 use Jet and ACE with a
        ' database password, 10 and 11 open a workbook through the Excel extended properties, 20
        ' and 21 use SQLOLEDB with Windows or user login, 30 uses OraOLEDB, and 40 and 50 use
        ' MSDASQL with a DSN.
        Select Case dbFileType.Text
            Case "0"
                ' File paths and server names are trimmed, but the user ID and password are
                ' inserted exactly as typed.
                dbConStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defFileName.Text) & ";" & "Jet OLEDB:Database Password=" & dbPasswd.Text & ";"
            Case "1"
                dbConStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defFileName.Text) & ";" & "Jet OLEDB:Database Password=" & dbPasswd.Text & ";"
            Case "10"
                dbConStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defFileName.Text) & ";" & "Extended Properties=Excel 8.0;"
            Case "11"
                ' The Excel 12 properties contain a semicolon, so Chr(34) wraps them in double
                ' quotes to keep them one property value; HDR=YES makes the first sheet row supply
                ' the column names.
                dbConStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defFileName.Text) & ";" & "Extended Properties=" & Chr(34) & "Excel 12.0;HDR=YES" & Chr(34) & ";"
            Case "20"
                ' Integrated Security=SSPI logs in with the Windows account running the program,
                ' so dbUserID and dbPasswd play no part for this code.
                dbConStr = "Provider=SQLOLEDB;Server=" & Trim(defServerName.Text) & ";Database=" & Trim(defDatabaseName.Text) & ";Persist Security Info=FALSE;Integrated Security=SSPI"
            Case "21"
                dbConStr = "PROVIDER=SQLOLEDB;Data Source=" & Trim(defServerName.Text) & ";Initial catalog=" & Trim(defDatabaseName.Text) & ";User ID=" & dbUserID.Text & ";Password=" & dbPasswd.Text & ";"
            Case "30"
                ' Only this case wraps its values in single quotes, and it leaves the server name
                ' untrimmed.
                dbConStr = "Provider=OraOLEDB.Oracle;Data Source='" & defServerName.Text & "';User ID='" & dbUserID.Text & "';Password='" & dbPasswd.Text & "'"
            Case "40"
                ' Codes 40 and 50 build the same DSN string; the field-list methods below open
                ' both through the Odbc classes instead of OleDb.
                dbConStr = "Provider=MSDASQL;DSN=" & Trim(defServerName.Text) & ";" & "UID=" & dbUserID.Text & ";PWD=" & dbPasswd.Text & ";"
            Case "50"
                dbConStr = "Provider=MSDASQL;DSN=" & Trim(defServerName.Text) & ";" & "UID=" & dbUserID.Text & ";PWD=" & dbPasswd.Text & ";"
        End Select
        Return dbConStr
    End Function
    '*==========================================================================================
    '*　　機能：添付保存フィールド設定
    '*　引数　: 対象フィールドNo
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub getAttachSaveFld(ByVal TargetNo As Short)
        Dim fldObj As Object
        Dim fldNo As Short
        Dim strSQL As String
        Dim strCon As String
        Dim conObj As System.Data.Common.DbConnection = Nothing
        Dim cmdObj As System.Data.Common.DbCommand
        Dim rstObj As System.Data.Common.DbDataReader
        Dim TargetFld As String

        ' The connection string and the provider class chosen next must agree: codes 40 and 50 go
        ' to OdbcConnection, every other code to OleDbConnection.
        strCon = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            conObj = New System.Data.Odbc.OdbcConnection(strCon)
            cmdObj = New System.Data.Odbc.OdbcCommand
        Else
            conObj = New System.Data.OleDb.OleDbConnection(strCon)
            cmdObj = New System.Data.OleDb.OleDbCommand
        End If

        Try
            cmdObj.Connection = conObj
            conObj.Open()

            ' The Jet and ACE Excel providers address a worksheet as [SheetName$], so for codes 10
            ' and 11 the table name is taken as a sheet name.
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                strSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                strSQL = "SELECT * FROM " & defTableName.Text
            End If
            cmdObj.CommandText = strSQL

            ' The reader is used only for its schema: Read is never called, so no row values are
            ' fetched, only FieldCount, column names and column types.
            rstObj = cmdObj.ExecuteReader()

            TargetFld = ""
            ' All five attachment lists and MessageFld are emptied, but only the list chosen by
            ' TargetNo is filled; a TargetNo outside 1 to 5 leaves every one of them empty.
            MessageFld.Items.Clear()
            AttachSaveField1.Items.Clear()
            AttachSaveField2.Items.Clear()
            AttachSaveField3.Items.Clear()
            AttachSaveField4.Items.Clear()
            AttachSaveField5.Items.Clear()
            For fldNo = 0 To rstObj.FieldCount - 1
                ' Only columns whose .NET type is String are offered. For a table with ID (Int32),
                ' Name (String) and Mail (String), TargetNo 2 puts Name and Mail into
                ' AttachSaveField2. For workbook sources the type is whatever the provider infers
                ' from the cells.
                If rstObj.GetFieldType(fldNo).FullName.ToString() = "System.String" Then
                    TargetFld = rstObj.GetName(fldNo)
                    Select Case TargetNo
                        Case 1
                            AttachSaveField1.Items.Add(TargetFld)
                        Case 2
                            AttachSaveField2.Items.Add(TargetFld)
                        Case 3
                            AttachSaveField3.Items.Add(TargetFld)
                        Case 4
                            AttachSaveField4.Items.Add(TargetFld)
                        Case 5
                            AttachSaveField5.Items.Add(TargetFld)
                    End Select
                End If
            Next fldNo

            rstObj.Close()
            conObj.Close()
        Catch ex As Exception
            ' Any failure while connecting or querying, such as an unknown table name, shows the
            ' provider's message and leaves the lists as far as they were cleared or filled.
            MessageBox.Show("添付保存フィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' This Close also runs after the one in the Try block; closing an already closed
            ' DbConnection does nothing, so it matters on the error path.
            If conObj IsNot Nothing Then
                conObj.Close()
            End If
        End Try
    End Sub
    '*==========================================================================================
    '*　　機能：宛先フィールド設定
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub getMessageFld()
        Dim fldObj As Object
        Dim fldNo As Short
        Dim strSQL As String
        Dim strCon As String
        Dim conObj As System.Data.Common.DbConnection = Nothing
        Dim cmdObj As System.Data.Common.DbCommand
        Dim rstObj As System.Data.Common.DbDataReader
        Dim TargetFld As String

        ' Takes the same connection, query and schema-only reading steps as getAttachSaveFld, but
        ' fills MessageFld alone.
        strCon = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            conObj = New System.Data.Odbc.OdbcConnection(strCon)
            cmdObj = New System.Data.Odbc.OdbcCommand
        Else
            conObj = New System.Data.OleDb.OleDbConnection(strCon)
            cmdObj = New System.Data.OleDb.OleDbCommand
        End If

        Try
            cmdObj.Connection = conObj
            conObj.Open()

            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                strSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                strSQL = "SELECT * FROM " & defTableName.Text
            End If
            cmdObj.CommandText = strSQL

            rstObj = cmdObj.ExecuteReader()

            TargetFld = ""
            ' Cleared on every call, so reopening the drop-down refreshes the names instead of
            ' adding duplicates.
            MessageFld.Items.Clear()

            For fldNo = 0 To rstObj.FieldCount - 1
                ' Non-text columns are left out here, as with the attachment lists.
                If rstObj.GetFieldType(fldNo).FullName.ToString() = "System.String" Then
                    TargetFld = rstObj.GetName(fldNo)
                    MessageFld.Items.Add(TargetFld)
                End If
            Next fldNo

            rstObj.Close()
            conObj.Close()
        Catch ex As Exception
            MessageBox.Show("本文出力フィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conObj IsNot Nothing Then
                conObj.Close()
            End If
        End Try
    End Sub
    '*==========================================================================================
    '*　　機能：照合フィールド設定
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub getCollateFld()
        Dim fldObj As Object
        Dim fldNo As Short
        Dim strSQL As String
        Dim strCon As String
        Dim conObj As System.Data.Common.DbConnection = Nothing
        Dim cmdObj As System.Data.Common.DbCommand
        Dim rstObj As System.Data.Common.DbDataReader
        Dim TargetFld As String

        ' Same connection and query steps as the other field readers.
        strCon = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            conObj = New System.Data.Odbc.OdbcConnection(strCon)
            cmdObj = New System.Data.Odbc.OdbcCommand
        Else
            conObj = New System.Data.OleDb.OleDbConnection(strCon)
            cmdObj = New System.Data.OleDb.OleDbCommand
        End If

        Try
            cmdObj.Connection = conObj
            conObj.Open()
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                strSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                strSQL = "SELECT * FROM " & defTableName.Text
            End If
            cmdObj.CommandText = strSQL
            rstObj = cmdObj.ExecuteReader()
            TargetFld = ""
            CollateFld.Items.Clear()

            ' Unlike getMessageFld, every column is listed whatever its type, so numeric and date
            ' columns can also be chosen for collation.
            For fldNo = 0 To rstObj.FieldCount - 1
                TargetFld = rstObj.GetName(fldNo)
                CollateFld.Items.Add(TargetFld)
            Next fldNo

            rstObj.Close()
            conObj.Close()
        Catch ex As Exception
            MessageBox.Show("照合フィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conObj IsNot Nothing Then
                conObj.Close()
            End If
        End Try
    End Sub
    '*==========================================================================================
    '*　　機能：照合結果反映フィールド設定
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub getMarkFld()
        Dim fldObj As Object
        Dim fldNo As Short
        Dim strSQL As String
        Dim strCon As String
        Dim conObj As System.Data.Common.DbConnection = Nothing
        Dim cmdObj As System.Data.Common.DbCommand
        Dim rstObj As System.Data.Common.DbDataReader
        Dim TargetFld As String

        ' Mirrors getCollateFld but fills MarkFld, so both lists carry the same column names and
        ' the chosen texts can be compared directly, as CollateTypeList_SelectedIndexChanged does.
        strCon = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            conObj = New System.Data.Odbc.OdbcConnection(strCon)
            cmdObj = New System.Data.Odbc.OdbcCommand
        Else
            conObj = New System.Data.OleDb.OleDbConnection(strCon)
            cmdObj = New System.Data.OleDb.OleDbCommand
        End If

        Try
            cmdObj.Connection = conObj
            conObj.Open()
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                strSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                strSQL = "SELECT * FROM " & defTableName.Text
            End If
            cmdObj.CommandText = strSQL
            rstObj = cmdObj.ExecuteReader()
            TargetFld = ""
            MarkFld.Items.Clear()

            For fldNo = 0 To rstObj.FieldCount - 1
                TargetFld = rstObj.GetName(fldNo)
                MarkFld.Items.Add(TargetFld)
            Next fldNo

            rstObj.Close()
            conObj.Close()
        Catch ex As Exception
            MessageBox.Show("照合結果反映フィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conObj IsNot Nothing Then
                conObj.Close()
            End If
        End Try
    End Sub
    '*==========================================================================================
    '*　　機能：保存先テーブルのオートインクリメント型フィールド存在確認
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: Cancel で保存をやめるとき False
    '*==========================================================================================
    Private Function mysqlAiCheck() As Boolean
        ' Uses classic ADODB objects rather than the ADO.NET classes of the field readers, with
        ' the same connection string.
        Dim DBConnect As New ADODB.Connection
        Dim DBRecordset As New ADODB.Recordset

        Dim sqlcmd As String

        Dim strTable As String = ""
        ' Starts as True, so only a Cancel in the prompt below makes it False; exits through the
        ' error labels return whatever value is set at that point.
        mysqlAiCheck = True

        ' The table checked is the deepest one enabled: the main table when subTableFlag is off,
        ' sub table 1 when only subTableFlag is on, sub table 2 when subTableFlag2 is on as well.
        If subTableFlag.CheckState = CheckState.Unchecked Then
            ' SHOW COLUMNS with this WHERE returns one row per column whose Extra attribute
            ' contains auto_increment, so an empty result means the table has no such column.
            sqlcmd = "SHOW COLUMNS FROM " & defTableName.Text & " WHERE Extra LIKE '%auto_increment%'"
            strTable = "メインテーブル"
        Else
            If subTableFlag2.CheckState = CheckState.Unchecked Then
                sqlcmd = "SHOW COLUMNS FROM " & subTableName.Text & " WHERE Extra LIKE '%auto_increment%'"
                strTable = "サブテーブル１"
            Else
                sqlcmd = "SHOW COLUMNS FROM " & subTableName2.Text & " WHERE Extra LIKE '%auto_increment%'"
                strTable = "サブテーブル２"

            End If
        End If
        DBConnect.ConnectionString = setDefConnectionString()


        ' A failure to open jumps straight to Err_Connect, past the close calls, since nothing is
        ' open to close.
        On Error GoTo Err_Connect
        '接続文字列の設定
        DBConnect.Open()
        On Error GoTo 0
        ' From here on, errors go to Err_Handler, which closes the connection and then falls
        ' through to the end of the function.
        On Error GoTo Err_Handler

        DBRecordset.Open(sqlcmd, DBConnect)
        ' BOF or EOF on a freshly opened recordset means no rows came back. Example: with sub
        ' table 1 selected and no auto-increment column, OK in the prompt returns True and Cancel
        ' returns False.
        If DBRecordset.BOF Or DBRecordset.EOF Then
            mysqlAiCheck = MessageBox.Show(strTable & "にオートインクリメント型のフィールドがありません。" & vbCrLf & "正しく更新できない場合がありますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.Cancel
        End If

        DBRecordset.Close()
        On Error GoTo 0

        DBConnect.Close()
        DBConnect = Nothing
        DBRecordset = Nothing
        Exit Function
Err_Handler:
        DBConnect.Close()
        DBConnect = Nothing
        DBRecordset = Nothing
Err_Connect:
    End Function
    '*==========================================================================================
    '*　　機能：ConnetList テキストファイル名のリスト更新
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub ConnectListUpdate()
        Dim CnStr As String
        Dim cnObj As New System.Data.OleDb.OleDbConnection()
        Dim cmdObj As System.Data.OleDb.OleDbCommand
        Try
            'DB接続文字列設定
            cnObj.ConnectionString = setDefNbitConnectionString()

            'データベース接続オープン
            cnObj.Open()
            'コマンド作成
            cmdObj = New OleDb.OleDbCommand()
            cmdObj.Connection = cnObj

            Dim reader As System.Data.OleDb.OleDbDataReader

            'データリーダー作成
            cmdObj.CommandText = "SELECT SettingName, MailSubject, ReceiveMethod, Validity, SettingState FROM ConnectRule ORDER BY ID;"
            ' ReceiveMethod, Validity and SettingState are turned into display text below; ID is
            ' used only to order the read.
            reader = cmdObj.ExecuteReader()

' ''初期化
            ConnectList.ListView1.FullRowSelect = True   'ラインの全行選択
            ConnectList.ListView1.GridLines = True      'グリッドの表示
            ' With Ascending sorting, the list view sorts items by their first column,
            ' SettingName, as they are added, so the shown order is not the ID order of the query.
            ConnectList.ListView1.Sorting = Windows.Forms.SortOrder.Ascending  '項目をクリック時、ソートする/しないの設定
            ConnectList.ListView1.View = Windows.Forms.View.Details             '表示方法(後述)
            ' Cleared first so that each refresh replaces the rows instead of appending to them.
            ConnectList.ListView1.Items.Clear()

            Dim MailSubjectStr As String
            Dim settingName As String
            Dim receiveMethodStr As String
            Dim validityStr As String
            While reader.Read()
                settingName = reader("SettingName").ToString
                MailSubjectStr = reader("MailSubject").ToString
                receiveMethodStr = "メールサーバー"
                ' ReceiveMethod 0 means mail server and every other value shows as eml file; the
                ' assignment just above is only a default.
                If reader("ReceiveMethod") = 0 Then
                    receiveMethodStr = "メールサーバー"
                Else
                    receiveMethodStr = "emlファイル"
                End If
                validityStr = "有効"
                ' SettingState is checked before Validity: null or -1 shows 不可 whatever Validity
                ' holds; otherwise True shows 有効 and False 無効. Example: SettingState 0 with
                ' Validity True gives 有効; SettingState -1 with Validity True gives 不可.
                If IsDBNull(reader("SettingState")) Then
                    validityStr = "不可"
                Else
                    If reader("SettingState") = -1 Then
                        validityStr = "不可"
                    Else
                        If reader("Validity") = True Then
                            validityStr = "有効"
                        Else
                            validityStr = "無効"
                        End If
                    End If
                End If
                ' Columns are name, subject, receive method and state, so SubItems(3) in the loop
                ' below is the state text.
                Dim item As String() = {settingName, MailSubjectStr, receiveMethodStr, validityStr}
                ConnectList.ListView1.Items.Add(New ListViewItem(item))
            End While

            ''データリーダーのクローズ
            reader.Close()

            Dim i As Integer
            ' Highlighting runs after all rows are added and matches the display text, so only
            ' rows shown as 有効 turn gold.
            For i = 0 To CShort(ConnectList.ListView1.Items.Count) - 1
                If ConnectList.ListView1.Items(i).SubItems(3).Text = "有効" Then
                    ConnectList.ListView1.Items(i).BackColor = Color.Gold
                End If
            Next

        Catch ex As Exception
            ' A failure while opening or reading leaves the list as filled up to that point;
            ' Finally still closes the connection.
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cnObj Is Nothing Then
                cnObj.Close()
            End If
        End Try
    End Sub
    '*==========================================================================================
    '*　　機能：メール件名選択肢リスト取得
    '*　引数　: なし
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub getSubjectList()
        Dim strSQL As String
        Dim validityStr As String

        ' Opens the settings file directly through ADODB with the ACE provider, not through
        ' setDefNbitConnectionString as ConnectListUpdate does.
        Dim conObj As New ADODB.Connection

        'データベースオープン
        conObj.Open("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defNbitFile))

        'テーブルオープン
        rst = New ADODB.Recordset
        ' rst is not declared here; it is a form-level recordset and is closed again before this
        ' method returns.
        strSQL = "SELECT MailSubject,Validity FROM ConnectRule ORDER BY ID;"
        rst.Open(strSQL, conObj, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' The list is cleared, and rows with a null subject are skipped below, so such rules do
        ' not appear at all.
        ConnectList.ListView1.Items.Clear()
        Do While Not rst.EOF
            If Not IsDBNull(rst.Fields("MailSubject").Value) Then
                If rst.Fields("Validity").Value = True Then
                    validityStr = "有効"
                Else
                    validityStr = "無効"
                End If
                ' A new ListViewItem holds one subitem, the item itself, so Count is 1 and the
                ' Insert branch adds the second column; the other branch applies only to an item
                ' that already has more columns.
                Dim subjectItem As ListViewItem = ConnectList.ListView1.Items.Add("")
                subjectItem.Text = rst.Fields("MailSubject").Value
                If subjectItem.SubItems.Count > 1 Then
                    subjectItem.SubItems(1).Text = validityStr
                Else
                    subjectItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, validityStr))
                End If

            End If
            ' MoveNext runs for skipped rows too; without it, a row with a null subject would loop
            ' forever.
            rst.MoveNext()
        Loop
        'クローズ
        rst.Close()

        'データベースクローズ
        conObj.Close()
    End Sub
    '*==========================================================================================
    '*　　機能：照合フィールドの選択が解除された場合の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub CollateFld_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CollateFld.SelectedIndexChanged
        ' Under Option Strict Off a nonzero Len counts as True, so any nonempty mark field is
        ' cleared whenever the collate field changes, forcing the pair to be chosen again.
        If Len(MarkFld.Text) Then MarkFld.Text = ""
    End Sub
    '*==========================================================================================
    '*　　機能：照合種別が変更された場合の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub CollateTypeList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CollateTypeList.SelectedIndexChanged
        ' CollateType stores the list position as text, so positions 0, 1 and 2 become "0", "1"
        ' and "2"; no selection gives "-1", which matches no case below.
        CollateType.Text = CollateTypeList.SelectedIndex.ToString()

        ' The check is skipped only when both fields are empty; if just one is set, the comparison
        ' below treats the empty one as a different value.
        If Len(MarkFld.Text) = 0 And Len(CollateFld.Text) = 0 Then
            Exit Sub
        End If
        Select Case CollateType.Text
            ' Types 0 and 2 need the mark field to differ from the collate field. Example: both
            ' set to Status with type 0 clears both and warns; Status and Result pass.
            Case "0", "2"
                If MarkFld.Text = CollateFld.Text Then
                    CollateFld.Text = ""
                    MarkFld.Text = ""
                    MessageBox.Show("照合結果反映フィールドは照合フィールドと別でなければなりません。" & vbCrLf & _
                                    "照合結果反映フィールドと照合フィールドの設定をクリアしました。", _
                                    _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Case "1"
                ' Type 1 needs the same field in both, so a collate field of Status with an empty
                ' mark field counts as different and both are cleared.
                If MarkFld.Text <> CollateFld.Text Then
                    CollateFld.Text = ""
                    MarkFld.Text = ""
                    MessageBox.Show("照合結果反映フィールドは照合フィールドと同じでなければなりません。" & vbCrLf & _
                                    "照合結果反映フィールドと照合フィールドの設定をクリアしました。", _
                                    _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If
        End Select
    End Sub
    '*==========================================================================================
    '*　　機能：未読メールのみ処理のチェックボックスを選択時の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub NewMsgOnly_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NewMsgOnly.MouseDown
        '既読メールもエクスポートするオプションが設定された場合の確認
        If NewMsgOnly.CheckState = CheckState.Unchecked Then
            ' The prompt appears only while the box is unchecked; OK checks it and Cancel leaves
            ' it unchecked. The box does not toggle itself (AutoCheck is off), so a click on a
            ' checked box unchecks it here.
            If MessageBox.Show("未読メールのみ処理しますがよろしいですか？", _
                                _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                'はいの場合はそのままチェックする
                NewMsgOnly.CheckState = CheckState.Checked
            Else
                'いいえの場合はチェックを解除する
                NewMsgOnly.CheckState = CheckState.Unchecked
            End If
        Else
            NewMsgOnly.CheckState = CheckState.Unchecked
        End If
    End Sub
    '*==========================================================================================
    '*　　機能：宛先ドロップダウン時の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub MessageFld_DropDown(sender As Object, e As System.EventArgs) Handles MessageFld.DropDown
        '宛先フィールド設定
        getMessageFld()
    End Sub
    '*==========================================================================================
    '*　　機能：CSV出力設定編集（グリッド呼出）時の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub subCsvEdit_Click(sender As Object, e As System.EventArgs) Handles subCsvEdit.Click
        ' Both a table name and a definition file are needed before the grid editor opens; each
        ' check warns and returns without opening anything.
        If defTableName.Text.Length = 0 Then
            MessageBox.Show("先にテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If ExcelFileName.Text.Trim() = "" Then
            MessageBox.Show("先に参照ボタンをクリックして編集する定義ファイルを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' ExcelFileFlag and csvDefFileName are set before ShowDialog so they hold the edit target
        ' while FGrid is open; ShowDialog returns only when the grid closes.
        ExcelFileFlag.Text = 1
        csvDefFileName = ExcelFileName.Text.Trim
        FGrid.ShowDialog()
    End Sub
    '*==========================================================================================
    '*　　機能：キャンセルボタン押下時の処理
    '*　引数　: なし
    '*  機能説明：
    '*　戻り値: なし
    '*==========================================================================================
    Private Sub CancelButton_Renamed_Click(sender As Object, e As System.EventArgs) Handles CancelButton_Renamed.Click
        Me.Close()
    End Sub
    '*==========================================================================================
    '*　　機能：受信メール設定名がすでに存在する場合、上書きを許可するかどうかチェック
    '*　戻り値：-1:エラー、0:許可します、1:許可しません
    '*  機能説明：
    '*==========================================================================================
    Private Function ChkSetting() As Short
        ' Stays 0 unless the count finds another rule with the same name.
        Dim intResult As Integer = 0

        Try

            '登録済みかどうかのチェックを行って処理
            '要求された上書きが許可されるかどうかを決定
            '   上書き許可_登録モードがTrueの時点でFalse
            '   上書き許可_登録モードがFalseの時点でTrue
            Dim connectionObject As New System.Data.OleDb.OleDbConnection ' A connection to the data store
            Dim commandObject As New System.Data.OleDb.OleDbCommand       ' A command on that connection

            ' 問い合わせのコマンドを作成する。
            connectionObject.ConnectionString = setDefNbitConnectionString()
            connectionObject.Open()
            commandObject.Connection = connectionObject
            ' OleDb binds ? by position, so the name given to the parameter plays no part in
            ' matching.
            ' In edit mode (1) the row with the rule's own ID is the rule itself and does not count;
            ' a new rule (0) or a copy (2) has no row yet, so every row with the name counts.
            commandObject.CommandText = "SELECT Count(*) FROM ConnectRule WHERE SettingName = ? AND ID <> ?;"
            commandObject.Parameters.AddWithValue("@SettingName", SettingName.Text)
            commandObject.Parameters.AddWithValue("@ID", If(intFRegistOpenMode = 1, CInt(Val(ID.Text)), -1))
            ' Count(*) arrives as an Object and, with Option Strict Off, is converted to Integer
            ' on assignment.
            Dim myCount As Integer = commandObject.ExecuteScalar()  ' Get a single value from that query
            connectionObject.Close()

            If (myCount > 0) Then
                ' Any other rule with this name refuses, in every mode.
                intResult = 1
            Else
                intResult = 0
            End If

            ChkSetting = intResult

        Catch ex As Exception
            ' Any exception, including a failure to open or query the settings store, returns -1
            ' instead of 0 or 1.
            ChkSetting = -1
        End Try
    End Function
End Class
