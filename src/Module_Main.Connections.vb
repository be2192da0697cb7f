' Holds the module-wide state shared by the mail, database and registration code, and builds OLE
' DB and ODBC connection strings from that state. setConnectionString picks a provider from
' dbFileTypeFlag and fills it from the global file, server, database, user and password fields.
' setConnString makes the same choice but takes those values as arguments. The four fixed-file
' builders all use the ACE 12.0 provider. getExcelFieldName loads a two-column mapping file into
' ExcelField and, through getDBInfo, copies each field's size and type from DBField, so DBField
' and fieldNum must be filled before it runs.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports System.Net.Security


Partial Module Module_Main

    Public Const EXE_FILE_NAME As String = "CallaVel.exe"
    Public Const MAIL_SVR_FILE_NAME As String = "bppRule.nbs" '//old "mailSvr.ini"
    Public Const LOG_FILE_NAME As String = "bppLog.nbs" '//old "SeriLog.dic"
    Public Const SYS_FILE_NAME As String = "bpReg.nbs" '//old "SysReg.ini"
    ''' <summary>
    ''' Default character set for mail text; iso-2022-jp is the 7-bit JIS encoding widely used for
    ''' Japanese email.
    ''' </summary>
    Public Const DEFAULT_CHARASET As String = "iso-2022-jp"

    ''' <summary>
    ''' Password that setRegConnectionString writes into the registration database's connection
    ''' string; it is a compiled-in constant rather than a setting.
    ''' </summary>
    Public Const REGPASS As String = "YOUR_REG_DB_PASSWORD"

    ''' <summary>
    ''' Holds the same value as SYS_FILE_NAME, so both constants name one file.
    ''' </summary>
    Public Const REG_FILE_NAME As String = "bpReg.nbs" 'old "mySys.dic"

    Public UpdateDb As Boolean

    ''' <summary>
    ''' Selects the provider in setConnectionString and setConnString: 0/1 Access, 10/11 Excel,
    ''' 20/21 SQL Server through SQLOLEDB, 30 Oracle, 40/50 an ODBC DSN. Any other value makes both
    ''' functions return an empty string.
    ''' </summary>
    Public dbFileTypeFlag As Short

    ' dbFileType codes as CollateMailData groups them: Access files (0 Jet .mdb, 1 ACE .accdb) update
    ' the table by its bare name, Excel workbooks (10 Excel 8.0, 11 Excel 12.0) the sheet as [name$].
    Public Const MSACCESS_2000 As Short = 0
    Public Const MSACCESS As Short = 1
    Public Const EXCEL_2000 As Short = 10
    Public Const EXCEL_2007 As Short = 11

    ' Results of CollateMailData/CollateMailData2; -301 and -302 are the codes FErrorLog explains.
    Public Const DB_SUCCEED As Short = 0
    Public Const DB_EXECUTE_ERR As Short = -301
    Public Const DB_CONNECT_ERR As Short = -302
    Public Const DB_UNKNOWN As Short = -300

    ' The dbFileType codes as FTrueData names them; FoxPro, CSV and TSV have no code of their own.
    Public Enum edbFileType As Short
        Access2000 = 0
        Access2003 = 1
        Excel2000 = 10
        Excel2003 = 11
        FoxPro2_0 = -1
        FoxPro2_5 = -2
        Csv = -3
        Tsv = -4
    End Enum

    ''' <summary>
    ''' The operating system's name, in which F_Calvibex looks for "Server".
    ''' </summary>
    Public Function WindowsVesionCheck() As String
        Return My.Computer.Info.OSFullName & " " & Environment.OSVersion.VersionString
    End Function
    Public MdbFileName As String
    Public tableName As String

    ''' <summary>
    ''' Path of the Access or Excel file for codes 0 to 11. It must not be Nothing when
    ''' setConnectionString runs with one of those codes, because ToString is called on it.
    ''' </summary>
    Public tableFileName As String
    ''' <summary>
    ''' regFileName, logFileName and eventLogFileName are each opened through ACE 12.0 by their own
    ''' builder. Only the registration file gets a password.
    ''' </summary>
    Public regFileName As String
    Public logFileName As String
    Public eventLogFileName As String
    Public prgDirName As String

    ''' <summary>
    ''' Read once, when the module is initialised, from the application's assembly information.
    ''' </summary>
    Public _AssemblyName As String = My.Application.Info.AssemblyName

    '//setting Directory
    Public strAppDataPath As String
    Public strCommonAppDataPath As String

    '//New Setting
    Public SettingName As String

    Public ExcelFileName As String
    Public csvDefFileName As String
    ''' <summary>
    ''' Database file for setDefNbitConnectionString, which opens it without a password.
    ''' </summary>
    Public defNbitFile As String
    Public defaultNo As Integer
    Public accountNo As Integer
    Public textFileName As String

    Public fromName As String
    Public Apop As Byte

    Public tmpHeaderLow As String = Nothing
    Public CollateFldName As String
    Public MarkFldName As String
    Public CollateType As Short

    Public strFromAddress As String

    Public MessageFldName As String
    Public HeaderFldName As String

    ''' <summary>
    ''' Serves as the Access file password for codes 0/1 and as the server login password for codes
    ''' 21, 30, 40 and 50 in setConnectionString.
    ''' </summary>
    Public dbPassword As String
    Public MdbPwd As String
    ''' <summary>
    ''' Used as the SQL Server name for codes 20/21, as the Oracle data source for 30, and as the
    ''' ODBC DSN for 40/50.
    ''' </summary>
    Public ServerName As String

    Public DatabaseName As String
    Public dbUserID As String

    Public lngMailNo As Integer

    Public TmpMessage As String
    Public connectName As String
    Public autoConnectMode As Short
    Public autoConnectTime As Date
    Public autoConnectInterval As Short


    Public nextExecTime As Date


    Public Const FILE_ERROR As Short = 1002

    Public _stream As NetworkStream
    Public _recMsg As String
    Public _sslstream As SslStream
    Public _sslrecMsg As String


    Public StateValue As Short

    Public strPOP3ServerName As String
    Public strPop3Account As String
    Public strPop3Password As String
    Public POP3PortNum As Integer
    Public strConvertFolder As String

    'for SMTP
    Public SendErrFlag As Boolean
    Public strFromAdd As String
    Public strToAdd As String 'to address
    Public strSMTPServer As String
    Public SMTPAuthFlag As Boolean

    Public strSMTPAccount As String
    Public strSMTPPasswd As String
    Public SMTPPortNo As Integer

    Public strLineData As String
    Public Cut255 As Short

    Public WinOsType As Short
    Public SysFileType As Short

    Public RcvMethod As Short

    Public AutoFlag As Short
    Public rtnInfo() As rtnInfoCode
    Public rtnCount As Integer

    Public connectInfo As Short
    Public cancelFlag As Integer 'as boolean
    Public delMale As Short

    Public MsgReceiveFlag As Short 'post changed 2005/2.15
    Public AllMsg As Boolean 'post added 2000/4/20
    Public TypeCheckFlag As Short 'post type check flag 2000/6/6

    Public strCharset As String


    Public PickOutFlag As Short
    Public convSubject As String
    Public addSubErrCode As Short
    Public addSubErrCode2 As Short

    Public CheckSubFlag As Short

    Public mailTextNo As Short
    Public mailText() As String
    Public mailNo() As Short

    Public intAutoNumFlag As Short
    Public lngLinkNumMax As Integer
    Public intSubAutoNumFlag As Short
    Public lngSubLinkNumMax As Integer

    ''' <summary>
    ''' getDBInfo reads DBField from index 1 to fieldNum and compares each entry's trimmed name.
    ''' Index 0 is not searched.
    ''' </summary>
    Public DBField() As DBFiledDef
    Public fieldNum As Integer
    Public fieldData() As String
    Public fieldMemo As String
    Public fieldMemoNo As Short
    Public TableMode As Short
    Public TeigiOption As Boolean
    Public fieldNo() As Short
    Public Separator As Short

    ''' <summary>
    ''' getExcelFieldName fills entries 1 to ExcelFieldNum. ReDim also allocates index 0, which
    ''' stays empty.
    ''' </summary>
    Public ExcelField() As ExcelFieldDef
    Public ExcelFieldNum As Integer

    Public subExcelFileName As String
    Public mainLinkName As String
    Public subTableName As String
    Public subLinkName As String
    Public subTableFlag As Short
    Public SubTableNum As Short
    Public mainLinkVal As Object

    Public subExcelField() As ExcelFieldDef
    Public subExcelFieldNum As Integer
    Public subDBField() As DBFiledDef
    Public subfieldNum As Integer
    Public subfieldData() As String
    Public subfieldMemo As String
    Public subfieldMemoNo As Short

    Public subMailTextNo As Short
    Public subMailText() As String
    Public subMailNo() As Short

    Public ExcelField2() As ExcelFieldDef
    Public ExcelField2Num As Integer

    Public subExcelFileName2 As String
    Public mainLinkName2 As String
    Public subTableName2 As String
    Public subLinkName2 As String
    Public subTableFlag2 As Short
    Public SubTableNum2 As Short
    Public subLinkVal As Object

    Public subExcelField2() As ExcelFieldDef
    Public subExcelField2Num As Integer
    Public subDBField2() As DBFiledDef
    Public subfield2Num As Integer
    Public subfieldData2() As String
    Public subfieldMemo2 As String
    Public subfieldMemo2No As Short
    Public subMailText2No As Short
    Public subMailText2() As String
    Public subMailNo2() As Short

    Public sub2StartPos As Integer
    Public sub2EndPos As Integer

    Public subTable1LinkName As String
    Public subTable2LinkName As String

    'for DB Check
    Public NothingDBFlg As Boolean

    Public strAttachFolder As String
    Public strAttachField1 As String
    Public strAttachField2 As String
    Public strAttachField3 As String
    Public strAttachField4 As String
    Public strAttachField5 As String
    ''' <summary>
    ''' An upper bound of 4 gives five slots, indexes 0 to 4.
    ''' </summary>
    Public AttachFilePath(4) As String

    Public tmpHeader As String
    Public tmpUidl As String

    Public PerSubject As Byte

    Public aryMessageID() As String

    Public intFRegistOpenMode As Short
    Public TargetSetting As String
    Public TargetMailSubject As String
    Public RegUserName As String
    Public RegGroupName As String
    Public RegCodeNumber As String
    Public ModeFlag As Short '0:registered,1:demo
    Public TrialLevel As Short
    Public SerialCode As String

    Public RegSerialKey1 As String
    Public RegSerialKey2 As String
    Public RegSerialKey3 As String
    Public RegSerialKey4 As String
    Public RegSerialKey5 As String
    Public RegSerialKey6 As String
    Public CryptFlag As String
    Public CryptCode As String
    Public OrgCode As String

    Public RegVersion As String
    Public OrgPasswd As String
    Public CryptPasswd As String

    Public SerialCodeMD5 As String

    Public ydata1 As Short
    Public ydata2 As Short
    Public mdata As Short
    Public ddata As Short

    Public TrialStartDate As Date

    Public lngHeaderID As Integer
    Public strErrorCode As String
    Public strHeaderFrom As String
    Public strHeaderSubject As String
    Public strHeaderOrgDate As String
    Public strHeaderDate As String
    Public strHeaderType As String
    Public strHeaderTo As String
    Public strHeaderReplyTo As String
    Public strHeaderMessageID As String
    Public strHeaderChar As String
    Public strTransferEncoding As String
    Public strBoundary As String
    Public strMessageID As String

    Public dtDT1 As Date
    Public dtDT2 As Date

    Public q As Short

    Public StopFlag As Byte

    Public intWindowState As Short
    Public intTop As Short
    Public intLeft As Short
    Public intHeight As Short
    Public intWidth As Short
    Public strReadMail As String
    Public WindowsType As String
    Public blnSslReceive As Boolean
    Public ListViewSort As Short
    Public strFID As String
    Public schema As DataTable
    Public schema1 As DataTable
    Public schema2 As DataTable
    Public tbl As DataTable
    Public tbl1 As DataTable
    Public tbl2 As DataTable
    Public MainTableName As String
    Public SubTable1Name As String
    Public SubTable2Name As String

    ''' <summary>
    ''' Trims the file and server names but inserts user and password exactly as stored. For
    ''' example, code 21 with ServerName " db1 " and DatabaseName "mail" yields
    ''' "PROVIDER=SQLOLEDB;Data Source=db1;Initial catalog=mail;User ID=...;Password=...;".
    ''' </summary>
    Public Function setConnectionString() As String
        Dim tmp As String = ""


        Select Case dbFileTypeFlag
            Case 0
                tmp = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                        "Data Source=" & Trim(tableFileName.ToString) & ";" & _
                        "Jet OLEDB:Database Password=" & dbPassword & ";"
            Case 1
                tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                        "Data Source=" & Trim(tableFileName.ToString) & ";" & _
                        "Jet OLEDB:Database Password=" & dbPassword & ";"

            Case 10
                tmp = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                        "Data Source=" & Trim(tableFileName.ToString) & ";" & _
                        ";Extended Properties=Excel 8.0;"

            ' HDR=YES makes the provider treat the sheet's first row as column names.
            Case 11
                tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                        "Data Source=" & Trim(tableFileName.ToString) & ";" & _
                        "Extended Properties=""Excel 12.0 Xml;HDR=YES"";"

            ' Code 20 carries no user or password; SSPI logs in with the Windows account of the
            ' running process.
            Case 20
                tmp = "Provider=SQLOLEDB;" & _
                      "Server=" & Trim(ServerName) & ";" & _
                      "Database=" & Trim(DatabaseName) & ";" & _
                      "Persist Security Info=FALSE;" & _
                      "Integrated Security=SSPI"

            Case 21
                tmp = "PROVIDER=SQLOLEDB;" & _
                    "Data Source=" & Trim(ServerName) & ";" & _
                    "Initial catalog=" & Trim(DatabaseName) & ";" & _
                    "User ID=" & dbUserID & ";" & _
                    "Password=" & dbPassword & ";"

            ' Oracle values are wrapped in single quotes, and ServerName is not trimmed here,
            ' unlike the other cases.
            Case 30
                tmp = "Provider=OraOLEDB.Oracle;" & _
                      "Data Source='" & ServerName & "';" & _
                      "User ID='" & dbUserID & "';" & _
                      "Password='" & dbPassword & "'"

            ' Codes 40 and 50 build identical DSN strings, so the two codes connect the same way.
            Case 40
                tmp = "dsn=" & Trim(ServerName) & ";" & _
                      "UID=" & dbUserID & ";" & _
                      "PWD=" & dbPassword & ";"

            Case 50
                tmp = "dsn=" & Trim(ServerName) & ";" & _
                      "UID=" & dbUserID & ";" & _
                      "PWD=" & dbPassword & ";"

        End Select
        setConnectionString = tmp
    End Function
    ''' <summary>
    ''' Opens defNbitFile with no password. The string has no trailing semicolon.
    ''' </summary>
    Public Function setDefNbitConnectionString() As String
        Dim tmp As String = ""

        tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                "Data Source=" & defNbitFile.Trim
        Return tmp
    End Function

    ''' <summary>
    ''' The only fixed-file builder that adds a database password, taken from REGPASS.
    ''' </summary>
    Public Function setRegConnectionString() As String
        Dim tmp As String = ""


        tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
        "Data Source=" & regFileName.Trim & ";" & _
                "Jet OLEDB:Database Password=" & REGPASS & ";"

        Return tmp
    End Function
    ''' <summary>
    ''' Log database opened without a password; logFileName must be set before the call, since Trim
    ''' is called on it.
    ''' </summary>
    Public Function setLogConnectionString() As String
        Dim tmp As String = ""


        tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                "Data Source=" & logFileName.Trim

        Return tmp
    End Function
    ''' <summary>
    ''' Same form as the log builder, but for eventLogFileName.
    ''' </summary>
    Public Function setEVLogConnectionString() As String
        Dim tmp As String = ""


        tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                "Data Source=" & eventLogFileName.Trim

        Return tmp
    End Function
    ''' <summary>
    ''' Gives the same result as setConnectionString for the current dbFileTypeFlag, but from
    ''' arguments instead of globals. The ByRef parameters are only read. Only strSrv is trimmed,
    ''' and only for the DSN codes; every other value is used as passed.
    ''' </summary>
    Public Function setConnString(ByRef strFile As String, ByRef strSrv As String, ByRef strDb As String, ByRef strUsr As String, ByRef strPass As String) As String
        Dim tmp As String = ""

        Select Case dbFileTypeFlag
            Case 0
                tmp = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                        "Data Source=" & strFile & ";" & _
                        "Jet OLEDB:Database Password=" & strPass & ";"
            Case 1
                tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                        "Data Source=" & strFile & ";" & _
                        "Jet OLEDB:Database Password=" & strPass & ";"

            Case 10
                tmp = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                        "Data Source=" & strFile & ";" & _
                        "Extended Properties=Excel 8.0;"
            ' Unlike setConnectionString, this Excel 12.0 string omits "Xml" from the extended
            ' properties.
            Case 11
                tmp = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                        "Data Source=" & strFile & ";" & _
                        "Extended Properties=""Excel 12.0;HDR=YES"";"


            Case 20
                tmp = "Provider=SQLOLEDB;" & _
                      "Server=" & strSrv & ";" & _
                      "Database=" & strDb & ";" & _
                      "Persist Security Info=FALSE;" & _
                      "Integrated Security=SSPI"

            Case 21
                tmp = "PROVIDER=SQLOLEDB;" & _
                    "Data Source=" & strSrv & ";" & _
                    "Initial catalog=" & strDb & ";" & _
                    "User ID=" & strUsr & ";" & _
                    "Password=" & strPass & ";"

            Case 30
                tmp = "Provider=OraOLEDB.Oracle;" & _
                      "Data Source='" & strSrv & "';" & _
                      "User ID='" & strUsr & "';" & _
                      "Password='" & strPass & "'"

            Case 40
                tmp = "DSN=" & Trim(strSrv) & ";" & _
                      "UID=" & strUsr & ";" & _
                      "PWD=" & strPass & ";"

            Case 50
                tmp = "DSN=" & Trim(strSrv) & ";" & _
                      "UID=" & strUsr & ";" & _
                      "PWD=" & strPass & ";"

        End Select
        setConnString = tmp
    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 on a caught exception. If Err reports a positive number when the
    ''' function ends, the result becomes that number negated.
    ''' </summary>
    Public Function getExcelFieldName(ByRef tmpFileName As String) As Short
        Dim intCount As Short
        Dim FieldName As String = ""
        Dim ExcelName As String = ""
        getExcelFieldName = -1
        Err.Clear()
        Try
            ' Uses the fixed file number 1, so that number must not already be open elsewhere when
            ' this runs.
            FileOpen(1, Trim(tmpFileName), OpenMode.Input)


            intCount = 0
            ' The first pass only counts records, so the array can be sized before the second
            ' pass. Each record is two Input items; a file with an odd item count fails on the
            ' last read and returns -1.
            Do Until EOF(1)
                Input(1, FieldName)
                Input(1, ExcelName)

                intCount = intCount + 1
            Loop
            ' Recorded before ReDim so that getDBInfo's callers and later code see the same count.
            ' Zero records leave ExcelField with only index 0.
            ExcelFieldNum = intCount
            FileClose(1)

            ReDim ExcelField(ExcelFieldNum)

            ' Reopens the file from the start, because the counting pass consumed it.
            FileOpen(1, Trim(tmpFileName), OpenMode.Input)
            For intCount = 1 To ExcelFieldNum
                Input(1, FieldName)
                Input(1, ExcelName)

                ' A value that is blank after trimming is stored as an empty string, and any other
                ' value keeps its original spacing. The first item goes to ExcelName and the
                ' second to DBName. getDBInfo then looks up the trimmed DBName.
                If Trim(FieldName) = "" Then
                    ExcelField(intCount).ExcelName = ""
                Else
                    ExcelField(intCount).ExcelName = FieldName
                End If
                If Trim(ExcelName) = "" Then
                    ExcelField(intCount).DBName = ""
                Else
                    ExcelField(intCount).DBName = ExcelName
                End If

                'get Size & Type

                Call getDBInfo(Trim(ExcelField(intCount).DBName), ExcelField(intCount).Size, ExcelField(intCount).Type)
            Next intCount

            ' Closed only on the success path here; the Catch block closes it after a failure.
            FileClose(1)

            getExcelFieldName = 0
            Exit Function

        Catch ex As Exception

            getExcelFieldName = -1
            ' Closes file 1 whether the failure came from opening, counting or filling.
            FileClose(1)
            Exit Function
        Finally
            ' Finally runs even after the Exit Function statements, so a positive Err.Number
            ' overrides both 0 and -1. For example, an Err.Number of 53 makes the function return
            ' -53.
            If Err.Number > 0 Then
                getExcelFieldName = 0 - Err.Number
            End If
        End Try
    End Function
    ''' <summary>
    ''' Linear search over DBField(1..fieldNum) with both names trimmed. The size and type outputs
    ''' are reset to 0 first, so an unmatched name leaves them at 0 and returns -1. There is no
    ''' early exit, so when a name occurs twice the later entry's values win. A fieldNum of 0 skips
    ''' the loop and returns -1.
    ''' </summary>
    Public Function getDBInfo(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short
        Dim i As Short

        getDBInfo = -1

        tmpSize = 0 : tmpType = 0
        For i = 1 To fieldNum
            If Trim(DBField(i).name) = Trim(FieldName) Then
                tmpSize = DBField(i).Size
                tmpType = DBField(i).Type
                getDBInfo = 0
            End If
        Next

    End Function

End Module
