''' <summary>
''' A Windows form that adds text columns to an Access table or Excel worksheet, naming them after
''' labels found in a sample .eml mail file. The user first picks a database file, which sets
''' dbTypeFlag and fills TargetTable with table names, then picks the .eml file and a separator
''' mark. addField_Click reads the mail, splits the header from the body and has SetArrField collect
''' the text before the mark on each line into arrFldName. It then passes that array to SetDbColumns
''' or SetExcelColumns according to dbTypeFlag. Those methods and the table listers build their
''' connections through setDbConnectionString, so dbTypeFlag must be set before any of them runs.
''' </summary>
Public Class PartOption2
    ''' <summary>
    ''' Field names collected by SetArrField and consumed by SetDbColumns and SetExcelColumns, which
    ''' rewrite them in place.
    ''' </summary>
    Dim arrFldName() As String
    ''' <summary>
    ''' Selects the provider: 0 and 1 are Access through Jet or ACE, and 10 and 11 are Excel through
    ''' Jet or ACE; OpenFileDialog_OpenButton_Click sets it.
    ''' </summary>
    Dim dbTypeFlag As Short
    ''' <summary>
    ''' Builds the OLE DB connection string from dbTypeFlag and the trimmed TargetDbFile path,
    ''' adding the dbPass text for Access; any flag other than 0, 1, 10 and 11 leaves the string
    ''' empty, so opening a connection with it fails.
    ''' </summary>
    Private Function setDbConnectionString() As String
        Dim strConnectionString As String = ""

        Select Case dbTypeFlag
            Case "0"
                strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(TargetDbFile.Text) & ";Jet OLEDB:Database Password=" & dbPass.Text & ";"
            Case "1"
                strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(TargetDbFile.Text) & ";Jet OLEDB:Database Password=" & dbPass.Text & ";"

            Case "10"
                strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(TargetDbFile.Text) & ";Extended Properties=Excel 8.0;"

            Case "11"
                strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(TargetDbFile.Text) & ";Extended Properties=""Excel 12.0;HDR=YES"";"

        End Select

        Return strConnectionString

    End Function

    Private Sub OpenFileDialog_OpenButton_Click(sender As System.Object, e As System.EventArgs) Handles OpenFileDialog_OpenButton.Click

        Dim objForm As New OpenFileDialog()

        objForm.Title = "データファイル選択"
        objForm.FileName = ""

        'フィルタの設定
        objForm.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access ﾃﾞｰﾀﾍﾞｰｽ (*.md*)|*.md*|Microsoft Access ﾃﾞｰﾀﾍﾞｰｽ (*.accd*)|*.accd*"
        ' Only this second filter string takes effect, and FilterIndex 2 below preselects its
        ' .accd* entry because the index is 1-based.
        objForm.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access2007-2016 (*.accd*)|*.accd*"
        ' With the flag fixed at 1, setDbConnectionString uses the ACE provider and the Case 0, 1
        ' branch below lists tables.
        dbTypeFlag = "1"

        objForm.FilterIndex = 2

        'ダイアログを閉じる前に、カレントディレクトリを元に戻す指定
        objForm.RestoreDirectory = True

        If objForm.ShowDialog() = DialogResult.OK Then

            TargetDbFile.Text = objForm.FileName
            Select Case dbTypeFlag
                Case 0, 1
                    Call setTableName(TargetTable)

                Case 10, 11
                    Call setWorkSheet(TargetTable)

            End Select
        End If

        objForm.Dispose()
        objForm = Nothing

    End Sub

    ''' <summary>
    ''' Fills the given combo box with the user tables of the current file: the restriction array
    ''' keeps only TABLE rows, and column 2 of each schema row is TABLE_NAME. A failure before
    ''' Clear, such as a wrong password or a missing provider, shows the message and leaves the old
    ''' items in place.
    ''' </summary>
    Private Sub setTableName(ByVal TargetComboBox As ComboBox)

        Dim conmyAccess As New System.Data.OleDb.OleDbConnection()
        Dim dr As DataRow
        Dim dtSchema As DataTable

        Try
            conmyAccess.ConnectionString = setDbConnectionString()
            conmyAccess.Open()

            dtSchema = conmyAccess.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' The schema table is already in memory, so the connection closes before the fill;
            ' calling Close again in Finally does no harm.
            conmyAccess.Close()

            TargetComboBox.Items.Clear()
            For Each dr In dtSchema.Rows
                TargetComboBox.Items.Add(dr(2))
            Next
        Catch ex As Exception

            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました" & vbCrLf & "原因としてお使いのパソコンに'Microsoft.ACE.OLEDB.12.0' プロバイダーがインストールされていない可能性があります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If conmyAccess IsNot Nothing Then
                conmyAccess.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lists the tables of TargetDbFile into TargetTable without using dbTypeFlag or the password:
    ''' a name ending in mdb or mde uses Jet, and any other name uses ACE.
    ''' </summary>
    Private Sub getTableList2()

        Dim strFile As String = TargetDbFile.Text
        Dim conmyAccess As New System.Data.OleDb.OleDbConnection()
        Dim aLower As String
        Dim strConnectionString As String
        Dim dr As DataRow
        Dim dtSchema As DataTable

        Try
            aLower = TargetDbFile.Text.ToLower
            strConnectionString = ""

            If aLower.EndsWith("mdb") Or aLower.EndsWith("mde") Then
                strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(strFile) & ";"
            Else
                strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strFile & ";"
            End If

            conmyAccess.ConnectionString = strConnectionString
            conmyAccess.Open()

            dtSchema = conmyAccess.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            conmyAccess.Close()

            TargetTable.Items.Clear()
            For Each dr In dtSchema.Rows
                TargetTable.Items.Add(dr(2))
            Next
        Catch ex As Exception

            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました" & vbCrLf & "原因としてお使いのパソコンに'Microsoft.ACE.OLEDB.12.0' プロバイダーがインストールされていない可能性があります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If conmyAccess IsNot Nothing Then
                conmyAccess.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Does the same listing as setTableName for a workbook, where each table name is a sheet name
    ''' followed by "$"; for example, "Sheet1$" becomes "Sheet1".
    ''' </summary>
    Private Sub setWorkSheet(ByVal TargetComboBox As ComboBox)

        Dim conmyAccess As New System.Data.OleDb.OleDbConnection()
        Dim dr As DataRow
        Dim dtSchema As DataTable

        Try
            conmyAccess.ConnectionString = setDbConnectionString()
            conmyAccess.Open()

            dtSchema = conmyAccess.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            conmyAccess.Close()

            TargetComboBox.Items.Clear()
            For Each dr In dtSchema.Rows
                ' A name without "$" gives -1 here, so Substring throws and the whole listing ends
                ' in the error message.
                Dim w As Integer = dr(2).IndexOf("$"c)
                Dim strSheetName As String = dr(2).Substring(0, w)
                TargetComboBox.Items.Add(strSheetName)
            Next
        Catch ex As Exception

            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました" & vbCrLf & "原因としてお使いのパソコンに'Microsoft.ACE.OLEDB.12.0' プロバイダーがインストールされていない可能性があります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If conmyAccess IsNot Nothing Then
                conmyAccess.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Picks the sample mail; only a path ending in ".eml", matched case-sensitively, is copied
    ''' into emlFile.
    ''' </summary>
    Private Sub OpenFileDialog2_OpenButton_Click(sender As System.Object, e As System.EventArgs) Handles OpenFileDialog2_OpenButton.Click

        Dim objForm As New OpenFileDialog()

        objForm.Title = "データファイル選択"
        objForm.FileName = ""

        objForm.FilterIndex = 2

        'ダイアログを閉じる前に、カレントディレクトリを元に戻す指定
        objForm.RestoreDirectory = True

        If objForm.ShowDialog() = DialogResult.OK Then

            If objForm.FileName.EndsWith(".eml") = False Then
                MessageBox.Show("eml形式のファイルを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End If
            emlFile.Text = objForm.FileName
        End If
        'リソースを解放する
        objForm.Dispose()
        objForm = Nothing

    End Sub

    ''' <summary>
    ''' Checks the four inputs in order, reads the mail and caches its header fields, then takes
    ''' field names from the whole text or only the body, as PartSelect1 or PartSelect2 chooses, and
    ''' adds them as columns.
    ''' </summary>
    Private Sub addField_Click(sender As System.Object, e As System.EventArgs) Handles addField.Click

        If TargetDbFile.Text = "" Then
            MessageBox.Show("データベースのファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        If TargetTable.Text = "" Then
            MessageBox.Show("データベースのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        If emlFile.Text = "" Then
            MessageBox.Show("emlファイルのファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        If SplitMark.Text = "" Then
            MessageBox.Show("emlファイルの区切り記号を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        'emlファイルを読み込む
        Dim sr As New System.IO.StreamReader(emlFile.Text, System.Text.Encoding.UTF8)
        Dim Message As String = sr.ReadToEnd()
        Dim strLen As Long = Message.Length
        sr.Close()

        ' w marks the end of the header: the first blank line, found as two consecutive CRLFs.
        Dim w As Integer = Message.IndexOf(vbCrLf + vbCrLf, 0)
        If w < 0 Then
            ' 受信と同じく、LFだけ・CRだけの改行はCRLFにする
            Message = If(Message.Contains(vbLf & vbLf), Message.Replace(vbLf, vbCrLf), Message.Replace(vbCr, vbCrLf))
            w = Message.IndexOf(vbCrLf + vbCrLf, 0)
        End If
        If w < 0 Then
            MessageBox.Show("eml形式のファイルを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        ' These header values are shared with the getter calls below, which read them rather than
        ' taking parameters.
        tmpHeader = Message.Substring(0, w)
        tmpHeaderLow = tmpHeader.ToLower ' the header getters read the lowered copy, as the receive sets it
        'ヘッダー部分を抜き出す
        strHeaderFrom = getHeaderFrom()
        strHeaderTo = getHeaderTo()
        strHeaderReplyTo = getHeaderReplyTo()
        strHeaderSubject = getHeaderSubject()
        strHeaderMessageID = getHeaderMessageID()
        ' getDate receives both the original header and a lowered copy.
        strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower)

        ' If the AsciiMailSplit result is empty, no columns are added and no message is shown.
        Dim tmp1 As String = AsciiMailSplit(Message, 0)


        If tmp1 <> "" Then

            ' w still points at the blank line found in Message, so tmp1 must keep the header at
            ' that same length; the body starts 4 characters later, after the two CRLFs, so w =
            ' 120 gives a body from index 124.
            tmpHeader = tmp1.Substring(0, w)

            Dim tmpBody As String = tmp1.Substring(w + 4)

            If PartSelect1.Checked = True Then
                SetArrField(tmp1)
            ElseIf PartSelect2.Checked = True Then
                SetArrField(tmpBody)
            End If

            ' Flags 0 and 1 mean an Access table; any other value is treated as an Excel sheet.
            If dbTypeFlag = "0" Or dbTypeFlag = "1" Then
                SetDbColumns()
            Else

                SetExcelColumns()
            End If
            ' This message also appears when single columns failed silently or when a column
            ' method reported a connection error.
            MessageBox.Show("データベースにフィールドを追加しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub


    ''' <summary>
    ''' Turns each line into a field name, taking the text before the first occurrence of
    ''' SplitMark's first character; for example, "Name：Taro" with "：" gives "Name". Lines without
    ''' the mark are skipped, and a mark missing from the Select list yields no names, so the column
    ''' loops then run zero times.
    ''' </summary>
    Private Sub SetArrField(ByRef strMessage As String)

        Dim i As Integer

        Dim arrMail() As String = strMessage.Split(vbCrLf)
        Dim w As Integer


        Dim WIndex As Integer
        w = arrMail.GetUpperBound(0)
        Dim strTmpData As String
        Dim arrText As New System.Collections.ArrayList()

        ' addField_Click has already checked that SplitMark is non-empty, so one character is
        ' available.
        Dim strHeaderMark As String = SplitMark.Text.Substring(0, 1)

        For i = 0 To w

            Select Case (strHeaderMark)

                Case ":"
                    WIndex = arrMail(i).IndexOf(":", 0)
                Case ";"
                    WIndex = arrMail(i).IndexOf(";", 0)
                Case "="
                    WIndex = arrMail(i).IndexOf("=", 0)
                Case "-"
                    WIndex = arrMail(i).IndexOf("-", 0)
                Case "]"
                    WIndex = arrMail(i).IndexOf("]", 0)

                ' Full-width marks match only their own characters, not their ASCII forms.
                Case "："
                    WIndex = arrMail(i).IndexOf("：", 0)
                Case "；"
                    WIndex = arrMail(i).IndexOf("；", 0)
                Case "＝"
                    WIndex = arrMail(i).IndexOf("＝", 0)
                Case "－"
                    WIndex = arrMail(i).IndexOf("－", 0)
                Case "］"
                    WIndex = arrMail(i).IndexOf("］", 0)
                Case "】"
                    WIndex = arrMail(i).IndexOf("】", 0)
                Case Else
                    WIndex = -1
            End Select

            ' A mark at index 0 adds an empty name, which QuoteIdentifier later rejects.
            If WIndex >= 0 Then
                strTmpData = arrMail(i).Substring(0, WIndex)

                arrText.Add(strTmpData)
            End If
        Next
        arrFldName = arrText.ToArray(GetType(String))
        arrText.Clear()
    End Sub

    ''' <summary>
    ''' Adds each name as a column of the worksheet [TargetTable$] through the Excel connection.
    ''' </summary>
    Private Sub SetExcelColumns()

        Dim strConnectionString As String = setDbConnectionString()

        Dim conmyAccess As New System.Data.OleDb.OleDbConnection(strConnectionString)
        Dim Sql As String

        Try
            ' データベースオープン
            conmyAccess.Open()

            For i = 0 To arrFldName.GetUpperBound(0)

                ' Hyphens become underscores inside arrFldName itself, so the stored names change
                ' too.
                arrFldName(i) = Replace(arrFldName(i), "-", "_")
                ' Each ALTER has its own Try, so a failing name, such as an existing column or one
                ' that QuoteIdentifier rejects, is skipped silently and the loop continues.
                Try

                    Sql = "ALTER TABLE [" & TargetTable.Text & "$]" & _
                            " ADD " & _
                            QuoteIdentifier(arrFldName(i).Trim) & " " & """"

                    Dim cmdDB As New System.Data.OleDb.OleDbCommand(Sql, conmyAccess)

                    cmdDB.ExecuteNonQuery()
                    cmdDB.Dispose()
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

            ' Reached only when the connection cannot be opened or the loop itself fails outside
            ' the per-column Try.
            MessageBox.Show("フィールド作成時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If conmyAccess IsNot Nothing Then
                conmyAccess.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same loop as SetExcelColumns against an Access table, adding each name as a
    ''' TEXT(255) column with both the table and column names bracket-quoted.
    ''' </summary>
    Private Sub SetDbColumns()

        Dim aLower As String = TargetDbFile.Text.ToLower

        Dim strConnectionString As String = ""

        strConnectionString = setDbConnectionString()

        Dim conmyAccess As New System.Data.OleDb.OleDbConnection(strConnectionString)
        Dim Sql As String

        Try
            ' データベースオープン
            conmyAccess.Open()

            For i = 0 To arrFldName.GetUpperBound(0)

                arrFldName(i) = Replace(arrFldName(i), "-", "_")
                Try

                    Sql = "ALTER TABLE " & QuoteIdentifier(TargetTable.Text.Trim) & _
                             " ADD " & QuoteIdentifier(arrFldName(i).Trim) & " TEXT(255)"

                    Dim cmdDB As New System.Data.OleDb.OleDbCommand(Sql, conmyAccess)

                    cmdDB.ExecuteNonQuery()
                    cmdDB.Dispose()
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

            MessageBox.Show("フィールド作成時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

            If conmyAccess IsNot Nothing Then
                conmyAccess.Close()

            End If
        End Try

    End Sub

    ''' <summary>
    ''' Wraps a name in square brackets for SQL, so "Sub ject" becomes "[Sub ject]"; an empty name
    ''' or one containing a bracket throws, and the caller's per-column Try turns that into a
    ''' skipped column.
    ''' </summary>
    Private Function QuoteIdentifier(ByVal name As String) As String
        If String.IsNullOrEmpty(name) OrElse name.IndexOf("]"c) >= 0 OrElse name.IndexOf("["c) >= 0 Then
            Throw New ArgumentException("Invalid identifier: " & name)
        End If
        Return "[" & name & "]"
    End Function

    ''' <summary>
    ''' Starts with body-only extraction selected and every input cleared, so addField_Click's
    ''' checks fail until the user fills in each one.
    ''' </summary>
    Private Sub PartOption2_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        PartSelect2.Checked = True

        TargetDbFile.Text = ""

        TargetTable.Text = ""
        TargetTable.SelectedIndex = -1

        dbPass.Text = ""

        emlFile.Text = ""
        SplitMark.Text = ""
        SplitMark.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Only closes the form; addField_Click has already added the columns.
    ''' </summary>
    Private Sub Command_Ok_Click(sender As System.Object, e As System.EventArgs) Handles Command_Ok.Click
        Me.Close()

    End Sub
End Class
