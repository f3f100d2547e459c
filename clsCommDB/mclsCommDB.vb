Option Explicit On

'************************************************************************************************
'* システム名    : 在庫管理システム.共通
'* 
'* クラス名      : mclsCommDB
'**********************************************************************************************
''' <summary>
''' The system's common class: the date and time of every write, and the error log.
''' </summary>
Public Class mclsCommDB

#Region "システム日付"
	Public mintSYSDATE As Integer                                                   '// システム日付 yyyyMMdd
	Public mintSYSDATE_Time As Integer                                              '// システム時刻 HHmmss
#End Region

#Region "ローカル定数"
	Private Const mstrERRLOG As String = "ERR.log"                                   '// エラーログ
#End Region

	'********************************************************************
	'* 機能概要：システム日付取得
	'* 戻り値　：True - 正常終了
	'********************************************************************
	Public Function pfcGetSysdate() As Boolean
		Dim dtmNow As Date = Now

		mintSYSDATE = CInt(Format(dtmNow, "yyyyMMdd"))
		mintSYSDATE_Time = CInt(Format(dtmNow, "HHmmss"))
		pfcGetSysdate = True
	End Function

	'********************************************************************
	'* 機能概要：エラーログ出力（プログラムのフォルダの ERR.log に一行追記）
	'* 戻り値　：なし
	'********************************************************************
	Public Sub psbログ出力ERR(strPGMID As String, strMSG As String, exErr As Exception)
		Dim strLine As String

		strLine = Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & strPGMID & vbTab & strMSG
		If exErr IsNot Nothing Then
			strLine = strLine & vbTab & exErr.Message
		End If
		File.AppendAllText(Path.Combine(AppContext.BaseDirectory, mstrERRLOG), strLine & Environment.NewLine)
	End Sub

End Class
