' Creates a new Access database file with ADOX, adds one named table to it, and then hands the
' file and table names on to the FAccessFile form. On load both text boxes are cleared and set to
' the default colour. The browse button fills in the path and turns both boxes white. The create
' button checks that both names are present, builds the file and table, and only on success closes
' this form and opens FAccessFile with the names filled in.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADOX
Imports System.Data.OleDb

Friend Class FAccessMake
    Inherits System.Windows.Forms.Form

#Region "newファイル設定"
    '１．アクセサリのフォルダ参照 
    Private Sub SaveFileDialog_OpenButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveFileDialog_OpenButton.Click
        'ファイル保存画面
        Dim MySaveFileDialog As System.Windows.Forms.SaveFileDialog
        MySaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Dim AccFileName As String
        MySaveFileDialog.Title = "ファイル名設定"
        MySaveFileDialog.FileName = "" '初期ファイル名
        MySaveFileDialog.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access ﾃﾞｰﾀﾍﾞｰｽ (*.accd*)|*.accd*"
        ' Index 2 is the second filter entry, so the dialog opens on the Access filter rather than
        ' all files.
        MySaveFileDialog.FilterIndex = 2
        MySaveFileDialog.RestoreDirectory = True '保存前のカレントディレクトリを復元する
        If MySaveFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            '' ファイル名を変数に格納します
            AccFileName = MySaveFileDialog.FileName.ToLower
            '拡張子が指定されているかをチェック
            If AccFileName.EndsWith(".accdb") Or AccFileName.EndsWith(".accde") Then
                AccessFileName.Text = MySaveFileDialog.FileName
            Else
                ' Any other ending gets ".accdb" appended, so "sales" becomes "sales.accdb" and
                ' "a.mdb" becomes "a.mdb.accdb".
                AccessFileName.Text = MySaveFileDialog.FileName & ".accdb"
            End If

            ' White marks both boxes as set, replacing the colour given on load.
            AccessFileName.BackColor = System.Drawing.Color.White
            AccessTableName.BackColor = System.Drawing.Color.White
            AccessTableName.Focus()
        End If
        MySaveFileDialog.Dispose()
    End Sub

    '２．新規作成ボタン
    Private Sub MakeAccessFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MakeAccessFile.Click
        '１）必須項目入力
        Dim AccFileName As String
        If Trim(AccessFileName.Text) = "" Then
            'ACCess生成ファイル未設定エラー
            Call MessageBox.Show("新規作成するデータベースファイル名を指定してください" & vbCrLf & "参照ボタンをクリックするとダイアログが表示されます", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            AccessFileName.Focus()
            Exit Sub
        Else
            AccFileName = AccessFileName.Text
        End If
        Dim AccTableName As String
        If Trim(AccessTableName.Text) = "" Then
            'Access生成テーブル未設定エラー
            Call MessageBox.Show("作成するテーブル名を入力してください" & vbCrLf & "但し、テーブル名の最初の文字に数字を指定しないでください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            AccTableName = AccessTableName.Text
        End If
        Dim SQL As String
        ' The same string is used both to create the file and as the active connection for adding
        ' the table.
        SQL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & AccFileName & ";" & ";Jet OLEDB:Engine Type=" & 6 & ";"
        '3)Accessファイルの生成
        Dim Made As Boolean = False
        Try

            Dim cat As Catalog
            Dim tbl As Table

            cat = New Catalog()
            'ファイル生成
            cat.Create(SQL)
            ' The catalog must be connected to the new file before Tables.Append can write the
            ' table into it.
            cat.let_ActiveConnection(SQL)

            '3)データテーブル生成
            tbl = New Table()
            tbl.Name = AccTableName
            cat.Tables.Append(tbl)
            ' ActiveConnection is late-bound, so Close is called by name.
            VB.CallByName(cat.ActiveConnection, "Close", VB.CallType.Method)
            ' Made becomes True only when every step above succeeds; after an error the message is
            ' shown and this form stays open.
            Made = True

        Catch ex As Exception
            Call MessageBox.Show("Accessファイル作成時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Made Then
                '選択状態WK
                Dim temp As FAccessFile
                ' Runs only after the file and table were created; the validation exits come
                ' before Try, so both names are always set here.
                temp = My.Forms.FAccessFile
                temp.AccessFile.Text = AccFileName
                temp.AccessTable.Text = AccTableName
                ' This form closes first, then FAccessFile opens modally.
                Close()
                temp.ShowDialog()
            End If
        End Try 'DB

    End Sub

#End Region

#Region "クローズ"
    Private Sub AccessMakeCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccessMakeCancel.Click
        Close()
    End Sub

#End Region

#Region "フォームロード"
    Private Sub FAccessMake_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AccessFileName.Text = ""
        ' Reverts both boxes to the unset look that the browse button later replaces with white.
        AccessFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F) 'デフォルト色
        AccessTableName.Text = ""
        AccessTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F) 'デフォルト色
    End Sub

#End Region
End Class
