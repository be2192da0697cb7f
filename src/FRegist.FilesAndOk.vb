' Drives part of the mail-receive registration form: the layout switch for receive modes 1 to 4,
' the file-picker buttons, the OK-button save and the SSL port toggle. ReceiveMode.Text is the
' single source of the mode, and its TextChanged handler rebuilds the DatabaseType list and
' enables, greys, shows or moves the dependent controls. dbFileType.Text steers both the data-file
' dialog's filter and extension check and which list mode 3 gets. OK copies dbFileType into the
' shared dbFileTypeFlag, then checks in a fixed order: duplicate name, TextCheck, collate
' settings, Access or MySQL preparation. Only then does it add or change the setting and refresh
' the account list.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the form for the mode number in ReceiveMode.Text. Each branch writes the normalised
    ''' mode back to ReceiveMode.Text and checks the matching radio button, so the text box, radio
    ''' buttons and control states stay in step. Disabled inputs are greyed and enabled ones given
    ''' the window colour. Modes 1, 3 and 4 always uncheck and lock both sub-table flags, so leaving
    ''' mode 2 drops any sub-table setup.
    ''' </summary>
    Private Sub ReceiveMode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReceiveMode.TextChanged


        ' Holds the DatabaseType text across Items.Clear so the choice shown before the rebuild is
        ' put back afterwards.
        Dim Dammy_Renamed As String

        ' Val reads leading digits and gives 0 for empty or non-numeric text, so "", "abc" and "5"
        ' all fall through to the final Else branch.
        If Val(ReceiveMode.Text) = 1 Then

            ' Saved before Items.Clear, because clearing the item list can leave the combo's text
            ' blank.
            Dammy_Renamed = DatabaseType.Text
            With DatabaseType
                .Items.Clear()
                .Items.Add("Access2007-2016(*.accd*)")
                .Items.Add("Access2000-2003(*.md*)")
                .Items.Add("Excel2007-2016(*.xls*)")
                .Items.Add("Excel2000-2003(*.xl*)")
                .Items.Add("SQL Server(NT認証)")
                .Items.Add("SQL Server(SQL Server認証)")
                .Items.Add("Oracle")
                .Items.Add("MySQL(ODBCデータソース)")
                .Items.Add("PostgreSQL(ODBCデータソース)")
                ' Restores the saved text. In modes 1, 2 and 4 the list includes both Excel
                ' entries, so an Excel choice made earlier is still valid here.
                .Text = Dammy_Renamed
            End With
            'コンボボックスの設定

            RcvMode1.Checked = True
            ' Writing "1" back re-raises TextChanged only when the text actually changes. For
            ' example, "01" becomes "1" and this branch runs once more with the same result, while
            ' "1" itself raises nothing further.
            ReceiveMode.Text = CStr(1)
            MarkList.Enabled = True
            ' ColorTranslator.FromOle with the high bit set maps to a system colour. This code
            ' gives the window background (editable look); the &H8000000F code used elsewhere
            ' gives the control face (greyed look).
            MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Label_MarkList.Enabled = True
            CollateTypeList.Enabled = False
            CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            RM2Option.Enabled = False '単数ヘッダ複数本文
            Label_RM2Option.Enabled = False
            ' The main definition CSV button, its edit control and ExcelFileName are enabled only
            ' in mode 2. Every other branch locks them.
            OpenFileDialog_CsvOpenButtonButton.Enabled = False
            subCsvEdit.Enabled = False
            Label_ExcelFileName.Enabled = False
            ExcelFileName.Enabled = False
            ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            ' Frame1 and its two labels carry the field-name inputs that only modes 3 and 4 use.
            Frame1.Visible = False
            Label_Fld1.Visible = False
            Label_Fld2.Visible = False

            MessageFld.Visible = True
            MessageFld.Enabled = False
            MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            ' The field that is in use sits at x=216. The hidden fields are parked at x=224, so
            ' only one field occupies a slot at a time.
            MessageFld.Location = New System.Drawing.Point(216, 16)

            CollateFld.Visible = False
            CollateFld.Location = New System.Drawing.Point(224, 16)
            MarkFld.Visible = False
            MarkFld.Location = New System.Drawing.Point(224, 16)

            'サブテーブル追加、更新
            subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
            ' Unchecking before disabling guarantees that a locked sub-table flag can never remain
            ' checked.
            subTableFlag.Enabled = False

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
            'サブテーブル追加、更新
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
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



        ElseIf Val(ReceiveMode.Text) = 2 Then

            Dammy_Renamed = DatabaseType.Text
            With DatabaseType
                .Items.Clear()
                .Items.Add("Access2007-2016(*.accd*)")
                .Items.Add("Access2000-2003(*.md*)")
                .Items.Add("Excel2007-2016(*.xls*)")
                .Items.Add("Excel2000-2003(*.xl*)")
                .Items.Add("SQL Server(NT認証)")
                .Items.Add("SQL Server(SQL Server認証)")
                .Items.Add("Oracle")
                .Items.Add("MySQL(ODBCデータソース)")
                .Items.Add("PostgreSQL(ODBCデータソース)")
                .Text = Dammy_Renamed
            End With
            'コンボボックスの設定

            RcvMode2.Checked = True
            ReceiveMode.Text = CStr(2)
            MarkList.Enabled = False
            MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            Label_MarkList.Enabled = False
            CollateTypeList.Enabled = False
            CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            ' Mode 2 is the only mode that keeps sub tables. Here the flags are not reset: their
            ' current check state decides which sub-table inputs open up.
            RM2Option.Enabled = True '単数ヘッダ複数本文
            Label_RM2Option.Enabled = True
            OpenFileDialog_CsvOpenButtonButton.Enabled = True
            subCsvEdit.Enabled = True
            Label_ExcelFileName.Enabled = True
            ExcelFileName.Enabled = True
            ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

            Frame1.Visible = False
            Label_Fld1.Visible = False
            Label_Fld2.Visible = False

            MessageFld.Visible = False
            CollateFld.Visible = False

            CollateFld.Location = New System.Drawing.Point(224, 16)
            MarkFld.Visible = False
            MarkFld.Location = New System.Drawing.Point(224, 16)

            'サブテーブル追加、更新
            If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
                ' Sub table 1 is checked, so its name, link fields and file box become editable.
                subTableFlag.Enabled = True

                subExcelFileName.Enabled = True
                subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                subTableName.Enabled = True
                subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                subLinkName.Enabled = True
                subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                mainLinkName.Enabled = True
                mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

                ' The CSV picker and edit control depend on the file box already holding text.
                ' They are evaluated only when the mode is (re)applied, not as the user types.
                If Len(subExcelFileName.Text) > 0 Then
                    OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = True
                    subCsv1Edit.Enabled = True
                Else
                    OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
                    subCsv1Edit.Enabled = False
                End If

            Else
                ' Sub table 1 unchecked: the flag stays available so the user can turn it on, but
                ' all of its inputs stay locked.
                subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
                subTableFlag.Enabled = True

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
            End If

            'サブテーブル追加、更新

            If subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then
                subTableFlag2.Enabled = True

                subExcelFileName2.Enabled = True
                subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                subTableName2.Enabled = True
                subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                subTable1LinkName.Enabled = True
                subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                subTable2LinkName.Enabled = True
                subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

                If Len(subExcelFileName2.Text) > 0 Then
                    OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = True
                    subCsv2Edit.Enabled = True
                Else
                    OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
                    subCsv2Edit.Enabled = False
                End If

            Else
                ' Sub table 2 may be switched on only while sub table 1 is checked. For example,
                ' flag1 checked and flag2 unchecked leaves flag2 enabled but its inputs locked;
                ' with both unchecked, flag2 is locked too.
                If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
                    subTableFlag2.Enabled = True
                Else
                    subTableFlag2.Enabled = False
                End If

                subExcelFileName2.Enabled = False
                subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                subTableName2.Enabled = False
                subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                subTable1LinkName.Enabled = False
                subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                subTable2LinkName.Enabled = False
                subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
                subCsv2Edit.Enabled = False
            End If

        ElseIf Val(ReceiveMode.Text) = 3 Then

            ' Mode 3 offers no Excel entries. When no data-file type is recorded, the current
            ' DatabaseType text is kept across the rebuild.
            If String.IsNullOrEmpty(dbFileType.Text) = True Then
                Dammy_Renamed = DatabaseType.Text
                With DatabaseType
                    .Items.Clear()
                    .Items.Add("Access2007-2016(*.accd*)")
                    .Items.Add("Access2000-2003(*.md*)")
                    .Items.Add("SQL Server(NT認証)")
                    .Items.Add("SQL Server(SQL Server認証)")
                    .Items.Add("Oracle")
                    .Items.Add("MySQL(ODBCデータソース)")
                    .Items.Add("PostgreSQL(ODBCデータソース)")
                    .Text = Dammy_Renamed
                End With
            Else
                ' Option Strict Off converts the text to a number for these comparisons, so a
                ' non-empty dbFileType must be numeric. Codes 10 and 11 are the Excel types
                ' handled in the data-file dialog below.
                If dbFileType.Text = 10 Or dbFileType.Text = 11 Then
                    With DatabaseType
                        .Items.Clear()
                        .Items.Add("Access2007-2016(*.accd*)")
                        .Items.Add("Access2000-2003(*.md*)")
                        .Items.Add("SQL Server(NT認証)")
                        .Items.Add("SQL Server(SQL Server認証)")
                        .Items.Add("Oracle")
                        .Items.Add("MySQL(ODBCデータソース)")
                        .Items.Add("PostgreSQL(ODBCデータソース)")
                    End With
                    ' For an Excel type the old text is not restored, because no Excel entry
                    ' exists in this list. The selection handler is called directly so that its
                    ' handling runs against the rebuilt list.
                    DatabaseType_SelectedIndexChanged(DatabaseType, New System.EventArgs())
                Else
                    Dammy_Renamed = DatabaseType.Text
                    With DatabaseType
                        .Items.Clear()
                        .Items.Add("Access2007-2016(*.accd*)")
                        .Items.Add("Access2000-2003(*.md*)")
                        .Items.Add("SQL Server(NT認証)")
                        .Items.Add("SQL Server(SQL Server認証)")
                        .Items.Add("Oracle")
                        .Items.Add("MySQL(ODBCデータソース)")
                        .Items.Add("PostgreSQL(ODBCデータソース)")
                        .Text = Dammy_Renamed
                    End With
                End If
            End If
            'コンボボックスの設定

            RcvMode3.Checked = True
            ReceiveMode.Text = CStr(3)
            MarkList.Enabled = False
            MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            Label_MarkList.Enabled = False
            CollateTypeList.Enabled = False
            CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            RM2Option.Enabled = False '単数ヘッダ複数本文
            Label_RM2Option.Enabled = False
            OpenFileDialog_CsvOpenButtonButton.Enabled = False
            subCsvEdit.Enabled = False
            Label_ExcelFileName.Enabled = False
            ExcelFileName.Enabled = False
            ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            ' Mode 3 shows the frame with a single input, MessageFld, labelled as the body output
            ' field. The second label stays hidden.
            Frame1.Visible = True
            Label_Fld1.Visible = True
            Label_Fld1.Enabled = True
            Label_Fld1.Text = "本文出力フィールド名"
            Label_Fld2.Visible = False

            MessageFld.Visible = True
            MessageFld.Enabled = True
            MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)

            MessageFld.Location = New System.Drawing.Point(216, 16)

            CollateFld.Visible = False
            CollateFld.Location = New System.Drawing.Point(224, 16)
            MarkFld.Visible = False
            MarkFld.Location = New System.Drawing.Point(224, 16)

            'サブテーブル追加、更新
            subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableFlag.Enabled = False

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
            'サブテーブル追加、更新
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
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

        ElseIf Val(ReceiveMode.Text) = 4 Then

            Dammy_Renamed = DatabaseType.Text
            With DatabaseType
                .Items.Clear()
                .Items.Add("Access2007-2016(*.accd*)")
                .Items.Add("Access2000-2003(*.md*)")
                .Items.Add("Excel2007-2016(*.xls*)")
                .Items.Add("Excel2000-2003(*.xl*)")
                .Items.Add("SQL Server(NT認証)")
                .Items.Add("SQL Server(SQL Server認証)")
                .Items.Add("Oracle")
                .Items.Add("MySQL(ODBCデータソース)")
                .Items.Add("PostgreSQL(ODBCデータソース)")
                .Text = Dammy_Renamed
            End With
            'コンボボックスの設定

            RcvMode4.Checked = True
            ReceiveMode.Text = CStr(4)
            MarkList.Enabled = False
            MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            Label_MarkList.Enabled = False
            ' Mode 4 is the only mode that enables the collate-type list. Ok_Button_Click later
            ' insists that CollateType is filled in this mode.
            CollateTypeList.Enabled = True
            CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            RM2Option.Enabled = False '単数ヘッダ複数本文
            Label_RM2Option.Enabled = False
            OpenFileDialog_CsvOpenButtonButton.Enabled = False
            subCsvEdit.Enabled = False
            Label_ExcelFileName.Enabled = False
            ExcelFileName.Enabled = False
            ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            Frame1.Visible = True
            Label_Fld1.Visible = True
            Label_Fld1.Enabled = True
            Label_Fld1.Text = "照合対象フィールド名"
            Label_Fld2.Visible = True
            Label_Fld2.Enabled = True
            Label_Fld2.Text = "照合結果反映フィールド名"

            MessageFld.Visible = False
            MessageFld.Location = New System.Drawing.Point(224, 16)

            CollateFld.Visible = True
            CollateFld.Enabled = True
            CollateFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            ' CollateFld and MarkFld stack at y=16 and y=40, beside the two frame labels.
            ' MessageFld is hidden and moved off to x=224.
            CollateFld.Location = New System.Drawing.Point(216, 16)
            MarkFld.Visible = True
            MarkFld.Enabled = True
            MarkFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            MarkFld.Location = New System.Drawing.Point(216, 40)

            'サブテーブル追加、更新
            subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableFlag.Enabled = False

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
            'サブテーブル追加、更新
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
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
        Else
            ' Any unknown value is forced to mode 1. Writing "1" raises TextChanged again, and
            ' that nested call runs the mode 1 branch in full, including the list rebuild and
            ' hiding Frame1. The lines below then repeat the mode 1 settings.
            RcvMode1.Checked = True
            ReceiveMode.Text = CStr(1)
            MarkList.Enabled = True
            MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Label_MarkList.Enabled = True
            CollateTypeList.Enabled = False
            CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            RM2Option.Enabled = False '単数ヘッダ複数本文
            Label_RM2Option.Enabled = False
            OpenFileDialog_CsvOpenButtonButton.Enabled = False
            subCsvEdit.Enabled = False
            Label_ExcelFileName.Enabled = False
            ExcelFileName.Enabled = False
            ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

            ' The labels get their mode 1 captions back, but are disabled rather than hidden.
            Label_Fld1.Enabled = False
            Label_Fld1.Text = "本文出力フィールド名"
            Label_Fld2.Enabled = False
            Label_Fld2.Text = "ヘッダー出力フィールド名"

            MessageFld.Enabled = False
            MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            MessageFld.Location = New System.Drawing.Point(216, 16)

            CollateFld.Visible = False
            CollateFld.Location = New System.Drawing.Point(224, 16)
            MarkFld.Visible = False
            MarkFld.Location = New System.Drawing.Point(224, 16)

            'サブテーブル追加、更新
            subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableFlag.Enabled = False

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
            'サブテーブル追加、更新
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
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
    ''' Picks the definition CSV for sub table 1 and writes the chosen path into subExcelFileName. A
    ''' cancelled dialog leaves the box as it was.
    ''' </summary>
    Private Sub OpenFileDialog_SubCsv1OpenButtonButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileDialog_SubCsv1OpenButtonButton1.Click


        Dim OpenFileDialog_SubCsv1 As New System.Windows.Forms.OpenFileDialog()

        OpenFileDialog_SubCsv1.Title = "サブテーブル1の定義ファイル選択"
        OpenFileDialog_SubCsv1.FileName = ""
        OpenFileDialog_SubCsv1.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"

        OpenFileDialog_SubCsv1.FilterIndex = 1
        OpenFileDialog_SubCsv1.RestoreDirectory = True
        ' With both existence checks off, the user can type the name of a file that does not exist
        ' yet; the path is accepted as entered.
        OpenFileDialog_SubCsv1.CheckFileExists = False
        OpenFileDialog_SubCsv1.CheckPathExists = False

        If OpenFileDialog_SubCsv1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' An empty FileName never overwrites the current box text.
            If OpenFileDialog_SubCsv1.FileName <> "" Then
                subExcelFileName.Text = OpenFileDialog_SubCsv1.FileName
            End If
            OpenFileDialog_SubCsv1.FileName = subExcelFileName.Text
        End If

        ' The dialog is created fresh on each click and disposed here on every path, since this
        ' method has no early exit.
        OpenFileDialog_SubCsv1.Dispose()
    End Sub
    ''' <summary>
    ''' Same flow as the sub table 1 picker, but the result goes into subExcelFileName2 for sub
    ''' table 2.
    ''' </summary>
    Private Sub OpenFileDialog_SubCsv2OpenButtonButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileDialog_SubCsv2OpenButtonButton2.Click
        Dim OpenFileDialog_SubCsv2 As New System.Windows.Forms.OpenFileDialog()

        OpenFileDialog_SubCsv2.Title = "サブテーブル1の定義ファイル選択"
        OpenFileDialog_SubCsv2.FileName = ""
        OpenFileDialog_SubCsv2.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"

        OpenFileDialog_SubCsv2.FilterIndex = 1
        OpenFileDialog_SubCsv2.RestoreDirectory = True
        OpenFileDialog_SubCsv2.CheckFileExists = False
        OpenFileDialog_SubCsv2.CheckPathExists = False

        If OpenFileDialog_SubCsv2.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If OpenFileDialog_SubCsv2.FileName <> "" Then
                subExcelFileName2.Text = OpenFileDialog_SubCsv2.FileName
            End If
            OpenFileDialog_SubCsv2.FileName = subExcelFileName2.Text
        End If

        OpenFileDialog_SubCsv2.Dispose()
    End Sub
    ''' <summary>
    ''' Same flow for the main definition CSV used in mode 2. The result goes into ExcelFileName.
    ''' </summary>
    Private Sub OpenFileDialog_CsvOpenButtonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileDialog_CsvOpenButtonButton.Click

        Dim OpenFileDialog_MkCsv As New System.Windows.Forms.OpenFileDialog()

        OpenFileDialog_MkCsv.Title = "サブテーブル1の定義ファイル選択"
        OpenFileDialog_MkCsv.FileName = ""
        OpenFileDialog_MkCsv.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"

        OpenFileDialog_MkCsv.FilterIndex = 1
        OpenFileDialog_MkCsv.RestoreDirectory = True
        OpenFileDialog_MkCsv.CheckFileExists = False
        OpenFileDialog_MkCsv.CheckPathExists = False

        If OpenFileDialog_MkCsv.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If OpenFileDialog_MkCsv.FileName <> "" Then
                ExcelFileName.Text = OpenFileDialog_MkCsv.FileName
            End If
            OpenFileDialog_MkCsv.FileName = ExcelFileName.Text
        End If

        OpenFileDialog_MkCsv.Dispose()

    End Sub
    ''' <summary>
    ''' Picks the data file for the setting. dbFileType chooses a filter and a matching extension
    ''' rule, and an accepted name goes into defFileName. A rejected extension shows an error and
    ''' exits before defFileName or any other field changes.
    ''' </summary>
    Private Sub OpenFileDialog_DBOpenButtonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFileDialog_DBOpenButtonButton.Click

        Dim OpenFileDialog_DB As New System.Windows.Forms.OpenFileDialog()
        Dim dbType As Short

        OpenFileDialog_DB.Title = "データファイル選択"
        OpenFileDialog_DB.FileName = ""
        ' dbFileType.Text is read with Val, so an empty type counts as 0. Any other code leaves
        ' dbType at 0 with no filter set, so the Access 2000-2003 extension check applies.
        If Val(dbFileType.Text) = 0 Then
            OpenFileDialog_DB.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access2000-2003 (*.md*)|*.md*"
            dbType = 0
        ElseIf dbFileType.Text = 1 Then
            OpenFileDialog_DB.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access2007-2016 (*.accd*)|*.accd*"
            dbType = 1
        ElseIf dbFileType.Text = 10 Then 'Excel2000-2003
            OpenFileDialog_DB.Filter = "すべてのファイル (*.*)|*.*|Microsoft Excel2000-2003 (*.xl*)|*.xl*"
            dbType = 10
        ElseIf dbFileType.Text = 11 Then 'Excel2007-2016
            OpenFileDialog_DB.Filter = "すべてのファイル (*.*)|*.*|Microsoft Excel2007-2016 (*.xls*)|*.xls*"
            dbType = 11
        End If

        ' FilterIndex is 1-based, so 2 preselects the type-specific filter that follows the "all
        ' files" entry.
        OpenFileDialog_DB.FilterIndex = 2
        OpenFileDialog_DB.RestoreDirectory = True

        If OpenFileDialog_DB.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If OpenFileDialog_DB.FileName <> "" Then
                Dim xxx As String
                xxx = OpenFileDialog_DB.FileName
                If dbType = 0 Then 'Access2000-2003
                    ' String.EndsWith here is case-sensitive. For example, "data.mdb" passes but
                    ' "DATA.MDB" shows the error and leaves defFileName unchanged.
                    If Not (xxx.EndsWith(".mdb") Or xxx.EndsWith(".mde")) Then
                        System.Windows.Forms.MessageBox.Show("選択したファイルはAccess2000-2003ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        OpenFileDialog_DB.Dispose()
                        Exit Sub 'ファイル選択キャンセル
                    End If
                ElseIf dbType = 1 Then 'Access2007-2016
                    If Not (xxx.EndsWith(".accdb") Or xxx.EndsWith(".accde") Or xxx.EndsWith(".accdr")) Then
                        System.Windows.Forms.MessageBox.Show("選択したファイルはAccess2007-2016ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        OpenFileDialog_DB.Dispose()
                        Exit Sub 'ファイル選択キャンセル
                    End If
                ElseIf dbType = 10 Then 'Excel2000-2003
                    ' Only ".xls" is accepted for code 10. For example, "book.xlsx" fails this
                    ' test and is rejected; it is accepted under code 11.
                    If Not (xxx.EndsWith(".xls")) Then
                        System.Windows.Forms.MessageBox.Show("選択したファイルはExcel2000-2003ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        OpenFileDialog_DB.Dispose()
                        Exit Sub 'ファイル選択キャンセル
                    End If
                ElseIf dbType = 11 Then 'Excel2007-2016
                    If Not (xxx.EndsWith(".xlsx") Or xxx.EndsWith(".xlsm") Or xxx.EndsWith(".xlsb")) Then
                        System.Windows.Forms.MessageBox.Show("選択したファイルはExcel2007-2016ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        OpenFileDialog_DB.Dispose()
                        Exit Sub 'ファイル選択キャンセル
                    End If
                End If

                ' Reached only when the extension matched the type, or when no type-specific rule
                ' applies.
                defFileName.Text = OpenFileDialog_DB.FileName
            End If
            OpenFileDialog_DB.FileName = defFileName.Text
        End If
        ' This cleanup runs whenever defFileName holds text, including after the dialog was
        ' cancelled. The password, table name and both collate fields are cleared, so any file
        ' pick forces them to be entered again.
        If Trim$(defFileName.Text) <> "" Then
            defFileName.Text = Trim$(defFileName.Text)
            dbPasswd.Text = "" 'パスワード削除
            defTableName.Text = "" '表名削除
            CollateFld.Text = ""

            MarkFld.Text = ""
        End If
        OpenFileDialog_DB.Dispose()
    End Sub

    ''' <summary>
    ''' Clearing first keeps repeated clicks from stacking duplicate entries in the three-item
    ''' collate-type list.
    ''' </summary>
    Private Sub RcvMode4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RcvMode4.Click
        CollateTypeList.Items.Clear()
        CollateTypeList.Items.Add("本文の各行を照合しチェック")
        CollateTypeList.Items.Add("本文の2行目を照合し1行目の値に更新")
        CollateTypeList.Items.Add("ヘッダーのFrom(メールアドレス)と照合しチェック")
    End Sub

    ''' <summary>
    ''' Validates the form and saves it. Each failed check exits with the form left open. A
    ''' successful save closes the form, reloads the connection list and refills the main window's
    ''' account list.
    ''' </summary>
    Private Sub Ok_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok_Button.Click
        ' An empty dbFileType leaves dbFileTypeFlag at its previous value. A non-empty value must
        ' be numeric, because CShort throws otherwise.
        If String.IsNullOrEmpty(dbFileType.Text) = False Then
            dbFileTypeFlag = CShort(dbFileType.Text)
        End If

        Dim DuplicateCheckResult As Integer

        ' ChkSetting returns 1 when the setting name is already in use. Focus moves to SettingName
        ' so the user can rename it.
        DuplicateCheckResult = ChkSetting()
        If DuplicateCheckResult = 1 Then
            System.Windows.Forms.MessageBox.Show("同じ設定名がすでに使用されていますので変更してください。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            SettingName.Focus()
            Exit Sub
        End If

        ' TextCheck returning 1 stops the save with no further message here.
        If TextCheck() = 1 Then
            Exit Sub
        Else


            '照合タイプ、同一文字チェック
            If CDbl(ReceiveMode.Text) = 4 Then
                ' In collate mode a collate type is required. A non-empty CollateType must be
                ' numeric for the CDbl below.
                If CollateType.Text = "" Then
                    System.Windows.Forms.MessageBox.Show("照合方法を選択してください。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                Else
                    ' Type 1 skips the same-character check. Every other collate type runs
                    ' MarkFldCheck before saving.
                    If CDbl(CollateType.Text) <> 1 Then '注）各行のチェックと更新の場合
                        MarkFldCheck() '同一文字チェック
                    End If
                End If
            End If

            ' Only flags 0 and 1 reach this step. It runs for the main table and for each checked sub
            ' table.
            If dbFileTypeFlag = 0 Or dbFileTypeFlag = 1 Then
                'Access用
                DBNullStringPermit((defFileName.Text), (defTableName.Text))
                ' Wrapping each argument in parentheses passes the value of an expression, so
                ' DBNullStringPermit cannot write back into the text boxes even if its parameters
                ' are ByRef.
                If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DBNullStringPermit((defFileName.Text), (subTableName.Text))
                End If
                If subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then
                    DBNullStringPermit((defFileName.Text), (subTableName2.Text))
                End If

            End If

            ' Flag 40 requires mysqlAiCheck to return True, otherwise nothing is saved and the
            ' form stays open.
            If dbFileTypeFlag = 40 Then
                If Not mysqlAiCheck() Then Exit Sub
            End If

            ' Open modes 0 and 2 both add a new setting and mode 1 changes the existing one. Any
            ' other value saves nothing, but the form still closes and the lists are still
            ' refreshed below.
            Select Case intFRegistOpenMode
                Case 0 '新規追加
                    Call DataAddition()
                Case 1 '変更
                    Call DataChange()
                Case 2
                    Call DataAddition()
            End Select

            ' Close is called before the refresh steps; the rest of this handler still runs after
            ' it. The account list is cleared before getAccountInfo refills it.
            Close()
            ConnectListUpdate()
            F_Calvibex.Account.Items.Clear()

            Call getAccountInfo()

        End If

    End Sub

    ''' <summary>
    ''' Checking SSL sets the standard POP3-over-SSL port 995 and clears APOP; unchecking sets plain
    ''' POP3 port 110. Either way a custom port typed earlier is overwritten.
    ''' </summary>
    Private Sub SSLCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SSLCheck.CheckedChanged

        If SSLCheck.Checked = True Then
            ' Option Strict Off lets the number be assigned straight to the Text property as a
            ' string.
            POP3Port.Text = 995
            ApopCheck.Checked = False 'SSL使用時はAPOP不使用とする
        Else
            ' Unchecking SSL does not re-check APOP. The user must turn APOP back on by hand.
            POP3Port.Text = 110
        End If

    End Sub

End Class
