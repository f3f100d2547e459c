' Builds and runs Oracle SQL for the customer master table SKMF, one record at a time. A caller
' fills the single record mudtSKMF(0), normally right after subSKMF_Clear_All. It then calls
' fncSKMF_新規 or fncSKMF_変更, which turn that record into one INSERT or UPDATE text and pass it to
' fncSQL実行 to run in its own transaction on mcnnMate. fncSKmf_Check reads the public fields
' mintKaisya and mlngCCD and puts the matching name in mstrKmf_Name. The two delete builders only
' return SQL text keyed on mintKaisya and mlngCD, and FncSQL_write_Exec_No runs a statement inside
' a transaction the caller already holds in mtrnOracle.
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB


'************************************************************************************************
'* システム名    : 在庫管理システム.顧客管理(得意先)
'* 
'* クラス名      : mclsSKMF
'**********************************************************************************************
''' <summary>
''' This holds the customer master (SKMF) access. The lookup and the delete builders read the single
''' fields mintKaisya, mlngCCD and mlngCD. Insert and update read only mudtSKMF(0).
''' </summary>
Public Class mclsSKMF

#Region "構造体定義 "
	''' <summary>
	''' One SKMF row held in memory. Each member maps by name to the column with its prefix removed
	''' (mstrNM to NM, mintSKUBN3 to SKUBN3), and mintYukoDate maps to YUKODATE. The insert and
	''' update builders read this mapping only through mudtSKMF(0).
	''' </summary>
	Structure Data
		Dim mintKAISYA As Integer                           '// 会社
		Dim mlngCD As Long                                  '// 得意先コード
		''' <summary>
		''' Not the same key as mlngCD: the update finds its row by CCD and then writes CD, so CD
		''' can be changed while CCD stays fixed.
		''' </summary>
		Dim mlngCCD As Long                                 '// 得意先コード

		Dim mstrNM As String
		Dim mstrKANA As String

		Dim mstrTEL As String
		Dim mstrKEITAI As String

		Dim mstrFAX As String

		Dim mstrMAIL As String
		Dim mstrMAIL1 As String

		Dim mstrZIPCD As String
		Dim mstrADDR1 As String
		Dim mstrADDR2 As String
		Dim mstrADDR3 As String

		Dim mlngOYACD As Long

		Dim mintTENPO As Integer
		Dim mintTANTO As Integer
		Dim mlngSYOKAISYA As Long
		Dim mintNYUKAI As Integer
		Dim mintSEX As Integer
		Dim mintMARR As Integer
		Dim mintTYMD As Integer
		Dim mintSYKGYO As Integer
		Dim mintCHIKU As Integer
		Dim mintRANK As Integer
		Dim mintSKUBN1 As Integer                       '// 商品区分1 ＤＭ区分⇒商品区分１へ変更
		Dim mintSKUBN2 As Integer                       '// 商品区分2
		Dim mintSKUBN3 As Integer                       '// 商品区分3
		Dim mintSKUBN4 As Integer                       '// 商品区分4
		Dim mintSKUBN5 As Integer                       '// 商品区分5
		Dim mintSKUBN6 As Integer                       '// 商品区分6
		Dim mintMEIFLG As Integer
		Dim mintDMFLG As Integer
		Dim mintMAILFLG As Integer
		Dim mintBKKUBN As Integer
		Dim mintKAKFLG As Integer
		Dim mlngUOYACD As Long

		''' <summary>
		''' The only Decimal member. Both builders append it as plain text with no quotes, so
		''' 150000.5 becomes GENDO = 150000.5 in the SQL.
		''' </summary>
		Dim mdecGENDO As Decimal
		Dim mintSIME1 As Integer
		Dim mintSITE1 As Integer
		Dim mintSIME2 As Integer
		Dim mintSITE2 As Integer
		Dim mintSIME3 As Integer
		Dim mintSITE3 As Integer
		Dim mintSIME4 As Integer
		Dim mintSITE4 As Integer

		Dim mintKYAKUKUBN As Integer
		Dim mintUDATE As Integer
		Dim mintPDATE As Integer
		Dim mintPOINT As Integer
		Dim mstrMEMO As String
		Dim mintSETDATE As Integer
		Dim mintHENDATE As Integer
		Dim mintDELDATE As Integer
		Dim mintKOSDATE As Integer
		Dim mintKOSTIME As Integer
		Dim mintTNMTNO As Integer
		''' <summary>
		''' Written to the PGMID column after Trim. In the update the Trim is an instance call, so
		''' this member must not be Nothing when fncSKMF_変更 runs.
		''' </summary>
		Dim mstrPGMID As String                         '// ＰＧＭＩＤ
		Dim mintPTIME As Integer
		Dim mintDELFLAG As Integer
    Dim mintPRANK As Integer
    Dim mintYukoDate As Integer

    '★★★　得意先選択時、メッセージにて担当情報をだすための宣言★★★
    Dim mstrKARUTE1 As String
    Dim mstrKARUTE2 As String
    Dim mstrKARUTE3 As String
    Dim mstrKARUTE4 As String
    Dim mstrKARUTE5 As String
    Dim mstrKARUTE6 As String
    Dim mstrKARUTE7 As String
    Dim mstrKARUTE8 As String
    Dim mstrKARUTE9 As String
    Dim mstrKARUTE10 As String
    Dim mstrKARUTE11 As String
    Dim mstrKARUTE12 As String
    '★★★　ここまで★★★

  End Structure

#End Region

#Region "計上会社・得意先"
	''' <summary>
	''' Nothing in this class opens this connection. It must already be open before fncSQL実行 calls
	''' BeginTransaction on it or before any reader runs.
	''' </summary>
	Public mcnnMate As New OracleConnection                                         '// MATEデータベース接続
	''' <summary>
	''' Shared by fncSQL実行, which replaces it with a new transaction on each call, and by
	''' FncSQL_write_Exec_No, which only uses whatever transaction is stored here.
	''' </summary>
	Public mtrnOracle As OracleTransaction                                          '// トランザクション用変数
	Public mobjcommDB As New mclsCommDB                                             '// 共通関数クラス
	Public mintKaisya As Integer                                                    '// 会社
	''' <summary>
	''' Key read by fncSKmf_Check, which compares it with the CCD column.
	''' </summary>
	Public mlngCCD As Long                                                          '// 得意先コード
	''' <summary>
	''' Key read by both delete builders, which compare it with the CD column, not CCD.
	''' </summary>
	Public mlngCD As Long                                                          '// 得意先コード
	''' <summary>
	''' Filled by fncSKmf_Check: Nothing when no row is found, otherwise the NM of the first row
	''' read.
	''' </summary>
	Public mstrKmf_Name As String                                                   '// 得意先名
	Public mDBTable As New DataTable
	''' <summary>
	''' Most callers hold only element 0 after subSKMF_Clear_All. The insert and update builders
	''' read mudtSKMF(0), so the array must exist before they run.
	''' </summary>
	Public mudtSKMF() As Data

	' //入力された担当者コード
	Public mlngTANTO As Long

#End Region

#Region "ローカル定数"
	''' <summary>
	''' Passed to the error log as the program name. This is a class-level constant, not the PGMID
	''' value written into rows, which comes from mudtSKMF(0).mstrPGMID.
	''' </summary>
	Private Const mstrPGMID As String = "clsSKMF"
	''' <summary>
	''' Operation codes given to fncSQL実行: the insert passes 1 and the update passes 2.
	''' </summary>
	Private Const 新規 As Integer = 1
	Private Const 変更 As Integer = 2
	Private Const 削除 As Integer = 3
	''' <summary>
	''' One command object serves every statement this class runs. Its CommandText, Connection and
	''' Transaction are overwritten on each call.
	''' </summary>
	Private mcmdMate As New OracleCommand
	Private drdMate As OracleDataReader

