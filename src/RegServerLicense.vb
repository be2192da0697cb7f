' A dialog that registers a server license serial code. On load it fills three key boxes from
' RegSerialKey4 to RegSerialKey6 after calling getSerialServerValue. On OK it joins the boxes and
' compares the result with a code from Serial_Formation pattern 3, built from the group name, or
' from the user name when no group is set. A match stores the keys, sets ModeFlag to 1, enables
' the server menus and clears TrialLevel; a mismatch shows an error and leaves the dialog open.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Public Class RegServerLicense
	
	Private Sub CancelButton_Renamed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton_Renamed.Click
		
		Me.Close()
	End Sub
	
	Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim KeyNum4_Text As String
        Dim KeyNum5_Text As String
        Dim KeyNum6_Text As String
        Dim InputCode As Object

        KeyNum4_Text = KeyNum4.Text
		KeyNum5_Text = KeyNum5.Text
		KeyNum6_Text = KeyNum6.Text
		
		' The boxes are joined with no separator, so "AB", "CD", "EF" matches a generated "ABCDEF"
		' however the characters are split across the boxes.
		InputCode = KeyNum4_Text & KeyNum5_Text & KeyNum6_Text
		
		'サーバー用シリアルコードの生成（パターン３）
		If Len(RegGroupName) = 0 Then
			SerialCode = Serial_Formation(RegUserName, RegCodeNumber, 3)
		Else 
			SerialCode = Serial_Formation(RegGroupName, RegCodeNumber, 3)
		End If
		
		'入力したシリアルコードが正常かチェック
		If SerialCode = InputCode Then 
			'シリアルコードの登録を行う
			MessageBox.Show("シリアルコードを登録します。",  _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			ClassRegistry.setSerialServerValue(RegUserName, RegGroupName, RegCodeNumber, KeyNum4_Text, KeyNum5_Text, KeyNum6_Text)
			
			' The shared key values are updated so they agree with what was just stored.
			RegSerialKey4 = KeyNum4_Text
			RegSerialKey5 = KeyNum5_Text
			RegSerialKey6 = KeyNum6_Text


            F_Calvibex.mnuRegServerKey.Enabled = False 'サーバー用登録解除

            'サーバーライセンスモードフラグを"1"に設定
            ModeFlag = 1
			
			'サーバー用メニューを表示
			F_Calvibex.mnuEventLog.Enabled = True 'イベント記録
			F_Calvibex.mnuLookdb.Enabled = True   '記録表示
			F_Calvibex.mnuErrLog.Enabled = True   'エラーログ表示

            F_Calvibex.mnuConnect.Enabled = True   '通信接続設定
            F_Calvibex.mnuEstablish.Enabled = True '通信単位設定


            F_Calvibex.mnuHosyu.Enabled = True  '保守設定　より移管
			
			'トライアル期間用の共通フラグをライセンス認証後に解除
			TrialLevel = 0
		Else 
			'内容に誤りがあれば、終了(登録キャンセル)
			MessageBox.Show("サーバー用シリアルコードを登録することができません。" & vbCrLf & "シリアルコードおよび登録したユーザー情報を確認してください。",  _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			' Leaves before Me.Close so the user can correct the keys.
			Exit Sub
		End If
		
		Me.Close()
	End Sub
	
	
	Private Sub RegServerLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		ClassRegistry.getSerialServerValue()
		
		KeyNum4.Text = RegSerialKey4
		KeyNum5.Text = RegSerialKey5
		KeyNum6.Text = RegSerialKey6
		
	End Sub
End Class
