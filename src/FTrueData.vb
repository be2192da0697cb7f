Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Friend Class FTrueData
    Inherits System.Windows.Forms.Form

    ' Disposed, so that the menu opens a new window each time: under Mono the grid of a window shown
    ' again hangs while it rebinds.
    Private Sub FTrueData_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    Private dtSetLog As New DataSet("TrueData")
    Dim strdbInfo1 As String
    Dim strdbInfo2 As String
    Dim strdbTable As String
    Dim strdbField As String
    Dim strdbUserid As String
    Dim strdbPasswd As String

    Private Sub FTrueData_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load
        ' The connection and target settings are copied from the menu form's text boxes when the
        ' window loads. The grid therefore shows the table and field that were chosen at the
        ' moment it opened.
        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbField = FLookDbMnu.TargetField.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text
        Dim sqlstr As String
        Dim cn As OleDbConnection
        Dim cm As OleDbCommand
        cn = New OleDbConnection
        cm = New OleDbCommand
        Try
            ' The connection string is built from the settings just copied. The same string is
            ' rebuilt later for each delete.
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            ' The filter depends on the file type. Access, Excel and any type not listed compare
            ' the field with True. FoxPro, CSV and TSV test it as a number, where any nonzero
            ' value passes. For example, table Items with field Done on Excel gives SELECT * From
            ' [Items$] WHERE Done=True; the $ in brackets addresses a worksheet in the Excel OLE
            ' DB provider.
            Select Case dbFileTypeFlag
                Case edbFileType.Access2000, edbFileType.Access2003
                    'データベースファイルがaccess(mdb)の場合
                    sqlstr = "Select * From " & strdbTable & " WHERE " & strdbField & " = True;"
                Case edbFileType.Excel2000, edbFileType.Excel2003
                    'データベースファイルがExcel(xls)の場合
                    sqlstr = "SELECT * From [" & strdbTable & "$] WHERE " & strdbField & "=True"
                    ' The Edit menu is disabled for workbooks, because the Excel OLE DB provider
                    ' does not support DELETE.
                    mnuEdit.Enabled = False
                Case edbFileType.FoxPro2_0 'FoxPro2.0
                    sqlstr = "Select * From " & strdbTable & " WHERE " & strdbField & " <> 0;"
                Case edbFileType.FoxPro2_5 'FoxPro2.5
                    sqlstr = "Select * From " & strdbTable & " WHERE " & strdbField & " <> 0;"
                Case edbFileType.Csv 'CSV
                    sqlstr = "Select * From " & strdbTable & " WHERE " & strdbField & " <> 0"
                Case edbFileType.Tsv 'TSV
                    sqlstr = "Select * From " & strdbTable & " WHERE " & strdbField & " <> 0"
                Case Else
                    'データベースファイルがaccess2007の場合
                    sqlstr = "SELECT * From " & strdbTable & " WHERE " & strdbField & "=True"
            End Select

            cm.Connection = cn
            cn.Open()
            ' Fill adds rows to an existing table instead of replacing them, so the DataSet is
            ' cleared first to avoid stacking rows onto old ones.
            dtSetLog.Clear()
            Dim adapter = New OleDbDataAdapter(sqlstr, cn)
            adapter.Fill(dtSetLog, "TrueData")
            ' The grid is bound to the DataTable, so grid row n is table row n. The single-row
            ' delete depends on this when it removes the row through the binding manager.
            DataGridView1.DataSource = dtSetLog.Tables("TrueData")
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Catch ex As Exception
        Finally
            ' The Catch above swallows any failure, leaving the grid unbound with no message. The
            ' connection is closed here whether or not Open succeeded.
            If cn IsNot Nothing Then
                cn.Close()
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default 'マウスカーソルを元に戻す
        End Try
    End Sub

    ''' <summary>
    ''' 編集メニュー
    ''' 全レコード削除処理
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Public Sub mnuAllDel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAllDel.Click
        Dim result As DialogResult
        ' Choosing Cancel leaves before any setting is read or any connection is made.
        result = MessageBox.Show("全てのデータを削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' The settings are read again, so this delete targets what the menu form shows now, which
        ' may differ from what Load displayed. These fields are also what the single-row delete
        ' uses afterwards.
        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbField = FLookDbMnu.TargetField.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text
        Dim cn As New OleDbConnection
        Dim cm As New OleDbCommand
        Try
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            cm.Connection = cn
            cn.Open()

            Select Case dbFileTypeFlag
                Case edbFileType.Access2000, edbFileType.Access2003
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & " = True;"
                Case edbFileType.Excel2000, edbFileType.Excel2003 'excelファイルの場合
                    cm.CommandText = "DELETE FROM [" & strdbTable & "$] WHERE " & strdbField & " = True;"
                Case edbFileType.FoxPro2_0, edbFileType.FoxPro2_5
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & " = 1;"
                Case edbFileType.Csv
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & " = 1"
                Case edbFileType.Tsv
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & " = 1"
            End Select
            ' The number of affected rows is ignored. After any successful execution the grid is
            ' simply unbound rather than reloaded from the file.
            cm.ExecuteNonQuery()
            ' Unbinding empties the grid. The DataSet still holds the rows that Load fetched until
            ' the next Load clears them.
            DataGridView1.DataSource = Nothing
            DataGridView1.Refresh()
            MessageBox.Show("全てのデータを削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex2 As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then deletes the database row whose ID equals the ID cell of the
    ''' grid's current row. Returns True only when the command ran without an exception. A missing
    ''' ID column or no current row throws inside the Try, which ends in the error message and
    ''' False.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean
        Dim result As DialogResult

        result = MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = System.Windows.Forms.DialogResult.Cancel Then
            Return False
        End If

        Dim cn As New OleDbConnection
        Dim cm As New OleDbCommand
        Try
            ' Uses the fields last set by Load or by the delete-all handler.
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            cm.Connection = cn
            cn.Open() 'レコードを削除する
            Select Case dbFileTypeFlag
                Case edbFileType.Access2000, edbFileType.Access2003
                    ' The branches differ only in that the Excel branch wraps the table name in
                    ' brackets and adds $.
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
                Case edbFileType.Excel2000, edbFileType.Excel2003
                    cm.CommandText = "DELETE FROM [" & strdbTable & "$] WHERE ID = ?"
                Case edbFileType.FoxPro2_0, edbFileType.FoxPro2_5 'FoxPro
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
                Case edbFileType.Csv 'CSV
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
                Case edbFileType.Tsv 'TSV
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
            End Select
            ' OLE DB matches ? placeholders by position, so the name @ID plays no part; only the
            ' order of the parameters does.
            cm.Parameters.AddWithValue("@ID", DataGridView1.CurrentRow.Cells("ID").Value)
            cm.ExecuteNonQuery()
            ' Returns True even when no row had that ID, so the grid row is still removed.
            Return True

        Catch ex2 As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If
        End Try
    End Function


    Public Sub mnuDel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuDel.Click
        Dim myCurrentIndex As Integer
        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If
        ' The index is taken only after the database delete succeeded, and before anything changes
        ' the grid's rows.
        myCurrentIndex = DataGridView1.CurrentRow.Index
        ' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
        ' the binding manager removes the table row on both.
        ' A cell left in edit would have Mono's grid drop the row below instead of this one.
        DataGridView1.CancelEdit()
        ' The database row is already gone, so this removal only updates the DataTable and the
        ' grid and issues no further command.
        BindingContext(DataGridView1.DataSource).RemoveAt(myCurrentIndex)

    End Sub

    ''' <summary>
    ''' Closing raises FormClosed, which disposes this window.
    ''' </summary>
    Public Sub mnuExit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub FLookDb_SizeChanged(sender As System.Object, e As System.EventArgs) Handles Me.SizeChanged
        Dim fsize As System.Drawing.Size
        ' リサイズされた後のフォームの内部のサイズを取得する
        fsize = Me.ClientSize
        ' The grid fills the client area below a 26-pixel band at the top. For example, a client
        ' size of 800×600 gives a grid of 800×574 placed at y=26.
        DataGridView1.SetBounds(0, 26, fsize.Width, fsize.Height - 26, System.Windows.Forms.BoundsSpecified.All)
    End Sub

End Class
