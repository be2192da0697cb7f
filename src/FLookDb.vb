' Shows one table of the OLE DB source chosen on the FLookDbMnu form in a grid, and lets the user
' delete every row or the current row. The load handler copies the source settings from that
' form's text fields into the string fields. Each delete reuses those fields to open its own
' connection, so Load must run first. Each operation opens and closes its own connection inside
' its own Try block.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic

Friend Class FLookDb
    Inherits System.Windows.Forms.Form

    ' Disposed, so that the menu opens a new window each time: under Mono the grid of a window shown
    ' again hangs while it rebinds.
    Private Sub FLookDb_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    'エクスポート
    Private Const acExport As Short = 1

    'DB接続文字列格納用
    Dim strdbInfo1 As String
    Dim strdbInfo2 As String
    Dim strdbTable As String
    Dim strdbUserid As String
    Dim strdbPasswd As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FLookDb_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text

        Dim conn As New OleDbConnection
        Dim objCmd As New OleDbCommand()
        Dim strSQL As String

        Try
            conn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            ' For flag values 10 and 11 the table is written as [name$], the bracketed sheet form
            ' OLE DB uses for worksheets, and mnuEdit is turned off; any other value uses the bare
            ' table name.
            Select Case dbFileTypeFlag
                Case 10, 11
                    strSQL = "SELECT * From [" & strdbTable & "$]"
                    Me.mnuEdit.Enabled = False
                Case Else
                    strSQL = "SELECT * From " & strdbTable
            End Select
            objCmd.Connection = conn

            conn.Open()

            Dim ds As New DataSet("lookdb")

            Dim DataAdapter As New OleDbDataAdapter(strSQL, conn)
            ' The DataTable is named ErrorLog whichever table is read; binding the grid to it
            ' creates the binding manager that mnuDelete_Click later removes rows through.
            DataAdapter.Fill(ds, "ErrorLog")
            Me.DataGridView1.DataSource = ds.Tables("ErrorLog")
            ' 項目の幅設定
            Me.DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Catch ex As Exception
        Finally
            ' Runs on success and failure alike, so the connection is closed and the cursor reset
            ' even when loading stops early.
            If conn IsNot Nothing Then conn.Close()
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    '全データ削除
    Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click

        Dim iRet As DialogResult

        iRet = MessageBox.Show("全てのデータを削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If iRet = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim conn As New OleDbConnection
        Dim objCmd As New OleDbCommand()
        Dim strSQL As String

        '削除処理
        Try
            conn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            objCmd.Connection = conn

            conn.Open()

            Select Case dbFileTypeFlag
                Case 10, 11
                    objCmd.CommandText = "DELETE From [" & strdbTable & "$]"
                Case Else
                    objCmd.CommandText = "DELETE From " & strdbTable
            End Select


            objCmd.ExecuteNonQuery()

            ' The grid is unbound rather than reloaded, so it stays empty until the window is
            ' opened again.
            Me.DataGridView1.DataSource = Nothing
            Me.DataGridView1.Refresh()

            MessageBox.Show("全てのデータを削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the DELETE command ran, so the caller touches the grid only after the
    ''' database row is gone. A missing current row or ID cell raises inside the Try, which shows
    ''' the error message and returns False.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean

        Dim iRet As DialogResult

        iRet = MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If iRet = Windows.Forms.DialogResult.Cancel Then
            Return False
        End If

        Dim conn As New OleDbConnection
        Dim objCmd As New OleDbCommand()

        '削除処理
        Try
            conn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            objCmd.Connection = conn
            conn.Open()
            Select Case dbFileTypeFlag
                Case 10, 11
                    objCmd.CommandText = "DELETE From [" & strdbTable & "$] WHERE ID = ?"
                Case Else
                    objCmd.CommandText = "DELETE From " & strdbTable & " WHERE ID = ?"
            End Select
            ' OLE DB binds ? markers by position, so this one parameter fills the single marker
            ' whatever its name; the value comes from the current row, not from a multi-row
            ' selection.
            objCmd.Parameters.AddWithValue("ID", Me.DataGridView1.CurrentRow.Cells("ID").Value())

            objCmd.ExecuteNonQuery()
            Return True

        Catch ex As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' A cancelled or failed database delete leaves the grid untouched.
    ''' </summary>
    Public Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click
        Dim i As Integer

        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If

        i = Me.DataGridView1.CurrentRow.Index '現在のカーソルの行の番号が "i" に入る
        ' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
        ' the binding manager removes the table row on both.
        ' A cell left in edit would have Mono's grid drop the row below instead of this one.
        Me.DataGridView1.CancelEdit()
        BindingContext(Me.DataGridView1.DataSource).RemoveAt(i) 'そのカーソルのある行をグリッドから消す

    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub FLookDb_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        With ClientSize
            ' Leaves a 26-pixel band free at the top and stretches the grid over the rest; a
            ' client size of 800 by 600 puts the grid at (0, 26) with size 800 by 574.
            DataGridView1.SetBounds(0, 26, .Width, .Height - 26, BoundsSpecified.All)
        End With
    End Sub

End Class
