Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Friend Class FLookDbMnu
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dtSetLog is a form-level DataSet that holds the single "EXPCSV" table. CsvExport_Click fills
    ''' it and ExportCSV reads it. Because it outlives each click, it has to be cleared before each
    ''' fill, or rows from an earlier export would stay in it.
    ''' </summary>
    Dim dtSetLog As New DataSet("EXPCSV")
    Dim strSQL As String

    ''' <summary>
    ''' These fields hold a snapshot of the connection controls, taken at the start of
    ''' CsvExport_Click. The other handlers read the controls directly instead.
    ''' </summary>
    Dim strdbInfo1 As String
    Dim strdbInfo2 As String
    Dim strdbTable As String
    Dim strdbUserid As String
    Dim strdbPasswd As String

    Private Sub Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        Me.Close()

    End Sub
    '---------------------------------------------------------------------------------
    ' [機能]CSV形式でエクスポート
    '---------------------------------------------------------------------------------
    Private Sub CsvExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CsvExport.Click
        Dim EXPCSV_FILE As String
        Dim Cn As New OleDbConnection
        Dim Cm As New OleDbCommand

        ' The snapshot is taken before validation, so these fields are overwritten even when the
        ' export then stops at one of the checks below.
        strdbInfo1 = info1.Text
        strdbInfo2 = info2.Text
        strdbTable = TargetTable.Text
        strdbUserid = tmpUid.Text
        strdbPasswd = tmpPass.Text

        ' The checks here compare against the exact empty string. The other handlers trim first,
        ' so a name made only of spaces passes here but is rejected there.
        If TargetSetting.Text = "" Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If TargetTable.Text = "" Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            Cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            Dim strSQL As String

            ' dbFileTypeFlag is set in TargetSetting_SelectedIndexChanged from the dbFileType
            ' column. Types 10 and 11 are the ones labelled as worksheets, and OLE DB addresses a
            ' sheet as [Name$]. For example, a sheet named Sheet1 gives SELECT * From [Sheet1$].
            Select Case dbFileTypeFlag
                Case 10, 11
                    strSQL = "SELECT * From [" & strdbTable & "$]" '<--- Excel定型文その１
                Case Else
                    strSQL = "SELECT * From " & strdbTable '<--- Other
            End Select

            Cm.Connection = Cn
            Cn.Open()
            ' The dataset is a field, so it is emptied before Fill. Otherwise new rows would be
            ' added after the rows of a previous export.
            dtSetLog.Clear()

            Dim da As New OleDbDataAdapter(strSQL, Cn)
            ' The connection is already open, so Fill leaves it open. The Finally block below is
            ' what closes it.
            da.Fill(dtSetLog, "EXPCSV")

            Dim dlg As New SaveFileDialog()
            dlg.Title = "CSV出力"
            ' The default file name is "Tbl" followed by today's date as yyyyMMdd digits, with a
            ' .csv extension.
            dlg.FileName = "Tbl" & Now.ToString("yyyyMMdd") & ".csv"
            dlg.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' FilterIndex is 1-based, so 2 preselects the "すべてのファイル" (all files) filter.
            dlg.FilterIndex = 2
            dlg.RestoreDirectory = True
            ' If the dialog is cancelled, it is disposed and the handler returns before the
            ' completion message. The Finally block still closes the connection.
            If dlg.ShowDialog() = DialogResult.OK Then
                EXPCSV_FILE = dlg.FileName
                ExportCSV(dtSetLog, "EXPCSV", EXPCSV_FILE)
            Else
                EXPCSV_FILE = "" : dlg.Dispose() : Exit Sub
            End If
            dlg.Dispose()

            MessageBox.Show("エクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("CSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' ExportCSV builds the whole file in a StringBuilder and then writes it in one call. The
    ''' header row uses the raw column names, while every data cell goes through CsvValue first.
    ''' Commas go only between items, so three columns give two commas and no trailing comma.
    ''' </summary>
    Private Sub ExportCSV(ByVal DataSource As DataSet, ByVal DataMember As String, ByVal DataTarget As String)

        Dim txt As New StringBuilder()
        ' The caller must pass the same table name that was used in Fill, otherwise there is no
        ' table to read here.
        Dim tbl As DataTable = DataSource.Tables(DataMember)

        '項目行の作成
        For i As Integer = 0 To tbl.Columns.Count - 1
            '各項目をカンマで区切って結合
            txt.Append(tbl.Columns(i).ColumnName)
            If i < tbl.Columns.Count - 1 Then
                txt.Append(",")
            End If
        Next
        '改行
        txt.Append(vbNewLine)

        'データ行の作成
        For i As Integer = 0 To tbl.Rows.Count - 1
            For j As Integer = 0 To tbl.Columns.Count - 1
                '各項目をカンマで区切って結合
                txt.Append(CsvValue(tbl.Rows(i)(j).ToString()))
                If j < tbl.Columns.Count - 1 Then
                    txt.Append(",")
                End If
            Next
            '改行
            txt.Append(vbNewLine)
        Next

        'ファイルに書き込む
        Dim sw As StreamWriter = Nothing
        Try
            ' The False argument overwrites any existing file rather than appending to it, and the
            ' text is encoded as Shift-JIS.
            sw = New StreamWriter(DataTarget, False, System.Text.Encoding.GetEncoding("shift-jis"))
            sw.Write(txt.ToString())
            sw.Flush()
            sw.Close()
        Catch ex As Exception
            ' The error is rethrown so that CsvExport_Click's Catch block shows the error message
            ' to the user.
            Throw ex
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Strips leading and trailing blanks from one field in every row of the chosen table, using a
    ''' single UPDATE with no WHERE clause. The setting, table and field must all be non-blank after
    ''' trimming.
    ''' </summary>
    Private Sub DataTrim_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DataTrim.Click
        Dim Cn As New OleDbConnection
        Dim Cm As New OleDbCommand

        If VB.Len(VB.Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            ' テーブルサーチ用の接続文字列を生成
            Cn.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)

            Cn.Open()
            Cm.Connection = Cn
            ' Uses the same worksheet switch as the export: types 10 and 11 get the bracketed
            ' [Name$] form.
            Select Case dbFileTypeFlag
                Case 10, 11
                    ' For example, table Sheet1 and field Name give UPDATE [Sheet1$] SET Name =
                    ' LTRIM(RTRIM(Name)). LTRIM and RTRIM are evaluated by the data source's own
                    ' SQL.
                    Cm.CommandText = "UPDATE [" & TargetTable.Text & "$] SET " & TargetField.Text & " = LTRIM(RTRIM(" & TargetField.Text & "))" '<--- Excel定型文その１
                Case Else
                    Cm.CommandText = "UPDATE " & TargetTable.Text & " SET " & TargetField.Text & " = LTRIM(RTRIM(" & TargetField.Text & "))" '<--- Other
            End Select
            ' The affected-row count is ignored, so the success message appears even if no rows
            ' changed.
            Cm.ExecuteNonQuery()
            MessageBox.Show("空白を除去しデータベースを更新しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("データベースを更新する際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only validates the three selections and then opens FDupliData modally. This handler itself
    ''' does no database work.
    ''' </summary>
    Private Sub DupliRecord_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DupliRecord.Click
        If VB.Len(VB.Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        FDupliData.ShowDialog()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Fills the setting list from the ConnectRule table through the default connection, sorted by
    ''' SettingName. Every other handler depends on a setting chosen from this list.
    ''' </summary>
    Private Sub FLookDbMnu_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim Cn As New OleDbConnection
        Dim Cm As New OleDbCommand
        Try
            ' テーブルサーチ用の接続文字列を生成
            Cn.ConnectionString = setDefNbitConnectionString()
            Cn.Open()
            Cm.Connection = Cn
            Dim rd As OleDbDataReader
            Cm.CommandText = "SELECT * FROM ConnectRule ORDER BY SettingName ASC;"
            rd = Cm.ExecuteReader()
            TargetSetting.Items.Clear() ' the form is shown again on each open
            Do While rd.Read
                Dim SettingName As String
                SettingName = rd("SettingName").ToString
                TargetSetting.Items.Add(SettingName)
            Loop
            ' Leaving nothing selected keeps the table, field and connection controls empty until
            ' the user picks a setting.
            TargetSetting.SelectedIndex = -1 ' 選択された項目は無し
            rd.Close()

        Catch ex As Exception
            MessageBox.Show("設定を読み込む際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Requires a setting and a table, then shows FLookDb modally.
    ''' </summary>
    Private Sub LookDb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LookDb.Click
        If TargetSetting.Text = "" Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If TargetTable.Text = "" Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The wait cursor is set before ShowDialog so that it is visible while the dialog loads.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        FLookDb.ShowDialog()
    End Sub


    ''' <summary>
    ''' Rebuilds the field list every time the dropdown opens. It runs SELECT * and reads only the
    ''' column names from the reader, without reading any rows. For a type not listed in the cases
    ''' below, the list stays empty after it is cleared.
    ''' </summary>
    Private Sub TargetField_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetField.DropDown
        If VB.Len(VB.Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim Cn As New OleDbConnection
        Dim Cm As OleDbCommand
        Dim Rd As OleDbDataReader
        Dim i As Integer


        Try
            ' テーブルサーチ用の接続文字列を生成

            Cn.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)

            Cn.Open()
            TargetField.Items.Clear() ' only the fields of the chosen table
            Select Case dbFileTypeFlag
                ' These types use the table name as it is. Types 10 and 11 need the bracketed
                ' worksheet form.
                Case 0, 1, 20, 21, 30, 40
                    Cm = New OleDbCommand("SELECT * FROM " & TargetTable.Text, Cn)
                    Rd = Cm.ExecuteReader
                    ' FieldCount is the number of result columns, and GetName(i) gives their names
                    ' in result order.
                    For i = 0 To Rd.FieldCount - 1
                        TargetField.Items.Add(Rd.GetName(i))
                    Next
                Case 10, 11
                    Cm = New OleDbCommand("SELECT * FROM [" & TargetTable.Text & "$]", Cn)
                    Rd = Cm.ExecuteReader
                    For i = 0 To Rd.FieldCount - 1
                        TargetField.Items.Add(Rd.GetName(i))
                    Next
            End Select
        Catch ex As Exception
            MessageBox.Show("フィールド名を取得する際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the ConnectRule rows for the chosen setting, ordered by ID. It first blanks every
    ''' dependent control, then fills the table list and the connection details. It also sets
    ''' dbFileTypeFlag, which the other handlers switch on.
    ''' </summary>
    Private Sub TargetSetting_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetSetting.SelectedIndexChanged

        Dim Cn As New OleDbConnection
        Dim Cm As New OleDbCommand
        Try
            ' テーブルサーチ用の接続文字列を生成
            Cn.ConnectionString = setDefNbitConnectionString()
            Cn.Open()
            Cm.Connection = Cn
            Dim rd As OleDbDataReader
            Cm.CommandText = "SELECT * FROM ConnectRule WHERE SettingName=? ORDER BY ID;"
            ' OLE DB binds ? placeholders by position, so this single value fills the one ? and
            ' the parameter name plays no part.
            Cm.Parameters.AddWithValue("@SettingName", TargetSetting.Text)
            rd = Cm.ExecuteReader()
            ' Everything is reset before reading, so switching settings leaves no stale values
            ' behind. If no rows match, all of these controls stay blank.
            TargetTable.Items.Clear()
            tmpUid.Text = ""
            tmpPass.Text = ""
            InfoLabel1.Text = ""
            info1.Text = ""
            InfoLabel2.Text = ""
            info2.Text = ""
            TableLabel.Text = ""
            TargetTable.Text = ""
            TargetField.Text = ""
            TargetType.Text = ""
            tmpUid.Text = ""
            tmpPass.Text = ""
            ' Each row can add up to three table names, and empty ones are skipped. With several
            ' rows, the table names accumulate, but each row overwrites the user, password, type
            ' and info fields. The last row, the highest ID, therefore decides the connection.
            Do While rd.Read
                ' A null column reads as an empty string through ToString, so the empty-string
                ' comparison is what skips it.
                If IsDBNull(rd("TableName").ToString) Or rd("TableName").ToString = "" Then
                Else
                    TargetTable.Items.Add(rd("TableName").ToString)
                End If
                If IsDBNull(rd("subTableName").ToString) Or rd("subTableName").ToString = "" Then
                Else
                    TargetTable.Items.Add(rd("subTableName").ToString)
                End If
                If IsDBNull(rd("subTableName2").ToString) Or rd("subTableName2").ToString = "" Then
                Else
                    TargetTable.Items.Add(rd("subTableName2").ToString)
                End If
                tmpUid.Text = rd("dbUserID").ToString
                Dim strEncodPasswd As String = ""
                If Not IsDBNull(rd("dbUserID").ToString) Then
                    ' CryptFlag is set before Decrypt is called. The plain password is then read
                    ' from OrgPasswd right after the call, not from a return value.
                    CryptFlag = "Pass"
                    strEncodPasswd = rd("dbPassword").ToString()
                    Cryptogram.Decrypt(strEncodPasswd)
                    tmpPass.Text = OrgPasswd
                End If
                TargetType.Text = rd("dbFileType").ToString
                ' CShort throws on an empty or non-numeric dbFileType. That sends control to the
                ' Catch block, and any controls already filled for this row stay as they are.
                dbFileTypeFlag = CShort(TargetType.Text)

                ' The text is compared numerically with each case. For example, "20" matches Case
                ' 20, 21 and shows the server and database names. Values outside these cases leave
                ' the labels blank.
                Select Case TargetType.Text
                    Case 0, 1
                        InfoLabel1.Text = "ファイル名"
                        info1.Text = rd("fileName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"
                    Case 10, 11
                        InfoLabel1.Text = "ファイル名"
                        info1.Text = rd("fileName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "ワークシート名"
                    Case 20, 21
                        InfoLabel1.Text = "サーバー名"
                        info1.Text = rd("ServerName").ToString
                        InfoLabel2.Text = "データベース名"
                        info2.Text = rd("DatabaseName").ToString
                        TableLabel.Text = "テーブル名"
                    ' Types 30 and 40 are handled the same way: ServerName goes into info1 under
                    ' the "データベース名" (database name) label, and there is no second field.
                    Case 30
                        InfoLabel1.Text = "データベース名"
                        info1.Text = rd("ServerName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"
                    Case 40
                        InfoLabel1.Text = "データベース名"
                        info1.Text = rd("ServerName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"

                End Select
            Loop
            rd.Close()
        Catch ex As Exception
            MessageBox.Show("設定を読み込む際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' After validating, this checks that the chosen field is a Boolean column before FTrueData
    ''' opens. The check runs only for the types listed. Types 10 and 11 go straight to the dialog.
    ''' </summary>
    Private Sub TrueRecord_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TrueRecord.Click
        If VB.Len(VB.Trim(info1.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If VB.Len(VB.Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' [20230712追加]
        Dim Cn As New OleDbConnection
        Try

            ' テーブルサーチ用の接続文字列を生成
            Cn.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)

            Cn.Open()
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21, 30, 40
                    ' Selecting only the chosen field makes it column 0, so GetFieldType(0)
                    ' returns that field's type.
                    Dim Cmd As New OleDbCommand("SELECT " & TargetField.Text & " FROM " & TargetTable.Text, Cn)
                    Dim FFType As String = Cmd.ExecuteReader().GetFieldType(0).ToString()
                    ' The type is compared by its full .NET name. A Yes/No column reads as
                    ' System.Boolean. On a mismatch, Exit Sub still runs the Finally block, which
                    ' closes the connection.
                    If FFType <> "System.Boolean" Then
                        MessageBox.Show("Yes/No型フィールドを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Case Else
            End Select
        Catch ex As Exception
            ' Any connection or query error stops the handler before the dialog is shown.
            MessageBox.Show("フィールドの型を確認する際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            If Cn IsNot Nothing Then
                Cn.Close()
            End If
        End Try

        ' This line is reached only after a passed Boolean check, or for types with no check.
        FTrueData.ShowDialog()

        Exit Sub
    End Sub

End Class
