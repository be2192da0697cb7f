' Shows the error-mail log table in a grid and lets the user delete one row, delete all rows,
' export the rows to CSV or read an entry's details. Load fills the dtSetLog table from the log
' database and binds the grid to it. Clicking a row copies its hidden Header and Body cells into
' the text boxes and turns its ErrorCode into a guidance message. Every database call opens its
' own connection from setLogConnectionString and closes it in Finally. A single-row delete always
' removes the database row first, and only on success removes the grid row.
Imports System.Data.OleDb
Imports System.IO

Friend Class FErrorLog
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the one "ErrorLog" table the grid is bound to; Load and the CSV export both clear and
    ''' refill this same table, so after an export the grid shows the export's unsorted rows.
    ''' </summary>
    Dim dtSetLog As New DataSet("ErrorLog")

    ' Disposed, so that the menu opens a new window each time: under Mono the grid of a window opened
    ' again shows none of the rows its Load reads.
    Private Sub FErrorLog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub FErrorLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim cn As OleDbConnection = New OleDbConnection
        Dim cmd As OleDbCommand = New OleDbCommand

        Try
            cn.ConnectionString = setLogConnectionString()

            ' Sorting on DATE DESC puts the newest entries at the top of the grid.
            Dim strSql As String = "SELECT * From errorLog ORDER BY DATE DESC;"

            cmd.Connection = cn
            cn.Open()

            ''取得したデータをデータセットへ登録
            dtSetLog.Clear()

            Dim dp As OleDbDataAdapter = New OleDbDataAdapter(strSql, cn)
            ' Fill adds rows to any existing "ErrorLog" table, so the Clear above keeps a refill
            ' from duplicating rows.
            dp.Fill(dtSetLog, "ErrorLog")

            DataGridView1.DataSource = dtSetLog.Tables("ErrorLog")

            ''列幅手動指定
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            ' Must come after the binding, because the named columns exist only once the grid has
            ' generated them from the table.
            ColumnsWidthControl()
        Catch ex As Exception
        Finally
            ' The Catch is empty, so a failed open or query leaves the grid unbound and the window
            ' opens with no rows.
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Private Sub ColumnsWidthControl()
        ''行幅をクライアントサイズの幅に応じて可変するように調整
        DataGridView1.RowHeadersWidth = 25
        ' The 340 pixels reserved include the row header (25) and the three fixed columns (70 + 70
        ' + 150 = 315). With a client width of 1000, RowWidth is 660, giving Subject 264, From 198
        ' and To 198. CShort rounds halves to even, so 0.3 × 665 = 199.5 becomes 200.
        Dim RowWidth As Short = CShort((Me.ClientSize.Width - 340))
        Dim cw1 As Short = CShort(RowWidth * 0.4)
        Dim cw2 As Short = CShort(RowWidth * 0.3)
        Dim cw3 As Short = CShort(RowWidth * 0.3)
        ''表示するカラムを指定する
        With DataGridView1
            ' These names must match the log table's fields; Header and Body are hidden here but
            ' still read by the CellClick handler.
            .Columns("ID").Width = 70
            .Columns("ErrorCode").Width = 70
            .Columns("Date").Width = 150
            .Columns("Subject").Width = cw1
            .Columns("From").Width = cw2
            .Columns("To").Width = cw3
            .Columns("Header").Visible = False
            .Columns("Body").Visible = False
        End With
    End Sub

    Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click
        Dim ret As DialogResult = MessageBox.Show("エラーメールログを全て削除しますがよろしいですか？",
                                                  _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If ret = DialogResult.Cancel Then
            Exit Sub
        Else        'OKボタン押下時の処理
            Dim cn As OleDbConnection = New OleDbConnection
            Dim cmd As OleDbCommand = New OleDbCommand

            Try
                cn.ConnectionString = setLogConnectionString()

                cmd.Connection = cn
                cn.Open()

                cmd.CommandText = "DELETE From errorLog"
                cmd.ExecuteNonQuery()
                ' Unbinding the grid is what makes ResizeEnd skip ColumnsWidthControl afterwards,
                ' since the named columns no longer exist.
                DataGridView1.DataSource = Nothing
                DataGridView1.Refresh()
                MessageBox.Show("エラーメールログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("エラーメールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                If Not cn Is Nothing Then
                    cn.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Cancels the grid's own row removal unless the prompt was confirmed and the database DELETE
    ''' succeeded, so the grid never drops a row that is still stored.
    ''' </summary>
    Private Sub DataGridView1_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        ''行ヘッダーの×をクリックした時の処理
        e.Cancel = Not DataGridView1SelectedDelete()
    End Sub

    ' Mono's grid removes the rows selected by their header on Delete without raising UserDeletingRow,
    ' so the key is taken here and goes the menu's way: the prompt, the DELETE, then the grid row.
    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        ' Only the current row is acted on, because the delete helper and mnuDelete_Click both
        ' read CurrentRow rather than SelectedRows.
        If e.KeyCode <> Keys.Delete OrElse DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        e.Handled = True
        ' Turning this off stops the grid removing the selected rows itself. It stays off for the
        ' rest of this window, which is disposed on close.
        DataGridView1.AllowUserToDeleteRows = False
        mnuDelete_Click(sender, e)
    End Sub

    Public Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click
        ''メニューの選択レコード削除と紐づけ
        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If

        '選択中の行インデックスを取得する
        Dim rowindex As Integer = Me.DataGridView1.CurrentRow.Index

        '選択中の行をグリッドから削除する
        ' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
        ' the binding manager removes the table row on both.
        ' A cell left in edit would have Mono's grid drop the row below instead of this one.
        DataGridView1.CancelEdit()
        ' Removing through the binding manager deletes the DataTable row, which also takes the
        ' grid row with it. The index was read before CancelEdit so it points at the row just
        ' deleted from the database.
        BindingContext(DataGridView1.DataSource).RemoveAt(rowindex)
    End Sub

    Private Function DataGridView1SelectedDelete() As Boolean
        ' Shared by the menu, the Delete key and the row-header delete. It returns True only when
        ' the user pressed OK and ExecuteNonQuery ran without an exception.
        Dim ret As DialogResult = MessageBox.Show("選択した行を削除してよろしいですか？",
                                                  _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If ret = DialogResult.Cancel Then
            Return False
        Else
            Dim cn As OleDbConnection = New OleDbConnection
            Dim cmd As OleDbCommand = New OleDbCommand

            Try
                cn.ConnectionString = setLogConnectionString()

                cmd.Connection = cn
                cn.Open()

                ' OleDb binds parameters by position, not by name, so the single ? receives the
                ' one value added below.
                cmd.CommandText = "DELETE From errorLog WHERE ID = ?"
                ' The ID is taken from the current row. A matching row that no longer exists
                ' deletes nothing but still returns True.
                cmd.Parameters.AddWithValue("ID", DataGridView1.CurrentRow.Cells("ID").Value)
                cmd.ExecuteNonQuery()
                Return True

            Catch ex As Exception
                MessageBox.Show("エラーメールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If Not cn Is Nothing Then
                    cn.Close()
                End If
            End Try
        End If
    End Function


    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub FErrorLog_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' Runs only while the grid is bound, because ColumnsWidthControl indexes columns that
        ' exist only while the grid has a data source.
        If DataGridView1.DataSource IsNot Nothing Then ColumnsWidthControl()
    End Sub

    Private Sub FErrorLog_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Dim clsz As Size = Me.ClientSize     ''ClientSize は、コントロールの内部座標を表します
        ' Splits the area below the top 26 pixels into a grid half and a lower half. For an 800 ×
        ' 626 client, h = 300: the grid is 300 high at y 26, MailBody fills the lower-left 400 ×
        ' 300 at y 326, MailHeader takes the lower-right 400 × 240, and ErrorGuide is 50 high at y
        ' 576. The / gives a Double, which is rounded half-to-even, so 601 / 2 becomes 300.
        DataGridView1.SetBounds(0, 26, clsz.Width, (clsz.Height - 26) / 2, BoundsSpecified.All)
        Dim h As Integer = (clsz.Height - 26) / 2
        Dim yPos As Integer = h + 26
        Dim wdth As Integer = clsz.Width / 2
        Dim ypos2 As Integer = h - 60
        Dim ypos3 As Integer = clsz.Height - 50

        MailBody.SetBounds(0, yPos, wdth, (clsz.Height - 26) / 2, BoundsSpecified.All)
        MailHeader.SetBounds(wdth, yPos, wdth, ypos2, BoundsSpecified.All)
        ErrorGuide.SetBounds(wdth, ypos3, wdth, 50, BoundsSpecified.All)
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' DBNull cells become empty text, because assigning DBNull to Text would fail the
        ' conversion.
        If IsDBNull(DataGridView1.CurrentRow.Cells("Body").Value) = True Then
            MailBody.Text = ""
        Else
            MailBody.Text = DataGridView1.CurrentRow.Cells("Body").Value
        End If

        If IsDBNull(DataGridView1.CurrentRow.Cells("Header").Value) = True Then
            MailHeader.Text = ""
        Else
            MailHeader.Text = DataGridView1.CurrentRow.Cells("Header").Value
        End If

        If IsDBNull(DataGridView1.CurrentRow.Cells("ErrorCode").Value) = True Then
            ErrorGuide.Text = ""
            Exit Sub
        End If

        ''エラーコードに対するガイド出力
        Select Case CType(DataGridView1.CurrentRow.Cells("ErrorCode").Value, Integer)
            ' Each listed code sets a fixed guidance text. A code with no Case here leaves
            ' ErrorGuide showing whatever the previously clicked row set.
            Case -100
                ErrorGuide.Text = "本文の取得に失敗しました。再受信してください。"
            Case -101
                ErrorGuide.Text = "読込もうとしているメールのSubjectが受信メール設定で指定したSubjectと一致しているか確認してください。"
            Case -102
                ErrorGuide.Text = "データベースフィールドのテキスト型・メモ型・ハイパーリンク型レコードの空文字列の許可がはいになっているか確認してください。また、インデックスがはい（重複なし）に設定されている場合で、重複するデータを読込もうとしていないかも確認して下さい。"
            Case -103
                ErrorGuide.Text = "データベースフィールドのデータ型と一致しない項目があります。"
            Case -104
                ErrorGuide.Text = "受信メールで設定したデータベースファイルが存在しないか、壊れている可能性があります。"
            Case -105
                ErrorGuide.Text = "受信メールの項目名がデータベースのフィールド名と一つも一致していないません。"
            Case -106
                ErrorGuide.Text = "受信メールの項目名がデータベースのサブテーブル(1)のフィールド名と一つも一致していません。サブテーブル(1)の設定に誤りがないかも確認してください。"
            Case -107
                ErrorGuide.Text = "受信メールの項目名がデータベースのサブテーブル(2)フィールド名と一つも一致していません。サブテーブル(2)の設定に誤りがないかも確認してください。"
            Case -108
                ErrorGuide.Text = "メインテーブルとサブテーブル(1)のリンク間設定に問題があります。"
            Case -109
                ErrorGuide.Text = "サブテーブル(1)とサブテーブル(2)のリンク間設定に問題があります。"
            Case -110
                ErrorGuide.Text = "テータベースにテーブルが見つかりません。"
            Case -111
                ErrorGuide.Text = "定義ファイルが見つかりません。"
            Case -112
                ErrorGuide.Text = "定義ファイルを確認してください。"
            Case -113
                ErrorGuide.Text = "サブテーブル1またはサブテーブル2のテーブル名に予約語が使用されている可能性があります。"
            Case -115
                ErrorGuide.Text = "本文取得モードで処理に失敗しました。データベースのカラム名に予約語やハイフンが使用されていたり、カラムのデータ型が正しくない可能性があります。"
            Case -200
                ErrorGuide.Text = "255文字上を削除して取り込みました。"
            Case -201
                ErrorGuide.Text = "データベースのフィールドサイズが小さいために受信した値がカットされて読込まれています。" & vbCrLf &
                                  "フィールドサイズを大きくしてください｡"
            Case -202
                ErrorGuide.Text = "データベースのフィールドサイズが小さいために受信した値を出力できませんでした。"
            Case -203
                ErrorGuide.Text = "MySQLメインテーブルのtext型フィールドが正しく更新されない可能性があります。" &
                                  "メインテーブルにオートインクリメントフィールドが存在せず、サブテーブル(1)も使用していない場合に、" &
                                  "text型フィールド更新時に発生します。"
            Case -204
                ErrorGuide.Text = "MySQLサブテーブル(1)のtext型フィールドが正しく更新されない可能性があります。" &
                                  "サブテーブル(1)にオートインクリメントフィールドが存在せず、サブテーブル(2)も使用していない場合に、" &
                                  "text型フィールド更新時に発生します。"
            Case -205
                ErrorGuide.Text = "MySQLサブテーブル(2)のtext型フィールドが正しく更新されない可能性があります。" &
                                  "サブテーブル(2)にオートインクリメントフィールドが存在いない場合に、" &
                                  "text型フィールド更新時に発生します。"
            Case -1 'チェックルーチン
                ErrorGuide.Text = "送信先アドレスに使用不可文字があります｡アドレスをご確認ください｡"
            Case -301
                ErrorGuide.Text = "照合先のデータベースに対して処理を実行できませんでした。"

            Case -302
                ErrorGuide.Text = "照合先のデータベースを開くことが出来ませんでした。テーブル（表）やフィールド（列）の名前に適切でない文字が使用されている可能性があります。"
        End Select
    End Sub

    Private Sub mnuCsvExport_Click(sender As Object, e As EventArgs) Handles mnuCsvExport.Click
        ' The adapter's Fill opens and closes this connection itself when it is closed, so no
        ' explicit Open is needed here.
        Dim cn As OleDbConnection = New OleDbConnection(setLogConnectionString())

        Try
            MessageBox.Show("出力したファイルをEXcelで開くと「SYLK: ファイル形式が正しくありません。」というメッセージが" & vbCrLf &
                            "表示され開くことができません。" & vbCrLf & vbCrLf & "この現象は、CSVファイルの1行目の先頭のデータが「ID」で始まるためにExcelがSYLK形式のファイルと" & vbCrLf &
                            "誤認識してしまうためです。" & vbCrLf & "ファイルは正しく出力されていますのでテキストエディタ等で開いてご利用ください。" & vbCrLf &
                            "Excelで開く場合は、事前にテキストエディタで開き「ID」をダブルコーテーションで囲むか別名にしてください。", "CSV出力に際しての注意事項",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Clearing the dataset also empties the grid's bound table until Fill repopulates it,
            ' and this query has no ORDER BY.
            dtSetLog.Clear()
            Dim dp As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM errorlog", cn)
            dp.Fill(dtSetLog, "ErrorLog")

            Dim mySaveFileDialog As New SaveFileDialog()
            mySaveFileDialog.Title = "CSV出力"

            ' initial directory
            If SysFileType = 1 Then
                ' A SysFileType of 1 starts the dialog in the common data folder; any other value
                ' starts it in the per-user folder.
                mySaveFileDialog.InitialDirectory = strCommonAppDataPath & "\"
            Else
                mySaveFileDialog.InitialDirectory = strAppDataPath & "\"
            End If
            ' name
            mySaveFileDialog.FileName = "errorlog" & Now.ToString("yyyyMMdd") & ".csv"
            ' filter
            mySaveFileDialog.Filter =
                "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' filter index
            mySaveFileDialog.FilterIndex = 2
            ' last path
            mySaveFileDialog.RestoreDirectory = True

            Dim strFilePath As String
            ' FilterIndex is 1-based, so 2 preselects the all-files filter. The suggested name is
            ' "errorlog" followed by today's date as yyyyMMdd and ".csv". Cancelling returns
            ' before the dialog is disposed and before the completion message is shown.
            If mySaveFileDialog.ShowDialog() = DialogResult.OK Then
                strFilePath = mySaveFileDialog.FileName
                ' Writes the dataset's "ErrorLog" table, just refilled above, to the chosen path.
                ' An exception from the write is reported by the Catch below.
                ExportCSV(dtSetLog, "ErrorLog", strFilePath) ''エクスポートCSVメソッドにてファイル書き込みをする
            Else
                strFilePath = ""
                Exit Sub
            End If
            ' Clean up
            mySaveFileDialog.Dispose()

            MessageBox.Show("エラーメールログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("エラーメールログをCSV形式でエクスポートする際ににエラーが発生しました",
                            _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs) Handles mnuHelp.Click
        Try
            ' Opens the help file from the application directory with its associated program. Any
            ' failure to start it, not only a missing file, shows the not-found message.
            Process.Start(My.Application.Info.DirectoryPath & "\peltavo.chm")
        Catch ex As Exception
            MessageBox.Show("ヘルプファイルが見つからないため開くことができません。",
                             _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