#End Region

#Region "削除時に使用するSQL"
	'********************************************************************
	'* 機能概要：得意先マスタ削除時に、削除対象フラグを立てる処理
	'* 戻り値　：なし
	'********************************************************************
	Public Sub Sub削除対象_SQL_作成(ByRef strSQL As String)
		' Builds a logical delete: the row stays in the table and DELFLAG is set to 1. The text is
		' only returned through strSQL; this method does not run it.
		strSQL = ""
		strSQL = strSQL & " UPDATE  SKMF  SET "
		' HENDATE and KOSDATE get an eight-digit yyyyMMdd integer. KOSTIME gets HHmmss, so
		' 14:05:09 is written as 140509. Now is read three times, so a call made right at midnight
		' could give the date and the time from different seconds.
		strSQL = strSQL & "  HENDATE = " & CInt(Format(Now, "yyyyMMdd"))
		strSQL = strSQL & " ,KOSDATE = " & CInt(Format(Now, "yyyyMMdd"))
		strSQL = strSQL & " ,KOSTIME = " & CInt(Format(Now, "HHmmss"))
		strSQL = strSQL & " ,DELFLAG = 1 "
		strSQL = strSQL & "  WHERE "
		strSQL = strSQL & "        KAISYA = " & mintKaisya
		' The row is matched on KAISYA and CD using the public fields mintKaisya and mlngCD, not
		' the values in mudtSKMF(0).
		strSQL = strSQL & "    AND CD     = " & mlngCD
	End Sub
	'********************************************************************
	'* 機能概要：得意先マスタ削除用SQL作成
	'* 戻り値　：なし
	'********************************************************************
	Public Sub Sub削除_SQL_作成(ByRef strSQL As String)
		' Builds a physical delete on the same KAISYA and CD key as the logical delete above. This
		' method also only returns the text through strSQL.
		strSQL = ""
		strSQL = strSQL & " DELETE FROM SKMF  "
		strSQL = strSQL & "  WHERE "
		strSQL = strSQL & "        KAISYA = " & mintKaisya
		strSQL = strSQL & "    AND CD     = " & mlngCD
	End Sub
