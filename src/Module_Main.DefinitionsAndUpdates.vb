' Maps parsed mail header values into the shared fieldData array by database field index, and
' upgrades the schema of the Access settings and log databases. setTextStrE works through a
' spreadsheet-defined list of header names (ExcelField) and setTextStrH matches a header line's
' name directly against DBField, and both read module-level state: DBField, fieldData, fieldMemo,
' PickOutFlag and the strHeader values. DBNullStringPermit lets the Unicode text columns of a
' table store zero-length strings. SystemFileUpdate runs the upgrade in a fixed order: it adds the
' SettingState column, fills its nulls, creates the receive log table for older versions, and only
' then records the new version.
Imports System.Data.OleDb

Partial Module Module_Main


#Region "データベース書込み処理"

#Region "データベースの項目定義構造体"
    ''' <summary>
    ''' Result record for one run: the user, a result text, a subject line, a result code, and OK/NG
    ''' counts for registrations and deletions.
    ''' </summary>
    Public Structure rtnInfoCode
        Dim execDate As Date                                '実行年月日
        ''' <summary>
        ''' The VBFixedString and MarshalAs attributes fix each array at 256 characters only for VB
        ''' file I/O and unmanaged marshalling. In managed code the array stays Nothing until
        ''' something assigns it.
        ''' </summary>
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Dim Account() As Char             '実行ユーザー
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Dim Result() As Char              '実行結果
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Dim subject() As Char             'Subject Line
        Dim rtnCode As Int16                                '実行結果
        Dim rtnOK As Integer                                '更新件数（登録OK）
        Dim rtnNG As Integer                                '更新件数（登録NG）
        Dim delOK As Integer                                '更新件数（削除OK）
        Dim delNG As Integer                                '更新件数（削除NG）
    End Structure

    ''' <summary>
    ''' One spreadsheet-defined mapping. setTextStrE tests whether the line starts with ExcelName,
    ''' then uses DBName to find the matching DBField entry.
    ''' </summary>
    Public Structure ExcelFieldDef
        Dim ExcelName As String                    'Excel項目名
        Dim DBName As String                      'DB項目名
        Dim tableName As String                   'テーブル名
        Dim Type As Integer                       '項目の種類
        Dim Size As Integer                       '項目の大きさ
        Dim Num As Int16                          '位置
    End Structure

    ''' <summary>
    ''' Database column description. Type and Size are passed to getMailStrE and getMailStrH when a
    ''' header value is extracted for the column.
    ''' </summary>
    Public Structure DBFiledDef
        Dim name As String      'DB項目名
        Dim Size As Integer     '項目の大きさ
        Dim Type As Integer     '項目の種類
    End Structure
#End Region

#End Region

#Region "Excelとの入出力処理"

#Region "メールファイルから情報をExcel項目に設定"
    ''' <summary>
    ''' Scans ExcelField from ExcelCount upward for the first entry that the line tmpStr starts with
    ''' and that has a matching DBField name, then stores that header's value in fieldData at the DB
    ''' index. It returns the next Excel index, so a scan can resume after the match. For example, a
    ''' match at ExcelNow = 5 returns 6. If nothing matches, it returns ExcelCount unchanged.
    ''' </summary>
    Public Function setTextStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Int16
        Dim returnCode As Int16 = ExcelCount            '戻り値
        Dim strWork As String
        Dim LR As Int32
        Dim DBNow As Integer
        Try
            ' Work buffer made of spaces, as long as tmpStr2, which getMailStrE fills with the
            ' extracted value.
            strWork = New String(CChar(" "), tmpStr2.Length)
            ' DBNow - 1 is the last index of DBField, used to detect the final column, which has
            ' no successor.
            DBNow = DBField.Length
            'Excel Field Loop
            For ExcelNow = ExcelCount To ExcelFieldNum
                LR = tmpStr.IndexOf(ExcelField(ExcelNow).ExcelName.ToString)
                ' Only a match at position 0 counts, so the Excel name must be a prefix of the
                ' line. A match later in the line, or no match (-1), is ignored.
                If LR = 0 AndAlso (LR >= 0 And LR < ExcelField(ExcelNow).ExcelName.Length) Then
                    ' An empty DBField name ends the column list early, even if fieldNum is
                    ' larger.
                    For DB = 1 To fieldNum
                        If String.IsNullOrEmpty(DBField(DB).name) Then
                            Exit For
                        Else
                            If DBField(DB).name.Trim = ExcelField(ExcelNow).DBName.Trim Then
                                ' The last column has no following field, so an empty string is
                                ' passed where the other branch passes the next column's name.
                                If DB = DBNow - 1 Then
                                    If (getMailStrE(startNo, ExcelField(ExcelNow).ExcelName, DBField(DB).Type, DBField(DB).Size, strWork, "") = 0) Then
                                        ' With PickOutFlag = 0, the stored header text is kept as
                                        ' is. Otherwise addresses are reduced through
                                        ' AddressPickOut, and Return-Path and Date are also
                                        ' transformed.
                                        If PickOutFlag = 0 Then
                                            Select Case ExcelField(ExcelNow).ExcelName.TrimEnd
                                                Case "Subject:"
                                                    fieldData(DB) = strHeaderSubject
                                                Case "From:"
                                                    fieldData(DB) = strHeaderFrom
                                                Case "To:"
                                                    fieldData(DB) = strHeaderTo
                                                Case "Reply-To:"
                                                    fieldData(DB) = strHeaderReplyTo
                                                Case Else
                                                    ' Trims both ASCII spaces and the full-width
                                                    ' ideographic space (U+3000).
                                                    fieldData(DB) = strWork.Trim(" "c, ChrW(12288))
                                            End Select
                                        Else
                                            Select Case ExcelField(ExcelNow).ExcelName.TrimEnd
                                                Case "Subject:"
                                                    fieldData(DB) = strHeaderSubject
                                                Case "From:"
                                                    fieldData(DB) = AddressPickOut(strHeaderFrom)
                                                Case "To:"
                                                    fieldData(DB) = AddressPickOut(strHeaderTo)
                                                Case "Reply-To:"
                                                    fieldData(DB) = AddressPickOut(strHeaderReplyTo)
                                                Case "Return-Path:"
                                                    fieldData(DB) = AddressPickOut(strWork)
                                                Case "Date:"
                                                    fieldData(DB) = ConvertHeaderDate(strWork).ToString
                                                Case Else
                                                    fieldData(DB) = strWork.Trim(" "c, ChrW(12288))
                                            End Select
                                        End If
                                    End If
                                Else
                                    ' The name of the following DB column, DBField(DB + 1), is
                                    ' passed to getMailStrE for columns other than the last.
                                    If (getMailStrE(startNo, ExcelField(ExcelNow).ExcelName, DBField(DB).Type, DBField(DB).Size, strWork, DBField(DB + 1).name) = 0) Then
                                        If PickOutFlag = 0 Then
                                            Select Case ExcelField(ExcelNow).ExcelName.TrimEnd
                                                Case "Subject:"
                                                    fieldData(DB) = strHeaderSubject
                                                Case "From:"
                                                    fieldData(DB) = strHeaderFrom
                                                Case "To:"
                                                    fieldData(DB) = strHeaderTo
                                                Case "Reply-To:"
                                                    fieldData(DB) = strHeaderReplyTo
                                                Case Else
                                                    fieldData(DB) = strWork.Trim(" "c, ChrW(12288))
                                            End Select
                                        Else
                                            Select Case ExcelField(ExcelNow).ExcelName.TrimEnd
                                                Case "Subject:"
                                                    fieldData(DB) = strHeaderSubject
                                                Case "From:"
                                                    fieldData(DB) = AddressPickOut(strHeaderFrom)
                                                Case "To:"
                                                    fieldData(DB) = AddressPickOut(strHeaderTo)
                                                Case "Reply-To:"
                                                    fieldData(DB) = AddressPickOut(strHeaderReplyTo)
                                                Case "Return-Path:"
                                                    fieldData(DB) = AddressPickOut(strWork)
                                                Case "Date:"
                                                    fieldData(DB) = ConvertHeaderDate(strWork).ToString
                                                Case Else
                                                    fieldData(DB) = strWork.Trim(" "c, ChrW(12288))
                                            End Select
                                        End If
                                    End If
                                End If

                                'Excelファイル用のカウンタを設定
                                returnCode = ExcelNow + 1

                                'メモの場合の処理
                                If fieldMemoNo = ExcelNow Then
                                    ' The memo takes tmpStr2 after the field name and one following
                                    ' space, if present. For example, with "Memo:" (5 characters) the
                                    ' text starts at index 6 when a space follows.
                                    Dim memoStart As Integer = ExcelField(ExcelNow).ExcelName.Length()
                                    If tmpStr2.Length > memoStart AndAlso tmpStr2.Chars(memoStart) = " "c Then memoStart += 1
                                    fieldMemo = tmpStr2.Substring(Math.Min(memoStart, tmpStr2.Length)) 'メモの設定
                                End If
                                ' The return happens after the first matching DB column, even when
                                ' getMailStrE returned nonzero and fieldData was left unchanged;
                                ' the Excel counter still advances.
                                Return returnCode
                            End If
                        End If
                    Next DB
                End If
            Next

        Catch ex As Exception
            ' On any exception, a message box is shown and the current returnCode is returned.
            ' That is ExcelCount unless the advance had already been assigned.
            MessageBox.Show("setTextStrEの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached when no Excel entry from ExcelCount onward matched, so the caller gets
        ' ExcelCount back.
        Return returnCode
    End Function
#End Region

#Region "メールファイルから情報をHTML項目に設定"
    ''' <summary>
    ''' Takes the text before the first colon of the left-trimmed line as the header name and finds
    ''' the first DBField that matches it without regard to case. It fills that field's fieldData
    ''' slot, then stops. tmpStr2 is used only to size the work buffer.
    ''' </summary>
    Public Sub setTextStrH(ByRef tmpStr As String, ByRef tmpStr2 As String)
        Dim strWork As String
        Dim Sindx As Integer
        strWork = New String(CChar(" "), tmpStr2.Length)
        For i = 1 To fieldNum
            ' InStr is 1-based, so subtracting 1 gives the length of the name before the colon. A
            ' result of 0 or less means there is no colon, or the colon is the first character,
            ' and the line is skipped.
            Sindx = InStr(1, LTrim(tmpStr), ":") - 1
            If Sindx > 0 Then
                ' There are three accepted forms. For the line "Reply-To: x", the key is
                ' "reply-to", which matches a column named "reply-to", "_reply-to" or "reply_to"
                ' (hyphens replaced by underscores).
                If LCase(Trim(DBField(i).name)) = LCase(RTrim(Left(LTrim(tmpStr), Sindx))) Or
                    LCase(Trim(DBField(i).name)) = "_" & LCase(RTrim(Left(LTrim(tmpStr), Sindx))) Or
                    LCase(Trim(DBField(i).name)) = Replace(LCase(RTrim(Left(LTrim(tmpStr), Sindx))), "-", "_") Then
                    ' With PickOutFlag = 0, the raw header strings are stored, and date uses
                    ' strHeaderOrgDate. Otherwise addresses go through AddressPickOut and date
                    ' uses strHeaderDate.
                    If PickOutFlag = 0 Then
                        Select Case LCase(DBField(i).name)
                            Case "subject", "_subject"
                                fieldData(i) = strHeaderSubject
                            Case "from", "_from"
                                fieldData(i) = strHeaderFrom
                            Case "to", "_to"
                                fieldData(i) = strHeaderTo
                            Case "Reply-To", "reply-to", "_reply-to"
                                fieldData(i) = strHeaderReplyTo
                            Case "date", "_date"
                                fieldData(i) = strHeaderOrgDate
                            Case Else
                                ' Any other header is extracted by getMailStrH. fieldData is left
                                ' unchanged when it returns nonzero.
                                If (getMailStrH(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, strWork) = 0) Then
                                    fieldData(i) = strWork
                                End If
                        End Select
                    Else
                        Select Case LCase(DBField(i).name)
                            Case "subject", "_subject"
                                fieldData(i) = strHeaderSubject
                            Case "from", "_from"
                                fieldData(i) = AddressPickOut(strHeaderFrom)
                            Case "to", "_to"
                                fieldData(i) = AddressPickOut(strHeaderTo)
                            Case "Reply-To", "reply-to", "_reply-to"
                                fieldData(i) = AddressPickOut(strHeaderReplyTo)
                            Case "return-path", "_return-path"
                                If (getMailStrH(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, strWork) = 0) Then
                                    fieldData(i) = AddressPickOut(strWork)
                                End If
                            Case "date", "_date"
                                fieldData(i) = strHeaderDate
                            Case Else
                                If (getMailStrH(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, strWork) = 0) Then
                                    fieldData(i) = strWork
                                End If
                        End Select
                    End If
                    ' Only the first matching column is filled for a line.
                    Exit For
                End If
            End If
        Next
    End Sub
