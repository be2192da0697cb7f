' Sets up the data-source part of the registration form and the actions that depend on it.
' setRegistForm reads the text of the DatabaseType selector and stores a matching type code in
' dbFileType ("", 0, 1, 10, 11, 20, 21, 30, 40 or 50). It also moves, relabels, shows and hides
' the file, server, database, user and password fields so the form fits that type.
' dbTypeChangeClear and subLinkName_DropDown later branch on the dbFileType code rather than on
' the selector text, so the code must be set before they can act on the current type. The
' remaining handlers store the overwrite, append or update mode in subMode, and check input before
' opening FGrid for sub-table definition files.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Drawing.Graphics
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports WSHLib
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' データベースオプションがDBNULLの場合の再設定処理
    ''' </summary>
    ''' <remarks>add 2013/04/11</remarks>
    Private Sub setRegistForm()

        Dim DatabaseType_Text As String

        ' The type selector and its label are placed before the Select, so they stay at the same
        ' spot for every database type, including unknown ones.
        Label_DatabaseType.Location = New System.Drawing.Point(26, 21)
        DatabaseType.Location = New System.Drawing.Point(106, 18)

        DatabaseType_Text = DatabaseType.Text

        ' Matching is on the exact display text, so any text not listed falls through to Case
        ' Else. That case changes nothing, and dbFileType and the layout keep whatever the
        ' previous call set.
        Select Case DatabaseType_Text
            ' An empty selection gets the same file-based layout as Access 2000-2003, but
            ' dbFileType is left empty. subLinkName_DropDown then treats it like any other
            ' non-ODBC type.
            Case ""

                dbFileType.Text = ""

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defFileName.Location = New System.Drawing.Point(106, 50)
                OpenFileDialog_DBOpenButtonButton.Location = New System.Drawing.Point(486, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 108)
                defTableName.Location = New System.Drawing.Point(106, 105)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 105)
                dbPasswd.Location = New System.Drawing.Point(362, 105)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 140)
                ExcelFileName.Location = New System.Drawing.Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 137)
                subCsvEdit.Location = New System.Drawing.Point(487, 137)

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = True

                Database_Label.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defFileName.Visible = True
                defFileName.Enabled = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                ' Enabled input fields get the OLE colour &H80000005 and disabled ones get
                ' &H8000000F. Every case below keeps this pairing for dbPasswd and dbUserID.
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

                ' The sub-table checkbox is only enabled when ReceiveMode holds "2". Any other
                ' value, including empty, disables it, and its checked state is not changed here.
                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Access2000-2003(*.md*)"

                ' Code "0" is what the rest of the form reads to recognise this Access format.
                dbFileType.Text = "0"

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defFileName.Location = New System.Drawing.Point(106, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 108)
                defTableName.Location = New System.Drawing.Point(106, 105)

                OpenFileDialog_DBOpenButtonButton.Location = New System.Drawing.Point(486, 50)

                ' This case places the password label at y 108, while the other file-based cases
                ' use y 105, next to a password box at y 105.
                Label_dbPasswd.Location = New System.Drawing.Point(290, 108)
                dbPasswd.Location = New System.Drawing.Point(362, 105)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 140)
                ExcelFileName.Location = New System.Drawing.Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 137)
                subCsvEdit.Location = New System.Drawing.Point(487, 137)


                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = True

                Database_Label.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defFileName.Visible = True
                defFileName.Enabled = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Access2007-2016(*.accd*)"

                dbFileType.Text = "1"

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defFileName.Location = New System.Drawing.Point(106, 50)
                OpenFileDialog_DBOpenButtonButton.Location = New System.Drawing.Point(486, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 108)
                defTableName.Location = New System.Drawing.Point(106, 105)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 105)
                dbPasswd.Location = New System.Drawing.Point(362, 105)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 140)
                ExcelFileName.Location = New System.Drawing.Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 137)
                subCsvEdit.Location = New System.Drawing.Point(487, 137)

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = True

                Database_Label.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defFileName.Visible = True
                defFileName.Enabled = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Excel2000-2003(*.xl*)"

                ' Codes 10 and 11 are the values that dbTypeChangeClear and subLinkName_DropDown
                ' test for to treat the source as an Excel workbook.
                dbFileType.Text = "10"

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defFileName.Location = New System.Drawing.Point(106, 50)
                OpenFileDialog_DBOpenButtonButton.Location = New System.Drawing.Point(486, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 108)
                defTableName.Location = New System.Drawing.Point(106, 105)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 140)
                ExcelFileName.Location = New System.Drawing.Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 137)
                subCsvEdit.Location = New System.Drawing.Point(487, 137)

                defFileName.Visible = True
                defFileName.Enabled = True

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                ' For Excel the table field holds a worksheet name. subLinkName_DropDown turns it
                ' into a bracketed sheet reference ending in "$".
                TableName_Label.Text = "ワークシート名"

                Database_Label.Visible = False
                Label_dbPasswd.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                ' Excel sources have no password or user field, so both stay hidden and disabled.
                ' Unlike the other cases, the Excel cases leave subTableFlag.Enabled as it was.
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

            Case "Excel2007-2016(*.xls*)"

                dbFileType.Text = "11"

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defFileName.Location = New System.Drawing.Point(106, 50)
                OpenFileDialog_DBOpenButtonButton.Location = New System.Drawing.Point(486, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 108)
                defTableName.Location = New System.Drawing.Point(106, 105)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 140)
                ExcelFileName.Location = New System.Drawing.Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 137)
                subCsvEdit.Location = New System.Drawing.Point(487, 137)

                defFileName.Visible = True
                defFileName.Enabled = True

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "ワークシート名"

                Database_Label.Visible = False
                Label_dbPasswd.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

            Case "SQL Server(NT認証)"
                ' With Windows authentication no user ID or password is asked for. The table row
                ' therefore moves up to y 82, and the Excel-file row to y 114, filling the space.
                dbFileType.Text = "20"

                FileName_Label.Location = New System.Drawing.Point(11, 53)
                ' Server types reuse FileName_Label for the server caption and put defServerName
                ' where defFileName sits for file types. The file field and its browse button are
                ' hidden.
                defServerName.Location = New System.Drawing.Point(106, 50)

                Database_Label.Location = New System.Drawing.Point(242, 53)
                defDatabaseName.Location = New System.Drawing.Point(337, 50)

                TableName_Label.Location = New System.Drawing.Point(11, 85)
                defTableName.Location = New System.Drawing.Point(106, 82)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 85)
                dbPasswd.Location = New System.Drawing.Point(362, 82)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 117)
                ExcelFileName.Location = New System.Drawing.Point(106, 114)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 114)
                subCsvEdit.Location = New System.Drawing.Point(487, 114)


                FileName_Label.Visible = True
                FileName_Label.Text = "サーバー名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = False
                Database_Label.Visible = True
                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                defServerName.Visible = True
                defServerName.Enabled = True

                defDatabaseName.Visible = True
                defDatabaseName.Enabled = True

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_dbUserID.Visible = False

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "SQL Server(SQL Server認証)"
                ' SQL Server authentication adds the user ID (left) and password (right) on the
                ' row at y 82 to 85. This pushes the table row to y 114 and the Excel-file row to
                ' y 146.
                dbFileType.Text = "21"
                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defServerName.Location = New System.Drawing.Point(106, 50)

                Database_Label.Location = New System.Drawing.Point(242, 53)
                defDatabaseName.Location = New System.Drawing.Point(337, 50)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 85)
                dbPasswd.Location = New System.Drawing.Point(362, 82)
                Label_dbUserID.Location = New System.Drawing.Point(35, 85)
                dbUserID.Location = New System.Drawing.Point(106, 85)

                TableName_Label.Location = New System.Drawing.Point(11, 117)
                defTableName.Location = New System.Drawing.Point(106, 114)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 149)
                ExcelFileName.Location = New System.Drawing.Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 146)
                subCsvEdit.Location = New System.Drawing.Point(487, 146)

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                FileName_Label.Text = "サーバー名"

                defServerName.Visible = True
                defServerName.Enabled = True

                Database_Label.Visible = True
                defDatabaseName.Visible = True
                defDatabaseName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True


                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbUserID.Visible = True

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Oracle"
                ' Oracle positions the database label and field like SQL Server but hides them
                ' further down. Only the server alias, user ID and password are asked for.
                dbFileType.Text = "30"
                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defServerName.Location = New System.Drawing.Point(106, 50)

                Database_Label.Location = New System.Drawing.Point(242, 53)
                defDatabaseName.Location = New System.Drawing.Point(337, 50)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 85)
                dbPasswd.Location = New System.Drawing.Point(362, 82)
                Label_dbUserID.Location = New System.Drawing.Point(35, 85)
                dbUserID.Location = New System.Drawing.Point(106, 85)

                TableName_Label.Location = New System.Drawing.Point(11, 117)
                defTableName.Location = New System.Drawing.Point(106, 114)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 149)
                ExcelFileName.Location = New System.Drawing.Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 146)
                subCsvEdit.Location = New System.Drawing.Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                FileName_Label.Text = "サーバー別名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbUserID.Visible = True


                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "MySQL(ODBCデータソース)"
                ' Codes 40 and 50 are the two that subLinkName_DropDown opens through ODBC. Every
                ' other code goes through OLE DB.
                dbFileType.Text = "40"
                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defServerName.Location = New System.Drawing.Point(106, 50)

                Database_Label.Location = New System.Drawing.Point(242, 53)
                defDatabaseName.Location = New System.Drawing.Point(337, 50)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 85)
                dbPasswd.Location = New System.Drawing.Point(362, 82)
                Label_dbUserID.Location = New System.Drawing.Point(35, 85)
                dbUserID.Location = New System.Drawing.Point(106, 85)

                TableName_Label.Location = New System.Drawing.Point(11, 117)
                defTableName.Location = New System.Drawing.Point(106, 114)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 149)
                ExcelFileName.Location = New System.Drawing.Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 146)
                subCsvEdit.Location = New System.Drawing.Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                ' For the ODBC types the server field holds a data source name, and there is no
                ' separate database field.
                FileName_Label.Text = "データソース名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbUserID.Visible = True


                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "PostgreSQL(ODBCデータソース)"
                dbFileType.Text = "50"
                FileName_Label.Location = New System.Drawing.Point(11, 53)
                defServerName.Location = New System.Drawing.Point(106, 50)

                Database_Label.Location = New System.Drawing.Point(242, 53)
                defDatabaseName.Location = New System.Drawing.Point(337, 50)

                Label_dbPasswd.Location = New System.Drawing.Point(290, 85)
                dbPasswd.Location = New System.Drawing.Point(362, 82)
                Label_dbUserID.Location = New System.Drawing.Point(35, 85)
                dbUserID.Location = New System.Drawing.Point(106, 85)

                TableName_Label.Location = New System.Drawing.Point(11, 117)
                defTableName.Location = New System.Drawing.Point(106, 114)

                Label_ExcelFileName.Location = New System.Drawing.Point(11, 149)
                ExcelFileName.Location = New System.Drawing.Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New System.Drawing.Point(441, 146)
                subCsvEdit.Location = New System.Drawing.Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                FileName_Label.Text = "データソース名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_dbUserID.Visible = True

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' 表示データ更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub dbTypeChangeClear()
        If MessageBox.Show("データファイルに関係する設定項目もクリアしますか？", _AssemblyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            defServerName.Text = ""
            defFileName.Text = ""
            defTableName.Text = ""
            MessageFld.Text = ""
            CollateFld.Text = ""
            MarkFld.Text = ""
            subExcelFileName.Text = ""
            subTableFlag.CheckState = CheckState.Unchecked
            subTableName.Text = ""
            subLinkName.Text = ""
            mainLinkName.Text = ""
            subTableFlag2.CheckState = CheckState.Unchecked
            subExcelFileName2.Text = ""
            subTableName2.Text = ""
            subTable2LinkName.Text = ""
            subTable1LinkName.Text = ""
            ' The text in dbFileType is compared as a string here, so an empty code is simply
            ' no match. Codes 10 and 11 are the two Excel types set in setRegistForm, so for an
            ' Excel source the sub-table checkbox ends up unchecked and disabled after clearing.
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                subTableFlag.CheckState = CheckState.Unchecked
                subTableFlag.Enabled = False
            End If

            ' After clearing, every sub-table (1) input is disabled and greyed, whatever the
            ' source type. subTableFlag itself stays enabled for non-Excel types, so the user can
            ' tick it again.
            subExcelFileName.Enabled = False
            subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            subTableName.Enabled = False
            subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            subLinkName.Enabled = False
            subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            mainLinkName.Enabled = False
            mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            subCsv1Edit.Enabled = False
            ' Sub-table (2) is always unchecked and disabled here, along with its browse and edit
            ' buttons, regardless of the source type.
            subTableFlag2.CheckState = CheckState.Unchecked
            subTableFlag2.Enabled = False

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
    ''' <summary>
    ''' CheckedChanged fires both on the button being cleared and on the one being selected. Only
    ''' the newly checked button writes, so subMode ends up holding its code: Option3 gives "1",
    ''' Option4 gives "0", Option5 gives "2".
    ''' </summary>
    Private Sub Option3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option3.CheckedChanged
        '上書き
        If eventSender.Checked Then subMode.Text = "1"
    End Sub
    Private Sub Option4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option4.CheckedChanged
        '追加
        If eventSender.Checked Then subMode.Text = "0"
    End Sub
    Private Sub Option5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option5.CheckedChanged
        '更新追加
        If eventSender.Checked Then subMode.Text = "2"
    End Sub
    ''' <summary>
    ''' The table name is tested without trimming but the file name is trimmed. So a table name made
    ''' only of spaces passes the first check, while a file name of spaces is rejected.
    ''' </summary>
    Private Sub subCsv1Edit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subCsv1Edit.Click
        If Len(subTableName.Text) = 0 Then
            MessageBox.Show("先にサブテーブル(1) のテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(subExcelFileName.Text)) = 0 Then
            MessageBox.Show("定義ファイル名を入力してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The field is enabled before Focus because a disabled control cannot receive focus.
            ' dbTypeChangeClear may have left this field disabled.
            subExcelFileName.Enabled = True
            subExcelFileName.Focus()
            Exit Sub
        End If

        ' The integer 2 becomes the text "2" through implicit conversion. It marks sub-table (1);
        ' the sub-table (2) handler uses 3. Both this flag and csvDefFileName are set before
        ' ShowDialog, so they hold this table's values while the dialog is open.
        ExcelFileFlag.Text = 2
        csvDefFileName = Trim(subExcelFileName.Text)

        FGrid.ShowDialog()
    End Sub
    Private Sub subCsv2Edit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subCsv2Edit.Click
        If Len(subTableName2.Text) = 0 Then
            MessageBox.Show("先にサブテーブル(2) のテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Here the field is focused without being enabled first. Focus only moves input to it if
        ' the field is already enabled.
        If Len(Trim(subExcelFileName2.Text)) = 0 Then
            MessageBox.Show("定義ファイル名を入力してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            subExcelFileName2.Focus()
            Exit Sub
        End If

        ' Flag "3" and the trimmed definition file name select sub-table (2) for the FGrid dialog.
        ' ShowDialog blocks until that dialog closes.
        ExcelFileFlag.Text = 3
        csvDefFileName = Trim(subExcelFileName2.Text)
        FGrid.ShowDialog()
    End Sub
    ''' <summary>
    ''' Runs each time the list is opened, so it reconnects and rebuilds the list from the current
    ''' settings every time. The column names come from the table in defTableName, not from
    ''' subTableName.
    ''' </summary>
    Private Sub subLinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subLinkName.DropDown
        Dim objConnection As System.Data.Common.DbConnection = Nothing
        Dim objCommand As System.Data.Common.DbCommand
        Dim objDataReader As System.Data.Common.DbDataReader

        Dim defConnection As String

        ' setDefConnectionString builds the connection string for the current settings, and the
        ' provider chosen below must match it.
        defConnection = setDefConnectionString()

        ' Codes "40" and "50" are the MySQL and PostgreSQL data sources. Every other code,
        ' including empty, opens an OLE DB connection.
        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            objConnection = New OdbcConnection(defConnection)
            objCommand = New OdbcCommand
        Else
            objConnection = New OleDbConnection(defConnection)
            objCommand = New OleDbCommand
        End If

        ' Any failure in this block is shown in a message, for example a missing table or
        ' a connection that cannot open. If it happens before the list is cleared, the old items
        ' remain; after that point the list may be empty or partly filled.
        Try

            objCommand.Connection = objConnection
            objConnection.Open()

            Dim strCmd As String

            '2013/06/06 EXCEL対応
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                strCmd = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                ' For other sources the table name is inserted as typed, so it must already be
                ' valid in that database's SQL. For example, T_Main gives SELECT * FROM T_Main.
                strCmd = "SELECT * FROM " & defTableName.Text
            End If

            objCommand.CommandText = strCmd
            objDataReader = objCommand.ExecuteReader()

            Dim cellData As String = ""
            Dim i As Short

            ' The old items are cleared only after the query has succeeded. If the connection or
            ' query fails, the list keeps what it showed before.
            subLinkName.Items.Clear()
            ' Only the result's schema is used: each column name is added in column order, and no
            ' rows are read. A table with no columns leaves the list empty.
            For i = 0 To objDataReader.FieldCount - 1
                cellData = objDataReader.GetName(i)
                subLinkName.Items.Add(cellData)
            Next
            objDataReader.Close()

            objConnection.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル間リンクフィールド取得の際にエラーが発生しました。" & vbCrLf & ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed again here, so it is released even when the Try block fails
            ' partway. Calling Close on a connection that is already closed has no effect.
            If objConnection IsNot Nothing Then objConnection.Close()
        End Try

    End Sub

End Class
