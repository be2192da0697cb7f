Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Partial Friend Class FDupliData
    Inherits System.Windows.Forms.Form

    ' Disposed, so that the menu opens a new window each time: under Mono the grid of a window shown
    ' again hangs while it rebinds.
    Private Sub FDupliData_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Holds the query result in a table named "DupliData". The grid is bound to that table, so row
    ''' removals made through the binding manager act on this table.
    ''' </summary>
    Dim dtSetLog As New DataSet("DupliData")

    ''' <summary>
    ''' These values are copied from the FLookDbMnu form's text boxes in Load and again before the
    ''' delete-all. The single-row delete reuses whatever was last stored here.
    ''' </summary>
    Dim strdbInfo1 As String
    Dim strdbInfo2 As String
    Dim strdbTable As String
    Dim strdbField As String
    Dim strdbUserid As String
    Dim strdbPasswd As String

    ''' <summary>
    ''' Builds a query that returns every row whose target-field value occurs more than once, fills
    ''' the dataset with it and binds the grid. The SQL text depends on dbFileTypeFlag.
    ''' </summary>
    Private Sub FDupliData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        strdbInfo1 = My.Forms.FLookDbMnu.info1.Text
        strdbInfo2 = My.Forms.FLookDbMnu.info2.Text
        strdbTable = My.Forms.FLookDbMnu.TargetTable.Text
        strdbField = My.Forms.FLookDbMnu.TargetField.Text
        strdbUserid = My.Forms.FLookDbMnu.tmpUid.Text
        strdbPasswd = My.Forms.FLookDbMnu.tmpPass.Text
        Dim accessNewConnection As New OleDbConnection
        Dim accessNewCommand As New OleDbCommand

        Try
            accessNewConnection.ConnectionString =
setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            Dim DtString As String = "" '  20210829 str

            ' Example: for table T and field F on Access, the query selects rows of T whose F is
            ' in the set of F values having Count(*) > 1. Two rows with F = 5 both appear, and
            ' ordering by F puts them next to each other.
            Select Case dbFileTypeFlag
                Case 0, 1 ' Access
                    DtString = "Select * From " & strdbTable & " WHERE " &
                        "(((" & strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) " &
                        "Order By " & strdbTable & ".[" & strdbField & "];"

                Case 10, 11 ' EXCEL
                    ' Excel sheets are addressed as [name$], so both the table and the qualified
                    ' column carry the dollar suffix.
                    DtString = "Select * From [" & strdbTable & "$] WHERE " &
                         "(((" & strdbTable & "$.[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "$] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) " &
                         "Order By " & strdbTable & "$.[" & strdbField & "];"
                    ' The Edit menu is turned off only for Excel sources.
                    mnuEdit.Enabled = False

                Case 20 ' FileMaker
                    DtString = "Select * From " & strdbTable & " WHERE " &
                         "(((" & strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) " &
                         "Order By " & strdbTable & ".[" & strdbField & "];"

                Case 21 ' Mysql     '  20211029
                    DtString = "Select * From " & strdbTable & " WHERE " &
                         "(((" & strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) " &
                         "Order By " & strdbTable & ".[" & strdbField & "];"

                Case Else ' その他
                    ' Any other type gets unbracketed names and no Tmp alias on the subquery.
                    DtString = "SELECT * FROM " & strdbTable & " WHERE " &
                         "(((" & strdbField & ") IN (SELECT " & strdbField & " FROM " & strdbTable & " GROUP BY " & strdbField & " HAVING Count(*)>1 ))) " &
                         "Order By " & strdbField

            End Select
            accessNewCommand.Connection = accessNewConnection
            accessNewConnection.Open()

            ' Clearing first keeps rows from an earlier fill out of the "DupliData" table.
            dtSetLog.Clear()

            ' データアダプタ作成
            Dim accessDataAdapter As New OleDbDataAdapter(DtString, accessNewConnection)
            ' Fill leaves an already opened connection open, so closing it is left to the Finally
            ' block.
            accessDataAdapter.Fill(dtSetLog, "DupliData")

            DataGridView1.DataSource = dtSetLog.Tables("DupliData")
            ' AllCells sizes each column to the widest of its cells, header included.
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        Catch exc As Exception
        Finally
            ' Runs whether building, opening or filling succeeded or threw. If it threw, the grid
            ' keeps whatever source it had before.
            accessNewConnection.Close()
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every row whose field value is duplicated, so all copies go and not just the extras.
    ''' It runs only after the OK/Cancel confirmation.
    ''' </summary>
    Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click

        If MessageBox.Show("全てのデータを削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Re-reads the menu form's values so the delete targets what that form shows now, which
        ' may differ from what Load used.
        strdbInfo1 = My.Forms.FLookDbMnu.info1.Text
        strdbInfo2 = My.Forms.FLookDbMnu.info2.Text
        strdbTable = My.Forms.FLookDbMnu.TargetTable.Text
        strdbField = My.Forms.FLookDbMnu.TargetField.Text
        strdbUserid = My.Forms.FLookDbMnu.tmpUid.Text
        strdbPasswd = My.Forms.FLookDbMnu.tmpPass.Text
        Dim accessNewConnection As New OleDbConnection
        Dim accessNewCommand As New OleDbCommand

        Try
            accessNewConnection.ConnectionString =
        setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            accessNewCommand.Connection = accessNewConnection
            accessNewConnection.Open()

            ' 削除SQL文
            Select Case dbFileTypeFlag
                ' Types 30 and 40 take the Access-style statement here, although Load gives them
                ' the generic query.
                Case 0, 1, 20, 21, 30, 40 ' Access/Filemaker　　　'  20211029
                    ' Example: if F = 5 appears in three rows, all three are deleted, leaving no
                    ' row with F = 5.
                    accessNewCommand.CommandText = "DELETE FROM " & strdbTable & " WHERE " &
                        "(((" & strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 )))"

                Case 10, 11 ' EXCEL
                    accessNewCommand.CommandText = "DELETE FROM [" & strdbTable & "$] WHERE " &
                         "(((" & strdbTable & "$.[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & strdbTable & "$] As " &
                         "Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 )))"
            End Select
            ' If the flag matches none of the cases, CommandText stays empty and ExecuteNonQuery
            ' throws, which leads to the error message below.
            accessNewCommand.ExecuteNonQuery()
            ' DataGridViewクリアー
            DataGridView1.DataSource = Nothing
            ' Unbinding leaves the grid empty, matching a table that no longer holds duplicates.
            DataGridView1.Refresh()
            MessageBox.Show("全てのデータを削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch exc As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            accessNewConnection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the database row whose ID matches the grid's current row. It returns True only when
    ''' the statement ran; Cancel or an error returns False, the Function's default value.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean

        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
            Exit Function
        End If

        ' Uses the strdb values stored earlier rather than the menu form's current text.
        Dim accessNewConnection As New OleDbConnection
        Dim accessNewCommand As New OleDbCommand

        Try
            accessNewConnection.ConnectionString =
        setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            accessNewCommand.Connection = accessNewConnection
            accessNewConnection.Open()

            ' 削除SQL文
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21, 30, 40 ' Access/Filemaker
                    ' The ID is passed as a positional ? parameter. OleDb binds parameters by
                    ' order, so the name given to AddWithValue plays no part in matching.
                    accessNewCommand.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
                    ' This needs an ID column in the grid. Without one, the Cells lookup throws
                    ' and the error message is shown.
                    accessNewCommand.Parameters.AddWithValue("ID", Me.DataGridView1.CurrentRow.Cells("ID").Value)
                Case 10, 11 ' EXCEL
                    accessNewCommand.CommandText = "DELETE FROM [" & strdbTable & "$] WHERE ID = ?"
                    accessNewCommand.Parameters.AddWithValue("ID", Me.DataGridView1.CurrentRow.Cells("ID").Value)
            End Select
            ' A delete that matches no row still reaches the Return True.
            accessNewCommand.ExecuteNonQuery()
            Return True
        Catch exc As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            accessNewConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Removes the row from the database first and only then from the bound table, so the grid
    ''' loses the row only after the delete succeeded.
    ''' </summary>
    Sub mnuDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDel.Click

        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If
        Dim r As Integer
        r = Me.DataGridView1.CurrentRow.Index
        ' Mono's Rows.RemoveAt drops only the grid's row of a bound grid and leaves the table row shown;
        ' the binding manager removes the table row on both.
        ' A cell left in edit would have Mono's grid drop the row below instead of this one.
        Me.DataGridView1.CancelEdit()
        ' RemoveAt on the binding manager removes the table row at position r. The database row is
        ' already gone, so this step only updates the data shown.
        BindingContext(Me.DataGridView1.DataSource).RemoveAt(r)

    End Sub

    Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Close raises FormClosed, whose handler disposes the form.
        Me.Close()
    End Sub


    ''' <summary>
    ''' Keeps the grid filling the client area, leaving a 26-pixel band at the top.
    ''' </summary>
    Private Sub FLookDb_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        '************************************
        '*  サイズ変更時にコントロール位置再設定
        '************************************
        Dim FClientSize As Size
        FClientSize = Me.ClientSize
        ' Example: a 640 by 480 client area gives the grid the bounds (0, 26, 640, 454).
        Me.DataGridView1.SetBounds(0, 26, FClientSize.Width, FClientSize.Height - 26, BoundsSpecified.All)

    End Sub
End Class