#End Region


#Region "SKMF 処理"
	'********************************************************************
	'* 機能概要：SKMF 初期化処理
	'* 戻り値　：なし
	'********************************************************************
	Public Sub subSKMF_Clear_All()
		Dim Array_No As Integer

		' ReDim without Preserve throws away any earlier array and leaves exactly one element,
		' index 0. That element is the only one the insert and update builders read.
		ReDim mudtSKMF(0)
		Array_No = 0

		mudtSKMF(Array_No).mintKAISYA = 0                           '// 会社
		mudtSKMF(Array_No).mlngCD = 0                                  '// 得意先コード
		mudtSKMF(Array_No).mlngCCD = 0                                 '// 得意先コード

		' Strings are set to "" rather than left as Nothing. The update calls .mstrPGMID.Trim as
		' an instance method, which would throw on Nothing.
		mudtSKMF(Array_No).mstrNM = ""
		mudtSKMF(Array_No).mstrKANA = ""

		mudtSKMF(Array_No).mstrTEL = ""
		mudtSKMF(Array_No).mstrKEITAI = ""

		mudtSKMF(Array_No).mstrFAX = ""

		mudtSKMF(Array_No).mstrMAIL = ""
		mudtSKMF(Array_No).mstrMAIL1 = ""

		mudtSKMF(Array_No).mstrZIPCD = ""
		mudtSKMF(Array_No).mstrADDR1 = ""
		mudtSKMF(Array_No).mstrADDR2 = ""
		mudtSKMF(Array_No).mstrADDR3 = ""

		mudtSKMF(Array_No).mlngOYACD = 0

		mudtSKMF(Array_No).mintTENPO = 0
		mudtSKMF(Array_No).mintTANTO = 0
		mudtSKMF(Array_No).mlngSYOKAISYA = 0
		mudtSKMF(Array_No).mintNYUKAI = 0
		mudtSKMF(Array_No).mintSEX = 0
		mudtSKMF(Array_No).mintMARR = 0
		mudtSKMF(Array_No).mintTYMD = 0
		mudtSKMF(Array_No).mintSYKGYO = 0
		mudtSKMF(Array_No).mintCHIKU = 0
		mudtSKMF(Array_No).mintRANK = 0
		mudtSKMF(Array_No).mintSKUBN1 = 0                       '// 商品区分1 ＤＭ区分⇒商品区分１へ変更
		mudtSKMF(Array_No).mintSKUBN2 = 0                       '// 商品区分2
		mudtSKMF(Array_No).mintSKUBN3 = 0                       '// 商品区分3
		mudtSKMF(Array_No).mintSKUBN4 = 0                       '// 商品区分4
		mudtSKMF(Array_No).mintSKUBN5 = 0                       '// 商品区分5
		mudtSKMF(Array_No).mintSKUBN6 = 0                       '// 商品区分6
		mudtSKMF(Array_No).mintMEIFLG = 0
		mudtSKMF(Array_No).mintDMFLG = 0
		mudtSKMF(Array_No).mintMAILFLG = 0
		mudtSKMF(Array_No).mintBKKUBN = 0
		mudtSKMF(Array_No).mintKAKFLG = 0
		mudtSKMF(Array_No).mlngUOYACD = 0

		mudtSKMF(Array_No).mdecGENDO = 0.0
		mudtSKMF(Array_No).mintSIME1 = 0
		mudtSKMF(Array_No).mintSITE1 = 0
		mudtSKMF(Array_No).mintSIME2 = 0
		mudtSKMF(Array_No).mintSITE2 = 0
		mudtSKMF(Array_No).mintSIME3 = 0
		mudtSKMF(Array_No).mintSITE3 = 0
		mudtSKMF(Array_No).mintSIME4 = 0
		mudtSKMF(Array_No).mintSITE4 = 0

		mudtSKMF(Array_No).mintKYAKUKUBN = 0
		mudtSKMF(Array_No).mintUDATE = 0
		mudtSKMF(Array_No).mintPDATE = 0
		mudtSKMF(Array_No).mintPOINT = 0
		mudtSKMF(Array_No).mstrMEMO = ""
		mudtSKMF(Array_No).mintSETDATE = 0
		mudtSKMF(Array_No).mintHENDATE = 0
		mudtSKMF(Array_No).mintDELDATE = 0
		mudtSKMF(Array_No).mintKOSDATE = 0
		mudtSKMF(Array_No).mintKOSTIME = 0
		mudtSKMF(Array_No).mintTNMTNO = 0
		mudtSKMF(Array_No).mstrPGMID = ""                         '// ＰＧＭＩＤ
		mudtSKMF(Array_No).mintPTIME = 0
		mudtSKMF(Array_No).mintDELFLAG = 0
    mudtSKMF(Array_No).mintPRANK = 0
    mudtSKMF(Array_No).mintYukoDate = 0

    '★★★　得意先選択時、メッセージにて担当情報をだすための初期化★★★
    mudtSKMF(Array_No).mstrKARUTE1 = ""
    mudtSKMF(Array_No).mstrKARUTE2 = ""
    mudtSKMF(Array_No).mstrKARUTE3 = ""
    mudtSKMF(Array_No).mstrKARUTE4 = ""
    mudtSKMF(Array_No).mstrKARUTE5 = ""
    mudtSKMF(Array_No).mstrKARUTE6 = ""
    mudtSKMF(Array_No).mstrKARUTE7 = ""
    mudtSKMF(Array_No).mstrKARUTE8 = ""
    mudtSKMF(Array_No).mstrKARUTE9 = ""
    mudtSKMF(Array_No).mstrKARUTE10 = ""
    mudtSKMF(Array_No).mstrKARUTE11 = ""
    mudtSKMF(Array_No).mstrKARUTE12 = ""
    '★★★　ここまで★★★
  End Sub

  '********************************************************************************
  '*  処理名　: 得意先マスタ存在チェック
  '*  戻り値　: True  - 存在する  False - 存在しない
  '*  機能説明: SELECT文の内容チェック
  '********************************************************************************
  Public Function fncSKmf_Check() As Boolean
    Dim strSQL As String = Nothing
    ' Returns True only when the SELECT finds at least one row. A failed query also gives False,
    ' so a caller cannot tell an error from a missing customer.
    fncSKmf_Check = False

    ' NVL returns a single space for a null NM, so mstrKmf_Name is ' ' and never an empty value
    ' when a row exists.
    strSQL = "SELECT NVL(NM, ' ')" & vbNewLine _
           & "FROM SKMF" & vbNewLine _
           & "WHERE KAISYA = " & mintKaisya & vbNewLine _
           & "  AND CCD     = " & mlngCCD

    mstrKmf_Name = Nothing                          '// 得意先名 クリア
    fncSKmf_Check = fncSQL_Read_Exec(strSQL)

    If fncSKmf_Check Then
      With drdMate
        ' Only the first row is read. If more than one row matched KAISYA and CCD, the other names
        ' are ignored.
        If .Read Then
          mstrKmf_Name = .Item(0).ToString
        End If
      End With
    End If

    ' fncSQL_Read_Exec leaves the reader open in both outcomes, including no rows, so it is closed
    ' here. mcmdMate cannot run another command while it is open. A read that failed before any
    ' reader was made leaves none to close.
    If drdMate IsNot Nothing Then drdMate.Close()

  End Function

  '********************************************************************************
  '*  処理名　: SQL実行処理（SELECTのみ)
  '*  機能　　: SQLの実行処理
  '*  機能説明: 受信したSQLを実行し、対象があればTRUEで戻す
  '            なければFALSE
  '********************************************************************************
  Private Function fncSQL_Read_Exec(strSQL As String) As Boolean
    ' Fills drdMate for the caller and leaves it open on success, so the caller can read from it.
    Try
      With mcmdMate
        .CommandText = strSQL
        .Connection = mcnnMate
      End With

      ' ExecuteReader is called here with no transaction set. On an Oracle command, an earlier
      ' write may have left mcmdMate.Transaction set to a finished transaction.
      drdMate = mcmdMate.ExecuteReader()

      ' HasRows tells whether there are rows without moving the reader forward, so the caller's
      ' first Read still returns the first row.
      If drdMate.HasRows Then
        fncSQL_Read_Exec = True
      Else
        fncSQL_Read_Exec = False
        Exit Function
      End If

    Catch ex As Exception
      ' On error the SQL text and the exception are logged. The return is False, as for "no rows".
      mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, ex)
      ' When the call fails, drdMate keeps whatever reader it held before.
      fncSQL_Read_Exec = False
    End Try

  End Function

  ''' <summary>
  ''' Runs one write statement as its own transaction: it begins, executes and commits, or rolls
  ''' back on failure. The insert and update methods call this method directly.
  ''' </summary>
  Private Function fncSQL実行(int処理 As Integer, strSQL As String) As Boolean
    '2020/12/17 トランザクション切断問題対応
    mtrnOracle = mcnnMate.BeginTransaction

    Try
      With mcmdMate
        .CommandType = CommandType.Text
        .CommandText = strSQL
        .Connection = mcnnMate

      End With
      ' The command must be given the transaction that is open on the connection, otherwise
      ' ExecuteNonQuery fails on a connection that has one.
      mcmdMate.Transaction = mtrnOracle
      ' ExecuteNonQuery's count of affected rows is ignored. An UPDATE that matches no row still
      ' commits and returns True.
      mcmdMate.ExecuteNonQuery()

      mtrnOracle.Commit()


      fncSQL実行 = True

    Catch ex As Exception
      ' Rollback undoes the statement. The log receives only the SQL text and Nothing in place of
      ' the exception.
      mtrnOracle.Rollback()
      mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
      fncSQL実行 = False

    End Try

  End Function