#End Region

#Region "NULL文字指定"
    ''' <summary>
    ''' Opens the database through ADO and ADOX and sets "Allow Zero Length" on each Unicode text
    ''' column (adVarWChar, adLongVarWChar) of the table, so empty strings can be stored there. A
    ''' blank file or table name returns at once.
    ''' </summary>
    Public Sub DBNullStringPermit(ByRef tmpFileName As String, ByRef tmpTableName As String)
        If tmpFileName.Trim = "" Or tmpTableName.Trim = "" = True Then
            Exit Sub
        End If

        Dim conStr As String
        Dim cnAddField As ADODB.Connection = Nothing
        Dim xCat As ADOX.Catalog
        Dim ADOXCol As ADOX.Column

        Try
            ' The connection string is built by plain concatenation of the file path with the ACE
            ' OLEDB 12.0 provider.
            conStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & tmpFileName & ";"
            cnAddField = New ADODB.Connection
            cnAddField.Open(conStr)
            xCat = New ADOX.Catalog
            xCat.let_ActiveConnection(cnAddField)

            With xCat
                Dim AttribNul As Object = Nothing
                For Each ADOXCol In .Tables(tmpTableName).Columns
                    ' AttribNul is Nothing, which compares as zero, so columns with no attribute
                    ' flags set are skipped unless they are Unicode text columns.
                    If ADOXCol.Attributes = AttribNul AndAlso Not (ADOXCol.Type = ADOX.DataTypeEnum.adVarWChar Or ADOXCol.Type = ADOX.DataTypeEnum.adLongVarWChar) Then
                        Continue For
                    End If
                    ' Only Unicode text columns are changed. Every other column reaching this
                    ' point is left as it is.
                    If ADOXCol.Type = ADOX.DataTypeEnum.adVarWChar Or ADOXCol.Type = ADOX.DataTypeEnum.adLongVarWChar Then
                        ADOXCol = xCat.Tables(tmpTableName).Columns(ADOXCol.Name)
                        ADOXCol.Properties("Jet OLEDB:Allow Zero Length").Value = True
                    End If
                Next
            End With
        Catch ex As Exception
        Finally
            ' Any error in the loop is swallowed, and the connection is closed only if it actually
            ' opened.
            If Not cnAddField Is Nothing AndAlso cnAddField.State = ADODB.ObjectStateEnum.adStateOpen Then cnAddField.Close()
        End Try
    End Sub
#End Region

#Region "システムファイルのバージョンアップを行う"
    ''' <summary>
    ''' Order matters here. The SettingState column must exist before the UPDATE touches it, and the
    ''' version is recorded last. Because of that, an exception in an earlier step skips
    ''' setVersionValue and shows the full exception text.
    ''' </summary>
    Public Sub SystemFileUpdate()
        Dim conMail As OleDbConnection
        Dim cmMail As OleDbCommand

        ' Runs before the connection below opens. Its own errors are ignored, so the UPDATE that
        ' follows can fail if the column was not added.
        UpdateRegistDB()
        conMail = New OleDbConnection
        Try
            conMail.ConnectionString = setDefNbitConnectionString()
            conMail.Open()

            'SQL文を生成
            cmMail = New OleDbCommand()
            cmMail.Connection = conMail
            ' Rows that existed before the column was added have Null SettingState; this gives
            ' them 0.
            cmMail.CommandText = "UPDATE ConnectRule SET SettingState = 0 WHERE SettingState Is Null;"
            cmMail.ExecuteNonQuery()

            'ログファイルについて
            UpdateLogDB()

            'バージョンアップ
            ClassRegistry.setVersionValue()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString())
        Finally
            ' conMail is created before the Try, so it is never Nothing here.
            If Not conMail Is Nothing Then conMail.Close()
        End Try
    End Sub
