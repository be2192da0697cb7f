' Builds and checks license data: it derives an 18-character serial from a unit price, a client
' code and a type flag by mixing digits, MD5-hashing and slicing the hex, and it records and
' counts trial-period rows per login user and computer in a database opened through
' setRegConnectionString. It also deletes all ConnectRule rows and matches serials against two
' fixed values. A ListViewItemComparer sorts ListView rows by one column's text, in the direction
' set by ListViewSort.
Imports System.Data.OleDb
Imports System.Text
Imports System.Security.Cryptography

Module Module7

    Function Serial_Formation(ByRef Parts1 As String, ByRef Parts2 As String, ByRef wType As Short) As String
        '용어정리
        'Parts1 : 제품 단가
        'Parts2 : 거래처 코드

        If String.IsNullOrEmpty(Parts1) = True Then
            ' An empty or Nothing price or client code yields an empty serial before any other
            ' work.
            Serial_Formation = ""
            Exit Function
        End If
        If String.IsNullOrEmpty(Parts2) = True Then
            Serial_Formation = ""
            Exit Function
        End If

        Dim Key As String
        Dim i As Short
        Dim Temp_Str As String
        Dim prefix1 As String
        Dim prefix2 As String
        Dim Result As String

        prefix1 = Nothing
        prefix2 = Nothing
        Result = Nothing
        ' Clears the shared SerialCode even though the serial is only returned.
        SerialCode = ""

        '제조사 앞세자리
        If wType = 1 Then
            prefix1 = "342"
        ElseIf wType = 3 Then
            prefix1 = "465"
        End If

        '버전
        prefix2 = My.Application.Info.Version.Major

        '시리얼코드생성
        Key = prefix1 & prefix2 & Parts2 & Math.Abs(Asc(Parts1)) & Math.Abs(Asc(Right(Parts1, 1)))

        ' Keys of 12 to 17 characters are padded to 18, e.g. 14 + "1234"; other lengths pass
        ' through unchanged.
        Select Case Len(Key)
            Case 12 : Key = Key & 123456
            Case 13 : Key = Key & 12345
            Case 14 : Key = Key & 1234
            Case 15 : Key = Key & 123
            Case 16 : Key = Key & 12
            Case 17 : Key = Key & 1
        End Select

        ' Position 1 and positions not listed keep their character; listed positions turn a digit
        ' into Chr of a two-digit number, e.g. digit 3 at position 2 becomes Chr(83).
        For i = 1 To Len(Key)
            Temp_Str = Mid(Key, i, 1)

            Select Case i
                Case 1

                Case 2, 4, 5, 6, 8, 10, 11, 13, 14, 16, 18
                    ' Temp_Str is a string compared with integer cases, so it is converted to a
                    ' number for each comparison.
                    Select Case Temp_Str
                        Case 0
                            Temp_Str = Chr(CInt(9 & Temp_Str))
                        Case 1
                            Temp_Str = Chr(CInt(5 & Temp_Str))
                        Case 2
                            Temp_Str = Chr(CInt(7 & Temp_Str))
                        Case 3
                            Temp_Str = Chr(CInt(8 & Temp_Str))
                        Case 4
                            Temp_Str = Chr(CInt(5 & Temp_Str))
                        Case 5
                            Temp_Str = Chr(CInt(6 & Temp_Str))
                        Case 6
                            Temp_Str = Chr(CInt(7 & Temp_Str))
                        Case 7
                            Temp_Str = Chr(CInt(8 & Temp_Str))
                        Case 8
                            Temp_Str = Chr(CInt(4 & Temp_Str))
                        Case 9
                            Temp_Str = Chr(CInt(6 & Temp_Str))
                    End Select
            End Select

            Result += Temp_Str
        Next

        Dim md5Provider As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        ' Encoding.Default means the hashed bytes depend on the machine's code page.
        Dim InputBuf As Byte() = System.Text.Encoding.[Default].GetBytes(Result)
        Dim probuf As Byte() = md5Provider.ComputeHash(InputBuf)
        Dim sb As StringBuilder = New StringBuilder
        For Each OneByte As Byte In probuf
            sb.Append(OneByte.ToString("x2"))
        Next

        Dim MD5Serial As String
        MD5Serial = sb.ToString().ToUpper

        ' From the 32 uppercase hex characters, characters 3–7, 11–15 and 23–30 are kept, giving 5
        ' + 5 + 8 = 18.
        Serial_Formation = Mid(MD5Serial, 3, 5) & Mid(MD5Serial, 11, 5) & Mid(MD5Serial, 23, 8)

        Exit Function

    End Function

    '사용기간을 백업하기 위한 시리얼등록후 날짜등록
    Public Sub setLicenseNote()
        Dim con As New OleDbConnection
        Dim cmd As New OleDbCommand
        Dim sql As String

        Try
            Dim NowDate As Date
            NowDate = Date.Now
            Dim wDate As Date
            ' The trial limit stored is 30 days from the moment of registration.
            wDate = NowDate.AddDays(30)
            Dim wUser As String
            wUser = ClassNetwork.getUserName
            Dim wComputerName As String
            wComputerName = ClassNetwork.getComputerName
            con.ConnectionString = setRegConnectionString()
            con.Open()


            ' OleDb binds the ? placeholders by position, so the parameter order below must match
            ' the column order; the date is inlined as a #...# literal instead.
            sql = "INSERT INTO LicenseNote (LoginUserName,ComputerName,TrialLimitDate) VALUES (?,?,#" & wDate.ToString("yyyy/MM/dd HH:mm:ss") & "#)"
            cmd = New OleDbCommand(sql, con)
            cmd.Parameters.AddWithValue("@LoginUserName", If(wUser, ""))
            cmd.Parameters.AddWithValue("@ComputerName", If(wComputerName, ""))
            cmd.ExecuteNonQuery()

        Catch ex As Exception
        Finally
            ' Errors are swallowed, so a failed insert is silent; the connection is still closed.
            If con IsNot Nothing Then
                con.Close()
            End If
        End Try
    End Sub

    '사용기간을 백업하기위한 날짜등록에 초초로 돌입
    Public Function CheckLicenseNote() As Short

        Dim con As New OleDbConnection
        Dim cmd As New OleDbCommand
        Dim sql As String

        Try
            Dim wUser As String
            wUser = ClassNetwork.getUserName

            Dim wComputerName As String
            wComputerName = ClassNetwork.getComputerName

            con.ConnectionString = setRegConnectionString()
            con.Open()

            sql = "SELECT COUNT(*) FROM LicenseNote WHERE LoginUserName=? AND ComputerName=?"
            cmd = New OleDbCommand(sql, con)
            cmd.Parameters.AddWithValue("@LoginUserName", If(wUser, ""))
            cmd.Parameters.AddWithValue("@ComputerName", If(wComputerName, ""))
            ' ExecuteScalar returns the row count for this user and computer pair.
            Dim count As String = cmd.ExecuteScalar()

            CheckLicenseNote = Short.Parse(count)
        Catch ex As Exception
            ' Any failure, including a count that does not fit in a Short, reports 0 as if no note
            ' existed.
            Return 0
        Finally
            If con IsNot Nothing Then
                con.Close()
            End If
        End Try
    End Function

    Public Function DishonestCheck(ByVal TargetSerial As String) As Byte
        DishonestCheck = 0
        ' Returns 1 only for an exact, case-sensitive match with one of the two listed serials.
        If TargetSerial = "E6DCF70B4AE9795003" Then
            DishonestCheck = 1
        ElseIf TargetSerial = "74A7A9BDD54E31BA26" Then
            DishonestCheck = 1
        Else
            DishonestCheck = 0
        End If

    End Function

    Sub RegistDelete()

        Dim con As New OleDbConnection

        Try
            con.ConnectionString = setRegConnectionString()
            con.Open()
            Dim cmd As New OleDbCommand
            With cmd
                .Connection = con
                ' Removes every row of ConnectRule; errors are ignored.
                .CommandText = "Delete FROM ConnectRule"
                .ExecuteNonQuery()
            End With
        Catch ex As Exception

        End Try
    End Sub
End Module

Class ListViewItemComparer
    Implements IComparer
    ''' <summary>
    ''' Index of the SubItem compared; 0 is the item's own text.
    ''' </summary>
    Private col As Integer

    Public Sub New()
        col = 0
    End Sub
    Public Sub New(ByVal column As Integer)
        col = column
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
       Implements IComparer.Compare

        Dim returnVal As Integer = -1

        ' ListViewSort = 1 sorts ascending; any other value negates the result, so "a" vs "b"
        ' gives -1 ascending and 1 otherwise.
        If (ListViewSort = 1) Then
            returnVal = [String].Compare(
                               (DirectCast(x, ListViewItem)).SubItems(col).Text,
                               (DirectCast(y, ListViewItem)).SubItems(col).Text)
        Else
            returnVal = [String].Compare(
                                   (DirectCast(x, ListViewItem)).SubItems(col).Text,
                                   (DirectCast(y, ListViewItem)).SubItems(col).Text) * -1
        End If

        Return returnVal
    End Function
End Class
