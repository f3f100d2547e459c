'************************************************************************************************
'* The short example: a caller's part with mclsSKMF, through each of its members in turn.
'************************************************************************************************
Module Program

	''' <summary>
	''' One instance serves Main and every helper, so its connection, row array and key fields carry
	''' over from one call to the next.
	''' </summary>
	Private mobjSKMF As New mclsSKMF

	Sub Main()
		Dim strSQL As String = Nothing

		' Each run starts from an empty database file.
		File.Delete("skmf.db")
		' The relative path resolves against the working directory; deleting the file first means
		' the creation script always runs on an empty database.
		mobjSKMF.mcnnMate.ConnectionString = "Data Source=skmf.db"
		mobjSKMF.mcnnMate.Open()
		' The script is read from the program folder, not the working directory, and runs with no
		' transaction on the freshly opened connection.
		Dim cmdCreate As New OracleCommand With {.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "SKMF.sql")), .Connection = mobjSKMF.mcnnMate}
		cmdCreate.ExecuteNonQuery()
		Console.WriteLine("SKMF created from SKMF.sql")

		mobjSKMF.subSKMF_Clear_All()
		Console.WriteLine("subSKMF_Clear_All: rows " & mobjSKMF.mudtSKMF.Length)

		Register(1001, "Yamada Taro")
		Register(1002, "O'Brien Ltd")
		Lookup(1001)
		Lookup(1002)

		' Only three fields are set here, so every other field of row 0, such as the company of 1,
		' is still what the last Register left there.
		With mobjSKMF.mudtSKMF(0)
			.mlngCD = 1001
			.mlngCCD = 1001
			.mstrNM = "Yamada Hanako"
		End With
		Console.WriteLine("fncSKMF_変更 1001: " & mobjSKMF.fncSKMF_変更())
		Lookup(1001)

		' The company number is still 1 from the last Lookup; the builder only fills strSQL, and
		' nothing is written until RunInTransaction runs it.
		mobjSKMF.mlngCD = 1001
		mobjSKMF.Sub削除対象_SQL_作成(strSQL)
		Console.WriteLine("Sub削除対象_SQL_作成 1001: " & RunInTransaction(strSQL) & ", DELFLAG " & Query("SELECT DELFLAG FROM SKMF WHERE CD = 1001"))
		Lookup(1001)

		mobjSKMF.mlngCD = 1002
		mobjSKMF.Sub削除_SQL_作成(strSQL)
		Console.WriteLine("Sub削除_SQL_作成 1002: " & RunInTransaction(strSQL) & ", rows left " & Query("SELECT COUNT(*) FROM SKMF WHERE CD = 1002"))
		Lookup(1002)

		mobjSKMF.mcnnMate.Close()
	End Sub

	Private Sub Register(lngCD As Long, strNM As String)
		mobjSKMF.subSKMF_Clear_All()
		With mobjSKMF.mudtSKMF(0)
			.mintKAISYA = 1
			.mlngCD = lngCD
			.mlngCCD = lngCD
			.mstrNM = strNM
		End With
		Console.WriteLine("fncSKMF_新規 " & lngCD & ": " & mobjSKMF.fncSKMF_新規())
	End Sub

	Private Sub Lookup(lngCCD As Long)
		mobjSKMF.mintKaisya = 1
		mobjSKMF.mlngCCD = lngCCD
		Console.WriteLine("fncSKmf_Check " & lngCCD & ": " & mobjSKMF.fncSKmf_Check() & " " & If(mobjSKMF.mstrKmf_Name, "(Nothing)"))
	End Sub

	' The caller begins the transaction on mcnnMate, runs the statement and commits it.
	Private Function RunInTransaction(strSQL As String) As Boolean
		' mtrnOracle has to be set before the write; on failure this helper neither commits nor
		' rolls back.
		mobjSKMF.mtrnOracle = mobjSKMF.mcnnMate.BeginTransaction()
		RunInTransaction = mobjSKMF.FncSQL_write_Exec_No(strSQL)
		If RunInTransaction Then mobjSKMF.mtrnOracle.Commit()
	End Function

	' Runs one statement on mcnnMate and gives the first column of its first row.
	Private Function Query(strSQL As String) As Object
		' No transaction is set on this command, so it reads the rows as they stand after the
		' commit.
		Dim cmd As New OracleCommand With {.CommandText = strSQL, .Connection = mobjSKMF.mcnnMate}
		Dim drd As OracleDataReader = cmd.ExecuteReader()
		Query = If(drd.Read(), drd(0), Nothing)
		drd.Close()
	End Function

End Module