#End Region

#Region "レジストリファイルをアップデートする"
    ''' <summary>
    ''' Adds the integer column SettingState to ConnectRule. On Error Resume Next makes every
    ''' failing step continue silently, for example when the column already exists. The function
    ''' never assigns its result, so it returns 0.
    ''' </summary>
    Public Function UpdateRegistDB() As Int16
        'レジストリファイル項目を更新する
        Dim strSQL As String                    'SQL文
        Dim conDefl As OleDbConnection
        Dim cmdDefl As OleDbCommand

        conDefl = New OleDbConnection(setDefNbitConnectionString())
        On Error Resume Next
        conDefl.Open()
        strSQL = "ALTER TABLE ConnectRule ADD SettingState INTEGER"
        cmdDefl = New OleDbCommand(strSQL, conDefl)
        cmdDefl.ExecuteNonQuery()
        cmdDefl.Dispose()
        If Not conDefl Is Nothing Then conDefl.Close()

    End Function
#End Region

#Region "ログファイル(データベースからSQL文)を作成"
    ''' <summary>
    ''' Creates the receiveLog table in the log database without checking the version. A failure,
    ''' such as the table already existing, is swallowed.
    ''' </summary>
    Public Sub ForceUpdateLogDB()
        Dim strSQL As String
        Dim conMail As OleDbConnection = Nothing
        Dim cmMail As OleDbCommand
        Try
            conMail = New OleDbConnection(setEVLogConnectionString())
            conMail.Open()
            ' UpdateLogDB uses the same table definition, so a column change has to be made in
            ' both places.
            strSQL = "CREATE TABLE receiveLog(MailNo Long,ErrorCode TEXT(50),HeaderFrom TEXT(255),HeaderSubject TEXT(255),HeaderDate TEXT(255),HeaderType TEXT(50),MailSize Long,HeaderTo TEXT(255),MessageID TEXT(255))"
            cmMail = New OleDbCommand(strSQL, conMail)
            cmMail.ExecuteNonQuery()
            cmMail.Dispose()
        Catch ex As Exception
        Finally
            If Not conMail Is Nothing Then conMail.Close()
        End Try
    End Sub

    Public Sub UpdateLogDB()
        Dim strSQL As String
        Dim conMail As OleDbConnection = Nothing
        Dim cmMail As OleDbCommand

        Try
            If Integer.Parse(RegVersion.Replace(".", "")) < 1062 Then
                conMail = New OleDbConnection(setEVLogConnectionString())
                conMail.Open()
                strSQL = "CREATE TABLE receiveLog(MailNo Long,ErrorCode TEXT(50),HeaderFrom TEXT(255),HeaderSubject TEXT(255),HeaderDate TEXT(255),HeaderType TEXT(50),MailSize Long,HeaderTo TEXT(255),MessageID TEXT(255))"
                cmMail = New OleDbCommand(strSQL, conMail)
                cmMail.ExecuteNonQuery()
                cmMail.Dispose()
            End If
        Catch ex As Exception
        Finally
            If Not conMail Is Nothing Then conMail.Close()
        End Try
    End Sub
#End Region

#End Region

End Module
