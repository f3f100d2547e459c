'************************************************************************************************
'* Tests of mclsSKMF, used as the example uses it, each on a fresh database file of the stand-in.
'* What is committed is read back through a second connection.
'************************************************************************************************
Public Class SKMFTests
	Implements IDisposable

	''' <summary>
	''' A new file name for each instance gives each test its own database, since xUnit builds a new
	''' instance for every test.
	''' </summary>
	Private ReadOnly mstrDB As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
	''' <summary>
	''' With pooling off, closing the connection releases the file, so Dispose can delete it.
	''' </summary>
	Private ReadOnly mstrConnection As String = "Data Source=" & mstrDB & ";Pooling=False"
	''' <summary>
	''' The log is shared by every test, so tests compare line counts before and after a step, never
	''' absolute contents.
	''' </summary>
	Private ReadOnly mstrLog As String = Path.Combine(AppContext.BaseDirectory, "ERR.log")
	Private ReadOnly mobjSKMF As New mclsSKMF
	''' <summary>
	''' These values are captured before any write, so they bound the date and time a later write
	''' may record.
	''' </summary>
	Private ReadOnly mintToday As Integer = CInt(Format(Now, "yyyyMMdd"))
	Private ReadOnly mintStart As Integer = CInt(Format(Now, "HHmmss"))

	Public Sub New()
		mobjSKMF.mcnnMate.ConnectionString = mstrConnection
		mobjSKMF.mcnnMate.Open()
		Exec(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "SKMF.sql")))
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		mobjSKMF.mcnnMate.Close()
		File.Delete(mstrDB)
	End Sub

	Private Sub Exec(strSQL As String)
		Dim cmd As New OracleCommand With {.CommandText = strSQL, .Connection = mobjSKMF.mcnnMate}
		cmd.ExecuteNonQuery()
	End Sub

	' The first column of the first row, as committed, through a second connection.
	Private Function Query(strSQL As String) As Object
		' A second connection sees only committed data, so a value found here proves the write was
		' committed.
		Dim cnn As New OracleConnection With {.ConnectionString = mstrConnection}
		cnn.Open()
		Dim drd As OracleDataReader = New OracleCommand With {.CommandText = strSQL, .Connection = cnn}.ExecuteReader()
		Query = If(drd.Read(), drd(0), Nothing)
		drd.Close()
		cnn.Close()
	End Function

	''' <summary>
	''' Clearing first keeps values from an earlier row out of the new one.
	''' </summary>
	Private Function Register(intKAISYA As Integer, lngCD As Long, lngCCD As Long, strNM As String) As Boolean
		mobjSKMF.subSKMF_Clear_All()
		With mobjSKMF.mudtSKMF(0)
			.mintKAISYA = intKAISYA
			.mlngCD = lngCD
			.mlngCCD = lngCCD
			.mstrNM = strNM
		End With
		Return mobjSKMF.fncSKMF_新規()
	End Function

	''' <summary>
	''' The helper stops at the first failure without committing or rolling back, so the test checks
	''' that nothing of the batch is left afterwards.
	''' </summary>
	Private Function RunInTransaction(ParamArray strSQLs() As String) As Boolean
		mobjSKMF.mtrnOracle = mobjSKMF.mcnnMate.BeginTransaction()
		For Each strSQL In strSQLs
			If Not mobjSKMF.FncSQL_write_Exec_No(strSQL) Then Return False
		Next
		mobjSKMF.mtrnOracle.Commit()
		Return True
	End Function

	Private Function LogLines() As String()
		Return If(File.Exists(mstrLog), File.ReadAllLines(mstrLog), New String() {})
	End Function

	' Dates and times of a write: today, and a time between the test's start and now.
	Private Sub AssertNow(strDateColumn As String, strWhere As String)
		' Only KOSTIME gets a range: it must fall between the test's start and the moment of the
		' check.
		Assert.Equal(mintToday, CInt(Query("SELECT " & strDateColumn & " FROM SKMF WHERE " & strWhere)))
		Assert.Equal(mintToday, CInt(Query("SELECT KOSDATE FROM SKMF WHERE " & strWhere)))
		Assert.InRange(CInt(Query("SELECT KOSTIME FROM SKMF WHERE " & strWhere)), mintStart, CInt(Format(Now, "HHmmss")))
	End Sub

	<Fact>
	Public Sub ClearAll_LeavesOneRowOfZerosAndEmptyStrings()
		' The array is grown to three rows and given values, so Clear_All must both shrink it and
		' zero it.
		ReDim mobjSKMF.mudtSKMF(2)
		mobjSKMF.mudtSKMF(0).mlngCD = 5
		mobjSKMF.mudtSKMF(0).mdecGENDO = 1.5D

		mobjSKMF.subSKMF_Clear_All()

		Assert.Single(mobjSKMF.mudtSKMF)
		For Each fld In GetType(mclsSKMF.Data).GetFields()
			' Strings are expected to be empty and every other field 0 of its own type, for
			' example 0D for a Decimal field.
			Assert.Equal(If(fld.FieldType Is GetType(String), CObj(""), Convert.ChangeType(0, fld.FieldType)), fld.GetValue(mobjSKMF.mudtSKMF(0)))
		Next
	End Sub

	<Fact>
	Public Sub Check_FindsByKaisyaAndCCD_NullNameIsSpace_NoneGivesNothing()
		Assert.True(Register(1, 10, 11, "Yamada"))
		' This row is inserted directly so that NM can be NULL, which the check then reads back as
		' a single space.
		Exec("INSERT INTO SKMF (KAISYA, CD, CCD, NM) VALUES (1, 20, 21, NULL)")

		mobjSKMF.mintKaisya = 1
		mobjSKMF.mlngCCD = 11
		Assert.True(mobjSKMF.fncSKmf_Check())
		Assert.Equal("Yamada", mobjSKMF.mstrKmf_Name)

		mobjSKMF.mlngCCD = 21
		Assert.True(mobjSKMF.fncSKmf_Check())
		Assert.Equal(" ", mobjSKMF.mstrKmf_Name)

		' With no row for company 2, the check fails and the name is reset to Nothing, not left as
		' the previous " ".
		mobjSKMF.mintKaisya = 2
		Assert.False(mobjSKMF.fncSKmf_Check())
		Assert.Null(mobjSKMF.mstrKmf_Name)

		' The first check on a connection that is not open gives False: there is no reader to close.
		Assert.False(New mclsSKMF().fncSKmf_Check())
	End Sub

	<Fact>
	Public Sub Register_StoresEveryFieldInItsColumn_WithTheDatesOfNow()
		' The structure is boxed once, so the SetValue calls below change this box rather than a
		' copy.
		Dim objRow As ValueType = New mclsSKMF.Data
		Dim intValue As Integer = 100
		mobjSKMF.subSKMF_Clear_All()
		For Each fld In GetType(mclsSKMF.Data).GetFields()
			' Each field gets its own value (101, 102, …); each string contains an apostrophe, so
			' the write must keep quotes intact.
			intValue += 1
			fld.SetValue(objRow, If(fld.FieldType Is GetType(String), CObj("it's " & fld.Name), Convert.ChangeType(intValue, fld.FieldType)))
		Next
		mobjSKMF.mudtSKMF(0) = DirectCast(objRow, mclsSKMF.Data)

		Assert.True(mobjSKMF.fncSKMF_新規())

		Dim strWhere As String = "KAISYA = " & mobjSKMF.mudtSKMF(0).mintKAISYA
		For Each fld In GetType(mclsSKMF.Data).GetFields()
			' The column name is the field name without its four-letter prefix, for example
			' mintKAISYA becomes KAISYA.
			Dim strColumn As String = fld.Name.Substring(4).ToUpper()
			' Dates and times come from the write itself, not from the row, so they are checked
			' separately.
			If Not {"SETDATE", "HENDATE", "KOSDATE", "KOSTIME", "DELDATE"}.Contains(strColumn) Then
				Assert.Equal(CStr(fld.GetValue(objRow)), CStr(Query("SELECT " & strColumn & " FROM SKMF WHERE " & strWhere)))
			End If
		Next
		AssertNow("SETDATE", strWhere)
		Assert.Equal(0, CInt(Query("SELECT HENDATE FROM SKMF WHERE " & strWhere)))
		Assert.Equal(0, CInt(Query("SELECT DELDATE FROM SKMF WHERE " & strWhere)))
	End Sub

	<Fact>
	Public Sub Change_UpdatesTheRowOfKaisyaAndCCD_DelflagFollowsDeldate()
		Assert.True(Register(1, 10, 11, "Yamada"))
		Assert.True(Register(1, 10, 12, "Other"))
		' Backdating SETDATE shows that a change leaves the registration date alone.
		Exec("UPDATE SKMF SET SETDATE = 20200101")
		mobjSKMF.mudtSKMF(0).mlngCCD = 11
		mobjSKMF.mudtSKMF(0).mstrNM = "it's changed"
		' A nonzero DELDATE is expected to give DELFLAG 1; setting it back to 0 should clear the
		' flag.
		mobjSKMF.mudtSKMF(0).mintDELDATE = 20261201

		Assert.True(mobjSKMF.fncSKMF_変更())

		Assert.Equal("it's changed", CStr(Query("SELECT NM FROM SKMF WHERE CCD = 11")))
		Assert.Equal("Other", CStr(Query("SELECT NM FROM SKMF WHERE CCD = 12")))
		Assert.Equal(1, CInt(Query("SELECT DELFLAG FROM SKMF WHERE CCD = 11")))
		Assert.Equal(20200101, CInt(Query("SELECT SETDATE FROM SKMF WHERE CCD = 11")))
		AssertNow("HENDATE", "CCD = 11")

		mobjSKMF.mudtSKMF(0).mintDELDATE = 0
		Assert.True(mobjSKMF.fncSKMF_変更())
		Assert.Equal(0, CInt(Query("SELECT DELFLAG FROM SKMF WHERE CCD = 11")))
	End Sub

	<Fact>
	Public Sub FlagDelete_KeepsTheRowWithDelflagAndDatesOfNow()
		Dim strSQL As String = Nothing
		Assert.True(Register(1, 10, 11, "Yamada"))
		mobjSKMF.mintKaisya = 1
		mobjSKMF.mlngCD = 10
		mobjSKMF.Sub削除対象_SQL_作成(strSQL)

		Assert.True(RunInTransaction(strSQL))

		' Flag deletion keeps the row, so exactly one row is still there.
		Assert.Equal(1, CInt(Query("SELECT COUNT(*) FROM SKMF")))
		Assert.Equal(1, CInt(Query("SELECT DELFLAG FROM SKMF")))
		AssertNow("HENDATE", "CD = 10")
	End Sub

	<Fact>
	Public Sub Delete_RemovesEveryRowOfKaisyaAndCD()
		Dim strSQL As String = Nothing
		Assert.True(Register(1, 10, 11, "A"))
		Assert.True(Register(1, 10, 12, "B"))
		Assert.True(Register(2, 10, 11, "C"))
		Assert.True(Register(1, 30, 31, "D"))
		mobjSKMF.mintKaisya = 1
		mobjSKMF.mlngCD = 10
		mobjSKMF.Sub削除_SQL_作成(strSQL)

		Assert.True(RunInTransaction(strSQL))

		' Only C, for company 2, and D, for code 30, should remain, so their names concatenate to
		' "CD".
		Assert.Equal("CD", CStr(Query("SELECT group_concat(NM, '') FROM SKMF")))
	End Sub

	<Fact>
	Public Sub WritesInTheCallersTransaction_CommitTogether_OneFailureRollsAllBack()
		Dim strFlag As String = Nothing
		Dim strDelete As String = Nothing
		Assert.True(Register(1, 10, 11, "A"))
		Assert.True(Register(1, 20, 21, "B"))
		mobjSKMF.mintKaisya = 1
		mobjSKMF.mlngCD = 10
		mobjSKMF.Sub削除対象_SQL_作成(strFlag)
		mobjSKMF.mlngCD = 20
		mobjSKMF.Sub削除_SQL_作成(strDelete)

		Dim intLines As Integer = LogLines().Length
		' The third statement fails on a missing table; no flag, no deletion and exactly one new
		' log line are expected.
		Assert.False(RunInTransaction(strFlag, strDelete, "UPDATE NOSUCH SET X = 1"))
		Assert.Equal(0, CInt(Query("SELECT SUM(DELFLAG) FROM SKMF")))
		Assert.Equal(2, CInt(Query("SELECT COUNT(*) FROM SKMF")))
		Assert.Equal(intLines + 1, LogLines().Length)

		' The same two statements, in a fresh transaction, then commit together.
		Assert.True(RunInTransaction(strFlag, strDelete))
		Assert.Equal(1, CInt(Query("SELECT SUM(DELFLAG) FROM SKMF")))
		Assert.Equal(1, CInt(Query("SELECT COUNT(*) FROM SKMF")))
	End Sub

	<Fact>
	Public Sub FailedRegisterAndChange_ReturnFalse_RollBack_AndLogPgmidWithSQL()
		' Without the table, both the register and the change must fail.
		Exec("DROP TABLE SKMF")
		Dim intLines As Integer = LogLines().Length

		Assert.False(Register(1, 10, 11, "A"))
		Assert.False(mobjSKMF.fncSKMF_変更())

		Dim strLines() As String = LogLines()
		Assert.Equal(intLines + 2, strLines.Length)
		' Each log line holds the program id and, as its message, the SQL that failed.
		Assert.Contains(vbTab & "clsSKMF" & vbTab & "INSERT INTO SKMF(", strLines(intLines))
		Assert.Contains(vbTab & "clsSKMF" & vbTab & "UPDATE SKMF SET ", strLines(intLines + 1))
		' Nothing is left pending: a new transaction can begin on the connection.
		mobjSKMF.mcnnMate.BeginTransaction().Rollback()
	End Sub

End Class
