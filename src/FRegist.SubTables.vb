' Keeps the registration form's sub-table (join) settings consistent and loads choices into them
' from the configured data source. The text in dbFileType.Text is shared by every data-access
' handler here: it decides whether ODBC or OLE DB is used, how a table is named in SQL, and which
' helper loads table names. Table-name drop-downs need defFileName or defServerName filled in
' first, and link-column drop-downs need a sub-table name already chosen, because each list is
' built at drop-down time. The check boxes chain: the second sub-table can only be switched on
' while the first one is enabled. The remaining handlers turn numeric codes in hidden text fields
' into radio buttons or display text, and back.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.Common

Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------------Dislpay
    '連結モードテキスト変更-----------------------------------------------------------------Event
    Private Sub subMode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subMode.TextChanged
        ' Maps the stored join mode to the three radio buttons: "1" selects Option3, "0" selects
        ' Option4 and "2" selects Option5, so the text order does not follow the button order. Any
        ' other text leaves all three buttons as they were.
        Try
            If subMode.Text = "1" Then
                Option3.Checked = True
                Option4.Checked = False
                Option5.Checked = False
            ElseIf subMode.Text = "0" Then
                Option3.Checked = False
                Option4.Checked = True
                Option5.Checked = False
            ElseIf subMode.Text = "2" Then
                Option3.Checked = False
                Option4.Checked = False
                Option5.Checked = True
            End If
        Catch ex As Exception
            '不正な値の場合は個別一覧とする
            subMode.Text = "1"
            Option3.Checked = True
            Option4.Checked = False
            Option5.Checked = False
        End Try
    End Sub
    '第１サブCSV結合キー-----------------------------------------------------------------Event
    Private Sub subTable1LinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTable1LinkName.DropDown
        ' Fills the first link-column list with the column names of the table named in
        ' subTableName2, reading them from a live query each time the list opens, so the list
        ' always matches the current source settings.
        Dim cn As DbConnection = Nothing
        Dim cmd As DbCommand
        Dim rdr As DbDataReader
        Dim Connecter As String
        Dim comText As String

        '接続文字列を設定する
        '既定の接続文字列
        Connecter = setDefConnectionString()

        ' Codes "40" and "50" (MySQL and PostgreSQL in the table-name handlers) go through ODBC;
        ' every other code, including an empty or unknown one, goes through OLE DB with the same
        ' connection string.
        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New OdbcConnection(Connecter)
            cmd = New OdbcCommand()
        Else
            cn = New OleDbConnection(Connecter)
            cmd = New OleDbCommand()
        End If

        ' Errors are shown in a message, and a failed open or query then shows the drop-down
        ' with what it already held.
        Try
            'コマンドオブジェクトの作成
            cmd.Connection = cn
            '接続を開く
            cn.Open()

            'CommandTextプロパティにExcelファイルに対するSQLを設定（[]で囲まれたものがテーブル名）
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                ' Excel worksheets are queried as bracketed names ending in "$", so a sheet typed
                ' as Data becomes SELECT * FROM [Data$]; other sources use the table name exactly
                ' as typed.
                comText = "SELECT * FROM [" & subTableName2.Text & "$]"
            Else
                comText = "SELECT * FROM " & subTableName2.Text
            End If
            cmd.CommandText = comText

            'SQLを実行してレコードを取得
            rdr = cmd.ExecuteReader()

            'コンボボックスの初期化
            Dim s As String = ""
            ' The old items are removed only after the reader has opened, so the list is replaced
            ' only once a query has succeeded.
            subTable1LinkName.Items.Clear()
            Dim i As Short
            ' Only the column names from the result schema are used and no rows are read. A table
            ' with zero columns skips the loop and leaves the list empty.
            For i = 0 To rdr.FieldCount - 1
                s = rdr.GetName(i)
                subTable1LinkName.Items.Add(s)
            Next i
            '閉じる
            rdr.Close()
            ' Closing here and again in Finally does no harm, because Close on a connection that
            ' is already closed does nothing in ADO.NET.
            cn.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル間リンクフィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Nothingでない場合のみCloseする 
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Sub
    '第２サブCSV結合キー-----------------------------------------------------------------Event
    Private Sub subTable2LinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTable2LinkName.DropDown
        ' Works the same way as the first link-column handler, but lists the columns of the table
        ' named in subTableName and fills subTable2LinkName.
        Dim cn As DbConnection = Nothing
        Dim cmd As DbCommand
        Dim rdr As DbDataReader
        Dim Connecter As String
        Dim comText As String

        '接続文字列を設定する
        '既定の接続文字列
        Connecter = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New OdbcConnection(Connecter)
            cmd = New OdbcCommand()
        Else
            cn = New OleDbConnection(Connecter)
            cmd = New OleDbCommand()
        End If
        Try
            'コマンドオブジェクトの作成
            cmd.Connection = cn
            '接続を開く
            cn.Open()

            'CommandTextプロパティにExcelファイルに対するSQLを設定（[]で囲まれたものがテーブル名）
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                ' The table name comes from subTableName here, while the other link handler reads
                ' subTableName2.
                comText = "SELECT * FROM [" & subTableName.Text & "$]"
            Else
                comText = "SELECT * FROM " & subTableName.Text
            End If
            cmd.CommandText = comText

            'SQLを実行してレコードを取得
            rdr = cmd.ExecuteReader()

            'コンボボックスの初期化
            Dim s As String = ""
            subTable2LinkName.Items.Clear()
            Dim i As Short
            For i = 0 To rdr.FieldCount - 1
                s = rdr.GetName(i)
                subTable2LinkName.Items.Add(s)
            Next i
            '閉じる
            rdr.Close()
            cn.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル間リンクフィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Nothingでない場合のみCloseする 
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Sub
    '第１サブCSV利用可--------------------------------------------------------------------------Event
    Private Sub subTableFlag_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableFlag.CheckStateChanged
        ' Enabling the first sub-table gives its fields the OLE system window colour, and
        ' disabling them gives the system control colour, so the look matches each field's Enabled
        ' state.
        If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
            subExcelFileName.Enabled = True
            subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            subTableName.Enabled = True
            subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            subLinkName.Enabled = True
            subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            mainLinkName.Enabled = True
            mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = True
            subCsv1Edit.Enabled = True
            ' The second sub-table check box only becomes available here. Its checked state is
            ' left alone, so the second sub-table's fields stay disabled until it is checked.
            subTableFlag2.Enabled = True
        Else

            subExcelFileName.Enabled = False
            subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTableName.Enabled = False
            subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subLinkName.Enabled = False
            subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            mainLinkName.Enabled = False
            mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
            subCsv1Edit.Enabled = False
            ' Unchecking the second flag first raises its own handler, which disables the second
            ' sub-table's fields before this handler disables the flag itself.
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableFlag2.Enabled = False

            ' These fields are disabled explicitly because, if the second flag was already
            ' unchecked, the line above changes nothing and raises no event.
            subExcelFileName2.Enabled = False
            subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTableName2.Enabled = False
            subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTable2LinkName.Enabled = False
            subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTable1LinkName.Enabled = False
            subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
            subCsv2Edit.Enabled = False
        End If
    End Sub
    '第２サブCSV利用可--------------------------------------------------------------------------Event
    Private Sub subTableFlag2_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableFlag2.CheckStateChanged
        ' Toggles the second sub-table's file, table and link fields together with the first
        ' table's link list, since both link lists only matter once a second table takes part in
        ' the join.
        If subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then
            subExcelFileName2.Enabled = True
            subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            subTableName2.Enabled = True
            subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            subTable2LinkName.Enabled = True
            subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            subTable1LinkName.Enabled = True
            subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = True
            subCsv2Edit.Enabled = True
        Else
            subExcelFileName2.Enabled = False
            subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTableName2.Enabled = False
            subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTable2LinkName.Enabled = False
            subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            subTable1LinkName.Enabled = False
            subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
            subCsv2Edit.Enabled = False
        End If
    End Sub
    '第一サブCSV用テーブル名--------------------------------------------------------------------------Event
    Private Sub subTableName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableName.DropDown

        ' Picks a table-name loader by data source type when the list opens. File-based types (0,
        ' 1, 10, 11) need a data file name first, and the database types need a server name. The
        ' chosen combo box is passed to the helper, which fills it.
        Select Case dbFileType.Text
            Case "0", "1"	'Ascii,Unicode
                If Len(Trim(defFileName.Text)) > 0 Then
                    'ファイル一覧をコンボボックスへ読み込み
                    getTableName(subTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "10", "11"	'Excel
                If Len(Trim(defFileName.Text)) > 0 Then
                    'ファイル一覧をコンボボックスへ読み込み
                    getTableNameEXL(subTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            ' Access types use the same getTableName helper as the text-file types, but they are
            ' checked against the server name instead of the file name.
            Case "20", "21"	'Access
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableName(subTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "30"	'Oracle
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNameORA(subTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "40" ' MySQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNameMySQL(subTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "50" 'PostgreSQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNamePostgre(subTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            ' An unknown or empty type code loads nothing and shows no message, so the list keeps
            ' whatever it already held.
            Case Else
        End Select
    End Sub
    '第二サブCSV用テーブル名--------------------------------------------------------------------------Event
    Private Sub subTableName2_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableName2.DropDown

        ' Does the same as the first table-name handler, but fills subTableName2, so both lists
        ' always follow the same rules.
        Select Case dbFileType.Text
            Case "0", "1"	'Ascii,Unicode
                If Len(Trim(defFileName.Text)) > 0 Then
                    'ファイル一覧をコンボボックスへ読み込み
                    getTableName(subTableName2)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "10", "11"	'Excel
                If Len(Trim(defFileName.Text)) > 0 Then
                    'ファイル一覧をコンボボックスへ読み込み
                    getTableNameEXL(subTableName2)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "20", "21"	'Access
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableName(subTableName2)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "30"	'Oracle
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNameORA(subTableName2)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "40" ' MySQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNameMySQL(subTableName2)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case "50" 'PostgreSQL
                If Len(Trim(defServerName.Text)) > 0 Then
                    getTableNamePostgre(subTableName2)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", Module_Main._AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            Case Else
        End Select
    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub CollateType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateType.TextChanged
        ' Empty text clears the choices and stops there, so nothing is parsed and no item is
        ' selected.
        If Me.CollateType.Text = "" Then
            Me.CollateTypeList.Items.Clear()
            Exit Sub
        End If
        Try
            ' The three choices are rebuilt on every change, so their positions 0 to 2 always
            ' match the stored codes.
            CollateTypeList.Items.Clear()
            CollateTypeList.Items.Add("本文の各行を照合しチェック")
            CollateTypeList.Items.Add("本文の2行目を照合し1行目の値に更新")
            CollateTypeList.Items.Add("ヘッダーのFrom(メールアドレス)と照合しチェック")
            ' Code "1" selects Items(1), the second entry. Text that is not a number makes
            ' Integer.Parse throw after the items have been added. The empty Catch swallows this,
            ' so the list keeps its choices and this handler sets no text.
            If (Integer.Parse(CollateType.Text) = 0) Then
                CollateTypeList.Text = CollateTypeList.Items(0).ToString
            ElseIf (Integer.Parse(CollateType.Text) = 1) Then
                Me.CollateTypeList.Text = CollateTypeList.Items(1).ToString
            ElseIf (Integer.Parse(CollateType.Text) = 2) Then
                Me.CollateTypeList.Text = CollateTypeList.Items(2).ToString
            Else
                ' A numeric code outside 0 to 2 leaves the list filled but shows no selection.
                Me.CollateTypeList.Text = ""
            End If
        Catch ex As Exception

        End Try

    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub MarkType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkType.TextChanged

        ' Codes 1 to 5 are half-width marks, 11 to 15 their full-width forms and 21 the lenticular
        ' bracket. Other numbers, empty or non-numeric text leave MarkList.Text unchanged.
        If Not Integer.TryParse(MarkType.Text, Nothing) Then Exit Sub
        If (Integer.Parse(MarkType.Text) = 1) Then
            Me.MarkList.Text = ": (半角ｺﾛﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 2) Then

            Me.MarkList.Text = "; (半角ｾﾐｺﾛﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 3) Then

            Me.MarkList.Text = "= (半角ｲｺｰﾙ)"
        ElseIf (Integer.Parse(MarkType.Text) = 4) Then

            Me.MarkList.Text = "- (半角ﾊｲﾌﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 5) Then

            Me.MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
        ElseIf (Integer.Parse(MarkType.Text) = 11) Then

            Me.MarkList.Text = "： (全角ｺﾛﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 12) Then

            Me.MarkList.Text = "； (全角ｾﾐｺﾛﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 13) Then

            Me.MarkList.Text = "＝ (全角ｲｺｰﾙ)"
        ElseIf (Integer.Parse(MarkType.Text) = 14) Then

            Me.MarkList.Text = "－ (全角ﾊｲﾌﾝ)"
        ElseIf (Integer.Parse(MarkType.Text) = 15) Then

            Me.MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
        ElseIf (Integer.Parse(MarkType.Text) = 21) Then

            Me.MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)"
        End If

    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub RcvMode1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode1.CheckedChanged
        ' CheckedChanged fires both for the button being cleared and for the one being selected.
        ' This late-bound check (allowed by Option Strict Off) lets only the newly selected button
        ' write its code.
        If eventSender.Checked Then
            If (Me.RcvMode1.Checked = True) Then
                ' Under Option Strict Off the number 1 is converted to the text "1", so this
                ' stores the same text as the string "4" stored by the fourth button.
                ReceiveMode.Text = 1
            End If
        End If
    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub RcvMode2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode2.CheckedChanged
        If eventSender.Checked Then
            If (Me.RcvMode2.Checked = True) Then
                ReceiveMode.Text = 2
            End If
        End If
    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub RcvMode3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode3.CheckedChanged
        If eventSender.Checked Then
            If (Me.RcvMode3.Checked = True) Then
                ReceiveMode.Text = 3
            End If
        End If
    End Sub
    '-----------------------------------------------------this Line for Extraction Main Item
    Private Sub RcvMode4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode4.CheckedChanged
        If eventSender.Checked Then
            If (Me.RcvMode4.Checked = True) Then
                ' Stores the code for the fourth receive mode, which the text field then holds as
                ' "4".
                ReceiveMode.Text = "4"
            End If
        End If
    End Sub
End Class
