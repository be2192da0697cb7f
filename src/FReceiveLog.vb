Imports System.Data.OleDb

''' <summary>
''' 受信メールログ: the receiveLog table of the log file, shown, deleted and exported as FErrorLog
''' does with errorLog. receiveLog has no ID column, so a row is deleted by its MailNo, MessageID
''' and HeaderDate.
''' </summary>
Public Class FReceiveLog

    ''' <summary>
    ''' Shared by the grid and the CSV export, as in FErrorLog.
    ''' </summary>
    Dim dtSetLog As New DataSet("ReceiveLog")

    Private Sub FReceiveLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cn As OleDbConnection = New OleDbConnection

        Try
            cn.ConnectionString = setLogConnectionString()
            cn.Open()

            dtSetLog.Clear()
            Dim dp As OleDbDataAdapter = New OleDbDataAdapter("SELECT * From receiveLog", cn)
            dp.Fill(dtSetLog, "ReceiveLog")

            DataGridView1.DataSource = dtSetLog.Tables("ReceiveLog")
            DataGridView1.RowHeadersWidth = 25

            ' Headers and widths as the main window's list (ReceiveMailList) shows a mail.
            Dim fields() As String = {"MailNo", "ErrorCode", "HeaderFrom", "HeaderSubject", "HeaderDate", "HeaderType", "MailSize", "HeaderTo"}
            Dim heads() As String = {"ID", "ErrorCode", "From", "Subject", "Date", "Type", "Size", "To"}
            Dim widths() As Integer = {43, 77, 201, 234, 101, 68, 58, 170}
            For i As Integer = 0 To fields.Length - 1
                DataGridView1.Columns(fields(i)).HeaderText = heads(i)
                DataGridView1.Columns(fields(i)).Width = widths(i)
            Next
            DataGridView1.Columns("MessageID").Visible = False
        Catch ex As Exception
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Public Sub mnuAllDel_Click(sender As Object, e As EventArgs) Handles mnuAllDel.Click
        If MessageBox.Show("受信メールログを全て削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
            Exit Sub
        End If

        Dim cn As OleDbConnection = New OleDbConnection
        Dim cmd As OleDbCommand = New OleDbCommand

        Try
            cn.ConnectionString = setLogConnectionString()
            cmd.Connection = cn
            cn.Open()
            cmd.CommandText = "DELETE From receiveLog"
            cmd.ExecuteNonQuery()
            DataGridView1.DataSource = Nothing
            DataGridView1.Refresh()
            MessageBox.Show("受信メールログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("受信メールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Private Sub DataGridView1_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        e.Cancel = Not SelectedDelete(e.Row)
    End Sub

    ' Mono's grid removes the rows selected by their header on Delete without raising UserDeletingRow,
    ' so the key is taken here and goes the menu's way: the prompt, the DELETE, then the grid row.
    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode <> Keys.Delete OrElse DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        e.Handled = True
        DataGridView1.AllowUserToDeleteRows = False
        mnuDelete_Click(sender, e)
    End Sub

    Public Sub mnuDelete_Click(sender As Object, e As EventArgs) Handles mnuDelete.Click
        If DataGridView1.CurrentRow Is Nothing OrElse Not SelectedDelete(DataGridView1.CurrentRow) Then
            Exit Sub
        End If
        ' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
        ' the binding manager removes the table row on both.
        ' A cell left in edit would have Mono's grid drop the row below instead of this one.
        DataGridView1.CancelEdit()
        BindingContext(DataGridView1.DataSource).RemoveAt(DataGridView1.CurrentRow.Index)
    End Sub

    ''' <summary>
    ''' Returns True when the user pressed OK and the DELETE ran without error.
    ''' </summary>
    Private Function SelectedDelete(ByVal row As DataGridViewRow) As Boolean
        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
            Return False
        End If

        Dim cn As OleDbConnection = New OleDbConnection
        Dim cmd As OleDbCommand = New OleDbCommand

        Try
            cn.ConnectionString = setLogConnectionString()
            cmd.Connection = cn
            cn.Open()
            cmd.CommandText = "DELETE From receiveLog WHERE MailNo = ? AND MessageID = ? AND HeaderDate = ?"
            cmd.Parameters.AddWithValue("MailNo", row.Cells("MailNo").Value)
            cmd.Parameters.AddWithValue("MessageID", row.Cells("MessageID").Value)
            cmd.Parameters.AddWithValue("HeaderDate", row.Cells("HeaderDate").Value)
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show("受信メールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Function

    Public Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuCsvExport_Click(sender As Object, e As EventArgs) Handles mnuCsvExport.Click
        Dim cn As OleDbConnection = New OleDbConnection(setLogConnectionString())

        Try
            ' Refilled so that rows deleted from the grid are not in the table any more.
            dtSetLog.Clear()
            Dim dp As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM receiveLog", cn)
            dp.Fill(dtSetLog, "ReceiveLog")

            Dim mySaveFileDialog As New SaveFileDialog()
            mySaveFileDialog.Title = "CSV出力"
            If SysFileType = 1 Then
                mySaveFileDialog.InitialDirectory = strCommonAppDataPath & "\"
            Else
                mySaveFileDialog.InitialDirectory = strAppDataPath & "\"
            End If
            mySaveFileDialog.FileName = "receiveLog" & Now.ToString("yyyyMMdd") & ".csv"
            mySaveFileDialog.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            mySaveFileDialog.FilterIndex = 2
            mySaveFileDialog.RestoreDirectory = True

            If mySaveFileDialog.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If
            ExportCSV(dtSetLog, "ReceiveLog", mySaveFileDialog.FileName)
            mySaveFileDialog.Dispose()

            MessageBox.Show("受信メールログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("受信メールログをCSV形式でエクスポートする際にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

End Class
