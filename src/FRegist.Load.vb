' Loads one saved mail-receiving setting from the ConnectRule table into this form's controls,
' then derives the dependent screen state from those values. FRegist_Load opens the settings
' database and copies each column of the row whose SettingName equals TargetSetting into a
' control, decrypting stored passwords through Cryptogram and OrgPasswd. It then fills the
' DatabaseType and Charset lists and calls FRegist_Activation last. FRegist_Activation reads back
' the code values Load left in controls such as subMode and dbFileType and turns them into
' radio-button and combo-box selections, so it must run after Load has filled them.
' getTableNamePostgre separately lists PostgreSQL user tables into a given combo box over ODBC.
Partial Class FRegist
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Fills TargetComboBox with the table names of the database reached through
    ''' setDefConnectionString. The box is cleared only after the query has returned a reader, so if
    ''' the connection or the query fails it keeps its old items and the user gets a message
    ''' instead.
    ''' </summary>
    Private Sub getTableNamePostgre(TargetComboBox As System.Windows.Forms.ComboBox)
        'ODBC接続オブジェクト生成
        Dim TargetConnection As New System.Data.Odbc.OdbcConnection
        Dim sql_str As String
        Dim compodbccmd As System.Data.Odbc.OdbcCommand
        Dim comodbcdata As System.Data.Odbc.OdbcDataReader

        Try
            TargetConnection.ConnectionString = setDefConnectionString()
            '接続開始
            TargetConnection.Open()

            ' LIKE 'pg%' drops every table whose name starts with "pg", catalog or not, while
            ' information_schema tables are dropped by schema; the server does the sorting.
            sql_str = "select tablename from pg_tables where not tablename like 'pg%' and not schemaname = 'information_schema' order by tablename;"

            compodbccmd = New System.Data.Odbc.OdbcCommand()
            '(2)SQL文の登録 
            compodbccmd.Connection = TargetConnection
            compodbccmd.CommandText = sql_str
            comodbcdata = compodbccmd.ExecuteReader()

            TargetComboBox.Items.Clear()
            While comodbcdata.Read()
                ' Only the first column is read, and no schema is kept, so a name that exists in
                ' two schemas is added to the box twice.
                Dim str As String = comodbcdata(0).ToString
                TargetComboBox.Items.Add(str)
            End While
            ' The reader is closed here only on the success path; the Finally closes the
            ' connection on every path.
            comodbcdata.Close()
        Catch e As Exception
            'エラーメッセージを表示する
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました",
                _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            '閉じる
            If TargetConnection IsNot Nothing Then
                TargetConnection.Close()
            End If
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turns the code values that FRegist_Load left in controls into visible selections, then sets
    ''' up the registration form and shows its first tab. Any exception is swallowed without a
    ''' message, which also skips setRegistForm and the tab switch.
    ''' </summary>
    Private Sub FRegist_Activation()

        Try

            ' Re-runs the CheckedChanged handler of whichever receive-mode button is checked, with
            ' that button as sender, so the controls that depend on the mode are set even though
            ' no check event fired; with none checked it runs the RcvMode1 handler without
            ' checking RcvMode1.
            If RcvMode1.Checked = True Then
                RcvMode1_CheckedChanged(RcvMode1, New System.EventArgs())
            ElseIf RcvMode2.Checked = True Then
                RcvMode2_CheckedChanged(RcvMode2, New System.EventArgs())
            ElseIf RcvMode3.Checked = True Then
                RcvMode3_CheckedChanged(RcvMode3, New System.EventArgs())
            ElseIf RcvMode4.Checked = True Then
                RcvMode4_CheckedChanged(RcvMode4, New System.EventArgs())
            Else
                RcvMode1_CheckedChanged(RcvMode1, New System.EventArgs())
            End If

            ' Only receive mode 2 takes an Excel file name; the two OLE colours here are the same
            ' enabled/disabled pair used for every optional field in this form.
            If RcvMode2.Checked = True Then
                'Excelファイル名
                ExcelFileName.Enabled = True
                ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483643)
            Else
                '処理対象テーブル(EXCELファイル)
                ExcelFileName.Enabled = False
                ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
            End If

            ' subMode holds the SubjectMode column. Empty text and 1 both select Option3, 0
            ' selects Option4 and 2 selects Option5. Val reads leading digits only, so "abc" gives
            ' 0 and picks Option4, while a value such as 3 matches no branch and leaves all three
            ' options as they were.
            If subMode.Text = "" Then
                '件名照合モード
                Option3.Checked = True
                Option4.Checked = False
                Option5.Checked = False
            Else
                If Val(subMode.Text) = 1 Then
                    Option3.Checked = True
                    Option4.Checked = False
                    Option5.Checked = False
                ElseIf Val(subMode.Text) = 0 Then
                    Option3.Checked = False
                    Option4.Checked = True
                    Option5.Checked = False
                ElseIf Val(subMode.Text) = 2 Then
                    Option3.Checked = False
                    Option4.Checked = False
                    Option5.Checked = True
                End If
            End If
            ' Val returns a Double, and the whole-number codes compared below are exact in a
            ' Double, so the equality tests are safe for them.
            Dim iFType As Double
            If String.IsNullOrEmpty(dbFileType.Text) = True Then
                '処理対象データベース種別
                DatabaseType.Text = ""
            Else
                ' Codes map as follows: 0/1 Access, 10/11 Excel, 20/21 SQL Server, 30 Oracle, 40
                ' MySQL, 50 PostgreSQL. Any other code leaves DatabaseType unchanged, and non-numeric text gives
                ' 0. These strings must stay identical to the items added in FRegist_Load.
                iFType = Val(dbFileType.Text)
                If iFType = 0 Then
                    DatabaseType.Text = "Access2000-2003(*.md*)"
                ElseIf iFType = 1 Then
                    DatabaseType.Text = "Access2007-2016(*.accd*)"
                ElseIf iFType = 10 Then
                    DatabaseType.Text = "Excel2000-2003(*.xl*)"
                ElseIf iFType = 11 Then
                    DatabaseType.Text = "Excel2007-2016(*.xls*)"
                ElseIf iFType = 20 Then
                    DatabaseType.Text = "SQL Server(NT認証)"
                ElseIf iFType = 21 Then
                    DatabaseType.Text = "SQL Server(SQL Server認証)"
                ElseIf iFType = 30 Then
                    DatabaseType.Text = "Oracle"
                ElseIf iFType = 40 Then
                    DatabaseType.Text = "MySQL(ODBCデータソース)"
                ElseIf iFType = 50 Then
                    DatabaseType.Text = "PostgreSQL(ODBCデータソース)"
                End If
            End If

            '登録フォームの設定
            setRegistForm()
            '登録フォームタブのみを表示
            SSTab1.SelectedIndex = 0

        Catch ex As System.Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Fills the form from the setting named by TargetSetting, or with new-setting defaults when
    ''' that is empty, then builds the two lists, sets up the attachment fields and hands over to
    ''' FRegist_Activation.
    ''' </summary>
    Private Sub FRegist_Load(ByVal eventSender As System.Object,
                             ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim str As String

        ' Every matched row lands in the DataTable named T_Setting inside this DataSet, which the
        ' loop below reads.
        Dim MyDs As New System.Data.DataSet("T_Setting") '設定メール項目
        Dim MyCn As New System.Data.OleDb.OleDbConnection
        Dim MyCmd As New System.Data.OleDb.OleDbCommand
        Dim cnodbcstring As String

        Dim myCoding As System.Text.EncodingInfo
        '接続文字列の設定
        Try
            '全てのデータテーブルを更新
            MyCn.ConnectionString = setDefNbitConnectionString()
            MyCmd.Connection = MyCn

            ' Because Open comes before FormDataClear, a failure to open skips the clear and
            ' leaves the controls as they were; after the clear, any column the loop does not
            ' reach keeps its cleared value.
            MyCn.Open()
            FormDataClear()

            '設定名称が正しいものか確認
            If TargetSetting <> "" Then
                TargetSetting = Replace(TargetSetting, "'", "'")
                ' OLE DB binds parameters by position, so the "?" name given to AddWithValue is
                ' ignored and TargetSetting fills the single placeholder as a value, with no
                ' quoting needed.
                cnodbcstring = "SELECT * FROM ConnectRule" &
                                " WHERE (((ConnectRule.SettingName)=?));"

                Dim MyDA As New System.Data.OleDb.OleDbDataAdapter(cnodbcstring, MyCn)
                MyDA.SelectCommand.Parameters.AddWithValue("?", TargetSetting)

                ' With no matching row the table is empty, the loop never runs and the controls
                ' keep what FormDataClear left; with several matches each row is copied in turn
                ' and the last one wins.
                MyDA.Fill(MyDs, "T_Setting")
                '設定名称に該当するデータを設定内容から抽出

                For Each MyDr As DataRow In MyDs.Tables("T_Setting").Rows
                    ' Several columns below are read with no DBNull check: the Boolean flags,
                    ' Pop3Port, MarkFld, CollateFld, MessageFld, SubjectMode, ServerName and
                    ' dbPassword. A null in any of them throws into the Catch, which reports it. That skips
                    ' every field after it, but the connection is still closed and the list setup
                    ' after the Try still runs.
                    ID.Text = CStr(MyDr("ID"))
                    ' Open mode 2 makes a copy: the stored name gets a fixed suffix appended,
                    ' while ID is still taken from the source row.
                    If intFRegistOpenMode = 2 Then
                        '新規作成&その他
                        SettingName.Text = MyDr("SettingName") & "のコピー"
                    Else
                        SettingName.Text = MyDr("SettingName") '設定名
                    End If
                    '受信方式
                    If Not IsDBNull(MyDr("ReceiveMethod")) Then
                        RcvMethod.Text = MyDr("ReceiveMethod")
                    Else
                        ' The Integer 0 becomes the text "0" through implicit conversion, the same
                        ' value a new setting gets.
                        RcvMethod.Text = 0
                    End If
                    If Not IsDBNull(MyDr("Pop3Server")) Then
                        'POP3サーバー
                        POP3Server.Text = MyDr("Pop3Server")
                    Else
                        POP3Server.Text = ""
                    End If
                    If Not IsDBNull(MyDr("Pop3Account")) Then
                        'POP3アカウント名
                        POP3Account.Text = MyDr("Pop3Account")
                    Else
                        POP3Account.Text = ""
                    End If

                    ' Each stored password goes through the same three steps: set CryptFlag to
                    ' "Pass", pass the stored text to Cryptogram.Decrypt, then read the result
                    ' from OrgPasswd. The result comes back through that shared field rather than
                    ' a return value, so the steps must stay in this order with no other Decrypt
                    ' call between them.
                    If Not IsDBNull(MyDr("Pop3Password")) Then
                        CryptFlag = "Pass"
                        str = CStr(MyDr("Pop3Password"))
                        Cryptogram.Decrypt(str)
                        'POP3パスワード
                        POP3PassWord.Text = OrgPasswd
                    Else
                        POP3PassWord.Text = ""
                    End If
                    If Not IsDBNull(MyDr("ConvertFolder")) Then
                        FileFolder.Text = MyDr("ConvertFolder")
                    Else
                        FileFolder.Text = ""
                    End If

                    '有効
                    If MyDr("Validity") = True Then
                        Validity.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        Validity.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If

                    '件名
                    If Not IsDBNull(MyDr("MailSubject")) Then
                        subject.Text = MyDr("MailSubject")
                    Else
                        subject.Text = ""
                    End If
                    'メール削除
                    If MyDr("mailDelete") = True Then
                        MailDelete.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    '新着のみ
                    If MyDr("NewMsgOnly") = True Then
                        NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    'HTMLメール対応
                    If MyDr("ContentTypeCheck") = True Then
                        ' With HTML handling on, Charset is editable and falls back to iso-2022-jp
                        ' when no charset is stored; with it off the box is emptied and greyed.
                        ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Checked
                        '文字エンコード
                        If IsDBNull(MyDr("CharsetText")) Then
                            Charset.Text = "iso-2022-jp"
                        Else
                            Charset.Text = MyDr("CharsetText")
                        End If
                        Charset.Enabled = True
                        Charset.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483643)
                    Else
                        ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
                        '文字エンコード
                        Charset.Text = ""
                        Charset.Enabled = False
                        Charset.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                    End If
                    'ヘッダからの抽出("<PRE>","</PRE>"）
                    If MyDr("HeaderPickOut") = True Then
                        HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If

                    '受信モード
                    If Not IsDBNull(MyDr("TableMode")) AndAlso MyDr("TableMode") = 4 Then
                        Validity.Text = "この受信メール設定を有効にする（照合モード）"
                    Else
                        Validity.Text = "この受信メール設定を有効にする"
                    End If
                    '抽出に使う区切り文字
                    If Not IsDBNull(MyDr("Separator")) Then
                        ' Separator is a numeric code: 1 to 5 are half-width marks, 11 to 15 their
                        ' full-width forms and 21 a full-width closing bracket. The code text
                        ' stays in MarkType and MarkList gets the display string; any other number
                        ' leaves MarkList as cleared, and non-numeric text makes Integer.Parse
                        ' throw into the Catch.
                        MarkType.Text = MyDr("Separator")
                        If Integer.Parse(MarkType.Text) = 1 Then '":"
                            MarkList.Text = ": (半角ｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 2 Then '";"
                            MarkList.Text = "; (半角ｾﾐｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 3 Then '"="
                            MarkList.Text = "= (半角ｲｺｰﾙ)"
                        ElseIf Integer.Parse(MarkType.Text) = 4 Then '"-"
                            MarkList.Text = "- (半角ﾊｲﾌﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 5 Then '"]"
                            MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
                        ElseIf Integer.Parse(MarkType.Text) = 11 Then '"："
                            MarkList.Text = "： (全角ｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 12 Then '"；"
                            MarkList.Text = "； (全角ｾﾐｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 13 Then '"＝"
                            MarkList.Text = "＝ (全角ｲｺｰﾙ)"
                        ElseIf Integer.Parse(MarkType.Text) = 14 Then '"－"
                            MarkList.Text = "－ (全角ﾊｲﾌﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 15 Then '"］"
                            MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
                        ElseIf Integer.Parse(MarkType.Text) = 21 Then '"】"
                            MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)"
                        End If
                    Else
                        MarkType.Text = ""
                        MarkList.Text = ""
                    End If

                    '照合順
                    If Not IsDBNull(MyDr("CollateType")) Then
                        CollateType.Text = MyDr("CollateType")
                    Else
                        CollateType.Text = ""
                    End If
                    '処理対象データベース(Access)
                    If Not IsDBNull(MyDr("dbFileType")) Then
                        ' The raw numeric code is kept here; FRegist_Activation later maps it to a
                        ' DatabaseType entry.
                        dbFileType.Text = MyDr("dbFileType")
                    Else
                        dbFileType.Text = ""
                    End If

                    '処理対象データベースファイル名
                    If Not IsDBNull(MyDr("FileName")) Then
                        defFileName.Text = MyDr("FileName")
                    Else
                        defFileName.Text = ""
                    End If

                    '処理対象テーブル(Access)
                    If Not IsDBNull(MyDr("TableName")) Then
                        defTableName.Text = MyDr("TableName")
                    Else
                        defTableName.Text = ""
                    End If
                    '処理対象テーブル(EXCELファイル)
                    If Not IsDBNull(MyDr("ExcelFileName")) Then
                        ExcelFileName.Text = MyDr("ExcelFileName")
                    Else
                        ExcelFileName.Text = ""
                    End If
                    '受信モード
                    If Not IsDBNull(MyDr("TableMode")) Then
                        ' After the Try, the text "3" in ReceiveMode limits DatabaseType to Access
                        ' and the server databases, leaving out Excel.
                        ReceiveMode.Text = MyDr("TableMode")
                    Else
                        ReceiveMode.Text = ""
                    End If

                    If MyDr("TeigiOption") = True Then
                        RM2Option.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        RM2Option.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    ' The first sub-table's Excel browse button is disabled when no main Excel
                    ' file is stored; nothing in this file enables it again.
                    If ExcelFileName.Text = "" Then
                        OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
                    End If

                    'サブテーブル１
                    If MyDr("subTableFlag") = True Then
                        subLinkName.Text = CStr(MyDr("subLinkName"))
                        subExcelFileName.Text = CStr(MyDr("subExcelFileName"))
                        subTableName.Text = CStr(MyDr("subTableName"))
                        mainLinkName.Text = CStr(MyDr("mainLinkName"))
                        subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked
                        subTableFlag.Enabled = True
                    Else
                        subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked  '登録時に"0"を格納する
                        subTableFlag.Enabled = False
                        'サブテーブル１EXCEL
                        subExcelFileName.Enabled = False
                        subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'サブテーブル１
                        subTableName.Enabled = False
                        subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'リンク元1
                        subLinkName.Enabled = False
                        subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'リンク先1
                        mainLinkName.Enabled = False
                        mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        '次へボタン1
                        subCsv1Edit.Enabled = False
                        subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
                        subTableFlag2.Enabled = False
                    End If

                    'サブテーブル2
                    If MyDr("subTableFlag2") = True Then
                        subTable2LinkName.Text = CStr(MyDr("subTable2LinkName"))
                        subExcelFileName2.Text = CStr(MyDr("subExcelFileName2"))
                        subTableName2.Text = CStr(MyDr("subTableName2"))
                        subTable1LinkName.Text = CStr(MyDr("subTable1LinkName"))
                        subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked
                        subTableFlag2.Enabled = True
                    Else
                        'サブテーブル2EXCEL
                        subExcelFileName2.Enabled = False
                        subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'サブテーブル2
                        subTableName2.Enabled = False
                        subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'リンク元2
                        subTable2LinkName.Enabled = False
                        subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        'リンク先2
                        subTable1LinkName.Enabled = False
                        subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483633)
                        '次へボタン2
                        OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
                        subCsv2Edit.Enabled = False
                    End If

                    'POP3ポート番号
                    POP3Port.Text = CStr(MyDr("Pop3Port"))
                    'SSL接続チェック***
                    'POP3SSL
                    If MyDr("POPSSL") = True Then
                        SSLCheck.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        SSLCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    'Apop
                    If MyDr("Apop") = True Then
                        ApopCheck.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        ApopCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    'MarkFld
                    MarkFld.Text = CStr(MyDr("MarkFld"))
                    'CollateFld
                    CollateFld.Text = CStr(MyDr("CollateFld"))
                    'MessageFld
                    MessageFld.Text = CStr(MyDr("MessageFld"))

                    '件名照合モード
                    '1:先頭一致 0:任意一致 2:末尾一致
                    subMode.Text = CStr(MyDr("SubjectMode"))
                    'MDBサーバー名<---新規追加
                    defServerName.Text = CStr(MyDr("ServerName"))
                    'データベース<---新規追加
                    If Not IsDBNull(MyDr("DatabaseName")) Then
                        defDatabaseName.Text = CStr(MyDr("DatabaseName"))
                    Else
                        defDatabaseName.Text = ""
                    End If
                    If MyDr("dbPassword") <> "" Then
                        CryptFlag = "Pass"
                        str = CStr(MyDr("dbPassword"))
                        Cryptogram.Decrypt(str)
                        'データベースパスワード<---新規追加
                        dbPasswd.Text = OrgPasswd
                    Else
                        dbPasswd.Text = ""
                    End If

                    If Not IsDBNull(MyDr("dbUserID")) Then
                        'データベースユーザー（特にOracle)<---新規追加
                        dbUserID.Text = CStr(MyDr("dbUserID"))
                    Else
                        dbUserID.Text = ""
                    End If

                    If Not IsDBNull(MyDr("AttachFolder")) Then
                        '添付ファイル保存フォルダ<---新規追加
                        AttachSaveFolder.Text = CStr(MyDr("AttachFolder"))
                    Else
                        AttachSaveFolder.Text = ""
                    End If
                    If Not IsDBNull(MyDr("AttachField1")) Then
                        AttachSaveField1.Text = CStr(MyDr("AttachField1"))
                    Else
                        AttachSaveField1.Text = ""
                    End If
                    If Not IsDBNull(MyDr("AttachField2")) Then
                        AttachSaveField2.Text = CStr(MyDr("AttachField2"))
                    Else
                        AttachSaveField2.Text = ""
                    End If
                    If Not IsDBNull(MyDr("AttachField3")) Then
                        AttachSaveField3.Text = CStr(MyDr("AttachField3"))
                    Else
                        AttachSaveField3.Text = ""
                    End If
                    If Not IsDBNull(MyDr("AttachField4")) Then
                        AttachSaveField4.Text = CStr(MyDr("AttachField4"))
                    Else
                        AttachSaveField4.Text = ""
                    End If
                    If Not IsDBNull(MyDr("AttachField5")) Then
                        AttachSaveField5.Text = CStr(MyDr("AttachField5"))
                    Else
                        AttachSaveField5.Text = ""
                    End If

                    '異常終了時にメールを発信する
                    If MyDr("SendErrorMail") = True Then
                        SendErrorMail.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        SendErrorMail.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    'FromAddress
                    If Not IsDBNull(MyDr("FromAddress")) Then
                        FromAddress.Text = CStr(MyDr("FromAddress"))
                    Else
                        FromAddress.Text = ""
                    End If
                    'ToAddress
                    If Not IsDBNull(MyDr("ToAddress")) Then
                        ToAddress.Text = CStr(MyDr("ToAddress"))
                    Else
                        ToAddress.Text = ""
                    End If
                    'SMTPServer
                    If Not IsDBNull(MyDr("SMTPServer")) Then
                        SMTPServer.Text = CStr(MyDr("SMTPServer"))
                    Else
                        SMTPServer.Text = ""
                    End If
                    'SMTPAuth
                    If MyDr("SMTPAuth") = True Then
                        SMTPAuth.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        SMTPAuth.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    'SMTPAccount
                    If Not IsDBNull(MyDr("SMTPAccount")) Then
                        SMTPAccount.Text = CStr(MyDr("SMTPAccount"))
                    Else
                        SMTPAccount.Text = ""
                    End If
                    'SMTPPasswd
                    If Not IsDBNull(MyDr("SMTPPasswd")) Then
                        CryptFlag = "Pass"
                        str = CStr(MyDr("SMTPPasswd"))
                        Cryptogram.Decrypt(str)
                        'SMTPパスワード
                        SMTPPasswd.Text = OrgPasswd
                    Else
                        SMTPPasswd.Text = ""
                    End If
                    'SMTPPort
                    If Not IsDBNull(MyDr("SMTPPort")) Then
                        SMTPPort.Text = CStr(MyDr("SMTPPort"))
                    Else
                        ' A missing SMTP port falls back to 587, the same default a new setting
                        ' gets.
                        SMTPPort.Text = "587"
                    End If

                Next MyDr
            Else
                ' For a new setting only these defaults are set and every other control keeps what
                ' FormDataClear gave it; 110 and 587 are the standard POP3 and SMTP submission
                ' ports.
                RcvMode1.Checked = True
                POP3Port.Text = "110"
                RcvMethod.Text = "0"
                SMTPPort.Text = "587"
            End If

        Catch ex As System.Exception
            'エラーメッセージを表示する
            MessageBox.Show("設定内容の読込時にエラーが発生しました",
                _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            ' Closes the settings connection on success and on error alike; the DataSet already
            ' holds the rows, so nothing below needs the connection.
            If MyCn IsNot Nothing Then
                MyCn.Close()
            End If
        End Try

        ' Receive mode "3" gets seven entries, without the two Excel types; any other mode, empty
        ' included, gets all nine.
        If ReceiveMode.Text = "3" Then
            DatabaseType.Items.Clear()
            DatabaseType.Items.Add("Access2007-2016(*.accd*)")
            DatabaseType.Items.Add("Access2000-2003(*.md*)")
            DatabaseType.Items.Add("SQL Server(NT認証)")
            DatabaseType.Items.Add("SQL Server(SQL Server認証)")
            DatabaseType.Items.Add("Oracle")
            'Oracle Mysqlを追加
            DatabaseType.Items.Add("MySQL(ODBCデータソース)")
            DatabaseType.Items.Add("PostgreSQL(ODBCデータソース)")
        Else
            DatabaseType.Items.Clear()
            DatabaseType.Items.Add("Access2007-2016(*.accd*)")
            DatabaseType.Items.Add("Access2000-2003(*.md*)")
            DatabaseType.Items.Add("Excel2007-2016(*.xls*)")
            DatabaseType.Items.Add("Excel2000-2003(*.xl*)")
            DatabaseType.Items.Add("SQL Server(NT認証)")
            DatabaseType.Items.Add("SQL Server(SQL Server認証)")
            DatabaseType.Items.Add("Oracle")
            'Oracle Mysqlを追加
            DatabaseType.Items.Add("MySQL(ODBCデータソース)")
            DatabaseType.Items.Add("PostgreSQL(ODBCデータソース)")
        End If

        Charset.Items.Clear()
        Charset.BeginUpdate()
        ' Charset offers the name of every encoding that Encoding.GetEncodings reports on this
        ' machine; BeginUpdate and EndUpdate keep the box from redrawing once per added item.
        For Each myCoding In System.Text.Encoding.GetEncodings
            myCoding.GetEncoding()
            Charset.Items.Add(myCoding.Name)
        Next
        Charset.EndUpdate()

        '添付フォルダ関連処理
        If String.IsNullOrEmpty(AttachSaveFolder.Text) = True Then  '空の場合
            '添付フォルダフィールド名
            AttachSaveField1.Text = ""
            AttachSaveField2.Text = ""
            AttachSaveField3.Text = ""
            AttachSaveField4.Text = ""
            AttachSaveField5.Text = ""
            AttachSaveField1.Enabled = False
            AttachSaveField2.Enabled = False
            AttachSaveField3.Enabled = False
            AttachSaveField4.Enabled = False
            AttachSaveField5.Enabled = False
        Else
            AttachSaveField1.Enabled = True
            AttachSaveField2.Enabled = True
            AttachSaveField3.Enabled = True
            AttachSaveField4.Enabled = True
            AttachSaveField5.Enabled = True
        End If

        ' FRegist_Activation must come last because it reads subMode and dbFileType, filled above,
        ' and sets DatabaseType.Text against the list just built.
        strReadMail = ""
        FRegist_Activation()
    End Sub
End Class