#End Region

  ''' <summary>
  ''' Runs one statement inside mtrnOracle without beginning or committing. The caller must begin
  ''' that transaction on mcnnMate first and commit it later, so several statements can share one
  ''' transaction.
  ''' </summary>
  Public Function FncSQL_write_Exec_No(strSQL As String) As Boolean
    Try

      With mcmdMate
        .CommandType = CommandType.Text
        .CommandText = strSQL
        .Connection = mcnnMate
      End With

      ' If mtrnOracle is Nothing, or was already committed by fncSQL実行, the ExecuteNonQuery fails
      ' and control goes to the Catch below.
      mcmdMate.Transaction = mtrnOracle
      mcmdMate.ExecuteNonQuery()

      FncSQL_write_Exec_No = True

    Catch ex As Exception
      ' On failure the shared transaction is rolled back here, so earlier statements in the same
      ' transaction are undone as well. The caller must not commit or roll it back again.
      mtrnOracle.Rollback()
      mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
      FncSQL_write_Exec_No = False

    End Try

  End Function

#Region "SKMF 処理"
  '********************************************************************
  '* 機能概要：得意先マスタ 変更処理
  '* 戻り値　：True - 正常終了  False - エラー
  '********************************************************************
  Public Function fncSKMF_変更() As Boolean
    Dim strSQL As String = Nothing

    ' Called before the builder reads mobjcommDB.mintSYSDATE and mintSYSDATE_Time for the HENDATE,
    ' KOSDATE and KOSTIME columns.
    mobjcommDB.pfcGetSysdate()

    ' Every value comes from mudtSKMF(0). Columns not listed here, such as SETDATE, keep their
    ' stored values.
    With mudtSKMF(0)
      strSQL = strSQL & "UPDATE SKMF SET "
      strSQL = strSQL & "  CD   = " & .mlngCD
      ' Each single quote is doubled before the text goes between quotes, so O'Neil becomes
      ' 'O''Neil' and the quote stays part of the value.
      strSQL = strSQL & " ,NM = '" & Replace(.mstrNM, "'", "''") & "'"
      strSQL = strSQL & " ,KANA = '" & Replace(.mstrKANA, "'", "''") & "'"
      strSQL = strSQL & " ,TEL = '" & Replace(.mstrTEL, "'", "''") & "'"
      strSQL = strSQL & " ,FAX = '" & Replace(.mstrFAX, "'", "''") & "'"
      strSQL = strSQL & " ,KEITAI  = '" & Replace(.mstrKEITAI, "'", "''") & "'"
      strSQL = strSQL & " ,MAIL  = '" & Replace(.mstrMAIL, "'", "''") & "'"
      strSQL = strSQL & " ,MAIL1  = '" & Replace(.mstrMAIL1, "'", "''") & "'"
      strSQL = strSQL & " ,ZIPCD  = '" & Replace(.mstrZIPCD, "'", "''") & "'"
      strSQL = strSQL & " ,ADDR1  = '" & Replace(.mstrADDR1, "'", "''") & "'"
      strSQL = strSQL & " ,ADDR2  = '" & Replace(.mstrADDR2, "'", "''") & "'"
      strSQL = strSQL & " ,ADDR3  = '" & Replace(.mstrADDR3, "'", "''") & "'"
      strSQL = strSQL & " ,OYACD  = " & .mlngOYACD
      strSQL = strSQL & " ,TENPO  = " & .mintTENPO
      strSQL = strSQL & " ,TANTO = " & .mintTANTO
      strSQL = strSQL & " ,NYUKAI  = " & .mintNYUKAI
      strSQL = strSQL & " ,SYOKAISYA  = " & .mlngSYOKAISYA
      strSQL = strSQL & " ,MEIFLG  = " & .mintMEIFLG
      strSQL = strSQL & " ,DMFLG  = " & .mintDMFLG
      strSQL = strSQL & " ,MAILFLG  = " & .mintMAILFLG
      strSQL = strSQL & " ,TYMD  = " & .mintTYMD
      strSQL = strSQL & " ,SEX  = " & .mintSEX
      strSQL = strSQL & " ,MARR  = " & .mintMARR
      strSQL = strSQL & " ,CHIKU  = " & .mintCHIKU
      strSQL = strSQL & " ,RANK  = " & .mintRANK
      strSQL = strSQL & " ,SKUBN1  = " & .mintSKUBN1
      strSQL = strSQL & " ,SKUBN2  = " & .mintSKUBN2
      strSQL = strSQL & " ,SKUBN3  = " & .mintSKUBN3
      strSQL = strSQL & " ,SKUBN4  = " & .mintSKUBN4
      strSQL = strSQL & " ,SKUBN5  = " & .mintSKUBN5
      strSQL = strSQL & " ,SKUBN6  = " & .mintSKUBN6
      strSQL = strSQL & " ,KAKFLG  = " & .mintKAKFLG
      strSQL = strSQL & " ,UOYACD  = " & .mlngUOYACD
      strSQL = strSQL & " ,GENDO  = " & .mdecGENDO
      strSQL = strSQL & " ,SIME1  = " & .mintSIME1
      strSQL = strSQL & " ,SITE1  = " & .mintSITE1
      strSQL = strSQL & " ,SIME2  = " & .mintSIME2
      strSQL = strSQL & " ,SITE2  = " & .mintSITE2
      strSQL = strSQL & " ,SIME3  = " & .mintSIME3
      strSQL = strSQL & " ,SITE3  = " & .mintSITE3
      strSQL = strSQL & " ,SIME4  = " & .mintSIME4
      strSQL = strSQL & " ,SITE4  = " & .mintSITE4
      strSQL = strSQL & " ,KYAKUKUBN  = " & .mintKYAKUKUBN
      strSQL = strSQL & " ,UDATE  = " & .mintUDATE
      strSQL = strSQL & " ,PDATE  = " & .mintPDATE
      strSQL = strSQL & " ,POINT  = " & .mintPOINT
      strSQL = strSQL & " ,MEMO  = '" & Replace(.mstrMEMO, "'", "''") & "'"

      strSQL = strSQL & " ,PTIME  = " & .mintPTIME
      ' DELDATE is written from the record, and DELFLAG below is derived from it instead of from
      ' mintDELFLAG.
      strSQL = strSQL & " ,DELDATE = " & .mintDELDATE
      strSQL = strSQL & " ,HENDATE = " & mobjcommDB.mintSYSDATE
      strSQL = strSQL & " ,KOSDATE = " & mobjcommDB.mintSYSDATE
      strSQL = strSQL & " ,KOSTIME = " & mobjcommDB.mintSYSDATE_Time          '///
      strSQL = strSQL & " ,TNMTNO = " & .mintTNMTNO                           '// Long -> Integer
      strSQL = strSQL & " ,PGMID  = '" & Replace(.mstrPGMID.Trim, "'", "''") & "'"                 '// ＰＧＭＩＤ
      ' A DELDATE of 0 gives DELFLAG 0; any other value, such as 5, gives DELFLAG 1.
      If .mintDELDATE = 0 Then                                                '///
        strSQL = strSQL & " ,DELFLAG  = 0"
      Else
        strSQL = strSQL & " ,DELFLAG  = 1"
      End If
      strSQL = strSQL & " ,PRANK = " & .mintPRANK
      strSQL = strSQL & " ,YUKODATE = " & .mintYukoDate

      ' The chart texts are trimmed before their quotes are doubled, so leading and trailing
      ' blanks are never stored.
      strSQL = strSQL & " ,KARUTE1  = '" & Replace(Trim(.mstrKARUTE1), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE2  = '" & Replace(Trim(.mstrKARUTE2), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE3  = '" & Replace(Trim(.mstrKARUTE3), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE4  = '" & Replace(Trim(.mstrKARUTE4), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE5  = '" & Replace(Trim(.mstrKARUTE5), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE6  = '" & Replace(Trim(.mstrKARUTE6), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE7  = '" & Replace(Trim(.mstrKARUTE7), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE8  = '" & Replace(Trim(.mstrKARUTE8), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE9  = '" & Replace(Trim(.mstrKARUTE9), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE10 = '" & Replace(Trim(.mstrKARUTE10), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE11 = '" & Replace(Trim(.mstrKARUTE11), "'", "''") & "'"
      strSQL = strSQL & " ,KARUTE12 = '" & Replace(Trim(.mstrKARUTE12), "'", "''") & "'"
      strSQL = strSQL & "  WHERE "
      strSQL = strSQL & "        KAISYA = " & .mintKAISYA
      ' The row is found by KAISYA and CCD taken from the record, while CD above is overwritten.
      ' Changing CCD in the record therefore points the update at a different row.
      strSQL = strSQL & "    AND CCD    = " & .mlngCCD
    End With

    ' The result is True after a commit, even when no row matched.
    fncSKMF_変更 = fncSQL実行(変更, strSQL)

  End Function

  '********************************************************************
  '* 機能概要：得意先マスタ 新規処理
  '* 戻り値　：True - 正常終了  False - エラー
  '********************************************************************
  Public Function fncSKMF_新規() As Boolean
    Dim strSQL As String = Nothing
    ' Called before the builder reads the system date and time for SETDATE, KOSDATE and KOSTIME.
    mobjcommDB.pfcGetSysdate()

    With mudtSKMF(0)

      ' The column list and the VALUES list are matched by position. A column added to one list
      ' needs its value at the same position in the other.
      strSQL = "INSERT INTO SKMF("
      strSQL = strSQL & "  KAISYA"
      strSQL = strSQL & " ,CD"
      strSQL = strSQL & " ,CCD"
      strSQL = strSQL & " ,NM"
      strSQL = strSQL & " ,KANA"
      strSQL = strSQL & " ,TEL"
      strSQL = strSQL & " ,KEITAI"
      strSQL = strSQL & " ,FAX"
      strSQL = strSQL & " ,MAIL"
      strSQL = strSQL & " ,MAIL1"
      strSQL = strSQL & " ,ZIPCD"
      strSQL = strSQL & " ,ADDR1"
      strSQL = strSQL & " ,ADDR2"
      strSQL = strSQL & " ,ADDR3"
      strSQL = strSQL & " ,OYACD"
      strSQL = strSQL & " ,TENPO"
      strSQL = strSQL & " ,TANTO"
      strSQL = strSQL & " ,SYOKAISYA"
      strSQL = strSQL & " ,NYUKAI"
      strSQL = strSQL & " ,SEX"
      strSQL = strSQL & " ,MARR"
      strSQL = strSQL & " ,TYMD"
      strSQL = strSQL & " ,SYKGYO"
      strSQL = strSQL & " ,CHIKU"
      strSQL = strSQL & " ,RANK"
      strSQL = strSQL & " ,SKUBN1"
      strSQL = strSQL & " ,SKUBN2"
      strSQL = strSQL & " ,SKUBN3"
      strSQL = strSQL & " ,SKUBN4"
      strSQL = strSQL & " ,SKUBN5"
      strSQL = strSQL & " ,SKUBN6"
      strSQL = strSQL & " ,MEIFLG"
      strSQL = strSQL & " ,DMFLG"
      strSQL = strSQL & " ,MAILFLG"
      strSQL = strSQL & " ,BKKUBN"
      strSQL = strSQL & " ,KAKFLG"
      strSQL = strSQL & " ,UOYACD"
      strSQL = strSQL & " ,GENDO"
      strSQL = strSQL & " ,SIME1"
      strSQL = strSQL & " ,SITE1"
      strSQL = strSQL & " ,SIME2"
      strSQL = strSQL & " ,SITE2"
      strSQL = strSQL & " ,SIME3"
      strSQL = strSQL & " ,SITE3"
      strSQL = strSQL & " ,SIME4"
      strSQL = strSQL & " ,SITE4"
      strSQL = strSQL & " ,KYAKUKUBN"
      strSQL = strSQL & " ,UDATE"
      strSQL = strSQL & " ,PDATE"
      strSQL = strSQL & " ,POINT"
      strSQL = strSQL & " ,MEMO"
      strSQL = strSQL & " ,SETDATE"
      strSQL = strSQL & " ,HENDATE"
      strSQL = strSQL & " ,KOSDATE"
      strSQL = strSQL & " ,KOSTIME"
      strSQL = strSQL & " ,TNMTNO"
      strSQL = strSQL & " ,PGMID"
      strSQL = strSQL & " ,PTIME"
      strSQL = strSQL & " ,DELDATE"
      strSQL = strSQL & " ,PRANK "                                              '///
      strSQL = strSQL & " ,YUKODATE "
      strSQL = strSQL & " ,DELFLAG"                                             '///
      strSQL = strSQL & " ,KARUTE1 "
      strSQL = strSQL & " ,KARUTE2 "
      strSQL = strSQL & " ,KARUTE3 "
      strSQL = strSQL & " ,KARUTE4 "
      strSQL = strSQL & " ,KARUTE5 "
      strSQL = strSQL & " ,KARUTE6 "
      strSQL = strSQL & " ,KARUTE7 "
      strSQL = strSQL & " ,KARUTE8 "
      strSQL = strSQL & " ,KARUTE9 "
      strSQL = strSQL & " ,KARUTE10 "
      strSQL = strSQL & " ,KARUTE11 "
      strSQL = strSQL & " ,KARUTE12 "
      ' The values follow in the same order as the columns above. Strings are quoted with doubled
      ' single quotes, and numbers are appended as plain text.
      strSQL = strSQL & ") VALUES("
      strSQL = strSQL & .mintKAISYA
      strSQL = strSQL & "," & .mlngCD
      strSQL = strSQL & "," & .mlngCCD
      strSQL = strSQL & ",'" & Replace(.mstrNM, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrKANA, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrTEL, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrKEITAI, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrFAX, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrMAIL, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrMAIL1, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrZIPCD, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrADDR1, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrADDR2, "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(.mstrADDR3, "'", "''") & "'"
      strSQL = strSQL & "," & .mlngOYACD
      strSQL = strSQL & "," & .mintTENPO
      strSQL = strSQL & "," & .mintTANTO
      strSQL = strSQL & "," & .mlngSYOKAISYA
      strSQL = strSQL & "," & .mintNYUKAI
      strSQL = strSQL & "," & .mintSEX
      strSQL = strSQL & "," & .mintMARR
      strSQL = strSQL & "," & .mintTYMD
      strSQL = strSQL & "," & .mintSYKGYO
      strSQL = strSQL & "," & .mintCHIKU
      strSQL = strSQL & "," & .mintRANK
      strSQL = strSQL & "," & .mintSKUBN1
      strSQL = strSQL & "," & .mintSKUBN2
      strSQL = strSQL & "," & .mintSKUBN3
      strSQL = strSQL & "," & .mintSKUBN4
      strSQL = strSQL & "," & .mintSKUBN5
      strSQL = strSQL & "," & .mintSKUBN6
      strSQL = strSQL & "," & .mintMEIFLG
      strSQL = strSQL & "," & .mintDMFLG
      strSQL = strSQL & "," & .mintMAILFLG
      strSQL = strSQL & "," & .mintBKKUBN
      strSQL = strSQL & "," & .mintKAKFLG
      strSQL = strSQL & "," & .mlngUOYACD
      strSQL = strSQL & "," & .mdecGENDO
      strSQL = strSQL & "," & .mintSIME1
      strSQL = strSQL & "," & .mintSITE1
      strSQL = strSQL & "," & .mintSIME2
      strSQL = strSQL & "," & .mintSITE2
      strSQL = strSQL & "," & .mintSIME3
      strSQL = strSQL & "," & .mintSITE3
      strSQL = strSQL & "," & .mintSIME4
      strSQL = strSQL & "," & .mintSITE4
      strSQL = strSQL & "," & .mintKYAKUKUBN
      strSQL = strSQL & "," & .mintUDATE
      strSQL = strSQL & "," & .mintPDATE
      strSQL = strSQL & "," & .mintPOINT
      strSQL = strSQL & ",'" & Replace(.mstrMEMO, "'", "''") & "'"
      ' A new row gets SETDATE and KOSDATE from the system date, HENDATE 0, and KOSTIME from the
      ' system time.
      strSQL = strSQL & "," & mobjcommDB.mintSYSDATE   '//SETDATE
      strSQL = strSQL & ",0"   '//HENDATE
      strSQL = strSQL & "," & mobjcommDB.mintSYSDATE     '//KOSDATE
      strSQL = strSQL & "," & mobjcommDB.mintSYSDATE_Time    '//KOSTIME Long -> Integer
      strSQL = strSQL & "," & .mintTNMTNO                                               '// Long -> Integer
      ' Here the module-level Trim is used instead of the instance call in the update.
      strSQL = strSQL & ",'" & Replace(Trim(.mstrPGMID), "'", "''") & "'"        '// ＰＧＭＩＤ
      strSQL = strSQL & "," & .mintPTIME                                  '//  Long -> Integer
      ' DELDATE is always 0 on insert, but DELFLAG on the next lines comes from mintDELFLAG. So
      ' the insert can store a flag that the update would set differently from DELDATE.
      strSQL = strSQL & ",0"   '//DELDATE
      strSQL = strSQL & "," & .mintPRANK                                               '///
      strSQL = strSQL & "," & .mintYukoDate                                               '///
      strSQL = strSQL & ", " & .mintDELFLAG
      '★★★　得意先選択時、メッセージにて担当情報をだすための項目★★★
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE1), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE2), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE3), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE4), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE5), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE6), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE7), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE8), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE9), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE10), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE11), "'", "''") & "'"
      strSQL = strSQL & ",'" & Replace(Trim(.mstrKARUTE12), "'", "''") & "'"
      '★★★　ここまで★★★
      strSQL = strSQL & " )"

    End With

    ' The INSERT runs in its own transaction. A duplicate key or any other database error rolls it
    ' back, is logged, and returns False.
    fncSKMF_新規 = fncSQL実行(新規, strSQL)

  End Function
#End Region

End Class
