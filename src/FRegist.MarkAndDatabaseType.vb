' Event handlers for the registration form that read table structure from the configured data
' source, turn the chosen mark character into a numeric code, confirm the mail-deletion setting,
' and react when the database type changes. Queries are assembled from the text of form fields.
' The link-field drop-down picks an ODBC or OLE DB connection from the dbFileType code and lists
' the column names of the sub table. A database type change first calls setRegistForm; only when
' the active window's title is "受信メール設定" does it then show warnings and clear type-dependent
' settings.
Option Strict Off
Option Explicit On
Imports System.Data.Common
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    Private Sub MarkFldCheck()
        Dim Cnn As New System.Data.OleDb.OleDbConnection
        Dim Cmd As New System.Data.OleDb.OleDbCommand
        Dim DW As System.Data.OleDb.OleDbDataReader
        Try
            Cnn.ConnectionString = setDefNbitConnectionString()
            Cnn.Open()
            Cmd.Connection = Cnn
            ' The query selects only the column named in MarkFld, so the reader's field 0 is that
            ' column.
            Cmd.CommandText = "SELECT " & MarkFld.Text & " FROM " & Trim(defTableName.Text)
            DW = Cmd.ExecuteReader
            ' Shows the .NET type of the selected column, for example System.String for a text
            ' field.
            MessageBox.Show(DW.GetFieldType(0).ToString)
            DW.Close()
        Catch ex As Exception
        Finally
            If Cnn IsNot Nothing Then
                Cnn.Close()
            End If
        End Try

    End Sub
    Private Sub mainLinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mainLinkName.DropDown
        Dim cn As DbConnection = Nothing
        Dim cmd As DbCommand
        Dim DW As DbDataReader
        Dim SQL As String
        Dim Temp As String = setDefConnectionString()

        'データベースの種類に応じ、DbCommand・Connectionの派生クラスのインスタンスを生成する
        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New System.Data.Odbc.OdbcConnection(Temp)
            cmd = New System.Data.Odbc.OdbcCommand()
        Else
            cn = New System.Data.OleDb.OleDbConnection(Temp)
            cmd = New System.Data.OleDb.OleDbCommand()
        End If

        Try
            cmd.Connection = cn

            cn.Open()
            'CSV、EXCELの場合
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                ' Codes "10" and "11" name an Excel worksheet, so the table is written as [name$].
                ' For example, Sheet1 becomes [Sheet1$].
                SQL = "SELECT * FROM [" & subTableName.Text & "$]"
            Else 'それ以外(MDBやODBCの場合)
                SQL = "SELECT * FROM " & subTableName.Text
            End If
            cmd.CommandText = SQL
            DW = cmd.ExecuteReader
            Dim Str1 As String = ""
            ' The list is cleared before it is filled, so repeated drop-downs do not add the same
            ' names again.
            mainLinkName.Items.Clear()
            Dim i As Short
            ' Only the column names are read; no rows are fetched from the reader.
            For i = 0 To DW.FieldCount - 1
                Str1 = DW.GetName(i)
                mainLinkName.Items.Add(Str1)
            Next i
            DW.Close()

            cn.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル間リンクフィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Private Sub MarkFld_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkFld.DropDown
        getMarkFld()
    End Sub
    Private Sub mailDelete_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MailDelete.MouseDown

        ' The state is read before it changes, so only a change to checked asks for confirmation.
        ' Cancel leaves it unchecked. The box does not toggle itself (AutoCheck is off), so a
        ' click on a checked box unchecks it here.
        If MailDelete.CheckState = CheckState.Unchecked Then '値取得前に確認
            If MessageBox.Show("削除設定にチェックすると受信後、電子メールが削除されます。" & vbCr & "削除設定を行いますが、テストで正常に読み込めることを確認しましたか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then
                MailDelete.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        Else
            MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

    End Sub


    Private Sub MarkList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkList.SelectedIndexChanged
        ' Each listed mark sets a code: half-width marks 1 to 5, full-width marks 11 to 15, and
        ' "】" 21. For example, "= (半角ｲｺｰﾙ)" sets MarkType to "3". Text that matches no entry
        ' leaves MarkType unchanged.
        If MarkList.Text = ": (半角ｺﾛﾝ)" Then
            MarkType.Text = CStr(1)
        ElseIf MarkList.Text = "; (半角ｾﾐｺﾛﾝ)" Then
            MarkType.Text = CStr(2)
        ElseIf MarkList.Text = "= (半角ｲｺｰﾙ)" Then
            MarkType.Text = CStr(3)
        ElseIf MarkList.Text = "- (半角ﾊｲﾌﾝ)" Then
            MarkType.Text = CStr(4)
        ElseIf MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)" Then
            MarkType.Text = CStr(5)

        ElseIf MarkList.Text = "： (全角ｺﾛﾝ)" Then
            MarkType.Text = CStr(11)
        ElseIf MarkList.Text = "； (全角ｾﾐｺﾛﾝ)" Then
            MarkType.Text = CStr(12)
        ElseIf MarkList.Text = "＝ (全角ｲｺｰﾙ)" Then
            MarkType.Text = CStr(13)
        ElseIf MarkList.Text = "－ (全角ﾊｲﾌﾝ)" Then
            MarkType.Text = CStr(14)
        ElseIf MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)" Then
            MarkType.Text = CStr(15)
        ElseIf MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)" Then
            MarkType.Text = CStr(21)
        End If
    End Sub


    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Me.Close()
    End Sub


    Private Sub DatabaseType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DatabaseType.SelectedIndexChanged
        'コンボボックス内項目選択時
        setRegistForm()

        Try
            ' If no form is active, ActiveForm is Nothing and the empty Catch absorbs the
            ' resulting exception.
            If Form.ActiveForm.Text = "受信メール設定" Then
                Select Case DatabaseType.Text
                    ' An empty DatabaseType text also shows the end-of-support warning.
                    Case "Access2000-2003(*.md*)", ""
                        System.Windows.Forms.MessageBox.Show("選択したデータファイルは、Microsoft社がすでにサポートを終了しています。" & vbCrLf & "それに伴い弊社としてもサポート対象外とさせていただきます。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case "Excel2000-2003(*.xl*)"
                        System.Windows.Forms.MessageBox.Show("選択したデータファイルは、Microsoft社がすでにサポートを終了しています。" & vbCrLf & "それに伴い弊社としてもサポート対象外とさせていただきます。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Select

                ' Option Strict is off, so the text is compared with these numbers as a number;
                ' text that is not numeric throws and is absorbed by the Catch.
                Select Case dbFileType.Text
                    '自社データベース、csvファイル、excelファイル
                    Case 0, 1, 10, 11
                        ' Settings are cleared only when a file name is already filled in, so a
                        ' blank form is left as it is.
                        If Not String.IsNullOrEmpty(defFileName.Text) Then
                            dbTypeChangeClear()
                        End If
                        '他社データベース
                    Case Else
                        ' Other database types depend on a server name instead, so that field
                        ' decides whether dbTypeChangeClear runs.
                        If Not String.IsNullOrEmpty(defServerName.Text) Then
                            dbTypeChangeClear()
                        End If

                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
